' Data access for inward cheque returns, with read-only views that can switch to OutwardReturn.
' GetRecord and InsertUpdateRecord read by auto, branch and trndate and save with consecutive new
' Auto numbers. GetListToMergeInToOwdClg finds the branch's city through dBranchMaster and its
' clearing suspense GL account through dCities, then lists unmerged, non-status-9 returns posted
' to that account on a clearing date. GetListForView and GetRecordForDisplay join reason
' descriptions built by GetSubQueryForLangDesc, and NoofTimesChequeReturned counts past returns of
' a cheque.
Option Strict Off
Option Explicit On
Imports System.Transactions

Public Class dInwardReturn
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInwardReturn"
    Protected Const TableName As String = "InwardReturn"

    Public Function GetRecord(ByVal lgAuto As Integer, _
                             ByVal vrTrnDate As Object, _
                             ByVal lgBranchCode As Integer, _
                             Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim strSQLQuery As String
        Try
            ' With Option Strict Off, a missing sQuery reaches String.IsNullOrEmpty as Nothing,
            ' and an all-blank one fails the Trim test, so both use the key-based query. Any other
            ' text runs verbatim, the three key parameters are ignored, and vrTrnDate is not
            ' converted at all.
            If String.IsNullOrEmpty(sQuery) OrElse sQuery.Trim = "" Then
                strSQLQuery = dbHelper.GetSelectQuery(TableName) & _
                                " where auto=" & lgAuto & _
                                " and branchcode=" & lgBranchCode & _
                                " and trndate='" & GetDateStringForSQL(CDate(vrTrnDate), False) & "'"
            Else
                strSQLQuery = sQuery
            End If
            rs = OpenDataTable(strSQLQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
        GetRecord = rs
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim tAuto As Long
        Dim drRow As DataRow
        Try
            ' Added rows take consecutive numbers starting from one GetNextAutoNo value, as in the
            ' branch clearing data class.
            tAuto = GetNextAutoNo(TableName)
            For Each drRow In rs.Rows
                If drRow.RowState = DataRowState.Added Then
                    drRow("Auto") = tAuto
                    tAuto = tAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetListToMergeInToOwdClg(ByVal vrClgDate As Object, _
                                             ByVal lgBranchCode As Integer) As DataTable
        Dim rs As DataTable
        Dim objBranchMaster As New dBranchMaster
        Dim objCities As New dCities
        Dim strSQLQuery As String
        Dim rsBrMaster As DataTable
        Dim shCityCode As Short
        Dim dblClgSuspenseAc As Double
        Try
            With objBranchMaster
                ' If the branch is missing, shCityCode stays 0 and the city lookup below runs for
                ' code 0.
                rsBrMaster = .GetRecord(lgBranchCode, Nothing)
                If rsBrMaster.Rows.Count > 0 Then
                    shCityCode = rsBrMaster.Rows(0)("CityCode")
                End If
            End With

            With objCities
                ' rsBrMaster is reused here for the city table, so the Finally block later clears
                ' the city result, not the branch result.
                rsBrMaster = .GetRecord(shCityCode, Nothing)
                If rsBrMaster.Rows.Count > 0 Then
                    ' A missing city row or a null ClearingSuspenseGLAc leaves dblClgSuspenseAc at
                    ' 0, so the query then looks for returns on account 0.
                    dblClgSuspenseAc = IIf(IsDBNull(rsBrMaster.Rows(0)("ClearingSuspenseGLAc")) = True, 0, rsBrMaster.Rows(0)("ClearingSuspenseGLAc"))
                End If
            End With

            ' A null status counts as 0 and a null mergestatus counts as 0. For example, a row
            ' with status 9 is excluded, while a row with status null and mergestatus null is
            ' listed.
            strSQLQuery = "select auto,branchcode,trndate,acno,chequeno,chequedate,bankcode,clgbranchcode,amount" & _
                            " from InwardReturn where acno=" & dblClgSuspenseAc & " and clearingdate='" & GetDateStringForSQL(CDate(vrClgDate), False) & _
                            "' and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(mergestatus,0)=0"
            rs = OpenDataTable(strSQLQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListToMergeInToOwdClg", gModuleName, True)
        Finally
            objBranchMaster = Nothing
            objCities = Nothing
            If Not rsBrMaster Is Nothing Then
                rsBrMaster.Clear()
                rsBrMaster.Dispose()
                rsBrMaster = Nothing
            End If
        End Try
        Return rs
    End Function



    ''' <summary>
    ''' The count covers every branch and date for this cheque number on this account. If no row or
    ''' a null count comes back, the function falls through and returns the Short default of 0.
    ''' </summary>
    Public Function NoofTimesChequeReturned(ByVal lgChqNo As Integer, ByVal dblAcNo As Double) As Short
        Dim rs As DataTable
        Dim strSqlStmt As String

        Try

            strSqlStmt = "select count(*) from InwardReturn where chequeno=" & lgChqNo & _
                            " and acno=" & dblAcNo
            rs = OpenDataTable(strSqlStmt, TableName, True)
            If rs.Rows.Count > 0 Then
                If Not IsDBNull(rs.Rows(0).Item(0)) Then
                    NoofTimesChequeReturned = rs.Rows(0).Item(0)
                    Exit Function
                End If
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "NoofTimesChequeReturned", gModuleName, True)
        Finally
            ' This runs even after Exit Function, and the return value is already set by then.
            rs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' pInwardOrOutward 1 reads InwardReturn, and any other value reads OutwardReturn. The same
    ''' branch filter and service-branch option used in GetInwClgSign apply here.
    ''' </summary>
    Public Function GetListForView(ByVal pInwardOrOutward As Integer, ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pFromTrnDate As Object, ByVal pToTrnDate As Object, Optional blnIsClearintThroughServiceBranch As Boolean = False) As DataTable
        Dim rs As DataTable = Nothing
        Dim sqlStr As String = String.Empty
        Dim strSubQuery As String
        Dim strOrOu As String
        Try
            If pInwardOrOutward = 1 Then
                strOrOu = TableName
            Else
                strOrOu = "OutwardReturn"
            End If
            ' The subquery supplies ReasonHeadDesc for each returnreason Code. Reason1 is compared
            ' with a null value treated as 0, and no match leaves ReasonHeadDesc null rather than
            ' dropping the row.
            strSubQuery = GetSubQueryForLangDesc("returnreason", "ReasonHead", "ReasonHeadDesc", "Code")
            sqlStr = sqlStr & " SELECT a.Auto,a.AcNo,b.Name,a.TrnDate,a.Amount,c.ReasonHeadDesc FROM " & strOrOu & " a "
            sqlStr = sqlStr & " LEFT OUTER JOIN "
            sqlStr = sqlStr & "(" & strSubQuery & ")  c "
            sqlStr = sqlStr & " ON " & GetIsNullForSQL() & "(a.Reason1,0)=c.Code"
            ' Accounts is joined through the WHERE clause on AcNo, so a return whose AcNo has no
            ' Accounts row is dropped, unlike an unmatched reason.
            sqlStr = sqlStr & ",Accounts b WHERE "
            If blnIsClearintThroughServiceBranch = True Then
                sqlStr = sqlStr & "( a.BranchCode = " & pBranchCode & " or a.BranchCode in( select code from branchmaster where servicebranchcode=" & pBranchCode & "))"
            Else
                sqlStr = sqlStr & "a.BranchCode = " & pBranchCode
            End If
            ' Both dates must convert with CDate, and BETWEEN includes returns dated on either
            ' end.
            sqlStr = sqlStr & " AND a.AcNo=b.AcNo And a.AcNo = " & pAcNo & _
               " AND a.TrnDate BETWEEN '" & GetDateStringForSQL(CDate(pFromTrnDate), False) & _
               "' AND '" & GetDateStringForSQL(CDate(pToTrnDate), False) & "' "
            sqlStr = sqlStr & " ORDER BY a.TrnDate "
            ' The result table is named InwardOutwardreturn whichever source table was read.
            rs = OpenDataTable(sqlStr, "InwardOutwardreturn", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForView", gModuleName, True)
        Finally
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Returns one return row, chosen by auto, trndate and branch, with all its columns plus
    ''' operator and supervisor codes, clearing bank and branch names, account name, pattern
    ''' description and reason descriptions.
    ''' </summary>
    Public Function GetRecordForDisplay(ByVal pInwardOrOutward As Integer, ByVal pBranchCode As Integer, ByVal pAuto As Long, ByVal pTrnDate As Object) As DataTable
        Dim rs As DataTable = Nothing
        Dim sqlStr As String = String.Empty
        Dim strSubQuery As String
        Dim strOrOu As String
        Try

            If pInwardOrOutward = 1 Then
                strOrOu = TableName
            Else
                strOrOu = "OutwardReturn"
            End If
            strSubQuery = GetSubQueryForLangDesc("returnreason", "ReasonHead", "ReasonHeadDesc", "Code")
            sqlStr = sqlStr & " SELECT a.*,b.AlphaCode AS OprAlphaCode,c.AlphaCode AS SprAlphaCode,e.Name AS ClgBankName," & _
                "f.Name AS ClgBranchName,g.Name AS AcName,m.Description AS ReturnSubPatternDesc,h.ReasonHeadDesc AS Reason1Desc "
            ' Only inward returns get Reason2Desc through Reason5Desc. For OutwardReturn those
            ' columns are absent, so callers must not expect them there.
            If pInwardOrOutward = 1 Then
                sqlStr = sqlStr & ",i.ReasonHeadDesc AS Reason2Desc,j.ReasonHeadDesc AS Reason3Desc,k.ReasonHeadDesc AS Reason4Desc,l.ReasonHeadDesc AS Reason5Desc "
            End If
            sqlStr = sqlStr & "FROM " & strOrOu & " a "
            sqlStr = sqlStr & " LEFT OUTER JOIN Users b ON a.Operator=b.Code  "
            sqlStr = sqlStr & " LEFT OUTER JOIN Users C ON a.Supervisor=c.Code "
            ' BranchMaster and Accounts are inner joins, so the result is empty if either row is
            ' missing. BranchMaster's CityCode is what scopes the clearing bank and clearing
            ' branch name lookups.
            sqlStr = sqlStr & " INNER JOIN BranchMaster d ON a.BranchCode=d.Code "
            sqlStr = sqlStr & " LEFT OUTER JOIN  ClearingBanks e ON a.BankCode=e.Code AND d.CityCode=e.CityCode "
            sqlStr = sqlStr & " LEFT OUTER JOIN  ClearingBranches f ON a.BankCode=f.BankCode AND a.ClgBranchCode=f.Code AND d.CityCode=f.CityCode "
            sqlStr = sqlStr & " INNER JOIN Accounts g ON a.AcNo=g.AcNo "
            sqlStr = sqlStr & " LEFT OUTER JOIN (" & strSubQuery & ") h  ON " & GetIsNullForSQL() & "(a.Reason1,0)=h.Code "
            If pInwardOrOutward = 1 Then
                sqlStr = sqlStr & " LEFT OUTER JOIN (" & strSubQuery & ") i  ON " & GetIsNullForSQL() & "(a.Reason2,0)=i.Code "
                sqlStr = sqlStr & " LEFT OUTER JOIN (" & strSubQuery & ") j  ON " & GetIsNullForSQL() & "(a.Reason3,0)=j.Code "
                sqlStr = sqlStr & " LEFT OUTER JOIN (" & strSubQuery & ") k  ON " & GetIsNullForSQL() & "(a.Reason4,0)=k.Code "
                sqlStr = sqlStr & " LEFT OUTER JOIN (" & strSubQuery & ") l  ON " & GetIsNullForSQL() & "(a.Reason5,0)=l.Code "
            End If
            ' A description comes back only when both ReturnPattern and ReturnSubPattern match a
            ' ChargesSubPattern row. Otherwise ReturnSubPatternDesc is null and the row is still
            ' returned.
            sqlStr = sqlStr & " LEFT OUTER JOIN ChargesSubPattern m ON " & GetIsNullForSQL() & "(a.ReturnPattern,'')=m.PatternNo AND " & GetIsNullForSQL() & "(a.ReturnSubPattern,'')=m.SubPatternNo "
            sqlStr = sqlStr & " WHERE a.Auto=" & pAuto & " AND a.TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & _
               "' AND a.BranchCode=" & pBranchCode
            rs = OpenDataTable(sqlStr, "InwardOutwardreturn", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordForDisplay", gModuleName, True)
        Finally
        End Try
        Return rs
    End Function


End Class
