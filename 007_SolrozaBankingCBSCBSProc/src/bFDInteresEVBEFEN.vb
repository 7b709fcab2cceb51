' Runs deposit interest processing over a range of account types and branches: for each account
' type and currency from GetCurrencyList that is a deposit scheme of an accepted nature, it walks
' every branch in the range, lists that branch's accounts and sends each one to ApplyIntForAc or
' CalcProvForAc. Callers set the range, mode and date properties before calling CalculateInt,
' because the method reads only those fields. Per-branch totals are zeroed before a branch's
' accounts run and read afterwards, to post provision and paid interest when PartyEffect is on.
' Progress, totals and voucher text go out through the InfoMsg and PrintData events.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon




    ''' <summary>
    ''' Lower bound of the account-type range given to GetCurrencyList; the type actually processed
    ''' comes from each returned row.
    ''' </summary>
    Private mvarFrAcType As Integer
    Private mvarToAcType As Integer 'local copy
    ''' <summary>
    ''' Branch bounds are inclusive: the loop runs while the branch is at most ToBranchCode, so a
    ''' From above To processes no branch.
    ''' </summary>
    Private mvarFrBranchCode As Integer 'local copy
    Private mvarToBranchCode As Integer 'local copy
    Private mvarIntDate As Date 'local copy
    Private mvarOperator As Short 'local copy
    ''' <summary>
    ''' Account-number bounds; outside day-begin, both zero selects GetListByAcType with 0 and 0,
    ''' and any other pair selects GetListByAcTypeFordeposit.
    ''' </summary>
    Public mvarFromAc As Double 'local copy
    Public mvarToAc As Double 'local copy
    Public mvarFromDeposit As Integer
    Public mvarToDeposit As Integer
    ''' <summary>
    ''' When False every listed row is processed; when True only rows whose first column lies within
    ''' mvarFromAc..mvarToAc inclusive, e.g. range 100 to 200 skips account 250, though InfoMsg
    ''' still reports it.
    ''' </summary>
    Public mvarIsAcRangeActive As Boolean
    ''' <summary>
    ''' Gates all branch-level posting; with it off, the branch totals are only printed.
    ''' </summary>
    Public mvarPartyEffect As Boolean
    Public mvarApplyInterest As Boolean
    Public mvarProvisionOnly As Boolean
    Public mvarWorkingDate As Date

    Private Const vcMonthly As Short = 1
    Private Const vcQuaterly As Short = 2
    Private Const vcHalfYear As Short = 3
    Private Const vcYearly As Short = 4

    Private Const vcApply As Short = 1
    Private Const vcProvision As Short = 2

    'FD Account type
    Private Const vcFixedDeposit As String = "F"
    ''' <summary>
    ''' Scheme natures accepted by the filter in CalculateInt: fixed, recurring, daily and capital
    ''' note; any other nature skips the account type.
    ''' </summary>
    Private Const vcReccuring As String = "R"
    Private Const vcDailyDeposit As String = "D"
    Private Const vcCapitalNote As String = "C"
    ' Deposit base type: 6, the value the older copy (bFDInterest_Old) passes in the same call.
    Private Const vcDeposit As Short = 6

    'CumNonCumOptions
    Private Const vcCumDeposit As Short = 1
    ''' <summary>
    ''' Together with vcCumDeposit, picks which per-account routine runs; a type matching neither
    ''' code has its accounts listed but not processed.
    ''' </summary>
    Private Const vcNonCumDeposit As Short = 2

    Private Const vcYes As Byte = 1
    ''' <summary>
    ''' Paid interest for the current branch; zeroed before the branch and again right after it is
    ''' posted.
    ''' </summary>
    Private vCurBrPaidInt As Decimal
    Private vCurBrTaxPaid As Decimal
    ''' <summary>
    ''' Provision for the current branch; zeroed before each branch and posted only when non-zero
    ''' and PartyEffect is set.
    ''' </summary>
    Private vCurBrProvision As Decimal
    Private vCurDepProduct As Decimal
    Private vCurIntDue As Decimal
    Private vCurIntProv As Decimal
    Private vCurIntOpen As Decimal
    Public mvarRecordCntr As Integer

    'To Check Floating FD
    Private mvarIsFloatingFD As Byte

    ''' <summary>
    ''' Voucher text printed and cleared after each branch unless the day-begin flag is set.
    ''' </summary>
    Private vstrVchStr As String

    ''' <summary>
    ''' Holds whichever branch total was set last, read around posting; paid interest overrides
    ''' provision when both are non-zero.
    ''' </summary>
    Private mvarBrSchemeTotal As Decimal

    Private Const vcGLPLIntPaid As Short = 1
    Private Const vcGLPLIntPayable As Short = 2
    Private Const vcGLPLTaxPayable As Short = 3
    ''' <summary>
    ''' A field separate from the CalculateInt parameter: it drives the per-branch working-date
    ''' refresh, the provision posting mode, the paid-interest posting flag and voucher printing.
    ''' </summary>
    Private vblnIsCalledFromDayBegin As Boolean


    Private vlngDailyScrollId As Integer
    Private vlngTDBatchNumber As Integer
    Private vnTotDistAmt As Decimal
    Private vCurVchAmt As Decimal
    Private vCurOldBrSchProvAmount As Decimal
    Private mvarIsForProvision As Boolean
    Private mvarIsForApplication As Boolean
    Private mvarIsForTDSProjection As Boolean
    Private mVarIsTDSRateDirect As Boolean
    Private mVarDirectTDSLimit As Decimal
    Private mVarDirectTDSRate As Decimal
    ''' <summary>
    ''' InfoMsg carries account numbers and resource messages; PrintData carries the report lines.
    ''' </summary>
    Public Event InfoMsg As InfoMsgEventHandler
    Public Event ApplProvAcAmount As ApplProvAcAmountEventHandler

    Public Event PrintData As PrintDataEventHandler

    Private mvarBlnIsForPreMatPay As Boolean
    Private mOldDepType As Integer
    Private vFlNo As Object
    Private mvarFDIntFreq As Short
    Private mvarFromDatacenter As Boolean
    Private mvarNodeid As Integer


    ''' <summary>
    ''' Outside day-begin runs, chooses CalcProvForAc when True and ApplyIntForAc when False, for
    ''' both cumulative and non-cumulative types.
    ''' </summary>
    Public Property IsForProvision() As Boolean
        Get
            IsForProvision = mvarIsForProvision
        End Get
        Set(ByVal value As Boolean)
            mvarIsForProvision = value
        End Set
    End Property

    Public Property IsForApplication() As Boolean
        Get
            IsForApplication = mvarIsForApplication
        End Get
        Set(ByVal value As Boolean)
            mvarIsForApplication = value
        End Set
    End Property

    Public Property IsForTDSProjection() As Boolean
        Get
            IsForTDSProjection = mvarIsForTDSProjection
        End Get
        Set(ByVal value As Boolean)
            mvarIsForTDSProjection = value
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
            FromAcType = mvarFrAcType
        End Get
        Set(ByVal Value As Integer)
            mvarFrAcType = Value
        End Set
    End Property


    Public Property ToAcType() As Integer
        Get
            ToAcType = mvarToAcType
        End Get
        Set(ByVal Value As Integer)
            mvarToAcType = Value
        End Set
    End Property

    Public Property IntDate() As Date
        Get
            IntDate = mvarIntDate
        End Get
        Set(ByVal Value As Date)
            mvarIntDate = Value
        End Set
    End Property

    Public Property PartyEffect() As Boolean
        Get
            PartyEffect = mvarPartyEffect
        End Get
        Set(ByVal Value As Boolean)
            mvarPartyEffect = Value
        End Set
    End Property

    Public Property FromBranchCode() As Integer
        Get
            FromBranchCode = mvarFrBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarFrBranchCode = Value
        End Set
    End Property

    Public Property ToBranchCode() As Integer
        Get
            ToBranchCode = mvarToBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarToBranchCode = Value
        End Set
    End Property


    Public Property Operator_Renamed() As Short
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property


    ''' <summary>
    ''' Refreshed from the account-type record for each qualifying currency row before its branches
    ''' are processed.
    ''' </summary>
    Private Property IsFloatingFD() As Byte
        Get
            IsFloatingFD = mvarIsFloatingFD
        End Get
        Set(ByVal Value As Byte)
            mvarIsFloatingFD = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed only to GetListByAcTypeFordeposit, so it affects listing only when an account range
    ''' is given outside day-begin.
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
            IsTDSRateDirect = mVarIsTDSRateDirect
        End Get
        Set(ByVal Value As Boolean)
            mVarIsTDSRateDirect = Value
        End Set
    End Property

    Public Property DirectTDSLimit() As Decimal
        Get
            DirectTDSLimit = mVarDirectTDSLimit
        End Get
        Set(ByVal Value As Decimal)
            mVarDirectTDSLimit = Value
        End Set
    End Property

    Public Property DirectTDSRate() As Decimal
        Get
            DirectTDSRate = mVarDirectTDSRate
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

    Public Property Nodeid() As Integer
        Get
            Nodeid = mvarNodeid
        End Get
        Set(ByVal Value As Integer)
            mvarNodeid = Value
        End Set
    End Property

    'Validates data for application processing & then posts voucher
    Public Function CalculateInt(Optional ByRef IsCalledFromDayBeging As Boolean = False) As Boolean



        ' Row index into the current branch's account list.
        Dim dFlNo As Integer
        Dim rsCurrency As DataTable

        Dim objAccounts As bAccounts
        Dim objAcType_Comm As dAccountType
        Dim rsAcTypeMst As DataTable

        Dim lstrCurrency As String
        Dim lintFrActype As Integer
        Dim lintFrBranch As Integer


        Try


            objAccounts = New bAccounts

            objAcType_Comm = New dAccountType
            rsAcTypeMst = New DataTable

            rsCurrency = New DataTable

            lstrCurrency = ""

            objAccounts = New bAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            objAcTypeBr = New bAccountTypeBr
            lintFrActype = FromAcType
            lintFrBranch = FromBranchCode

            vCurBrProvision = 0

            ' Heading is printed once, before any branch section.
            PrintHeading()

            ' Each row gives an account-type code and its currency; the same type can recur for
            ' several currencies.
            rsCurrency = objAcType_Comm.GetCurrencyList(FromAcType, ToAcType)

            With rsCurrency
                For Each lRowCurr As DataRow In .Rows
                    ' Overwrites the type taken from FromAcType, so every later call uses the
                    ' row's own type code.
                    lintFrActype = lRowCurr.Item("code") ''Changed as per group
                    ' A null currency becomes an empty string, which is then passed to every
                    ' lookup for this row.
                    lstrCurrency = IIf(IsDBNull(lRowCurr.Item("CurrencyCode")), "", lRowCurr.Item("CurrencyCode"))
                    ' GetRecord must succeed, the base type must be vcDeposit and the nature one
                    ' of the four codes; otherwise the row is skipped without any message.
                    If objAcType.GetRecord(lintFrActype, lstrCurrency) AndAlso objAcType.BaseType = vcDeposit AndAlso (objAcType.SchemeNature = vcFixedDeposit Or objAcType.SchemeNature = vcReccuring Or objAcType.SchemeNature = vcDailyDeposit Or objAcType.SchemeNature = vcCapitalNote) Then
                        IsFloatingFD = objAcType.IsFloatingFD
                        ' Reset per currency row so each qualifying type walks the full branch
                        ' range again.
                        lintFrBranch = FromBranchCode
                        While lintFrBranch <= ToBranchCode

                            If vblnIsCalledFromDayBegin Then
                                ' Each branch may have its own working date, so it is fetched
                                ' again per branch when the day-begin flag is set.
                                WorkingDate = FetchWorkingDate(lintFrBranch)
                            End If


                            ' Its Boolean result is not checked; processing goes on for the branch
                            ' either way.
                            objAcTypeBr.GetRecord(CShort(lintFrActype), lintFrBranch, lstrCurrency, True)

                            ' Branch accumulators are cleared here so no amount carries over from
                            ' the previous branch or type.
                            vCurDepProduct = 0
                            vCurIntDue = 0
                            vCurIntProv = 0
                            vCurIntOpen = 0
                            vCurOldBrSchProvAmount = 0
                            vCurBrProvision = 0
                            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
                            RaiseEvent PrintData("Branch : " & lintFrBranch & "Ac Type :" & objAcType.AlphaCode)
                            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
                            vCurBrPaidInt = 0
                            vCurBrTaxPaid = 0
                            Dim dsResults As DataTable


                            ' In day-begin mode the account bounds are passed through unchanged,
                            ' even when both are zero.
                            If IsCalledFromDayBeging = True Then
                                dsResults = objAccounts.GetListByAcType(lintFrActype, lintFrActype, lintFrBranch, lintFrBranch, _
                                                                        mvarFromAc, mvarToAc, lstrCurrency)
                            Else
                                If mvarFromAc = 0 And mvarToAc = 0 Then
                                    dsResults = objAccounts.GetListByAcType(lintFrActype, lintFrActype, lintFrBranch, lintFrBranch, 0, 0, lstrCurrency)


                                Else
                                    dsResults = objAccounts.GetListByAcTypeFordeposit(lintFrActype, lintFrActype, lintFrBranch, lintFrBranch, _
                                                                        mvarFromAc, mvarToAc, lstrCurrency, mvarFDIntFreq, False)
                                End If

                            End If

                            ' Column 0 of each row is the account number that the per-account
                            ' routines and the range filter use.
                            For dFlNo = 0 To dsResults.Rows.Count - 1
                                RaiseEvent InfoMsg(dsResults.Rows(dFlNo)(0))
                                If mvarIsAcRangeActive = False OrElse (dsResults.Rows(dFlNo)(0) >= mvarFromAc And dsResults.Rows(dFlNo)(0) <= mvarToAc) Then
                                    ' Dispatch: cumulative types apply interest in day-begin mode;
                                    ' non-cumulative types calculate provision there; outside
                                    ' day-begin IsForProvision decides for both. E.g.
                                    ' non-cumulative with IsForProvision False applies interest.
                                    If objAcType.CummulativeNoncummulative = vcCumDeposit Then  'Cummulative Deposit Type
                                        If Not IsCalledFromDayBeging Then
                                            If IsForProvision Then
                                                Call CalcProvForAc(dsResults.Rows(dFlNo)(0))
                                            Else
                                                Call ApplyIntForAc(dsResults.Rows(dFlNo)(0))
                                            End If
                                        Else
                                            Call ApplyIntForAc(dsResults.Rows(dFlNo)(0))
                                        End If

                                    ElseIf objAcType.CummulativeNoncummulative = vcNonCumDeposit Then  'Non Cummulative Deposit Type
                                        If IsCalledFromDayBeging Then
                                            Call CalcProvForAc(dsResults.Rows(dFlNo)(0))
                                        Else
                                            If Not IsCalledFromDayBeging Then
                                                If IsForProvision Then
                                                    Call CalcProvForAc(dsResults.Rows(dFlNo)(0))
                                                Else
                                                    Call ApplyIntForAc(dsResults.Rows(dFlNo)(0))
                                                End If
                                            Else
                                                Call ApplyIntForAc(dsResults.Rows(dFlNo)(0))
                                            End If

                                        End If

                                    End If

                                End If


                            Next

                            If PartyEffect Then

                                ' Provision posts only when the branch produced a non-zero amount,
                                ' after its whole account list is done.
                                If vCurBrProvision <> 0 Then
                                    mvarBrSchemeTotal = vCurBrProvision
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0646"))

                                    If vblnIsCalledFromDayBegin Then
                                        'Here we are sending 0 for vCurOldBrSchProvAmount as we are going back date
                                        'As a result of reversal all provision account entries will be automatically deleted

                                        PostAcForProv(vCurBrProvision, lintFrBranch, False, 0)
                                    Else
                                        ' Outside day-begin the old branch provision amount goes
                                        ' with the new one and the True flag.
                                        PostAcForProv(vCurBrProvision, lintFrBranch, True, vCurOldBrSchProvAmount)
                                    End If

                                End If

                                If vCurBrPaidInt <> 0 Then
                                    mvarBrSchemeTotal = vCurBrPaidInt
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0647"))
                                    ' Posts the branch's paid interest under the deposit base
                                    ' type; the last argument is True only outside day-begin.
                                    PostForCummPaidApply(0, vCurBrPaidInt, lintFrBranch, vcDeposit, 1, 0.0!, Not vblnIsCalledFromDayBegin)
                                    ' After this zeroing, the check further down finds a non-zero
                                    ' amount only when PartyEffect is off.
                                    vCurBrPaidInt = 0
                                End If

                            End If

                            ' The branch number is advanced before the totals are printed, so the
                            ' totals block follows the branch header already printed.
                            lintFrBranch = lintFrBranch + 1
                            RaiseEvent PrintData("==========================================================================================================================================")

                            PrintTotals()

                            RaiseEvent PrintData("==========================================================================================================================================")


                            If Not vblnIsCalledFromDayBegin Then
                                RaiseEvent PrintData(vstrVchStr)
                                vstrVchStr = ""
                            End If
                            ' Re-sets the scheme total after printing; when both totals are
                            ' non-zero, paid interest wins because it is assigned last.
                            If vCurBrProvision <> 0 Then
                                mvarBrSchemeTotal = vCurBrProvision
                            End If
                            If vCurBrPaidInt <> 0 Then
                                mvarBrSchemeTotal = vCurBrPaidInt
                            End If
                        End While
                    End If

                Next

                '*********************************************************
                If Not (IsCalledFromDayBeging = True And objAcType.SchemeNature = vcDailyDeposit) Then RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0648"))
                ' True is returned once every currency row has been handled, even when none
                ' qualified; the check just above reads the last record loaded into objAcType.
                Return True
            End With


        Catch ex As Exception

            ' Any failure is wrapped with the method and module names and rethrown, so the caller
            ' gets an exception rather than False.
            Throw LANVOVEXError(ex, "CalculateInt", g_modName)

        End Try

    End Function







End Class
