' Validates interest-run settings, passes account-selection and report queries through to the
' dIntCalc data layer, works out the interest due on one account at closing or at a given date,
' finds the accounts that receive applied interest, and computes, logs and posts late interest.
' FindIntForAcClosing hands each account base type to its own calculator object, configures it,
' runs it and reads its Net totals back through ByRef parameters. Late interest moves in three
' steps. Calc_Late_Int_For_Adv or CalculateLateInterest deletes the unposted LateIntLog rows and
' writes fresh ones with Status 0. PostLateInterestVouchers_Adv_Ac then books the two voucher legs
' and marks those rows Status 1, while UpdateIntRecAmountInIntAplLog spreads a received amount
' over the outstanding applied-interest rows. IsValid fills the run fields StartNo, EndNo,
' StartDate, EndDate, Emonth, Eday, Printopt and AddReplace from the properties, and ErrorStr
' gathers the messages the checks produce.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports RegionCalendar.RegionCalendar
Imports Solroza.Banking.CBS.ReportStub
Public Class bIntCalc
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError in every Catch block, so wrapped
    ''' exceptions record where they came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntCalc"
    Private AcTypeOld As Short
    Private ADays As Integer
    Private AddReplace As Short
    Private AInterestAclg As Decimal
    Private AInterestCr As Decimal
    Private AInterestDR As Decimal
    Private AInterestPenal As Decimal
    Private AProductAclg As Decimal
    Private AProductCr As Decimal
    Private AProductDr As Decimal
    Private AProductPenal As Decimal
    Private ApldInterestAclg As Decimal
    Private ApldInterestCr As Decimal
    Private ApldInterestDR As Decimal
    Private ApldInterestPenal As Decimal
    Private Days As Short
    Private Eday As Short
    Private Emonth As Short
    ''' <summary>
    ''' Filled by IsValid from txtEndDate after formatting as dd-MMM-yyyy; Emonth and Eday above
    ''' hold its month and day.
    ''' </summary>
    Public EndDate As Date
    Public EndNo As Double
    Private IntAccum As Decimal
    Private InterestAclg As Decimal
    Private InterestCr As Decimal
    Private InterestDR As Decimal
    Private InterestPenal As Decimal
    Private IntInd7 As Decimal
    Private InstallmentAmount As Decimal
    Private InstallmentDate As Date
    Private InstallmentDue As Short
    Private InstallmentReceived As Decimal
    Private INSTTYPE(2) As String
    Private LoanInstType As Short
    Private MBalance As Decimal
    Private MWDPwr As Decimal
    Private Printopt As Short
    Private PageLine As Short
    Private Page As Short
    Private pDays As Short
    Private PInterestAclg As Decimal
    Private PInterestCr As Decimal
    Private PInterestDR As Decimal
    Private PInterestPenal As Decimal
    Private PProductAclg As Decimal
    Private PProductCr As Decimal
    Private PProductDr As Decimal
    Private PProductPenal As Decimal
    Private ProductAclg As Decimal
    Private ProductCr As Decimal
    Private ProductDr As Decimal
    Private ProductPenal As Decimal
    Private SDay As Short
    Private SDayCr As Short
    Private SDayDr As Short
    Private SDayAg As Short
    Private SrNo As Integer
    Private SMonth As Short
    Private SMonthCr As Short
    Private SMonthDr As Short
    Private SMonthAg As Short
    ''' <summary>
    ''' Set by IsValid from txtStartDate and txtStartNo; StartNo is the Val of the property's text,
    ''' so non-numeric text becomes 0.
    ''' </summary>
    Private StartDate As Date
    Private StartNo As Double

    ''' <summary>
    ''' Per-day tables sized 13 by 32, so month 1–12 and day 1–31 can index them directly in the
    ''' same way as LDay; index 0 in each dimension is spare.
    ''' </summary>
    Private Balance(12, 31) As Decimal
    Private Clearing(12, 31) As Decimal
    Private Dpwr(12, 31) As Decimal
    ''' <summary>
    ''' Days in each month, filled in New with February as 28; index 0 is unused.
    ''' FindIntForAcClosing reads it for month ends and uses 29 itself for February in years
    ''' divisible by 4.
    ''' </summary>
    Private LDay(12) As Short
    Private DocEffDate(12, 31)
    Private DocRenDate(12, 31)
    Private EffDate(10) As Date
    Private ExpDate(10) As Date
    Private InsEffDate(12, 31)
    Private InsRenDate(12, 31)
    Private LmtEffDate(12, 31)
    Private LmtRenDate(12, 31)
    Private MRate(10, 5) As Single
    Private MSlab(10, 5) As Decimal
    Private RateAgCl(12, 31) As Single
    Private RateCr(12, 31) As Single
    Private RateDr(12, 31) As Single
    Private RatePenal(12, 31) As Single
    Private Recieved(12, 31) As Single
    Private StkEffDate(12, 31)
    Private StkRenDate(12, 31)
    Private TWDpwr(12, 31) As Decimal
    Private TMonth As Short
    Private TMonthCr As Short
    Private TMonthDr As Short
    Private TMonthAg As Short
    Private TpDate As Date
    Private TpDateCr As Date
    Private TpDateDr As Date
    Private TpDateAg As Date
    Private Valid As Short
    Private WBalance As Decimal
    Private WClearing As Decimal
    Private WDate As Date
    Private WDpwr As Decimal
    Private WRateAgCl As Decimal
    Private WRateCr As Decimal
    Private WRateDr As Decimal
    Private WRatePenal As Decimal
    Private WRecieved As Decimal


    ''' <summary>
    ''' Data-layer instance kept for the object's lifetime; FindIntForAcClosing builds the daily
    ''' savings table through it and PostLateInterestVouchers_Adv_Ac runs its LateIntLog status
    ''' update on it, while the other methods create a fresh dIntCalc per call.
    ''' </summary>
    Private objDIntCal As New dIntCalc

    Private rsHisCtrlChg As DataTable
    Private rsLoanRepay As DataTable
    Private rsAcType As DataTable
    Private rsAcTypeBr As DataTable
    Private rsAcMst As DataTable
    Private rsAc As DataTable
    Private rsRateMst As DataTable
    Private rsRateRng As DataTable
    Private rsLimit As DataTable
    Private rsLoanDet As DataTable
    Private rsMthTrn As DataTable

    ''' <summary>
    ''' Backing stores for the Chk option properties; within this class IsValid only checks that
    ''' ChkCredit, ChkDebit and ChkAgClg are not all 0.
    ''' </summary>
    Private mvarChkAgClg As Byte
    Private mvarChkDr As Byte
    Private mvarChkCr As Byte
    Private mvarChkDP As Byte
    Private mvarChkRate As Byte
    Private mvarChkEffect As Byte
    Private mvarChkReverse As Byte

    ''' <summary>
    ''' Held as Object so callers can pass text or dates; IsValid converts them with CDate and Val.
    ''' </summary>
    Private mvarTxtStartDate As Object
    Private mvarTxtEndDate As Object
    Private mvarTxtStartNo As Object
    Private mvarTxtEndNo As Object
    Private mvarOptPrint As Byte
    Private mvarfrmoptAddReplace As Byte
    ''' <summary>
    ''' Messages from the checks. IsValid appends to whatever is already here, CheckEndingDate and
    ''' FindIntForAcClosing overwrite it, and IsValidForSngAc clears it first and then appends
    ''' messages, most of them followed by '|'.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Value IsValid places in Check while validation is in progress.
    ''' </summary>
    Const vcYes As Byte = 1

#Region "Properties"
    ''' <summary>
    ''' The properties in this region are plain get/set wrappers over the mvar fields and do no
    ''' checks of their own; range checks happen in IsValid.
    ''' </summary>
    Public Property ChkAgClg() As Byte
        Get
            ChkAgClg = mvarChkAgClg
        End Get
        Set(ByVal Value As Byte)
            mvarChkAgClg = Value
        End Set
    End Property

    Public Property ChkDebit() As Byte
        Get
            ChkDebit = mvarChkDr
        End Get
        Set(ByVal Value As Byte)
            mvarChkDr = Value
        End Set
    End Property

    Public Property ChkCredit() As Byte
        Get
            ChkCredit = mvarChkCr
        End Get
        Set(ByVal Value As Byte)
            mvarChkCr = Value
        End Set
    End Property

    Public Property ChkDP() As Byte
        Get
            ChkDP = mvarChkDP
        End Get
        Set(ByVal Value As Byte)
            mvarChkDP = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Double but stored as Byte. CByte rounds halves to even, so 2.5 stores 2 and 3.5
    ''' stores 4, and it throws OverflowException outside 0 to 255.
    ''' </summary>
    Public Property ChkRate() As Double
        Get
            ChkRate = mvarChkRate
        End Get
        Set(ByVal Value As Double)
            mvarChkRate = CByte(Value)
        End Set
    End Property

    Public Property ChkReverse() As Byte
        Get
            ChkReverse = mvarChkReverse
        End Get
        Set(ByVal Value As Byte)
            mvarChkReverse = Value
        End Set
    End Property

    Public Property ChkEffect() As Byte
        Get
            ChkEffect = mvarChkEffect
        End Get
        Set(ByVal Value As Byte)
            mvarChkEffect = Value
        End Set
    End Property

    Public Property OptPrint() As Byte
        Get
            OptPrint = mvarOptPrint
        End Get
        Set(ByVal Value As Byte)
            mvarOptPrint = Value
        End Set
    End Property

    Public Property txtEndDate() As Object
        Get
            txtEndDate = mvarTxtEndDate
        End Get
        Set(ByVal Value As Object)
            mvarTxtEndDate = Value
        End Set
    End Property

    Public Property txtStartDate() As Object
        Get
            txtStartDate = mvarTxtStartDate
        End Get
        Set(ByVal Value As Object)
            mvarTxtStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in an Object field; IsValid turns it back into a number with Val(CStr(...)), so the
    ''' value round-trips through text.
    ''' </summary>
    Public Property txtEndNo() As Double
        Get
            txtEndNo = mvarTxtEndNo
        End Get
        Set(ByVal Value As Double)
            mvarTxtEndNo = Value
        End Set
    End Property

    Public Property txtStartNo() As Double
        Get
            txtStartNo = mvarTxtStartNo
        End Get
        Set(ByVal Value As Double)
            mvarTxtStartNo = Value
        End Set
    End Property

    Public Property frmoptAddReplace() As Byte
        Get
            frmoptAddReplace = mvarfrmoptAddReplace
        End Get
        Set(ByVal Value As Byte)
            mvarfrmoptAddReplace = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks the run settings and stops at the first failure, except for the add/replace choice,
    ''' whose failure is recorded while validation carries on. Check starts at vcYes and goes back
    ''' to 0 only after every step has run. An early exit therefore leaves it at 1, while a run that
    ''' failed only on add/replace still ends with 0. On success the Start/End fields, Emonth and
    ''' Eday are filled for the run.
    ''' </summary>
    Public Function IsValid(ByRef Check As Short) As Boolean

        Dim X

        Dim i As Short

        Try
            X = 0
            Check = vcYes
            ' 9 is a sentinel: the loop replaces it only when OptPrint is 0, 1 or 2, so any other
            ' value is rejected.
            Printopt = 9
            IsValid = True
            For i = 0 To 2
                If OptPrint = i Then Printopt = i
            Next i
            If Printopt = 9 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0931")
                IsValid = False
                Exit Function
            End If
            If ChkCredit = 0 And ChkDebit = 0 And ChkAgClg = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0932")
                IsValid = False
                Exit Function
            End If
            ' Only 1 or 2 is taken from frmoptAddReplace; when AddReplace is still 0 the message
            ' is appended and IsValid becomes False, but the function goes on to the date and
            ' number checks.
            For i = 1 To 2
                If frmoptAddReplace = i Then AddReplace = i
            Next i
            If AddReplace = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0933")
                IsValid = False
            End If
            ' DateDiff by month counts calendar-month boundaries, not elapsed months. A start in
            ' January and an end in the following January gives 12 and passes; an end in the
            ' following February gives 13 and fails.
            If DateDiff(DateInterval.Month, CDate(txtStartDate), CDate(txtEndDate)) > 12 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0934")
                IsValid = False
                Exit Function
            End If
            ' Val reads the leading number from the text, so blank or non-numeric entries count as
            ' 0; equal start and end numbers are allowed.
            If Val(CStr(txtStartNo)) > Val(CStr(txtEndNo)) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0935")
                IsValid = False
                Exit Function
            End If
            StartNo = Val(CStr(txtStartNo))
            EndNo = Val(CStr(txtEndNo))
            ' Repeats the same comparison on the stored StartNo and EndNo values.
            If EndNo < StartNo Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0935")
                IsValid = False
                Exit Function
            End If
            ' Format produces text, and assigning it to a Date field parses it back under Option
            ' Strict Off, so any time part is dropped.
            StartDate = Format(txtStartDate, "dd-MMM-yyyy")
            EndDate = Format(txtEndDate, "dd-MMM-yyyy")
            Emonth = DateAndTime.Month(EndDate)
            Eday = DateAndTime.Day(EndDate)

            X = 0
            Check = 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns False with a message in ErrorStr when a check fails and True when both pass;
    ''' conversion exceptions are rethrown wrapped.
    ''' </summary>
    Public Function CheckEndingDate() As Boolean

        Try
            Dim SDate As Object = DBNull.Value
            CheckEndingDate = False
            If DateAndTime.Year(CDate(txtEndDate)) > DateAndTime.Year(CDate(SDate)) Or (DateAndTime.Year(CDate(txtEndDate)) = DateAndTime.Year(CDate(SDate)) And DateAndTime.Month(CDate(txtEndDate)) > DateAndTime.Month(CDate(SDate))) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0936")
                Exit Function
            End If
            ' An end date earlier than the start date fails; an end on the same day passes.
            If CDate(txtEndDate) < CDate(txtStartDate) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0937")
                Exit Function
            End If
            CheckEndingDate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckEndingDate", g_modName)
        Finally
        End Try
    End Function

    Public Function CheckStartDate() As Boolean
        Dim StartDt As Object

    End Function

    ''' <summary>
    ''' Only the month-length table is prepared; every other field keeps its default until IsValid
    ''' or a caller sets it.
    ''' </summary>
    Public Sub New()
        'Variable Incialization
        LDay(1) = 31
        LDay(2) = 28
        LDay(3) = 31
        LDay(4) = 30
        LDay(5) = 31
        LDay(6) = 30
        LDay(7) = 31
        LDay(8) = 31
        LDay(9) = 30
        LDay(10) = 31
        LDay(11) = 30
        LDay(12) = 31
    End Sub

    ''' <summary>
    ''' Pass-through to dIntCalc with the branch, account-number and account-type ranges and the
    ''' optional filters unchanged. A fresh data-layer object is used for each call, and exceptions
    ''' are wrapped with this method's name.
    ''' </summary>
    Public Function sGetRsForIntCal(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, _
                            ByVal pToAcno As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short, Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, Optional ByVal blnIsLoanAc As Boolean = False) As DataTable
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            Return objDataLayer.sGetRsForIntCal(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType, blnForStaffOnly, blnAtTimeOfIntcal, blnIsLoanAc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sgetRsForIntCal", g_modName)
        Finally
            objDataLayer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through pattern for the CFA selection, without the optional filters.
    ''' </summary>
    Public Function sGetRsForIntCalCFA(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, _
                            ByVal pToAcno As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short) As DataTable
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            Return objDataLayer.sGetRsForIntCalCFA(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalCFA", g_modName)
        Finally
            objDataLayer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' mIsforSubtype selects the subtype query, which is the only one that takes mIsBorrowing;
    ''' mAcType is forwarded as given.
    ''' </summary>
    Public Function sGetRsForCFAIntCal(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal mAcType As String, Optional ByVal mIsforSubtype As Boolean = False, Optional ByVal mIsBorrowing As Boolean = False) As DataTable
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            If mIsforSubtype Then
                Return objDataLayer.sGetRsForCFAIntCalSubtype(pFromBr, pToBr, mAcType, mIsBorrowing)
            Else
                Return objDataLayer.sGetRsForCFAIntCal(pFromBr, pToBr, mAcType)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalCFA", g_modName)
        Finally
            objDataLayer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, selecting by an account-type string instead of a type range.
    ''' </summary>
    Public Function sGetRsForIntCalSelectedAcTypes(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal mAcType As String, Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, Optional ByVal blnIsForLoanAc As Boolean = False) As DataTable
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            Return objDataLayer.sGetRsForIntCalSelectedAcTypes(pFromBr, pToBr, mAcType, blnForStaffOnly, blnAtTimeOfIntcal, blnIsForLoanAc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalSelectedAcTypes", g_modName)
        Finally
            objDataLayer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Computes the interest due on one account up to pClosingDate with a calculator chosen by base
    ''' type. Types 2 and 3, and type 4 when pTODIntDailyBasis is set, use bSBCAintCal; type 4
    ''' otherwise uses bCCODIntCal; type 5 uses a loan calculator. pRetIntAmt returns credit minus
    ''' debit as a magnitude with its side in pRetCrDrInt. The return value is always vbNullString;
    ''' for an unknown account only ErrorStr is set and the outputs are left untouched.
    ''' </summary>
    Public Function FindIntForAcClosing(ByVal pAcno As Double, ByVal pAcTypeBaseType As Short, _
                                        ByVal pClosingDate As Date, _
                                        ByRef pRetCrDrInt As TransactionNatureEnum, ByRef pRetIntAmt As Decimal, _
                                        ByRef pRetAgClAmt As Decimal, ByRef pRetPnlInt As Decimal, ByVal PDate As Date, ByVal pAmount As Decimal, ByVal pCrDr As Short, _
                                         Optional ByVal GivePartyEffect As Boolean = True, Optional ByVal IsCalledFromAcClose As Boolean = False, Optional ByVal pTODIntDailyBasis As Boolean = False, Optional ByVal pIsFromNewDateBegin As Boolean = False, Optional ByVal pWorkingDate As Date = Nothing, Optional ByRef pTaxOnCrInt As Decimal = 0, Optional ByRef pPrinPenal As Decimal = 0, Optional ByRef pIntPenal As Decimal = 0) As Object
        Const g_ProcName As String = "FindIntForAcClosing"
        Dim bAc As bAccounts
        Dim blnIsNoticeMonthOver As Boolean = True
        Dim bCCODIntCalc As bCCODIntCal
        Dim bPenalIntcal As Object
        Dim bSbCAIntCalc As bSBCAintCal
        Dim drLoan As DataRow
        Dim ilBaseAcType As Byte
        Dim mLoanAcType As dLoanAccountTypePara
        Dim LoanIntPeriod As Short
        Dim mNoticeMonths As Integer
        Dim mrOption As Integer
        Dim s As String
        Try

            bSbCAIntCalc = New bSBCAintCal()
            bAc = New bAccounts
            If bAc.GetRecord(pAcno) Then
                Dim msClsdate As Date
                Dim WorkingDate As Date
                ' WorkingDate keeps the closing date as passed in. The monthly savings path can
                ' move pClosingDate to the month end, and the TOD call below still needs the
                ' original day.
                WorkingDate = pClosingDate
                ' Bank nature is read once here; the loan branch calls GetBankNature again.
                ilBaseAcType = CInt(GetBankNature())


                ' For bank nature 11 the closing-period setting is compared with the number of
                ' days since opening. If the account is younger than that, credit interest is
                ' switched off below when the call comes from account closing.
                If ilBaseAcType = 11 Then
                    mNoticeMonths = bAc.AccountType.AcountClosingPeriod
                    If mNoticeMonths > DateDiff(DateInterval.Day, bAc.OpeningDate, pClosingDate) Then
                        blnIsNoticeMonthOver = False
                    End If
                End If
                'Calculate Interest for Closing
                '----------------------------------------------------------
                If pAcTypeBaseType = 2 Or pAcTypeBaseType = 3 Or (pAcTypeBaseType = 4 And pTODIntDailyBasis = True) Then
                    ' Savings-style calculation. On account closing the period starts the day
                    ' after the last credit interest application, or the day after opening when
                    ' none is recorded; otherwise it starts at pClosingDate until PDate replaces
                    ' it below.
                    bSbCAIntCalc = New bSBCAintCal
                    With bSbCAIntCalc
                        .EndDate = pClosingDate
                        .EndNo = pAcno
                        If IsCalledFromAcClose = True Then
                            .UserStartDate = CDate(IIf(IsDBNull(bAc.AccountMaster.CrInterestApplDate), bAc.OpeningDate, bAc.AccountMaster.CrInterestApplDate))
                            .UserStartDate = DateAdd(DateInterval.Day, 1, .UserStartDate)
                        Else
                            .UserStartDate = pClosingDate
                        End If

                        ' For base type 2 calculated monthly, the month end comes from LDay, with
                        ' day 29 used for February when the year divides by 4. Outside account
                        ' closing pClosingDate itself is moved there, so day 14 of February in
                        ' such a year becomes day 29, and the later EndDate and dtIntCalcDate
                        ' settings use that month end.
                        If pAcTypeBaseType = 2 And pTODIntDailyBasis = False Then
                            If IsCalledFromAcClose = True Then
                                If Month(pClosingDate) = 2 And Year(pClosingDate) Mod 4 = 0 Then
                                    msClsdate = New Date(pClosingDate.Year, pClosingDate.Month, 29)
                                Else
                                    msClsdate = New Date(pClosingDate.Year, pClosingDate.Month, LDay(pClosingDate.Month))
                                End If

                                If pClosingDate = msClsdate Then
                                End If
                            Else
                                If pClosingDate.Month = 2 And pClosingDate.Year Mod 4 = 0 Then
                                    msClsdate = New Date(pClosingDate.Year, pClosingDate.Month, 29)
                                Else
                                    msClsdate = New Date(pClosingDate.Year, pClosingDate.Month, LDay(pClosingDate.Month))
                                End If
                                pClosingDate = msClsdate
                            End If
                        End If

                        .UserStartNo = pAcno
                        .UserEndNo = pAcno
                        ' PartyEffect and the three Chk flags are passed as 0/1 values. Printing
                        ' and product-table creation are off, since only the Net totals are read
                        ' back here.
                        If GivePartyEffect = True Then
                            .PartyEffect = 1
                        Else
                            .PartyEffect = 0
                        End If
                        .PrintCombinedInt = 0
                        .CreateProdTable = 0
                        .AllowPrinting = 0
                        .ChkAgClg = 1
                        ' Credit interest is withheld only when the notice period has not passed
                        ' and the call comes from account closing.
                        If blnIsNoticeMonthOver = False And IsCalledFromAcClose = True Then
                            .ChkCredit = 0
                        Else
                            .ChkCredit = 1
                        End If
                        .ChkDebit = 1
                        ' TOD option of the account type at the branch; value 5 lets base type 2
                        ' keep credit interest in the TOD path below.
                        mrOption = bAc.AccountTypeBranch.TODoption
                        ' PDate is a Date, so IsDate always holds for it, and the test turns on
                        ' PDate differing from the default zero date. When the call is for closing
                        ' or a start date is given, a full calculation runs from UserStartDate to
                        ' pClosingDate.
                        If IsCalledFromAcClose = True Or (IsDate(PDate) And (PDate <> #12:00:00 AM#)) Then
                            .EndDate = pClosingDate
                            .UserEndDate = pClosingDate
                            ' Value-date calculation is switched on only when the account type
                            ' asks for it; otherwise the calculator keeps its own setting.
                            If bAc.AccountType.CalcIntOnValDate = 1 Then
                                .ChkValueDate = 1
                            End If
                            If IsCalledFromAcClose = False Then
                            .UserStartDate = PDate
                            End If
                            .dtIntCalcDate = pClosingDate
                            ' Bank natures 9 and 14 compute daily. Product code 2 goes to the
                            ' region-calendar calculation with converted dates; anything else
                            ' builds a daily table whose name is made unique with the current time
                            ' down to the ten-thousandth of a second.
                            If ilBaseAcType = 9 Or ilBaseAcType = 14 Then
                                If bAc.AccountTypeBranch.ProductCode = 2 Then
                                    .FindNewSavingIntNepal(bAc.AcType, GetRegionDate(bSbCAIntCalc.UserStartDate), GetRegionDate(bSbCAIntCalc.UserEndDate), bAc.BranchCode, bAc.BranchCode, bAc.AcNo, bAc.AcNo, "test", False, bAc.AccountType.CurrencyCode)
                                Else
                                    s = "SBINTCAL" & Now.ToString("HHmmssffff")
                                    ' GenerateDailySavingCalTable returns interest and tax through
                                    ' pRetIntAmt and pTaxOnCrInt. Copying them into
                                    ' NetCrIntCalculated and NetCrTaxTotals keeps them when both
                                    ' outputs are reassigned from the calculator at the end of
                                    ' this block.
                                    objDIntCal.GenerateDailySavingCalTable(pAcno, pAcno, bSbCAIntCalc.UserStartDate, bSbCAIntCalc.UserEndDate, s, True, "Test" & Now.ToString("HHmmssffff"), True, pRetIntAmt, pTaxOnCrInt)
                                    .NetCrIntCalculated = pRetIntAmt
                                    .NetCrTaxTotals = pTaxOnCrInt

                                End If

                            Else
                                ' Other bank natures use the calculator's own savings routine for
                                ' the account.
                                .fFindSavingsInt(pAcno, IsCalledFromAcClose)
                            End If

                        Else
                            ' TOD-only path: against-clearing and credit interest are off, so only
                            ' debit interest is produced unless base type 2 with TOD option 5
                            ' turns credit back on. WorkingDate, not the possibly moved
                            ' pClosingDate, is passed to the calculation.
                            .ChkAgClg = 0
                            .ChkCredit = 0
                            If pAcTypeBaseType = 2 And mrOption = 5 Then
                                If blnIsNoticeMonthOver = False And IsCalledFromAcClose = True Then
                                    .ChkCredit = 0
                                Else
                                    .ChkCredit = 1
                                End If
                            End If
                            .dtIntCalcDate = pWorkingDate
                            .fFindSavingsTODInt(pAcno, WorkingDate, True, pIsFromNewDateBegin, pWorkingDate)
                        End If
                        ' Credit minus debit gives the net figure; its sign picks the side and the
                        ' magnitude is returned. Example: credit 120 and debit 200 give -80,
                        ' reported as Debit 80.
                        pRetIntAmt = .NetCrIntCalculated - .NetDrIntCalculated
                        pRetAgClAmt = .NetAgClIntCalculated
                        pRetPnlInt = .NetPnlIntCalculated
                        pTaxOnCrInt = .NetCrTaxTotals
                        If pRetIntAmt >= 0 Then
                            pRetCrDrInt = TransactionNatureEnum.Credit
                        Else
                            pRetCrDrInt = TransactionNatureEnum.Debit
                        End If
                        pRetIntAmt = Math.Abs(pRetIntAmt)
                    End With
                End If

                ' Overdraft-style calculation for base type 4 when daily TOD basis is off. On
                ' closing, the start is the day after the later of the credit and debit
                ' application dates, with opening as the credit fallback. The end is the day
                ' before closing, so the closing day itself is not charged here.
                If pAcTypeBaseType = 4 And pTODIntDailyBasis = False Then
                    bCCODIntCalc = New bCCODIntCal
                    With bCCODIntCalc
                        .EndDate = pClosingDate
                        .EndNo = pAcno
                        If IsCalledFromAcClose = True Then
                            .UserStartDate = CDate(IIf(IsDBNull(bAc.AccountMaster.CrInterestApplDate), bAc.OpeningDate, bAc.AccountMaster.CrInterestApplDate))
                            .UserStartDate = DateAdd(DateInterval.Day, 1, .UserStartDate)

                            If IsDate(bAc.AccountMaster.DrInterestApplDate) = True Then
                                If CDate(bAc.AccountMaster.DrInterestApplDate) > .UserStartDate Then
                                    .UserStartDate = CDate(bAc.AccountMaster.DrInterestApplDate)
                                    .UserStartDate = DateAdd(DateInterval.Day, 1, .UserStartDate)
                                End If
                            End If

                        Else
                            ' Outside closing the start becomes PDate and the end pClosingDate;
                            ' both are set again below, depending on whether PDate was given.
                            .UserStartDate = pClosingDate
                            .UserEndDate = pClosingDate
                            .UserStartDate = PDate
                        End If
                        If IsCalledFromAcClose = True Then
                            .UserEndDate = DateAdd(DateInterval.Day, -1, pClosingDate)
                        Else
                            .UserEndDate = pClosingDate
                        End If

                        .UserStartNo = pAcno
                        .UserEndNo = pAcno
                        If GivePartyEffect = True Then
                            .PartyEffect = 1
                        Else
                            .PartyEffect = 0
                        End If
                        .PrintCombinedInt = 0
                        .CreateProdTable = 0
                        .AllowPrinting = 0
                        .ChkAgClg = 1
                        If blnIsNoticeMonthOver = False And IsCalledFromAcClose = True Then
                            .ChkCredit = 0
                        Else
                            .ChkCredit = 1
                        End If

                        .ChkDebit = 1
                        ' Closing path: sSetdataRowForAdvInt builds the account's data row from
                        ' its branch's working date, account number and type, and fFindLoanInt
                        ' runs on that row with the closing flag.
                        If IsCalledFromAcClose = True Then
                            Dim drloan1 As DataRow
                            drloan1 = .sSetdataRowForAdvInt(FetchWorkingDate(gBranchCode(pAcno)), gBranchCode(pAcno), gBranchCode(pAcno), GetDoubleValue(pAcno), GetDoubleValue(pAcno), gAccountType(pAcno), gAccountType(pAcno), False, False, 2)
                            .drLoan = drloan1
                            .fFindLoanInt(pAcno, True)
                        Else
                            .ChkDebit = 1
                            .ChkCredit = 1
                            .ChkAgClg = 1
                            If IsDate(PDate) And (PDate <> #12:00:00 AM#) Then
                                .UserEndDate = pClosingDate
                                .EndDate = pClosingDate
                                .UserStartDate = PDate

                            Else
                                .UserEndDate = pClosingDate
                                .EndDate = pClosingDate
                                .UserStartDate = pClosingDate
                            End If
                            ' A non-zero pAmount is passed as a back-dated transaction on PDate
                            ' with side pCrDr, so its effect is included. Zero turns the back-date
                            ' effect off and clears the back-date fields.
                            If pAmount <> 0 Then

                                .SkipBackDateEffect = 0
                                .BackDate = PDate
                                .BackDateAmount = pAmount
                                .BackDateCrDr = pCrDr
                            Else
                                .SkipBackDateEffect = 1
                                .BackDate = System.DBNull.Value
                                .BackDateAmount = 0
                                .BackDateCrDr = 0
                            End If
                            Dim drloan1 As DataRow
                            drloan1 = .sSetdataRowForAdvInt(FetchWorkingDate(gBranchCode(pAcno)), gBranchCode(pAcno), gBranchCode(pAcno), GetDoubleValue(pAcno), GetDoubleValue(pAcno), gAccountType(pAcno), gAccountType(pAcno), False, False, 2)
                            .drLoan = drloan1
                            .fFindCCODTODInt(pAcno, WorkingDate)
                        End If

                        ' Penal interest here includes the calculator's FLDSIQ total. All three
                        ' figures are rounded to one decimal before the sign is taken: -80.46
                        ' becomes -80.5 and is reported as Debit 80.5.
                        pRetIntAmt = .NetCrIntCalculated - .NetDrIntCalculated
                        pRetAgClAmt = .NetAgClIntCalculated
                        pRetPnlInt = (.NetPnlIntCalculated + .NetFLDSIQIntCalculated)

                        pRetIntAmt = Math.Round(pRetIntAmt, 1)
                        pRetAgClAmt = Math.Round(pRetAgClAmt, 1)
                        pRetPnlInt = Math.Round(pRetPnlInt, 1)

                        If pRetIntAmt >= 0 Then
                            pRetCrDrInt = TransactionNatureEnum.Credit
                        Else
                            pRetCrDrInt = TransactionNatureEnum.Debit
                        End If
                        pRetIntAmt = Math.Abs(pRetIntAmt)
                    End With
                End If

                ' Loan calculation. Bank nature 9 selects bLoanIntCalHAMA and any other nature
                ' selects bLoanIntCal; the variable is Object, so both are driven through late
                ' binding under Option Strict Off.
                If pAcTypeBaseType = 5 Then

                    Dim bSbLonCalc As Object
                    If GetBankNature() = 9 Then
                        bSbLonCalc = New bLoanIntCalHAMA
                    Else
                        bSbLonCalc = New bLoanIntCal
                    End If

                    With bSbLonCalc
                        .EndDate = pClosingDate
                        .EndNo = pAcno
                        ' Same start rule as the overdraft path, except that a debit application
                        ' date equal to the opening date puts the start back on the opening day,
                        ' so the first day is counted. Example: with no credit application date
                        ' the start is opening plus one, and a debit date equal to opening then
                        ' resets it to opening.
                        If IsCalledFromAcClose = True Then
                            bSbLonCalc.UserStartDate = IIf(IsDBNull(bAc.AccountMaster.CrInterestApplDate), bAc.OpeningDate, bAc.AccountMaster.CrInterestApplDate)
                            bSbLonCalc.UserStartDate = DateAdd(DateInterval.Day, 1, bSbLonCalc.UserStartDate)
                            If IsDate(bAc.AccountMaster.DrInterestApplDate) = True Then
                                If CDate(bAc.AccountMaster.DrInterestApplDate) = bAc.OpeningDate Then
                                    bSbLonCalc.UserStartDate = bAc.OpeningDate
                                End If

                                If CDate(bAc.AccountMaster.DrInterestApplDate) > CDate(bSbLonCalc.UserStartDate) Then
                                    bSbLonCalc.UserStartDate = bAc.AccountMaster.DrInterestApplDate
                                    bSbLonCalc.UserStartDate = DateAdd(DateInterval.Day, 1, bSbLonCalc.UserStartDate)
                                End If
                            End If
                        Else
                            bSbLonCalc.UserStartDate = pClosingDate
                            bSbLonCalc.UserEndDate = pClosingDate
                            bSbLonCalc.UserStartDate = PDate
                        End If
                        If IsCalledFromAcClose = True Then
                            bSbLonCalc.UserEndDate = DateAdd(DateInterval.Day, -1, pClosingDate)
                        Else
                            bSbLonCalc.UserEndDate = pClosingDate
                        End If

                        ' Debit interest period for the account type and currency, with 0 treated
                        ' as 1. For bank nature 17 when IsGoldMaxplus holds, an account closed
                        ' before one full period is charged to opening plus period minus one.
                        ' Example: a 30-day period and closing on day 10 move the end date to
                        ' opening plus 29.
                        mLoanAcType = New dLoanAccountTypePara
                        LoanIntPeriod = mLoanAcType.DRIntPeriod(bAc.AcType, bAc.CurrencyCode)
                        If LoanIntPeriod = 0 Then LoanIntPeriod = 1
                        If mLoanAcType.IsGoldMaxplus(bAc.AcType, bAc.CurrencyCode) = True AndAlso GetBankNature() = 17 Then
                            If DateDiff(DateInterval.Day, bAc.OpeningDate, pClosingDate) < LoanIntPeriod Then
                                bSbLonCalc.UserEndDate = DateAdd(DateInterval.Day, LoanIntPeriod - 1, bAc.OpeningDate)
                            End If
                        End If

                        .UserStartNo = pAcno
                        .UserEndNo = pAcno
                        If GivePartyEffect = True Then
                            .PartyEffect = 1
                        Else
                            .PartyEffect = 0
                        End If
                        .PrintCombinedInt = 0
                        .CreateProdTable = 0
                        .AllowPrinting = 0
                        .ChkAgClg = 1
                        If blnIsNoticeMonthOver = False And IsCalledFromAcClose = True Then
                            .ChkCredit = 0
                        Else
                            .ChkCredit = 1
                        End If
                        .ChkDebit = 1
                        ' Closing path: the loan row is built by sSetdataRowForLoanInt, and
                        ' fFindLoanInt runs on it with the closing flag.
                        If IsCalledFromAcClose = True Then
                            Dim drloan1 As DataRow
                            drloan1 = bSbLonCalc.sSetdataRowForLoanInt(FetchWorkingDate(gBranchCode(pAcno)), gBranchCode(pAcno), gBranchCode(pAcno), GetDoubleValue(pAcno), GetDoubleValue(pAcno), gAccountType(pAcno), gAccountType(pAcno), False, False, 1, True)
                            bSbLonCalc.drLoan = drloan1
                            bSbLonCalc.fFindLoanInt(pAcno, True)
                        Else
                            bSbLonCalc.ChkDebit = 1
                            bSbLonCalc.ChkCredit = 1
                            bSbLonCalc.ChkAgClg = 1
                            If IsDate(PDate) And (PDate <> #12:00:00 AM#) Then
                                bSbLonCalc.UserEndDate = pClosingDate
                                bSbLonCalc.EndDate = pClosingDate
                                bSbLonCalc.UserStartDate = PDate
                            Else
                                bSbLonCalc.UserEndDate = pClosingDate
                                bSbLonCalc.EndDate = pClosingDate
                                bSbLonCalc.UserStartDate = pClosingDate
                            End If
                            If pAmount <> 0 Then
                            End If

                        End If

                        ' Read-back matches the overdraft path: net credit minus debit, penal plus
                        ' FLDSIQ, each rounded to one decimal.
                        pRetIntAmt = bSbLonCalc.NetCrIntCalculated - bSbLonCalc.NetDrIntCalculated
                        pRetAgClAmt = bSbLonCalc.NetAgClIntCalculated
                        pRetPnlInt = bSbLonCalc.NetPnlIntCalculated + bSbLonCalc.NetFLDSIQIntCalculated
                        pRetIntAmt = Math.Round(pRetIntAmt, 1)
                        pRetAgClAmt = Math.Round(pRetAgClAmt, 1)
                        pRetPnlInt = Math.Round(pRetPnlInt, 1)

                        ' Bank nature 9 also returns penal interest on principal and penal
                        ' interest on interest separately, each rounded to one decimal.
                        If GetBankNature() = 9 Then
                            pPrinPenal = bSbLonCalc.NetPnlPrnIntCalculated
                            pIntPenal = bSbLonCalc.NetPnlIntIntCalculated
                            pPrinPenal = Math.Round(pPrinPenal, 1)
                            pIntPenal = Math.Round(pIntPenal, 1)
                        End If

                        If pRetIntAmt >= 0 Then
                            pRetCrDrInt = TransactionNatureEnum.Credit
                        Else
                            pRetCrDrInt = TransactionNatureEnum.Debit
                        End If
                        pRetIntAmt = Math.Abs(pRetIntAmt)
                    End With
                End If
            Else
                ' Account not found: only the message is set, and the ByRef outputs keep whatever
                ' the caller passed.
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0938")
            End If

            Return vbNullString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindIntForAcClosing", g_modName)
        Finally
            bAc = Nothing
            bSbCAIntCalc = Nothing
            bCCODIntCalc = Nothing
            bPenalIntcal = Nothing
            mLoanAcType = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs every check without stopping and collects the messages, so the caller sees all problems
    ''' at once. The account must exist, pass IsValidAccount, not carry credit interest indicator 4,
    ''' and have base type 2, 3, 4 or 5. A calculation also needs from and to dates, and an
    ''' application needs an apply date. Returns True only when no check failed.
    ''' </summary>
    Public Function IsValidForSngAc(ByVal pblnIsCalculate As Boolean, ByVal pblnIsApply As Boolean, _
                                    ByVal pdblAcNo As Double, ByVal pFromDt As Object, ByVal pToDt As Object, _
                                  ByVal pApplyDt As Object) As Boolean
        '*******************************************************************************
        'Purpose    : Checks whether an account is valid for interest calculation/application.
        'Outputs    : Returns a Boolean
        '*******************************************************************************
        Dim bAc As New bAccounts
        Dim blnIsValidAcNo As Boolean
        Try
            ErrorStr = "" : blnIsValidAcNo = True
            If bAc Is Nothing Then bAc = New bAccounts
            If bAc.GetRecord(pdblAcNo) Then
                If Not bAc.IsValidAccount() Then blnIsValidAcNo = False : ErrorStr = ErrorStr & bAc.ErrorStr
                If bAc.AccountMaster.InterestIndCr = 4 Then blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0939")
            Else
                blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0940") & "|"
            End If
            ' The base type is checked even when GetRecord failed, so a missing account can add
            ' two messages.
            If (gBaseType(pdblAcNo) = 2) Or (gBaseType(pdblAcNo) = 3) Or (gBaseType(pdblAcNo) = 4) Or (gBaseType(pdblAcNo) = 5) Then
            Else
                blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0941") & "|"
            End If
            If pblnIsCalculate = True Then                                              'If Interest is to be calculated then
                ' Trim on an Object value relies on Option Strict Off conversion; a blank or
                ' non-date from date fails.
                If Trim(pFromDt) = "" Or Not IsDate(pFromDt) Then blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0942") & "|"
                If IsDateNull(pToDt) Then blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0943") & "|"
            End If
            If pblnIsApply = True Then                                                  'If Interest is to be applied then
                If IsDateNull(pApplyDt) Then blnIsValidAcNo = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0944") & "|"
            End If
            IsValidForSngAc = blnIsValidAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForSngAc", g_modName)
        Finally
            bAc = Nothing
        End Try
    End Function

    Public Function fGetIntAplAc(ByVal pAcno As Double, ByVal pIntType As InterestRateTypeEnum, _
                                 ByRef pRetIsMultipleAc As Boolean, ByRef pRetMultiAcNo As String) As Double
        '*********************************************************************************************
        'Purpose    : This function returns account no whom interest is to be applied ( if the interest 
        '             is not required to applied to to own account no.
        'Inputs     : pAcno, pIntType
        'Outputs    : ByRef pRetIsMultipleAc, ByRef pRetMultiAcNo,fGetIntAplAc
        '*********************************************************************************************
        Dim bAccount As bAccountMaster
        Try
            ' The own-account flag is tested first, so it wins when both flags are set, and with
            ' neither flag set the interest also goes to pAcno. When interest goes to other
            ' accounts the return value stays 0 and the list comes back in pRetMultiAcNo. A
            ' missing account returns 0 with pRetIsMultipleAc False.
            bAccount = New bAccountMaster
            With bAccount
                If .GetRecord(pAcno) = True Then
                    If pIntType = InterestRateTypeEnum.CreditInterestRate Then
                        If .IntCrToOwnAc = 1 Then
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        ElseIf .IntCrToOtherAc = 1 Then
                            pRetIsMultipleAc = True
                            pRetMultiAcNo = fGetMultipleIntAplAc(pAcno, pIntType)
                        Else
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        End If
                    Else
                        ' Any rate type other than credit is handled as debit here.
                        If bAccount.IntDrToOwnAc = 1 Then
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        ElseIf .IntDrToOtherAc = 1 Then
                            pRetIsMultipleAc = True
                            pRetMultiAcNo = fGetMultipleIntAplAc(pAcno, pIntType)
                        Else
                            fGetIntAplAc = pAcno
                            pRetIsMultipleAc = False
                        End If
                    End If
                Else
                    fGetIntAplAc = 0
                    pRetIsMultipleAc = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAplAc", g_modName)
        Finally
            bAccount = Nothing
        End Try
    End Function
    Private Function fGetMultipleIntAplAc(ByVal pAcno As Double, _
                                          ByVal pIntType As InterestRateTypeEnum) As String
        '*********************************************************************************************
        'Purpose    : This function returns the multiple accounts in which the interest is to be applied.
        'Outputs    : String -> this function returns the multiple accounts in which the interest is to be applied.
        '*********************************************************************************************
        Dim bInterestPaymentDetail As New bInterestPaymentDetail, rsIntAplDet As String
        Dim i, Col, j, l, IntMultiAcNoList As Object, FirstBreak As Object, m As Object
        Dim CommissionMultiAcNoList() As Object, CommissionMultiAcAmtList() As Object
        Try
            If bInterestPaymentDetail Is Nothing Then bInterestPaymentDetail = New bInterestPaymentDetail
            With bInterestPaymentDetail
                ' The list is flattened to text, then split as records ending in '|' with fields
                ' ending in '^'. Loops stop one short of UBound, so the piece after each trailing
                ' separator is skipped.
                rsIntAplDet = GetStrings(.GetList(pAcno, pIntType), "^", "|")
                ' An empty list returns the empty text unchanged.
                If Trim(rsIntAplDet) = "" Then
                Else
                    FirstBreak = Split(rsIntAplDet, "|")
                    ReDim CommissionMultiAcNoList(UBound(FirstBreak) - 1)
                    ReDim CommissionMultiAcAmtList(UBound(FirstBreak) - 1)
                    rsIntAplDet = ""
                    ' Only field 2, also stored in the account-number list, and field 7, also
                    ' stored in the amount list, are kept, joined as 'field2^field7|'. Example:
                    ' the record text a^b^1001^c^d^e^f^250^ splits into nine pieces and yields
                    ' 1001^250|. Field 7 is reached only when a record splits into at least nine
                    ' pieces.
                    For i = 0 To UBound(FirstBreak) - 1
                        IntMultiAcNoList = Split(FirstBreak(i), "^")
                        For j = 0 To UBound(IntMultiAcNoList) - 1
                            If j = 2 Then
                                rsIntAplDet = rsIntAplDet & IntMultiAcNoList(j)
                                CommissionMultiAcNoList(i) = IntMultiAcNoList(j)
                            ElseIf j = 7 Then
                                rsIntAplDet = rsIntAplDet & "^" & IntMultiAcNoList(j)
                                CommissionMultiAcAmtList(i) = IntMultiAcNoList(j)
                                rsIntAplDet = rsIntAplDet & "|"
                            End If
                        Next j
                    Next i
                End If
            End With
            Return rsIntAplDet

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetMultipleIntAplAc", g_modName)
        Finally
            bInterestPaymentDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer for report rows between the given account numbers and dates,
    ''' tagged with pReportDesc.
    ''' </summary>
    Public Function GetIntCalcDataForDispRpt(ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pReportDesc As String) As DataTable
        '**************************************************************************************
        '   Purpose     :  This Function Returns a Dataset
        '   Inputs      :  pReportDesc
        '   Outputs     :  Advance Number & the Values
        '   Created     :  6/1/2006
        '***************************************************************************************
        Dim objDIntCalDL As New dIntCalc
        Try
            GetIntCalcDataForDispRpt = objDIntCalDL.GetIntCalcDataForDispRpt(pFromAcno, pToAcno, pFromDate, pToDate, pReportDesc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntCalcDataForDispRpt", g_modName)
        Finally
            objDIntCalDL = Nothing
        End Try
    End Function
    '**************************************************************************************
    '   Function Name         :  GetIntCalcDataForDispRptForDaily
    '   Purpose               :  This Function Returns a Dataset
    '   Created               :  9/10/2010
    '*************************************************************************************
    Public Function GetIntCalcDataForDispRptForDaily(ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pReportDesc As String, ByVal mStrDummTableName As String, ByVal mKeyCode As Integer) As DataTable
        ' Daily variant that also passes the work-table name and key code to the data layer.
        Dim objDIntCalDL As New dIntCalc
        Try
            GetIntCalcDataForDispRptForDaily = objDIntCalDL.GetIntCalcDataForDispRptForDaily(pFromAcno, pToAcno, pFromDate, pToDate, pReportDesc, mStrDummTableName, mKeyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntCalcDataForDispRptForDaily", g_modName)
        Finally
            objDIntCalDL = Nothing
        End Try
    End Function
    Public Function DeleteIntCalcData(ByVal pReportDesc As String) As Boolean
        '**************************************************************************************
        '   Purpose     :  This Function Deletes the Interest Calculation Data
        '   Inputs      :  pReportDesc
        '   Created     :  6/1/2006
        '***************************************************************************************
        Dim objDIntCalDL As New dIntCalc
        ' Deletes the stored calculation rows for pReportDesc through the data layer and returns
        ' its result.
        Try
            DeleteIntCalcData = objDIntCalDL.DeleteIntCalcData(pReportDesc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteIntCalcData", g_modName)
        Finally
            objDIntCalDL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Pass-through with extra switches. blnIsLoanAc is a Short here rather than a Boolean,
    ''' pIsForMultipleActype with mAcType selects by a type list, and pForClosing is forwarded
    ''' unchanged.
    ''' </summary>
    Public Function sGetRsForIntCal_ARS(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, _
                            ByVal pToAcno As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short, Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, Optional ByVal blnIsLoanAc As Short = 0, Optional ByVal pIsForMultipleActype As Boolean = False, Optional ByVal mAcType As String = "", Optional ByVal pForClosing As Boolean = False) As DataTable
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            Return objDataLayer.sGetRsForIntCal_ARS(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType, blnForStaffOnly, blnAtTimeOfIntcal, blnIsLoanAc, pIsForMultipleActype, mAcType, pForClosing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCal_ARS", g_modName)
        Finally
            objDataLayer = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Computes late interest on applied interest still unpaid on pAcNo at mBranchCode up to
    ''' workingdate, rewrites the unposted LateIntLog rows and returns the total. Each row's
    ''' shortfall is Drinterest plus penalinterest plus ind7interest, less amountrec. Rows already
    ''' fully paid, or applied after workingdate, are left out by the query; posting is left to
    ''' PostLateInterestVouchers_Adv_Ac.
    ''' </summary>
    Public Function Calc_Late_Int_For_Adv(ByVal pAcNo As Long, ByVal mBranchCode As Integer, ByVal workingdate As Object) As Decimal
        Dim mSql As String
        Dim i As Integer, mdr As DataTable, mrate As Single, mDays As Integer, mAmount As Decimal, mAmount1 As Decimal, mLateInt As Decimal = 0
        Dim objDataLayer As Solroza.Banking.CBS.CBSData.dIntCalc, objbirm As bIntRateMaster, objlateint As bLateIntLog
        Try
            objDataLayer = New Solroza.Banking.CBS.CBSData.dIntCalc
            objbirm = New bIntRateMaster
            objlateint = New bLateIntLog
            ' Only the null-substitution function differs between the Oracle query text and the
            ' other one.
            If objDataLayer.DBType = DataBaseTypeEnum.Oracle Then
                mdr = objDataLayer.GetRecordSet("select *,(nvl(Drinterest,0) + nvl(penalinterest,0) + nvl(ind7interest,0)) as Amount " & " from intapplieddetails where acno = " & pAcNo & " and branchcode =" & mBranchCode & " and nvl(amountrec,0) < (nvl(Drinterest,0) + nvl(penalinterest,0) + nvl(ind7interest,0)) and intapplydate <='" & objDataLayer.GetDateStringForSQL(workingdate) & "'")
            Else
                mdr = objDataLayer.GetRecordSet("select *,(isnull(Drinterest,0) + isnull(penalinterest,0) + isnull(ind7interest,0)) as Amount " & " from intapplieddetails where acno = " & pAcNo & " and branchcode =" & mBranchCode & " and isnull(amountrec,0) < (isnull(Drinterest,0) + isnull(penalinterest,0) + isnull(ind7interest,0)) and intapplydate <='" & objDataLayer.GetDateStringForSQL(workingdate) & "'")
            End If
            With mdr
                ' With no unpaid rows the method returns 0 before the rate lookup, so existing
                ' unposted log rows stay in place.
                If .Rows.Count = 0 Then
                    Return 0
                End If
                ' Rate1 of the debit rate in force at workingdate is used for every row.
                objbirm.GetRecord(pAcNo, InterestRateTypeEnum.DebitInterestRate, workingdate)
                mrate = objbirm.Rate1
                ' Status 0 rows are unposted; deleting them first stops repeated runs from piling
                ' up duplicate log rows, while Status 1 rows stay.
                objDataLayer.ExecCmd("Delete LateIntLog where Status = 0 and AcNo = " & pAcNo & " and branchcode = " & mBranchCode)
                For i = 0 To mdr.Rows.Count - 1
                    ' Days run from the application date to the day before workingdate; interest
                    ' applied on day 1 and a run on day 31 of the same month give 29 days.
                    mDays = DateDiff(DateInterval.Day, .Rows(i)("IntApplyDate"), CDate(workingdate).AddDays(-1))
                    mAmount = .Rows(i)("Amount") - IIf(IsDBNull(.Rows(i)("AmountRec")), 0, .Rows(i)("AmountRec"))
                    ' Simple interest at a percent rate over a 365-day year. Example: rate 12,
                    ' shortfall 1000 and 29 days give 12*1000*29/36500 = 9.534..., rounded to
                    ' 9.53. The running total is rounded after each addition and a log row is
                    ' written while that total is positive; each log row stores its own unrounded
                    ' amount.
                    mLateInt += mrate * mAmount * mDays / 36500
                    If mLateInt > 0 Then
                        mLateInt = Math.Round(mLateInt, 2)
                        objlateint.TrnDate = workingdate
                        objlateint.InstDate = .Rows(i)("IntApplyDate")
                        objlateint.LateDays = mDays
                        objlateint.AcNo = pAcNo
                        objlateint.BranchCode = mBranchCode
                        objlateint.IntRate = mrate
                        objlateint.InterestDue = mAmount
                        objlateint.LateInt = mrate * mAmount * mDays / 36500
                        objlateint.Status = 0
                        objlateint.InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                Next
            End With
            Return mLateInt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Calc_Late_Int_For_Adv", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Spreads a received pAmount over the account's unpaid applied-interest rows up to
    ''' mworkingdate, filling each row's shortfall in the order the query returns them. Example: 150
    ''' received against shortfalls of 100 and 80 adds 100 to the first row's amountrec and 50 to
    ''' the second. Once pAmount is used up, the remaining rows get updates that add 0; a zero
    ''' pAmount changes nothing.
    ''' </summary>
    Public Sub UpdateIntRecAmountInIntAplLog(ByVal pAcNo As Long, ByVal pAmount As Decimal, ByVal mBranchCode As Integer, ByVal mworkingdate As Object)
        Dim mSql As String
        Dim i As Integer, mdr As DataTable, mrate As Single, mDays As Integer, mAmount As Decimal, mAmount1 As Decimal, mLateInt As Decimal = 0, nAmount As Decimal = 0
        Dim objDataLayer As dIntCalc
        Try
            objDataLayer = New dIntCalc
            ' GetIsNullForSQL supplies the null-substitution function name, so the same query text
            ' fits the database in use.
            mdr = objDataLayer.GetRecordSet(dbHelper.GetSelectQuery("intapplieddetails") & " where acno = " & pAcNo & " and " & objDataLayer.GetIsNullForSQL & "(amountrec,0) < (" & objDataLayer.GetIsNullForSQL & "(Drinterest,0) + " & objDataLayer.GetIsNullForSQL & "(penalinterest,0) + " & objDataLayer.GetIsNullForSQL & "(ind7interest,0)) and intapplydate <='" & objDataLayer.GetDateStringForSQL(CDate(mworkingdate)) & "'")
            With mdr
                If .Rows.Count = 0 Then
                    Exit Sub
                End If
                If pAmount <> 0 Then
                    For i = 0 To .Rows.Count - 1
                        mLateInt = IIf(IsDBNull(.Rows(i)("Drinterest")), 0, .Rows(i)("Drinterest")) + IIf(IsDBNull(.Rows(i)("penalinterest")), 0, .Rows(i)("penalinterest")) + _
                                    IIf(IsDBNull(.Rows(i)("ind7interest")), 0, .Rows(i)("ind7interest")) - IIf(IsDBNull(.Rows(i)("AmountRec")), 0, .Rows(i)("AmountRec"))
                        nAmount = 0
                        If mLateInt > pAmount Then
                            nAmount = pAmount
                            pAmount = 0
                        Else
                            nAmount = mLateInt
                            pAmount = pAmount - mLateInt
                        End If
                        ' The row is matched by account, application date and branch, and the
                        ' increment is added to the stored amountrec rather than replacing it.
                        mSql = "update intapplieddetails set Amountrec = " & objDataLayer.GetIsNullForSQL & "(amountrec,0) + " & nAmount & "  where acno = " & pAcNo & " and intapplydate = '" & objDataLayer.GetDateStringForSQL(CDate(.Rows(i)("intapplydate"))) & "' and branchcode = " & mBranchCode
                        objDataLayer.ExecCmd(mSql)
                    Next
                End If
            End With
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Calc_Late_Int_For_Adv", g_modName)
        Finally
            mdr = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Books late interest as two system-generated, pre-authorised vouchers. The first is on pAcno
    ''' with transaction type 26; the second is on the late-interest account set for the account
    ''' type at the branch and currency, using mCrdr and mTrnType. It then marks the account's
    ''' unposted LateIntLog rows as posted and returns True. It returns False without posting when
    ''' the type-branch record is missing, pAmount is 0, or the late-interest account does not
    ''' exist.
    ''' </summary>
    Public Function PostLateInterestVouchers_Adv_Ac(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal mBranchCode As Integer, ByVal mWorkingDate As Object, ByVal mOperator As Integer, ByVal mTerminalId As Integer, ByVal mCurrCode As String, ByVal mCrdr As Short, ByVal mTrnType As Short) As Boolean
        Dim mSql As String

        Dim mAmount As Decimal

        Dim i As Integer, mrow As Boolean, mrate As Single, mDays As Integer
        Dim mlamount As Decimal, mAmount1 As Decimal, mLateInt As Decimal = 0, nAmount As Decimal = 0
        Dim TransactionTable As String, mrsLoan As DataTable, mAutoLateInt As Boolean
        Dim objDailyTran As bDailyTransactions, mtrnno As Long, objbAcTypeBr As bAccountTypeBr, mAcType As Integer
        Dim mdays1 As Integer, mLateIntAcNo As Long, mCrdrlateint As Integer
        Dim bAc As bAccounts, bAcTypeBr As bAccountTypeBr, objDailyTrn As bDailyTransactions, mLoanDetails As bLoanDetails
        Dim mAcNoLateInt As Long, mTrnAmt As Decimal, mTrnParticular As String, mTrnAcType As Integer
        Dim mTrnBranch As Integer, mVoucherTakenFrom As Integer, mTrnAuto As Long, mTrnType1 As Integer
        Dim mCrDr1 As Integer, mClosed As Boolean, mTrnContraAc As Long, mContraAcType As Integer
        Try
            objDailyTran = New bDailyTransactions
            objbAcTypeBr = New bAccountTypeBr
            mTrnAuto = objDailyTran.TrnAuto
            bAc = New bAccounts
            ' Side code 1 on the customer leg becomes 3, and any other side passes through
            ' unchanged; the late-interest account leg uses mCrdr as given.
            If mCrdr = 1 Then
                mCrdrlateint = 3
            Else
                mCrdrlateint = mCrdr
            End If
            mTrnType1 = mTrnType
            mAcType = gAccountType(pAcno)
            If objbAcTypeBr.GetRecord(mAcType, mBranchCode, mCurrCode) Then
                mLateIntAcNo = objbAcTypeBr.LateIntAcno
            Else
                Exit Function
            End If
            mAmount = pAmount
            If mAmount = 0 Then Exit Function
            If Not bAc.GetRecord(mLateIntAcNo) Then Exit Function
            With objDailyTran
                ' InitTrn runs once for both legs. The second leg reuses this object and reassigns
                ' only the account, type, side, transaction type, branch, particulars and timing
                ' fields before inserting again.
                .InitTrn()
                .AcNo = pAcno
                .AcType = mAcType
                .TrnDate = mWorkingDate
                .BranchCode = mBranchCode
                .CrDr = mCrdrlateint
                .TrnType = 26
                .Amount = mAmount
                .LedgerNumber = 1
                .Particulars = "Late Interest "
                .VoucherTakenFrom = 1
                .VoucherType = 1
                .OperatorID = mOperator
                .Supervisor = mOperator
                .Authorised = True
                .AuthorisationNode = mTerminalId
                .EntryTime = Now
                .AuthorisationTime = Now
                .SystemGenerated = 1
                .TrnProcessType = TransProcessEnum.TODLateInt
                .EntryNode = mTerminalId
                .InsertUpdateRecord(DataUpdateEnum.Insert)
                .AcNo = mLateIntAcNo
                .AcType = gAccountType(mLateIntAcNo)
                .CrDr = mCrdr
                .TrnType = mTrnType1
                .BranchCode = mBranchCode
                .Particulars = "Late Interest For A/c " & pAcno
                .AuthorisationNode = mTerminalId
                .EntryTime = Now
                .AuthorisationTime = Now
                .EntryNode = mTerminalId
                .SystemGenerated = 1
                .TrnProcessType = TransProcessEnum.TODLateInt
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            ' For base type 5, due and received interest on the loan details both rise by pAmount,
            ' leaving their difference unchanged.
            If gBaseType(pAcno) = 5 Then
                mLoanDetails = New bLoanDetails
                If mLoanDetails.GetRecord(pAcno) Then
                    mLoanDetails.DueInterest += pAmount
                    mLoanDetails.RecInterest += pAmount
                    mLoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If
            ' Runs on the shared objDIntCal. Rows are matched by account only, and a null status
            ' counts as 0.
            objDIntCal.ExecCmd("Update LateIntLog set Status = 1 where " & objDIntCal.GetIsNullForSQL & "(status,0) = 0 and acno = " & pAcno)
            PostLateInterestVouchers_Adv_Ac = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Calc_Late_Int_For_Adv", g_modName)
        Finally
            mLoanDetails = Nothing
            objDailyTran = Nothing
            objbAcTypeBr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Late interest on loan schedule instalments due up to mWorkingDate. Unpaid interest is
    ''' charged at the full debit rate and unpaid principal at a quarter of it, and each late row is
    ''' logged in LateIntLog with Status 0. The totals are then combined, rounded and floored by the
    ''' account type's settings. Returns 0 when the account type has no record for the branch and
    ''' currency.
    ''' </summary>
    Public Function CalculateLateInterest(ByVal pAcno As Double, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal mCurrencyCode As String) As Decimal
        Dim mAcType As New bAccountType, mLateInt As Decimal, mLateIntOnPrAmt As Decimal
        Dim mLateIntOnIntAmt As Decimal, mDays As Integer, mLateIntRatePr As Single, mLateIntRateInt As Single
        Dim mTotLateIntOnIntAmt As Decimal, mTotLateIntOnPrAmt As Decimal
        Dim AcType As bAccountTypeBr, chktrn As Date, objDataLayer As dIntCalc
        Dim objbirm As bIntRateMaster, mlintrate As Single
        Dim ObjLoanRe As bLoanRepaymentsSchedule, obLateIntLog As bLateIntLog
        Dim mPrIntDue As Decimal, mPrDue As Decimal
        Dim RoundInt As Decimal, j As Integer, k As Integer
        Try
            objbirm = New bIntRateMaster
            objDataLayer = New dIntCalc
            ObjLoanRe = New bLoanRepaymentsSchedule
            obLateIntLog = New bLateIntLog
            AcType = New bAccountTypeBr
            Dim SBType As Short
            SBType = gAccountType(pAcno)
            If AcType.GetRecord(SBType, mBranchCode, mCurrencyCode) Then
                objbirm.GetRecord(pAcno, InterestRateTypeEnum.DebitInterestRate, mWorkingDate)
                mlintrate = objbirm.Rate1
                ' Principal is charged at a quarter of the debit rate: a 16 percent debit rate
                ' gives 4 percent on principal and 16 on interest.
                mLateIntRatePr = mlintrate / 4
                mLateIntRateInt = mlintrate
                Dim DtTextLateInt As DataTable
                ' All schedule rows due on or before the working date are read; fully paid rows
                ' yield no positive due below.
                DtTextLateInt = objDataLayer.GetRecordSet(dbHelper.GetSelectQuery("LoanRepaymentsSchedule") & " where instalmentDate <= '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT) & "' and acno = " & pAcno & " and branchcode = " & mBranchCode)
                ' Unposted log rows for the account and branch are removed, so the rows written
                ' below replace them.
                objDataLayer.ExecCmd("Delete LateIntLog where " & objDataLayer.GetIsNullForSQL & "(Status,0) = 0 and AcNo = " & pAcno & " and  branchcode = " & mBranchCode)

                With DtTextLateInt
                    For i As Integer = 0 To DtTextLateInt.Rows.Count - 1
                        mPrIntDue = 0 : mPrDue = 0 : mDays = 0 : mLateIntOnPrAmt = 0 : mLateIntOnIntAmt = 0
                        ' Example row with rate 16, 45 days, interest due 200 and principal due
                        ' 1000: the interest part is 16*200*45/36500 = 3.945... and the principal
                        ' part 4*1000*45/36500 = 4.931..., logged as 3.95 and 4.93.
                        mDays = DateDiff(DateInterval.Day, DtTextLateInt.Rows(i)("InstalmentDate"), CDate(mWorkingDate).AddDays(-1))
                        mPrIntDue = DtTextLateInt.Rows(i)("Interest") - IIf(IsDBNull(DtTextLateInt.Rows(i)("InterestRecv")), 0, DtTextLateInt.Rows(i)("InterestRecv"))
                        If mPrIntDue > 0 Then
                            mLateIntOnIntAmt = mLateIntRateInt * mPrIntDue * mDays / 36500
                        End If
                        mPrDue = DtTextLateInt.Rows(i)("PrincipleBreakup") - IIf(IsDBNull(DtTextLateInt.Rows(i)("PrincipleRecv")), 0, DtTextLateInt.Rows(i)("PrincipleRecv"))
                        If mPrDue > 0 Then
                            mLateIntOnPrAmt = mLateIntRatePr * mPrDue * mDays / 36500
                        End If
                        ' A log row is written when either part is positive; the rounded parts go
                        ' to LateInt and PenalInt.
                        If mLateIntOnIntAmt > 0 Or mLateIntOnPrAmt > 0 Then
                            mLateIntOnIntAmt = Math.Round(mLateIntOnIntAmt, 2)
                            mLateIntOnPrAmt = Math.Round(mLateIntOnPrAmt, 2)
                            obLateIntLog.TrnDate = mWorkingDate
                            obLateIntLog.InstDate = DtTextLateInt.Rows(i)("InstalmentDate")
                            obLateIntLog.LateDays = mDays
                            obLateIntLog.AcNo = pAcno
                            obLateIntLog.BranchCode = mBranchCode
                            obLateIntLog.InstallmentNo = DtTextLateInt.Rows(i)("SerialNo")
                            obLateIntLog.IntRate = mlintrate
                            obLateIntLog.InterestDue = mPrIntDue
                            obLateIntLog.LateInt = mLateIntOnIntAmt
                            obLateIntLog.PenalInt = mLateIntOnPrAmt
                            obLateIntLog.PrincipleDue = mPrDue
                            obLateIntLog.Status = 0
                            obLateIntLog.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                        ' The totals take every row's parts, whether or not a log row was written.
                        mTotLateIntOnIntAmt = mTotLateIntOnIntAmt + mLateIntOnIntAmt
                        mTotLateIntOnPrAmt = mTotLateIntOnPrAmt + mLateIntOnPrAmt
                    Next
                End With

                ' ApplyLateIntOn 0 charges both parts, 1 the principal part only and 2 the
                ' interest part only; any other value leaves 0.
                Select Case AcType.ApplyLateIntOn
                    Case 0 : mLateInt = Math.Round(mTotLateIntOnIntAmt + mTotLateIntOnPrAmt, 2)
                    Case 1 : mLateInt = Math.Round(mTotLateIntOnPrAmt, 2)
                    Case 2 : mLateInt = Math.Round(mTotLateIntOnIntAmt, 2)
                End Select
                ' A non-zero round-off step replaces that choice with the sum of both parts before
                ' rounding.
                If AcType.LateIntRoundOff <> 0 Then
                    mLateInt = Math.Round(mTotLateIntOnIntAmt + mTotLateIntOnPrAmt, 2)
                End If
                If AcType.LateIntRoundOff <> 0 Then
                    ' RoundV is half the step for steps above 1, to round to the nearest multiple.
                    ' For steps up to 1 it comes to 0: 0.5 gives 0.25 and 1 gives 0.5, and CInt
                    ' rounds halves to even, so both become 0.
                    Dim RoundV As Integer = CInt(Fix(CDbl(AcType.LateIntRoundOff) * 500) * 0.001)
                    ' Steps up to 1 cut the fraction down to a multiple of the step: with step
                    ' 0.5, 12.75 becomes 12.50 and 12.37 becomes 12.00.
                    If AcType.LateIntRoundOff <= 1 Then
                        Dim RoundValue As Integer = CInt(1 / CDbl(AcType.LateIntRoundOff))
                        RoundInt = mLateInt - Fix(mLateInt) + RoundV
                        RoundInt = Int(RoundInt * RoundValue)
                        RoundInt = Int(RoundInt / RoundValue * 100)
                        mLateInt = Fix(mLateInt) + (RoundInt / 100.0)
                    Else
                        ' Larger steps round to the nearest multiple: with step 10, 123.40 + 5
                        ' gives 12 tens and 120, while 126 + 5 gives 13 tens and 130. The added
                        ' 0.1 keeps Int from losing a hundredth when the product falls just below
                        ' a whole number.
                        RoundInt = mLateInt + RoundV
                        RoundInt = Int(RoundInt / CDbl(AcType.LateIntRoundOff))
                        RoundInt = Int(((RoundInt * CDbl(AcType.LateIntRoundOff)) * 100) + 0.1)
                        mLateInt = RoundInt / 100.0
                    End If
                End If
                ' The account type's minimum then applies as a floor, also when no instalment was
                ' late.
                If AcType.MinLateInterest > mLateInt Then mLateInt = AcType.MinLateInterest

            End If
            ' The final rounding to two decimals also covers the 0 returned when no type-branch
            ' record was found.
            mLateInt = Math.Round(mLateInt, 2)
            CalculateLateInterest = mLateInt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateLateInterest", g_modName)
        Finally
        End Try
    End Function

End Class
