Imports System.IO

''' <summary>
''' Visitor-language report, shown either as a grid or as a pie-chart image; dgon and graphon switch
''' between them.
''' </summary>
Public Class ctlLanguages
    Inherits System.Web.UI.UserControl

    'Declare variables for the object
    Protected WithEvents toggle As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dg As System.Web.UI.WebControls.DataGrid

    ''' <summary>
    ''' Names the report for PieChart and SelectTopX and the image file languages.jpg; these must
    ''' stay in step.
    ''' </summary>
    Protected type As String = "languages"
    Protected graph As System.Web.UI.WebControls.Literal
    Protected WithEvents graphon As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dgon As System.Web.UI.WebControls.ImageButton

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
        'Populate the object
        BindData()
        ' The grid is shown first. The graph literal is filled anyway so that a graphon click can
        ' show it without rebinding.
        dger()
        ' Checked on disk under GetGraphPath but linked through GetGraphFolder, so both must
        ' resolve to the same folder.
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
            ' If PieChart throws, the grid is never bound. The error is logged and the page still
            ' renders.
            myTrackData.PieChart(type)

            'Datagrid
            dg.DataSource = myTrackData.SelectTopX(type)
            dg.DataBind()
        Catch ex As Exception
            ErrorCatch("languages.ascx", ex.Message, True)
        End Try

        'Dispose TrackData object
        Try
            myTrackData.Deinitialize()
            myTrackData = Nothing
        Catch ex As Exception
            ErrorCatch("languages.ascx.BindData()", ex.Message, True)
        End Try
    End Sub

    Private Sub dgon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles dgon.Click
        dger()
    End Sub

    Private Sub graphon_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles graphon.Click
        grapher()
    End Sub

    ''' <summary>
    ''' Graph view: dgon becomes clickable again and graphon is disabled, so the active view's
    ''' button cannot be re-clicked.
    ''' </summary>
    Private Sub grapher()
        dgon.Enabled = True
        dgon.ImageUrl = GetImageFolder() & "dg-off.gif"
        dg.Visible = False
        graphon.Enabled = False
        graphon.ImageUrl = GetImageFolder() & "graph-on.gif"
        graph.Visible = True
    End Sub

    ''' <summary>
    ''' Exact inverse of grapher; every flag set there is reversed here.
    ''' </summary>
    Private Sub dger()
        dgon.Enabled = False
        dgon.ImageUrl = GetImageFolder() & "dg-on.gif"
        dg.Visible = True
        graphon.Enabled = True
        graphon.ImageUrl = GetImageFolder() & "graph-off.gif"
        graph.Visible = False
    End Sub
End Class
