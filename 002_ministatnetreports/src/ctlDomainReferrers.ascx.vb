' Shows the domain-referrers report as a data grid or a graph image, switched by two image
' buttons, and supplies FormatLink to render referrer domains as links. The hosting page drives it
' through SetControl. SetControl binds the data, selects grid view, and fills the graph literal
' from the graph folder when domainreferrers.jpg exists. grapher and dger set the buttons, grid
' and literal together, so the disabled button marks the view on screen.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text

Imports ministatnet_reports.telbetix

Partial Class ctlDomainReferrers
    Inherits System.Web.UI.UserControl

    Protected type As String = "domainreferrers"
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

    ''' <summary>
    ''' Each call creates its own TrackData and releases it through Deinitialize in a separate Try.
    ''' Cleanup is therefore attempted even when charting or binding failed and was logged.
    ''' </summary>
    Private Sub BindData()
        Dim myTrackData As New TrackData

        Try
            'this should create the graph for this specific element
            myTrackData.PieChart(type)
            'this should fill the datagrid
            dg.DataSource = myTrackData.SelectTopX(type)

            dg.DataBind()

        Catch ex As Exception

            functions.ErrorCatch("domain-referrers.ascx", ex.Message)
        End Try
        Try

            myTrackData.Deinitialize()
            myTrackData = Nothing

        Catch ex As Exception
            functions.ErrorCatch("domain-referrers.ascx.BindData()", ex.Message)
        End Try

    End Sub

    Public Function FormatLink(ByVal DomainReferrer As String) As String
        If DomainReferrer.Length > 0 Then
            ' The value is encoded once and reused for both the href and the link text, so
            ' characters such as < or a double quote are written as entities instead of ending the
            ' attribute or tag.
            Dim encodedReferrer As String = Server.HtmlEncode(DomainReferrer)
            Return "<a href=""http://" & encodedReferrer & """ target=""_blank"" >" & encodedReferrer & "</a>"
        Else
            Return "Unknown"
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
