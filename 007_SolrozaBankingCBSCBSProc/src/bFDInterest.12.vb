' Records fixed-deposit interest payments and decides whether tax deduction at source (TDS)
' applies to them. One routine queues an interest amount as an ECS credit record. One decides TDS
' applicability, first by comparing fiscal interest against a direct limit and then through
' per-deposit checks. Others fetch a customer's closed deposits and post system-generated transfer
' vouchers to interest-paid, interest-payable or TDS GL accounts. These routines read shared class
' state instead of taking it as arguments: the working date, the operator, the node, the
' account-type and deposit objects, and the scroll and batch identifiers.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS
Imports System.Data.SqlClient
Partial Public Class bFDInterest
    Inherits BusinessCommon

    ''' <summary>
    ''' Builds one ECS transaction row dated with the working date and returns the insert result.
    ''' The row has serial number 1 and the credit flag 1, is already authorised, and is marked as
    ''' neither credited nor written to a file. The operator is recorded as both entry operator and
    ''' supervisor.
    ''' </summary>
    Private Function GenerateFDIntthroughECS(ByVal mECSclientRefNo As Integer, ByVal mAcno As Double, ByVal mBranchCode As Integer, ByVal mIntAmount As Decimal, Optional ByVal iDepNo As Integer = 0) As Boolean
        Dim mObjectECSclient As bECSTransactions
        Try
            mObjectECSclient = New bECSTransactions
            With mObjectECSclient
                .BranchCode = mBranchCode
                .AcNo = mAcno
                .ECSClientAuto = mECSclientRefNo
                .SrNo = 1
                .ECSTrnDate = Me.WorkingDate
                .ECSTransAmount = mIntAmount
                .Status = 1
                .IsCreditGiven = False
                .FileCreated = False
                .Opr = mvarOperator
                .Spr = mvarOperator
                .CRDr = 1
                .Authorised = 1
                .DepNo = iDepNo
                GenerateFDIntthroughECS = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            ' Rethrows the error wrapped with this routine's name and the module name, so callers
            ' see where it happened.
            Throw LANVOVEXError(ex, "GenerateFDIntthroughECS", g_modName)
        Finally
            mObjectECSclient = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the currency string the data layer reports for the account; it adds no logic of its
    ''' own.
    ''' </summary>
    Private Function GetAccountCurrency(pAcno As Double) As String
        Dim objAccount As dAccounts
        objAccount = New dAccounts
        Try
            GetAccountCurrency = objAccount.GetAcCurrency(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountCurrency", g_modName)
        Finally
            objAccount = Nothing
        End Try
    End Function
    '*****************************************************************************************************************************
    ' This Function is used for Validation of all Condition For TDs Calculation
    '*****************************************************************************************************************************
    Function IsTDSProjectionApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single, Optional ByVal pDepositNumber As Short = 0, Optional ByVal mIsForNewAc As Boolean = False, Optional ByRef mApplicableAmt As Decimal = 0, Optional ByVal pBranchCode As Integer = 0, Optional ByVal mCurAcIntAmt As Decimal = 0) As Boolean
        ' Reports True and the direct TDS rate when the deposit's fiscal interest passes the
        ' direct limit, or when the per-deposit validator accepts it; otherwise it leaves the
        ' result False and pRetRate unchanged.
        Dim objTDSExemption As bTDSExemption 'Allocate when used in the Begining
        Dim objDeposit As dDepositmaster 'Allocate when used in the Begining
        Dim pAcType As Integer
        Dim dt As DataTable
        Try
            objTDSExemption = New bTDSExemption
            objDeposit = New dDepositmaster

            ' Takes characters 5 to 7 of the account number's text as the account type; for
            ' example, 1234567890123 gives 567.
            pAcType = CInt(Mid(CStr(pAcNo), 5, 3))
            ' If this returns no rows, nothing below runs and the function returns False.
            dt = objDeposit.GetValidDataForTDS(pAcNo, pBranchCode, False, 0)
            If dt.Rows.Count > 0 Then
                ' The direct limit is written back through the ByRef argument before any
                ' comparison, so the caller always receives it when data was found.
                mApplicableAmt = mVarDirectTDSLimit
                ' The comparison is strict: with a limit of 10000, a total of 10000 falls through
                ' to the deposit checks, while 10001 applies the direct rate.
                If pTotalFiscalAmt > mApplicableAmt Then
                    IsTDSProjectionApplicable = True
                    pRetRate = mVarDirectTDSRate
                Else
                    ' A deposit number of 0 skips the per-deposit checks, so only the direct limit
                    ' can make TDS applicable.
                    If pDepositNumber <> 0 Then
                        If mIsForNewAc = False Then
                            ' The customer number and TDS group come from the first returned row
                            ' only.
                            If IsValidForTDSCalculation(pAcNo, pDepositNumber, CInt(dt.Rows(0)("CustomerNumber")), pTotalFiscalAmt, mApplicableAmt, CShort(dt.Rows(0)("TDSGroup")), pBranchCode, mCurAcIntAmt) = True Then
                                IsTDSProjectionApplicable = True
                                pRetRate = mVarDirectTDSRate
                            End If
                        Else
                            ' The new-account validator is not given the branch code or the
                            ' current account interest.
                            If IsValidTDScalcForNewAc(pAcNo, pDepositNumber, CInt(dt.Rows(0)("CustomerNumber")), pTotalFiscalAmt, mApplicableAmt, CShort(dt.Rows(0)("TDSGroup"))) = True Then
                                IsTDSProjectionApplicable = True
                                pRetRate = mVarDirectTDSRate
                            End If
                        End If
                    End If
                End If
            End If
            objTDSExemption = Nothing
            objDeposit = Nothing
            dt = Nothing
        Catch ex As Exception
            ' The error is labelled IsTDSApplicable rather than with this function's own name.
            Throw LANVOVEXError(ex, "IsTDSApplicable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the closed deposits the data layer finds for a customer at the given rate and
    ''' branch.
    ''' </summary>
    Function GetAllClosedDepositForTDScalc(ByVal mAcno As Double, ByVal mRate As Decimal, Optional ByVal lngCustno As Long = 0, Optional ByVal mForGetrRecOnly As Boolean = False, Optional ByVal pBranchCode As Integer = 0) As DataTable 'For Reversal Interest
        Dim objInterest As dInterestProjection
        Dim dt As DataTable
        Dim mCustNo As Integer
        Try
            objInterest = New dInterestProjection

            ' A customer number of 0 means it is resolved from the account number; any other value
            ' is used directly.
            If lngCustno = 0 Then
                mCustNo = gCustomerID(mAcno)
            Else
                mCustNo = lngCustno
            End If

            dt = objInterest.GetAllClosedDepositForTDS(mCustNo, mRate, mForGetrRecOnly, pBranchCode)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllClosedDepositForTDScalc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one transfer voucher for an interest or TDS movement and returns the insert result. It
    ''' returns False without posting when PartyEffect is off or the amount is zero.
    ''' </summary>
    Private Function PostForCummPaidApplyForTDSCloseAc(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pCrDr As Short, ByVal pGLPLAcNoFor As Short, Optional ByVal pTDSPct As Single = 0, Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal pCloseAcNo As Double = 0, Optional ByVal pCloseDepNo As Integer = 0) As Boolean
        Dim objDaily As New bDailyTransactions
        Dim mTDSPayGLAcno As Double, mIntPayGLAcno As Double, pIntPayRecAcc As Double, pGLNumber As Double
        Try
            If Not PartyEffect Then Exit Function

            objDaily = New bDailyTransactions

            ' Looks up the GL account numbers on the current account-type object each time the
            ' routine is called.
            mTDSPayGLAcno = objAcType.TDSPayableGLAccount
            mIntPayGLAcno = objAcType.InterestPaidAccount
            pIntPayRecAcc = objAcType.InterestPayableAccount
            pGLNumber = objAcType.GLAccountNumber

            If pCurAmt <> 0 Then

                With objDaily
                    .TrnType = 3
                    ' Selects the target: 1 is the interest-paid GL, 2 is the interest-payable
                    ' account and 3 is the TDS payable GL. Each sets its own narration.
                    If pGLPLAcNoFor = 1 Then
                        .AcNo = mIntPayGLAcno
                        If vblnIsCalledFromDayBegin Then
                            .Particulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                        Else
                            .Particulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " to " & mvarToAc & "/" & mvarToDeposit
                        End If
                    ElseIf pGLPLAcNoFor = 2 Then
                        .AcNo = pIntPayRecAcc
                        .Particulars = " Interest Payable for AcNo :" & pAcNo & "/" & objDeposit.DepositNumber & " from Paid Ac "
                    ElseIf pGLPLAcNoFor = 3 Then
                        .AcNo = mTDSPayGLAcno
                        .Particulars = " Tax Receivable for A/c No:" & pCloseAcNo & "/" & pCloseDepNo & " Dr from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " Cr.To A/c" & pAcNo & " Tax Rt." & pTDSPct
                    End If
                    .CrDr = pCrDr

                    .DepositNumber = 0
                    .TrnDate = WorkingDate
                    ' The amount is always posted as a positive figure, and the sign is handled by
                    ' switching the side below.
                    .Amount = System.Math.Abs(pCurAmt)
                    ' A negative amount reverses the side and replaces the narration; for example,
                    ' -500 asked as a credit posts 500 as a debit marked as reversed.
                    If pCurAmt < 0 Then
                        If pCrDr = TransactionNatureEnum.Credit Then
                            .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                            .CrDr = TransactionNatureEnum.Debit
                        ElseIf pCrDr = TransactionNatureEnum.Debit Then
                            .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                    End If
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.Chq_Ser
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBrCode
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .ChequeDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.InterestProjection
                    ' This replaces the transaction type of 3 set at the start of the block.
                    .TrnType = 21
                    ' The shared scroll ID is applied only when it has been set to a nonzero
                    ' value.
                    If vlngDailyScrollId <> 0 Then .ScrollID = vlngDailyScrollId
                    ' Keeps the batch number from the first posting in the shared field; once that
                    ' field is nonzero it is left unchanged.
                    If vlngTDBatchNumber = 0 Then vlngTDBatchNumber = .TDBatchNumber
                    .EntryNode = mvarNodeid
                    .AuthorisationNode = mvarNodeid
                    PostForCummPaidApplyForTDSCloseAc = .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
            objDaily = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForCummPaidApplyForTDSCloseAc", g_modName)
        End Try
    End Function
End Class
