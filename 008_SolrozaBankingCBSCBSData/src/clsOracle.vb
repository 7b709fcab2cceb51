Imports Microsoft.VisualBasic
''' <summary>
''' Every input is concatenated into the SQL text as it stands. Callers must pass valid Oracle
''' expressions and quoted literals.
''' </summary>
Public Class clsOracle

    'Definition : This Class will have only Methods for showing the 
    '             Equivalent Oracle String for the ANSI SQL.
    ' For Using the Equivalent Oracle String Value for a method, just Append this method at the 
    ' End of the SQLstring that you have formed

    Public OuterJoin As String = "+="
    Public InnerJoin As String = "=+"

    ''' <summary>
    ''' The DatePart codes are case-sensitive. Any other code returns an empty string.
    ''' </summary>
    Public Function [DateAdd](ByVal DatePart As String, ByVal mNumber As String, ByVal mDateVariable As String) As String
        'DatePart : D -- Days
        '           M -- Months 
        '           Y -- Years
        'mNumber  : No of DateParts to be added
        'mDateVariable : Date on which this function to be applied
        'Purpose  : This Function will Add the Given No of DateParts to Given Date

        Select Case DatePart
            Case "D"
                ' Adding a number to an Oracle date adds days. For example, ("D","5","trndate")
                ' gives "trndate + 5 ".
                DateAdd = mDateVariable & " + " + mNumber + " "

            Case "M"
                DateAdd = "add_months(" & mDateVariable & "," & mNumber & ")"

            Case "Y"
                ' Years are done as months. For example, ("Y","2","d") gives "add_months(d,12*2)".
                DateAdd = "add_months(" & mDateVariable & ",12*" & mNumber & ")"
            Case Else
                DateAdd = ""
        End Select

    End Function
    Public Function IsNull(ByVal mFieldName As String, ByVal mDefValue As String) As String
        Dim SqlString As String
        ' For example, ("x","0") gives "nvl(x,0)".
        SqlString = "nvl(" & mFieldName & "," & mDefValue & ")"
        IsNull = SqlString
    End Function
    Public Function InnerOuterJoin(ByVal mFieldName As String, ByVal mInOutJoin As clsSqlParser.InOutJoinEnum) As String
        'Purpose : to Return A Inner or Outer Join notation for a give field name.
        Select Case mInOutJoin
            Case clsSqlParser.InOutJoinEnum.OuterJoin
                ' Oracle's (+) marks the optional side. The caller writes the left field first,
                ' e.g. "a.acno" & "= b.acno (+) ".
                InnerOuterJoin = "= " & mFieldName & " (+) "
            Case clsSqlParser.InOutJoinEnum.InnerJoin
                InnerOuterJoin = "=+ " & mFieldName & " "
            Case Else
                InnerOuterJoin = ""
        End Select
    End Function

    ''' <summary>
    ''' On a blank DatePart the message is appended to whatever strError already holds. An unknown
    ''' non-blank code returns "" and adds no message.
    ''' </summary>
    Public Function [DateDiff](ByVal DatePart As String, ByVal mDtFldName1 As String, ByVal mDtFldName2 As String, ByRef strError As String) As String
        'DatePart : D -- Days
        '           M -- Months 
        '           Y -- Years
        'mDtFldName1: First Date Field Name
        'mDtFldName2: Second Date Field Name
        'Purpose  : This Function will give the Difference between the Two Given Date Fields
        '          DateDiff = (mDtFldName2-mDtFldName1) in DateParts 
        If Trim(DatePart) = "" Then
            strError = Trim(strError) & "* Date Part Must Not Be Empty" & vbCrLf & "  Please Enter 'D' For" _
            & " Days / 'M' For Months / 'Y' For Years "
            DateDiff = ""
            Exit Function
        End If

        Select Case DatePart
            Case "D"
                ' This gives mDtFldName2 minus mDtFldName1. mDtFldName2 must be text in
                ' 'DD-MON-YYYY' form.
                DateDiff = " to_char((to_date(" & mDtFldName2 & ",'DD-MON-YYYY')-" & mDtFldName1 & "),'999999')"
            Case "M"
                DateDiff = "to_char(months_between(" & mDtFldName2 & "," & mDtFldName1 & "),'999999')"
            Case "Y"
                ' Only the calendar years are compared. For example, 31-Dec-2023 to 01-Jan-2024
                ' gives 1.
                DateDiff = "to_char(to_date(" & mDtFldName2 & "),'YYYY')-to_char(to_date(" & mDtFldName1 & "),'YYYY')"
            Case Else
                DateDiff = ""
        End Select
    End Function

    Public Function SysTableQry(ByVal mTableNm As String) As String
        Dim SqlString As String
        ' Oracle's TAB view lists the current schema's objects. Unquoted names are stored in upper
        ' case, hence UCase.
        SqlString = "select * from tab where tname = '" & UCase(mTableNm) & "'"
        SysTableQry = SqlString
    End Function

    ''' <summary>
    ''' DECODE matches by equality only. The second and third pairs are added only when their
    ''' condition is not blank. With no else value, DECODE returns NULL when nothing matches. For
    ''' example, ("basetype","4","'CC'", mElseValue:="'X'") gives " Decode(basetype,4,'CC','X')".
    ''' </summary>
    Public Function CaseWhenThen(ByVal mFieldName As String, ByVal mFirstCond As String, ByVal mFirstValue As String, Optional ByVal mSecCond As String = "", Optional ByVal mSecValue As String = "", Optional ByVal mThirdCond As String = "", Optional ByVal mThirdValue As String = "", Optional ByVal mElseValue As String = "")
        ' To Create Case When Then Statement; Of Any of the RDBMS
        ' This Function Returns You that Sql String
        Dim SqlString
        SqlString = " Decode(" & mFieldName & "," & mFirstCond & "," & mFirstValue
        If Trim(mSecCond) <> "" Then
            SqlString = SqlString & "," & mSecCond & "," & mSecValue
        End If
        If Trim(mThirdCond) <> "" Then
            SqlString = SqlString & "," & mThirdCond & "," & mThirdValue
        End If
        If Trim(mElseValue) <> "" Then
            SqlString = SqlString & "," & mElseValue
        End If
        SqlString = SqlString & ")"
        CaseWhenThen = SqlString
    End Function

    ''' <summary>
    ''' mFormat is inserted as it stands, so it must carry its own quotes, e.g. "'DD-MM-YYYY'". An
    ''' unknown type returns "".
    ''' </summary>
    Public Function Cast(ByVal mFieldName As String, ByVal mConvertType As clsSqlParser.DataType, Optional ByVal mFormat As String = "") As String
        ' To Cast (convert) mFieldName (Either a FieldName/constant/function) to ConvertType (String/DateTime/Number)
        ' if Format is supplied then return converted value with the given format
        ' This Function Returns You Converted Value
        Dim SqlString As String
        Select Case mConvertType
            Case clsSqlParser.DataType.DtString
                If Trim(mFormat) <> "" Then
                    SqlString = " to_char(" & mFieldName & "," & mFormat & ")"
                Else
                    SqlString = " to_char(" & mFieldName & ")"
                End If
                Cast = SqlString
            Case clsSqlParser.DataType.DtNumber
                If Trim(mFormat) <> "" Then
                    SqlString = " to_number(" & mFieldName & "," & mFormat & ")"
                Else
                    SqlString = " to_number(" & mFieldName & ")"
                End If
                Cast = SqlString
            Case clsSqlParser.DataType.DtDate
                If Trim(mFormat) <> "" Then
                    SqlString = " to_date(" & mFieldName & "," & mFormat & ")"
                Else
                    SqlString = " to_date(" & mFieldName & ")"
                End If
                Cast = SqlString
            Case Else
                Cast = ""
                Exit Function
        End Select
    End Function


End Class
