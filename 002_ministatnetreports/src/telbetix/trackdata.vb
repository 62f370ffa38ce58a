' Reads site traffic statistics through one shared OleDb connection and renders them as JPEG
' charts. site.DBType picks the back end: "0" runs stored procedures qualified with the database
' name and passes the site key as an input parameter, while "1" runs fixed SELECT statements.
' GetSql and GetSqlX map a report type to that command text for SelectData and SelectTopX.
' SelectTotals returns a totals object of strings from either back end. BarChartTotalsWeek and
' PieChart fill a DataSet through SelectData, draw bars or a pie with a legend, and save the image
' under functions.GetGraphPath(). The methods that query catch and log their errors through
' functions.ErrorCatch; Deinitialize closes and releases the connection, after which those methods
' can no longer be used.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Data

Namespace telbetix
Public Class TrackData

    ''' <summary>
    ''' Shared by every method that queries, and opened on demand when its state is Closed. Readers
    ''' made with CommandBehavior.CloseConnection close it again, so the next call finds it Closed
    ''' and reopens it. It lives until Deinitialize.
    ''' </summary>
    Private DBConn As New Data.OleDb.OleDbConnection(site.DBConnectionString)

    ''' <summary>
    ''' For the Access back end (DBType "1") the site key is written into TEMP_SITE as soon as the
    ''' object is built, so this write happens before any other method of the new object queries.
    ''' The SQL Server back end passes the key as a parameter on each call instead.
    ''' </summary>
    Public Sub New()
        If site.DBType = "1" Then
            UpdateAccessSiteKey()
        End If
    End Sub

    ''' <summary>
    ''' Closes DBConn if it is open, disposes it and sets it to Nothing. A second call does nothing
    ''' because of the Nothing check, but any method that touches DBConn.State afterwards fails.
    ''' </summary>
    Public Sub Deinitialize()
        If Not (DBConn Is Nothing) Then
            If DBConn.State = ConnectionState.Open Then
                DBConn.Close()
            End If
            DBConn.Dispose()
            DBConn = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets SiteKey on every row of TEMP_SITE, because the UPDATE has no WHERE clause. The
    ''' connection is left open for later calls.
    ''' </summary>
    Public Sub UpdateAccessSiteKey()

        Dim DBCmd As New Data.OleDb.OleDbCommand
        Dim strSql As String = "UPDATE TEMP_SITE SET SiteKey=?"

        Try
            If DBConn.State = ConnectionState.Closed Then
                DBConn.Open()
            End If

            DBCmd.CommandType = System.Data.CommandType.Text
            DBCmd.CommandText = strSql
            ' OleDb binds parameters by position, so this single parameter fills the one ?
            ' placeholder whatever its name. A SiteKey that cannot convert to Int32 throws here
            ' and goes to the Catch.
            DBCmd.Parameters.Add(New Data.OleDb.OleDbParameter("@pSiteKey", OleDb.OleDbType.Integer)).Value = Convert.ToInt32(site.SiteKey)
            DBCmd.Connection = DBConn
            DBCmd.ExecuteNonQuery()

        Catch ex As Exception
            ' Whether this is logged follows site.LogErrors; every other method in the class
            ' passes True.
            functions.ErrorCatch("UpdateAccessSiteKey()", ex.Message & " SQL: [ " & strSql & " ]", site.LogErrors)
        Finally
            DBCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Maps a report type to command text for SelectData. For "0" it gives a stored procedure name
    ''' qualified with site.DBDatabase and dbo; for "1" it gives a SELECT of a whole saved table or
    ''' query. An unlisted type or DBType leaves sReturn unassigned, so Nothing is returned. "hits"
    ''' has a case only on the Access side.
    ''' </summary>
    Public Function GetSql(ByVal type As String, ByVal sDbType As String) As String

        Dim sReturn As String

        If sDbType = "0" Then
            Select Case type
        
                Case "searchstrings"
                    ' With DBDatabase "stats" this gives
                    ' [stats].[dbo].[ministatnet_SelectSearchStrings].
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectSearchStrings]"

                Case "browsers"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectBrowsers]"

                Case "domainreferrers"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectDomainReferrers]"

                Case "languages"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectLanguages]"

                Case "platforms"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectPlatforms]"

                Case "totals"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectTotals14]"

            End Select
        End If

        If sDbType = "1" Then
            Select Case type
        
                Case "searchstrings"
                    sReturn = "SELECT * FROM Total_TopSearch"

                Case "browsers"
                    sReturn = "SELECT * FROM Total_TopBrowser"

                Case "domainreferrers"
                    sReturn = "SELECT * FROM Total_DomainReferral"

                Case "hits"
                    sReturn = "SELECT * FROM Total_SelectHitsX"

                Case "languages"
                    sReturn = "SELECT * FROM Total_TopLanguages"

                Case "platforms"
                    sReturn = "SELECT * FROM Total_TopPlatforms"

                Case "totals"
                    sReturn = "SELECT * FROM Total_TopTotals14"

            End Select
        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Same mapping as GetSql, but for the reader that SelectTopX opens. It names the X variants
    ''' and has "recentvisitors" and "hits" for both back ends, but no "totals" case. Unmatched
    ''' input returns Nothing.
    ''' </summary>
    Public Function GetSqlX(ByVal type As String, ByVal sDbType As String) As String

        Dim sReturn As String

        If sDbType = "0" Then
            Select Case type
                Case "recentvisitors"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectRecentVisitorsX]"

                Case "searchstrings"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectSearchStringsX]"

                Case "browsers"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectBrowsersX]"

                Case "domainreferrers"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectDomainReferrersX]"

                Case "hits"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectHitsX]"

                Case "languages"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectLanguagesX]"

                Case "platforms"
                    sReturn = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectPlatformsX]"

            End Select
        End If

        If sDbType = "1" Then
            Select Case type
                Case "recentvisitors"
                    sReturn = "SELECT * FROM Total_TopRecentVisitorsX"

                Case "searchstrings"
                    sReturn = "SELECT * FROM Total_TopSearchStringsX"

                Case "browsers"
                    sReturn = "SELECT * FROM Total_TopBrowsersX"

                Case "domainreferrers"
                    sReturn = "SELECT * FROM Total_TopDomainReferrersX"

                Case "hits"
                    sReturn = "SELECT * FROM Total_SelectHitsX"
        
                Case "languages"
                    ' On Access, languages and platforms give the same query text as in GetSql.
                    sReturn = "SELECT * FROM Total_TopLanguages"

                Case "platforms"
                    sReturn = "SELECT * FROM Total_TopPlatforms"

            End Select
        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Fills the caller's DataSet with the rows for one report type. It returns True only when Fill
    ''' completes. Any failure, including an invalid DBType, is logged and returns False. ds is
    ''' ByRef, but the method only fills it and never replaces it.
    ''' </summary>
    Public Function SelectData(ByVal type As String, ByRef ds As DataSet) As Boolean

        Dim functionReturnValue As Boolean = False

        Dim sSql As String 'Holds the SQL statement
        Dim DBCmd As New Data.OleDb.OleDbCommand
        Dim objdata As New Data.OleDb.OleDbDataAdapter
        Dim strDbType As String = site.DBType

        Try
            ' Error if no appropriate DBType value exists.
            If strDbType <> "0" And strDbType <> "1" Then
                ' Thrown inside the Try, so the Catch below logs it and the caller only sees
                ' False.
                Throw New functions.MiniStatException("Invalid DBType in web.config for this Assembly. DB Type is " & strDbType & ". 0 (MSSQL) or 1 (MSAccess) Expected.")
            End If

            If DBConn.State = ConnectionState.Closed Then
                DBConn.Open()
            End If

            If strDbType = "0" Then

                ' SQL
                DBCmd.CommandType = CommandType.StoredProcedure
                ' If GetSql returns Nothing for this type, the command has no text and Fill fails;
                ' that error is logged.
                DBCmd.CommandText = GetSql(type, strDbType)

                Dim paramSiteKey As New Data.OleDb.OleDbParameter("@pSiteKey", OleDb.OleDbType.Integer, 4)
                paramSiteKey.Direction = ParameterDirection.Input
                ' ToUInt16 accepts only 0 to 65535. A SiteKey outside that range throws, which the
                ' Catch logs, and SelectData returns False.
                paramSiteKey.Value = Convert.ToUInt16(site.SiteKey)
                DBCmd.Parameters.Add(paramSiteKey)

            ElseIf strDbType = "1" Then

                ' ACCESS
                sSql = GetSql(type, strDbType)

                DBCmd.CommandType = CommandType.Text
                DBCmd.CommandText = sSql

            End If

            ' The adapter leaves a connection in the state it found it, so DBConn, opened above,
            ' stays open after Fill.
            objdata.SelectCommand = DBCmd
            DBCmd.Connection = DBConn

            objdata.Fill(ds)
            functionReturnValue = True

        Catch ex As Exception
            ' sSql is set only on the Access path, so for SQL Server the logged SQL is empty.
            functions.ErrorCatch("SelectData()", ex.Message & " Type= [" & type & "] SQL= [" & sSql & "]", True)
        Finally
            objdata.Dispose()
            DBCmd.Dispose()
        End Try

        Return functionReturnValue

    End Function

    ''' <summary>
    ''' Returns a forward-only reader over the top-X rows for a type. Because of
    ''' CommandBehavior.CloseConnection, the caller must close the reader, and that also closes
    ''' DBConn. On any failure the error is logged and the returned reader is Nothing.
    ''' </summary>
    Public Function SelectTopX(ByVal type As String) As Data.OleDb.OleDbDataReader
        Dim objdata As Data.OleDb.OleDbDataReader
        Dim DBCmd As New Data.OleDb.OleDbCommand
        Dim strDbType As String = site.DBType
        Dim strSql As String = ""

        Try
            ' Error if no appropriate DBType value exists.
            If strDbType <> "0" And strDbType <> "1" Then
                Throw New functions.MiniStatException("Invalid DBType in web.config for this Assembly. DB Type is " & strDbType & ". 0 (MSSQL) or 1 (MSAccess) Expected.")
            End If

            If DBConn.State = ConnectionState.Closed Then
                DBConn.Open()
            End If

            If strDbType = "0" Then

                ' SQL
                DBCmd.CommandType = CommandType.StoredProcedure
                DBCmd.CommandText = GetSqlX(type, strDbType)

                Dim paramSiteKey As New Data.OleDb.OleDbParameter("@pSiteKey", OleDb.OleDbType.Integer, 4)
                paramSiteKey.Direction = ParameterDirection.Input
                paramSiteKey.Value = Convert.ToUInt16(site.SiteKey)
                DBCmd.Parameters.Add(paramSiteKey)

            ElseIf strDbType = "1" Then

                ' ACCESS
                DBCmd.CommandType = CommandType.Text
                strSql = GetSqlX(type, strDbType)
                DBCmd.CommandText = strSql

            End If

            DBCmd.Connection = DBConn

            objdata = DBCmd.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception
            functions.ErrorCatch("SelectTopX()", ex.Message & " Type= [" & type & "] SQL= [" & strSql & "]", True)
        Finally
            DBCmd.Dispose()
        End Try

        Return objdata

    End Function

    ''' <summary>
    ''' Dispatches on site.DBType. An invalid value here throws to the caller; the other methods log
    ''' it instead.
    ''' </summary>
    Public Function SelectTotals() As totals

        Dim strDbType As String = site.DBType

        If strDbType = "0" Then
            Return SelectTotalsSql()
        ElseIf strDbType = "1" Then
            Return SelectTotalsAccess()
        Else
          Throw New functions.MiniStatException("Invalid DBType in web.config for this Assembly. DB Type is " & strDbType & ". 0 (MSSQL) or 1 (MSAccess) Expected.")
        End If

    End Function

    ''' <summary>
    ''' Reads the first row of Totals_Hits into a totals object and keeps every value as a trimmed
    ''' string. With no row, the counts stay "0" and both dates stay at today's midnight; any extra
    ''' rows are ignored.
    ''' </summary>
    Public Function SelectTotalsAccess() As totals

        Dim DBCmd As New Data.OleDb.OleDbCommand

        DBCmd.CommandText = "SELECT * FROM Totals_Hits"
        DBCmd.CommandType = CommandType.Text

        Dim paramHits As String = "0" 'Total hits for the site (lifetime of collecion)
        Dim paramUnique As String = "0" 'Total unique hits for the site (lifetime of collecion)
        ' DateTime.Today.ToString formats today at midnight in the current culture, the same form
        ' the real Since values take after rst(...).ToString().
        Dim paramSince As String = DateTime.Today.ToString 'Date/time of earliest hit for this site
        Dim paramToday As String = "0" 'Total hits for today
        Dim paramTodayUnique As String = "0" ' Total unique hits for today
        Dim paramTodaySince As String = DateTime.Today.ToString 'Date/time of earliest hit for today

        Dim rst As Data.OleDb.OleDbDataReader
        Dim objReturn As New totals

        Try
            If DBConn.State = ConnectionState.Closed Then
                DBConn.Open()
            End If


            DBCmd.Connection = DBConn
            ' CloseConnection means the rst.Close() in Finally also closes DBConn.
            rst = DBCmd.ExecuteReader(CommandBehavior.CloseConnection)

            If rst.Read() Then

                paramHits = rst("Hits").ToString()
                paramUnique = rst("UniqueHits").ToString()
                paramSince = rst("Since").ToString()
                paramToday = rst("Today").ToString()
                paramTodayUnique = rst("TodayUnique").ToString()
                paramTodaySince = rst("TodaySince").ToString()

            End If

            objReturn.hits = Trim(paramHits)
            objReturn.since = Trim(paramSince)
            objReturn.today = Trim(paramToday)
            objReturn.todaySince = Trim(paramTodaySince)
            objReturn.todayUnique = Trim(paramTodayUnique)
            objReturn.unique = Trim(paramUnique)

        Catch ex As Exception
            ' After a failure, objReturn is still returned with whatever fields were set before
            ' the error, so callers always get an object.
            functions.ErrorCatch("SelectTotalsAccess()", ex.Message, True)
        Finally
            If Not (rst Is Nothing) Then
                rst.Close()
            End If
            DBCmd.Dispose()
        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Calls the totals stored procedure, which returns its six results through output parameters
    ''' rather than rows. OleDb matches parameters by position, so the order they are added below
    ''' has to follow the procedure's parameter list.
    ''' </summary>
    Public Function SelectTotalsSql() As totals

        Dim DBCmd As New Data.OleDb.OleDbCommand

        ' This is a separate procedure from the ministatnet_SelectTotals14 that GetSql gives for
        ' the "totals" chart data.
        DBCmd.CommandText = "[" & site.DBDatabase & "].[dbo].[ministatnet_SelectTotals]"
        DBCmd.CommandType = CommandType.StoredProcedure

        Dim paramSiteKey As New Data.OleDb.OleDbParameter("@pSiteKey", OleDb.OleDbType.Integer, 4)
        paramSiteKey.Direction = ParameterDirection.Input
        paramSiteKey.Value = Convert.ToUInt16(site.SiteKey)
        DBCmd.Parameters.Add(paramSiteKey)

        Dim paramHits As New Data.OleDb.OleDbParameter("@pHits", OleDb.OleDbType.Integer, 4)
        paramHits.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramHits)

        Dim paramUnique As New Data.OleDb.OleDbParameter("@pUnique", OleDb.OleDbType.Integer, 4)
        paramUnique.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramUnique)

        Dim paramToday As New Data.OleDb.OleDbParameter("@pToday", OleDb.OleDbType.Integer, 4)
        paramToday.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramToday)

        Dim paramTodayUnique As New Data.OleDb.OleDbParameter("@pTodayUnique", OleDb.OleDbType.Integer, 4)
        paramTodayUnique.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramTodayUnique)

        ' The two dates come back as OleDb Date values and become strings in the current culture's
        ' date format below.
        Dim paramSince As New Data.OleDb.OleDbParameter("@pSince", OleDb.OleDbType.Date)
        paramSince.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramSince)

        Dim paramTodaySince As New Data.OleDb.OleDbParameter("@pTodaySince", OleDb.OleDbType.Date)
        paramTodaySince.Direction = ParameterDirection.Output
        DBCmd.Parameters.Add(paramTodaySince)

        Dim objReturn As New totals

        Try
            If DBConn.State = ConnectionState.Closed Then
                DBConn.Open()
            End If

            DBCmd.Connection = DBConn
            ' Output parameter values are filled only once execution completes, which is why they
            ' are read after ExecuteNonQuery.
            DBCmd.ExecuteNonQuery()

            ' Convert.ToString turns a DBNull output into an empty string, so a missing value
            ' becomes "" rather than throwing.
            objReturn.hits = Trim(Convert.ToString(paramHits.Value))
            objReturn.since = Trim(Convert.ToString(paramSince.Value))
            objReturn.today = Trim(Convert.ToString(paramToday.Value))
            objReturn.todaySince = Trim(Convert.ToString(paramTodaySince.Value))
            objReturn.todayUnique = Trim(Convert.ToString(paramTodayUnique.Value))
            objReturn.unique = Trim(Convert.ToString(paramUnique.Value))

        Catch ex As Exception
            functions.ErrorCatch("SelectTotalsSql()", ex.Message, True)
        Finally
            DBCmd.Dispose()
        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Builds hits.jpg from the "totals" report. Column 0 of each row is a date, column 1 hits and
    ''' column 2 visitors. Each row gets one pair of bars, with the visitors bar drawn over the hits
    ''' bar 10 px to its right. A legend of dates with visitors/hits sits at the top right. The
    ''' method returns without drawing when SelectData fails.
    ''' </summary>
    Sub BarChartTotalsWeek()

        Dim DateArray As String() ' Array to hold all dates for the week.
        Dim TypeArray As String() ' Array to hold all types for the week.
        Dim HitsArray As String() ' Array to hold hits for dates specified in DateArray.
        Dim VisitorsArray As String() ' Array to hold hits for dates specified in DateArray.

        Dim x As Int32 '                                    'General purpose loop counter.
        Dim y As Int32
        Dim LoopCount As Int32

        ' Declare variables.
        Dim boolEmptySet As Boolean = False ' Boolean to indicate if result set is empty 

        Dim DBData As New Data.DataSet

        Try

            ' Select Data 
            If Not SelectData("totals", DBData) Then
                DBData.Dispose()
                Exit Sub
            End If

            ' Stays True unless the table has at least two rows. With a single row, a dummy row is
            ' appended after the real one, but LoopCount stays 0, so only the real row is drawn.
            boolEmptySet = True

            ' Setup counting variables.
            If DBData.Tables.Count > 0 Then
                If DBData.Tables(0).Rows.Count > 1 Then
                    ' Example: 7 rows give LoopCount 6, so the arrays hold indexes 0 to 6 and
                    ' seven bar pairs are drawn.
                    LoopCount = DBData.Tables(0).Rows.Count - 1
                    boolEmptySet = False
                End If
            End If

            ' If returned dataset is empty or contains one row insert DUMMY record.
            Dim objRow As DataRow
            ' With zero rows, the dummy row becomes row 0. It is drawn as one pair dated
            ' DateTime.MinValue with value 0, which scales to a 15 px bar.
            If LoopCount < 0 Or boolEmptySet = True Then
                objRow = DBData.Tables(0).NewRow

                'Insert values for the dataset columns.
                objRow.Item(0) = Convert.ToString(DateTime.MinValue)
                objRow.Item(1) = Convert.ToInt16(0)
                objRow.Item(2) = Convert.ToInt16(0)
                If DBData.Tables(0).Rows.Count > 2 Then
                    objRow.Item(3) = "No Data"
                End If


                ' Add the new row to the DataTable's row collection.
                DBData.Tables(0).Rows.Add(objRow)

                ' Setup counting variables.
                If LoopCount <= 0 Then
                    LoopCount = 0
                Else
                    LoopCount += 1
                End If
                boolEmptySet = True
            End If

            ' Re-size arrays
            ReDim DateArray(LoopCount)
            ReDim TypeArray(LoopCount)
            ReDim HitsArray(LoopCount)
            ReDim VisitorsArray(LoopCount)
            Dim High As Integer = 0

            For x = 0 To LoopCount

                ' Get value from result set, place in array and convert to string required by the chart.
                HitsArray(x) = Convert.ToString(DBData.Tables(0).Rows(x).Item(1))
                VisitorsArray(x) = Convert.ToString(DBData.Tables(0).Rows(x).Item(2))
                ' Extract information from result for Chart
                DateArray(x) = Format(Convert.ToDateTime(DBData.Tables(0).Rows(x).Item(0)), "ddd") + "-" + _
                               Format(Convert.ToDateTime(DBData.Tables(0).Rows(x).Item(0)), "MM/dd")
                ' DateArray holds the legend label: abbreviated day name, a dash and MM/dd, with
                ' day names and the date separator following the current culture. TypeArray holds
                ' only MM/dd for the label under each bar.
                TypeArray(x) = Format(Convert.ToDateTime(DBData.Tables(0).Rows(x).Item(0)), "MM/dd")


                ' Check for highest value
                If Convert.ToInt32(HitsArray(x)) > High Then
                    High = Convert.ToInt32(HitsArray(x))
                End If

            Next

        Catch ex As Exception
            functions.ErrorCatch("BarChartTotalsWeek()", ex.Message, True)
        Finally
            DBData.Dispose()
        End Try

        ' Bitmap
        Dim intBmpHeight As Integer = 200
        Dim intBmpWidth As Integer = 600
        ' Fixed 600 x 200 canvas. At 30 px per pair starting at x = 8, fourteen pairs fit left of
        ' the legend column at x = 435.
        Dim objChartBMP As New System.Drawing.Bitmap(intBmpWidth, intBmpHeight)
        ' Legend swatch top-left corner; the text starts 15 px to its right and 1 px lower, and
        ' both move down 10 px per row.
        Dim TextPoint As New PointF(435, 18)
        Dim DotPoint As New PointF(435 + 15, 18 + 1)

        Dim encoderParams As EncoderParameters = New EncoderParameters()
        Dim encoders As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()

        'Create new file from scratch
        Dim objGraphics As Graphics = Graphics.FromImage(objChartBMP)

        ' General page settings
        objGraphics.Clear(ColorTranslator.FromHtml("#DFDFDF"))
        objGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        objGraphics.SmoothingMode = SmoothingMode.AntiAlias

        ' Create the draw/baseline points
        Dim HitsBasePoint As New PointF(0, intBmpHeight)
        Dim VisitorsBasePoint As New PointF(0, intBmpHeight)
        Dim DateBasePoint As New PointF(10, intBmpHeight - 27)

        ' Drawn in reverse row order: position x uses row LoopCount - x, so the last row is the
        ' leftmost pair and the first legend line. The colour comes from the position x.
        For x = 0 To LoopCount

            ' Draw  datasource marker
            objGraphics.FillRectangle(New SolidBrush(Color.Silver), TextPoint.X + 1, TextPoint.Y + 3, 11, 9)
            ' The palette colour is chosen by draw position, so legend swatch x and bar pair x
            ' share a colour.
            objGraphics.FillRectangle(New SolidBrush(functions.SelectColor(x)), TextPoint.X, TextPoint.Y + 2, 10, 8)
            objGraphics.DrawRectangle(Pens.WhiteSmoke, TextPoint.X, TextPoint.Y + 2, 10, 8)
            ' Each legend line is the date label padded to 8 characters, then "(visitors/hits)".
            objGraphics.DrawString(DateArray(LoopCount - x).PadRight(8, " "c) & " (" & VisitorsArray(LoopCount - x) & "/" & HitsArray(LoopCount - x) & ")", New Font("Verdana", 7), New SolidBrush(ColorTranslator.FromHtml("#878787")), DotPoint)

            ' Increment variables and Locations
            TextPoint.Y += 10
            DotPoint.Y += 10

            ' Both values must exceed 100 to use the 1/10 scale, and the choice is made per pair.
            ' Y is the bar top's distance from the bottom edge, and each coloured bar ends at y =
            ' 165. Hits 1200 with visitors 400 give Y 150 and 70, so the bars are 115 and 35 px
            ' tall. Hits 80 uses the 1:1 branch: Y = 130, a 95 px bar.
            If Convert.ToDouble(HitsArray(LoopCount - x)) > 100 And Convert.ToDouble(VisitorsArray(LoopCount - x)) > 100 Then
                HitsBasePoint.Y = Convert.ToInt32(Convert.ToDouble(HitsArray(LoopCount - x)) * 0.1) + 30
                VisitorsBasePoint.Y = Convert.ToInt32(Convert.ToDouble(VisitorsArray(LoopCount - x)) * 0.1) + 30
            Else
                HitsBasePoint.Y = Convert.ToInt32(Convert.ToDouble(HitsArray(LoopCount - x))) + 50
                VisitorsBasePoint.Y = Convert.ToInt32(Convert.ToDouble(VisitorsArray(LoopCount - x))) + 50
            End If

            ' Border
            objGraphics.DrawRectangle(Pens.Silver, (x * 30) + 9, intBmpHeight - HitsBasePoint.Y, 21, HitsBasePoint.Y - 34)
            objGraphics.FillRectangle(New SolidBrush(Color.Silver), (x * 30) + 10, intBmpHeight - HitsBasePoint.Y + 1, 22, HitsBasePoint.Y - 33)

            ' Hits
            objGraphics.FillRectangle(New SolidBrush(functions.SelectColor(x)), (x * 30) + 8, intBmpHeight - HitsBasePoint.Y, 20, HitsBasePoint.Y - 35)
            objGraphics.DrawRectangle(Pens.WhiteSmoke, (x * 30) + 8, intBmpHeight - HitsBasePoint.Y, 20, HitsBasePoint.Y - 35)

            ' Visitors
            objGraphics.DrawRectangle(Pens.Silver, (x * 30) + 19, intBmpHeight - VisitorsBasePoint.Y, 16, VisitorsBasePoint.Y - 34)
            objGraphics.FillRectangle(New SolidBrush(Color.Silver), (x * 30) + 20, intBmpHeight - VisitorsBasePoint.Y + 1, 17, VisitorsBasePoint.Y - 33)
            objGraphics.FillRectangle(New SolidBrush(functions.SelectColor(x)), (x * 30) + 18, intBmpHeight - VisitorsBasePoint.Y, 15, VisitorsBasePoint.Y - 35)
            objGraphics.DrawRectangle(Pens.WhiteSmoke, (x * 30) + 18, intBmpHeight - VisitorsBasePoint.Y, 15, VisitorsBasePoint.Y - 35)

            ' Print text Date
            objGraphics.DrawString(TypeArray(LoopCount - x), New Font("Verdana", 6), New SolidBrush(ColorTranslator.FromHtml("#878787")), DateBasePoint)
            DateBasePoint.X += 30

        Next

        ' Define the quality of the image output
        ' Save the bitmap as a JPG file with a quality of 100
        Dim myEncoderParameter As EncoderParameter
        Dim myImageCodecInfo As ImageCodecInfo

        Dim quality As Long = 100L
        ' EncoderParameters() holds a single slot, filled here with quality 100 for the JPEG
        ' encoder.
        myEncoderParameter = New EncoderParameter(Encoder.Quality, quality)
        encoderParams.Param(0) = myEncoderParameter

        ' Loop through the encoders and find the JPEG one
        For y = 0 To encoders.Length - 1
            ' The encoder is matched by its FormatDescription. If none matches, myImageCodecInfo
            ' stays Nothing and no file is written.
            If (encoders(y).FormatDescription.Equals("JPEG")) Then
                myImageCodecInfo = encoders(y)
                Exit For
            End If
        Next y

        ' Save the image
        If Not (myImageCodecInfo Is Nothing) Then
            ' Overwrites hits.jpg in the graph folder on each call.
            objChartBMP.Save(functions.GetGraphPath() & "hits" & ".jpg", myImageCodecInfo, encoderParams)
        End If

        ' Close and cleanup
        objChartBMP.Dispose()
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a pie chart for one report type, with a legend, and saves it as the type's name with
    ''' .jpg in the graph folder. Column 0 of each row is the count and column 1 the label. Each
    ''' slice's share is its count over the sum of all counts.
    ''' </summary>
    Sub PieChart(ByVal type As String)

        ' Declare variables.
        Dim ValueArray As String()  'Array to hold all values 
        Dim DescArray As String()  'Array to hold all descriptions
        Dim x As Int32 '                                    'General purpose loop counter.
        Dim DBData As New Data.DataSet

        Dim LoopCount As Int32
        Dim DataCount As Integer = 0


        Dim boolEmptySet As Boolean = False

        ' Result set details
        Dim rsType As String

        ' Select Data 
        Try
            ' Only these five types load data. Any other type, or a failed SelectData, leaves DBData
            ' without tables; the failure at Tables(0) is logged below and nothing is drawn.
            Select Case type
                Case "browsers"
                    SelectData(type, DBData)
                    rsType = "Browsers"

                Case "languages"
                    SelectData(type, DBData)
                    rsType = "Languages"

                Case "platforms"
                    SelectData(type, DBData)
                    rsType = "Platforms"

                Case "domainreferrers"
                    SelectData(type, DBData)
                    rsType = "Domain Referrers"

                Case "searchstrings"
                    SelectData(type, DBData)
                    rsType = "Search Strings"

            End Select

            ' Setup counting variables.
            LoopCount = DBData.Tables(0).Rows.Count - 1

            ' If returned dataset is empty or contains one row insert DUMMY record.
            Dim objRow As DataRow
            If LoopCount < 0 Then
                objRow = DBData.Tables(0).NewRow

                'Insert values for the dataset columns.
                objRow.Item(0) = Convert.ToInt16(100)
                objRow.Item(1) = "No Data"

                ' Add the new row to the DataTable's row collection.
                DBData.Tables(0).Rows.Add(objRow)

                LoopCount += 1
                boolEmptySet = True
            End If

            ' Re-size  arrays
            ReDim DescArray(LoopCount)
            ReDim ValueArray(LoopCount)

            For x = 0 To LoopCount

                ValueArray(x) = System.Web.HttpUtility.UrlDecode(Convert.ToString(DBData.Tables(0).Rows(x).Item(0)))
                DescArray(x) = Convert.ToString(DBData.Tables(0).Rows(x).Item(1))

                ' Count total hits
                DataCount += Convert.ToInt32(DBData.Tables(0).Rows(x).Item(0))

            Next

        Catch ex As Exception
            functions.ErrorCatch("PieChart()", ex.Message, True)
            ' Exit Sub still runs the Finally block, so DBData is disposed and no image is
            ' written.
            Exit Sub
        Finally
            DBData.Dispose()
        End Try

        ' Calculate percentages
        For x = 0 To LoopCount

            ' Calculate the percentage of the series item
            Dim Percentage As Double = Math.Round(Convert.ToDouble(ValueArray(x)) / DataCount * 100, 1)

            ' Format the percentage value with a decimal point and a percent sign
            Dim PercentageValue As String = Convert.ToString(IIf(Percentage < 0.1, "<0.1", Percentage))
            ' The check looks for "." as the decimal separator. Examples: 5 gives "05.0%", 12.3
            ' gives "12.3%", 100 gives "100.0%", and a share that rounds to 0.0 gives "<0.1%".
            If PercentageValue.IndexOf(".") < 1 Then
                ' Add a decimal place and a percent sign to the incoming number so all are conisistent
                PercentageValue = (PercentageValue + ".0").PadLeft(4, "0"c) + "%"
            Else
                ' Add a percent sign to the incoming number
                PercentageValue = PercentageValue.PadLeft(4, "0"c) + "%"
            End If

            ' An empty result set shows a zero percentage
            If boolEmptySet Then
                PercentageValue = "0.00 %"
            End If

            ' The two PadRight calls together pad to 8 characters. "05.0%" becomes "05.0%" plus 3
            ' spaces before the label, and "100.0%" gets 2 spaces.
            DescArray(x) = PercentageValue.PadRight(5, " "c).PadRight(8, " "c) & DescArray(x)

        Next

        ' Height of the chart based on the number of items
        Dim highElement As Integer = Math.Max(LoopCount * 19, 155 + LoopCount * 10)

        ' Minimum values
        If highElement < 245 Then
            ' A height of 245 leaves room for the pie plus 10 legend lines from y = 140 at 10 px
            ' each. Larger sets keep room for every legend line, and grow by 19 px per item once
            ' that is more, e.g. 20 rows give 19 * 19 = 361.
            highElement = 245
        End If

        ' Create Bitmap
        Dim objChartBMP As New System.Drawing.Bitmap(240, highElement)

        ' Create Moveable Locations
        Dim DotPoint As New PointF(0, 140)
        ' The legend starts at y = 140, below the pie drawn from y = 0, with swatches at x = 0 and
        ' text at x = 15.
        Dim TextPoint As New PointF(15, 140)
        ' Running start angle in degrees for the next slice. GDI+ measures from the positive x
        ' axis, clockwise.
        Dim sngStart As Single = 0F


        ' Create Floats + encoding
        Dim sngProportion As Single = 0F
        Dim encoderParams As EncoderParameters = New EncoderParameters()
        Dim encoders As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()

        'Create new file from scratch
        Dim objGraphics As Graphics = Graphics.FromImage(objChartBMP)

        ' General page settings
        objGraphics.Clear(ColorTranslator.FromHtml("#DFDFDF"))
        objGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        objGraphics.SmoothingMode = SmoothingMode.AntiAlias

        For x = 0 To LoopCount

            ' Draw datasource marker
            objGraphics.FillRectangle(New SolidBrush(Color.Silver), DotPoint.X + 1, DotPoint.Y + 1, 11, 9)

            ' An empty report draws its one legend swatch and text in black, instead of the
            ' palette colour and grey text.
            If boolEmptySet Then
                objGraphics.FillRectangle(New SolidBrush(ColorTranslator.FromHtml("#000000")), DotPoint.X, DotPoint.Y, 10, 8)
                objGraphics.DrawRectangle(Pens.WhiteSmoke, DotPoint.X, DotPoint.Y, 10, 8)
                'Print text 
                objGraphics.DrawString(DescArray(x), New Font("Verdana", 7), New SolidBrush(ColorTranslator.FromHtml("#000000")), TextPoint)
            Else
                objGraphics.FillRectangle(New SolidBrush(functions.SelectColor(x)), DotPoint.X, DotPoint.Y, 10, 8)
                objGraphics.DrawRectangle(Pens.WhiteSmoke, DotPoint.X, DotPoint.Y, 10, 8)
                'Print text 
                objGraphics.DrawString(DescArray(x), New Font("Verdana", 7), New SolidBrush(ColorTranslator.FromHtml("#878787")), TextPoint)
            End If

            ' Increment variables
            DotPoint.Y += 10

            ' Increment Location
            TextPoint.Y += 10

        Next


        ' Draw pie background + border
        objGraphics.FillPie(New SolidBrush(Color.Silver), 60, 2, Convert.ToInt32(121.8 + 0.7), Convert.ToInt32(121.8 + 0.7 + 0.7), 360, 360)
        ' Two full 360 degree ellipses go under the slices: a silver one offset right and down as
        ' a shadow, then a WhiteSmoke base.
        objGraphics.FillPie(New SolidBrush(Color.WhiteSmoke), 58, 1, Convert.ToInt32(121.8), Convert.ToInt32(121.8 + 0.7), 360, 360)

        ' Draw via standard coordinates
        For x = 0 To LoopCount

            ' Calculate proportion
            sngProportion = Convert.ToInt32(Convert.ToDouble(ValueArray(x)) / DataCount * 360)

            ' The sweep computed above is the share of 360 rounded to whole degrees. For example,
            ' counts 1, 1 and 2 give 90, 90 and 180, and adding each sweep to sngStart places the
            ' next slice.
            If boolEmptySet Then
                objGraphics.FillPie(New SolidBrush(ColorTranslator.FromHtml("#000000")), 57, 0, Convert.ToInt32(121.1), Convert.ToInt32(121.8 + 0.7), sngStart, sngProportion)
            Else
                ' Each slice takes the palette colour of its row index, matching its legend
                ' swatch, and gets a white outline.
                objGraphics.FillPie(New SolidBrush(functions.SelectColor(x)), 57, 0, Convert.ToInt32(121.1), Convert.ToInt32(121.8 + 0.7), sngStart, sngProportion)
                objGraphics.DrawPie(Pens.White, 57, 0, Convert.ToInt32(121.1), Convert.ToInt32(121.8 + 0.7), sngStart, sngProportion)
            End If

            ' Increment the proportion
            sngStart += sngProportion

        Next x


        ' Define the quality of the image output
        ' Save the bitmap as a JPG file with a quality of 100
        Dim myEncoderParameter As EncoderParameter
        Dim myImageCodecInfo As ImageCodecInfo

        ' Set the encoder to use
        myEncoderParameter = New EncoderParameter(Encoder.Quality, 100L)
        encoderParams.Param(0) = myEncoderParameter

        ' Loop through the encoders and find the JPEG one
        For x = 0 To encoders.Length - 1
            ' Same JPEG lookup as in BarChartTotalsWeek; without a match nothing is saved.
            If (encoders(x).FormatDescription.Equals("JPEG")) Then
                myImageCodecInfo = encoders(x)
                Exit For
            End If
        Next x

        ' Save the image
        If Not (myImageCodecInfo Is Nothing) Then
            ' The file name is the type argument itself, so each report type has its own image,
            ' overwritten on the next call.
            objChartBMP.Save(functions.GetGraphPath() & type & ".jpg", myImageCodecInfo, encoderParams)
        End If

        ' Close and cleanup
        DBData.Dispose()
        objChartBMP.Dispose()
        objGraphics.Dispose()

    End Sub

End Class
End Namespace
