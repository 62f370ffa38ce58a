''' <summary>
''' Recent visitors in a DataList; this report has no chart view.
''' </summary>
Public Class ctlRecentVisitors
    Inherits System.Web.UI.UserControl

    Protected type As String = "recentvisitors"
    Protected dl As System.Web.UI.WebControls.DataList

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
    End Sub

    ''' <summary>
    ''' Only Deinitialize is inside a Try here, so a failure in SelectTopX reaches the page instead
    ''' of being logged.
    ''' </summary>
    Private Sub BindData()
        'Load Data
        Dim myTrackData As New ministatnet_reports.telbetix.TrackData

        'Datalist
        dl.DataSource = myTrackData.SelectTopX(type)
        dl.DataBind()

        'Dispose TrackData object
        Try
            myTrackData.Deinitialize()
            myTrackData = Nothing
        Catch ex As Exception
            ErrorCatch("recent-visitors.ascx.BindData()", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' An empty link shows "Unknown". Only http and https links become anchors; any other value is
    ''' shown as HTML-encoded text.
    ''' </summary>
    Public Function FormatLink(ByVal link As String) As String
        If link.Length > 0 Then
            Dim encoded As String = Server.HtmlEncode(link)
            If link.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse link.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                Return "<a href=""" & encoded & """ target=""_blank"" >" & encoded & "</a>"
            End If
            Return encoded
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Only the exact string "1" gives "True"; "0", "True" and "" all give "False".
    ''' </summary>
    Public Function FormatBool(ByVal bool As String) As String
        If bool = "1" Then
            Return "True"
        Else
            Return "False"
        End If
    End Function

    ''' <summary>
    ''' Decodes and then HTML-encodes, so "%3Cb%3E" displays as the literal text "&lt;b&gt;".
    ''' </summary>
    Public Function FormatSearchString(ByVal search As String) As String
        Return Server.HtmlEncode(Server.UrlDecode(search))
    End Function
End Class
