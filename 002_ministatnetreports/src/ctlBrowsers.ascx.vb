' Shows one statistics report, selected by the type value "browsers", as either a data grid or a
' graph image, with two image buttons to switch between them. The hosting page must call
' SetControl. SetControl binds the grid through BindData, starts in grid view, and points the
' graph literal at the stored image when that file exists. grapher and dger each set the buttons,
' the grid and the literal together, and each leaves exactly one view visible.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text

Imports ministatnet_reports.telbetix

Partial Class ctlBrowsers
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Key passed to TrackData and also used as the graph file name, so "browsers" maps to
    ''' browsers.jpg both on disk and in the URL.
    ''' </summary>
    Protected type As String = "browsers"
    'Set control parameters
    Protected graph As Literal

    'Placeholder required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Required for Web Form Designer
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
        End If
    End Sub

    Public Sub SetControl()
        BindData()
        dger()
        'this should create a link to the graph file
        If File.Exists(functions.GetGraphPath() & type & ".jpg") Then
            graph.Text = "<img src='" & functions.GetGraphFolder() & type & ".jpg' border='0'>"
        Else
            graph.Text = "Graph Currently Not Available"
        End If
    End Sub

    Private Sub BindData()
        Dim myTrackData As New TrackData

        ' Chart and grid share one Try, so a failure in either is logged and leaves the grid
        ' unbound. The second Try still releases TrackData.
        Try
            'this should create the graph for this specific element
            myTrackData.PieChart(type)
            'this should fill the datagrid
            dg.DataSource = myTrackData.SelectTopX(type)

            dg.DataBind()

        Catch ex As Exception

            functions.ErrorCatch("browsers.ascx", ex.Message)
        End Try
        Try

            myTrackData.Deinitialize()
            myTrackData = Nothing

        Catch ex As Exception
            functions.ErrorCatch("browsers.ascx.BindData()", ex.Message)
        End Try


    End Sub

    Private Sub dgon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles dgon.Click
        dger()
    End Sub

    Private Sub graphon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles graphon.Click
        grapher()
    End Sub

    Private Sub grapher()
        dgon.Enabled = True
        dgon.ImageUrl = functions.GetImageFolder & "dg-off.gif"
        dg.Visible = False
        graphon.Enabled = False
        graphon.ImageUrl = functions.GetImageFolder & "graph-on.gif"
        graph.Visible = True
    End Sub

    Private Sub dger()
        dgon.Enabled = False
        dgon.ImageUrl = functions.GetImageFolder & "dg-on.gif"
        dg.Visible = True
        graphon.Enabled = True
        graphon.ImageUrl = functions.GetImageFolder & "graph-off.gif"
        graph.Visible = False
    End Sub

End Class
