' Runs the posting steps of interest application for accounts. It writes an interest master row
' for each enabled interest type and adds due interest and penal to loan rows with built SQL. It
' posts Ind7 party-side transactions by setting the shared vnDT and vsDTParticular values before
' each sSaveDailyTrn call, and inserts TDS master rows. For current accounts it can create a
' temporary-overdraft limit and link it to the daily transaction. It also writes CFA transactions
' from the context held in objDailyTrans, reads drawing power and balance, and stores the applied
' amount on a loan repayment row.
#Region "Imports"
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class bIntApply
    Inherits BusinessCommon

    ''' <summary>
    ''' Supplies the transaction date, branch, value date, operator, auto number, batch number and
    ''' node to GenerateCFATransactionForInt, so it must be filled before that method runs.
    ''' </summary>
    Private objDailyTrans As New bDailyTransactions
    Private mvarIntPayDtls As New bInterestPaymentDetail
    Private mvarDailyTrans As New bDailyTransactions
    ''' <summary>
    ''' Used by UpdateLoanDetails for the database-specific null-replacement function name and to
    ''' run the built SQL.
    ''' </summary>
    Private objdIntCalc As New dIntCalc
    Public mvarIsForEMIPenal As Boolean = False

    ''' <summary>
    ''' Writes one dInterestMaster row per enabled interest type, in the order debit (1), penal (2),
    ''' arrear charges (3). The loop starts at the first enabled type and moves forward. With only
    ''' penal and arrear enabled it runs 2 then 3. From type 1 it reaches 3 only through 2, so with
    ''' penal disabled nothing follows debit.
    ''' </summary>
    Private Sub fTrsfDataToInterestMaster(ByVal pAcMstRow As DataRow, ByVal pWorkingDate As Date)
        Dim mIntRate As Decimal
        Dim mWorkingDate As Date
        Dim mInterestCategory As Short
        Dim objdData As dInterestMaster
        Dim pCheckForIntType As Short
        Dim mNPAdate As Date
        Dim mIntBaseType As Short
        Try
            pCheckForIntType = 0
            If ChkApplyDrInt() = 1 Then
                pCheckForIntType = 1 ' Debit Interest
            End If

            If pCheckForIntType = 0 AndAlso (ChkApplyPnlInt() = 1) Then
                pCheckForIntType = 2 ' Penal Interest
            End If

            If pCheckForIntType = 0 AndAlso (ChkApplyAgClInt() = 1) Then
                pCheckForIntType = 3 ' Arrear Charges
            End If

            ' pCheckForIntTypeinFor keeps the type being written, because pCheckForIntType is
            ' advanced at the end of each pass.
            Do While pCheckForIntType > 0
                Dim pCheckForIntTypeinFor As Short
                pCheckForIntTypeinFor = pCheckForIntType
                ' The debit rate is the default and is replaced for types 2 and 3. A DBNull column
                ' becomes 0.
                mIntRate = IIf(IsDBNull(pAcMstRow.Item("DrInterest")), 0, pAcMstRow.Item("DrInterest"))

                If pCheckForIntType = 2 Then
                    mIntRate = IIf(IsDBNull(pAcMstRow.Item("PenalInterest")), 0, pAcMstRow.Item("PenalInterest"))
                ElseIf pCheckForIntType = 3 Then
                    mIntRate = IIf(IsDBNull(pAcMstRow.Item("AgClgInterest")), 0, pAcMstRow.Item("AgClgInterest"))
                End If

                mWorkingDate = pWorkingDate
                mInterestCategory = 1
                ' Converting Nothing to Date gives Date's minimum value. That value is passed when
                ' the account is not NPA or has no NPADate.
                mNPAdate = CDate(Nothing)
                mIntBaseType = 0

                ' NPACode 1 marks the account as NPA. It sets category 3 and base type 1 and takes
                ' NPADate when present.
                If (Not IsDBNull(pAcMstRow.Item("NPACode"))) AndAlso pAcMstRow.Item("NPACode") = 1 Then
                    '1 for advance code NP1 which is same as advance date
                    mInterestCategory = 3 '3 for npa
                    mIntBaseType = 1
                    If Not IsDBNull(pAcMstRow.Item("NPADate")) Then
                        mNPAdate = pAcMstRow.Item("NPADate")
                    End If
                End If

                ' The indirect category (2) applies only to non-NPA accounts whose InterestIndDr
                ' is positive. Otherwise the category stays 1.
                If mInterestCategory = 1 AndAlso (Not IsDBNull(pAcMstRow.Item("InterestIndDr"))) AndAlso pAcMstRow.Item("InterestIndDr") > 0 Then
                    mInterestCategory = 2 '2 for indirect otherwise 1
                End If
                ' A zero rate writes no row, but the loop still moves on to the next type.
                If mIntRate <> 0 Then


                    objdData = New dInterestMaster
                    ' The rate is passed twice and ApplyDate goes in beside the working date. The
                    ' zero arguments leave the amount-related fields empty at this stage.
                    objdData.InsertRecordThruIntApplication(pAcMstRow.Item("Acno"), ApplyDate, pCheckForIntTypeinFor, mIntRate, mWorkingDate,
                                                               0, 0, 0, mIntRate, "",
                                                               0, mNPAdate, mIntBaseType, mInterestCategory, 0, 0, 0)
                End If
                ' Picks the next enabled type. Anything else, including finishing type 3, sets 0
                ' and ends the loop.
                If pCheckForIntType = 1 AndAlso ChkApplyPnlInt() = 1 Then
                    pCheckForIntType = 2
                ElseIf pCheckForIntType = 2 AndAlso ChkApplyAgClInt() = 1 Then
                    pCheckForIntType = 3
                Else
                    pCheckForIntType = 0
                End If

            Loop

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fTrsfDataToInterestMaster", g_modName)
        Finally
            objdData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds pDueInterest and pDuePenal to the stored values in one UPDATE, treating a null column
    ''' as 0. For example, a null DueInterest with pDueInterest 150 becomes 150. The amounts and
    ''' keys are concatenated straight into the SQL text.
    ''' </summary>
    Public Function UpdateLoanDetails(ByVal pBranchCode As Integer, ByVal pAcNo As Double, _
                                      ByVal pDueInterest As Decimal, ByVal pDuePenal As Decimal, Optional pLastIntcalcDate As Object = Nothing) As Boolean
        Dim objdLoan As New dLoanDetails
        Dim mInstallmentType As Short
        Try
            ' The installment type is read first because a value of 0 decides below whether
            ' DuePrinciple is reduced.
            mInstallmentType = objdLoan.GetLoanInstallmentType(pAcNo)
            objdLoan = Nothing
            Dim str As String
            str = " update LoanDetails set DueInterest = " & objdIntCalc.GetIsNullForSQL & "(DueInterest,0) + " & pDueInterest & ",DuePenal=" & objdIntCalc.GetIsNullForSQL & "(DuePenal,0) + " & pDuePenal
            ' Only bank nature 9 with a supplied date also stamps LastPenalCalcDate, in the format
            ' from SQLDATEFORMAT(False).
            If GetBankNature() = 9 AndAlso pLastIntcalcDate IsNot Nothing Then
                str = str & " ,LastPenalCalcDate ='" & CDate(pLastIntcalcDate).ToString(SQLDATEFORMAT(False)) & "'"
            End If
            ' Bank nature 16 or installment type 0 qualifies when the interest is positive and
            ' blnTotalPrinfromSch is false. The interest is then taken out of DuePrinciple. Or and
            ' And here evaluate every operand.
            If (GetBankNature() = 16 Or mInstallmentType = 0) And pDueInterest > 0 And Not blnTotalPrinfromSch Then
                str = str & ",DuePrinciple=" & objdIntCalc.GetIsNullForSQL & "(DuePrinciple,0)-" & pDueInterest
            End If
            str = str & " where branchcode = " & pBranchCode & " and Acno = " & pAcNo
            objdIntCalc.ExecCmd(str)
            ' Clamps a negative DuePrinciple to 0. For example, DuePrinciple 100 minus interest
            ' 150 gives -50, which this second statement resets to 0.
            str = " update LoanDetails set  DuePrinciple = 0 where DuePrinciple < 0 and branchcode = " & pBranchCode & " and Acno = " & pAcNo
            objdIntCalc.ExecCmd(str)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanDeatils", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts Ind7 interest for each row of rsAcMst. pIntOption 1 skips the interest part, 2 skips
    ''' the penal part, and 0 does both. A nonzero pIntInd7 or pintInd7Penal replaces the row's own
    ''' column for every row, not just one.
    ''' </summary>
    Private Function fPartyInterestInd7Appl(Optional ByVal pIntInd7 As Decimal = 0, Optional ByVal pintInd7Penal As Decimal = 0,
                                              Optional ByVal pIntOption As Short = 0)
        Dim mBrRoundOffType As Decimal
        Try
            For Each drAcMst In rsAcMst.Rows
                If pIntOption <> 1 Then
                    If pIntInd7 <> 0 Then
                        vnDTAmount = pIntInd7
                    Else
                        vnDTAmount = drAcMst.Item("InterestInd7")
                    End If
                    'gaining the rounding amount as per the user defined setup
                    mBrRoundOffType = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                    vnDTAmount = AmountRoundOff(vnDTAmount, mBrRoundOffType, False)
                    ' Keeps a running total of rounded amounts in vnBrInd7 across all rows and
                    ' calls.
                    vnBrInd7 = vnBrInd7 + vnDTAmount
                    ' First leg: CrDr 6, transaction type 21, voucher type 21, or 34 for OD
                    ' accounts, against the party account.
                    vnDTCrDr = 6
                    vsDTParticular = "Ind7 Interest Party Effect"
                    vnDTAcNo = drAcMst.Item("AcNo")
                    vnDTTrnType = 21
                    vnDTBrCode = drAcMst.Item("BranchCode")
                    vnDTVchType = 21

                    If drAcMst.Item("BaseType") = BaseTypeEnum.eODAccount Then
                        vnDTVchType = 34
                    End If
                    sSaveDailyTrn()

                    ' Second leg: CrDr 3, transaction type 26, voucher type 1012. It reuses the
                    ' amount, account number and particulars set for the first leg, because
                    ' sSaveDailyTrn reads the shared values.
                    vnDTTrnType = 26
                    vnDTBrCode = drAcMst.Item("BranchCode")
                    vnDTVchType = 1012
                    vnDTCrDr = 3
                    sSaveDailyTrn()
                End If

                If pIntOption <> 2 Then
                    If pintInd7Penal <> 0 Then
                        vnDTAmount = pintInd7Penal
                    Else
                        vnDTAmount = drAcMst.Item("PenalInterestInd7")
                    End If
                    mBrRoundOffType = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                    vnDTAmount = AmountRoundOff(vnDTAmount, mBrRoundOffType, False)

                    ' Penal amounts build up separately in vnBrInd7Penal, with the same two-leg
                    ' posting as the interest part.
                    vnBrInd7Penal = vnBrInd7Penal + vnDTAmount
                    vnDTCrDr = 6
                    vsDTParticular = "Penal Ind7 Interest Party Effect"
                    vnDTAcNo = drAcMst.Item("AcNo")
                    vnDTTrnType = 21
                    vnDTBrCode = drAcMst.Item("BranchCode")
                    vnDTVchType = 21

                    If drAcMst.Item("BaseType") = BaseTypeEnum.eODAccount Then
                        vnDTVchType = 34
                    End If

                    sSaveDailyTrn()

                    vnDTTrnType = 26
                    vnDTBrCode = drAcMst.Item("BranchCode")
                    vnDTVchType = 1012
                    vnDTCrDr = 3
                    sSaveDailyTrn()
                End If

            Next drAcMst

            ' No return type is declared, so the function returns Object and always gives Nothing.
            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPartyInterestInd7Appl", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Builds a TDS master record from the account's branch, customer number, clear balance,
    ''' opening date and customer IT code. It then inserts the record and returns whether the insert
    ''' succeeded. If the join finds no row, Exit Function returns the default False.
    ''' </summary>
    Public Function AddRecToTDSMaster(ByVal dblAcno As Double, ByVal pIntAmt As Decimal,
                                    ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single, ByVal intRate As Decimal, ByVal lngDailyAuto As Long) As Boolean
        Dim clTDSMstAddDel As New bTDSMaster
        Dim objAcs As New bAccounts
        Dim objAccMaster As New bAccountMaster
        Dim clCustomer As New bCustomer
        Dim objLAcc As New dLoanDetails
        Dim rsTrn As DataTable

        Try
            ' Replaces the instance created at declaration, so the record starts from a fresh
            ' object.
            clTDSMstAddDel = New bTDSMaster

            rsTrn = objLAcc.OpenDataTableNew("select A.BranchCode,A.Acno,B.ClearBalance,a.Customernumber,A.Openingdate,c.Itcode from accounts a,accountmaster b,customer c where a.acno = b.acno and a.customernumber = c.code and a.acno = " & dblAcno, "")
            If rsTrn.Rows.Count > 0 Then
                With clTDSMstAddDel
                    .AcNo = dblAcno
                    .Authorised = 0
                    .BranchCode = GetIntegerValue(rsTrn.Rows(0).Item("BranchCode"))
                    .CustNo = CInt(GetLongValue(rsTrn.Rows(0).Item("Customernumber")))
                    .DepositAmount = GetDecimalValue(rsTrn.Rows(0).Item("ClearBalance"))
                    .DepositDate = rsTrn.Rows(0).Item("Openingdate")
                    .DepositNumber = 0
                    .InterestAmount = pIntAmt
                    .ITCode = GetShortValue(rsTrn.Rows(0).Item("ITCode"))
                    ' Operator and supervisor are both the current OperatorID, while Authorised
                    ' stays 0.
                    .Operator_Renamed = OperatorID
                    .Supervisor = OperatorID
                    .TaxRate = CDec(pTaxRate)
                    .TDSAmount = pTaxAmt
                    .DailyAuto = lngDailyAuto

                    ' These flags and ApplyDate as provision and transaction date mark the record
                    ' as coming from interest application.
                    .Accounting = 1
                    .ProvisionDate = ApplyDate
                    .TrnDate = ApplyDate
                    .ReversalInd = 1
                    .TDSOperationsType = 1
                    .IsEntryFromIntApply = True
                    .IsEntryFromSBIntApply = True
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        Return True
                    Else
                        Return False
                    End If
                End With
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToTDSMaster", "bAcClosing")
        Finally
            objAcs = Nothing
            clTDSMstAddDel = Nothing
            clCustomer = Nothing
            objAccMaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only acts on current accounts. Any other base type, or a current account whose record is not
    ''' found, returns True with no change. For a found current account it checks that TOD is
    ''' allowed and has a maximum period. Only when blnGenTODEntry is true does it insert an
    ''' unauthorised limit and a TOD daily entry. Failed checks return False with poutErrMsg set.
    ''' </summary>
    Private Function CheckAndGenerateTODEntryAtInterestApply(ByVal blnGenTODEntry As Boolean, ByVal pAutoNo As Long,
                ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pCrDr As TransactionNatureEnum,
                ByVal pTransAmt As Decimal, ByVal pOpr As Integer, ByVal pEntryNode As Integer, ByRef poutErrMsg As String) As Boolean

        Dim objAccounts As bAccounts
        Dim objLimitAcc As bLimitAccount
        Dim lngLimitNo As Double = 0, decTodAmt As Decimal = 0
        Dim decAcTranAmt As Decimal = 0, decRndOffAmt As Decimal = 0, decRoundOff As Decimal
        Dim dsqlCmd As dDailytransactions
        Dim shtLimitPeriodDays As Short = 0, decInterestAmount As Decimal = 0
        Dim mBaseTypeEnum As BaseTypeEnum
        'TODAtInt = 1 means today is the time deposit maturity date and in this case Td will be kelp in maturity date for this we have to genetare tod on 
        ' today only and add the number of days after maturity
        Try
            mBaseTypeEnum = gBaseType(pAcno)
            If mBaseTypeEnum = BaseTypeEnum.CurrentAccount Then
                objAccounts = New bAccounts
                With objAccounts
                    If .GetRecord(pAcno) = True Then
                        ' Raises the TOD amount so it is at least the transaction amount. If
                        ' RoundOff gives 120 for 123, the amount becomes 130.
                        decTodAmt = Math.Abs(pTransAmt)
                        decTodAmt = Math.Abs(RoundOff(decTodAmt, 10))
                        If decTodAmt < Math.Abs(pTransAmt) Then
                            decTodAmt = decTodAmt + 10
                        End If
                        If .AccountTypeBranch.TODAllowed = 0 Then
                            poutErrMsg = "TOD Is Not Applicable For This A/c Type In This Branch"
                            Return False
                        End If

                        shtLimitPeriodDays = objAccounts.AccountTypeBranch.MaxLimitPeriodDays
                        If shtLimitPeriodDays = 0 Then
                            poutErrMsg = "Maximum TOD Days Is Not Set For This A/c Type In This Branch"
                            Return False

                        End If
                        ' With blnGenTODEntry false the method only validates and returns True.
                        If blnGenTODEntry = True Then
                            objLimitAcc = New bLimitAccount
                            With objLimitAcc
                                .Acno = pAcno
                                .BranchCode = objAccounts.BranchCode
                                .CustCreditLineNo = 0
                                .SecurityBaseCode = 0 'To set the security code which is 0
                                .EffectiveDate = CDate(pTrnDate)
                                .LimitNature = 1

                                Dim intSec As Integer

                                ' Reuses a security code from the account's existing limit when
                                ' one is found, otherwise 1.
                                intSec = .GetSecuritycodefromLimit(CDbl(pAcno))
                                If intSec <> 0 Then
                                    .SecurityCode = intSec
                                Else
                                    .SecurityCode = 1
                                End If

                                .Amount = decTodAmt
                                .DrawingPower = decTodAmt
                                .StockValue = decTodAmt

                                .SanctionDate = CDate(pTrnDate)
                                .DocEffectiveDate = CDate(pTrnDate)
                                .DPEffectiveDate = CDate(pTrnDate)
                                .DocumentDate = CDate(pTrnDate)
                                .EffectiveDate = CDate(pTrnDate)
                                .StockEffectiveDate = CDate(pTrnDate)
                                ' The transaction date counts as day one. A 30-day period starting
                                ' on the 1st renews on the 30th. Document and stock renewal follow
                                ' the same date.
                                .RenewalDate = DateAdd(DateInterval.Day, shtLimitPeriodDays - 1, pTrnDate)
                                .DocRenewalDate = .RenewalDate
                                .StockRenewalDate = .RenewalDate
                                .Status = TokenStatusEnum.eToken
                                .Authorised = 0 'Unauthorised
                                .MarginPercentage = 0
                                .Operator_Renamed = pOpr
                                .Supervisor = pOpr
                                .EntryNode = pEntryNode
                                .AuthorisationNode = pEntryNode
                                .CreatedOn = CDate(pTrnDate)
                                .TodAtInt = 1
                                ' The daily-transaction link is written only after the limit
                                ' insert succeeds, because it needs the new LimitNumber.
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                                    If dsqlCmd Is Nothing Then dsqlCmd = New dDailytransactions
                                    dsqlCmd.InsertSBCATODEntry(pAutoNo, pBranchCode, pTrnDate, pAcno, .LimitNumber,
                                            .CustCreditLineNo, pOpr, pEntryNode, TransactionNatureEnum.Credit, 1)
                                End If
                            End With
                        End If
                    End If
                End With

            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAndGenerateTODEntryAtInterestApply", g_modName)
        Finally
            lngDailyAuto = 0
            decTodAmount = 0
            objLimitAcc = Nothing
            objAccounts = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Handles InfoMsg with an empty body, so these messages are dropped here.
    ''' </summary>
    Private Sub bIntApply_InfoMsg(ByVal pMsg As String) Handles Me.InfoMsg

    End Sub

    ''' <summary>
    ''' Writes an authorised CFA transaction of type 21 for the interest amount, against mPLAcNo as
    ''' the current account. Date, branch, operator, auto number, batch and node come from
    ''' objDailyTrans, so that object must hold the current transaction.
    ''' </summary>
    Private Sub GenerateCFATransactionForInt(ByVal mAcno As Double, ByVal mPLAcNo As Double, _
                ByVal mIntAmt As Double, ByVal mParticulars As String, ByVal mcrDr As Integer)
        Dim clsCFA As bCFATransactions
        Try
            clsCFA = New bCFATransactions
            With clsCFA
                .TrnDate = objDailyTrans.TrnDate
                .BranchCode = objDailyTrans.BranchCode
                .AcNo = mAcno
                .CurrentAcNo = mPLAcNo
                .TrnAmount = mIntAmt
                .CRDR = mcrDr
                .Particulars = mParticulars
                .ChqDate = objDailyTrans.ValueDate
                .Status = 0
                .Authorised = 1
                .Opr = objDailyTrans.OperatorID
                .Spr = objDailyTrans.OperatorID
                .DailyAuto = objDailyTrans.TrnAuto
                .TDBatchNumber = objDailyTrans.TDBatchNumber
                .TrnType = 21
                .Authonode = objDailyTrans.EntryNode
                ' LetterDate is stored as a database null, not a date.
                .LetterDate = DBNull.Value
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCFATransactionForInt", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the drawing power and passes back the clear balance through mCurBalance. Both are 0
    ''' when the account record is not found.
    ''' </summary>
    Private Function GetTotalDP(ByVal mAcno As Double, ByRef mCurBalance As Decimal) As Decimal
        Dim mDrawingPower As Decimal
        Try
            Dim objAcc As bAccounts
            objAcc = New bAccounts
            With objAcc
                If .GetRecord(mAcno, Nothing, 0, 0, True, True) = True Then
                    mCurBalance = objAcc.AccountMaster.ClearBalance
                    mDrawingPower = objAcc.AccountMaster.DrawingPower
                Else
                    mCurBalance = 0
                    mDrawingPower = 0
                End If
            End With
            Return mDrawingPower
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalDP", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Finds the loan repayment row for the apply date and stores the applied interest on it. The
    ''' blnApplyAtTimeTrn flag is passed to the lookup and decides which query variant runs. Only
    ''' the first returned row's serialno is used. No row, or a serial number of 0, means no update.
    ''' </summary>
    Private Sub UpdateLoanIntApplyAmt(ByVal dblAcno As Double, ByVal decIntapplyAmt As Decimal, ByVal dtIntApplyDate As Date)
        Dim rsLoan As DataTable
        Dim objLoanDet As New dIntCalc
        Dim intSerialno As Integer
        Try
            If blnApplyAtTimeTrn = True Then
                rsLoan = objLoanDet.GetLoanRepaymentForDrIntCalc(dblAcno, dtIntApplyDate, True)
                If rsLoan.Rows.Count > 0 Then intSerialno = rsLoan.Rows(0).Item("serialno")
            Else
                rsLoan = objLoanDet.GetLoanRepaymentForDrIntCalc(dblAcno, dtIntApplyDate, False)
                If rsLoan.Rows.Count > 0 Then intSerialno = rsLoan.Rows(0).Item("serialno")
            End If
            If intSerialno > 0 Then
                objDInt.UpdateLoanIntApplyAmt(dblAcno, intSerialno, decIntapplyAmt)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanIntApplyAmt", g_modName)
        Finally
            ' The table is cleared and disposed even when the lookup or update throws.
            If rsLoan IsNot Nothing Then
                rsLoan.Rows.Clear()
                rsLoan.Dispose()
            End If
            rsLoan = Nothing
            objLoanDet = Nothing
        End Try
    End Sub

End Class
