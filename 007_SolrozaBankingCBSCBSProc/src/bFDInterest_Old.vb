' Runs a batch pass of deposit interest over a range of account types, branches and, optionally,
' account numbers. The caller sets the range and mode properties first, then calls CalculateInt.
' For each qualifying scheme and currency, CalculateInt walks every branch in the range and sends
' each account to either provision calculation or interest application. When PartyEffect is set,
' it then posts the branch totals kept in private fields. Progress and report lines go out only
' through the InfoMsg and PrintData events.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDInterest_Old
    Inherits BusinessCommon
    '----------------------------------------------------------------------------
    'Component      : bFDInterest
    'Pupose         :Schemewise/AccountType Wise/Interest Paid/Provision
    '----------------------------------------------------------------------------
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDInterest"
    ''' <summary>
    ''' Inclusive bounds for the account-type and branch loops; if a From value exceeds its To
    ''' value, that loop runs zero times.
    ''' </summary>
    Private mvarFrAcType As Integer 'local copy
    Private mvarToAcType As Integer 'local copy
    Private mvarFrBranchCode As Integer 'local copy
    Private mvarToBranchCode As Integer 'local copy
    Private mvarIntDate As Date 'local copy
    Private mvarOperator As Short 'local copy
    ''' <summary>
    ''' Account-number bounds; both zero outside day-begin means every account of the type is
    ''' listed, and the bounds are enforced per row only when mvarIsAcRangeActive is True.
    ''' </summary>
    Public mvarFromAc As Double
    Public mvarToAc As Double
    Public mvarFromDeposit As Integer
    Public mvarToDeposit As Integer
    ''' <summary>
    ''' When False, the per-row account range test passes every row regardless of mvarFromAc and
    ''' mvarToAc.
    ''' </summary>
    Public mvarIsAcRangeActive As Boolean
    Public mvarPartyEffect As Boolean
    Public mvarApplyInterest As Boolean
    Public mvarProvisionOnly As Boolean
    Public mvarWorkingDate As Date

    Public Event InfoMsg As InfoMsgEventHandler
    Public Event ApplProvAcAmount As ApplProvAcAmountEventHandler
    Public Event PrintData As PrintDataEventHandler

    Private Const vcMonthly As Short = 1
    Private Const vcQuaterly As Short = 2
    Private Const vcHalfYear As Short = 3
    Private Const vcYearly As Short = 4

    Private Const vcApply As Short = 1
    Private Const vcProvision As Short = 2

    Private Const vcFixedDeposit As String = "F"
    Private Const vcReccuring As String = "R"
    Private Const vcDailyDeposit As String = "D"
    Private Const vcCapitalNote As String = "C"

    Private Const vcCumDeposit As Short = 1
    Private Const vcNonCumDeposit As Short = 2

    Private Const vcYes As Byte = 1

    ''' <summary>
    ''' Per-branch running totals, reset to zero as each branch starts and read after that branch's
    ''' accounts are processed.
    ''' </summary>
    Private vCurBrPaidInt As Decimal
    Private vCurBrTaxPaid As Decimal
    Private vCurBrProvision As Decimal

    ''' <summary>
    ''' Per-branch working figures, zeroed at the start of every branch so nothing carries over
    ''' between branches.
    ''' </summary>
    Private vCurDepProduct As Decimal
    Private vCurIntDue As Decimal
    Private vCurIntProv As Decimal
    Private vCurIntOpen As Decimal

    Public mvarRecordCntr As Integer

    ''' <summary>
    ''' Copied from the current account type before its branches are walked, so it reflects the
    ''' scheme being processed.
    ''' </summary>
    Private mvarIsFloatingFD As Byte
    ''' <summary>
    ''' Voucher text printed and cleared once per scheme, and only outside the day-begin path.
    ''' </summary>
    Private vstrVchStr As String
    ''' <summary>
    ''' Holds the last non-zero branch total set while posting or finishing a scheme; paid interest
    ''' overrides provision when both are non-zero.
    ''' </summary>
    Private mvarBrSchemeTotal As Decimal

    Private Const vcGLPLIntPaid As Short = 1
    Private Const vcGLPLIntPayable As Short = 2
    Private Const vcGLPLTaxPayable As Short = 3

    ''' <summary>
    ''' When True, each branch gets its own working date, provision is posted without an old amount,
    ''' and voucher text is not printed.
    ''' </summary>
    Private vblnIsCalledFromDayBegin As Boolean

    Private vlngDailyScrollId As Integer
    Private vlngTDBatchNumber As Integer
    Private vnTotDistAmt As Decimal

    ''' <summary>
    ''' Previous provision for the current branch and scheme, passed to the non-day-begin provision
    ''' posting; reset to zero per branch.
    ''' </summary>
    Private vCurOldBrSchProvAmount As Decimal

    ''' <summary>
    ''' Chooses provision over application for accounts outside the day-begin path.
    ''' </summary>
    Private mvarIsForProvision As Boolean

    Private mvarIsForApplication As Boolean

    Private mvarIsForTDSProjection As Boolean

    ''' <summary>
    ''' When set, these three values hold a direct TDS rate and limit supplied by the caller.
    ''' </summary>
    Private mVarIsTDSRateDirect As Boolean

    Private mVarDirectTDSLimit As Decimal
    Private mVarDirectTDSRate As Decimal

    Public Property IsForProvision() As Boolean
        Get
            IsForProvision = mvarIsForProvision
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForProvision = Value
        End Set
    End Property

    Public Property IsForApplication() As Boolean
        Get
            IsForApplication = mvarIsForApplication
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForApplication = Value
        End Set
    End Property

    Public Property IsForTDSProjection() As Boolean
        Get
            IsForTDSProjection = mvarIsForTDSProjection
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForTDSProjection = Value
        End Set
    End Property

    Public Property WorkingDate() As Date
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Date)
            mvarWorkingDate = Value
        End Set
    End Property

    Public Property FromAcType() As Integer
        Get
            Return mvarFrAcType
        End Get
        Set(ByVal Value As Integer)
            mvarFrAcType = Value
        End Set
    End Property

    Public Property ToAcType() As Integer
        Get
            Return mvarToAcType
        End Get
        Set(ByVal Value As Integer)
            mvarToAcType = Value
        End Set
    End Property

    Public Property IntDate() As Date
        Get
            Return mvarIntDate
        End Get
        Set(ByVal Value As Date)
            mvarIntDate = Value
        End Set
    End Property

    Public Property PartyEffect() As Boolean
        Get
            Return mvarPartyEffect
        End Get
        Set(ByVal Value As Boolean)
            mvarPartyEffect = Value
        End Set
    End Property

    Public Property FromBranchCode() As Integer
        Get
            Return mvarFrBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarFrBranchCode = Value
        End Set
    End Property

    Public Property ToBranchCode() As Integer
        Get
            Return mvarToBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarToBranchCode = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Short
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property

    Private Property IsFloatingFD() As Byte
        Get
            Return mvarIsFloatingFD
        End Get
        Set(ByVal Value As Byte)
            mvarIsFloatingFD = Value
        End Set
    End Property

    Private mvarBlnIsForPreMatPay As Boolean
    Private mOldDepType As Integer

    Private vFlNo As Object

    'local variable(s) to hold property value(s)
    Private mvarFDIntFreq As Short
    Private mvarFromDatacenter As Boolean 'local copy
    Private mvarDailyDepPayment As Boolean 'local copy
    Private mvarIntcalcEndDate As Date 'local copy

    ''' <summary>
    ''' Passed to the account listing only when an explicit account range is given outside
    ''' day-begin.
    ''' </summary>
    Public Property FDIntFreq() As Short
        Get
            FDIntFreq = mvarFDIntFreq
        End Get
        Set(ByVal Value As Short)
            mvarFDIntFreq = Value
        End Set
    End Property
    Public Property IsTDSRateDirect() As Boolean
        Get
            Return mVarIsTDSRateDirect
        End Get
        Set(ByVal value As Boolean)
            mVarIsTDSRateDirect = value
        End Set
    End Property
    Public Property DirectTDSLimit() As Decimal
        Get
            Return mVarDirectTDSLimit
        End Get
        Set(ByVal Value As Decimal)
            mVarDirectTDSLimit = Value
        End Set
    End Property
    Public Property DirectTDSRate() As Decimal
        Get
            Return mVarDirectTDSRate
        End Get
        Set(ByVal Value As Decimal)
            mVarDirectTDSRate = Value
        End Set
    End Property
    Public Property FromDatacenter() As Boolean
        Get
            FromDatacenter = mvarFromDatacenter
        End Get
        Set(ByVal Value As Boolean)
            mvarFromDatacenter = Value
        End Set
    End Property
    Public Property DailyDepPayment() As Boolean
        Get
            DailyDepPayment = mvarDailyDepPayment
        End Get
        Set(ByVal Value As Boolean)
            mvarDailyDepPayment = Value
        End Set
    End Property

    Public Property IntcalcEndDate() As Date
        Get
            IntcalcEndDate = mvarIntcalcEndDate
        End Get
        Set(ByVal Value As Date)
            mvarIntcalcEndDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns True on completion; any exception is wrapped with this method's name and module and
    ''' rethrown. The optional flag switches to the day-begin rules for listing and dispatching
    ''' accounts.
    ''' </summary>
    Public Function CalculateInt(Optional ByRef IsCalledFromDayBeging As Boolean = False) As Boolean
        Dim AcData As DataTable
        Dim BrData As DataTable
        Dim objBusAC As bAccounts
        Dim objDataAcType As dAccountType
        Dim mCTable As DataTable
        Dim mCurrCode As String
        Dim mCurrency As String
        Dim vCode As Integer
        Dim vBrCode As Integer

        Try
            objBusAC = New bAccounts

            objDataAcType = New dAccountType
            mCTable = New DataTable
            AcData = New DataTable


            mCurrency = ""

            objBusAC = New bAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            objAcTypeBr = New bAccountTypeBr

            vCode = FromAcType

            vBrCode = FromBranchCode

            vCurBrProvision = 0

            Call PrintHeading()

            ' One row per account type and currency in the type range, so a type offered in two
            ' currencies is processed twice.
            mCTable = objDataAcType.GetCurrencyList(FromAcType, ToAcType)
            For Each mRow As DataRow In mCTable.Rows
                vCode = mRow.Item("code")
                ' A null currency code becomes an empty string before the account type record is
                ' looked up.
                mCurrCode = IIf(IsDBNull(mRow.Item("CurrencyCode")), "", mRow.Item("CurrencyCode"))
                If objAcType.GetRecord(vCode, mCurrCode) Then
                    ' And binds tighter than Or here, so only fixed schemes must also have the
                    ' term-deposit base type. For example, a recurring scheme qualifies whatever
                    ' its base type is, but a fixed scheme with another base type is skipped.
                    If (objAcType.BaseType = BaseTypeEnum.Term_Deposits And objAcType.SchemeNature = vcFixedDeposit) _
                    Or objAcType.SchemeNature = vcReccuring Or objAcType.SchemeNature = vcDailyDeposit _
                    Or objAcType.SchemeNature = vcCapitalNote Then

                        ' Must be set before the branch loop so every branch of this scheme sees
                        ' the same value.
                        mvarIsFloatingFD = objAcType.IsFloatingFD

                        ' Reuses vBrCode as the loop variable, so its earlier assignment is
                        ' replaced here.
                        For vBrCode = FromBranchCode To ToBranchCode

                            ' On the day-begin path each branch can have its own working date, so
                            ' it is fetched per branch.
                            If vblnIsCalledFromDayBegin Then
                                mvarWorkingDate = FetchWorkingDate(vBrCode)
                            End If

                            ' Loads branch-level settings for this type and currency; the return
                            ' value is not checked.
                            objAcTypeBr.GetRecord(CShort(vCode), vBrCode, mCurrCode, True)

                            ' Zeroing here keeps one branch's figures out of the next branch's
                            ' totals.
                            vCurDepProduct = 0
                            vCurIntDue = 0
                            vCurIntProv = 0
                            vCurIntOpen = 0
                            vCurOldBrSchProvAmount = 0
                            vCurBrProvision = 0

                            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
                            RaiseEvent PrintData("Branch : " & CStr(vBrCode) & "Ac Type :" & objAcType.AlphaCode)
                            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")

                            ' Paid interest and tax are also reset per branch; paid interest is
                            ' reset again after it is posted.
                            vCurBrPaidInt = 0
                            vCurBrTaxPaid = 0

                            ' Day-begin passes the account bounds straight through. Otherwise both
                            ' bounds at zero use the plain list, and any non-zero bound uses the
                            ' deposit list filtered by FDIntFreq.
                            If IsCalledFromDayBeging Then
                                BrData = objBusAC.GetListByAcType(vCode, vCode, vBrCode, vBrCode, mvarFromAc, mvarToAc, mCurrCode)
                            Else
                                If mvarFromAc = 0 And mvarToAc = 0 Then
                                    BrData = objBusAC.GetListByAcType(vCode, vCode, vBrCode, vBrCode, 0, 0, mCurrCode)
                                Else
                                    BrData = objBusAC.GetListByAcTypeFordeposit(vCode, vCode, vBrCode, vBrCode, mvarFromAc, mvarToAc, mCurrCode, mvarFDIntFreq, False)
                                End If

                            End If

                            ' Column 0 of each row is the account number, used for the progress
                            ' message, the range test and the per-account call.
                            For X As Integer = 0 To BrData.Rows.Count - 1

                                RaiseEvent InfoMsg(CType(BrData.Rows(X)(0), String))

                                ' OrElse skips the range comparison when the range is inactive.
                                ' With bounds 100 and 200, account 150 is processed and 250 is
                                ' skipped.
                                If Not mvarIsAcRangeActive OrElse (BrData.Rows(X)(0) >= mvarFromAc And BrData.Rows(X)(0) <= mvarToAc) Then

                                    ' Cumulative schemes always apply interest on day-begin;
                                    ' otherwise IsForProvision chooses between provision and
                                    ' application.
                                    If objAcType.CummulativeNoncummulative = vcCumDeposit Then
                                        If Not IsCalledFromDayBeging Then
                                            If IsForProvision Then
                                                CalcProvForAc(CDbl(BrData.Rows(X)(0)))
                                            Else
                                                ApplyIntForAc(CDbl(BrData.Rows(X)(0)))
                                            End If
                                        Else
                                            ApplyIntForAc(CDbl(BrData.Rows(X)(0)))
                                        End If

                                    ElseIf objAcType.CummulativeNoncummulative = vcNonCumDeposit Then
                                        ' Non-cumulative schemes always get provision on
                                        ' day-begin; otherwise IsForProvision decides, as for
                                        ' cumulative schemes.
                                        If IsCalledFromDayBeging Then
                                            CalcProvForAc(CDbl(BrData.Rows(X)(0)))
                                        ElseIf Not IsCalledFromDayBeging Then

                                            If IsForProvision Then
                                                CalcProvForAc(CDbl(BrData.Rows(X)(0)))
                                            Else
                                                ApplyIntForAc(CDbl(BrData.Rows(X)(0)))
                                            End If
                                        Else
                                            ApplyIntForAc(CDbl(BrData.Rows(X)(0)))
                                        End If
                                    End If

                                End If

                            Next X


                            ' Without PartyEffect nothing is posted for the branch; its totals are
                            ' simply reset when the next branch starts.
                            If PartyEffect Then
                                If vCurBrProvision <> 0 Then
                                    mvarBrSchemeTotal = vCurBrProvision
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0646"))
                                    ' The day-begin path posts the branch provision with no
                                    ' old provision amount. The other path posts it with the
                                    ' previous provision amount passed along.
                                    If vblnIsCalledFromDayBegin Then
                                        Call PostAcForProv(vCurBrProvision, vBrCode, False, 0)
                                    Else
                                        Call PostAcForProv(vCurBrProvision, vBrCode, True, vCurOldBrSchProvAmount)
                                    End If
                                End If

                                ' Posts the branch's paid interest under the interest-paid code,
                                ' then zeroes it so the scheme-level check after the loop does not
                                ' reuse it.
                                If vCurBrPaidInt <> 0 Then
                                    mvarBrSchemeTotal = vCurBrPaidInt
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0647"))
                                    PostForCummPaidApply(0, vCurBrPaidInt, vBrCode, 6, vcGLPLIntPaid, 0.0, Not vblnIsCalledFromDayBegin)
                                    vCurBrPaidInt = 0
                                End If

                            End If

                        Next vBrCode

                        ' Totals and separators are printed once per scheme, after all of its
                        ' branches.
                        RaiseEvent PrintData("==========================================================================================================================================")
                        Call PrintTotals()

                        RaiseEvent PrintData("==========================================================================================================================================")

                        ' Voucher text is emptied after printing so the next scheme starts with a
                        ' fresh string.
                        If Not vblnIsCalledFromDayBegin Then
                            RaiseEvent PrintData(vstrVchStr & "")
                            vstrVchStr = ""
                        Else
                        End If

                        ' These checks see only the last branch's values, because the totals are
                        ' reset per branch.
                        If vCurBrProvision <> 0 Then
                            mvarBrSchemeTotal = vCurBrProvision
                        End If

                        If vCurBrPaidInt <> 0 Then
                            mvarBrSchemeTotal = vCurBrPaidInt
                        End If

                    End If
                End If
            Next

            ' objAcType holds the last record fetched, so the final message is skipped when the
            ' day-begin run ended on a daily-deposit type.
            If IsCalledFromDayBeging And objAcType.SchemeNature = vcDailyDeposit Then
                Return True
            End If

            RaiseEvent InfoMsg(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0648"))

            Return True
        Catch ex As Exception
            ' Wraps the exception with the method and module names before rethrowing it to the
            ' caller.
            Throw LANVOVEXError(ex, "CalculateInt", g_modName)
        End Try
    End Function
End Class
