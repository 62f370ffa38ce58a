''' <summary>
''' Hosts every report user control; each one loads its own data when its SetControl is called.
''' </summary>
Public Class reports
    Inherits System.Web.UI.Page

    Protected WithEvents myTotals As ministatnet_reports.ctlTotals
    Protected WithEvents myBrowsers As ministatnet_reports.ctlBrowsers
    Protected WithEvents mySearchStrings As ministatnet_reports.ctlSearchStrings
    Protected WithEvents myDomainReferrers As ministatnet_reports.ctlDomainReferrers
    Protected WithEvents myLanguages As ministatnet_reports.ctlLanguages
    Protected WithEvents myPlatforms As ministatnet_reports.ctlPlatforms
    Protected WithEvents myHits As ministatnet_reports.ctlHits
    Protected WithEvents myRecentVisitors As ministatnet_reports.ctlRecentVisitors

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
        ' Reports are bound only on the first request. On a postback such as a table/graph toggle
        ' click nothing reloads here, so the click only switches which view is shown.
        If Not IsPostBack Then
            myTotals.SetControl()
            myBrowsers.SetControl()
            mySearchStrings.SetControl()
            myDomainReferrers.SetControl()
            myLanguages.SetControl()
            myPlatforms.SetControl()
            myHits.SetControl()
            myRecentVisitors.SetControl()
        End If
    End Sub

End Class
