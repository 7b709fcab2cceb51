' Runs a batch interest pass over deposit accounts for a range of account types and branches,
' either applying interest, computing provisions or projecting TDS, depending on flags set before
' the call. CalculateInt walks every currency row returned for the account-type range and keeps
' only deposit schemes of fixed, recurring, daily or capital-note nature. For each such scheme it
' loops the branch range, zeroes the per-branch accumulators, fetches the accounts and hands each
' one to CalcProvForAc or ApplyIntForAc. After each branch's accounts, it posts the branch
' provision and paid-interest totals when PartyEffect is set. The range properties, IntDate and
' the mode flags must be set before CalculateInt is called, because it reads them without
' validation.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bFDInterest
	Inherits BusinessCommon

    ''' <summary>
    ''' Inclusive bounds for the scheme and branch ranges. The branch loop runs while the counter is
    ''' &lt;= mvarToBranchCode, so equal bounds process one branch and a To below From processes
    ''' none.
    ''' </summary>
    Dim mvarFrAcType As Int32
    Dim mvarToAcType As Int32
    Dim mvarFrBranchCode As Int32
    Dim mvarToBranchCode As Int32
    ''' <summary>
    ''' Interest date handed to the day-begin account query.
    ''' </summary>
    Dim mvarIntDate As Date
    Dim mvarOperator As Short

    ''' <summary>
    ''' Account-number range: when both are zero, every account of the scheme and branch is fetched;
    ''' otherwise they narrow the deposit queries and the per-row range check.
    ''' </summary>
    Public mvarFromAc As Double
    Public mvarToAc As Double
    Public mvarFromDeposit As Int32
    Public mvarToDeposit As Int32
    ''' <summary>
    ''' When False, every fetched row is processed; when True, only rows whose first column lies
    ''' between mvarFromAc and mvarToAc inclusive, e.g. From 100 and To 200 keeps account 150 and
    ''' skips 250.
    ''' </summary>
    Public mvarIsAcRangeActive As Boolean
    ''' <summary>
    ''' Backs PartyEffect; when False, CalculateInt computes per account but never posts branch
    ''' totals.
    ''' </summary>
    Public mvarPartyEffect As Boolean
    Public mvarApplyInterest As Boolean
    Public mvarProvisionOnly As Boolean
    ' Added During Month Day Begin Process
    Public mvarWorkingDate As Date
    '=====================================


    Private Const vcMonthly As Short = 1
    Private Const vcQuaterly As Short = 2
    Private Const vcHalfYear As Short = 3
    Private Const vcYearly As Short = 4
    ''' <summary>
    ''' vcApply is passed as the mode argument when branch paid interest is posted through
    ''' PostForCummPaidApplyNew.
    ''' </summary>
    Private Const vcApply As Short = 1
    Private Const vcProvision As Short = 2

    ''' <summary>
    ''' Scheme-nature codes; a scheme passes the filter only when its SchemeNature equals one of
    ''' these four, and vcDailyDeposit also controls the completion message on day-begin runs.
    ''' </summary>
    Private Const vcFixedDeposit As String = "F"
    Private Const vcReccuring As String = "R"
    Private Const vcDailyDeposit As String = "D"
    Private Const vcCapitalNote As String = "C"
    ''' <summary>
    ''' Values of CummulativeNoncummulative that pick the dispatch branch; a scheme with any other
    ''' value has all its accounts skipped.
    ''' </summary>
    Private Const vcCumDeposit As Short = 1
    Private Const vcNonCumDeposit As Short = 2
    Private Const vcYes As Byte = 1

    ''' <summary>
    ''' Per-branch running totals, zeroed at the start of every branch; vCurBrProvision and
    ''' vCurBrPaidInt are read after the account loop to decide what is posted.
    ''' </summary>
    Private vCurBrPaidInt As Decimal
    Private vCurBrTaxPaid As Decimal
    Private vCurBrProvision As Decimal
    Private vCurDepProduct As Decimal
    Private vCurIntDue As Decimal
    Private vCurIntProv As Decimal
    Private vCurIntOpen As Decimal
    Public mvarRecordCntr As Int32
    Private mvarIsFloatingFD As Byte
    ''' <summary>
    ''' Voucher text printed through PrintData after each branch on non-day-begin runs and then
    ''' cleared, so each branch prints only its own vouchers.
    ''' </summary>
    Private vstrVchStr As String
    ''' <summary>
    ''' Branch total last posted: set to the provision total, then overwritten by the paid-interest
    ''' total, so when both are nonzero the paid-interest figure remains.
    ''' </summary>
    Dim mvarBrSchemeTotal As Decimal
    Private Const vcGLPLIntPaid As Short = 1
    Private Const vcGLPLIntPayable As Short = 2
    Private Const vcGLPLTaxPayable As Short = 3
    ''' <summary>
    ''' Separate from the IsCalledFromDayBeging parameter: this field decides per-branch
    ''' working-date fetching, the provision posting mode and voucher printing, while the parameter
    ''' decides the account query and dispatch.
    ''' </summary>
    Private vblnIsCalledFromDayBegin As Boolean
    Private vlngDailyScrollId As Int32
    Private vlngTDBatchNumber As Int32
    Private vnTotDistAmt As Decimal
    Private vCurVchAmt As Decimal
    Private vCurOldBrSchProvAmount As Decimal
    Private mvarIsForProvision As Boolean
    Public Property IsForProvision() As Boolean
        Get
            Return mvarIsForProvision
        End Get

        Set(ByVal Value As Boolean)
            mvarIsForProvision = Value
        End Set
    End Property
    Private mvarIsForApplication As Boolean
    Public Property IsForApplication() As Boolean
        Get
            Return mvarIsForApplication
        End Get

        Set(ByVal Value As Boolean)
            mvarIsForApplication = Value
        End Set
    End Property
    ' TDS calculation for projection while TD opening this flag has been added.
    Private mvarIsForTDSProjection As Boolean

    Public Property IsForTDSProjection() As Boolean
        Get
            Return mvarIsForTDSProjection
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForTDSProjection = Value
        End Set

    End Property
    Public Property WorkingDate() As Date
        Get
            Return mvarWorkingDate
        End Get

        Set(ByVal Value As Date)
            mvarWorkingDate = Value
        End Set
    End Property
    Public Property FromAcType() As Int32
        Get
            Return mvarFrAcType
        End Get

        Set(ByVal Value As Int32)
            mvarFrAcType = Value
        End Set
    End Property
    Public Property ToAcType() As Int32
        Get
            Return mvarToAcType
        End Get

        Set(ByVal Value As Int32)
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
    Public Property FromBranchCode() As Int32
        Get
            Return mvarFrBranchCode
        End Get

        Set(ByVal Value As Int32)
            mvarFrBranchCode = Value
        End Set
    End Property
    Public Property ToBranchCode() As Int32
        Get
            Return mvarToBranchCode
        End Get

        Set(ByVal Value As Int32)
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
    ''' <summary>
    ''' Copied from each qualifying scheme before its branches are processed.
    ''' </summary>
    Private Property IsFloatingFD() As Byte
        Get
            Return mvarIsFloatingFD
        End Get

        Set(ByVal Value As Byte)
            mvarIsFloatingFD = Value
        End Set
    End Property

    Private mvarBlnIsForPreMatPay As Boolean
    Private mOldDepType As Int32
    Private vFlNo As Object

    ''' <summary>
    ''' Interest frequency passed to the deposit account queries on non-day-begin runs with an
    ''' account range.
    ''' </summary>
    Private mvarFDIntFreq As String

    Public Property FDIntFreq() As String
        Get
            Return mvarFDIntFreq
        End Get

        Set(ByVal Value As String)
            mvarFDIntFreq = Value
        End Set
    End Property
    Private mVarIsTDSRateDirect As Boolean
    ''' <summary>
    ''' In TDS projection runs this flag is passed to the account query and also chooses the second
    ''' argument of ApplyIntForAc.
    ''' </summary>
    Public Property IsTDSRateDirect() As Boolean
        Get
            Return mVarIsTDSRateDirect
        End Get
        Set(ByVal Value As Boolean)
            mVarIsTDSRateDirect = Value
        End Set
    End Property
    Private mVarDirectTDSLimit As Decimal

    Public Property DirectTDSLimit() As Decimal
        Get
            Return mVarDirectTDSLimit
        End Get
        Set(ByVal Value As Decimal)
            mVarDirectTDSLimit = Value
        End Set
    End Property
    Private mVarDirectTDSRate As Decimal
    Public Property DirectTDSRate() As Decimal
        Get

            Return mVarDirectTDSRate

        End Get
        Set(ByVal Value As Decimal)
            mVarDirectTDSRate = Value
        End Set
    End Property
    Private mvarFromDatacenter As Boolean
    Public Property FromDatacenter() As Boolean
        Get
            Return mvarFromDatacenter
        End Get

        Set(ByVal Value As Boolean)
            mvarFromDatacenter = Value
        End Set
    End Property

    Private mvarDailyDepPayment As Boolean
    Public Property DailyDepPayment() As Boolean
        Get
            Return mvarDailyDepPayment
        End Get

        Set(ByVal Value As Boolean)
            mvarDailyDepPayment = Value
        End Set
    End Property
    Private mvarIntcalcEndDate As Date
    Public Property IntcalcEndDate() As Date
        Get
            Return mvarIntcalcEndDate
        End Get
        Set(ByVal Value As Date)
            mvarIntcalcEndDate = Value
        End Set
    End Property
    ''' <summary>
    ''' InfoMsg receives each account's first column as progress text plus resource messages;
    ''' PrintData receives separator lines and voucher text.
    ''' </summary>
    Public Event InfoMsg As InfoMsgEventHandler
    Public Event ApplProvAcAmount As ApplProvAcAmountEventHandler
    Public Event PrintData As PrintDataEventHandler
    Dim mBankingmethod As Short
    ''' <summary>
    ''' Passed to GetYearEndDate at the start of CalculateInt and then to the day-begin account
    ''' query.
    ''' </summary>
    Public dtMainYearEndDate As Date

    Public DoNotUpdateDepositMaster As Boolean
    Public mSchemeNature As String

    Private mvarNodeid As Int32
    Public Property Nodeid() As Int32
        Get
            Return mvarNodeid
        End Get
        Set(ByVal Value As Int32)
            mvarNodeid = Value
        End Set
    End Property

    Private vsCharges3 As Decimal
    Private vsInterest3 As Decimal
    Private vsPenal3 As Decimal
    Private vsPrincipal3 As Decimal
    Private vsReceivableNPAInt As Decimal

    ''' <summary>
    ''' Returns True after all schemes and branches are processed; any exception is wrapped by
    ''' LANVOVEXError with this method's name and rethrown, so callers never see False from here.
    ''' </summary>
    Public Function CalculateInt(Optional ByRef IsCalledFromDayBeging As Boolean = False) As Boolean
        Dim i As Int32
        Dim objBankParameters As dBankParameters
        Dim objDTran As dAccounts
        Dim rsRates As DataTable

        Dim rsCurAc As DataTable
        Dim objAcs As bAccounts
        Dim objAcTypeData As dAccountType
        Dim rsGetCurrencyList As DataTable
        Dim CurCode As String
        Dim tmpFrBrnch As Int32
        Dim TmpFrAcType As Int32
        Dim drCurr As DataRow
        Try
            objAcTypeData = New dAccountType
            rsGetCurrencyList = New DataTable
            rsRates = New DataTable
            CurCode = ""
            objAcs = New bAccounts
            ' Scheme, deposit and branch-scheme helpers are recreated on each call, so nothing
            ' read in an earlier call carries over.
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            objAcTypeBr = New bAccountTypeBr
            ' Both are overwritten inside the loops: the scheme code comes from each currency row
            ' and the branch counter restarts for each scheme.
            TmpFrAcType = FromAcType
            tmpFrBrnch = FromBranchCode
            vCurBrProvision = 0
            PrintHeading()
            ' Calculate Interest

            rsGetCurrencyList = objAcTypeData.GetCurrencyList(FromAcType, ToAcType)

            objBankParameters = New dBankParameters
            objBankParameters.GetYearEndDate(dtMainYearEndDate)


            ' Each row supplies a scheme code and currency; a DBNull currency is treated as an
            ' empty currency code.
            For Each drCurr In rsGetCurrencyList.Rows
                TmpFrAcType = CInt(drCurr.Item("code"))
                CurCode = IIf(IsDBNull(drCurr("CurrencyCode")), "", drCurr("CurrencyCode"))
                ' When the scheme record cannot be read for that code and currency, the row is
                ' skipped silently.
                If objAcType.GetRecord(TmpFrAcType, CurCode) Then
                    ' Only deposit base types of a fixed, recurring, daily or capital scheme are
                    ' processed.
                    If objAcType.BaseType = BaseTypeEnum.Deposit AndAlso (objAcType.SchemeNature = vcFixedDeposit Or objAcType.SchemeNature = vcReccuring Or objAcType.SchemeNature = vcDailyDeposit Or objAcType.SchemeNature = vcCapitalNote) Then
                        IsFloatingFD = objAcType.IsFloatingFD
                        ' Restarting at FromBranchCode makes every scheme cover the whole branch
                        ' range.
                        tmpFrBrnch = FromBranchCode
                        Do While tmpFrBrnch <= ToBranchCode

                            ' On day-begin runs each branch can carry its own working date, so it
                            ' is fetched per branch.
                            If vblnIsCalledFromDayBegin Then
                                WorkingDate = FetchWorkingDate(tmpFrBrnch)
                            End If
                            ' Loads the branch-level scheme settings; the return value is not
                            ' checked.
                            objAcTypeBr.GetRecord(CShort(TmpFrAcType), tmpFrBrnch, CurCode, False)
                            ' Totals are reset before fetching accounts, so a branch with no
                            ' accounts leaves them at zero and posts nothing.
                            vCurDepProduct = 0
                            vCurIntDue = 0
                            vCurIntProv = 0
                            vCurIntOpen = 0
                            vCurOldBrSchProvAmount = 0
                            vCurBrProvision = 0
                            vCurBrPaidInt = 0
                            vCurBrTaxPaid = 0

                            ' Day-begin runs use the dedicated query with IntDate and the year-end
                            ' date; otherwise a zero range fetches all accounts, TDS projection
                            ' forwards IsTDSRateDirect, and other runs pass False.
                            If IsCalledFromDayBeging Then
                                objDTran = New dAccounts
                                rsCurAc = objDTran.GetListByAcTypeFordepositFromDayBegin(TmpFrAcType, TmpFrAcType, tmpFrBrnch, tmpFrBrnch, mvarFromAc, mvarToAc, CurCode, Solroza.Banking.CBS.Enums.EnumClass.AccountStatusEnum.AccountClosed, IntDate, True, dtMainYearEndDate)

                            Else
                                If mvarFromAc = 0 And mvarToAc = 0 Then
                                    rsCurAc = objAcs.GetListByAcType(TmpFrAcType, TmpFrAcType, tmpFrBrnch, tmpFrBrnch, 0, 0, CurCode)
                                ElseIf IsForTDSProjection Then
                                    rsCurAc = objAcs.GetListByAcTypeFordeposit(TmpFrAcType, TmpFrAcType, tmpFrBrnch, tmpFrBrnch, mvarFromAc, mvarToAc, CurCode, mvarFDIntFreq, mVarIsTDSRateDirect)
                                Else
                                    rsCurAc = objAcs.GetListByAcTypeFordeposit(TmpFrAcType, TmpFrAcType, tmpFrBrnch, tmpFrBrnch, mvarFromAc, mvarToAc, CurCode, mvarFDIntFreq, False)

                                End If

                            End If
                            ' Rows are visited by index; the first column is the account number
                            ' used for filtering and dispatch.
                            For i = 0 To rsCurAc.Rows.Count - 1    'This For Loop has been added instead of While Loop against FD Interest Scheme in STAG.
                                RaiseEvent InfoMsg(CStr(rsCurAc.Rows(i).Item(0)))

                                ' Range check applied after the query, using the same inclusive
                                ' bounds.
                                If mvarIsAcRangeActive = False OrElse (rsCurAc.Rows(i).Item(0) >= CDbl(mvarFromAc) And rsCurAc.Rows(i).Item(0) <= CDbl(mvarToAc)) Then

                                    ' Cumulative schemes: outside day begin, provision runs call
                                    ' CalcProvForAc, TDS projection runs pass IsTDSRateDirect, and
                                    ' apply runs pass True with customer number, name and row;
                                    ' day-begin runs pass only the account and False.
                                    If objAcType.CummulativeNoncummulative = vcCumDeposit Then
                                        If IsCalledFromDayBeging = False Then


                                            If IsForProvision = True Then
                                                CalcProvForAc(rsCurAc.Rows(i).Item(0))
                                            Else
                                                If IsForTDSProjection = True Then
                                                    If mVarIsTDSRateDirect = True Then
                                                        ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                                    Else
                                                        ApplyIntForAc(rsCurAc.Rows(i).Item(0), False, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))

                                                    End If


                                                Else
                                                    ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                                End If


                                            End If
                                        Else
                                            ApplyIntForAc(rsCurAc.Rows(i).Item(0), False)

                                        End If
                                    ElseIf objAcType.CummulativeNoncummulative = vcNonCumDeposit Then

                                        ' Non-cumulative schemes on day begin always apply with
                                        ' True and the customer details; other runs follow the
                                        ' same provision, projection and apply split as cumulative
                                        ' schemes.
                                        If IsCalledFromDayBeging = True Then
                                            ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                        ElseIf IsCalledFromDayBeging = False Then
                                            If IsForProvision = True Then
                                                CalcProvForAc(rsCurAc.Rows(i).Item(0))
                                            Else
                                                If IsForTDSProjection = True Then
                                                    If mVarIsTDSRateDirect = True Then
                                                        ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                                    Else
                                                        ApplyIntForAc(rsCurAc.Rows(i).Item(0), False, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))

                                                    End If

                                                Else
                                                    ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                                End If

                                            End If
                                        Else
                                            ApplyIntForAc(rsCurAc.Rows(i).Item(0), True, rsCurAc.Rows(i).Item("customernumber"), rsCurAc.Rows(i).Item("name"), rsCurAc.Rows(i))
                                        End If
                                    End If
                                End If
                            Next i
                            ' Posting happens once per branch, after all its accounts, using the
                            ' accumulated totals.
                            If PartyEffect Then
                                ' Day-begin runs post provision with False and no old amount;
                                ' other runs pass True and the old branch-scheme provision total.
                                If vCurBrProvision <> 0 Then
                                    mvarBrSchemeTotal = vCurBrProvision
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0646"))
                                    If vblnIsCalledFromDayBegin Then
                                        PostAcForProv(vCurBrProvision, tmpFrBrnch, False, 0)
                                    Else
                                        PostAcForProv(vCurBrProvision, tmpFrBrnch, True, vCurOldBrSchProvAmount)

                                    End If
                                End If

                                ' Paid interest is posted with the fixed argument 6 and vcApply,
                                ' and with True only outside day begin; the total is then zeroed.
                                If vCurBrPaidInt <> 0 Then
                                    mvarBrSchemeTotal = vCurBrPaidInt
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0647"))
                                    PostForCummPaidApplyNew(0, vCurBrPaidInt, tmpFrBrnch, 6, vcApply, 0, Not vblnIsCalledFromDayBegin, CurCode)
                                    vCurBrPaidInt = 0
                                End If
                            End If

                            ' The counter advances before the separators and vouchers are printed;
                            ' those still belong to the branch just finished.
                            tmpFrBrnch = tmpFrBrnch + 1
                            RaiseEvent PrintData("==========================================================================================================================================")
                            RaiseEvent PrintData("==========================================================================================================================================")
                            If vblnIsCalledFromDayBegin = False Then
                                RaiseEvent PrintData(vstrVchStr)
                                vstrVchStr = ""
                            End If
                            ' With PartyEffect on, vCurBrPaidInt is already zero here, so only the
                            ' provision total can reset mvarBrSchemeTotal; with it off, e.g.
                            ' provision 500 and paid 300, the value ends at 300.
                            If vCurBrProvision <> 0 Then
                                mvarBrSchemeTotal = vCurBrProvision
                            End If
                            If vCurBrPaidInt <> 0 Then
                                mvarBrSchemeTotal = vCurBrPaidInt
                            End If

                        Loop
                    End If

                End If
            Next

            ' objAcType still holds the last scheme read in the loop, so only that scheme's nature
            ' decides whether the completion message is skipped.
            If Not (IsCalledFromDayBeging And objAcType.SchemeNature = vcDailyDeposit) Then RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0648"))
            ' Reached only when no exception occurred in any scheme or branch.
            Return True

        Catch Ex As Exception
            ' g_modName adds the module name to the wrapped error.
            Throw LANVOVEXError(Ex, "CalculateInt", g_modName)
        End Try

    End Function


End Class
