' Stand-in for System.Data.OleDb, which Mono does not implement. It hands every command on to
' SQLite through Mono.Data.Sqlite and holds only the members that TrackData calls and that the
' binding of the returned reader needs. Not the OLE DB provider: no Jet, no SQL Server.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Date] = 7
        [Integer] = 3
    End Enum

    ''' <summary>
    ''' Opens the SQLite file that an OLE DB connection string names: "Data Source=file" (Jet), or
    ''' "server=folder;database=name" (SQLOLEDB) for folder/name.db. Relative paths are taken
    ''' from the application's folder.
    ''' </summary>
    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Inner As New SqliteConnection()
        ' As in OLE DB, a reader left open keeps the connection busy until it is closed.
        Friend Reader As SqliteDataReader
        Private ReadOnly ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Private Shared Function Setting(ByVal cs As String, ByVal key As String) As String
            Dim m As Match = Regex.Match(cs, "(?:^|;)\s*" & key & "\s*=([^;]*)", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value.Trim(), Nothing)
        End Function

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Dim file As String = Setting(ConnectionString, "Data Source")
            If file Is Nothing Then
                file = Path.Combine(Setting(ConnectionString, "server"), Setting(ConnectionString, "database") & ".db")
            End If
            Inner.ConnectionString = "Data Source=" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file) & ";FailIfMissing=True"
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Value As Object
        Public Direction As ParameterDirection = ParameterDirection.Input
        Public ReadOnly ParameterName As String

        Public Sub New(ByVal name As String, ByVal type As OleDbType)
            ParameterName = name
        End Sub

        Public Sub New(ByVal name As String, ByVal type As OleDbType, ByVal size As Integer)
            ParameterName = name
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.ObjectModel.Collection(Of OleDbParameter)

        Public Shadows Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            MyBase.Add(parameter)
            Return parameter
        End Function
    End Class

    ''' <summary>
    ''' Text commands run as written, their input parameters bound to the "?" markers by position.
    ''' A stored procedure "[db].[dbo].[name]" writes its @pSiteKey input into TEMP_SITE and then
    ''' selects from the view called name; its output parameters take the first row's columns in
    ''' order.
    ''' </summary>
    Public Class OleDbCommand
        Implements IDisposable

        Public CommandText As String
        Public CommandType As CommandType = CommandType.Text
        Public Connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection

        Friend Function Prepare() As SqliteCommand
            If Connection.Reader IsNot Nothing AndAlso Not Connection.Reader.IsClosed Then
                Throw New InvalidOperationException("There is already an open DataReader associated with this Connection which must be closed first.")
            End If
            Dim cmd As SqliteCommand = Connection.Inner.CreateCommand()
            If CommandType = CommandType.StoredProcedure Then
                Using siteKey As SqliteCommand = Connection.Inner.CreateCommand()
                    siteKey.CommandText = "UPDATE TEMP_SITE SET SiteKey=?"
                    For Each p As OleDbParameter In Parameters
                        If p.ParameterName = "@pSiteKey" Then siteKey.Parameters.Add(New SqliteParameter With {.Value = Convert.ToInt32(p.Value)})
                    Next
                    siteKey.ExecuteNonQuery()
                End Using
                Dim names As MatchCollection = Regex.Matches(CommandText, "\[([^\]]*)\]")
                cmd.CommandText = "SELECT * FROM [" & names(names.Count - 1).Groups(1).Value & "]"
            Else
                cmd.CommandText = CommandText
                For Each p As OleDbParameter In Parameters
                    cmd.Parameters.Add(New SqliteParameter With {.Value = p.Value})
                Next
            End If
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = Prepare()
                If CommandType <> CommandType.StoredProcedure Then Return cmd.ExecuteNonQuery()
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Dim column As Integer = 0
                        For Each p As OleDbParameter In Parameters
                            If p.Direction = ParameterDirection.Output Then
                                p.Value = reader.GetValue(column)
                                column += 1
                            End If
                        Next
                    End If
                End Using
                Return -1
            End Using
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Connection.Reader = Prepare().ExecuteReader(behavior)
            Return New OleDbDataReader(Connection.Reader)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Reads rows by column name; as a data source it gives one record a row, which DataGrid and
    ''' DataList bind to by column name.
    ''' </summary>
    Public Class OleDbDataReader
        Implements Collections.IEnumerable

        Private ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner(name)
            End Get
        End Property

        Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return New DbEnumerator(Inner, True)
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Using adapter As New SqliteDataAdapter(SelectCommand.Prepare())
                Return adapter.Fill(dataSet)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
