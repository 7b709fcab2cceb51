' Maintains written-off loan entries in TrnWrittenOff and carries out account-level steps around a
' write-off. Entries can be read by key, listed while still unauthorised for authorisation, or
' listed once they are write-back candidates (EntryType 1), by account and date or by customer.
' Rejection and batch deletion set status 9, which takes entries out of every listing and out of
' the pending check, since those require status 0. Separate helpers copy a loan's repayment
' schedule into history, copy its overdue snapshot into Overduehistory_writtenoff and then delete
' its LoanDetails row, and reset two interest indicators on AccountMaster. Each helper issues its
' own statement.
Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Data

Public Class dTrnWrittenOff
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Protected Const gModuleName As String = "dTrnWrittenOff"


    ''' <summary>
    ''' If sQuery is supplied, its text replaces the built query. Otherwise the query selects one
    ''' entry by auto, transaction date and branch, with no status filter, so rejected entries are
    ''' still returned.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32, ByVal pTrnDate As Date, ByVal pBranchCode As Int32, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String
        Try
            If IsNothing(sQuery) Then
                strQuery = "Select " & dbHelper.GetFieldNames("TrnWrittenOff") & _
                    " from TrnWrittenOff where auto=" & pAuto & _
                    " and trndate='" & GetDateStringForSQL(pTrnDate) & "' " & _
                    "and branchcode=" & pBranchCode
            Else
                strQuery = CStr(sQuery)
            End If

            Return OpenDataTable(strQuery, "TrnWrittenOff")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName))
        End Try
    End Function


    ''' <summary>
    ''' Passes rs to UpdateDataTable and returns that helper's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName))
        End Try
    End Function

    ''' <summary>
    ''' Marks every entry of one TD batch on one date and branch with status 9 instead of deleting
    ''' it, so GetRecord can still read the rows.
    ''' </summary>
    Public Function DeleteTrans(ByVal pRemBrCode As Int32, ByVal pBrCode As Int32, ByVal pTDBatchNumber As Int32,
                    ByVal pTrnDate As Date) As Boolean
        Dim strQuery As String
        Try
            strQuery = "update TrnWrittenOff set status=9 where trndate='" & GetDateStringForSQL(pTrnDate) & "' " & _
                        "and tdbatchnumber=" & pTDBatchNumber & " " & _
                        "and branchcode=" & pBrCode
            ExecuteQuery(strQuery)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "DeleteTrans", gModuleName))
        End Try
    End Function


    ''' <summary>
    ''' Takes the highest auto below 100100000 and adds 1. Rows at or above that bound never raise
    ''' the counter. Examples: a highest auto of 57 gives 58, and an empty table gives 0 + 1 = 1
    ''' through the null substitute.
    ''' </summary>
    Public Function GetNextAutoID() As Integer
        Dim strSQL As String
        Dim IntAuto As Integer
        Try
            strSQL = "select " & GetIsNullForSQL() & "(max(auto),0)+1 from TrnWrittenOff" & _
                     " where auto<100100000"
            IntAuto = ExecuteScalar(strSQL)
            ' This guard maps a scalar result of 0 to 1, so the method never returns 0.
            If IntAuto = 0 Then IntAuto = 1
            Return IntAuto
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextAutoID", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Pending means Authorised is 0 or null and status is 0 or null. The branch filter and the
    ''' department check apply only when pBranchCode &gt; 0. With the default of 0, every branch is
    ''' listed with no department restriction.
    ''' </summary>
    Public Function GetListForAutho(Optional ByVal pBranchCode As Int32 = 0, Optional ByVal pSpr As Integer = 0,
                                          Optional ByVal pIsForSilentAdd As Boolean = False) As DataTable

        Dim strQuery As String
        Dim BrCondn As String = ""
        Dim UserWiseAuthoDept As Integer
        Dim pUserWiseCondn As String = ""
        Dim dt As New DataTable
        Dim bmlist As New dBranchMaster
        Try
            If pBranchCode > 0 Then
                BrCondn = " and t.BranchCode = " & pBranchCode

                dt = bmlist.GetRecord(pBranchCode)
                If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                    ' Under department-wise authorisation, pSpr must belong to a department.
                    ' Otherwise the result is empty. If pSpr does, only entries whose entering
                    ' operator (joined as u) is in the same department are listed.
                    If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                        UserWiseAuthoDept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                        If UserWiseAuthoDept > 0 Then
                            pUserWiseCondn = " and u.userdeptcode=" & UserWiseAuthoDept & " "
                        Else
                            dt = New DataTable()
                            GoTo Mlabel
                        End If
                    End If
                End If
            End If
            strQuery = " Select t.* from TrnWrittenOff t left outer join users u on t.operator=u.code" & _
                       "  where " & GetIsNullForSQL() & "(t.Authorised,0)=0  and " & GetIsNullForSQL() & "(t.status,0) =0 " & BrCondn & pUserWiseCondn

            If pIsForSilentAdd Then
                'user is doing silent interest addition then take rec. which is added only silently
                strQuery = strQuery & " and EntryType = 3 "
            End If
            dt = OpenDataTable(strQuery, "TrnWrittenOff")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForAutho", gModuleName))
        End Try
