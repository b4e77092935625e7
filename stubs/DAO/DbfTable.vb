' Stand-in for the dBase/FoxPro ISAM driver behind DAO's "foxpro 2.5;" and "dBase IV;"
' databases: reads and writes one dBase III / FoxPro 2.x .dbf file (no memo) with character (C),
' numeric (N), date (D) and logical (L) fields. A deleted record stays in the file, flagged '*'.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Global.DAO

    Friend Class DbfField
        Friend Name As String
        Friend Type As Char
        Friend Length As Integer
        Friend Decimals As Integer
    End Class

    Friend Class DbfRecord
        Friend Deleted As Boolean
        Friend Values() As Object
    End Class

    Friend Class DbfTable

        ''' <summary>
        ''' This stub reads and writes all text as ISO-8859-1 (Latin-1), whatever the file's
        ''' language byte or the machine's settings say, unlike the Jet dBase driver, which converts
        ''' text through a code page.
        ''' </summary>
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

        Friend Path As String
        Friend ReadOnly Fields As New List(Of DbfField)
        Friend ReadOnly Records As New List(Of DbfRecord)

        ''' <summary>Reads the whole file: header, field descriptors up to 0x0D, then the records.</summary>
        Friend Shared Function Load(ByVal path As String) As DbfTable
            Dim b = File.ReadAllBytes(path)
            Dim t As New DbfTable With {.Path = path}
            Dim count = BitConverter.ToInt32(b, 4)
            Dim headerLength As Integer = BitConverter.ToInt16(b, 8)
            Dim recordLength As Integer = BitConverter.ToInt16(b, 10)
            Dim p = 32
            While b(p) <> &HD
                t.Fields.Add(New DbfField With {
                    .Name = Latin1.GetString(b, p, 11).Split(Chr(0))(0).Trim(),
                    .Type = Chr(b(p + 11)),
                    .Length = b(p + 16),
                    .Decimals = b(p + 17)})
                p += 32
            End While
            For r = 0 To count - 1
                Dim o = headerLength + r * recordLength
                Dim rec As New DbfRecord With {.Deleted = (b(o) = AscW("*"c)), .Values = New Object(t.Fields.Count - 1) {}}
                o += 1
                For i = 0 To t.Fields.Count - 1
                    rec.Values(i) = Parse(t.Fields(i), Latin1.GetString(b, o, t.Fields(i).Length))
                    o += t.Fields(i).Length
                Next
                t.Records.Add(rec)
            Next
            Return t
        End Function

        Private Shared Function Parse(ByVal f As DbfField, ByVal text As String) As Object
            Dim s = text.Trim()
            Select Case f.Type
                Case "N"c, "F"c
                    If s = "" Then Return DBNull.Value
                    Return Double.Parse(s, CultureInfo.InvariantCulture)
                Case "D"c
                    If s = "" Then Return DBNull.Value
                    Return Date.ParseExact(s, "yyyyMMdd", CultureInfo.InvariantCulture)
                Case "L"c
                    If s = "" OrElse s = "?" Then Return DBNull.Value
                    Return "TtYy".Contains(s)
                Case Else
                    Return text.TrimEnd()
            End Select
        End Function

        ''' <summary>
        ''' A value given to field i, converted to the field's type the way the engine does on
        ''' assignment (text to a date by the machine's date setting); Null stays Null.
        ''' </summary>
        Friend Function Convert(ByVal i As Integer, ByVal value As Object) As Object
            Dim f = Fields(i)
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Select Case f.Type
                Case "N"c, "F"c
                    Return CDbl(value)
                Case "D"c
                    If TypeOf value Is String AndAlso Trim(value) = "" Then Return DBNull.Value
                    Return CDate(value).Date
                Case "L"c
                    Return CBool(value)
                Case Else
                    Dim s As String = CStr(value)
                    If s.Length > f.Length Then Err.Raise(3163, "DAO.Field", "The field is too small to accept the amount of data you attempted to add.  Try inserting or pasting less data.")
                    Return s
            End Select
        End Function

        Private Function Format(ByVal f As DbfField, ByVal value As Object) As String
            If IsDBNull(value) OrElse value Is Nothing Then Return New String(" "c, f.Length)
            Select Case f.Type
                Case "N"c, "F"c
                    Dim s = CDbl(value).ToString("F" & f.Decimals, CultureInfo.InvariantCulture)
                    If s.Length > f.Length Then Err.Raise(3349, "DAO.Field", "Numeric field overflow.")
                    Return s.PadLeft(f.Length)
                Case "D"c
                    Return CDate(value).ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                Case "L"c
                    Return If(CBool(value), "T", "F")
                Case Else
                    Return CStr(value).PadRight(f.Length)
            End Select
        End Function

        ''' <summary>Writes the whole file anew: header, descriptors, 0x0D, records, 0x1A.</summary>
        Friend Sub Save()
            Dim recordLength = 1 + Fields.Sum(Function(f) f.Length)
            Dim headerLength = 32 + 32 * Fields.Count + 1
            Using m As New MemoryStream, w As New BinaryWriter(m)
                w.Write(CByte(3))
                w.Write(CByte(Today.Year - 1900))
                w.Write(CByte(Today.Month))
                w.Write(CByte(Today.Day))
                w.Write(Records.Count)
                w.Write(CShort(headerLength))
                w.Write(CShort(recordLength))
                w.Write(New Byte(19) {})
                Dim offset = 1
                For Each f In Fields
                    Dim name(10) As Byte
                    Latin1.GetBytes(f.Name.ToUpperInvariant()).CopyTo(name, 0)
                    w.Write(name)
                    w.Write(CByte(AscW(f.Type)))
                    w.Write(offset)
                    w.Write(CByte(f.Length))
                    w.Write(CByte(f.Decimals))
                    w.Write(New Byte(13) {})
                    offset += f.Length
                Next
                w.Write(CByte(&HD))
                For Each r In Records
                    w.Write(CByte(AscW(If(r.Deleted, "*"c, " "c))))
                    For i = 0 To Fields.Count - 1
                        w.Write(Latin1.GetBytes(Format(Fields(i), r.Values(i))))
                    Next
                Next
                w.Write(CByte(&H1A))
                w.Flush()
                File.WriteAllBytes(Path, m.ToArray())
            End Using
        End Sub

    End Class

End Namespace
