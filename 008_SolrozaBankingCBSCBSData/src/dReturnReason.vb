' Reads and maintains the ReturnReason table, where one reason code can have rows in several
' languages (LangID). GetList builds a temporary table of reasons, preferring headings in the
' thread's current UI culture, then reads codes and optionally headings from it. GetAutoNo and
' InsertUpdateRecord number new codes from the rows of the current culture, so both depend on the
' UI culture at call time. GetCTSReturnReasonList reads the separate CTSReturnReason table in a
' fixed language.
Option Strict On
Option Explicit On
Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.Enums

''' <summary>
'''     Summary description for dReturnReason.
''' </summary>
Public Class dReturnReason
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dReturnReason"
    Protected Const TableName As String = "ReturnReason"
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"

    ''' <summary>
    ''' Only code is filtered, so every language row of that code is returned. A non-null sQuery is
    ''' run instead.
    ''' </summary>
    Public Function GetRecord(ByRef iCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim pQuery As String
            If IsNothing(sQuery) Then
                pQuery = "Select " & dbHelper.GetFieldNames("returnreason") & " from returnreason where code = " & iCode
            Else
                pQuery = CStr(sQuery)
            End If
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgAuto As Double
            ' Codes come from GetAutoNo, so they continue after the highest code in the current
            ' culture's rows. If it gives 13, two added rows get 13 and 14. Rows in other states
            ' keep their Code.
            lgAuto = GetAutoNo()
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable
        Try
            Dim strSQLStatement, strSQL1, strSQL2 As String
            strSQL2 = ""
            strSQL1 = ""

            ' Any error while building the temporary table is dropped by the empty Catch below.
            ' The final select still runs against the chosen table name.
            Try

                ' The culture name, such as en-US, selects the language of the headings returned.
                Dim objCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
                strSQL2 = objCulture.TextInfo.CultureName
                Dim lgTypeInteger As Integer
                ' SQL Server uses the session-local #tmpStats. Other databases get a real table
                ' named tmpStats_ plus a random number: Rnd() of 0.1234567 gives tmpStats_1234567.
                If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strSQL1 = "#tmpStats"
                Else
                    '--To generate random number for temp table name
                    Randomize()
                    lgTypeInteger = CInt(Rnd() * 10000000)
                    strSQL1 = "tmpStats_" & lgTypeInteger.ToString()
                End If
                If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Starts from the en-US rows. The left join adds no columns, because only a.*
                    ' is copied.
                    strSQLStatement = "select a.* into " & strSQL1 & " FROM ReturnReason a " _
                                & "LEFT OUTER JOIN ReturnReason b ON a.Code=b.Code AND UPPER(b.LangID)='" & strSQL2.Trim.ToUpper & "' " _
                                    & " WHERE UPPER(a.LangID)='EN-US' "
                    ExecuteQuery(strSQLStatement, False, 180)
                    ' For a non-English culture, headings and LangID are overwritten from that
                    ' language's rows, matched by code. Codes with no translation keep the English
                    ' text.
                    If strSQL2.Trim.ToUpper <> "EN-US" Then
                        strSQLStatement = "update " & strSQL1 & " set reasonhead = f2.reasonhead, langid = f2.langid from " & strSQL1 & " f1, ReturnReason f2 where f2.langid = '" & strSQL2 & "' and f1.code = f2.code"
                        ExecuteQuery(strSQLStatement, False, 180)
                    End If
                ElseIf Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle copies every ReturnReason row, in all languages, before the language
                    ' update below.
                    strSQLStatement = "CREATE TABLE " & strSQL1 & " AS SELECT * FROM ReturnReason "
                    ExecuteQuery(strSQLStatement, False, 180)
                    If strSQL2.Trim.ToUpper <> "EN-US" Then
                        strSQLStatement = "UPDATE " & strSQL1 & " SET (reasonhead , UPPER(langid)) = (select f2.reasonhead, UPPER(f2.langid) from " & strSQL1 & " f1, ReturnReason f2 where UPPER(f2.langid) = '" & strSQL2.Trim.ToUpper & "' and f1.code = f2.code)"
                        ExecuteQuery(strSQLStatement, False, 180)
                    End If
                End If
                ' Codes still absent from the temporary table are added once each. They take the
                ' largest heading and Subpatternno over all their languages, with LangID set to
                ' the upper-cased culture.
                strSQLStatement = "insert into " & strSQL1 & " (code,ReasonHead,langid,Subpatternno) select Code,max(ReasonHead),'" & strSQL2.Trim.ToUpper & "',max(Subpatternno) from returnreason where code not in (select code from " & strSQL1 & ") group by code"
                ExecuteQuery(strSQLStatement, False, 180)
            Catch

            End Try

            ' ListCodeAndDescription returns code and reasonhead. Any other option returns codes
            ' only. Both are sorted by code.
            If intListOpt = Enums.EnumClass.myListOptions.ListCodeAndDescription Then
                strSQLStatement = "select code,reasonhead from " & strSQL1 & " order by code"
            Else
                strSQLStatement = "select code from " & strSQL1 & " order by code"
            End If
            Dim dt As DataTable
            dt = OpenDataTable(strSQLStatement, TableName, True)
            ' With no rows the function returns Nothing rather than an empty table, because
            ' GetList is assigned only for a non-empty result.
            If dt.Rows.Count > 0 Then
                GetList = dt
            Else
                dt = Nothing
            End If
            ' Only Oracle's named table is dropped here. The SQL Server # table is session-scoped.
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(strSQL1, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns max(Code)+1 over rows whose LangID matches the current UI culture, ignoring case.
    ''' For example, codes 1 to 12 give 13. It returns 1 when that language has no rows.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Try
            Dim strQuery As String = ""
            Dim dt As New DataTable
            Dim strLangID As String = ""
            Dim Cul As String = String.Empty
            Dim ObjCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
            strLangID = ObjCulture.TextInfo.CultureName
            strQuery = "Select max(Code)+1 as code from  ReturnReason where UPPER(langid) = '" & strLangID.ToUpper & "'"
            dt = OpenDataTable(strQuery, TableName, True)
            ' MAX over no matching rows still yields one row holding a null, which is why Rows(0)
            ' is read without checking the count.
            GetAutoNo = CInt(IIf(IsDBNull(dt.Rows(0).Item("Code")), 1, dt.Rows(0).Item("Code")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function


    Public Function GetCTSReturnReasonList() As DataTable
        Try
            ' Unlike GetList, this reads CTSReturnReason for the fixed LangID en-GB whatever the
            ' UI culture is, and the rows are ordered by code.
            Dim pQuery As String = "select code,reasonhead from CTSReturnReason where langid='en-GB' order by code "
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSReturnReasonList", gModuleName, True)
        End Try

    End Function

End Class
