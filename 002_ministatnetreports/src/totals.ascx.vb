''' <summary>
''' Shows all-time and today's hit and unique-visitor counts, each with its own start time.
''' </summary>
Public Class ctlTotals
    Inherits System.Web.UI.UserControl

    Protected WithEvents todayUnique As System.Web.UI.WebControls.Label
    Protected WithEvents today As System.Web.UI.WebControls.Label
    Protected WithEvents unique As System.Web.UI.WebControls.Label
    Protected WithEvents todaySince As System.Web.UI.WebControls.Label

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

    Protected WithEvents hits As System.Web.UI.WebControls.Label
    Protected WithEvents since As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then

        End If
    End Sub

    Public Sub SetControl()
        BindData()
    End Sub

    ''' <summary>
    ''' All six labels come from a single SelectTotals call, so the figures shown are from one read.
    ''' </summary>
    Private Sub BindData()
        'Load Data
        Dim totalData As ministatnet_reports.telbetix.totals
        Dim myTrackData As New ministatnet_reports.telbetix.TrackData

        '*** Bind Totals
        'Get graph data
        totalData = myTrackData.SelectTotals

        hits.Text = totalData.hits
        unique.Text = totalData.unique
        since.Text = totalData.since
        today.Text = totalData.today
        todayUnique.Text = totalData.todayUnique
        todaySince.Text = totalData.todaySince

        'Dispose TrackData object
        Try
            myTrackData.Deinitialize()
            myTrackData = Nothing
            totalData = Nothing
        Catch ex As Exception
            ErrorCatch("totals.ascx.BindData()", ex.Message, True)
        End Try
    End Sub

End Class
