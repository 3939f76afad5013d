Namespace eBook.DataLayer
    ''' <summary>
    ''' Reads a dBASE table straight from its file format: character, numeric (N, F), date and logical
    ''' fields, text in Windows-1252; records marked deleted are left out.
    ''' </summary>
    Public Class CLS_DBFQUERY
        Public Shared Function QueryDBF(ByVal TableName As String, ByVal Path As String) As DataTable
            Dim Bytes As Byte() = System.IO.File.ReadAllBytes(System.IO.Path.Combine(Path, TableName & ".dbf"))
            Dim Text As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            Dim Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim RecordCount As Integer = BitConverter.ToInt32(Bytes, 4)
            Dim HeaderLength As Integer = BitConverter.ToInt16(Bytes, 8)
            Dim RecordLength As Integer = BitConverter.ToInt16(Bytes, 10)
            Dim Table As New DataTable(TableName)
            Dim Fields As New List(Of Integer()) ' type, offset in the record, length
            Dim Offset As Integer = 1 ' each record starts with its deletion flag
            ' Field descriptors of 32 bytes follow the 32-byte header, up to a 0x0D byte.
            For Position As Integer = 32 To HeaderLength - 2 Step 32
                If Bytes(Position) = &HD Then Exit For
                Dim FieldType As Char = ChrW(Bytes(Position + 11))
                Table.Columns.Add(Text.GetString(Bytes, Position, 11).Split(Chr(0))(0),
                    If(FieldType = "D"c, GetType(DateTime), If(FieldType = "L"c, GetType(Boolean), If(FieldType = "N"c OrElse FieldType = "F"c, GetType(Decimal), GetType(String)))))
                Fields.Add({AscW(FieldType), Offset, Bytes(Position + 16)})
                Offset += Bytes(Position + 16)
            Next
            For Record As Integer = 0 To RecordCount - 1
                Dim Start As Integer = HeaderLength + Record * RecordLength
                If Bytes(Start) = AscW("*"c) Then Continue For
                Dim Row As DataRow = Table.NewRow()
                For i As Integer = 0 To Fields.Count - 1
                    Dim Value As String = Text.GetString(Bytes, Start + Fields(i)(1), Fields(i)(2)).TrimEnd() ' Parse takes the leading blanks of numbers
                    Select Case ChrW(Fields(i)(0))
                        Case "N"c, "F"c
                            If Value <> "" Then Row(i) = Decimal.Parse(Value, Globalization.NumberStyles.Float, Invariant)
                        Case "D"c
                            If Value <> "" Then Row(i) = DateTime.ParseExact(Value, "yyyyMMdd", Invariant)
                        Case "L"c
                            If Value <> "" AndAlso Value <> "?" Then Row(i) = "TtYy".Contains(Value)
                        Case Else
                            Row(i) = Value
                    End Select
                Next
                Table.Rows.Add(Row)
            Next
            Return Table
        End Function
    End Class
End Namespace
