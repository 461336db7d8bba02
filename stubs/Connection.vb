' Stand-in for the framework's connection (ISAFConnect) over one SQLite database file. The
' project's SQL is SQL Server's; before SQLite runs it, the few forms the project sends are
' rewritten here.

Namespace Mellaria.SAF.SAFHost

    Public Class SAFConnection
        Implements ISAFConnect, IDisposable

        Private ReadOnly mDb As SqliteConnection
        Private ReadOnly mServer As SAFServer

        Public Sub New(ByVal pFile As String)
            mDb = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = pFile}.ToString())
            mDb.Open()
            mDb.CreateFunction("newid", Function() Guid.NewGuid().ToString())
            mDb.CreateFunction("CStr", Function(pValue As Object) If(pValue Is Nothing OrElse TypeOf pValue Is DBNull, Nothing, Convert.ToString(pValue, CultureInfo.InvariantCulture)))
            ' One-row inserts by the thousand (the day table) stay at seconds.
            Run("PRAGMA journal_mode=MEMORY")
            Run("PRAGMA synchronous=OFF")
            mServer = New SAFServer(Me)
        End Sub

        Public ReadOnly Property Parent() As Object Implements ISAFConnect.Parent
            Get
                Return mServer
            End Get
        End Property

        Public Function GetISAFObjectImpl() As ISAFObject Implements ISAFConnect.GetISAFObjectImpl
            Return New SAFObjectImpl(Me)
        End Function

        ''' <summary>Runs the statement; the mode changes nothing here, every statement runs at once.</summary>
        Public Function ExecuteSQL(ByVal pSQL As String, Optional ByVal pMode As SQLExecuteEnum = 0) As Object Implements ISAFConnect.ExecuteSQL
            Return Run(pSQL)
        End Function

        ''' <summary>OPTVALUE of the SAFUserOption row of that user, category and name, else the default.</summary>
        Public Function GetOption(ByVal pUser As Integer, ByVal pCategory As String, ByVal pName As String, ByVal pDefault As Object, Optional ByVal pFlag As Boolean = False) As Object Implements ISAFConnect.GetOption
            Dim vRows As List(Of Dictionary(Of String, Object))
            Try
                vRows = Read("SELECT OPTVALUE FROM SAFUserOption WHERE IDSAFUSER=@p0 AND CATEGORY=@p1 AND NAME=@p2", pUser, pCategory, pName)
            Catch ex As SqliteException
                Return pDefault
            End Try
            If vRows.Count = 0 OrElse vRows(0)("OPTVALUE") Is Nothing Then Return pDefault
            Return vRows(0)("OPTVALUE")
        End Function

        Public Function GetUserOption(ByVal pUser As Integer, ByVal pCategory As String, ByVal pName As String, ByVal pDefault As Object, Optional ByVal pFlag As Boolean = False) As Object Implements ISAFConnect.GetUserOption
            Return GetOption(pUser, pCategory, pName, pDefault, pFlag)
        End Function

        Public Function Execute(ByVal pName As String, ByVal pParams As ISAFParams) As Object Implements ISAFConnect.Execute
            If pName = "Translate" Then Return mServer.Translate(CStr(pParams.Value("Text")), pParams.Value("From"), pParams.Value("To"))
            Return Nothing
        End Function

        ''' <summary>Runs a statement with values @p0, @p1...; a statement SQLite has no form for
        ''' is skipped (-1).</summary>
        Friend Function Run(ByVal pSQL As String, ByVal ParamArray pValues() As Object) As Integer
            Dim vSQL As String = ToSQLite(pSQL)
            If vSQL Is Nothing Then Return -1
            Using vCommand As SqliteCommand = NewCommand(vSQL, pValues)
                Return vCommand.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>All rows of a query, each by column name (any case); NULL reads as Nothing.</summary>
        Friend Function Read(ByVal pSQL As String, ByVal ParamArray pValues() As Object) As List(Of Dictionary(Of String, Object))
            Dim vRows As New List(Of Dictionary(Of String, Object))
            Using vCommand As SqliteCommand = NewCommand(ToSQLite(pSQL), pValues), vReader As SqliteDataReader = vCommand.ExecuteReader()
                While vReader.Read()
                    Dim vRow As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i As Integer = 0 To vReader.FieldCount - 1
                        vRow(vReader.GetName(i)) = If(vReader.IsDBNull(i), Nothing, vReader.GetValue(i))
                    Next
                    vRows.Add(vRow)
                End While
            End Using
            Return vRows
        End Function

        Private Function NewCommand(ByVal pSQL As String, ByVal pValues() As Object) As SqliteCommand
            Dim vCommand As SqliteCommand = mDb.CreateCommand()
            vCommand.CommandText = pSQL
            For i As Integer = 0 To pValues.Length - 1
                vCommand.Parameters.AddWithValue("@p" & i, If(pValues(i), DBNull.Value))
            Next
            Return vCommand
        End Function

        ''' <summary>The project's SQL Server forms in SQLite's words: N'..' literals, TOP n, dbo.,
        ''' UPDATE alias ... FROM table alias, DROP INDEX inside IF EXISTS; ALTER COLUMN gives Nothing
        ''' (SQLite columns take any type).</summary>
        Friend Shared Function ToSQLite(ByVal pSQL As String) As String
            Const Flags As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            If Regex.IsMatch(pSQL, "^\s*ALTER\s+TABLE\s+\S+\s+ALTER\s+COLUMN\b", Flags) Then Return Nothing
            Dim vMatch As Match = Regex.Match(pSQL, "^\s*IF\s+EXISTS\s*\(.*\)\s*DROP\s+INDEX\s+(\w+)\s+ON\s+\S+\s*$", Flags)
            If vMatch.Success Then Return "DROP INDEX IF EXISTS " & vMatch.Groups(1).Value
            Dim vSQL As String = Regex.Replace(pSQL, "(?<![\w'])N'", "'")
            vSQL = Regex.Replace(vSQL, "\bdbo\.", "", Flags)
            vSQL = Regex.Replace(vSQL, "\bSELECT\s+TOP\s+(\d+)\s+([^()]*?)\s*(?=\)|$)", "SELECT $2 LIMIT $1", Flags)
            vMatch = Regex.Match(vSQL, "^\s*UPDATE\s+(\w+)\s+SET\s+(.*?)\s+FROM\s+(\w+)\s+\1\b\s*(?:,\s*(.*?))?\s+WHERE\s+(.*)$", Flags)
            If vMatch.Success Then
                Dim vGroups As GroupCollection = vMatch.Groups
                vSQL = "UPDATE " & vGroups(3).Value & " AS " & vGroups(1).Value & " SET " & vGroups(2).Value &
                    If(vGroups(4).Success, " FROM " & vGroups(4).Value, "") & " WHERE " & vGroups(5).Value
            End If
            Return vSQL
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mDb.Dispose()
        End Sub
    End Class

End Namespace
