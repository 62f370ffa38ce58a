' Shared helpers that resolve configured locations, log errors, choose chart colours and test
' field values. The Get...Path functions join the application root on disk with an appSettings
' segment and are used for file checks. The Get...Folder functions return their settings unchanged
' for use in URLs. ErrorCatch depends on site.LogErrors and GetErrorPath, and the controls and
' site.DBConnectionString send caught exceptions to it.
Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.IO
Imports System.Web


Public Module functions
    Public Const DOUBLEBACKSLASH As String = "\\"
    Public Const SINGLEBACKSLASH As String = "\"

    ''' <summary>
    ''' Needs an active HTTP request, because it maps the path through HttpContext.Current.
    ''' </summary>
    Public Function GetRootPath() As String
        Return HttpContext.Current.Server.MapPath("~/")
    End Function

    ''' <summary>
    ''' Joining the root and the setting can double a separator, so every "\\" is collapsed to one.
    ''' Example: root "C:\site\" plus setting "\logs\err.txt" gives "C:\site\\logs\err.txt", which
    ''' is returned as "C:\site\logs\err.txt".
    ''' </summary>
    Public Function GetErrorPath() As String
        Dim path As String = GetRootPath() & ConfigurationSettings.AppSettings("ministatnet.errorpath")
        Return path.Replace(DOUBLEBACKSLASH, SINGLEBACKSLASH)
    End Function

    Public Function GetDataPath() As String
        Dim path As String = GetRootPath() & ConfigurationSettings.AppSettings("ministatnet.datapath")
        Return path.Replace(DOUBLEBACKSLASH, SINGLEBACKSLASH)
    End Function

    Public Function GetImagePath() As String
        Dim path As String = GetRootPath() & ConfigurationSettings.AppSettings("ministatnet.imagepath")
        Return path.Replace(DOUBLEBACKSLASH, SINGLEBACKSLASH)
    End Function

    Public Function GetGraphPath() As String
        Dim path As String = GetRootPath() & ConfigurationSettings.AppSettings("ministatnet.graphpath")
        Return path.Replace(DOUBLEBACKSLASH, SINGLEBACKSLASH)
    End Function

    Public Function GetDataFolder() As String
        Return ConfigurationSettings.AppSettings("ministatnet.datafolder")
    End Function

    Public Function GetImageFolder() As String
        Return ConfigurationSettings.AppSettings("ministatnet.imagefolder")
    End Function

    Public Function GetGraphFolder() As String
        Return ConfigurationSettings.AppSettings("ministatnet.graphfolder")
    End Function

    ''' <summary>
    ''' When logging is enabled, appends one tab-separated line (time, "reports", source, message)
    ''' to the error file. The writer is created before the Try, so a failure to open the file
    ''' reaches the caller. Once the file is open, Finally closes it even if the write fails.
    ''' </summary>
    Public Sub ErrorCatch(ByVal sSource As String, ByVal sMsg As String, Optional ByVal bLogMessage As Boolean = True)
        'Check web.config key for logerrors = true or false. If true log errors
        Dim sFilePath As String = GetErrorPath()
        Dim sw As StreamWriter

        If site.LogErrors Then
            sw = New StreamWriter(sFilePath, True)
            Try
                sMsg = DateTime.Now.ToString & vbTab & "reports " & vbTab & sSource & vbTab & sMsg
                sw.WriteLine(sMsg)
            Finally
                sw.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ten colours repeat by the last digit of i, so slice 13 gets the same colour as slice 3.
    ''' Values outside 0 to 59, including negatives, match no case and return the default, empty
    ''' Color.
    ''' </summary>
    Public Function SelectColor(ByVal i As Integer) As Drawing.Color
        Select Case i
            Case 0, 10, 20, 30, 40, 50
                Return System.Drawing.ColorTranslator.FromHtml("#2587C4")
            Case 1, 11, 21, 31, 41, 51
                Return System.Drawing.ColorTranslator.FromHtml("#BF0000")
            Case 2, 12, 22, 32, 42, 52
                Return System.Drawing.ColorTranslator.FromHtml("#00247C")
            Case 3, 13, 23, 33, 43, 53
                Return System.Drawing.ColorTranslator.FromHtml("#008900")
            Case 4, 14, 24, 34, 44, 54
                Return System.Drawing.ColorTranslator.FromHtml("#E95D0F")
            Case 5, 15, 25, 35, 45, 55
                Return System.Drawing.ColorTranslator.FromHtml("#1160B8")
            Case 6, 16, 26, 36, 46, 56
                Return System.Drawing.ColorTranslator.FromHtml("#AC12CD")
            Case 7, 17, 27, 37, 47, 57
                Return System.Drawing.ColorTranslator.FromHtml("#FF9900")
            Case 8, 18, 28, 38, 48, 58
                Return System.Drawing.ColorTranslator.FromHtml("#1E8510")
            Case 9, 19, 29, 39, 49, 59
                Return System.Drawing.ColorTranslator.FromHtml("#8A2BE2")
        End Select
    End Function

    ''' <summary>
    ''' Returns False for Nothing, for DBNull, or for anything whose string form is empty after
    ''' trimming. For example, "  " gives False, while 0 gives True because it converts to "0".
    ''' </summary>
    Public Function HasValue(ByVal value As Object) As Boolean
        If IsNothing(value) Then
            Return False
        End If
        If IsDBNull(value) Then
            Return False
        End If
        If Len(Trim(Convert.ToString(value))) <= 0 Then
            Return False
        End If
        Return True
    End Function

    Public Class MiniStatException
        Inherits ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Module
