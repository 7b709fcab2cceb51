' Stand-in for SQL Server (not the real server): TDS data types. One TdsType describes a column, a
' parameter or a return value (its TYPE_INFO) and reads/writes values in that type's wire form.
Imports System.IO
Imports System.Numerics

''' <summary>
''' Describes a TDS data type (its TYPE_INFO) and converts values to and from that type's wire
''' bytes. Incoming RPC parameters go through ReadTypeInfo and then ReadValue. Result columns and
''' return values are mapped by FromColumn and sent back with WriteTypeInfo and WriteValue. The type
''' code alone chooses the value's form: fixed width, a byte length, a ushort length, PLP chunks or
''' an int length.
''' </summary>
Friend Class TdsType
    Public Const INTN As Byte = &H26, BITN As Byte = &H68, DECIMALN As Byte = &H6A, NUMERICN As Byte = &H6C
    Public Const FLTN As Byte = &H6D, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F, GUIDTYPE As Byte = &H24
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B
    Public Const BIGVARBIN As Byte = &HA5, BIGVARCHR As Byte = &HA7, BIGBINARY As Byte = &HAD, BIGCHAR As Byte = &HAF
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, TEXT As Byte = &H23, NTEXT As Byte = &H63, IMAGE As Byte = &H22

    ''' <summary>SQL_Latin1_General_CP1_CI_AS: code page 1252.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    ''' <summary>
    ''' Every char, varchar and text value is encoded and decoded with code page 1252, and every
    ''' string column carries the one collation above. SQL Server instead uses each column's or
    ''' parameter's own collation.
    ''' </summary>
    Public Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly Base1900 As New Date(1900, 1, 1)

    Public Code As Byte
    Public Length As Integer        ' max length in bytes (of the length-prefixed forms); -1 = PLP (max)
    Public Prec As Byte, Scale As Byte
    Public TableName As String = ""   ' TEXT/NTEXT/IMAGE columns name their table

    Public Sub New(ByVal code As Byte, ByVal length As Integer, Optional ByVal prec As Byte = 0, Optional ByVal scale As Byte = 0)
        Me.Code = code : Me.Length = length : Me.Prec = prec : Me.Scale = scale
    End Sub

    Private Function IsFixed() As Boolean
        Return FixedLen(Code) > 0
    End Function
    Private Shared Function FixedLen(ByVal code As Byte) As Integer
        Select Case code
            Case &H30, &H32 : Return 1                ' INT1, BIT
            Case &H34 : Return 2                      ' INT2
            Case &H38, &H3A, &H3B, &H7A : Return 4    ' INT4, DATETIM4, FLT4, MONEY4
            Case &H3C, &H3D, &H3E, &H7F : Return 8    ' MONEY, DATETIME, FLT8, INT8
        End Select
        Return 0
    End Function
    Private Function IsShortLen() As Boolean
        Return Code = BIGVARBIN OrElse Code = BIGVARCHR OrElse Code = BIGBINARY OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR
    End Function
    Private Function IsLongLen() As Boolean
        Return Code = TEXT OrElse Code = NTEXT OrElse Code = IMAGE
    End Function
    Private Function HasCollation() As Boolean
        Return Code = BIGVARCHR OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR OrElse Code = TEXT OrElse Code = NTEXT
    End Function

    ''' <summary>The wire type for a result column as the engine describes it.</summary>
    Public Shared Function FromColumn(ByVal c As ColumnInfo) As TdsType
        Dim name As String = If(c.SqlType, "").ToLowerInvariant().Trim()
        Dim size As Integer = c.Size, prec As Byte = c.Precision, scale As Byte = c.Scale
        Dim p = name.IndexOf("("c)
        If p > 0 Then                                   ' "varchar(50)", "decimal(18,2)"
            Dim args = name.Substring(p + 1).TrimEnd(")"c).Split(","c)
            name = name.Substring(0, p).Trim()
            If args(0).Trim() = "max" Then size = -1 Else Integer.TryParse(args(0), size)
            If size > 0 AndAlso size <= 38 Then prec = CByte(size)
            If args.Length > 1 Then Byte.TryParse(args(1), scale)
        End If
        Select Case name
            Case "int" : Return New TdsType(INTN, 4)
            Case "smallint" : Return New TdsType(INTN, 2)
            Case "tinyint" : Return New TdsType(INTN, 1)
            Case "bigint" : Return New TdsType(INTN, 8)
            Case "bit" : Return New TdsType(BITN, 1)
            Case "decimal", "numeric"
                If prec = 0 Then prec = 38
                Return New TdsType(If(name = "decimal", DECIMALN, NUMERICN), DecimalLen(prec), prec, scale)
            Case "money" : Return New TdsType(MONEYN, 8)
            Case "smallmoney" : Return New TdsType(MONEYN, 4)
            Case "float" : Return New TdsType(FLTN, 8)
            Case "real" : Return New TdsType(FLTN, 4)
            Case "smalldatetime" : Return New TdsType(DATETIMN, 4)
            ' These five types are all described as an 8-byte datetime here. SQL Server sends
            ' date, time, datetime2 and datetimeoffset as their own TDS types, each with its
            ' scale.
            Case "datetime", "datetime2", "date", "time", "datetimeoffset" : Return New TdsType(DATETIMN, 8)
            Case "uniqueidentifier" : Return New TdsType(GUIDTYPE, 16)
            Case "char" : Return New TdsType(BIGCHAR, If(size > 0 AndAlso size <= 8000, size, 8000))
            Case "varchar" : Return New TdsType(BIGVARCHR, If(size > 0 AndAlso size <= 8000, size, -1))
            Case "nchar" : Return New TdsType(NCHAR, If(size > 0 AndAlso size <= 4000, size * 2, 8000))
            Case "binary" : Return New TdsType(BIGBINARY, If(size > 0 AndAlso size <= 8000, size, 8000))
            ' timestamp and rowversion go out as varbinary here, whereas SQL Server describes them
            ' as binary(8).
            Case "varbinary", "timestamp", "rowversion" : Return New TdsType(BIGVARBIN, If(size > 0 AndAlso size <= 8000, size, -1))
            Case "text" : Return New TdsType(TEXT, Integer.MaxValue) With {.TableName = If(c.BaseTable, "")}
            Case "ntext" : Return New TdsType(NTEXT, Integer.MaxValue - 1) With {.TableName = If(c.BaseTable, "")}
            Case "image" : Return New TdsType(IMAGE, Integer.MaxValue) With {.TableName = If(c.BaseTable, "")}
        End Select
        If c.ClrType Is GetType(Byte()) Then Return New TdsType(BIGVARBIN, -1)
        Return New TdsType(NVARCHAR, If(size > 0 AndAlso size <= 4000, size * 2, -1))   ' nvarchar and anything unknown
    End Function

    Private Shared Function DecimalLen(ByVal prec As Integer) As Integer
        Return If(prec <= 9, 5, If(prec <= 19, 9, If(prec <= 28, 13, 17)))
    End Function

    ''' <summary>The SQL type name (for the engine) of a parameter sent with this TYPE_INFO.</summary>
    Public Function SqlName() As String
        Select Case Code
            Case INTN, &H30, &H34, &H38, &H7F
                Dim n = If(IsFixed(), FixedLen(Code), Length)
                Return If(n = 1, "tinyint", If(n = 2, "smallint", If(n = 8, "bigint", "int")))
            Case BITN, &H32 : Return "bit"
            Case DECIMALN, NUMERICN : Return String.Format("decimal({0},{1})", Prec, Scale)
            Case MONEYN, &H3C, &H7A : Return If(Length = 4 OrElse Code = &H7A, "smallmoney", "money")
            Case FLTN, &H3B, &H3E : Return If(Length = 4 OrElse Code = &H3B, "real", "float")
            Case DATETIMN, &H3A, &H3D : Return If(Length = 4 OrElse Code = &H3A, "smalldatetime", "datetime")
            Case DATEN : Return "date"
            Case TIMEN : Return "time"
            Case DATETIME2N : Return "datetime2"
            Case DATETIMEOFFSETN : Return "datetimeoffset"
            Case GUIDTYPE : Return "uniqueidentifier"
            Case BIGVARCHR : Return "varchar(" & If(Length < 0, "max", CStr(Length)) & ")"
            Case BIGCHAR : Return "char(" & Length & ")"
            Case NVARCHAR : Return "nvarchar(" & If(Length < 0, "max", CStr(Length \ 2)) & ")"
            Case NCHAR : Return "nchar(" & (Length \ 2) & ")"
            Case BIGVARBIN : Return "varbinary(" & If(Length < 0, "max", CStr(Length)) & ")"
            Case BIGBINARY : Return "binary(" & Length & ")"
            Case TEXT : Return "text"
            Case NTEXT : Return "ntext"
            Case IMAGE : Return "image"
        End Select
        Return "sql_variant"
    End Function

    ' ---------------- reading (RPC parameters) ----------------

    Public Shared Function ReadTypeInfo(ByVal r As BinaryReader) As TdsType
        Dim code = r.ReadByte()
        Dim fl = FixedLen(code)
        If fl > 0 Then Return New TdsType(code, fl)
        Dim t As New TdsType(code, 0)
        Select Case code
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE : t.Length = r.ReadByte()
            Case DECIMALN, NUMERICN, &H37, &H3F : t.Length = r.ReadByte() : t.Prec = r.ReadByte() : t.Scale = r.ReadByte()
            Case DATEN : t.Length = 3
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : t.Scale = r.ReadByte()
            Case BIGVARBIN, BIGVARCHR, BIGBINARY, BIGCHAR, NVARCHAR, NCHAR
                Dim n = r.ReadUInt16() : t.Length = If(n = &HFFFF, -1, CInt(n))
            Case TEXT, NTEXT, IMAGE : t.Length = r.ReadInt32()
            ' Parameters of types such as xml, sql_variant or user-defined types are refused here,
            ' although SQL Server accepts them.
            Case Else : Throw New TdsException("The stand-in does not take parameters of TDS type 0x" & code.ToString("X2") & ".", 8009)
        End Select
        ' The parameter's collation bytes are read and ignored, whereas SQL Server decodes the
        ' string by that collation.
        If t.HasCollation() Then r.ReadBytes(5)
        Return t
    End Function

    Public Function ReadValue(ByVal r As BinaryReader) As Object
        Dim n As Integer
        If IsFixed() Then
            n = Length
        ElseIf IsShortLen() Then
            If Length < 0 Then Return ReadPlp(r)
            n = r.ReadUInt16() : If n = &HFFFF Then Return DBNull.Value
        ElseIf IsLongLen() Then
            n = r.ReadInt32() : If n = -1 Then Return DBNull.Value
        Else
            n = r.ReadByte() : If n = 0 Then Return DBNull.Value
        End If
        Return Decode(r.ReadBytes(n))
    End Function

    Private Function ReadPlp(ByVal r As BinaryReader) As Object
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
        Dim ms As New MemoryStream()
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Exit Do
            ms.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return Decode(ms.ToArray())
    End Function

    Private Function Decode(ByVal b As Byte()) As Object
        Select Case Code
            Case INTN, &H30, &H34, &H38, &H7F
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case BITN, &H32 : Return b(0) <> 0
            Case FLTN, &H3B, &H3E : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case MONEYN, &H3C, &H7A
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case DATETIMN, &H3A, &H3D
                If b.Length = 4 Then Return Base1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                ' 1/300 s ticks rounded to whole milliseconds, as the client shows the value
                Return Base1900.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToInt32(b, 4) * 10.0R / 3.0R, MidpointRounding.AwayFromZero))
            Case DECIMALN, NUMERICN, &H37, &H3F
                Dim digits = New BigInteger(b.Skip(1).Concat({CByte(0)}).ToArray()).ToString().PadLeft(Scale + 1, "0"c)
                If Scale > 0 Then digits = digits.Insert(digits.Length - Scale, ".")
                Dim d = Decimal.Parse(digits, Globalization.CultureInfo.InvariantCulture)
                Return If(b(0) = 0, -d, d)
            Case GUIDTYPE : Return New Guid(b)
            Case DATEN : Return Date.MinValue.AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim tl = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim units As Long = 0
                For i = tl - 1 To 0 Step -1 : units = (units << 8) Or CLng(b(i)) : Next
                Dim ticks = units * CLng(Math.Pow(10, 7 - Scale))
                If Code = TIMEN Then Return New Date(ticks)
                Dim dt = Date.MinValue.AddDays(b(tl) Or (CInt(b(tl + 1)) << 8) Or (CInt(b(tl + 2)) << 16)).AddTicks(ticks)
                ' The offset is added to the stored UTC time and then dropped, so a datetimeoffset
                ' parameter arrives as a plain Date. SQL Server keeps the offset with the value.
                If Code = DATETIMEOFFSETN Then dt = dt.AddMinutes(BitConverter.ToInt16(b, tl + 3))
                Return dt
            Case BIGVARCHR, BIGCHAR, TEXT : Return Ansi.GetString(b)
            Case NVARCHAR, NCHAR, NTEXT : Return Encoding.Unicode.GetString(b)
        End Select
        Return b
    End Function

    ' ---------------- writing (columns and return values) ----------------

    Public Sub WriteTypeInfo(ByVal w As BinaryWriter, ByVal forColumn As Boolean)
        w.Write(Code)
        Select Case Code
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE : w.Write(CByte(Length))
            Case DECIMALN, NUMERICN : w.Write(CByte(Length)) : w.Write(Prec) : w.Write(Scale)
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : w.Write(Scale)
            Case BIGVARBIN, BIGVARCHR, BIGBINARY, BIGCHAR, NVARCHAR, NCHAR : w.Write(CUShort(If(Length < 0, &HFFFF, Length)))
            Case TEXT, NTEXT, IMAGE : w.Write(Length)
        End Select
        If HasCollation() Then w.Write(Collation)
        If forColumn AndAlso IsLongLen() Then w.Write(CByte(1)) : TdsOut.WriteUS(w, TableName)
    End Sub

    Public Sub WriteValue(ByVal w As BinaryWriter, ByVal v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        If IsShortLen() OrElse IsLongLen() Then
            Dim b As Byte() = Nothing
            If Not isNull Then
                If Code = BIGVARBIN OrElse Code = BIGBINARY OrElse Code = IMAGE Then
                    b = If(TryCast(v, Byte()), Ansi.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                Else
                    Dim s = If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    b = If(Code = NVARCHAR OrElse Code = NCHAR OrElse Code = NTEXT, Encoding.Unicode.GetBytes(s), Ansi.GetBytes(s))
                End If
            End If
            If IsLongLen() Then
                If b Is Nothing Then w.Write(CByte(0)) : Return
                ' The text pointer and timestamp are all zero bytes here, whereas SQL Server sends
                ' a real text pointer with a non-null value.
                w.Write(CByte(16)) : w.Write(New Byte(15) {}) : w.Write(New Byte(7) {}) : w.Write(b.Length) : w.Write(b)
            ElseIf Length < 0 Then
                If b Is Nothing Then w.Write(&HFFFFFFFFFFFFFFFFUL) : Return
                w.Write(CULng(b.Length))
                If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                w.Write(0)
            Else
                If b Is Nothing Then w.Write(CUShort(&HFFFF)) : Return
                If Code = BIGCHAR OrElse Code = NCHAR OrElse Code = BIGBINARY Then   ' fixed-width: pad
                    If b.Length < Length Then
                        Dim pad = If(Code = NCHAR, Encoding.Unicode.GetBytes(New String(" "c, (Length - b.Length) \ 2)), If(Code = BIGCHAR, Ansi.GetBytes(New String(" "c, Length - b.Length)), New Byte(Length - b.Length - 1) {}))
                        b = b.Concat(pad).ToArray()
                    End If
                End If
                w.Write(CUShort(b.Length)) : w.Write(b)
            End If
            Return
        End If
        If isNull Then w.Write(CByte(0)) : Return
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case Code
            Case INTN
                w.Write(CByte(Length))
                Select Case Length
                    Case 1 : w.Write(Convert.ToByte(v, inv))
                    Case 2 : w.Write(Convert.ToInt16(v, inv))
                    Case 4 : w.Write(Convert.ToInt32(v, inv))
                    Case Else : w.Write(Convert.ToInt64(v, inv))
                End Select
            Case BITN : w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v, inv), 1, 0)))
            Case FLTN
                w.Write(CByte(Length))
                If Length = 4 Then w.Write(Convert.ToSingle(v, inv)) Else w.Write(Convert.ToDouble(v, inv))
            Case MONEYN
                Dim m = CLng(Decimal.Round(Convert.ToDecimal(v, inv) * 10000D))
                w.Write(CByte(Length))
                If Length = 4 Then w.Write(CInt(m)) Else w.Write(CInt(m >> 32)) : w.Write(CUInt(m And &HFFFFFFFFL))
            Case DATETIMN
                Dim d = ToDate(v)
                Dim days = CInt((d.Date - Base1900).TotalDays)
                w.Write(CByte(Length))
                If Length = 4 Then
                    w.Write(CUShort(days)) : w.Write(CUShort(Math.Round(d.TimeOfDay.TotalMinutes)))
                Else
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0R / TimeSpan.TicksPerSecond, MidpointRounding.AwayFromZero))
                    If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                    w.Write(days) : w.Write(CInt(ticks))
                End If
            Case DECIMALN, NUMERICN
                Dim d = Decimal.Round(Convert.ToDecimal(v, inv), Scale, MidpointRounding.AwayFromZero)
                Dim bytes = BigInteger.Parse(Math.Abs(d).ToString("F" & Scale, inv).Replace(".", ""), inv).ToByteArray()
                Dim buf(Length - 2) As Byte
                Array.Copy(bytes, buf, Math.Min(bytes.Length, buf.Length))
                w.Write(CByte(Length)) : w.Write(CByte(If(d < 0, 0, 1))) : w.Write(buf)
            Case GUIDTYPE
                w.Write(CByte(16)) : w.Write(If(TypeOf v Is Guid, CType(v, Guid), Guid.Parse(v.ToString())).ToByteArray())
            Case Else
                Throw New TdsException("The stand-in cannot send TDS type 0x" & Code.ToString("X2") & ".")
        End Select
    End Sub

    Private Shared Function ToDate(ByVal v As Object) As Date
        If TypeOf v Is Date Then Return CDate(v)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
        If TypeOf v Is DateOnly Then Return CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
        If TypeOf v Is TimeSpan Then Return Base1900.Add(CType(v, TimeSpan))
        If TypeOf v Is TimeOnly Then Return Base1900.Add(CType(v, TimeOnly).ToTimeSpan())
        Return Convert.ToDateTime(v, Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
