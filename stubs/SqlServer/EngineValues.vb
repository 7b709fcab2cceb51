' Stand-in for SQL Server (not the real server): the batch engine's T-SQL types, variables, scopes
' and value conversions (CAST/CONVERT rules, comparisons) for what it evaluates itself.
Imports System.Globalization
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports NpgsqlTypes

''' <summary>A declared T-SQL type: base name, length (-1 = max) and precision/scale.</summary>
Friend Class TType
    Public Name As String
    Public Len As Integer = -1
    Public Prec As Integer = 18
    Public Scale As Integer

    Public Shared Function Parse(ByVal s As String, Optional ByVal defLen As Integer = 1) As TType
        s = If(s, "sql_variant").Replace("[", "").Replace("]", "").Trim()
        Dim args As String() = {}
        Dim i = s.IndexOf("("c)
        If i >= 0 Then
            args = s.Substring(i + 1).TrimEnd(")"c, " "c).Split(","c)
            s = s.Substring(0, i)
        End If
        Dim t As New TType
        t.Init(s.Trim().ToLowerInvariant(), args, defLen)
        Return t
    End Function

    Public Shared Function FromRef(ByVal d As DataTypeReference, ByVal defLen As Integer) As TType
        Dim args As New List(Of String)
        Dim p = TryCast(d, ParameterizedDataTypeReference)
        If p IsNot Nothing Then
            For Each l In p.Parameters
                args.Add(If(TypeOf l Is MaxLiteral, "max", l.Value))
            Next
        End If
        Dim t As New TType
        t.Init(d.Name.BaseIdentifier.Value.ToLowerInvariant(), args.ToArray(), defLen)
        Return t
    End Function

    Private Sub Init(ByVal n As String, ByVal a As String(), ByVal defLen As Integer)
        Name = n
        Dim num = Function(k As Integer, dflt As Integer) As Integer
                      Dim v As Integer
                      If k < a.Length AndAlso Integer.TryParse(a(k).Trim(), v) Then Return v
                      If k < a.Length AndAlso a(k).Trim().ToLowerInvariant() = "max" Then Return -1
                      Return dflt
                  End Function
        ' A float(n) type keeps the name float and is held as a double for every n, while SQL
        ' Server makes float(1) to float(24) a real.
        Select Case n
            Case "decimal", "numeric" : Prec = num(0, 18) : Scale = num(1, 0)
            Case "money" : Prec = 19 : Scale = 4
            Case "smallmoney" : Prec = 10 : Scale = 4
            Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary" : Len = num(0, defLen)
            Case "sysname" : Len = 128
        End Select
    End Sub

    ''' <summary>i integer, b bit, d decimal, f float, t datetime, s string, x binary, v anything.</summary>
    Public ReadOnly Property Kind As Char
        Get
            Select Case Name
                Case "int", "smallint", "tinyint", "bigint" : Return "i"c
                Case "bit" : Return "b"c
                Case "decimal", "numeric", "money", "smallmoney" : Return "d"c
                Case "float", "real" : Return "f"c
                Case "datetime", "smalldatetime", "date", "datetime2", "datetimeoffset" : Return "t"c
                Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "uniqueidentifier", "xml", "time" : Return "s"c
                Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return "x"c
                Case Else : Return "v"c
            End Select
        End Get
    End Property

    ''' <summary>The PostgreSQL type a variable of this type is bound as (loose: strings untyped, so PG infers).</summary>
    Public Function DbType(ByVal value As Object, ByVal loose As Boolean) As NpgsqlDbType
        Select Case Name
            Case "int" : Return NpgsqlDbType.Integer
            Case "smallint", "tinyint", "bit" : Return NpgsqlDbType.Smallint
            Case "bigint" : Return NpgsqlDbType.Bigint
            Case "float" : Return NpgsqlDbType.Double
            Case "real" : Return NpgsqlDbType.Real
        End Select
        Select Case Kind
            Case "d"c : Return NpgsqlDbType.Numeric
            Case "t"c : Return NpgsqlDbType.Timestamp
            Case "s"c : Return If(loose, NpgsqlDbType.Unknown, NpgsqlDbType.Text)
            Case "x"c : Return NpgsqlDbType.Bytea
        End Select
        Select Case True   ' sql_variant: from the value
            Case TypeOf value Is Integer : Return NpgsqlDbType.Integer
            Case TypeOf value Is Long : Return NpgsqlDbType.Bigint
            Case TypeOf value Is Short, TypeOf value Is Byte, TypeOf value Is Boolean : Return NpgsqlDbType.Smallint
            Case TypeOf value Is Decimal : Return NpgsqlDbType.Numeric
            Case TypeOf value Is Double, TypeOf value Is Single : Return NpgsqlDbType.Double
            Case TypeOf value Is DateTime : Return NpgsqlDbType.Timestamp
            Case TypeOf value Is Byte() : Return NpgsqlDbType.Bytea
        End Select
        Return If(loose, NpgsqlDbType.Unknown, NpgsqlDbType.Text)
    End Function
End Class

Friend Class Var
    Public Name As String
    Public Type As TType
    Public Value As Object = DBNull.Value
    Public Sub New(ByVal name As String, ByVal type As TType, ByVal value As Object)
        Me.Name = name : Me.Type = type : Me.Value = Conv.Coerce(value, type)
    End Sub
End Class

Friend Enum FrameKind
    Batch
    Dynamic
    Proc
    Func
End Enum

''' <summary>One scope: a batch, a dynamic batch (EXEC/sp_executesql), a procedure or a function.</summary>
Friend Class Frame
    Public Kind As FrameKind
    Public Src As String
    Public ProcName As String
    Public RetVal As Object
    Public ReadOnly Vars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly TempTables As New List(Of String)
    Public ReadOnly LocalCursors As New List(Of String)
    Public Sub New(ByVal kind As FrameKind, ByVal src As String)
        Me.Kind = kind : Me.Src = src
    End Sub
    Public Function Text(ByVal f As TSqlFragment) As String
        Dim t = Src.Substring(f.StartOffset, f.FragmentLength)
        ' ScriptDom starts an EXISTS predicate (and what begins with one) after the keyword.
        Dim i = f.StartOffset
        While i > 0 AndAlso Char.IsWhiteSpace(Src(i - 1))
            i -= 1
        End While
        If i >= 6 AndAlso String.Equals(Src.Substring(i - 6, 6), "exists", StringComparison.OrdinalIgnoreCase) AndAlso (i = 6 OrElse Not Char.IsLetterOrDigit(Src(i - 7))) Then
            Return Src.Substring(i - 6, f.StartOffset + f.FragmentLength - (i - 6))
        End If
        Return t
    End Function
