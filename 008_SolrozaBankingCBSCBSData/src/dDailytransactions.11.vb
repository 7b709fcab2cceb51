' Records the side effects of posted transactions and of transfer batches in the remittance,
' pay-order, other-payment and token tables, then flags a batch as authorised. Each method builds
' one SQL statement, or one per selected row, by string concatenation and runs it through
' ExecuteQuery. Failures are wrapped by LANVOVEXError and rethrown, so a method that returns
' always returns True. The batch methods pick dailytransactions rows by branch and scrollid that
' still have status 0 and authorised 0, so they must run before MarkTransferBatchAuthorised. After
' that method sets authorised to 1, the same filters match nothing.
Imports Solroza.Banking.CBS.CBSData.basDBUtils
Imports Solroza.Banking.CBS.CBSData.basCBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.Functions.basModGeneral
Imports Solroza.Banking.CBS.Functions.basModAcIntegration
Imports Solroza.Banking.CBS.CBSData.basAccountsData
Imports System.Configuration
Imports Solroza.Banking.CBS.Utilities.GenUtilFunctions

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Copies the single trnremitdetails row keyed by branch, date and auto into DDPaid, taking
    ''' Amount from iAmount rather than from the table. If no row matches, nothing is inserted, yet
    ''' the method still returns True.
    ''' </summary>
    Public Function InsertEntryInDDPaid(ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iAuto As Integer, ByVal iAmount As Decimal) As Boolean
        Dim SqlQuery As String
        Try

            SqlQuery = "INSERT INTO DDPaid(BranchCode, Acno, AlphaCode, InstrumentNumber," & _
            "Bank, RemitBranchCode, Amount, PaidDate,Favouring) " & _
            "  select branchcode, acno, instrumentalpha, instrumentnumber,RemConstituentBankCode, rembranchcode, " & iAmount & ", trndate,Favouring " & _
            "  from trnremitdetails where branchcode = " & iBranchCode & _
            " and TrnDate='" & iTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "

            SqlQuery &= " and auto=" & iAuto

            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertEntryInDDPaid", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Joins each batch transaction to its remittance row on branch, date and auto. It inserts a
    ''' DDPaid row for every unauthorised, non-cancelled entry with crdr 6, vouchertype 2 and type
    ''' below 27. Bank and Favouring are not supplied here, unlike in InsertEntryInDDPaid.
    ''' </summary>
    Public Function InsertTransferBatchRecordsInDDPaid(ByVal iBranchCode As Integer, ByVal iBatchID As Integer) As Boolean
        Dim SqlQuery As String
        Try
            SqlQuery = "INSERT INTO DDPaid(BranchCode, Acno, AlphaCode, InstrumentNumber, RemitBranchCode, Amount, PaidDate) " & _
            "  select d.branchcode, d.acno, r.instrumentalpha, r.instrumentnumber, r.rembranchcode, d.amount, d.trndate " & _
            "  from dailytransactions d, trnremitdetails r " & _
            "  Where d.BranchCode = r.BranchCode And d.TrnDate = r.TrnDate And d.auto = r.auto " & _
            "  and d.crdr = 6 and d.vouchertype = 2 and d.status = 0 and d.authorised = 0 and d.type < 27 " & _
            "  and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID
            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertTransferBatchRecordsInDDPaid", g_modName, True))
        End Try
    End Function

    Public Function ReleaseToken(ByVal iBranchCode As Integer, ByVal iTokenID As String) As Boolean
        Dim SqlQuery As String
        Try
            ' Doubling each single quote keeps a token containing an apostrophe inside the string
            ' literal. Setting status to 0 is the only change made, and it applies only to that
            ' branch's token.
            SqlQuery = "update tokenmaster set status = 0 where TokenNo = '" & Replace(iTokenID, "'", "''") & "' " & _
            "  and branchcode = " & iBranchCode
            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "ReleaseToken", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' The daily transaction number is matched against dailytrnno, so the caller's iAuto must be
    ''' the auto of the dailytransactions row that created the payment. iStatus is written as given,
    ''' with no range check.
    ''' </summary>
    Public Function UpdateOtherPaymentStatus(ByVal iBranchCode As Integer, ByVal iTrnDate As Date, ByVal iAuto As Integer, ByVal iStatus As Short) As Boolean
        Dim SqlQuery As String
        Try

            SqlQuery = "update trnothpayment set status = " & iStatus & " where branchcode = " & iBranchCode & _
            " and trndate = '" & iTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and dailytrnno = " & iAuto
            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateOtherPaymentStatus", g_modName, True))
        End Try
    End Function
    Public Function UpdateOtherPaymentStatusFromTransferBatch(ByVal iBranchCode As Integer, ByVal iBatchID As Integer) As Boolean
        ' SqlQuery starts empty, and only the SQL Server and Oracle branches below fill it.
        Dim SqlQuery As String = ""
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' SQL Server allows UPDATE with a FROM join, so other-payment rows are matched
                ' directly to the batch's unauthorised transactions whose vouchertakenfrom is
                ' 1022.
                SqlQuery = "update trnothpayment set status = 1  " & _
                " from trnothpayment t, dailytransactions d " & _
                "  Where d.BranchCode = t.BranchCode And d.TrnDate = t.TrnDate And d.auto = t.dailytrnno " & _
                "  and d.vouchertakenfrom = " & 1022 & " and d.status = 0 and d.authorised = 0 and d.type < 27 " & _
                "  and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle has no UPDATE with FROM, so the same join is written as a correlated IN
                ' subquery. The filters match the SQL Server form.
                SqlQuery = "update trnothpayment t set t.status = 1 " & _
                    " where t.dailytrnno in (Select d.auto from dailyTransactions d" & _
                     " Where d.BranchCode = t.BranchCode And d.TrnDate = t.TrnDate And d.auto = t.dailytrnno " & _
                     "  and d.vouchertakenfrom = " & 1022 & " and d.status = 0 and d.authorised = 0 and d.type < 27 " & _
                     "  and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & ")"

            End If
            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateOtherPaymentStatusFromTransferBatch", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Creates a PayOrderTransactions row for each unauthorised crdr 3, vouchertype 3 entry in the
    ''' batch. It reuses the transaction's auto, date and account, and takes the instrument,
    ''' favouring, commission and signatures from trnremitdetails. The order starts unpaid, with
    ''' status 0, a null payment date, zero printed status and charges, and blank duplicate fields.
    ''' MarkPOPaymentFromTransferBatch later updates these fields.
    ''' </summary>
    Public Function InsertPORecordsFromTransferBatch(ByVal iBranchCode As Integer, ByVal iBatchID As Integer) As Boolean
        Dim SqlQuery As String
        Try
            SqlQuery = "INSERT INTO PayOrderTransactions(Auto, TrnDate, BranchCode, Acno, AlphaSeries, InstrumentNumber, AccountParticular, Favouring, Amount, Commission, " & _
            "  CrossingMarking, Operator, Supervisor, PaymentDate, Status, DuplicateAlpha, DuplicateInstNo, DuplicateDate, ProtectionNumber, InstrumentFrom, RemmitterName, " & _
            "  CrDr, AuthoSign1, AuthoSign2, PrintedStatus, PaidOperator, PaidSupervisor, SysChargesAmount, ChargesAmount) " & _
            "  select d.auto, d.trndate, d.branchcode, d.acno, r.instrumentalpha, r.instrumentnumber, r.bcremarks, r.favouring, d.amount, r.commission, r.crossmarking, d.operator, " & _
            "  d.supervisor, null, 0, '',0,null,r.protectionnumber, r.instrumentfrom, r.remmitername, d.CrDr , r.AuthoriseSign1, r.AuthoriseSign2, 0, Null, Null, 0, 0 " & _
            "  from dailytransactions d, trnremitdetails r Where d.BranchCode = r.BranchCode And d.TrnDate = r.TrnDate And d.auto = r.auto " & _
            "  and d.crdr = 3 and d.vouchertype = 3 and d.status = 0 and d.authorised = 0 and d.type < 27 " & _
            "  and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID

            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertPORecordsFromTransferBatch", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Matches rows by Auto alone, with no branch or date condition, so every pay order carrying
    ''' that number receives the debit account.
    ''' </summary>
    Public Function UpdatePORecordsFromTransferBatch(ByVal PDebitAcno As Double, ByVal iAuto As Integer) As Boolean
        Dim SqlQuery As String
        Try

            SqlQuery = "update PayOrderTransactions set DebitAcno = " & PDebitAcno & " where Auto = " & iAuto & ""
            ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertPORecordsFromTransferBatch", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Marks or reverts pay-order payments for a batch. It reads each unauthorised crdr 6,
    ''' vouchertype 3 transaction with its instrument number. For each row it runs a direct update
    ''' keyed on the cheque date, then a second update keyed on the issue date found in
    ''' trnremitdetails. With pIsForReject set, both updates restore status 0 and clear the paid
    ''' fields instead.
    ''' </summary>
    Public Function MarkPOPaymentFromTransferBatch(ByVal iBranchCode As Integer, ByVal iBatchID As Integer, Optional ByVal pIsForReject As Boolean = False) As Boolean
        Dim oDataTable As New DataTable, oDataRow As DataRow
        Dim iAuto As Integer
        Try

            Dim SqlQuery As String = "select d.branchcode, d.trndate, d.auto, d.acno, d.operator, r.instrumentnumber,d.chequedate from dailytransactions d, trnremitdetails r " & _
                "  Where d.BranchCode = r.BranchCode And d.TrnDate = r.TrnDate And d.auto = r.auto " & _
                "  and d.crdr = 6 and d.vouchertype = 3 and d.status = 0 and d.authorised = 0 and d.type < 27 " & _
                "  and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID
            ' Nothing is updated and True is returned when the batch has no matching rows. A null
            ' ChequeDate or TrnDate makes the CType conversion throw, and the error surfaces
            ' through LANVOVEXError.
            oDataTable = OpenDataTable(SqlQuery, TableName, True)
            If oDataTable IsNot Nothing AndAlso oDataTable.Rows.Count > 0 Then
                For Each oDataRow In oDataTable.Rows
                    If pIsForReject = False Then
                        ' Payment uses the paying transaction's date and operator. The pay order
                        ' is located by treating the transaction's ChequeDate as the order's issue
                        ' date. The final condition lets only unpaid orders, with status 0 or
                        ' null, change, so a paid order is not overwritten.
                        SqlQuery = "update payordertransactions set status = " & 1 & ", paidoperator = " & oDataRow("Operator") & ", paymentdate = '" & CType(oDataRow("TrnDate"), Date).ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                        " where branchcode = " & oDataRow("BranchCode") & " and acno = " & oDataRow("Acno") & " and trndate='" & _
                                                CType(oDataRow("ChequeDate"), Date).ToString(SQLDATEFORMAT(False), usCulture) & "' and instrumentnumber = " & oDataRow("InstrumentNumber") & " and (status = 0 or status is null)"
                        ExecuteQuery(SqlQuery, True, 180)
                    Else
                        ' Reversal also matches paidbybranch, so an order paid at a branch other
                        ' than the issuing one is still found. Only orders currently at status 1,
                        ' with null read as 0, are reset.
                        SqlQuery = "update payordertransactions set status = 0, paidoperator = 0, paymentdate = null ,PaidSupervisor = 0 " & _
                       "where (branchcode = " & oDataRow("BranchCode") & " or paidbybranch = " & oDataRow("BranchCode") & " )  " & _
                       "and acno = " & oDataRow("Acno") & " and trndate='" & _
                                               CType(oDataRow("ChequeDate"), Date).ToString(SQLDATEFORMAT(False), usCulture) & "' and instrumentnumber = " & oDataRow("InstrumentNumber") & " and (" & GetIsNullForSQL() & "(status,0) = 1)"
                        ExecuteQuery(SqlQuery, True, 180)
                    End If
                    ' iAuto keeps its default of 0 because nothing assigns it, so this follow-up
                    ' update runs for every selected row.
                    If iAuto <= 0 Then
                        If pIsForReject = False Then
                            ' The follow-up looks up the issue date from the printed,
                            ' non-cancelled BC remittance row with the same branch, account and
                            ' instrument. It does not trust ChequeDate. For example, an order
                            ' issued on the 10th but presented with a cheque date of the 12th
                            ' matches nothing above, but matches here through the issue date.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' Oracle lacks UPDATE with FROM, so the issue date is tested with
                                ' an IN subquery on p.TrnDate.
                                SqlQuery = "update payordertransactions p set p.status=" & 1 & ",p.paidoperator=" & oDataRow("Operator") & ",p.paymentdate='" & CType(oDataRow("TrnDate"), Date).ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                                " where p.AcNo = " & oDataRow("Acno") & " and p.BranchCode = " & oDataRow("BranchCode") & " and p.instrumentnumber=" & oDataRow("InstrumentNumber") & " and (p.status = 0 or p.status is null and  " & _
                                " p.TrnDate in (select t.trndate as issuedate from trnremitdetails t where   t.subtrcode='BC' and t.instrumentnumber=" & oDataRow("InstrumentNumber") & " and t.BranchCode = " & oDataRow("BranchCode") & " and t.AcNo = " & oDataRow("Acno") & " and t.PrintStatus = 1 and (t.instrumentstatus is null or " & GetIsNullForSQL() & "(t.instrumentstatus,0)=0)  )" & _
                               " )"
                            Else
                                ' On SQL Server the issue-date lookup is a derived table r joined
                                ' to payordertransactions on TrnDate, and only unpaid orders are
                                ' updated.
                                SqlQuery = "update p set p.status=" & 1 & ",p.paidoperator=" & oDataRow("Operator") & ",p.paymentdate='" & CType(oDataRow("TrnDate"), Date).ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                                 " from payordertransactions p,  (select t.trndate as issuedate from trnremitdetails t where   t.subtrcode='BC' and t.instrumentnumber=" & oDataRow("InstrumentNumber") & " and t.BranchCode = " & oDataRow("BranchCode") & " and t.AcNo = " & oDataRow("Acno") & " and t.PrintStatus = 1 and (t.instrumentstatus is null or " & GetIsNullForSQL() & "(t.instrumentstatus,0)=0)  )r " & _
                                " Where   p.TrnDate = r.IssueDate And p.AcNo = " & oDataRow("Acno") & " and p.BranchCode = " & oDataRow("BranchCode") & " and p.instrumentnumber=" & oDataRow("InstrumentNumber") & " and (" & GetIsNullForSQL() & "(p.status,0)=0 or p.status is null)"
                            End If
                            ExecuteQuery(SqlQuery, True, 180)
                        Else
                            ' Reject path of the issue-date update: only orders at status 1 are
                            ' returned to unpaid, with paid operator, supervisor and payment date
                            ' cleared. This mirrors the direct reversal above.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                SqlQuery = "update payordertransactions p set p.status=0,p.paidoperator = 0, p.paymentdate = null ,p.PaidSupervisor = 0  where p.AcNo = " & oDataRow("Acno") & " and p.BranchCode = " & oDataRow("BranchCode") & " and p.instrumentnumber=" & oDataRow("InstrumentNumber") & " and (p.status = 1 and  " & _
                                " p.TrnDate in (select t.trndate as issuedate from trnremitdetails t where   t.subtrcode='BC' and t.instrumentnumber=" & oDataRow("InstrumentNumber") & " and t.BranchCode = " & oDataRow("BranchCode") & " and t.AcNo = " & oDataRow("Acno") & " and t.PrintStatus = 1 and (t.instrumentstatus is null or " & GetIsNullForSQL() & "(t.instrumentstatus,0)=0)  )" & _
                               " )"
                            Else
                                ' SQL Server form of the same reversal, joining to the derived
                                ' issue-date table. The null-substitute wrapper lets a null status
                                ' count as unpaid so it is skipped.
                                SqlQuery = "update p set p.status=0,p.paidoperator = 0, p.paymentdate = null ,p.PaidSupervisor = 0" & _
                                 " from payordertransactions p,  (select t.trndate as issuedate from trnremitdetails t where   t.subtrcode='BC' and t.instrumentnumber=" & oDataRow("InstrumentNumber") & " and t.BranchCode = " & oDataRow("BranchCode") & " and t.AcNo = " & oDataRow("Acno") & " and t.PrintStatus = 1 and (t.instrumentstatus is null or " & GetIsNullForSQL() & "(t.instrumentstatus,0)=0)  )r " & _
                                " Where   p.TrnDate = r.IssueDate And p.AcNo = " & oDataRow("Acno") & " and p.BranchCode = " & oDataRow("BranchCode") & " and p.instrumentnumber=" & oDataRow("InstrumentNumber") & " and (" & GetIsNullForSQL() & "(p.status,0)=1)"
                            End If
                            ExecuteQuery(SqlQuery, True, 180)
                        End If
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkPOPaymentFromTransferBatch", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Stamps the supervisor, authorising node and server time on every pending crdr 3 or 6 entry
    ''' of the batch. Only entries with status 0 and authorised 0 change, so a second call on the
    ''' same batch updates nothing new.
    ''' </summary>
    Public Function MarkTransferBatchAuthorised(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iSupervisor As Integer, ByVal iAuthoNode As Integer) As Boolean
        Dim SqlQuery As String = "", PrintAdvice As String = ""
        Try
            ' Appending an empty string turns a missing setting into "", which Val reads as 0.
            ' PrintAdvice is therefore set to 2 only when stopalert is explicitly 1.
            If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                PrintAdvice = " ,PrintAdvice=2 "
            End If
            ' The timestamp comes from the database clock, getdate on SQL Server and sysdate on
            ' Oracle, rather than the client's clock, so all nodes record a consistent time.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                'employee transfer revert - adding another condition as (type = 45 and vouchertype = 156)
                SqlQuery = "update dailytransactions set authorised = 1, supervisor = " & iSupervisor & _
                    ", authorisationnode = " & iAuthoNode & ", authorisationtime = getdate() " & PrintAdvice & "  " & _
                " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr" & _
                " in (3,6) and status = 0 and authorised = 0 and (type < 26 or (type = 45 and vouchertype = 156))"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                'employee transfer revert - adding another condition as (type = 45 and vouchertype = 156)
                SqlQuery = "update dailytransactions set authorised = 1, supervisor = " & iSupervisor & _
                    ", authorisationnode = " & iAuthoNode & ", authorisationtime = sysdate " & PrintAdvice & _
                " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr" & _
                " in (3,6) and status = 0 and authorised = 0 and (type < 26 or (type = 45 and vouchertype = 156))"
            End If
            ' The type filter here is below 26, plus the type 45, vouchertype 156 case. Entries
            ' outside it stay unauthorised after this call.
            ExecuteQuery(SqlQuery, True, 180)

            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkTransferBatchAuthorised", g_modName, True))
        End Try
    End Function

End Class
