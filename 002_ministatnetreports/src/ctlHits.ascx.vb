' Shows the hits report as a data grid or a graph image, switched by two image buttons, and
' supplies FormatDate to label dated rows with their weekday. The hosting page calls SetControl,
' which runs BindData to build the weekly bar chart data and bind the grid. SetControl then
' selects grid view and fills the graph literal if hits.jpg exists under the graph path. grapher
' and dger each leave one view visible and disable the button for that view.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text

Imports ministatnet_reports.telbetix

Partial Class ctlHits
    Inherits System.Web.UI.UserControl

    Protected type As String = "hits"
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

        ' Unlike the pie-chart reports, this graph comes from BarChartTotalsWeek, while the grid
        ' still uses SelectTopX with the type key.
        Try
            'barchartdata for last 7 days
            myTrackData.BarChartTotalsWeek()
            'this should fill the datagrid
            dg.DataSource = myTrackData.SelectTopX(type)

            dg.DataBind()

        Catch ex As Exception

            functions.ErrorCatch("hits.ascx", ex.Message)
        End Try
        Try

            myTrackData.Deinitialize()
            myTrackData = Nothing

        Catch ex As Exception
            functions.ErrorCatch("hits.ascx.BindData()", ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The string is parsed again for the full day name, and an unparseable value raises a
    ''' FormatException to the caller. Sundays are found by comparing the abbreviated day name with
    ''' "Sun", so the bolding depends on English day names. Example: a value that parses to a Sunday
    ''' returns "&lt;strong&gt;Sunday&lt;/strong&gt;-" followed by the original text.
    ''' </summary>
    Public Function FormatDate(ByVal dt As String) As String
        Dim dtStr As String
        dtStr = Format(Convert.ToDateTime(dt), "ddd")
        If dtStr = "Sun" Then
            'this bolds sundays
            Return "<strong>" & Format(Convert.ToDateTime(dt), "dddd") & "</strong>" & "-" & dt
        Else
            Return Format(Convert.ToDateTime(dt), "dddd") & "-" & dt
        End If
    End Function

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
