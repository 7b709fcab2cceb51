' Decides whether TDS applies to a deposit account's projected interest, fetches a customer's
' closed deposits for the TDS calculation, and posts interest and TDS journal entries for
' cumulative-paid accounts closed early. IsTDSProjectionApplicable reads the account's deposit row
' and compares the fiscal interest with the direct TDS limit. When the interest is within the
' limit, it passes the decision to the per-deposit check or the new-account check.
' PostForCummPaidApplyForTDSCloseAc builds one daily transaction against the paid, payable or
' TDS-payable GL account and inserts it. Each posting made by the same instance shares one batch
' number through vlngTDBatchNumber.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Functions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInterest_Old
    Inherits BusinessCommon


    ''' <summary>
    ''' The result stays False unless a deposit row exists. When a row exists, mApplicableAmt is set
    ''' to the direct limit and pRetRate to the direct rate on success. For example, with a limit of
    ''' 10000, a total of 12000 returns True at once. A total of 8000 returns True only if the
    ''' deposit-level check agrees, and it stays False when pDepositNumber is 0.
    ''' </summary>
    Public Function IsTDSProjectionApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, _
                                              ByRef pRetRate As Single, Optional ByVal pDepositNumber As Short = 0, _
                                              Optional ByVal mIsForNewAc As Boolean = False, _
                                              Optional ByRef mApplicableAmt As Decimal = 0, _
                                              Optional ByVal pBranchCode As Integer = 0, Optional ByVal mCurAcIntAmt As Decimal = 0) As Boolean
        Dim DbTDSExemp As bTDSExemption
        Dim DbDeposit As dDepositmaster
        Dim vBranchPrefix As Integer
        Dim mTable As DataTable
        Dim mFiscalFromDate As Date
        Const mFunName As String = "IsTDSApplicable"
        Try
            DbTDSExemp = New bTDSExemption
            DbDeposit = New dDepositmaster


            ' Mid works on the account number's string form, so 1234567890 gives 567. An account
            ' number with fewer than five digits yields an empty string, and CInt throws on it.
            vBranchPrefix = CInt(Mid(pAcNo, 5, 3))

            mTable = DbDeposit.GetValidDataForTDS(pAcNo, pBranchCode, False, 0)

            ' When no row is found, the function returns False and leaves pRetRate unchanged.
            If mTable.Rows.Count > 0 Then
                mApplicableAmt = mVarDirectTDSLimit

                If pTotalFiscalAmt > mApplicableAmt Then
                    IsTDSProjectionApplicable = True
                    pRetRate = CSng(mVarDirectTDSRate)
                ElseIf pDepositNumber <> Nothing Then
                    If mIsForNewAc = False Then
                        ' The customer number and TDS group come from the first row only.
                        ' mApplicableAmt is passed along after being set to the direct limit.
                        If IsValidForTDSCalculation(pAcNo, pDepositNumber, mTable.Rows(0).Item("CustomerNumber"), pTotalFiscalAmt, mApplicableAmt, mTable.Rows(0).Item("TDSGroup"), pBranchCode, mCurAcIntAmt) = True Then
                            IsTDSProjectionApplicable = True
                            pRetRate = CSng(mVarDirectTDSRate)
                        End If
                    Else
                        ' New accounts use a separate check that takes neither the branch code nor
                        ' the current interest amount.
                        If IsValidTDScalcForNewAc(pAcNo, pDepositNumber, mTable.Rows(0).Item("CustomerNumber"), pTotalFiscalAmt, mApplicableAmt, mTable.Rows(0).Item("TDSGroup")) = True Then
                            IsTDSProjectionApplicable = True
                            pRetRate = CSng(mVarDirectTDSRate)
                        End If
                    End If
                End If
            End If

            DbTDSExemp = Nothing
            DbDeposit = Nothing
            mTable = Nothing

        Catch ex As Exception
            ' Every failure is wrapped with the function and module names and rethrown, so callers
            ' never get a partial result.
            Throw LANVOVEXError(ex, mFunName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the customer from the account number, then returns the data layer's closed deposits
    ''' for that customer at the given rate.
    ''' </summary>
    Private Function GetAllClosedDepositForTDScalc(ByVal mAcno As Double, ByVal mRate As Decimal) As DataTable
        Dim mTable As DataTable
        Dim DbInterestProjection As dInterestProjection
        Dim mCustId As Int32
        Const mFunName As String = "GetAllClosedDepositForTDScalc"
        Try
            DbInterestProjection = New dInterestProjection
            mCustId = gCustomerID(mAcno)
            mTable = DbInterestProjection.GetAllClosedDepositForTDS(mCustId, mRate, False, 0)
            Return mTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, mFunName, g_modName)
        End Try
    End Function

    '******************************************************************************************************************************
    '   To post TDS on interest on FD, if interset cum paid Ac is closed before maturity

    Private Function PostForCummPaidApplyForTDSCloseAc(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, _
                          ByVal pBrCode As Int32, ByVal pCrDr As Int16, ByVal pGLPLAcNoFor As Int16, Optional ByVal pTDSPct As Single = 0, _
                          Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal pCloseAcNo As Double = Nothing, Optional ByVal pCloseDepNo As Integer = Nothing) As Boolean
        ' Posts a single voucher line and returns True only when its insert succeeds. pGLPLAcNoFor
        ' picks the GL account: 1 for interest paid, 2 for interest payable, 3 for TDS payable.
        Dim DbDaily As bDailyTransactions

        Dim mTDSPaybleGLAcNo As Double
        Dim mPaidAcNo As Double
        Dim mPayableAcNo As Double
        Dim VBGLAcNo As Double
        Const mFunName As String = "PostForCummPaidApplyForTDSCloseAc"

        Try
            DbDaily = New bDailyTransactions

            ' When PartyEffect is False, nothing is posted and the result is False.
            If PartyEffect = False Then

            Else
                DbDaily = New bDailyTransactions
                mTDSPaybleGLAcNo = objAcType.TDSPayableGLAccount
                mPaidAcNo = objAcType.InterestPaidAccount
                mPayableAcNo = objAcType.InterestPayableAccount
                VBGLAcNo = objAcType.GLAccountNumber 'Voucher Bank GL account number

                ' A zero amount skips posting entirely and returns False.
                If pCurAmt = Nothing Then GoTo ExitPostForCummPaidApplyForTDSCloseAc

                With DbDaily
                    .TrnType = TransactionTypeEnum.CBINT    'Modified on 12/11/2004 to change ihe IdicatorCode in FDIntScroll  
                    ' Any pGLPLAcNoFor value other than 1, 2 or 3 leaves AcNo and Particulars at
                    ' whatever DbDaily holds by default.
                    If pGLPLAcNoFor = 1 Then
                        .AcNo = mPaidAcNo
                        If vblnIsCalledFromDayBegin = True Then
                            .Particulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                        Else
                            .Particulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " to " & mvarToAc & "/" & mvarToDeposit
                        End If
                    ElseIf pGLPLAcNoFor = 2 Then
                        .AcNo = mPayableAcNo
                        .Particulars = " Interest Payable for AcNo :" & pAcNo & "/" & CInt(objDeposit.DepositNumber) & " from Paid Ac "
                    ElseIf pGLPLAcNoFor = 3 Then
                        .AcNo = mTDSPaybleGLAcNo
                        .Particulars = " Tax Receivable for A/c No:" & pCloseAcNo & "/" & pCloseDepNo & " Dr from " & _
                                          objDeposit.Acno & "/" & CInt(objDeposit.DepositNumber) & " Cr.To A/c" & pAcNo & " Tax Rt." & pTDSPct
                    End If

                    .CrDr = pCrDr
                    .DepositNumber = 0 '  always put zero, to fetch in query on cust a/c no
                    .TrnDate = WorkingDate
                    ' The stored amount is always positive, and the direction is carried only by
                    ' CrDr.
                    .Amount = Math.Abs(pCurAmt)
                    ' A negative amount reverses the direction and replaces the particulars with
                    ' reversal text for every account choice. For example, -500 requested as a
                    ' credit is posted as a debit of 500.
                    If pCurAmt < Nothing Then
                        If pCrDr = TransactionNatureEnum.Credit Then
                            .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                            .CrDr = TransactionNatureEnum.Debit
                        ElseIf pCrDr = TransactionNatureEnum.Debit Then
                            .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                    End If
                    .VoucherType = 1
                    .VoucherTakenFrom = ModuleTypesEnum.frmMDIMain
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBrCode
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .ChequeDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.AutoJV
                    ' The transaction type finally stored is JVTFR, which replaces the CBINT
                    ' assigned at the top of the With block.
                    .TrnType = TransactionTypeEnum.JVTFR

                    ' The scroll id is applied only when one has been set. Otherwise the insert
                    ' proceeds without it.
                    If vlngDailyScrollId <> 0 Then .ScrollID = vlngDailyScrollId

                    ' The batch number is taken from the first posting, once its insert has
                    ' given it one. Every later posting of this instance reuses that batch.
                    If vlngTDBatchNumber <> Nothing Then .TDBatchNumber = vlngTDBatchNumber


                    ' The batch number is captured only after the first successful insert, so
                    ' later calls in this instance join the same batch.
                    If .InsertUpdateRecord(DataUpdateEnum.INSERT) Then
                        PostForCummPaidApplyForTDSCloseAc = True
                        If vlngTDBatchNumber = Nothing Then vlngTDBatchNumber = .TDBatchNumber
                    End If

                End With

            End If

' Both the zero-amount GoTo and the normal path end here to release the transaction object.
ExitPostForCummPaidApplyForTDSCloseAc:
            DbDaily = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, mFunName, g_modName)
        End Try
    End Function


End Class
