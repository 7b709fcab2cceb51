' Keeps the history of account risk-category assessments and lists accounts due for risk review.
' An account can have many history rows. UpdateLastAutoNo stamps all of them with the AutoNo of
' one row. GetListForReview reads only the row whose AutoNo equals that stamp, so a newly saved
' row appears in the review list only after UpdateLastAutoNo marks it. Review timing comes from
' AccountMaster dates and from per-currency review months in RiskCategoryParameters.
Option Strict On
Option Explicit On
''' <summary>
'''     Summary description for dRiskCategoryHistory.
''' </summary>
Public Class dRiskCategoryHistory
    Inherits DataCommon

    Private Const TableName As String = "RiskCategoryHistory"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRiskCategoryHistory"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim pQuery As String = dbHelper.GetSelectQuery(TableName) & " where AutoNo=" & pAutoNo
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim autoNumber As Integer
            ' The next AutoNo is fetched only when the first added row is met, so a table holding
            ' only edits makes no call. If it returns 40, added rows get 40, 41 and so on in row
            ' order.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If autoNumber = 0 Then
                        autoNumber = CInt(Me.GetNextAutoNo(TableName, "AutoNo"))
                    End If
                    dr("AutoNo") = autoNumber
                    autoNumber = autoNumber + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function UpdateLastAutoNo(ByVal pAutoNo As Integer, ByVal pAcNo As Long) As Boolean
        Try
            ' Every history row of the account gets the same LastAutoNo, which marks pAutoNo as
            ' its current entry for GetListForReview.
            Dim pQuery As String = "Update RiskCategoryHistory Set LastAutoNo=" & pAutoNo & " where AcNo=" & pAcNo
            ExecuteQuery(pQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePrevAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListForReview(ByVal pBranchCode As Integer, ByVal pWorkingDate As DateTime, ByVal pCurrency As String) As DataTable
        Dim strBuilder As New Text.StringBuilder
        Try
            ' Turnover is the stored monthly figure plus today's Dailytransactions rows that are
            ' authorised, have Status 0 and a type below 26. CrDr above 3 adds to debit, and 3 or
            ' below adds to credit. A stored debit turnover of 5000 plus 200 of such debits gives
            ' 5200, and null parts count as 0. Review months default to 0 when no parameter row
            ' exists for the currency, because of the outer join. An account is due when its next
            ' review date is null or on or before pWorkingDate.
            strBuilder.Append("Select " & dbHelper.GetFieldNames(TableName, "h") & ",a.Name, " & GetIsNullForSQL() & "(am.DrMonthlyTurnOver,0) + " & GetIsNullForSQL() & _
                              "((select SUM(d.amount) from Dailytransactions d where d.AcNo=am.Acno and d.CrDr>3 and d.type<26 and d.Authorised=1 and d.Status=0),0) as DrMonthlyTurnOver,  " & _
                              GetIsNullForSQL() & "(am.CrMonthlyTurnOver,0) + " & GetIsNullForSQL() & _
                              "((select SUM(d.amount) from Dailytransactions d where d.AcNo=am.Acno and d.CrDr<4 and d.type<26 and d.Authorised=1 and d.Status=0),0) as CrMonthlyTurnOver, am.RiskCategory,am.RiskCategoryCr,am.RiskLastReviewDate,am.RiskNextReviewDate," & _
                              GetIsNullForSQL() & "(p.LowReviewMonths,0) as LowReviewMonths," & GetIsNullForSQL() & "(p.MediumReviewMonths,0) as MediumReviewMonths," & _
                              GetIsNullForSQL() & "(p.HighReviewMonths,0) as HighReviewMonths,am.RiskCategoryTran " & _
                              " from RiskCategoryHistory h,AccountMaster am,Accounts a left outer join RiskCategoryParameters p on a.CurrencyCode=p.CurrencyCode   where h.autono = h.lastautono And h.AcNo = a.Acno and a.acno=am.acno " & _
                              " and (am.RiskNextReviewDate is null or am.RiskNextReviewDate<='" & GetDateStringForSQL(pWorkingDate, False) & "' ) ")
            ' ALL in any case, or a blank currency, means no currency filter. Otherwise the match
            ' ignores case.
            If Not (pCurrency.Trim.ToUpper = "ALL" Or pCurrency.Trim = "") Then
                strBuilder.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
            End If
            Return OpenDataTable(strBuilder.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReview", gModuleName, True)
        Finally
            If Not (strBuilder Is Nothing) Then
                strBuilder.Length = 0
                strBuilder = Nothing
            End If
        End Try
    End Function

End Class