End Class

''' <summary>A cursor: its select, run and buffered at OPEN.</summary>
Friend Class Cursor
    Public SelectText As String
    Public Scope As Frame
    Public Rows As List(Of Object())
    Public Pos As Integer
End Class

''' <summary>An argument of a procedure call.</summary>
Friend Class Arg
    Public Name As String
    Public Value As Object = DBNull.Value
    Public IsOutput As Boolean
    Public IsDefault As Boolean
End Class

''' <summary>Thrown by the engine's own evaluator when PostgreSQL must evaluate an expression.</summary>
Friend Class NotLocal
    Inherits Exception
End Class

''' <summary>T-SQL's conversion and comparison rules for the values the engine holds.</summary>
Friend Module Conv
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public ReadOnly EnUs As CultureInfo = CultureInfo.GetCultureInfo("en-US")
    ''' <summary>
    ''' The formats are tried in this order, and dd-MM-yyyy comes ahead of MM-dd-yyyy, so 03-04-2020
    ''' reads as 3 April here, while SQL Server under its us_english mdy date format reads it as 4
    ''' March.
    ''' </summary>
    Private ReadOnly DateFormats As String() = {"yyyyMMdd", "yyyyMMdd HH:mm:ss", "dd-MMM-yyyy", "dd-MMM-yyyy HH:mm:ss", "d-MMM-yyyy", "dd/MMM/yyyy", "dd MMM yyyy",
        "MM/dd/yyyy", "M/d/yyyy", "MM/dd/yyyy HH:mm:ss", "M/d/yyyy h:mm:ss tt", "M/d/yyyy H:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss",
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "MMM d yyyy h:mmtt", "MMM d yyyy", "dd-MM-yyyy", "yyyy/MM/dd", "MM-dd-yyyy"}

    Public Function Fail(ByVal number As Integer, ByVal msg As String) As TdsException
        Return New TdsException(msg, number)
    End Function

    Public Function IsNull(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Public Function IsNum(ByVal v As Object) As Boolean
        Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Decimal _
            OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Boolean
    End Function

    Public Function IsInt(ByVal v As Object) As Boolean
        Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Boolean
    End Function

    Public Function IsFloat(ByVal v As Object) As Boolean
        Return TypeOf v Is Double OrElse TypeOf v Is Single
    End Function

    Public Function ToDec(ByVal v As Object) As Decimal
        Select Case True
            Case TypeOf v Is Boolean : Return If(CBool(v), 1D, 0D)
            Case TypeOf v Is String
                Dim s = CStr(v).Trim(), d As Decimal
                If s = "" Then Return 0D
                If Decimal.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
                Throw Fail(8114, "Error converting data type varchar to numeric.")
            Case TypeOf v Is Double, TypeOf v Is Single
                Try
                    Return CDec(CDbl(v))
                Catch ex As OverflowException
                    Throw Fail(8115, "Arithmetic overflow error converting float to data type numeric.")
                End Try
            Case IsNum(v) : Return Convert.ToDecimal(v, Inv)
            Case TypeOf v Is DateTime : Return CDec((CDate(v) - New DateTime(1900, 1, 1)).TotalDays)
        End Select
        Throw Fail(257, "Implicit conversion to numeric is not allowed.")
    End Function

    Public Function ParseDate(ByVal s As String) As DateTime
        Dim d As DateTime
        s = s.Trim()
        If DateTime.TryParseExact(s, DateFormats, EnUs, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        If DateTime.TryParse(s, EnUs, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Throw Fail(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    ''' <summary>CONVERT(varchar, date, style).</summary>
    Public Function DateStyle(ByVal d As DateTime, ByVal style As Integer) As String
        Dim f As String
        Select Case style
            Case 1 : f = "MM/dd/yy"
            Case 101 : f = "MM/dd/yyyy"
            Case 2 : f = "yy.MM.dd"
            Case 102 : f = "yyyy.MM.dd"
            Case 3 : f = "dd/MM/yy"
            Case 103 : f = "dd/MM/yyyy"
            Case 4 : f = "dd.MM.yy"
            Case 104 : f = "dd.MM.yyyy"
            Case 5 : f = "dd-MM-yy"
            Case 105 : f = "dd-MM-yyyy"
            Case 6 : f = "dd MMM yy"
            Case 106 : f = "dd MMM yyyy"
            Case 107 : f = "MMM dd, yyyy"
            Case 8, 108 : f = "HH:mm:ss"
            Case 9, 109 : f = "MMM dd yyyy h:mm:ss:ffftt"
            Case 10 : f = "MM-dd-yy"
            Case 110 : f = "MM-dd-yyyy"
            Case 11 : f = "yy/MM/dd"
            Case 111 : f = "yyyy/MM/dd"
            Case 12 : f = "yyMMdd"
            Case 112 : f = "yyyyMMdd"
            Case 13, 113 : f = "dd MMM yyyy HH:mm:ss:fff"
            Case 14, 114 : f = "HH:mm:ss:fff"
            Case 20, 120 : f = "yyyy-MM-dd HH:mm:ss"
            Case 21, 121 : f = "yyyy-MM-dd HH:mm:ss.fff"
            Case 126 : f = "yyyy-MM-ddTHH:mm:ss.fff"
            ' Styles not listed fall back to the default text, including 0 and 100 but also styles
            ' SQL Server does format, such as 23 (yyyy-mm-dd) and 127. SQL Server rejects style
            ' numbers it does not know, but here they come back in the default format.
            Case Else : Return ToStr(d)
        End Select
        Return d.ToString(f, EnUs)
    End Function

    ''' <summary>CAST(x AS varchar) of a value.</summary>
    Public Function ToStr(ByVal v As Object) As String
        Select Case True
            Case TypeOf v Is String : Return CStr(v)
            Case TypeOf v Is Boolean : Return If(CBool(v), "1", "0")
            Case TypeOf v Is Double, TypeOf v Is Single
                Dim s = CDbl(v).ToString("G6", Inv)
                Dim e = s.IndexOf("E"c)
                If e < 0 Then Return s
                Dim ex = CInt(s.Substring(e + 1))
                Return s.Substring(0, e) & "e" & If(ex < 0, "-", "+") & Math.Abs(ex).ToString("000")
            Case TypeOf v Is DateTime
                Dim d = CDate(v)
                Return d.ToString("MMM", EnUs) & " " & d.Day.ToString().PadLeft(2) & " " & d.Year & " " &
                    d.ToString("%h", EnUs).PadLeft(2) & d.ToString(":mmtt", EnUs)
            ' Bytes are decoded as UTF-8, unlike SQL Server, which takes them as raw characters of
            ' the target's code page, or as two bytes per character for nvarchar.
            Case TypeOf v Is Byte() : Return Text.Encoding.UTF8.GetString(CType(v, Byte()))
            Case TypeOf v Is IFormattable : Return CType(v, IFormattable).ToString(Nothing, Inv)
        End Select
        Return v.ToString()
    End Function

    Private Function Overflow(ByVal t As TType) As TdsException
        Return Fail(8115, "Arithmetic overflow error converting expression to data type " & t.Name & ".")
    End Function

    ''' <summary>T-SQL's conversion of a value to a declared type (SET/SELECT assignment, CAST).</summary>
    Public Function Coerce(ByVal v As Object, ByVal t As TType) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is DateOnly Then v = CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
        Select Case t.Kind
            Case "i"c
                If TypeOf v Is DateTime Then Throw Fail(529, "Explicit conversion from data type datetime to " & t.Name & " is not allowed.")
                Dim d As Decimal
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim()
                    If s <> "" AndAlso Not Decimal.TryParse(s, NumberStyles.AllowLeadingSign Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, Inv, d) Then
                        Throw Fail(245, "Conversion failed when converting the varchar value '" & s & "' to data type " & t.Name & ".")
                    End If
                Else
                    d = Decimal.Truncate(ToDec(v))
                End If
                Try
                    Select Case t.Name
                        Case "tinyint" : Return CByte(d)
                        Case "smallint" : Return CShort(d)
                        Case "int" : Return CInt(d)
                        Case Else : Return CLng(d)
                    End Select
                Catch ex As OverflowException
                    Throw Overflow(t)
                End Try
            Case "b"c
                If TypeOf v Is String Then
                    Select Case CStr(v).Trim().ToLowerInvariant()
                        Case "true" : Return True
                        Case "false" : Return False
                    End Select
                End If
                Return ToDec(v) <> 0D
            Case "d"c
                Dim d = Math.Round(ToDec(v), Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero)
                ' The overflow check runs only below 29 integer digits, and a .NET Decimal holds
                ' about 28 significant digits. Values that SQL Server's decimal(38) accepts beyond
                ' that range fail or lose digits here rather than being checked.
                If t.Prec - t.Scale < 29 AndAlso Math.Abs(d) >= CDec(Math.Pow(10, t.Prec - t.Scale)) Then
                    Throw Fail(8115, "Arithmetic overflow error converting numeric to data type numeric.")
                End If
                Return d
            Case "f"c
                Dim x As Double
                If TypeOf v Is String Then
                    If Not Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, x) Then Throw Fail(8114, "Error converting data type varchar to float.")
                ElseIf TypeOf v Is DateTime Then
                    x = (CDate(v) - New DateTime(1900, 1, 1)).TotalDays
                Else
                    x = Convert.ToDouble(v, Inv)
                End If
                Return If(t.Name = "real", CObj(CSng(x)), x)
            Case "t"c
                Dim d As DateTime
                Select Case True
                    Case TypeOf v Is DateTime : d = CDate(v)
                    Case TypeOf v Is DateTimeOffset : d = CType(v, DateTimeOffset).DateTime
                    Case TypeOf v Is String : d = ParseDate(CStr(v))
                    ' Numbers become dates for every Kind t type, including date and datetime2.
                    ' SQL Server allows int to datetime but rejects explicit conversion from int
                    ' to date or datetime2 with error 529.
                    Case IsNum(v) : d = New DateTime(1900, 1, 1).AddDays(CDbl(ToDec(v)))
                    Case Else : Throw Fail(529, "Explicit conversion to datetime is not allowed.")
                End Select
                Return If(t.Name = "date", d.Date, d)
            Case "s"c
                ' uniqueidentifier, xml and time values pass through as plain strings with no
                ' format check. SQL Server rejects text that is not a valid GUID, XML document or
                ' time.
                Dim s = ToStr(v)
                If t.Len > 0 AndAlso s.Length > t.Len Then s = s.Substring(0, t.Len)
                If t.Len > 0 AndAlso (t.Name = "char" OrElse t.Name = "nchar") Then s = s.PadRight(t.Len)
                Return s
            Case "x"c
                ' Strings become UTF-8 bytes, and the declared length is ignored. SQL Server uses
                ' the code-page or UTF-16 bytes, truncates to binary(n) or varbinary(n), and
                ' zero-pads binary(n).
                If TypeOf v Is String Then Return Text.Encoding.UTF8.GetBytes(CStr(v))
                Return v
        End Select
        Return v
    End Function

    ''' <summary>Compares two values as T-SQL does (strings case-insensitive, trailing blanks ignored); Nothing for NULL.</summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer?
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        If TypeOf a Is String AndAlso TypeOf b Is String Then
            Return String.Compare(CStr(a).TrimEnd(" "c), CStr(b).TrimEnd(" "c), EnUs, CompareOptions.IgnoreCase)
        End If
        If TypeOf a Is DateTime OrElse TypeOf b Is DateTime Then
            If TypeOf a Is String Then a = ParseDate(CStr(a))
            If TypeOf b Is String Then b = ParseDate(CStr(b))
            If TypeOf a Is DateTime AndAlso TypeOf b Is DateTime Then Return DateTime.Compare(CDate(a), CDate(b))
            Throw New NotLocal
        End If
        If IsNum(a) AndAlso TypeOf b Is String Then b = StrToNum(CStr(b), a)
        If IsNum(b) AndAlso TypeOf a Is String Then a = StrToNum(CStr(a), b)
        If IsNum(a) AndAlso IsNum(b) Then
            If IsFloat(a) OrElse IsFloat(b) Then Return Convert.ToDouble(a, Inv).CompareTo(Convert.ToDouble(b, Inv))
            Return ToDec(a).CompareTo(ToDec(b))
        End If
        Throw New NotLocal
    End Function

    ''' <summary>A string converted to the numeric type of the other operand (T-SQL's type precedence).</summary>
    Public Function StrToNum(ByVal s As String, ByVal other As Object) As Object
        If IsInt(other) Then Return Coerce(s, TType.Parse(If(TypeOf other Is Long, "bigint", "int")))
        If IsFloat(other) Then Return Coerce(s, TType.Parse("float"))
        Return ToDec(s)
    End Function

    ''' <summary>+ - * / % of two values.</summary>
    Public Function Arith(ByVal op As BinaryExpressionType, ByVal a As Object, ByVal b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        If op = BinaryExpressionType.Add AndAlso TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        ' Any DateTime value takes a number as days here. SQL Server allows this for datetime and
        ' smalldatetime but raises an operand type clash for date and datetime2.
        If TypeOf a Is DateTime AndAlso IsNum(b) AndAlso (op = BinaryExpressionType.Add OrElse op = BinaryExpressionType.Subtract) Then
            Return CDate(a).AddDays(If(op = BinaryExpressionType.Add, 1, -1) * CDbl(ToDec(b)))
        End If
        If IsNum(a) AndAlso TypeOf b Is String Then b = StrToNum(CStr(b), a)
        If IsNum(b) AndAlso TypeOf a Is String Then a = StrToNum(CStr(a), b)
        If Not (IsNum(a) AndAlso IsNum(b)) Then Throw New NotLocal
        If IsFloat(a) OrElse IsFloat(b) Then
            Dim x = Convert.ToDouble(a, Inv), y = Convert.ToDouble(b, Inv)
            Select Case op
                Case BinaryExpressionType.Add : Return x + y
                Case BinaryExpressionType.Subtract : Return x - y
                Case BinaryExpressionType.Multiply : Return x * y
                Case BinaryExpressionType.Divide
                    If y = 0 Then Throw Fail(8134, "Divide by zero error encountered.")
                    Return x / y
            End Select
            Throw New NotLocal
        End If
        If Not (IsInt(a) AndAlso IsInt(b)) Then
            Dim x = ToDec(a), y = ToDec(b)
            Select Case op
                Case BinaryExpressionType.Add : Return x + y
                Case BinaryExpressionType.Subtract : Return x - y
                Case BinaryExpressionType.Multiply : Return x * y
                Case BinaryExpressionType.Modulo
                    If y = 0 Then Throw Fail(8134, "Divide by zero error encountered.")
                    Return x Mod y
            End Select
            Throw New NotLocal   ' decimal division: PostgreSQL's scale rules are closer
        End If
        Dim big = TypeOf a Is Long OrElse TypeOf b Is Long
        Dim i = Convert.ToInt64(If(TypeOf a Is Boolean, If(CBool(a), 1, 0), a), Inv), j = Convert.ToInt64(If(TypeOf b Is Boolean, If(CBool(b), 1, 0), b), Inv)
        Dim r As Decimal
        Select Case op
            Case BinaryExpressionType.Add : r = CDec(i) + j
            Case BinaryExpressionType.Subtract : r = CDec(i) - j
            Case BinaryExpressionType.Multiply : r = CDec(i) * j
            Case BinaryExpressionType.Divide, BinaryExpressionType.Modulo
                If j = 0 Then Throw Fail(8134, "Divide by zero error encountered.")
                r = If(op = BinaryExpressionType.Divide, i \ j, i Mod j)
            Case BinaryExpressionType.BitwiseAnd : r = i And j
            Case BinaryExpressionType.BitwiseOr : r = i Or j
            Case BinaryExpressionType.BitwiseXor : r = i Xor j
            Case Else : Throw New NotLocal
        End Select
        Return Coerce(r, TType.Parse(If(big, "bigint", "int")))
    End Function
End Module
