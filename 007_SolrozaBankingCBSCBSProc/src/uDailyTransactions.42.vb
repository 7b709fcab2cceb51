' Re-grades the risk categories of the accounts returned for a branch and scroll, and offers thin
' wrappers over data-layer classes for loan, deposit, customer, branch, NPA and RTGS lookups.
' UpdateRiskCategoryForAcs reads a bank-wide switch. Then, for each account row, it loads risk
' thresholds, adds today's debit or credit total to the stored turnover and raises the category
' when a threshold is passed, inserting a history record before saving the account. Most wrappers
' create a data object, forward the call and pass errors through LANVOVEXError;
' ReverseInterestPaid and MARKRTGSDELTrn instead swallow errors and return their default value.
' SendIalertForTransactionDeletion builds an XML request string for the alert web service.
Imports System.Transactions

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dLiquidationInstno
Imports Solroza.Banking.CBS.CBSData.dHighValueBank
Imports Solroza.Banking.CBS.CBSData.dClearingCutOffTime
Imports Solroza.Banking.CBS.CBSData.dWithdrawForm
Imports Solroza.Banking.CBS.CBSData.dDepositMaster


Partial Public Class uDailyTransactions
    Inherits BusinessCommon



    ''' <summary>
    ''' Only ever raises risk categories for each account row from GetRiskCategoryAcs. A debit or
    ''' credit category moves up to 3, 2 or 1 when stored turnover plus today's total exceeds the
    ''' matching high, medium or low threshold and the current category is below that level.
    ''' CheckChangeRiskCategory chooses between two paths. The true path uses DrTurnOver/CrTurnOver
    ''' and parameters keyed by currency and base type. The false path uses the monthly turnover
    ''' columns and parameters keyed by currency alone with base type 0. Any error is wrapped and
    ''' rethrown.
    ''' </summary>
    Private Sub UpdateRiskCategoryForAcs(ByVal branchCode As Integer, ByVal scrollId As Long, ByVal mTrnDate As Date, ByVal mlgOrgOperator As Integer, ByVal mlgOrgEntryNode As Integer)
        ' Holds today's debit total in the debit checks and is reused for today's credit total in
        ' the credit checks.
        Dim mtodayDrTotal As Decimal
        Dim empDt1 As DataTable
        Dim rsrcate As New DataTable
        Dim mbasetype As Byte
        Dim mbasecurrency As String
        Dim mAcno As Long
        Dim RCP As New bRiskCategoryParameters
        ' sbasetype and scurrency remember the key of the last parameters loaded into RCP, so
        ' consecutive rows with the same key reuse them instead of reloading.
        Dim sbasetype As Byte
        Dim scurrency As String = ""
        Dim dbAcInfo As dAccountMaster
        Dim dbrcate As bRiskCategoryHistory
        Dim dbTransactions As New dDailytransactions


        ' pblnMarkTransaction is set when any category rises for the current row and is reset
        ' after each processed row, so a history record is written only for rows where something
        ' rose.
        Dim blnChangeRiskCategory As Boolean = False
        Dim pblnMarkTransaction As Boolean = False
        Dim dbBankParameters As New bBankParameters

        ' Thresholds for the current row; they come either straight from RCP or from RCP scaled by
        ' the account limit for cash credit accounts.
        Dim drhigh As Decimal
        Dim drlow As Decimal
        Dim drmed As Decimal
        Dim crhigh As Decimal
        Dim crlow As Decimal
        Dim crmed As Decimal

        Try
            ' When this bank parameter is off, the Else branch further down runs the
            ' monthly-turnover variant instead.
            blnChangeRiskCategory = dbBankParameters.CheckChangeRiskCategory()

            If (blnChangeRiskCategory = True) Then

                rsrcate = dbTransactions.GetRiskCategoryAcs(branchCode, scrollId)
                If IsNothing(rsrcate) = False Then
                    If rsrcate.Rows.Count > 0 Then

                        Dim drTrn As DataRow
                        For Each drTrn In rsrcate.Rows
                            mbasecurrency = CStr(drTrn.Item("currencycode"))
                            mAcno = CLng(drTrn.Item("acno"))
                            mbasetype = CByte(drTrn.Item("basetype"))
                            ' Parameters are reloaded only when the currency or base type differs
                            ' from the previous row. If that reload fails, the row is skipped.
                            ' Because scurrency and sbasetype are then left unchanged, the next
                            ' row with the same key tries the load again.
                            If (scurrency <> mbasecurrency Or sbasetype <> mbasetype) AndAlso RCP.GetRecord(mbasecurrency, CShort(drTrn.Item("basetype"))) = False Then

                            Else
                                dbAcInfo = New dAccountMaster()
                                ' The account record is read fresh for each row; when it returns
                                ' no rows nothing is written for this account, but the parameter
                                ' key is still remembered below.
                                empDt1 = dbAcInfo.GetRecord(mAcno, "")
                                If empDt1.Rows.Count > 0 Then
                                    dbrcate = New bRiskCategoryHistory
                                    dbrcate.AcNo = mAcno
                                    ' Old and new categories start equal, so a side that does not
                                    ' rise is recorded unchanged in the history when the other
                                    ' side does rise.
                                    dbrcate.OldDrRiskCategory = CShort(Val(empDt1.Rows(0)("Riskcategory").ToString))
                                    dbrcate.NewDrRiskCategory = CShort(Val(empDt1.Rows(0)("Riskcategory").ToString))
                                    dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrTurnOver").ToString))
                                    dbrcate.OldCrRiskCategory = CShort(Val(empDt1.Rows(0)("RiskCategoryCr").ToString))
                                    dbrcate.NewCrRiskCategory = CShort(Val(empDt1.Rows(0)("RiskCategoryCr").ToString))
                                    dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrTurnOver").ToString))
                                    dbrcate.ChangeBy = 1
                                    dbrcate.DailyAuto = CInt(drTrn.Item("DailyAuto"))
                                    dbrcate.EntryOpr = CInt(drTrn.Item("operatorid"))
                                    dbrcate.EntryNode = CInt(drTrn.Item("EntryNode"))
                                    dbrcate.EntryDate = mTrnDate
                                    dbrcate.EntryTime = Now

                                    ' Cooperative banks use the loaded amounts directly,
                                    ' whatever the base type; other banks do too, except
                                    ' for cash credit accounts.
                                    If _BankNature <> BankNatureEnum.CoOperativeBank AndAlso drTrn.Item("basetype") = BaseTypeEnum.CCAc Then
                                        Dim mlimitamount As Decimal = 0
                                        Dim dblimit As New dLimitAccount
                                        ' For a cash credit account outside cooperative banks,
                                        ' each RCP amount acts as a multiplier on the account's
                                        ' total limit. For example, a limit of 200000 and a
                                        ' DrHighRiskAmount of 3 give a debit high threshold of
                                        ' 600000.
                                        mlimitamount = dblimit.getAcTotalLimit(mAcno, mvarTrnDate, False)

                                        drhigh = mlimitamount * RCP.DrHighRiskAmount
                                        drmed = mlimitamount * RCP.DrMediumRiskAmount
                                        drlow = mlimitamount * RCP.DrLowRiskAmount
                                        crhigh = mlimitamount * RCP.CrHighRiskAmount
                                        crmed = mlimitamount * RCP.CrMediumRiskAmount
                                        crlow = mlimitamount * RCP.CrLowRiskAmount
                                    Else
                                        drhigh = RCP.DrHighRiskAmount
                                        drmed = RCP.DrMediumRiskAmount
                                        drlow = RCP.DrLowRiskAmount
                                        crhigh = RCP.CrHighRiskAmount
                                        crmed = RCP.CrMediumRiskAmount
                                        crlow = RCP.CrLowRiskAmount
                                    End If

                                    ' The debit checks run from the highest level down and stop at
                                    ' the first match, so a category is never lowered. Example:
                                    ' current category 1, DrTurnOver 40000, today's debits 15000,
                                    ' high 100000, medium 50000. The sum of 55000 is not above
                                    ' 100000, but the category is below 2 and 55000 exceeds 50000,
                                    ' so it becomes 2 and DrTurnOver is stored as 55000.
                                    If drTrn.Item("crdr") >= TransactionNatureEnum.Debit Then
                                        mtodayDrTotal = dbAcInfo.GetTodaysDebitTotal(mAcno)

                                        If CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 3 And CDbl(Val(empDt1.Rows(0)("DrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(drhigh) Then
                                            dbrcate.NewDrRiskCategory = 3
                                            ' The turnover in the history record changes only when
                                            ' the category rises; otherwise it keeps the stored
                                            ' value loaded above.
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 2 And CDbl(Val(empDt1.Rows(0)("DrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(drmed) Then
                                            dbrcate.NewDrRiskCategory = 2
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True

                                        ElseIf CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 1 And CDbl(Val(empDt1.Rows(0)("DrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(drlow) Then
                                            dbrcate.NewDrRiskCategory = 1
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True

                                        End If
                                    End If

                                    ' The credit side is checked independently of the debit side,
                                    ' with the same descending rule against the credit thresholds
                                    ' and today's credit total from a new dAccountMaster.
                                    If drTrn.Item("crdr") <= TransactionNatureEnum.Credit Then
                                        mtodayDrTotal = New dAccountMaster().GetTodaysCreditTotal(mAcno)
                                        If CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 3 And CDbl(Val(empDt1.Rows(0)("CrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(crhigh) Then
                                            dbrcate.NewCrRiskCategory = 3
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 2 And CDbl(Val(empDt1.Rows(0)("CrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(crmed) Then
                                            dbrcate.NewCrRiskCategory = 2
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 1 And CDbl(Val(empDt1.Rows(0)("CrTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(crlow) Then
                                            dbrcate.NewCrRiskCategory = 1
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        End If
                                    End If
                                    If (pblnMarkTransaction = True) Then

                                        ' The account's category columns are updated and saved
                                        ' only after the history insert reports success, so this
                                        ' method does not change an account's category without
                                        ' first inserting its history record.
                                        If dbrcate.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            empDt1.Rows(0)("RiskCategory") = dbrcate.NewDrRiskCategory
                                            empDt1.Rows(0)("RiskCategoryCr") = dbrcate.NewCrRiskCategory

                                            dbAcInfo.InsertUpdateRecord(empDt1)
                                        End If
                                    End If
                                    ' For this bank nature the customer-level risk category is
                                    ' refreshed for every processed account, whether or not a
                                    ' category changed here.
                                    If _BankNature = BankNatureEnum.Bank Then

                                        Dim dbCustomer As New dAccounts
                                        dbCustomer.UpdateCustomerRiskCategory(mAcno, CInt(Val(drTrn.Item("CustomerNumber").ToString)))
                                    End If

                                End If

                                ' The parameter key and the mark flag are updated only for rows
                                ' whose parameters were available, which is what lets a failed
                                ' load be retried on the next row.
                                scurrency = mbasecurrency
                                sbasetype = mbasetype
                                pblnMarkTransaction = False

                            End If


                        Next drTrn
                    End If
                End If
            Else

                ' Monthly-turnover variant: same upgrade rule, but the thresholds are RCP amounts
                ' used directly, with no limit scaling and no customer-level update.
                rsrcate = dbTransactions.GetRiskCategoryAcs(branchCode, scrollId)

                If IsNothing(rsrcate) = False Then
                    If rsrcate.Rows.Count > 0 Then

                        Dim drTrn As DataRow
                        For Each drTrn In rsrcate.Rows


                            mbasecurrency = CStr(drTrn.Item("currencycode"))
                            mAcno = CLng(drTrn.Item("acno"))

                            ' Parameters here are keyed by currency alone with base type 0, so a
                            ' change of base type between rows does not cause a reload.
                            If scurrency <> mbasecurrency AndAlso RCP.GetRecord(mbasecurrency, 0) = False Then

                            Else
                                dbAcInfo = New dAccountMaster()
                                empDt1 = dbAcInfo.GetRecord(mAcno, "")
                                If empDt1.Rows.Count > 0 Then
                                    dbrcate = New bRiskCategoryHistory
                                    dbrcate.AcNo = mAcno
                                    dbrcate.OldDrRiskCategory = CShort(Val(empDt1.Rows(0)("Riskcategory").ToString))
                                    dbrcate.NewDrRiskCategory = CShort(Val(empDt1.Rows(0)("Riskcategory").ToString))
                                    ' DrMonthlyTurnOver and CrMonthlyTurnOver take the place of
                                    ' the turnover columns used in the other branch, both for the
                                    ' comparison and for the stored history value.
                                    dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString))
                                    dbrcate.OldCrRiskCategory = CShort(Val(empDt1.Rows(0)("RiskCategoryCr").ToString))
                                    dbrcate.NewCrRiskCategory = CShort(Val(empDt1.Rows(0)("RiskCategoryCr").ToString))
                                    dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString))
                                    dbrcate.ChangeBy = 1
                                    dbrcate.DailyAuto = CInt(drTrn.Item("DailyAuto"))
                                    dbrcate.EntryOpr = CInt(drTrn.Item("operatorid"))
                                    dbrcate.EntryNode = CInt(drTrn.Item("EntryNode"))
                                    dbrcate.EntryDate = mTrnDate
                                    dbrcate.EntryTime = Now


                                    If drTrn.Item("crdr") >= TransactionNatureEnum.Debit Then
                                        mtodayDrTotal = dbAcInfo.GetTodaysDebitTotal(mAcno)

                                        ' Same descending check as in the other branch, compared
                                        ' directly with RCP.DrHighRiskAmount, DrMediumRiskAmount
                                        ' and DrLowRiskAmount.
                                        If CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 3 And CDbl(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.DrHighRiskAmount) Then
                                            dbrcate.NewDrRiskCategory = 3
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 2 And CDbl(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.DrMediumRiskAmount) Then
                                            dbrcate.NewDrRiskCategory = 2
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True

                                        ElseIf CDbl(Val(empDt1.Rows(0)("Riskcategory").ToString)) < 1 And CDbl(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.DrLowRiskAmount) Then
                                            dbrcate.NewDrRiskCategory = 1
                                            dbrcate.DrTurnOver = CDec(Val(empDt1.Rows(0)("DrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True

                                        End If
                                    End If

                                    If drTrn.Item("crdr") <= TransactionNatureEnum.Credit Then
                                        mtodayDrTotal = New dAccountMaster().GetTodaysCreditTotal(mAcno)
                                        If CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 3 And CDbl(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.CrHighRiskAmount) Then
                                            dbrcate.NewCrRiskCategory = 3
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 2 And CDbl(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.CrMediumRiskAmount) Then
                                            dbrcate.NewCrRiskCategory = 2
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True
                                        ElseIf CDbl(Val(empDt1.Rows(0)("RiskCategoryCr").ToString)) < 1 And CDbl(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString)) + CDbl(mtodayDrTotal) > CDbl(RCP.CrLowRiskAmount) Then
                                            dbrcate.NewCrRiskCategory = 1
                                            dbrcate.CrTurnOver = CDec(Val(empDt1.Rows(0)("CrMonthlyTurnOver").ToString) + CDbl(mtodayDrTotal))
                                            pblnMarkTransaction = True

                                        End If
                                    End If
                                    If (pblnMarkTransaction = True) Then
                                        If dbrcate.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            empDt1.Rows(0)("RiskCategory") = dbrcate.NewDrRiskCategory
                                            empDt1.Rows(0)("RiskCategoryCr") = dbrcate.NewCrRiskCategory

                                            dbAcInfo.InsertUpdateRecord(empDt1)
                                        End If
                                    End If
                                End If

                                ' Only the currency is remembered here, matching the currency-only
                                ' parameter lookup above.
                                scurrency = mbasecurrency
                                pblnMarkTransaction = False

                            End If


                        Next drTrn
                    End If
                End If

            End If


        Catch ex As Exception
            ' The error is wrapped with this method's name and the module name and rethrown to the
            ' caller.
            Throw LANVOVEXError(ex, "UpdateRiskCategoryForAcs", g_modName)
        Finally
            dbTransactions = Nothing
            RCP = Nothing
            dbrcate = Nothing
            dbAcInfo = Nothing
            ' Only the account table of the last processed row is still referenced here; earlier
            ' ones were replaced as the loop advanced.
            If Not empDt1 Is Nothing Then
                empDt1.Rows.Clear()
                empDt1.Clear()
                empDt1.Dispose()
                empDt1 = Nothing
            End If
            If Not IsNothing(rsrcate) Then
                rsrcate.Rows.Clear()
                rsrcate.Clear()
                rsrcate.Dispose()
                rsrcate = Nothing
            End If
            dbBankParameters = Nothing

        End Try
    End Sub
    Public Function GetRSForLoanFromTrnDeletionForCash(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim dtTable As DataTable
        Dim dbDailytransactions As New dDailytransactions
        Try
            dbDailytransactions = New dDailytransactions
            ' Forwards branch and batch to the data layer and returns its table unchanged; errors
            ' are wrapped and rethrown.
            dtTable = dbDailytransactions.GetRSForLoanFromTrnDeletionForCash(iBranchCode, iBatchID)
            Return dtTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForLoanFromTrnDeletionForCash", g_modName)
        Finally
            dbDailytransactions = Nothing
        End Try
    End Function
    Private Function GetPrematurePLacForDailyDeposit(ByVal pActype As Short) As Double
        Dim dbDailyDepositControl As bDailyDepositControl
        Try

            dbDailyDepositControl = New bDailyDepositControl
            ' The result is PremPtyRecPLAc from the record loaded for this account type under the
            ' premature-deposit condition; the lookup's own outcome is not checked before the
            ' property is read.
            dbDailyDepositControl.GetRecordByAccountType(pActype, GetRecordConditionEnum.PrematureDeposit, GetRecordReasonEnum.NonCustomerID, Nothing)
            GetPrematurePLacForDailyDeposit = dbDailyDepositControl.PremPtyRecPLAc
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrematurePLacForDailyDeposit", g_modName)
        Finally
            dbDailyDepositControl = Nothing
        End Try

    End Function
    Private Function ReverseInterestPaid(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal pTrnAmt As Double) As Boolean


        Dim DepMas As bDepositMaster
        Try
            DepMas = New bDepositMaster
            ' Lowers InterestPaid by the reversed amount but not below zero: 800 less 500 leaves
            ' 300, while 300 less 500 is stored as 0. When no deposit record is found nothing is
            ' updated, yet the function still returns True.
            If DepMas.GetRecord(pAcno, CShort(pDepNo), TrnFDOptionEnum.NoOption, Nothing, 0, 0.0F) = True Then
                If DepMas.InterestPaid - pTrnAmt >= 0 Then
                    DepMas.InterestPaid = DepMas.InterestPaid - pTrnAmt
                Else
                    DepMas.InterestPaid = 0
                End If

                DepMas.InsertUpdateRecord(DataUpdateEnum.Update)
            End If

            ' Any exception skips this assignment and is swallowed, so the caller gets False.
            ReverseInterestPaid = True
        Catch ex As Exception
        Finally
            DepMas = Nothing
        End Try
    End Function

    Private Function GetCustomerHavingAnyDue(ByVal custId As Long, ByVal AcNo As Long, ByRef msg As String) As Boolean
        Dim dbDailytransactions As New dDailytransactions

        Try
            ' msg is passed on by reference, so whatever text the data layer sets reaches this
            ' method's caller; the Boolean result is returned as is.
            If dbDailytransactions.GetCustomerHavingLoanAdvAccounts(custId, AcNo, msg) = True Then
                GetCustomerHavingAnyDue = True
            Else
                GetCustomerHavingAnyDue = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerHavingAnyDue", g_modName)
        Finally
            dbDailytransactions = Nothing
        End Try
    End Function

    Private Function MARKRTGSDELTrn(ByVal pAcNo As Double, ByVal pScrollid As Integer, ByVal pTrnDate As Date) As Integer
        Dim dbRTGSOutTransactions As New dRTGSOutTransactions
        Try
            ' Returns the data layer's result; an exception is swallowed and the function returns
            ' 0.
            MARKRTGSDELTrn = dbRTGSOutTransactions.MARKRTGSDELTrn(pAcNo, pScrollid, pTrnDate)
        Catch ex As Exception
        Finally
            dbRTGSOutTransactions = Nothing
        End Try
    End Function

    Public Function GetBranchType(ByVal mbranchCode As Integer) As Short
        Dim dbBranchMaster As dBranchMaster
        Try
            dbBranchMaster = New dBranchMaster
            ' Pass-through to dBranchMaster.GetBranchType; errors are wrapped and rethrown.
            GetBranchType = dbBranchMaster.GetBranchType(mbranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchType", g_modName)
        Finally
            dbBranchMaster = Nothing
        End Try
    End Function


    Public Function GetNPACode(ByVal AcNo As Long) As Short
        Dim dbAccMstr As dAccountMaster
        Try
            dbAccMstr = New dAccountMaster
            ' Pass-through to dAccountMaster.GetNPACode for the account; errors are wrapped and
            ' rethrown.
            GetNPACode = dbAccMstr.GetNPACode(AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPACode", g_modName)
        Finally
            dbAccMstr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a deletion or deletion-marking alert through the alert web service. True means the
    ''' call returned without an exception; the response is not examined. On failure the error
    ''' goes to LANVOVEXError but is not thrown, so the caller gets False.
    ''' </summary>
    Public Function SendIalertForTransactionDeletion(ByVal lngTdBatchNumber As Long, ByVal intBranchcode As Integer, ByVal intOperator As Integer, Optional ByVal blnForMarking As Boolean = False) As Boolean
        Dim objAlert As New alertws.Alerts
        Try
            Dim strlertMsg As String
            Dim alertRequest As String
            Dim alertResponse As String

            objAlert = New alertws.Alerts
            ' The marking flag chooses both this message wording and the subject line below.
            If blnForMarking Then
                strlertMsg = "Respected Sir, " & vbCrLf & " Transaction deletion marking done for "
            Else
                strlertMsg = "Respected Sir, " & vbCrLf & " Transaction is deleted for "
            End If
            ' Batch number, branch and operator are appended to the message as plain text.
            strlertMsg = strlertMsg & " TD Batach Number :" & lngTdBatchNumber & _
                      "  From Branch :" & intBranchcode & " and User :" & intOperator & "."

            ' The request is an XML string built by concatenation in a fixed order: request type,
            ' alert code, AID and branch, then the message, the subject and attachment fields, and
            ' finally ENTRYBY and the closing tag.
            alertRequest = "<VSTLREQUEST>" & _
                            "<REQUESTTYPE>ALERTGENERATION</REQUESTTYPE>" & _
                            "<ALERTCODE>83</ALERTCODE>" & _
                            "<AID>2</AID>" & _
                            "<BRANCH>" & intBranchcode & "</BRANCH>" & _
                            "<MESSAGE>" & strlertMsg & "</MESSAGE>"
            If blnForMarking Then
                alertRequest = alertRequest & _
                                  "<SUBJECT>Transaction deletion Marking for tdbatch number " & lngTdBatchNumber & " </SUBJECT>" & _
                                  "<ANYATTACHMENT>0</ANYATTACHMENT>" & _
                                  "<AttachmentPath></AttachmentPath>"
            Else
                alertRequest = alertRequest & _
                                   "<SUBJECT>Transaction deletion for tdbatch number " & lngTdBatchNumber & " </SUBJECT>" & _
                                   "<ANYATTACHMENT>0</ANYATTACHMENT>" & _
                                   "<AttachmentPath></AttachmentPath>"
            End If

            alertRequest = alertRequest & "<ENTRYBY>" & intOperator & "</ENTRYBY>" & _
                           "</VSTLREQUEST>"

            alertResponse = objAlert.AlertGeneration(alertRequest)

            Return True
        Catch ex As Exception
            LANVOVEXError(ex, "SendIalert", g_modName)
        Finally
            objAlert = Nothing
        End Try
    End Function
End Class
