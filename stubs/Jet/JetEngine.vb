' Stand-in for the Microsoft Jet 4.0 / ACE 12.0 database engine (the .mdb/.accdb files and their
' SQL dialect), shared by the OleDb, ADODB and DAO stand-ins. The database file named by Data Source
' is an SQLite file opened through Mono.Data.Sqlite; the Jet SQL the program sends is rewritten to
' SQLite SQL, and the Jet functions it calls are registered with SQLite. Dates are stored as
' 'yyyy-MM-dd HH:mm:ss' text, Yes/No as 1/0; values come back typed by the declared column types.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Module JetEngine

    Private registered As Boolean

    ''' <summary>
    ''' Opens the database an OLE DB / ADO connection string names (Provider and password are
    ''' ignored). A missing file is an error; nothing is created.
    ''' </summary>
    Public Function OpenDatabase(ByVal connectionString As String) As SqliteConnection
        Dim source As String = ConnectionPart(connectionString, "Data Source")
        Dim file As String = ResolvePath(source)
        If file Is Nothing OrElse Not System.IO.File.Exists(file) Then
            Throw New FileNotFoundException("Could not find file '" & source & "'.", source)
        End If
        If Not registered Then
            SqliteFunction.RegisterFunction(GetType(JetUcase))
            SqliteFunction.RegisterFunction(GetType(JetFirst))
            SqliteFunction.RegisterFunction(GetType(JetLast))
            registered = True
        End If
        Dim con As New SqliteConnection("Data Source=" & file & ";FailIfMissing=True;Default Timeout=30")
        con.Open()
        Return con
    End Function

    ''' <summary>The value of one key=value part of a connection string, or "".</summary>
    Public Function ConnectionPart(ByVal connectionString As String, ByVal key As String) As String
        For Each part In connectionString.Split(";"c)
            Dim i = part.IndexOf("="c)
            If i > 0 AndAlso String.Equals(part.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return part.Substring(i + 1).Trim()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The existing file or folder a Windows-style path names: backslashes become '/', and each
    ''' part is matched without regard to case. Nothing when it does not exist.
    ''' </summary>
    Public Function ResolvePath(ByVal path As String) As String
        Dim p = path.Replace("\"c, "/"c)
        Dim current As String = If(p.StartsWith("/"), "/", Directory.GetCurrentDirectory())
        For Each name In p.Split("/"c)
            If name = "" OrElse name = "." Then Continue For
            Dim candidate = System.IO.Path.Combine(current, name)
            If Not System.IO.File.Exists(candidate) AndAlso Not Directory.Exists(candidate) Then
                If Not Directory.Exists(current) Then Return Nothing
                candidate = Directory.GetFileSystemEntries(current).FirstOrDefault(Function(e) String.Equals(System.IO.Path.GetFileName(e), name, StringComparison.OrdinalIgnoreCase))
                If candidate Is Nothing Then Return Nothing
            End If
            current = candidate
        Next
        Return current
    End Function

    Private ReadOnly dateLiteral As New Regex("#\s*(\d{1,2})[/.\-](\d{1,2})[/.\-](\d{2,4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2}))?\s*(AM|PM)?)?\s*#", RegexOptions.IgnoreCase)
    Private ReadOnly deleteStar As New Regex("\bdelete\s+\*\s*from\b", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' Rewrites Jet SQL to SQLite SQL: #M/d/yyyy# literals (/, - or . between the parts) become
    ''' 'yyyy-MM-dd HH:mm:ss' text, DELETE * FROM becomes DELETE FROM, and a + next to a text
    ''' literal becomes ||. Text inside quotes is left as it is.
    ''' </summary>
    Public Function Translate(ByVal sql As String) As String
        Dim parts As New List(Of String)
        Dim i = 0
        While i < sql.Length
            Dim j = i
            If sql(i) = "'"c Then
                j += 1
                While j < sql.Length
                    If sql(j) = "'"c Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 1 Else Exit While
                    End If
                    j += 1
                End While
                j = Math.Min(j + 1, sql.Length)
            Else
                While j < sql.Length AndAlso sql(j) <> "'"c
                    j += 1
                End While
            End If
            parts.Add(sql.Substring(i, j - i))
            i = j
        End While
        Dim out As New StringBuilder
        For k = 0 To parts.Count - 1
            Dim s = parts(k)
            If Not s.StartsWith("'") Then
                s = dateLiteral.Replace(s, AddressOf DateText)
                s = deleteStar.Replace(s, "DELETE FROM")
                If k > 0 Then s = Regex.Replace(s, "^(\s*)\+", "$1||")
                If k < parts.Count - 1 Then s = Regex.Replace(s, "\+(\s*)$", "||$1")
            End If
            out.Append(s)
        Next
        Return out.ToString()
    End Function

    Private Function DateText(ByVal m As Match) As String
        Dim year = CInt(m.Groups(3).Value)
        If m.Groups(3).Value.Length <= 2 Then year += If(year < 30, 2000, 1900)
        Dim hour = If(m.Groups(4).Success, CInt(m.Groups(4).Value), 0)
        If m.Groups(7).Success Then hour = hour Mod 12 + If(m.Groups(7).Value.ToUpper() = "PM", 12, 0)
        Dim d As New Date(year, CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), hour, If(m.Groups(5).Success, CInt(m.Groups(5).Value), 0), If(m.Groups(6).Success, CInt(m.Groups(6).Value), 0))
        Return "'" & DateToText(d) & "'"
    End Function

    Public Function DateToText(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A value as it is stored: dates as text, booleans as 1/0, Nothing as NULL.</summary>
    Public Function ToStored(ByVal value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is Date Then Return DateToText(CDate(value))
        If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
        Return value
    End Function

    ''' <summary>Adds a positional parameter (bound to the next ? in the SQL).</summary>
    Public Sub AddParameter(ByVal command As SqliteCommand, ByVal value As Object)
        Dim p = command.CreateParameter()
        p.Value = ToStored(value)
        command.Parameters.Add(p)
    End Sub

    ''' <summary>The .NET type Jet gives a column of the declared type; Nothing when undeclared.</summary>
    Public Function DeclaredType(ByVal declared As String) As Type
        Dim t = If(declared, "").ToUpperInvariant()
        If t = "" Then Return Nothing
        If t.Contains("DATE") OrElse t.Contains("TIME") Then Return GetType(Date)
        If t.Contains("YESNO") OrElse t.Contains("BIT") OrElse t.Contains("BOOL") Then Return GetType(Boolean)
        If t.Contains("INT") OrElse t = "LONG" OrElse t = "COUNTER" OrElse t = "SHORT" OrElse t = "BYTE" Then Return GetType(Integer)
        If t.Contains("DOUB") OrElse t.Contains("REAL") OrElse t.Contains("FLOA") OrElse t.Contains("NUM") OrElse t.Contains("CURR") OrElse t.Contains("DEC") OrElse t = "SINGLE" Then Return GetType(Double)
        Return GetType(String)
    End Function

    Private ReadOnly storedDate As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")

    ''' <summary>
    ''' Runs a query and adds its rows to table, typed as Jet would type them: declared column
    ''' types decide; an expression column (sum, LAST, ...) takes the type of its values. Columns
    ''' already in the table are reused by name; a repeated name gets a number (pcode, pcode1).
    ''' Returns the number of rows added.
    ''' </summary>
    Public Function Fill(ByVal command As SqliteCommand, ByVal table As DataTable) As Integer
        Dim rows As New List(Of Object())
        Dim names As New List(Of String)
        Dim types As New List(Of Type)
        Using reader = command.ExecuteReader()
            For c = 0 To reader.FieldCount - 1
                names.Add(reader.GetName(c))
                types.Add(DeclaredType(reader.GetDataTypeName(c)))
            Next
            While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                For c = 0 To reader.FieldCount - 1
                    values(c) = reader.GetValue(c)
                Next
                rows.Add(values)
            End While
        End Using
        Dim columns As New List(Of DataColumn)
        Dim taken As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For c = 0 To names.Count - 1
            Dim name = names(c)
            Dim n = 1
            While taken.Contains(name)
                name = names(c) & n
                n += 1
            End While
            taken.Add(name)
            Dim t = types(c)
            Dim index = c
            If t Is Nothing Then t = ValueType(rows.Select(Function(r) r(index)))
            For Each r In rows
                r(c) = ToType(r(c), t)
            Next
            columns.Add(If(table.Columns.Contains(name), table.Columns(name), table.Columns.Add(name, t)))
        Next
        table.BeginLoadData()
        For Each r In rows
            Dim row = table.NewRow()
            For c = 0 To columns.Count - 1
                row(columns(c)) = r(c)
            Next
            table.Rows.Add(row)
        Next
        table.EndLoadData()
        table.AcceptChanges()
        Return rows.Count
    End Function

    Private Function ValueType(ByVal values As IEnumerable(Of Object)) As Type
        Dim found = values.Where(Function(v) v IsNot DBNull.Value).ToList()
        If found.Count = 0 Then Return GetType(String)
        If found.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer) Then
            Return If(found.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), GetType(Integer), GetType(Double))
        End If
        If found.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Double) Then Return GetType(Double)
        If found.All(Function(v) TypeOf v Is Date OrElse (TypeOf v Is String AndAlso storedDate.IsMatch(CStr(v)))) Then Return GetType(Date)
        If found.All(Function(v) TypeOf v Is Boolean) Then Return GetType(Boolean)
        Return GetType(String)
    End Function

    ''' <summary>A value read or given, converted to a column's type (text dates read as dates).</summary>
    Public Function ToType(ByVal value As Object, ByVal t As Type) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value
        If value.GetType() Is t Then Return value
        If t Is GetType(Date) Then
            If TypeOf value Is String AndAlso storedDate.IsMatch(CStr(value)) Then Return Date.ParseExact(CStr(value), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return CDate(value)
        End If
        If t Is GetType(String) Then
            If TypeOf value Is Double Then Return CDbl(value).ToString(CultureInfo.InvariantCulture)
            Return CStr(value)
        End If
        If t Is GetType(Boolean) Then Return CBool(value)
        Return Convert.ChangeType(value, t, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Jet UCASE(text).</summary>
    <SqliteFunction(Name:="UCASE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetUcase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse args(0) Is DBNull.Value Then Return DBNull.Value
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture).ToUpperInvariant()
        End Function
    End Class

    ''' <summary>Jet FIRST(x): the value of the first row fed to the group, null included.</summary>
    <SqliteFunction(Name:="FIRST", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Public Class JetFirst
        Inherits SqliteFunction
        Public Overrides Sub [Step](ByVal args() As Object, ByVal stepNumber As Integer, ByRef contextData As Object)
            If stepNumber = 1 Then contextData = args(0)
        End Sub
        Public Overrides Function Final(ByVal contextData As Object) As Object
            Return If(contextData, DBNull.Value)
        End Function
    End Class

    ''' <summary>Jet LAST(x): the value of the last row fed to the group, null included.</summary>
    <SqliteFunction(Name:="LAST", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Public Class JetLast
        Inherits SqliteFunction
        Public Overrides Sub [Step](ByVal args() As Object, ByVal stepNumber As Integer, ByRef contextData As Object)
            contextData = args(0)
        End Sub
        Public Overrides Function Final(ByVal contextData As Object) As Object
            Return If(contextData, DBNull.Value)
        End Function
    End Class

End Module
