' Exposes the application's appSettings as shared read-only properties that are read again on
' every access. DBType decides which settings DBDatabase and DBConnectionString use. "0" builds a
' SQL Server connection from the server, database and credential settings, and "1" points to an
' Access file under the application root. DBType and SiteKey fall back to "0" when their setting
' is missing or not numeric.
Imports System.Configuration
Imports System.Web

Public Class site

    ''' <summary>
    ''' Any numeric text passes through unchanged, so "5" is returned as it is and only the later
    ''' Select Case statements reject it.
    ''' </summary>
    Shared ReadOnly Property DBType() As String
        Get
            Dim s As String = "0"
            s = ConfigurationSettings.AppSettings("ministatnet.DBType")
            If IsNumeric(s) = False Then
                s = "0"
            End If
            Return s
        End Get
    End Property

    Shared ReadOnly Property SiteKey() As String
        Get
            Dim s As String = "0"
            s = ConfigurationSettings.AppSettings("ministatnet.SiteKey")
            If IsNumeric(s) = False Then
                s = "0"
            End If
            Return s
        End Get
    End Property

    Shared ReadOnly Property TimeZoneOffSet() As String
        Get
            Return ConfigurationSettings.AppSettings("ministatnet.TimeZoneOffSet")
        End Get
    End Property

    ''' <summary>
    ''' Logging is on only when the setting equals "true". A missing key compares as empty text and
    ''' gives False.
    ''' </summary>
    Shared ReadOnly Property LogErrors() As Boolean
        Get
            Return ConfigurationSettings.AppSettings("ministatnet.LogErrors") = "true"
        End Get
    End Property

    ''' <summary>
    ''' Returns the database name for types "0" and "2", the Access file path for type "1", and an
    ''' empty string for any other type.
    ''' </summary>
    Shared ReadOnly Property DBDatabase() As String
        Get
            Dim s As String = ""
            Select Case DBType
                Case "0"
                    s = ConfigurationSettings.AppSettings("ministatnet.SqlDatabase")
                Case "1"
                    s = ConfigurationSettings.AppSettings("ministatnet.AccessMdbSourcePath")
                Case "2"
                    s = ConfigurationSettings.AppSettings("ministatnet.SqlDatabase")
            End Select
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Any other type, including "2", throws MiniStatException, which is caught here and logged.
    ''' The getter then returns Nothing instead of raising the exception. For Access, the provider
    ''' setting is joined directly to the root path and the file path, so the provider text must end
    ''' where a file path can follow.
    ''' </summary>
    Shared ReadOnly Property DBConnectionString() As String
        Get
            Dim cs As String = ""
            Dim sDatabase As String
            Dim sServer As String
            Dim sUser As String
            Dim sPassword As String
            Dim sAccessProviderString As String
            Dim sAccessMdbSourcePath As String

            Try
                Select Case DBType
                    Case "0"
                        ' MSSQL
                        sServer = ConfigurationSettings.AppSettings("ministatnet.SqlServer")
                        sDatabase = ConfigurationSettings.AppSettings("ministatnet.SqlDatabase")
                        sUser = ConfigurationSettings.AppSettings("ministatnet.SqlUser")
                        sPassword = ConfigurationSettings.AppSettings("ministatnet.SqlPassword")
                        cs = "Provider=SQLOLEDB;server=" & sServer & ";database=" & sDatabase & ";uid=" & sUser & ";pwd=" & sPassword & ";"
                    Case "1"
                        ' MSACCESS
                        sAccessProviderString = ConfigurationSettings.AppSettings("ministatnet.AccessProviderString")
                        sAccessMdbSourcePath = ConfigurationSettings.AppSettings("ministatnet.AccessMdbSourcePath")
                        cs = sAccessProviderString & functions.GetRootPath() & sAccessMdbSourcePath
                        cs = cs.Replace(functions.DOUBLEBACKSLASH, functions.SINGLEBACKSLASH)
                    Case Else
                        cs = ""
                        Throw New MiniStatException("Invalid DBType in web.config for this Assembly. DB Type is " & DBType & ". 0 (MSSQL) or 1 (MSAccess) Expected.")
                End Select
                Return cs
            Catch ex As Exception
                functions.ErrorCatch("DBConnectionString()", ex.Message & " Settings: " & cs)
            End Try
        End Get
    End Property

    Shared ReadOnly Property folder() As String
        Get
            Return ConfigurationSettings.AppSettings("ministatnet.folder")
        End Get
    End Property

End Class
