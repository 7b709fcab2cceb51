' Keeps cash deposit scrolls, numbered per branch and transaction date, and lists, marks and
' processes them for the cashier counter. InsertUpdateRecord numbers new scrolls from
' GetNextScrollNo, which reads the current maximum for the date and branch. MarkAsPaid sets status
' 1, which drops the scroll from GetListForCashierEntry, since that lists only status 0. The class
' also serves queues of statement, ATM card and general enquiry requests: GetListForSMSRequests
' reads unprocessed rows and UpdateProcessStatus stamps them. SQL is built as text, with DBType
' picking the syntax for string joins and the current time.
Option Strict Off
Option Explicit On

Imports System.Text

Public Class dCashDepoScrollMst
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashDepoScrollMst"
    Private Const TableName As String = "CashDepoScrollMst"
    Public ErrorStr As String

    ''' <summary>
    ''' TrnDate joins the filter only when IsDateNull reports a real date; otherwise scrolls with
    ''' that number in the branch are returned for every date.
    ''' </summary>
    Public Function GetRecord(ByVal pScrollNo As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date) As DataTable

        Try
            Dim qurstring As String
            qurstring = "select " & dbHelper.GetFieldNames(TableName) _
                        & " from CashDepoScrollMst where  ScrollNo = " & pScrollNo _
                        & " and BranchCode=" & pBranchCode
            If IsDateNull(pTrnDate) = False Then
                qurstring = qurstring & " and TrnDate='" & GetDateStringForSQL(pTrnDate) & "'"
            End If
            Return OpenDataTable(qurstring, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dr As DataRow
        Dim ScrollNo As Integer = 0
        Try
            ' Added rows get consecutive scroll numbers. The first calls GetNextScrollNo with its
            ' own TrnDate and BranchCode, and the rest count on from it, so the whole batch
            ' follows that row's date and branch. With a stored maximum of 7, two new rows get 8
            ' and 9.
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    If ScrollNo = 0 Then
                        ScrollNo = GetNextScrollNo(dr("TrnDate"), dr("BranchCode"))
                    Else
                        ScrollNo = ScrollNo + 1
                    End If
                    dr("ScrollNo") = ScrollNo
                    ' For DBType 2 the Auto column is filled from the SEQ_CashDepoScrollMst
                    ' sequence before the save; for other DBType values Auto is not set here.
                    If DBType = 2 Then
                        dr("Auto") = GetNextSequenceValue("SEQ_CashDepoScrollMst")
                    End If
                End If
            Next
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function MarkAsPaid(ByVal pScrollNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pDailyAuto As Integer, ByVal pCashierAuto As Integer, ByVal pGLAcNo As Long) As Boolean
        Try
            Dim AddnQury As String = ""
            ' AcNo is overwritten only when a GL account above zero is passed; with 0 the scroll
            ' keeps its stored account.
            If pGLAcNo > 0 Then
                AddnQury = ", AcNo=" & pGLAcNo
            End If
            ' Sets status 1 and records the daily and cashier entry numbers. The row is found by
            ' scroll number, date and branch together, because GetNextScrollNo numbers scrolls
            ' separately for each date and branch.
            Dim query As String = "update CashDepoScrollMst set status=1, DailyAuto=" & pDailyAuto & ",CashierAuto=" & pCashierAuto & AddnQury _
                                  & " where ScrollNo = " & pScrollNo & " and TrnDate='" & GetDateStringForSQL(pTrnDate) _
                                  & "' and BranchCode=" & pBranchCode
            Call ExecuteQuery(query)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "MarkAsPaid", gModuleName)
        End Try
    End Function

    Private Function GetNextScrollNo(ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Integer
        Dim answerValue As Object
        Try
            Dim query As String = "select Max(ScrollNo) from CashDepoScrollMst where  BranchCode=" & pBranchCode _
                                    & " and TrnDate='" & GetDateStringForSQL(pTrnDate) & "'"
            answerValue = ExecuteScalar(query)
            ' A null maximum (no scroll yet for that date and branch) or a maximum of 0 starts at
            ' 1; otherwise the maximum plus one is returned, so 12 gives 13.
            If IsDBNull(answerValue) OrElse answerValue = 0 Then
                Return 1
            Else
                Return answerValue + 1
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextScrollNo", gModuleName)
        End Try
    End Function

    Public Function GetListForCashierEntry(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pCurrency As String) As DataTable
        Dim qurstring As String
        Try
            ' The currency is upper-cased with quotes doubled, so 'usd' matches USD. A null status
            ' counts as 0, so only unpaid scrolls are listed, in Auto order. The outer joins keep
            ' scrolls that lack an account name or operator.
            qurstring = "Select " & dbHelper.GetFieldNames(TableName, "C") & ",a.Name, u.alphacode as opr " _
                        & " From CashDepoScrollMst C Left Outer Join Accounts A on c.acno=a.acno  " _
                        & " Left Outer Join Users u on c.EntryOpr=u.Code " _
                        & " where UPPER(C.CurrencyCode)='" & pCurrency.ToUpper.Replace("'", "''") & "' and C.TrnDate='" & GetDateStringForSQL(pTrnDate) _
                        & "' and C.BranchCode=" & pBranchCode _
                        & " and " & GetIsNullForSQL() & "(C.status,0)=0 Order by C.Auto"

            Return OpenDataTable(qurstring)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForCashierEntry", gModuleName)
        End Try
    End Function

    Public Function GetListForSMSRequests(ByVal pBranchCode As Integer, ByVal pReqFor As Short, ByVal pBrType As Short) As DataTable
        Dim qurstring As New StringBuilder
        Try
            ' pReqFor 3 reads general enquiry messages; 1 reads statement requests, and any other
            ' value reads ATM card requests.
            If (pReqFor = 3) Then
                qurstring.Append("select distinct c.name,g.* from GeneralEnquriyMessage g  left outer join customer c on g.CustId=c.code ")
                ' Branch 9999 and branch types 5 and 10 see every enquiry; any other branch sees
                ' only messages whose CityName appears in its smsreqcodelist.
                If pBranchCode = 9999 Or pBrType = 5 Or pBrType = 10 Then
                Else
                    qurstring.Append(" inner join BranchMaster b ")
                    If (DBType = 2) Then
                        ' smsreqcodelist holds comma-separated city names. The like patterns match
                        ' the city at the end, the start or the middle of that list. DBType 2 joins strings
                        ' with ||, the others with +.
                        qurstring.Append(" on (UPPER(b.smsreqcodelist) = UPPER(g.CityName) or UPPER(b.smsreqcodelist) like '%,' || UPPER(g.CityName)" _
                                        & " or UPPER(b.smsreqcodelist) like UPPER(g.CityName) || ',%' or UPPER(b.smsreqcodelist) like '%,' || UPPER(g.CityName) || ',%') " _
                                        & " and b.Code=" & pBranchCode)
                    Else
                        qurstring.Append(" on (UPPER(b.smsreqcodelist) = UPPER(g.CityName) or UPPER(b.smsreqcodelist) like '%,' + UPPER(g.CityName)" _
                                        & " or UPPER(b.smsreqcodelist) like UPPER(g.CityName) + ',%' or UPPER(b.smsreqcodelist) like '%,' + UPPER(g.CityName) + ',%') " _
                                        & " and b.Code=" & pBranchCode)
                    End If
                End If
                qurstring.Append(" where " & GetIsNullForSQL() & "(g.IsProcessed,0)=0 Order by g.Auto")
            Else
                qurstring.Append("Select A.Name,c.* from ")
                If pReqFor = 1 Then
                    qurstring.Append("statementrequest")
                Else
                    qurstring.Append("ATMCardRequest")
                End If
                ' A request is kept only if IsProcessed is 0 or null and its account exists in
                ' Accounts.
                qurstring.Append(" c, Accounts A  where c.acno=a.acno and " & GetIsNullForSQL() & "(C.IsProcessed,0)=0 ")

                ' As with enquiries, branch 9999 and branch types 5 and 10 skip the branch filter;
                ' others see only accounts of their own branch.
                If pBranchCode = 9999 Or pBrType = 5 Or pBrType = 10 Then
                Else
                    qurstring.Append(" And A.BranchCode=" & pBranchCode)
                End If
                qurstring.Append(" Order by C.Auto")
            End If
            Return OpenDataTable(qurstring.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForSMSRequests", gModuleName)
        End Try
    End Function

    Public Function UpdateProcessStatus(ByVal pAuto As Integer, ByVal pProcStatus As Short, ByVal pReqFor As Short, ByVal pWorkingdate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pRemarks As String) As Boolean
        Dim qurstring As New StringBuilder
        Try
            qurstring.Append("Update ")
            If pReqFor = 1 Then
                qurstring.Append("statementrequest")
            ElseIf pReqFor = 2 Then
                qurstring.Append("ATMCardRequest")
            ElseIf pReqFor = 3 Then
                qurstring.Append("GeneralEnquriyMessage")
            End If
            ' ProcessTime comes from the database clock (sysdate for DBType 2, getdate()
            ' otherwise), while ProcessDate is the working date passed in, so the two can differ.
            qurstring.Append(" set IsProcessed=" & pProcStatus _
                             & ",ProcessDate='" & GetDateStringForSQL(pWorkingdate) & "' " _
                             & " , ProcessBy=" & pOpr & ",ProcessTime=" & IIf(DBType = 2, "sysdate", "getdate()") & " " _
                             & " , ProcessNode=" & pNode)
            ' Remarks are written only when not blank, trimmed and with single quotes doubled;
            ' blank remarks leave the stored ProcessRemarks as it was.
            If pRemarks.Trim <> "" Then
                qurstring.Append(" , ProcessRemarks='" & pRemarks.Trim.Replace("'", "''") & "' ")
            End If
            qurstring.Append(" where Auto=" & pAuto)
            ExecuteQuery(qurstring.ToString)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateReconciliationData", gModuleName)
        End Try
    End Function
End Class
