''' <summary>
''' Top search strings, shown either as a grid or as a pie-chart image; dgon and graphon switch
''' between them.
''' </summary>
Public Class ctlSearchStrings
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' The same value names the report for PieChart and SelectTopX and the image file
    ''' searchstrings.jpg, so all three must match.
    ''' </summary>
    Protected type As String = "searchstrings"
    Protected WithEvents toggle As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dg As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgon As System.Web.UI.WebControls.ImageButton
    Protected graph As System.Web.UI.WebControls.Literal
    Protected WithEvents graphon As System.Web.UI.WebControls.ImageButton

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then

        End If
    End Sub

    Public Sub SetControl()
        BindData()
        ' The grid is the default view. The graph literal is still filled so that a later graphon
        ' click has something to show.
        dger()
        ' Existence is tested under GetGraphPath, but the img src uses GetGraphFolder, so both
        ' must point at the same place.
        If IO.File.Exists(GetGraphPath() & type & ".jpg") Then
            Me.graph.Text = "<img src='" & GetGraphFolder() & type & ".jpg' border='0'>"
        Else
            Me.graph.Text = "Graph Currently Not Available"
        End If
    End Sub

    Private Sub BindData()
        'Load Data
        Dim myTrackData As New ministatnet_reports.telbetix.TrackData

        'Get graph data
        Try
            ' PieChart runs first. If it throws, SelectTopX is skipped, the grid stays unbound and
            ' the error is logged.
            myTrackData.PieChart(type)

            'Datagrid
            dg.DataSource = myTrackData.SelectTopX(type)
            dg.DataBind()
        Catch ex As Exception
            ErrorCatch("search-string.ascx.Page_Load()", ex.Message, True)
        End Try

        'Dispose TrackData object
        Try
            myTrackData.Deinitialize()
            myTrackData = Nothing
        Catch ex As Exception
            ErrorCatch("search-string.ascx.BindData()", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes first, then HTML-encodes, so "a%3Cb" displays as "a&lt;b" as text rather than
    ''' markup.
    ''' </summary>
    Public Function URLDecode(ByVal search As String) As String
        Return Server.HtmlEncode(Server.UrlDecode(search))
    End Function

    Private Sub dgon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles dgon.Click
        dger()
    End Sub

    Private Sub graphon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles graphon.Click
        grapher()
    End Sub

    ''' <summary>
    ''' grapher and dger mirror each other: the active view's button is disabled with its "on"
    ''' image, and the other stays clickable.
    ''' </summary>
    Public Sub grapher()
        dgon.Enabled = True
        dgon.ImageUrl = GetImageFolder() & "dg-off.gif"
        dg.Visible = False
        graphon.Enabled = False
        graphon.ImageUrl = GetImageFolder() & "graph-on.gif"
        graph.Visible = True
    End Sub

    Public Sub dger()
        dgon.Enabled = False
        dgon.ImageUrl = GetImageFolder() & "dg-on.gif"
        dg.Visible = True
        graphon.Enabled = True
        graphon.ImageUrl = GetImageFolder() & "graph-off.gif"
        graph.Visible = False
    End Sub
End Class
