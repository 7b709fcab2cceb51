''' <summary>
''' Builds database-specific SQL fragments as plain strings: clsSqlParser keeps an RDBMS type number
''' and, when getObject runs, places a matching dialect object in the late-bound MyRDBMS field, so
''' callers set RDBMSType first and then call fragment builders through MyRDBMS. clsSqlServer is the
''' SQL Server dialect; each of its functions concatenates its arguments into T-SQL text. Arguments
''' are inserted exactly as given, so callers pass ready-formed column names, expressions or
''' literals; only SysTableQry escapes its input.
''' </summary>
Public Class clsSqlParser
    Private m_RDBMSTYPE As Int16
    Public MyRDBMS As Object


    Enum RDBMSTypeEnum
        SqlServer = 1
        Oracle = 2
        MySql = 3
    End Enum

    Enum InOutJoinEnum
        OuterJoin = 1
        InnerJoin = 2
    End Enum


    Enum DataType
        DtString = 1
        DtNumber = 2
        DtDate = 3
    End Enum
    ''' <summary>
    ''' Chooses the dialect class from RDBMSType (1 SQL Server, 2 Oracle, 3 MySql); any other value
    ''' leaves MyRDBMS as it was, so RDBMSType must be set before this call.
    ''' </summary>
    Public Function getObject() As Boolean

        Select Case RDBMSType
            Case RDBMSTypeEnum.SqlServer
                MyRDBMS = New clsSqlServer
            Case RDBMSTypeEnum.Oracle
                MyRDBMS = New clsOracle
            Case RDBMSTypeEnum.MySql
                MyRDBMS = New clsMySql
        End Select

    End Function
    Public Property RDBMSType() As Int16
        Get
            RDBMSType = m_RDBMSTYPE
        End Get
        Set(ByVal Value As Int16)
            m_RDBMSTYPE = Value
        End Set
    End Property

End Class
Public Class clsSqlServer

    Public OuterJoin As String
    Public InnerJoin As String
    Public Sub New()
        OuterJoin = "*="
        InnerJoin = "=*"
    End Sub
    Public Function DateAdd(ByVal DatePart As String, ByVal mNumber As String, ByVal mDateVariable As String) As String

        Select Case DatePart
            Case "D"
                Return "dateadd(Day," & mNumber & "," & mDateVariable & ")"
            Case "M"
                Return "dateadd(month," & mNumber & "," & mDateVariable & ")"
            Case "Y"
                Return "dateadd(year," & mNumber & "," & mDateVariable & ")"
        End Select
        Return ""
    End Function
    Public Function IsNull(ByVal mFieldName As String, ByVal mDefValue As String) As String
        IsNull = "isnull(" & mFieldName & "," & mDefValue & ")"
    End Function
    ''' <summary>
    ''' The result is meant to follow the left-hand column in a WHERE clause: OuterJoin gives "*=
    ''' col " and InnerJoin gives "= col ", with the trailing space kept for further concatenation;
    ''' any other enum value gives "".
    ''' </summary>
    Public Function InnerOuterJoin(ByVal mFieldName As String, ByVal mInOutJoin As clsSqlParser.InOutJoinEnum) As String
        Select Case mInOutJoin
            Case clsSqlParser.InOutJoinEnum.OuterJoin
                InnerOuterJoin = "*= " & mFieldName & " "
            Case clsSqlParser.InOutJoinEnum.InnerJoin
                InnerOuterJoin = "= " & mFieldName & " "

            Case Else
                InnerOuterJoin = ""

        End Select
    End Function

    ''' <summary>
    ''' A blank DatePart appends a two-line message to the caller's strError and returns ""; an
    ''' unrecognised non-blank code returns "" without any message, so callers must check both the
    ''' result and strError.
    ''' </summary>
    Public Function DateDiff(ByVal DatePart As String, ByVal mDtFldName1 As String, ByVal mDtFldName2 As String, ByRef strError As String) As String

        If Trim(DatePart) = "" Then
            strError = Trim(strError) & "* Date Part Must Not Be Empty" & vbCrLf & _
                        "  Please Enter 'D' For Days / 'M' For Months / 'Y' For Years "
            Return ""
        End If
        Select Case DatePart
            Case "D"
                Return "DateDiff(dd," & mDtFldName1 & "," & mDtFldName2 & ")"
            Case "M"
                Return "DateDiff(mm," & mDtFldName1 & "," & mDtFldName2 & ")"
            Case "Y"
                Return "DateDiff(yy," & mDtFldName1 & "," & mDtFldName2 & ")"
        End Select
        Return ""
    End Function

    Public Function SysTableQry(ByVal mTableNm As String) As String
        ' Single quotes in the table name are doubled so the name stays inside the literal, e.g.
        ' O'X becomes 'O''X'.
        SysTableQry = " select * from sysobjects where name = '" & Replace(mTableNm, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding the built string; for ("st",
    ''' "1", "'A'", "2", "'B'", , , "'C'") it yields " case st When 1 then 'A' When 2 Then 'B' Else
    ''' 'C' End ".
    ''' </summary>
    Public Function CaseWhenThen(ByVal mFieldName As String, ByVal mFirstCond As String, ByVal mFirstValue As String, _
                                Optional ByVal mSecCond As String = "", Optional ByVal mSecValue As String = "", _
                                Optional ByVal mThirdCond As String = "", Optional ByVal mThirdValue As String = "", _
                                Optional ByVal mElseValue As String = "")

        CaseWhenThen = " case " & mFieldName & " When " & mFirstCond & " then " & mFirstValue
        ' The second and third branches are added only when their condition is non-blank, so a
        ' value passed without its condition is dropped.
        If Trim(mSecCond) <> "" Then
            CaseWhenThen = CaseWhenThen & " When " & mSecCond & " Then " & mSecValue
        End If
        If Trim(mThirdCond) <> "" Then
            CaseWhenThen = CaseWhenThen & " When " & mThirdCond & " Then " & mThirdValue
        End If
        If Trim(mElseValue) <> "" Then
            CaseWhenThen = CaseWhenThen & " Else " & mElseValue
        End If
        CaseWhenThen = CaseWhenThen & " End "

    End Function

    ''' <summary>
    ''' Each type maps to one fixed SQL type (varchar without a length, int, or datetime), and an
    ''' unknown DataType returns "".
    ''' </summary>
    Public Function Cast(ByVal mFieldName As String, ByVal mConvertType As clsSqlParser.DataType, Optional ByVal mFormat As String = "") As String
        Select Case mConvertType
            Case clsSqlParser.DataType.DtString
                Return " cast(" & mFieldName & " as varchar)"
            Case clsSqlParser.DataType.DtNumber
                Return " cast(" & mFieldName & " as int)"
            Case clsSqlParser.DataType.DtDate
                Return " cast(" & mFieldName & " as datetime)"
            Case Else
                Return ""
        End Select
    End Function

End Class
