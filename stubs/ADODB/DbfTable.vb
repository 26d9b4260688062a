' Stand-in replacement of ADO and the Visual FoxPro ODBC driver over .dbf free tables:
' reading and writing one Visual FoxPro table (.dbf, header byte 0x30) and its memo file (.fpt).
' Every call opens the files, does its work and closes them, so several recordsets on one table
' see each other's changes on their next read.
Imports System.IO
Imports System.Text

Namespace ADODB

    Friend Class DbfColumn
        Public Name As String
        Public Kind As Char           ' C D L M N T I (F is read like N)
        Public Width As Integer
        Public Decimals As Integer
        Public Offset As Integer      ' in the record, after the deletion flag
        Public Hidden As Boolean      ' system column such as _NullFlags

        Public ReadOnly Property AdoType As DataTypeEnum
            Get
                Select Case Kind
                    Case "C"c : Return DataTypeEnum.adChar
                    Case "D"c : Return DataTypeEnum.adDBDate
                    Case "L"c : Return DataTypeEnum.adBoolean
                    Case "M"c : Return DataTypeEnum.adLongVarChar
                    Case "T"c : Return DataTypeEnum.adDBTimeStamp
                    Case "I"c : Return DataTypeEnum.adInteger
                    Case Else : Return DataTypeEnum.adNumeric
                End Select
            End Get
        End Property

        ''' <summary>A value as this column holds it: C padded String, M String, D/T Date or DBNull,
        ''' L Boolean, N Decimal or DBNull, I Integer.</summary>
        Public Function Normalize(ByVal v As Object) As Object
            Dim blank As Boolean = v Is Nothing OrElse TypeOf v Is DBNull OrElse TypeOf v Is Reflection.Missing
            Select Case Kind
                Case "C"c
                    Dim s As String = If(blank, "", CStr(v))
                    If s.Length > Width Then s = s.Substring(0, Width)
                    Return s.PadRight(Width)
                Case "M"c
                    Return If(blank, "", CStr(v))
                Case "D"c, "T"c
                    If blank OrElse (TypeOf v Is String AndAlso CStr(v).Trim() = "") Then Return DBNull.Value
                    Dim d As Date = CDate(v)
                    If Kind = "D"c Then Return d.Date
                    Return New Date(d.Ticks - d.Ticks Mod TimeSpan.TicksPerSecond)
                Case "L"c
                    Return Not blank AndAlso CBool(v)
                Case "I"c
                    Return If(blank, 0, CInt(v))
                Case Else
                    If blank OrElse (TypeOf v Is String AndAlso CStr(v).Trim() = "") Then Return DBNull.Value
                    Return Math.Round(CDec(v), Decimals)
            End Select
        End Function
    End Class

    Friend Class DbfRow
        Public RecNo As Integer       ' 0-based position in the file
        Public Values As Object()     ' one per visible column
    End Class

    Friend Class DbfTable
        ''' <summary>
        ''' Text is always decoded and encoded as code page 1252, whatever code page byte 29 of the
        ''' table's header holds; the Visual FoxPro driver converts text by the table's own code
        ''' page.
        ''' </summary>
        Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
        Private Const JulianOfDay1 As Integer = 1721426   ' Julian day number of 0001-01-01
        Private Const MemoBlock As Integer = 64

        Public ReadOnly Path As String
        Public ReadOnly Columns As New List(Of DbfColumn)   ' visible columns only
        Private ReadOnly mAll As New List(Of DbfColumn)
        Private mHeaderLength, mRecordLength As Integer

        Public Sub New(ByVal dbfPath As String)
            Path = dbfPath
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim head As Byte() = ReadBytes(fs, 32)
                mHeaderLength = BitConverter.ToUInt16(head, 8)
                mRecordLength = BitConverter.ToUInt16(head, 10)
                Dim fields As Byte() = ReadBytes(fs, mHeaderLength - 32)
                Dim at As Integer = 0, offset As Integer = 1
                While at + 32 <= fields.Length AndAlso fields(at) <> &HD
                    Dim c As New DbfColumn With {
                        .Name = Ansi.GetString(fields, at, 11).Split(ChrW(0))(0).Trim(),
                        .Kind = Char.ToUpperInvariant(ChrW(fields(at + 11))),
                        .Width = fields(at + 16), .Decimals = fields(at + 17),
                        .Offset = offset, .Hidden = (fields(at + 18) And 1) <> 0}
                    If c.Kind = "F"c Then c.Kind = "N"c
                    If Not c.Hidden AndAlso "CDLMNTI".IndexOf(c.Kind) < 0 Then
                        Throw New NotSupportedException("Field " & c.Name & " of " & Path & " has type " & c.Kind & ", which this driver does not read.")
                    End If
                    mAll.Add(c)
                    If Not c.Hidden Then Columns.Add(c)
                    offset += c.Width
                    at += 32
                End While
            End Using
        End Sub

        Public Function ColumnIndex(ByVal name As String) As Integer
            Return Columns.FindIndex(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The records not marked deleted, memo texts included.</summary>
        Public Function ReadRows() As List(Of DbfRow)
            Dim rows As New List(Of DbfRow)
            Dim data As Byte()
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                data = ReadBytes(fs, CInt(fs.Length))
            End Using
            Dim count As Integer = Math.Min(BitConverter.ToInt32(data, 4), (data.Length - mHeaderLength) \ mRecordLength)
            Dim memo As FileStream = Nothing
            If Columns.Exists(Function(c) c.Kind = "M"c) Then memo = New FileStream(MemoPath(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Try
                For r As Integer = 0 To count - 1
                    Dim start As Integer = mHeaderLength + r * mRecordLength
                    If data(start) = AscW("*"c) Then Continue For
                    Dim values(Columns.Count - 1) As Object
                    For i As Integer = 0 To Columns.Count - 1
                        values(i) = Decode(Columns(i), data, start + Columns(i).Offset, memo)
                    Next
                    rows.Add(New DbfRow With {.RecNo = r, .Values = values})
                Next
            Finally
                If memo IsNot Nothing Then memo.Close()
            End Try
            Return rows
        End Function

        ''' <summary>Adds a record after the last one, keeps the 0x1A end marker and counts it in
        ''' the header. Returns its record number.</summary>
        Public Function Append(ByVal values As Object()) As Integer
            Dim rec(mRecordLength - 1) As Byte
            For i As Integer = 0 To rec.Length - 1
                rec(i) = &H20
            Next
            For Each c As DbfColumn In mAll
                ' The _NullFlags bytes are zeroed and never set or read, so null is not kept apart
                ' from empty: a blank D, T or N field decodes to DBNull and DBNull encodes as
                ' blank. Visual FoxPro marks nulls in those bits and keeps empty values distinct.
                If c.Hidden Then Array.Clear(rec, c.Offset, c.Width)
            Next
            For i As Integer = 0 To Columns.Count - 1
                Encode(Columns(i), values(i), rec)
            Next
            ' No structural .cdx index is updated here, in Write or in Delete, unlike the Visual
            ' FoxPro driver, which keeps a table's structural index in step with its records.
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                Dim head As Byte() = ReadBytes(fs, 8)
                Dim count As Integer = BitConverter.ToInt32(head, 4)
                fs.Position = mHeaderLength + CLng(count) * mRecordLength
                fs.Write(rec, 0, rec.Length)
                fs.WriteByte(&H1A)
                fs.Position = 1
                fs.Write(DateStamp(), 0, 3)
                fs.Write(BitConverter.GetBytes(count + 1), 0, 4)
                Return count
            End Using
        End Function

        ''' <summary>Rewrites the columns marked in changed of one record.</summary>
        Public Sub Write(ByVal recNo As Integer, ByVal values As Object(), ByVal changed As Boolean())
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                fs.Position = mHeaderLength + CLng(recNo) * mRecordLength
                Dim rec As Byte() = ReadBytes(fs, mRecordLength)
                For i As Integer = 0 To Columns.Count - 1
                    If changed(i) Then Encode(Columns(i), values(i), rec)
                Next
                fs.Position = mHeaderLength + CLng(recNo) * mRecordLength
                fs.Write(rec, 0, rec.Length)
            End Using
        End Sub

        Public Sub Delete(ByVal recNo As Integer)
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                fs.Position = mHeaderLength + CLng(recNo) * mRecordLength
                fs.WriteByte(AscW("*"c))
            End Using
        End Sub

        ''' <summary>Writes an empty free table, and its memo file when a column is M.</summary>
        Public Shared Sub Create(ByVal dbfPath As String, ByVal cols As List(Of DbfColumn))
            Dim hasMemo As Boolean = cols.Exists(Function(c) c.Kind = "M"c)
            Dim headerLength As Integer = 32 + 32 * cols.Count + 1 + 263
            Dim head(headerLength) As Byte   ' one more byte for the 0x1A end marker
            head(0) = &H30
            Array.Copy(DateStamp(), 0, head, 1, 3)
            Array.Copy(BitConverter.GetBytes(CUShort(headerLength)), 0, head, 8, 2)
            Array.Copy(BitConverter.GetBytes(CUShort(1 + cols.Sum(Function(c) c.Width))), 0, head, 10, 2)
            head(28) = If(hasMemo, CByte(2), CByte(0))
            head(29) = 3                     ' code page 1252
            Dim at As Integer = 32, offset As Integer = 1
            For Each c As DbfColumn In cols
                Dim name As Byte() = Ansi.GetBytes(c.Name.ToUpperInvariant())
                Array.Copy(name, 0, head, at, Math.Min(10, name.Length))
                head(at + 11) = CByte(AscW(c.Kind))
                Array.Copy(BitConverter.GetBytes(offset), 0, head, at + 12, 4)
                head(at + 16) = CByte(c.Width)
                head(at + 17) = CByte(c.Decimals)
                offset += c.Width
                at += 32
            Next
            head(at) = &HD
            head(headerLength) = &H1A
            File.WriteAllBytes(dbfPath, head)
            If hasMemo Then
                Dim memo(511) As Byte
                Array.Copy(BigEndian(512 \ MemoBlock), 0, memo, 0, 4)
                memo(6) = CByte(MemoBlock >> 8)
                memo(7) = CByte(MemoBlock And &HFF)
                File.WriteAllBytes(IO.Path.ChangeExtension(dbfPath, ".fpt"), memo)
            End If
        End Sub

        Private Function Decode(ByVal c As DbfColumn, ByVal data As Byte(), ByVal at As Integer, ByVal memo As FileStream) As Object
            Dim text As String = Ansi.GetString(data, at, c.Width)
            Select Case c.Kind
                Case "C"c
                    Return text
                Case "D"c
                    Dim d As Date
                    If Date.TryParseExact(text, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
                    Return DBNull.Value
                Case "T"c
                    Dim day As Integer = BitConverter.ToInt32(data, at)
                    If day <= 0 OrElse text.Trim() = "" Then Return DBNull.Value
                    Return New Date(1, 1, 1).AddDays(day - JulianOfDay1).AddMilliseconds(BitConverter.ToInt32(data, at + 4))
                Case "L"c
                    Return "TtYy".IndexOf(text(0)) >= 0
                Case "I"c
                    Return BitConverter.ToInt32(data, at)
                Case "M"c
                    Dim block As Integer = BitConverter.ToInt32(data, at)
                    If block <= 0 OrElse text.Trim() = "" Then Return ""
                    Dim blockSize As Integer = ToInt(ReadAt(memo, 6, 2))
                    Dim head As Byte() = ReadAt(memo, CLng(block) * blockSize, 8)
                    Return Ansi.GetString(ReadAt(memo, CLng(block) * blockSize + 8, ToInt(head, 4)))
                Case Else
                    Dim n As Decimal
                    If Decimal.TryParse(text.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, n) Then Return n
                    Return DBNull.Value
            End Select
        End Function

        Private Sub Encode(ByVal c As DbfColumn, ByVal value As Object, ByVal rec As Byte())
            Dim v As Object = c.Normalize(value)
            Dim bytes As Byte()
            Select Case c.Kind
                Case "C"c
                    bytes = Ansi.GetBytes(CStr(v))
                Case "D"c
                    bytes = Ansi.GetBytes(If(TypeOf v Is DBNull, "", CDate(v).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)).PadRight(8))
                Case "T"c
                    bytes = New Byte(7) {}
                    If Not TypeOf v Is DBNull Then
                        Dim d As Date = CDate(v)
                        Array.Copy(BitConverter.GetBytes(CInt((d.Date - New Date(1, 1, 1)).TotalDays) + JulianOfDay1), 0, bytes, 0, 4)
                        Array.Copy(BitConverter.GetBytes(CInt(d.TimeOfDay.TotalMilliseconds)), 0, bytes, 4, 4)
                    End If
                Case "L"c
                    bytes = Ansi.GetBytes(If(CBool(v), "T", "F"))
                Case "I"c
                    bytes = BitConverter.GetBytes(CInt(v))
                Case "M"c
                    bytes = BitConverter.GetBytes(If(CStr(v) = "", 0, WriteMemo(CStr(v))))
                Case Else
                    Dim s As String = ""
                    If Not TypeOf v Is DBNull Then s = CDec(v).ToString("F" & c.Decimals, Globalization.CultureInfo.InvariantCulture)
                    If s.Length > c.Width Then s = New String("*"c, c.Width)
                    bytes = Ansi.GetBytes(s.PadLeft(c.Width))
            End Select
            Array.Copy(bytes, 0, rec, c.Offset, c.Width)
        End Sub

        ''' <summary>Puts a text block at the memo file's next free block and returns its number.</summary>
        Private Function WriteMemo(ByVal text As String) As Integer
            Dim data As Byte() = Ansi.GetBytes(text)
            Using fs As New FileStream(MemoPath(), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                Dim block As Integer = ToInt(ReadAt(fs, 0, 4))
                Dim blockSize As Integer = ToInt(ReadAt(fs, 6, 2))
                Dim used As Integer = (8 + data.Length + blockSize - 1) \ blockSize
                Dim buf(used * blockSize - 1) As Byte
                Array.Copy(BigEndian(1), 0, buf, 0, 4)
                Array.Copy(BigEndian(data.Length), 0, buf, 4, 4)
                Array.Copy(data, 0, buf, 8, data.Length)
                fs.Position = CLng(block) * blockSize
                fs.Write(buf, 0, buf.Length)
                fs.Position = 0
                fs.Write(BigEndian(block + used), 0, 4)
                Return block
            End Using
        End Function

        Private Function MemoPath() As String
            Dim found As String = Connection.FindFile(IO.Path.GetDirectoryName(Path), IO.Path.GetFileNameWithoutExtension(Path) & ".fpt")
            If found Is Nothing Then Throw New FileNotFoundException("Memo file of " & Path & " is missing.")
            Return found
        End Function

        Private Shared Function DateStamp() As Byte()
            Return {CByte(Date.Today.Year - 1900), CByte(Date.Today.Month), CByte(Date.Today.Day)}
        End Function

        Private Shared Function BigEndian(ByVal n As Integer) As Byte()
            Return {CByte((n >> 24) And &HFF), CByte((n >> 16) And &HFF), CByte((n >> 8) And &HFF), CByte(n And &HFF)}
        End Function

        ''' <summary>A big-endian number from up to four bytes of b, starting at from.</summary>
        Private Shared Function ToInt(ByVal b As Byte(), Optional ByVal from As Integer = 0) As Integer
            Dim n As Integer = 0
            For i As Integer = from To Math.Min(from + 3, b.Length - 1)
                n = (n << 8) Or b(i)
            Next
            Return n
        End Function

        Private Shared Function ReadAt(ByVal fs As FileStream, ByVal position As Long, ByVal count As Integer) As Byte()
            fs.Position = position
            Return ReadBytes(fs, count)
        End Function

        Private Shared Function ReadBytes(ByVal fs As Stream, ByVal count As Integer) As Byte()
            Dim buf(count - 1) As Byte
            Dim done As Integer = 0
            While done < count
                Dim n As Integer = fs.Read(buf, done, count - done)
                If n = 0 Then Exit While
                done += n
            End While
            Return buf
        End Function
    End Class

End Namespace
