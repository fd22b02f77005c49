' Stand-in for the Microsoft Jet OLE DB provider (System.Data.OleDb with Jet 4.0). It declares, in
' Namespace IxneTro, the OleDb* types and members that the forum's code calls, and hands the work on
' to SQLite through Mono.Data.Sqlite, translating the Access/T-SQL that the code sends.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace IxneTro

    Public Enum OleDbType
        [Integer] = 3
        VarWChar = 202
    End Enum

    Public Class OleDbConnection
        Implements IDisposable
        Public ConnectionString As String
        Friend Lite As SqliteConnection
        Public Sub New(connStr As String)
            ConnectionString = connStr
        End Sub
        Public ReadOnly Property State As ConnectionState
            Get
                If Lite Is Nothing Then Return ConnectionState.Closed
                Return Lite.State
            End Get
        End Property
        Public Sub Open()
            ' Only Data Source is read from the connection string, so a string with no Provider is
            ' accepted, unlike OleDbConnection. A second Open replaces the connection instead of
            ' throwing as an open OleDbConnection does.
            Dim m As Match = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
            Lite = New SqliteConnection("Data Source=" & m.Groups(1).Value.Trim() & ";Version=3;Default Timeout=30")
            Lite.Open()
            Using c As New SqliteCommand("PRAGMA busy_timeout=30000", Lite)
                c.ExecuteNonQuery()
            End Using
        End Sub
        Public Sub Close()
            If Lite IsNot Nothing Then Lite.Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Value As Object
        Public Sub New(name As String, value As Object)
            ' The name is dropped; OleDbParameter keeps it as ParameterName.
            Me.Value = value
        End Sub
    End Class

    ' Jet binds by position: the names are kept but not used.
    Public Class OleDbParameterCollection
        Friend Items As New List(Of OleDbParameter)
        Public Function Add(p As OleDbParameter) As OleDbParameter
            Items.Add(p) : Return p
        End Function
        Public Function Add(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
        Public Function Add(name As String, type As OleDbType) As OleDbParameter
            ' The OleDbType is ignored and the value left Nothing, which Bind sends as NULL;
            ' OleDbParameterCollection.Add records the type on the parameter.
            Return Add(New OleDbParameter(name, Nothing))
        End Function
        Public Function AddWithValue(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Public Connection As OleDbConnection
        Public CommandText As String
        Public ReadOnly Parameters As New OleDbParameterCollection
        Public Sub New()
        End Sub
        Public Sub New(sql As String, conn As OleDbConnection)
            CommandText = sql : Connection = conn
        End Sub

        ' Runs the statement under a lock on the shared connection; a query is read to the end
        ' there, so no SQLite statement stays open between calls.
        Friend Function Run(query As Boolean, ByRef affected As Integer) As DataTable
            Dim lite As SqliteConnection = Connection.Lite
            Dim markers As Integer
            Dim sql As String = Jet.Translate(CommandText, markers)
            SyncLock lite
                Using c As New SqliteCommand(sql, lite)
                    For i As Integer = 0 To Math.Min(markers, Parameters.Items.Count) - 1
                        c.Parameters.AddWithValue("@p" & i, Jet.Bind(Parameters.Items(i).Value))
                    Next
                    If Not query Then affected = c.ExecuteNonQuery() : Return Nothing
                    Using r As SqliteDataReader = c.ExecuteReader()
                        Return Jet.Load(r)
                    End Using
                End Using
            End SyncLock
        End Function
        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Run(True, 0))
        End Function
        Public Function ExecuteNonQuery() As Integer
            Dim n As Integer
            Run(False, n)
            Return n
        End Function
        Public Function ExecuteScalar() As Object
            Dim t As DataTable = Run(True, 0)
            If t.Rows.Count = 0 OrElse t.Columns.Count = 0 Then Return Nothing
            Return t.Rows(0)(0)
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' Reads over the rows already loaded; getters convert leniently, as Jet's do for the code.
    Public Class OleDbDataReader
        Implements IDisposable
        Private T As DataTable, Pos As Integer = -1
        Friend Sub New(table As DataTable)
            T = table
        End Sub
        Public Function Read() As Boolean
            Pos += 1 : Return Pos < T.Rows.Count
        End Function
        ''' <summary>
        ''' Close does nothing, so Read still works after it, whereas a closed OleDbDataReader
        ''' throws on Read.
        ''' </summary>
        Public Sub Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return T.Rows(Pos)(i)
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                If Not T.Columns.Contains(name) Then Throw New IndexOutOfRangeException(name)
                Return T.Rows(Pos)(name)
            End Get
        End Property
        Public Function IsDBNull(i As Integer) As Boolean
            Return Item(i) Is DBNull.Value
        End Function
        Public Function GetString(i As Integer) As String
            Return Convert.ToString(Item(i), CultureInfo.CurrentCulture)
        End Function
        Public Function GetInt32(i As Integer) As Integer
            Return Convert.ToInt32(Item(i))
        End Function
        Public Function GetInt16(i As Integer) As Short
            Return Convert.ToInt16(Item(i))
        End Function
        Public Function GetByte(i As Integer) As Byte
            Return Convert.ToByte(Item(i))
        End Function
        Public Function GetFloat(i As Integer) As Single
            Return Convert.ToSingle(Item(i))
        End Function
        Public Function GetBoolean(i As Integer) As Boolean
            Dim v As Object = Item(i)
            If TypeOf v Is Boolean Then Return CBool(v)
            If TypeOf v Is String Then
                Dim b As Boolean, d As Double
                If Boolean.TryParse(CStr(v), b) Then Return b
                Return Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) AndAlso d <> 0
            End If
            Return Convert.ToDouble(v) <> 0
        End Function
        Public Function GetDateTime(i As Integer) As Date
            Dim v As Object = Item(i), d As Date
            If TypeOf v Is String AndAlso Jet.TryDate(CStr(v), d) Then Return d
            Return Convert.ToDateTime(v)
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Public SelectCommand As OleDbCommand
        Public Sub New(cmd As OleDbCommand)
            SelectCommand = cmd
        End Sub
        Public Sub New(sql As String, conn As OleDbConnection)
            SelectCommand = New OleDbCommand(sql, conn)
        End Sub
        Public Function Fill(ds As DataSet, table As String) As Integer
            Return Fill(ds, 0, 0, table)
        End Function
        ' Appends rows start .. start+max-1 (max 0: all) to the table, as DbDataAdapter.Fill does.
        Public Function Fill(ds As DataSet, start As Integer, max As Integer, table As String) As Integer
            Dim src As DataTable = SelectCommand.Run(True, 0)
            Dim dst As DataTable = ds.Tables(table)
            If dst Is Nothing Then dst = ds.Tables.Add(table)
            For Each c As DataColumn In src.Columns
                If Not dst.Columns.Contains(c.ColumnName) Then dst.Columns.Add(c.ColumnName, c.DataType)
            Next
            Dim n As Integer = 0
            For r As Integer = start To src.Rows.Count - 1
                If max > 0 AndAlso n >= max Then Exit For
                Dim row As DataRow = dst.NewRow()
                For Each c As DataColumn In src.Columns
                    row(c.ColumnName) = src.Rows(r)(c)
                Next
                dst.Rows.Add(row) : n += 1
            Next
            dst.AcceptChanges()
            Return n
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' SQL translation (Access/T-SQL to SQLite) and value conversion.
    Friend NotInheritable Class Jet
        Private Const Iso As String = "yyyy-MM-dd HH:mm:ss"
        Private Const RxI As RegexOptions = RegexOptions.IgnoreCase
        Private Shared ReadOnly DateText As New Regex("^\s*\d{1,4}[/.-]\d{1,2}[/.-]\d{1,4}(?<t>[ T]+\d{1,2}:\d{2}(:\d{2})?(\s*[AP]\.?M\.?)?)?\s*$", RxI)

        Friend Shared Function TryDate(s As String, ByRef d As Date) As Boolean
            Return Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) OrElse
                   Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d)
        End Function

        ' Text that is entirely a culture-formatted date becomes 'yyyy-MM-dd HH:mm:ss'. A date
        ' without a time counts only when written with slashes and only in SQL text.
        Private Shared Function FixDate(s As String, inSql As Boolean) As String
            Dim m As Match = DateText.Match(s), d As Date
            If Not m.Success Then Return s
            If Not m.Groups("t").Success AndAlso Not (inSql AndAlso s.Contains("/")) Then Return s
            If TryDate(s, d) Then Return d.ToString(Iso, CultureInfo.InvariantCulture)
            Return s
        End Function

        Friend Shared Function Bind(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date Then Return CDate(v).ToString(Iso, CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is String Then Return FixDate(CStr(v), False)
            If TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function

        ' Reads all rows; each column's type is the one its values share (Object if mixed).
        Friend Shared Function Load(r As SqliteDataReader) As DataTable
            Dim t As New DataTable, n As Integer = r.FieldCount
            Dim names(n - 1) As String, types(n - 1) As Type
            For i As Integer = 0 To n - 1
                names(i) = r.GetName(i) : types(i) = r.GetFieldType(i)
                If types(i) Is GetType(Long) Then types(i) = GetType(Integer)
            Next
            Dim rows As New List(Of Object())
            While r.Read()
                Dim v(n - 1) As Object
                For i As Integer = 0 To n - 1
                    v(i) = Cell(r, i, types(i))
                Next
                rows.Add(v)
            End While
            For i As Integer = 0 To n - 1
                Dim ty As Type = Nothing
                For Each v As Object() In rows
                    If v(i) Is DBNull.Value Then Continue For
                    If ty Is Nothing Then
                        ty = v(i).GetType()
                    ElseIf ty IsNot v(i).GetType() Then
                        ty = GetType(Object) : Exit For
                    End If
                Next
                Dim name As String = names(i), k As Integer = 0
                While t.Columns.Contains(name)
                    k += 1 : name = names(i) & k
                End While
                t.Columns.Add(name, If(ty, If(types(i), GetType(Object))))
            Next
            For Each v As Object() In rows
                t.Rows.Add(v)
            Next
            t.AcceptChanges()
            Return t
        End Function

        ' Jet never returns Int64; REAL is read as Double (Mono would round it to Single); text that the declared type cannot hold is returned as text
        ' (a date column's text parsed leniently, DBNull if it is no date).
        Private Shared Function Cell(r As SqliteDataReader, i As Integer, declared As Type) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Try
                If declared Is GetType(Single) Then Return r.GetDouble(i)
                Dim v As Object = r.GetValue(i)
                If TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue Then Return CInt(v)
                Return v
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is InvalidCastException
                Dim s As String = r.GetString(i), d As Date
                If declared IsNot GetType(Date) Then Return s
                If TryDate(s, d) Then Return d
                Return DBNull.Value
            End Try
        End Function

        ' Translates one statement; markers returns how many parameters (@p0, @p1 ...) it takes.
        Friend Shared Function Translate(sql As String, ByRef markers As Integer) As String
            Dim s As String = sql
            If Regex.IsMatch(s, "^\s*CREATE\s", RxI) Then s = Ddl(s)
            ' Hide string literals and [names] so that what follows sees only SQL.
            Dim lits As New List(Of String)
            Dim hide As Func(Of String, String) = Function(x As String)
                                                      lits.Add(x) : Return ChrW(1) & (lits.Count - 1) & ChrW(2)
                                                  End Function
            s = Regex.Replace(s, "'(?:[^']|'')*'|\[[^\]]*\]", Function(m As Match) hide(m.Value))
            ' Full-text ContainsTable(t, col, ?, n): the rows whose col contains the text.
            s = Regex.Replace(s, "\bContainsTable\s*\(\s*([^,()]+?)\s*,\s*([^,()]+?)\s*,\s*\?\s*,\s*(\d+)\s*\)",
                              "(Select rowid As " & hide("[KEY]") & " From $1 Where $2 Like (" & hide("'%'") & " || ? || " & hide("'%'") & ") LIMIT $3)", RxI)
            s = Regex.Replace(s, "\bNow\s*\(\s*\)", Function(m As Match) hide("'" & Date.Now.ToString(Iso, CultureInfo.InvariantCulture) & "'"), RxI)
            ' DateDiff(unit, a, b): the number of unit boundaries between a and b, as Access counts.
            Dim dd As Match = Regex.Match(s, "\bDateDiff\s*\(", RxI)
            While dd.Success
                Dim e As Integer = Close(s, dd.Index + dd.Length)
                Dim args As List(Of String) = Split(s.Substring(dd.Index + dd.Length, e - dd.Index - dd.Length))
                Dim unit As String = Unhide(args(0).Trim(), lits).Trim("'"c, """"c).ToLowerInvariant()
                Dim a As String = args(1), b As String = args(2), x As String
                Select Case unit
                    Case "d" : x = "CAST(julianday(date(" & b & ")) - julianday(date(" & a & ")) AS INTEGER)"
                    Case "h" : x = "CAST(round((julianday(strftime(" & hide("'%Y-%m-%d %H:00:00'") & "," & b & ")) - julianday(strftime(" & hide("'%Y-%m-%d %H:00:00'") & "," & a & ")))*24) AS INTEGER)"
                    Case "n" : x = "CAST(round((julianday(strftime(" & hide("'%Y-%m-%d %H:%M:00'") & "," & b & ")) - julianday(strftime(" & hide("'%Y-%m-%d %H:%M:00'") & "," & a & ")))*1440) AS INTEGER)"
                    ' Only d, h and n are handled; Access's DateDiff also accepts units such as
                    ' yyyy, q, m, y, w, ww and s.
                    Case Else : Throw New NotSupportedException("DateDiff unit " & unit)
                End Select
                s = s.Substring(0, dd.Index) & x & s.Substring(e + 1)
                dd = Regex.Match(s, "\bDateDiff\s*\(", RxI)
            End While
            ' Select Top n ... : LIMIT n at the end of that select (the closing parenthesis or the end).
            Dim tp As Match = Regex.Match(s, "\bSelect\s+Top\s+(\d+)\s+", RxI)
            ' LIMIT n returns exactly n rows, while Jet's TOP n under ORDER BY also returns rows
            ' tied with the last one.
            While tp.Success
                Dim e As Integer = Close(s, tp.Index + tp.Length)
                s = s.Substring(0, tp.Index) & "Select " & s.Substring(tp.Index + tp.Length, e - tp.Index - tp.Length).TrimEnd() &
                    " LIMIT " & tp.Groups(1).Value & s.Substring(e)
                tp = Regex.Match(s, "\bSelect\s+Top\s+(\d+)\s+", RxI)
            End While
            s = Regex.Replace(s, "\bTrue\b", "1", RxI)
            s = Regex.Replace(s, "\bFalse\b", "0", RxI)
            ' Positional markers (? and a named @x alike) become @p0, @p1 ... in order.
            Dim k As Integer = 0
            s = Regex.Replace(s, "\?|@\w+", Function(m As Match)
                                                 k += 1 : Return "@p" & (k - 1)
                                             End Function)
            markers = k
            Return Unhide(s, lits)
        End Function

        Private Shared Function Unhide(s As String, lits As List(Of String)) As String
            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(2), Function(m As Match)
                                                                     Dim x As String = lits(CInt(m.Groups(1).Value))
                                                                     If x.StartsWith("'") Then Return "'" & FixDate(x.Substring(1, x.Length - 2), True) & "'"
                                                                     Return x
                                                                 End Function)
        End Function

        ' Index of the parenthesis that closes the level open at pos (or the text's length).
        Private Shared Function Close(s As String, pos As Integer) As Integer
            Dim depth As Integer = 0
            For i As Integer = pos To s.Length - 1
                If s(i) = "("c Then
                    depth += 1
                ElseIf s(i) = ")"c Then
                    If depth = 0 Then Return i
                    depth -= 1
                End If
            Next
            Return s.Length
        End Function

        ' Splits at the commas outside parentheses.
        Private Shared Function Split(s As String) As List(Of String)
            Dim parts As New List(Of String), depth As Integer = 0, start As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                If s(i) = ","c AndAlso depth = 0 Then parts.Add(s.Substring(start, i - start)) : start = i + 1
            Next
            parts.Add(s.Substring(start))
            Return parts
        End Function

        ' The T-SQL CREATE TABLE / CREATE INDEX that adds a post table, in SQLite's terms. SQLite
        ' index names are per database, so an index name gets its table's name in front.
        Private Shared Function Ddl(s As String) As String
            s = Regex.Replace(s, "\[dbo\]\.", "", RxI)
            s = Regex.Replace(s, "\)\s*ON\s+\[PRIMARY\]\s*$", ")", RxI)
            s = Regex.Replace(s, "^\s*CREATE\s+INDEX\s+\[([^\]]+)\]\s+ON\s+\[([^\]]+)\]", "CREATE INDEX [$2_$1] ON [$2]", RxI)
            s = Regex.Replace(s, "\[int\]\s*IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s*(NOT\s+NULL\s+)?(CONSTRAINT\s+\w+\s+)?PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RxI)
            s = Regex.Replace(s, "\[n?(var)?char\]\s*(\(\s*\d+\s*\))?|\[n?text\]", "TEXT COLLATE NOCASE", RxI)
            s = Regex.Replace(s, "\[(small)?datetime\]", "DATETIME", RxI)
            s = Regex.Replace(s, "\[(int|bit|tinyint|smallint|real|float)\]", Function(m As Match) m.Groups(1).Value.ToUpperInvariant(), RxI)
            Return Regex.Replace(s, "\bDefault\s+Now\s*\(\s*\)", "DEFAULT (datetime('now','localtime'))", RxI)
        End Function
    End Class

End Namespace
