' Handles fixed deposit renewal in several steps. It works out the renewed deposit's rate,
' maturity date and maturity amount. It adds interest and TDS to the deposit master, and
' authorises or rejects the daily transaction behind a renewal batch. It also authorises the
' renewal row and moves active liens from the old deposit number to the new one. AuthoriseRenewal
' writes its row through the data class and calls MarkLienForrenewal only when the action is Pass.
' Each method rethrows any exception through LANVOVEXError, tagged with its own name and
' g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Proc
Imports VB = Microsoft.VisualBasic
Imports System.Transactions


Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the rate, maturity date and maturity amount of the renewed deposit through the ByRef
    ''' arguments. It also stores them in NewFDIntRate, NewFDMaturityDate and NewFDMaturityAmount so
    ''' that later code on this instance can read them. A non-zero pNewIntRate is used as the rate
    ''' with no lookup. Otherwise the rate is read from the rate pattern as of the new deposit date.
    ''' </summary>
    Public Function GetRenewalMaturityAmount(ByVal pintRatePattern As Short, ByVal pVarNewDepositDt As Object, ByVal pCurRenewAmount As Decimal, ByVal pintPrdDays As Short, ByVal pintPrdMonths As Short, ByVal pdblAcNo As Double, ByVal pintOldDepositNo As Short, ByRef pRetSglNewFDRate As Single, ByRef pRetVarNewFdMatDt As Object, ByRef pRetCurNewFDMatAmt As Decimal, Optional ByVal pNewIntRate As Decimal = 0, Optional ByVal pAsOnDate As Boolean = False, Optional ByVal mWorkingDate As Object = Nothing, Optional ByVal mIntIndicator As Integer = 0) As Boolean

        Dim mintMaturityAmtRndOff As Integer
        Dim mintLoanFIFOCategory As Integer
        Dim mCurSchemeCurr As String = ""
        Dim objFDInterestRate As bFDInterestRate
        Dim objAccType As bAccountType
        Dim objDepMst As bDepositMaster
        Dim mNewFDMatDate As Object
        Dim mNewIntRate As Decimal
        Dim mSnlNewFDRate As Single
        Dim mCurMaturityAmt As Decimal

        Try

            ' Failures are thrown through LANVOVEXError rather than reported as False.
            GetRenewalMaturityAmount = True

            objFDInterestRate = New bFDInterestRate
            objDepMst = New bDepositMaster
            objAccType = New bAccountType

            ' The account's currency selects the account type record and is also passed to
            ' GetMaturity.
            mCurSchemeCurr = gAcCurrency(pdblAcNo)

            ' The old deposit supplies the scheme, scheme nature, interest indicator, frequency
            ' and reference that are used to price the renewal.
            objDepMst.GetRecord(pdblAcNo, pintOldDepositNo)

            If objAccType.GetRecord(objDepMst.Scheme, mCurSchemeCurr) = True Then
                ' The round-off and the loan category are both read only when round-off is
                ' non-zero. When round-off is zero the category stays 0, so the as-on-date rate
                ' comparison below is skipped.
                If objAccType.MaturityAmountRoundOff <> 0 Then
                    mintMaturityAmtRndOff = objAccType.MaturityAmountRoundOff
                    mintLoanFIFOCategory = objAccType.LoanCategory
                End If
            End If

            If pNewIntRate = 0 Then
                If pAsOnDate = True And mintLoanFIFOCategory > 0 Then
                    ' The category acts as a day threshold. For example, deposit date 1 Mar,
                    ' working date 20 Mar and category 15 give 19 > 15, so the rates on both dates
                    ' are read and the lower one is kept.
                    If DateDiff(VB.DateInterval.Day, pVarNewDepositDt, mWorkingDate) > mintLoanFIFOCategory Then
                        mSnlNewFDRate = objFDInterestRate.GetInterestRate(pintRatePattern, pVarNewDepositDt, pCurRenewAmount, pintPrdDays, pintPrdMonths, False)
                        mNewIntRate = objFDInterestRate.GetInterestRate(pintRatePattern, mWorkingDate, pCurRenewAmount, pintPrdDays, pintPrdMonths, False)
                        If mSnlNewFDRate > mNewIntRate Then
                            mSnlNewFDRate = mNewIntRate
                        End If
                    Else
                        mSnlNewFDRate = objFDInterestRate.GetInterestRate(pintRatePattern, pVarNewDepositDt, pCurRenewAmount, pintPrdDays, pintPrdMonths, False)
                    End If
                Else
                    mSnlNewFDRate = objFDInterestRate.GetInterestRate(pintRatePattern, pVarNewDepositDt, pCurRenewAmount, pintPrdDays, pintPrdMonths, False)
                End If
            Else
                mSnlNewFDRate = pNewIntRate
            End If

            ' Months are added before days. For example, 31 Jan plus 1 month gives the month-end
            ' of February, and adding 10 days then gives 10 or 11 Mar depending on the year. With
            ' both periods 0, maturity equals the deposit date.
            If pintPrdMonths <> 0 Then
                mNewFDMatDate = DateAdd(VB.DateInterval.Month, pintPrdMonths, pVarNewDepositDt)
            Else
                mNewFDMatDate = pVarNewDepositDt
            End If

            If pintPrdDays <> 0 Then
                mNewFDMatDate = DateAdd(VB.DateInterval.Day, pintPrdDays, mNewFDMatDate)
            End If

            ' Nature "F" is priced as clsOnFlow and any other nature as RecurringDeposit. A
            ' non-zero mIntIndicator replaces the old deposit's interest indicator only in the "F"
            ' branch. An InterestReference of 0 passes True.
            If objDepMst.SchemeNature = "F" Then
                If mIntIndicator = 0 Then
                    mCurMaturityAmt = objDepMst.GetMaturity(TDNatureEnum.clsOnFlow, objDepMst.Scheme, pCurRenewAmount, pintPrdMonths, pintPrdDays, pVarNewDepositDt, mNewFDMatDate, mSnlNewFDRate, objDepMst.InterestIndicator, objDepMst.InterestFrequency, IIf(objDepMst.InterestReference = 0, True, False), 0, mCurSchemeCurr, False, True)
                Else
                    mCurMaturityAmt = objDepMst.GetMaturity(TDNatureEnum.clsOnFlow, objDepMst.Scheme, pCurRenewAmount, pintPrdMonths, pintPrdDays, pVarNewDepositDt, mNewFDMatDate, mSnlNewFDRate, mIntIndicator, objDepMst.InterestFrequency, IIf(objDepMst.InterestReference = 0, True, False), 0, mCurSchemeCurr, False, True)
                End If
            Else
                mCurMaturityAmt = objDepMst.GetMaturity(TDNatureEnum.RecurringDeposit, objDepMst.Scheme, pCurRenewAmount, pintPrdMonths, pintPrdDays, pVarNewDepositDt, mNewFDMatDate, mSnlNewFDRate, objDepMst.InterestIndicator, objDepMst.InterestFrequency, IIf(objDepMst.InterestReference = 0, True, False), 0, mCurSchemeCurr, False, True)
            End If

            ' The Integer is tested as a Boolean, so any non-zero round-off setting rounds the
            ' amount.
            If mintMaturityAmtRndOff Then
                mCurMaturityAmt = RoundOff(mCurMaturityAmt, mintMaturityAmtRndOff)
            End If

            pRetSglNewFDRate = mSnlNewFDRate
            pRetCurNewFDMatAmt = mCurMaturityAmt
            pRetVarNewFdMatDt = mNewFDMatDate

            ' These copies let the renewal logic on this object reuse the figures without calling
            ' the method again.
            NewFDIntRate = mSnlNewFDRate
            NewFDMaturityDate = mNewFDMatDate
            NewFDMaturityAmount = mCurMaturityAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRenewalMaturityAmount", g_modName)
        Finally
            objDepMst = Nothing
            objAccType = Nothing
            objFDInterestRate = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the deposit master for this instance's Acno and DepositNumber and adds pIntAmt to
    ''' FiscalAmount. When TDS applies, TaxAmount is replaced by pTDSAmt while the three running
    ''' totals grow by it. For example, a TDS of 50 on a CummulativeTax of 200 gives 250, with
    ''' TaxAmount 50. The result is whatever the update call returns.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal pIntAmt As Decimal, Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0) As Boolean
        Dim mDepositMst As bDepositMaster
        Try

            mDepositMst = New bDepositMaster

            mDepositMst.GetRecord(Acno, DepositNumber, CType(0, TrnFDOptionEnum), Nothing, 0, 0)

            With mDepositMst
                .FiscalAmount += pIntAmt

                If pIsTDSApply = True Then
                    .TaxAmount = pTDSAmt
                    .CummulativeTax += pTDSAmt
                    .YearlyTax += pTDSAmt
                    .TDSReceived += pTDSAmt
                End If

                UpdateDepositMst = .InsertUpdateRecord(DataUpdateEnum.Update)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMst", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Moves liens from deposit pDepNo to pNewDepNo. For each lien not yet at Indicator 9, it marks
    ''' the old lien 9 and saves it. It then inserts a new lien on the new deposit with Indicator 0.
    ''' </summary>
    Private Function MarkLienForrenewal(ByVal pAcno As Double, ByVal pDepNo As Short, ByVal pNewDepNo As Short) As Boolean

        Dim mRetVal As Boolean
        Dim mLien As bLien
        Dim mNewLien As bLien
        Dim mrsLen As DataTable
        Dim mDRow As DataRow

        Try

            mLien = New bLien
            mNewLien = New bLien

            mrsLen = mLien.GetList(pAcno, pDepNo)

            For Each mDRow In mrsLen.Rows
                ' Liens already at 9 are skipped. Because each processed lien is set to 9, running
                ' this again for the same deposit does not copy it a second time.
                If mDRow("Indicator") <> 9 Then

                    ' Reloading by the row's Auto value points mLien at that lien, so the copy
                    ' below reads its branch, noting date, remark, flag and patterns.
                    If mLien.GetRecord(mDRow("Auto")) = True Then
                        With mLien
                            .Indicator = 9
                            mRetVal = .InsertUpdateRecordForCancellation(DataUpdateEnum.Update)
                        End With
                    End If
                    '            ''***************************************************************
                    '            ''While Mark Lien For Renewal Previous Lien Should De Dis-Activated
                    '            ''***************************************************************

                    mNewLien = New bLien
                    ' The record loaded here is overwritten field by field below. Any field not
                    ' assigned keeps whatever this call loaded.
                    mNewLien.GetRecordAcno(pAcno, 255, True)

                    With mNewLien
                        .BranchCode = mLien.BranchCode
                        .NotingDate = mLien.NotingDate
                        ' The new lien takes effect on this transaction's date and covers the
                        ' renewal amount, not the old lien's amount.
                        .EffectiveDate = Me.TrnDate
                        .Amount = Me.RenewalAmount
                        .Remark = mLien.Remark
                        .LienForAccount = mLien.LienForAccount
                        .NotingOpr = Me.Operator_Renamed
                        .NotingSpr = Me.Supervisor
                        .CancelDate = DBNull.Value
                        .CancelRemark = ""
                        .CancelOpr = 0
                        .CancelSpr = 0
                        .Flag = mLien.Flag
                        .CorrectionOpr = 0
                        .CorrectionSpr = 0
                        .NotingPattern = mLien.NotingPattern
                        .NotingSubPattern = mLien.NotingSubPattern
                        .NotingCharges = 0
                        .AcNo = pAcno
                        .DepositNumber = pNewDepNo
                        .Indicator = 0
                        mRetVal = .InsertUpdateRecordForCancellation(DataUpdateEnum.Insert)
                    End With
                    mNewLien = Nothing

                    '            ''***************************************************************
                    '            ''End Marking Lien For Next Renewal
                    '            ''***************************************************************
                End If
            Next

            mLien = Nothing
            mNewLien = Nothing
            mrsLen = Nothing
            mDRow = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLienForrenewal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the daily transaction by branch, head-office working date and mAuto. It hands back its
    ''' scroll ID and TD batch number, then marks the transaction authorised by iUserID at node
    ''' iNodeID. Returns True only when the row is found; otherwise the function falls through with
    ''' its default of False.
    ''' </summary>
    Private Function GetRenewTDBatchNumber(ByVal mAuto As Integer, ByRef mScrollId As Integer, ByRef mTDBatchNo As Integer, ByVal iUserID As Integer, ByVal iNodeID As Short, ByVal pIsForReject As Boolean) As Boolean

        Dim mRetVal As Boolean
        Dim mWorkingDate As Object
        Dim mCurDailyTrn As bDailyTransactions
        Dim mDepositMaster As bDepositMaster
        Try

            mWorkingDate = gWorkingDateOfHO()
            mCurDailyTrn = New bDailyTransactions

            If mCurDailyTrn.getRecordForAutho(BranchCode, mWorkingDate, mAuto, Nothing) Then
                ' These are read before the update, so the caller gets the values the row held
                ' when it was loaded.
                mScrollId = mCurDailyTrn.ScrollID
                mTDBatchNo = mCurDailyTrn.TDBatchNumber

                With mCurDailyTrn

                    .Supervisor = iUserID
                    .AuthorisationTime = Now
                    .AuthorisationNode = iNodeID
                    .Authorised = 1
                    .Particulars = "Deposit Renewal From A/c " & Me.mvarAcno

                    ' On reject the transaction gets Status 1. Its own deposit is then marked
                    ' Status 9 below.
                    If pIsForReject = True Then
                        .Status = 1
                    End If

                    mRetVal = .InsertUpdateRecord(DataUpdateEnum.Update)

                End With

                If pIsForReject = True Then
                    mDepositMaster = New bDepositMaster
                    With mCurDailyTrn
                        ' The deposit is located by the AcNo and DepositNumber held on the
                        ' transaction row, not by this instance's account.
                        If mDepositMaster.GetRecord(.AcNo, .DepositNumber, CType(0, TrnFDOptionEnum), Nothing, 0, 0) = True Then
                            mDepositMaster.Status = 9
                            mDepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End With
                End If

                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRenewTDBatchNumber", g_modName)
        Finally
            mCurDailyTrn = Nothing
        End Try

    End Function

    ' Authorises the renewal row (as PassRejectExtension does) and moves its liens to the new deposit.
    Private Function AuthoriseRenewal(ByVal pntPassReject As TransactionPassRejectEnum, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer, ByVal pnSpr As Integer, ByVal pNodeID As Short, ByVal pDailyAuto As Integer) As Boolean
        Dim objTrnFixedDeposit As CBSData.dTrnFixedDeposit
        Try
            ' Returns False without saving when the renewal row is not found.
            If Not GetRecord(pBranchCode, pTrnDate, pAuto) Then Return False
            Supervisor = pnSpr
            AuthorisationNode = pNodeID
            If pntPassReject = TransactionPassRejectEnum.Pass Then
                Authorised = AuthorisedEnum.Authorised
            Else
                ' A reject stores 9 in Authorised instead of an enum member.
                Authorised = 9
            End If
            ' Saved through the data class: InsertUpdateRecord would call this method again.
            FillRs()
            ' The row is saved from rsMain, which FillRs has just filled from the updated
            ' properties.
            objTrnFixedDeposit = New CBSData.dTrnFixedDeposit
            If Not objTrnFixedDeposit.InsertUpdateRecord(rsMain) Then Return False
            If pntPassReject = TransactionPassRejectEnum.Pass Then
                ' Only a passed renewal carries the liens over, using RenewDepNo as the new
                ' deposit number.
                MarkLienForrenewal(Acno, DepositNumber, CShort(RenewDepNo))
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthoriseRenewal", g_modName)
        Finally
            objTrnFixedDeposit = Nothing
        End Try
    End Function
End Class