Mlabel: Return dt
    End Function

    ''' <summary>
    ''' Lists authorised entries with status 0 and EntryType 1 for one account on one transaction
    ''' date. Null Authorised or EntryType values count as 0, so those rows are excluded.
    ''' </summary>
    Public Function GetListForWrittenBack(ByVal dblAcno As Double, ByVal TrnDate As Date) As DataTable
        Dim strQuery As String
        Try
            strQuery = " Select " & dbHelper.GetFieldNames("TrnWrittenOff") & " " & _
                                 "from TrnWrittenOff where " & GetIsNullForSQL() & "(Authorised,0)=1 " & _
                                 " and " & GetIsNullForSQL() & "(status,0) =0 and acno=" & dblAcno & " and trndate = '" & GetDateStringForSQL(TrnDate) & "' " & _
                                 "and " & GetIsNullForSQL() & "(EntryType,0)=1 "
            Return OpenDataTable(strQuery, "TrnWrittenOff")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForWrittenBack", gModuleName))
        End Try
    End Function


    ''' <summary>
    ''' Copies every schedule row of the account into LoanRepaySchHistory. The history table's field
    ''' list is used for both the INSERT and the SELECT, so each of its columns must exist under the
    ''' same name in LoanRepaymentsSchedule. Otherwise the statement fails and the error is
    ''' rethrown.
    ''' </summary>
    Public Function SaveLoanRepaySchHistory(ByVal LoanAcNo As Long) As Boolean
        Dim sSQL As String = String.Empty
        SaveLoanRepaySchHistory = False
        Try
            sSQL = " INSERT INTO LoanRepaySchHistory ( " & _
                                dbHelper.GetFieldNames("LoanRepaySchHistory") & _
                                ")  " & "Select " & dbHelper.GetFieldNames("LoanRepaySchHistory") & " From LoanRepaymentsSchedule  WHERE AcNo =" & LoanAcNo

            ExecuteQuery(sSQL)
            SaveLoanRepaySchHistory = True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "SaveLoanRepaySchHistory", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Builds one INSERT...SELECT that snapshots the loan's LoanDetails, AccountMaster and Accounts
    ''' values. A left join adds per-account limit totals over limits not at status 9 on base-type-5
    ''' accounts: summed drawing power and amount, and the earliest renewal dates. An account with
    ''' no limits gets 0 for DrawingPower and LimitAmount and null dates.
    ''' </summary>
    Public Function TransferToLoanOverDueHistoryWrittenOff(ByVal pTrnDate As Date, ByVal AcNo As Long,
    ByRef pErrMsg As String) As Boolean
        Dim sb As New StringBuilder
        Dim sDelQry As String
        Dim flag As Integer
        Try

            sb.Append("Insert Into Overduehistory_writtenoff(")
            sb.Append("TrnDate,Acno,DrawingPower,LimitAmount,LimitRenDate,DocRenDate,StockRenDate,")
            sb.Append("InstalmentAmount,Principle,DuePrinciple,DueInterest,DueCharges,RecPrinciple,")
            sb.Append("RecInterest,RecCharges,FirstInstDate,NextInstDate,LastDisbDate,NumberOfInst,")
            sb.Append("DueInstalment,PaidInstalment,InstFrequency,InstallmentType,DueSilentInterest,")
            sb.Append("RecSilentInterest,DueSilentPenal,DueSilentCharges,DuePenal,RecPenal,LoanMaturityDate,")
            sb.Append("LoanRepPattern,ShadowPrinciple,ShadowInterest,ShadowPenal,ShadowCharges,CustomerNumber,")
            sb.Append("AcStatus,OpeningDate,ClosingDate,OpeningBalance,ClearBalance,PendingClg,")
            sb.Append("NPA,NPACode,NPAInterest)")

            sb.Append("Select '" & GetDateStringForSQL(pTrnDate) & "',a.Acno," & GetIsNullForSQL() & "(b.dp,0) as DrawingPower,")
            sb.Append("" & GetIsNullForSQL() & "(b.lmt,0) as LimitAmount,")
            sb.Append("b.lmrendate as LimitRenDate,b.docrendate as DocRenDate,b.stockrendate as StockRenDate,")
            sb.Append("ld.InstalmentAmount,ld.Principle,ld.DuePrinciple,ld.DueInterest,")
            sb.Append("ld.DueCharges,ld.RecPrinciple,ld.RecInterest,ld.RecCharges,")
            sb.Append("ld.FirstInstDate,ld.NextInstDate,ld.LastDisbDate,ld.NumberOfInst,")
            sb.Append("ld.DueInstalment,ld.PaidInstalment,ld.InstFrequency,ld.InstallmentType,")
            sb.Append("ld.DueSilentInterest,ld.RecSilentInterest,ld.DueSilentPenal,ld.DueSilentCharges,")
            sb.Append("ld.DuePenal,ld.RecPenal,ld.LoanMaturityDate,ld.LoanRepPattern,ld.ShadowPrinciple,")
            sb.Append("ld.ShadowInterest,ld.ShadowPenal,ld.ShadowCharges,")
            sb.Append("A.CustomerNumber,A.Status as AcStatus,A.OpeningDate,")
            sb.Append("A.ClosingDate,A.OpeningBalance,AM.ClearBalance,AM.PendingClg,")
            sb.Append("AM.NPA, AM.NPACode, AM.NPAInterest ")
            sb.Append(" from loandetails ld,accountmaster am,accounts a LEFT OUTER JOIN ")
            sb.Append("( ")
            sb.Append(" select l.acno,sum(l.drawingpower) as dp,sum(l.amount) as lmt, ")
            sb.Append(" min(renewaldate) as lmrendate, ")
            sb.Append(" min(docrenewaldate) as docrendate,min(stockrenewaldate) as stockrendate ")
            sb.Append(" from limitaccount l,accounts a ")
            sb.Append(" where l.acno = a.acno And a.basetype = 5 And " & GetIsNullForSQL() & "(l.status,0) <> 9 ")
            sb.Append(" group by l.acno ")
            sb.Append(")b on a.acno=b.acno ")
            ' The inner join on loandetails means no history row is written when LoanDetails has
            ' no row for AcNo.
            sb.Append(" where ld.acno = a.acno And am.acno = a.acno And a.AcNo=" & AcNo)
            flag = ExecuteQuery(sb.ToString())

            ' The delete must come after the insert, because the insert reads LoanDetails.
            ' Reversing the two steps would copy nothing. If the delete fails, the history row
            ' stays in place and LoanDetails is kept.
            sDelQry = "DELETE FROM LoanDetails WHERE AcNo=" & AcNo
            flag = ExecuteQuery(sDelQry)
            Return True
        Catch ex As Exception
            ' pErrMsg is ByRef and is filled before the rethrow, so a caller that catches the
            ' exception can still read the message, with ex.Message appended directly.
            pErrMsg = "Some Error Occured While Transferring To Loan Over Due History WrittenOff" & ex.Message
            TransferToLoanOverDueHistoryWrittenOff = False
            Throw (LANVOVEXError(ex, "TransferToLoanOverDueHistoryWrittenOff", gModuleName))
        Finally
            sb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets both InterestIndDr and InterestInd7 to 0 for the one account. The method returns True
    ''' once the statement runs, whether or not a row matched.
    ''' </summary>
    Public Function UpdateInd7ForWrittenOff(ByVal AcNo As Long) As Boolean
        UpdateInd7ForWrittenOff = False
        Try
            Dim sSQL As String = String.Format("UPDATE AccountMaster SET InterestIndDr=0,InterestInd7=0 WHERE AcNo={0}",
                                           AcNo)
            ExecuteQuery(sSQL)
            UpdateInd7ForWrittenOff = True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateInd7ForWrittenOff", gModuleName))
        End Try
    End Function
    Public Function CheckUnAuthoEntryExists(ByVal pAcNo As Long) As Boolean
        Dim strQuery As String
        Dim dVal As Object
        Try
            ' Only rows with status 0 count, so a row marked 9 by MarkWrittenOffRejected does not,
            ' even while its Authorised stays 0.
            strQuery = "Select Count(AcNo) From TrnWrittenoff " &
                        "Where AcNo=" & pAcNo & " and " & GetIsNullForSQL() & "(Authorised,0)=0 " &
                        "and " & GetIsNullForSQL() & "(status,0)=0 "
            dVal = ExecuteScalar(strQuery)
            ' A DBNull or zero count means no pending entry. Any positive count returns True.
            If IsDBNull(dVal) OrElse dVal = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CheckUnAuthoEntryExists", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Rejects a single entry identified by Auto alone, whatever its branch, date or authorisation
    ''' state. GetRecord, by contrast, also keys on date and branch.
    ''' </summary>
    Public Function MarkWrittenOffRejected(ByVal pAutoNo As Long) As Boolean
        Try
            Dim strQuery As String = "UPDATE TrnWrittenoff SET Status=9 Where Auto=" & pAutoNo
            ExecuteQuery(strQuery)
            MarkWrittenOffRejected = True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkWrittenOffRejected", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Finds entries on any account of the customer through the Accounts join, using the field list
    ''' prefixed with alias t. Unlike GetListForWrittenBack, it applies no Authorised or date
    ''' filter, only status 0 and EntryType 1.
    ''' </summary>
    Public Function GetListForWrittenBackByCustNo(ByVal pCustNo As Integer) As DataTable
        Dim strQuery As String
        Try
            strQuery = " Select " & dbHelper.GetFieldNames("TrnWrittenOff", "t") & " " &
                                 "from TrnWrittenOff t, Accounts A where t.AcNo=A.AcNo " &
                                 "and A.CustomerNumber=" & pCustNo &
                                 " and " & GetIsNullForSQL() & "(t.status,0)=0 and " & GetIsNullForSQL() & "(EntryType,0)=1 "
            Return OpenDataTable(strQuery, "TrnWrittenOff")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForWrittenBackByCustNo", gModuleName))
        End Try
    End Function

End Class
