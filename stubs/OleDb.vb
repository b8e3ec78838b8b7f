' Stand-in for the Access database engine's OLE DB provider (Microsoft.ACE.OLEDB.12.0).
' That provider is a Windows DLL, and Mono's System.Data.OleDb has no provider behind it.
' These classes keep the names and members the program uses and run the program's Access SQL
' on an SQLite file (the connection string's Data Source) through Mono.Data.Sqlite. Before it
' runs, the SQL is translated: positional ? parameters, #date# literals, [alias.column] names
' and TRANSFORM ... PIVOT crosstabs become their SQLite equivalents.
' Code in namespace ixroRia that writes OleDb.OleDbCommand finds these before System.Data's.
Imports System.Data
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ixroRia.OleDb

    ' Thrown for every error of the engine, with the engine's message.
    Public Class OleDbException
        Inherits DbException
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

    ' A connection to the database file named by Data Source.
    Public Class OleDbConnection
        Private mConnectionString As String
        Friend Inner As SqliteConnection
        Public Sub New(connectionString As String)
            mConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property

        ' Opens the file. A file that does not exist yet is made and given the statements of the
        ' .sql file of the same base name beside the program: the empty database the program ships.
        Public Sub Open()
            If State = ConnectionState.Open Then Return
            Dim strFile As String = ""
            Dim bolNew As Boolean = False
            Try
                Dim csb As New DbConnectionStringBuilder() With {.ConnectionString = mConnectionString}
                If csb.ContainsKey("Data Source") Then strFile = CStr(csb("Data Source"))
                If strFile = "" Then Throw New OleDbException("The connection string names no Data Source.")
                Dim strInit As String = ""
                If Not File.Exists(strFile) Then
                    Dim strSqlFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileNameWithoutExtension(strFile) & ".sql")
                    If Not File.Exists(strSqlFile) Then
                        Throw New OleDbException("Could not find file '" & strFile & "', nor the schema '" & strSqlFile & "' to make it from.")
                    End If
                    strInit = File.ReadAllText(strSqlFile)
                    bolNew = True
                End If
                Inner = New SqliteConnection(New SqliteConnectionStringBuilder() With {.DataSource = strFile}.ConnectionString)
                Inner.Open()
                If bolNew Then
                    Using cmd As New SqliteCommand(strInit, Inner)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Catch ex As Exception
                Close()
                ' A file made here but not given its schema would be taken as ready next time.
                If bolNew AndAlso File.Exists(strFile) Then
                    Try : File.Delete(strFile) : Catch : End Try
                End If
                If TypeOf ex Is OleDbException Then Throw
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Dispose()
            Inner = Nothing
        End Sub
    End Class

    ' Parameter values in the order added; Access OLE DB parameters are positional.
    Public Class OleDbParameterCollection
        Friend Values As New List(Of Object)
        ' The name is ignored: the n-th value fills the n-th ? mark.
        Public Sub AddWithValue(parameterName As String, value As Object)
            Values.Add(If(value, DBNull.Value))
        End Sub

        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteReader() As OleDbDataReader
            Try
                Dim cmd As SqliteCommand = Build()
                Return New OleDbDataReader(cmd, cmd.ExecuteReader())
            Catch ex As Exception When Not TypeOf ex Is OleDbException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteNonQuery() As Integer
            Try
                Using cmd As SqliteCommand = Build()
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception When Not TypeOf ex Is OleDbException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Parameters.Clear()
        End Sub

        ' Translates CommandText to SQLite and binds the values.
        Private Function Build() As SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New OleDbException("The command needs an open connection.")
            End If
            Dim intMarks As Integer = 0
            Dim strSQL As String = Translate(CommandText, intMarks)
            If intMarks > Parameters.Values.Count Then
                Throw New OleDbException("No value given for one or more required parameters.")
            End If
            Dim pivots As New List(Of Object)
            If Regex.IsMatch(Mask(strSQL), "^\s*TRANSFORM\b", RegexOptions.IgnoreCase) Then
                strSQL = Crosstab(strSQL, intMarks, pivots)
            End If
            Return NewCommand(strSQL, intMarks, pivots)
        End Function

        ' @p0.. are the ? marks in order, @v0.. the crosstab's column values.
        Private Function NewCommand(strSQL As String, intMarks As Integer, pivots As List(Of Object)) As SqliteCommand
            Dim cmd As New SqliteCommand(strSQL, Connection.Inner)
            For i As Integer = 0 To intMarks - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, Parameters.Values(i)))
            Next
            For i As Integer = 0 To pivots.Count - 1
                cmd.Parameters.Add(New SqliteParameter("@v" & i, pivots(i)))
            Next
            Return cmd
        End Function

        ' Access SQL to SQLite: ? -> @p0.., #date# -> 'date', [a.b] -> [a].[b], no trailing ;.
        ' Quoted text is copied as it is.
        Private Shared Function Translate(strSQL As String, ByRef intMarks As Integer) As String
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < strSQL.Length
                Dim c As Char = strSQL(i)
                Dim j As Integer = -1
                If c = "'"c OrElse c = """"c Then
                    j = strSQL.IndexOf(c, i + 1)
                    Do While j > 0 AndAlso j + 1 < strSQL.Length AndAlso strSQL(j + 1) = c
                        j = strSQL.IndexOf(c, j + 2)
                    Loop
                    If j < 0 Then j = strSQL.Length - 1
                    sb.Append(strSQL, i, j - i + 1)
                ElseIf c = "#"c AndAlso strSQL.IndexOf("#"c, i + 1) > 0 Then
                    j = strSQL.IndexOf("#"c, i + 1)
                    sb.Append("'").Append(strSQL.Substring(i + 1, j - i - 1).Replace("'", "''")).Append("'")
                ElseIf c = "["c AndAlso strSQL.IndexOf("]"c, i + 1) > 0 Then
                    j = strSQL.IndexOf("]"c, i + 1)
                    sb.Append("[").Append(strSQL.Substring(i + 1, j - i - 1).Replace(".", "].[")).Append("]")
                ElseIf c = "?"c Then
                    sb.Append("@p" & intMarks)
                    intMarks += 1
                Else
                    sb.Append(c)
                End If
                i = If(j >= 0, j + 1, i + 1)
            Loop
            Return sb.ToString.Trim.TrimEnd(";"c).Trim
        End Function

        ' The SQL with quoted text, [names] and anything in parentheses blanked, for finding keywords.
        Private Shared Function Mask(strSQL As String) As String
            Dim sb As New StringBuilder(strSQL)
            Dim q As Char = ChrW(0)
            Dim intDepth As Integer = 0
            For i As Integer = 0 To strSQL.Length - 1
                Dim c As Char = strSQL(i)
                If q <> ChrW(0) Then
                    If c = q Then q = ChrW(0)
                ElseIf c = "'"c OrElse c = """"c Then
                    q = c
                ElseIf c = "["c Then
                    q = "]"c
                ElseIf c = "("c Then
                    intDepth += 1
                ElseIf c = ")"c Then
                    intDepth -= 1
                ElseIf intDepth = 0 Then
                    Continue For
                End If
                sb(i) = " "c
            Next
            Return sb.ToString
        End Function

        Private Shared Function KeyAt(strMask As String, strKey As String, intStart As Integer) As Integer
            If intStart < 0 Then Return -1
            Dim m As Match = New Regex("\b" & strKey & "\b", RegexOptions.IgnoreCase).Match(strMask, intStart)
            Return If(m.Success, m.Index, -1)
        End Function

        ' TRANSFORM agg [AS alias] SELECT cols FROM .. [WHERE ..] GROUP BY .. [ORDER BY ..] PIVOT expr
        ' becomes SELECT cols, Func(CASE WHEN expr IS @v0 THEN arg END) AS "value0", .. with one
        ' column for each distinct value of expr among the selected rows, in ascending order.
        Private Function Crosstab(strSQL As String, intMarks As Integer, pivots As List(Of Object)) As String
            Dim m As String = Mask(strSQL)
            Dim pTrans As Integer = KeyAt(m, "TRANSFORM", 0) + "TRANSFORM".Length
            Dim pSel As Integer = KeyAt(m, "SELECT", pTrans)
            Dim pFrom As Integer = KeyAt(m, "FROM", pSel)
            Dim pWhere As Integer = KeyAt(m, "WHERE", pFrom)
            Dim pGroup As Integer = KeyAt(m, "GROUP\s+BY", pFrom)
            Dim pOrder As Integer = KeyAt(m, "ORDER\s+BY", pFrom)
            Dim pPivot As Integer = KeyAt(m, "PIVOT", pFrom)
            If pSel < 0 OrElse pFrom < 0 OrElse pPivot < 0 Then
                Throw New OleDbException("A TRANSFORM needs SELECT, FROM and PIVOT.")
            End If
            Dim marks As Integer() = {pWhere, pGroup, pOrder, pPivot}
            Dim part = Function(p As Integer) As String
                           If p < 0 Then Return ""
                           Dim e As Integer = strSQL.Length
                           For Each q As Integer In marks
                               If q > p AndAlso q < e Then e = q
                           Next
                           Return strSQL.Substring(p, e - p).Trim & " "
                       End Function
            Dim pAs As Integer = KeyAt(m, "AS", pTrans)
            Dim strAgg As String = strSQL.Substring(pTrans, If(pAs >= 0 AndAlso pAs < pSel, pAs, pSel) - pTrans).Trim
            Dim agg As Match = Regex.Match(strAgg, "^(\w+)\s*\((.*)\)$", RegexOptions.Singleline)
            If Not agg.Success Then Throw New OleDbException("A TRANSFORM needs an aggregate such as Sum(x): " & strAgg)
            Dim strArg As String = agg.Groups(2).Value.Trim
            Dim strPivot As String = strSQL.Substring(pPivot + "PIVOT".Length).Trim
            Dim strFromWhere As String = part(pFrom) & part(pWhere)
            Using cmd As SqliteCommand = NewCommand("SELECT DISTINCT " & strPivot & " " & strFromWhere & "ORDER BY 1", intMarks, pivots)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read() : pivots.Add(r.GetValue(0)) : End While
                End Using
            End Using
            Dim sb As New StringBuilder("SELECT " & strSQL.Substring(pSel + 6, pFrom - pSel - 6).Trim)
            For i As Integer = 0 To pivots.Count - 1
                Dim strName As String = If(IsDBNull(pivots(i)), "<>", Convert.ToString(pivots(i), CultureInfo.InvariantCulture))
                Dim strCell As String = agg.Groups(1).Value & "(CASE WHEN " & strPivot & " IS @v" & i & " THEN " & strArg & " END)"
                sb.Append(", " & strCell)
                sb.Append(" AS """ & strName.Replace("""", """""") & """")
            Next
            sb.Append(" " & strFromWhere & part(pGroup) & part(pOrder))
            Return sb.ToString.Trim
        End Function

        ' Whole numbers come back as Integer, as Access's Long does, when they fit.
        Friend Shared Function Narrow(value As Object) As Object
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            Return value
        End Function
    End Class

    Public Class OleDbDataReader
        Private mCommand As SqliteCommand
        Friend Inner As SqliteDataReader
        Friend Sub New(cmd As SqliteCommand, reader As SqliteDataReader)
            mCommand = cmd
            Inner = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Try
                Return Inner.Read()
            Catch ex As Exception
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ' The named column of the current row; DBNull for null.
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return OleDbCommand.Narrow(Inner(name))
            End Get
        End Property

        Public Sub Close()
            Inner.Close()
            mCommand.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private mSQL As String
        Private mConnection As OleDbConnection
        Public Sub New(sql As String, connection As OleDbConnection)
            mSQL = sql
            mConnection = connection
        End Sub

        ' Adds the result's columns and rows to the table. A column takes the type of its values
        ' (Integer for whole numbers that fit), else the type SQLite declares, else Object.
        Public Function Fill(table As DataTable) As Integer
            Dim r As OleDbDataReader = New OleDbCommand With {.Connection = mConnection, .CommandText = mSQL}.ExecuteReader()
            Dim rows As New List(Of Object())
            Dim names As New List(Of String)
            Dim types As New List(Of Type)
            Try
                For i As Integer = 0 To r.Inner.FieldCount - 1
                    Dim strName As String = r.Inner.GetName(i)
                    Do While names.Contains(strName)
                        strName &= "1"
                    Loop
                    names.Add(strName)
                    types.Add(If(r.Inner.GetFieldType(i) Is GetType(Long), GetType(Integer), r.Inner.GetFieldType(i)))
                Next
                Do While r.Inner.Read()
                    Dim values(names.Count - 1) As Object
                    r.Inner.GetValues(values)
                    rows.Add(Array.ConvertAll(values, AddressOf OleDbCommand.Narrow))
                Loop
            Catch ex As Exception
                Throw New OleDbException(ex.Message, ex)
            Finally
                r.Close()
            End Try
            For i As Integer = 0 To names.Count - 1
                Dim t As Type = Nothing
                For Each values As Object() In rows
                    If IsDBNull(values(i)) OrElse values(i) Is Nothing Then Continue For
                    Dim vt As Type = values(i).GetType()
                    If t Is Nothing OrElse t Is vt Then
                        t = vt
                    ElseIf (t Is GetType(Integer) OrElse t Is GetType(Long)) AndAlso (vt Is GetType(Integer) OrElse vt Is GetType(Long)) Then
                        t = GetType(Long)
                    Else
                        t = GetType(Object)
                    End If
                Next
                If Not table.Columns.Contains(names(i)) Then table.Columns.Add(names(i), If(t, If(types(i), GetType(Object))))
            Next
            table.BeginLoadData()
            For Each values As Object() In rows
                Dim row As DataRow = table.NewRow()
                For i As Integer = 0 To names.Count - 1
                    row(names(i)) = values(i)
                Next
                table.Rows.Add(row)
            Next
            table.EndLoadData()
            Return rows.Count
        End Function
    End Class

End Namespace
