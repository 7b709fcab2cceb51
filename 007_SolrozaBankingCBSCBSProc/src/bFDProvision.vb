' Runs a batch for fixed-deposit schemes that applies interest to cumulative deposits and books
' provisions for non-cumulative ones, then posts the ledger entries. The caller sets the type
' range, branch range, IntDate, WorkingDate, Operator_Renamed and PartyEffect, then calls
' CalculateInt. CalculateInt walks each account type and currency, each branch and each account.
' It sends each deposit account to ApplyIntForAc or CalcProvForAc by its interest indicator. Both
' add into the per-branch fields vCurBrIntAmt, vCurBrTaxTotal and vCurBrIntProv, which
' CalculateInt posts through PostProvEntry and PostBankAggEntries before it moves to the next
' branch. The posting methods take GL account numbers from the shared objAcType field, so
' whichever account type was loaded into it last decides where branch entries go.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bFDProvision

    Inherits BusinessCommon

    ''' <summary>
    ''' Module name that every method's error handler passes to LANVOVEXError together with the
    ''' method name, so a wrapped exception records where it was raised.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDProvision"

    ''' <summary>
    ''' Lower end of the account type range; CalculateInt passes it and ToAcType to GetCurrencyList,
    ''' which yields one row per type and currency pair to process.
    ''' </summary>
    Private mvarFrAcType As Integer

    Private mvarToAcType As Integer

    ''' <summary>
    ''' Inclusive branch range; CalculateInt visits every code from FromBranchCode up to
    ''' ToBranchCode one at a time, so a To value below From processes no branch.
    ''' </summary>
    Private mvarFrBranchCode As Integer
    Private mvarToBranchCode As Integer
    ''' <summary>
    ''' As-of date of the run, converted with CDate wherever it is used. Deposits maturing before it
    ''' are skipped, a provision run stamps it as the new ProvisionDate, interest is applied up to
    ''' it, and it dates the aggregate TDS entry.
    ''' </summary>
    Private mvarIntDate As Object
    ''' <summary>
    ''' When False, deposit records are not updated and no per-account entries are posted. Branch
    ''' totals still accumulate, and CalculateInt still posts the branch-level entries.
    ''' </summary>
    Private mvarPartyEffect As Boolean
    ''' <summary>
    ''' Stored as Short although the property is Integer; the setter narrows the value, so an
    ''' operator id outside the Short range raises an overflow error.
    ''' </summary>
    Private mvarOperator As Short
    Dim objAcMaster As New bAccountMaster

    ''' <summary>
    ''' Current deposit record. CalculateInt, CalcProvForAc and ApplyIntForAc each replace it with a
    ''' new instance, and UpdateDepositMst writes into whichever record it holds at the time of the
    ''' call.
    ''' </summary>
    Dim objDeposit As New bDepositMaster

    ''' <summary>
    ''' Account type shared with the posting methods, which read GL account numbers from it.
    ''' CalculateInt and CalcProvForAc load into this field; ApplyIntForAc loads a local instance
    ''' and leaves the field alone.
    ''' </summary>
    Dim objAcType As New bAccountType

    ''' <summary>
    ''' Codes compared with the deposit's InterestFrequency. They set the minimum gap before
    ''' interest is applied (30, 90, 180 or 365 days) and the number of months added for the next
    ''' provision due date (1, 3, 6 or 12).
    ''' </summary>
    Const vcMonthly As Short = 1
    Const vcQuaterly As Short = 2
    Const vcHalfYear As Short = 3
    Const vcYearly As Short = 4

    ''' <summary>
    ''' Selector for UpdateDepositMst: vcApply writes interest-paid fields and vcProvision writes
    ''' provision fields.
    ''' </summary>
    Const vcApply As Short = 1
    Const vcProvision As Short = 2

    ''' <summary>
    ''' SchemeNature value that marks a fixed-deposit type; only types with this value are processed
    ''' or provisioned.
    ''' </summary>
    Const vcFixedDeposit As String = "F" ' F.D

    ''' <summary>
    ''' InterestIndicator values: cumulative deposits get interest applied, non-cumulative ones get
    ''' a provision, and CalculateInt ignores any other value.
    ''' </summary>
    Const vcCumDeposit As Short = 1
    Const vcNonCumDeposit As Short = 2

    Const vcYes As Byte = 1

    Const vcYesFlag As Short = 1

    ''' <summary>
    ''' Per-branch accumulators. CalculateInt zeroes them before each branch, ApplyIntForAc and
    ''' CalcProvForAc add to them, and the branch entries are posted from them.
    ''' </summary>
    Dim vCurBrTaxTotal As Decimal
    Dim vCurBrIntAmt As Decimal
    Dim vCurBrIntProv As Decimal

    ''' <summary>
    ''' Transaction date for every posted entry except the aggregate TDS entry in
    ''' PostBankAggEntries, which uses IntDate.
    ''' </summary>
    Public WorkingDate As Object

    Public Event InfoMsg(ByVal pMsg As String)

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

    Public Property IntDate() As Object
        Get
            IntDate = mvarIntDate
        End Get
        Set(ByVal Value As Object)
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

    ''' <summary>
    ''' This value becomes both OperatorID and Supervisor on every transaction the class posts.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Entry point of the batch. It needs every property plus WorkingDate set beforehand. It
    ''' returns no value and reports failures only by throwing the wrapped exception.
    ''' </summary>
    Public Function CalculateInt() As Boolean

        Try
            Dim i As Integer
            Dim objAccounts As New bAccounts
            Dim dtCurrList As DataTable
            Dim dtList As DataTable
            Dim objAcTypeDB As New dAccountType
            Dim lCrncy As String = ""
            objAccounts = New bAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            Dim fCode As Integer
            Dim currBranchCode As Integer

            fCode = FromAcType
            currBranchCode = FromBranchCode
            ' Each returned row carries an account type "code" and its "currencycode". A type with
            ' several currencies is therefore processed once per currency, with its own branch
            ' pass.
            dtCurrList = objAcTypeDB.GetCurrencyList(CShort(FromAcType), CShort(ToAcType))
            For Each lRow As DataRow In dtCurrList.Rows
                ' fCode is taken from the row, so the starting value copied from FromAcType is
                ' only a default.
                fCode = lRow("code")
                ' A null currency becomes an empty string, which is passed unchanged to the type
                ' lookup and the account list.
                lCrncy = IIf(IsDBNull(lRow("currencycode")), "", lRow("currencycode"))
                If objAcType.GetRecord(CShort(fCode), lCrncy) = False Then
                    Continue For
                End If

                ' GetRecord loads the field objAcType here. Its SchemeNature filters the type, and
                ' its GL accounts are what the branch postings use unless CalcProvForAc reloads
                ' the field.
                If objAcType.SchemeNature = vcFixedDeposit Then
                    ' Resets the branch counter for every type and currency row; without this the
                    ' second row would start where the first one ended and skip every branch.
                    currBranchCode = FromBranchCode
                    While currBranchCode <= ToBranchCode
                        ' Zeroes the totals so one branch's amounts are not carried into the next
                        ' branch's postings.
                        vCurBrTaxTotal = 0
                        vCurBrIntAmt = 0
                        vCurBrIntProv = 0
                        ' Passing the same code as both ends of each range restricts the list to
                        ' this one account type and this one branch in the current currency.
                        dtList = objAccounts.GetListByAcType(fCode, fCode, currBranchCode, currBranchCode, 0, 0, lCrncy)
                        For Each Row As DataRow In dtList.Rows
                            ' Accounts whose deposit record is not found are skipped. The record
                            ' that is found supplies the InterestIndicator that picks the path
                            ' below.
                            If Not objDeposit.GetRecord(CDbl(Row("acno")), 1) Then
                                Continue For
                            End If
                            If objDeposit.InterestIndicator = vcCumDeposit Then
                                ApplyIntForAc(Row("acno"), currBranchCode)
                            ElseIf objDeposit.InterestIndicator = vcNonCumDeposit Then
                                CalcProvForAc(Row("acno"))
                            End If
                        Next
                        ' Both postings run once per branch even when no account added anything.
                        ' PostProvEntry posts whatever total it gets, zero included, while
                        ' PostBankAggEntries skips a zero amount.
                        PostProvEntry(vCurBrIntProv, currBranchCode)
                        PostBankAggEntries(vCurBrIntAmt, vCurBrTaxTotal, currBranchCode)
                        currBranchCode = currBranchCode + 1
                    End While
                End If
            Next

        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "CalculateInt", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Provisions interest for each live deposit of one non-cumulative account from its last
    ''' provision date to its provision due date, and adds the amounts to vCurBrIntProv. It returns
    ''' Nothing; its effect lies in the branch total and, with PartyEffect, the saved deposit
    ''' records.
    ''' </summary>
    Public Function CalcProvForAc(ByVal pAcNo As Double)

        Try

            Dim objAccounts As New bAccounts
            objAccounts = New bAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            Dim dtDepDetl As DataTable

            Dim DepNo As Short
            Dim DepTotAmt As Decimal
            Dim DepDays As Short
            Dim DepMonths As Short
            Dim SDate As Object
            Dim depClosingDate As Date
            Dim IIc As Short


            ' The deposit list supplies the deposit numbers. The account record is loaded once
            ' because every deposit uses its AcType and CurrencyCode.
            dtDepDetl = objDeposit.GetList(pAcNo, False)
            objAccounts.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            For Each DepDetlRow As DataRow In dtDepDetl.Rows
                DepNo = DepDetlRow("DepositNumber")

                If objDeposit.GetRecord(pAcNo, DepNo, 0) Then
                    ' Strict comparison: a deposit maturing exactly on IntDate is still
                    ' provisioned, while one that matured the day before is skipped.
                    If CDate(objDeposit.MaturityDate) < CDate(IntDate) Then
                        Continue For
                    End If
                    ' Principal net of partial withdrawals, with a null withdrawal counted as
                    ' zero. For example, 50000 deposited with 10000 withdrawn gives 40000.
                    DepTotAmt = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                    With objDeposit
                        IIc = .InterestReference
                        ' The provision period starts where the last provision stopped.
                        SDate = objDeposit.ProvisionDate

                        If Not IsDBNull(objDeposit.InterestPaidDate) Or Not IsDate(objDeposit.InterestPaidDate) Then
                        ElseIf CDate(SDate) < CDate(objDeposit.InterestPaidDate) Then
                            SDate = CDate(objDeposit.InterestPaidDate)
                        End If

                        ' A deposit never provisioned has no usable ProvisionDate, so its period
                        ' starts on the deposit date.
                        If IsNothing(SDate) Or Not IsDate(SDate) Then
                            SDate = CDate(objDeposit.DepositDate)
                        End If

                        ' Only one of DepMonths and DepDays is filled, depending on PeriodMonth.
                        ' For example, a start of 1 Jan and a due date of 1 Apr give 3 months, or
                        ' 90 days in a non-leap year.
                        If objDeposit.PeriodMonth Then
                            DepMonths = DateDiff(DateInterval.Month, CDate(SDate), CDate(objDeposit.ProvisionDueDate))
                        Else
                            DepDays = CInt(DateDiff(DateInterval.Day, CDate(SDate), CDate(objDeposit.ProvisionDueDate)))
                        End If

                        ' The type comes from the account, not from CalculateInt's loop, and is
                        ' loaded into the field objAcType. Later branch postings therefore use the
                        ' GL accounts of this type.
                        If objAcType.GetRecord(objAccounts.AcType, objAccounts.CurrencyCode) Then
                            ' A type with no scheme nature stops processing of this account's
                            ' remaining deposits, not only the current one.
                            If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                Exit For
                            End If
                            If objAcType.SchemeNature = vcFixedDeposit Then
                                Dim TDNature As Short
                                TDNature = TDNatureEnum.Deposit

                                ' GetInterest's result replaces DepTotAmt, so from here on
                                ' DepTotAmt holds the interest and not the principal. The last
                                ' argument is True when InterestReference is 0.
                                DepTotAmt = objDeposit.GetInterest(TDNature, objAccounts.AcType, DepTotAmt, DepMonths, DepDays, CDate(SDate), CDate(objDeposit.ProvisionDueDate), _
                                objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, IIf(IIc = 0, True, False))

                                'Add current int to tot. provision for the current Fd ac(cumulative).
                                vCurBrIntProv = vCurBrIntProv + DepTotAmt

                                ' Upadate deposit master for Int provision and apply date
                                If PartyEffect Then
                                    ' Sets ProvisionDate to IntDate, moves ProvisionDueDate on by
                                    ' the deposit's frequency and stores the provision, then saves
                                    ' the record. The next run measures its period from IntDate.
                                    UpdateDepositMst(IntDate, _
                                                    DepTotAmt, vcProvision)
                                    objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            Else
                                Exit For
                            End If
                        End If

                    End With
                End If

            Next

            Return Nothing
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "CalcProvForAc", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Writes interest results into the deposit record currently held in objDeposit. It changes
    ''' only that object, so the caller must save it, as CalcProvForAc does with InsertUpdateRecord.
    ''' A selector other than vcApply or vcProvision changes nothing.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal PDate As Object, _
                                      ByVal pIntAmt As Decimal, ByVal pApplyOrProv As Byte, Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0) As Boolean

        Try
            'This function stores amount calculated as interest in the InterMast and 
            'DepDetl table.

            'Apply will be only when
            'Interest is actually apllied to the Ac not being reflected on daily balance on a
            'given Day.
            'And Provisione will be there when interst amt will reflect ny balance on given day rather
            'Than getting credited in the Ac.
            'Here We are accumulating that interest to one head .
            If pApplyOrProv = vcApply Then
                ' AccumulateInterest receives this call's amount by assignment.
                With objDeposit
                    .InterestPaidDate = CDate(PDate)
                    .InterestPaid = pIntAmt

                    .AccumulateInterest = pIntAmt
                    ' The tax fields change only when pIsTDSApply is True. FiscalAmount and
                    ' CummulativeTax grow by the interest, YearlyTax grows by the tax, and
                    ' TaxAmount is replaced by this call's tax.
                    If pIsTDSApply Then
                        .FiscalAmount = .FiscalAmount + pIntAmt
                        .TaxAmount = pTDSAmt
                        .CummulativeTax = .CummulativeTax + pIntAmt
                        .YearlyTax = .YearlyTax + pTDSAmt
                    End If

                End With
            ElseIf pApplyOrProv = vcProvision Then
                ' DateAdd keeps the result inside the target month, so a monthly provision on 31
                ' Jan gets a due date of 28 Feb (29 in a leap year). Frequency codes outside 1 to
                ' 4 leave ProvisionDueDate unchanged.
                With objDeposit
                    .ProvisionDate = CDate(PDate)
                    If .InterestFrequency = vcMonthly Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 1, CDate(PDate))
                    ElseIf .InterestFrequency = vcQuaterly Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 3, CDate(PDate))
                    ElseIf .InterestFrequency = vcHalfYear Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 6, CDate(PDate))
                    ElseIf .InterestFrequency = vcYearly Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 12, CDate(PDate))
                    End If

                    .InterestProvision = pIntAmt

                End With
            End If

        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "UpdateDepositMst", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the account's credit interest application date when it holds a non-null date, and
    ''' otherwise the account's opening date.
    ''' </summary>
    Private Function GetLastIntProvApplyDate(ByVal pAcNo As Integer) As Object

        Try
            Dim objAccounts As New bAccounts
            Dim lDate As Date
            objAccounts = New bAccounts
            objAccounts.GetRecord(pAcNo, Nothing, 0, 0, True, True)

            If IsDBNull(objAccounts.AccountMaster.CrInterestApplDate) Or Not IsDate(objAccounts.AccountMaster.CrInterestApplDate) Then
                GetLastIntProvApplyDate = CDate(objAccounts.OpeningDate)
            Else
                GetLastIntProvApplyDate = CDate(objAccounts.AccountMaster.CrInterestApplDate)
            End If

        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "GetLastIntProvApplyDate", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Sums FiscalAmount over the deposit records it reads for the account, and returns 0 when none
    ''' is read. ApplyIntForAc adds today's interest to this sum before the TDS limit test.
    ''' </summary>
    Private Function GetTotalIntAppliedInAcNo(ByVal pAcNo As Double) As Decimal
        Try
            Dim ArrDeposit As Object
            Dim ArrDepositDetl() As Object
            Dim i As Integer
            Dim objAcMaster As New bAccountMaster
            Dim tTotalInt As Decimal
            Dim lDepNo As Short
            Dim dtTable As DataTable
            Dim lTable As Object

            dtTable = New DataTable
            ' This local deposit object shadows the field, so the lookups here do not replace the
            ' deposit that ApplyIntForAc is currently processing through objDeposit.
            Dim objDeposit As New bDepositMaster
            dtTable = objDeposit.GetList(pAcNo, False)
            lTable = Split(dtTable.Rows.Count, "|")
            For i = 0 To UBound(lTable) - 1
                ArrDeposit = Split(lTable(i), "^")
                lDepNo = CShort(ArrDeposit(7))
                If objDeposit.GetRecord(pAcNo, lDepNo, 0) Then
                    tTotalInt = tTotalInt + objDeposit.FiscalAmount
                End If
            Next
            Return tTotalInt
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "GetTotalIntAppliedInAcNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Computes interest on an amount from ddat to mdat at a yearly percentage rate. It has three
    ''' paths: a recurring-installment path when iamt is positive, a simple or monthly-payout path
    ''' for indicator 2, and a compounding path otherwise. PrMon and prday give the term, Freq gives
    ''' the compounding frequency code (1 to 4), and the result is the interest only.
    ''' </summary>
    Public Function PeriodInterest(ByVal tamt As Decimal, ByVal PrMon As Short, ByVal prday As Short, _
                                  ByVal ddat As Date, ByVal mdat As Date, ByVal Rate_Renamed As Decimal, _
                                  ByVal IIc As Short, ByVal Freq As Short, ByVal IRef As Short, _
                                  ByVal iamt As Decimal) As Double
        Try
            Dim TerminalIntReturn As Object
            Dim fDays As Short
            Dim fTotDays As Integer
            Dim Period As Double

            Dim vNYrInt As Decimal
            Dim vNBalance As Decimal
            Dim L_Nper As Object
            Dim Ys As Decimal
            Dim Ic As Short
            Dim TerminalInt As Decimal
            Dim CPeriod As Single

            Dim TotInterest As Double
            Dim r As Double
            Dim tper As Short

            Dim lInstNewBalance As Decimal
            Dim meti_nper As Decimal
            Dim rNInt As Decimal
            Dim rNBalance As Decimal
            Dim nRate As Decimal
            Dim nInst As Short
            Dim lday As Short
            Dim lFreq As Short

            Dim ldDate As Date
            ldDate = ddat

            lFreq = Freq
            lday = 1

            ' Converts the frequency code to months per period: 1 stays 1, 2 gives 3, 3 gives 6
            ' and 4 gives 12. lFreq and lday both hold that figure.
            If Freq = 2 Then
                lFreq = 3
                lday = 3
            ElseIf Freq = 3 Then
                lFreq = 6
                lday = 6
            ElseIf Freq = 4 Then
                lFreq = 12
                lday = 12
            End If

            ' Installment path. The term is converted to 30-day months, and tamt is reused as the
            ' running balance, starting at zero.
            If iamt > 0 Then
                fTotDays = PrMon * 30 + prday
                tamt = 0
                nInst = CShort(fTotDays \ 30)
                ' Month-weighted installment sum for one period. For monthly payment of 1000 it is
                ' 1×2×1000/2 = 1000; for quarterly it is 3×4×1000/2 = 6000, which is 1000 held for
                ' 1+2+3 months.
                meti_nper = (lday * (lday + 1) * iamt) / 2

                ' For each whole period, adds interest on the running balance plus interest on the
                ' period's installments, then resets the balance to interest so far plus all
                ' installments paid. Example: 1000 monthly at 12% gives 10 after month one, with a
                ' balance of 1010, then 30.1 after month two.
                For L_Nper = lday To nInst Step lday
                    lInstNewBalance = lInstNewBalance + (tamt * Rate_Renamed * lday) / 1200 + (meti_nper * Rate_Renamed) / 1200
                    tamt = lInstNewBalance + (iamt * L_Nper)
                Next

                ' Months left over after the whole periods. For example, 210 days at quarterly
                ' frequency gives 7 months, of which 6 fall in two whole periods, so 1 month
                ' remains.
                nInst = CShort((fTotDays - (fTotDays \ 30 \ lday) * 30 * lday) / 30)

                ' The leftover months earn interest on the balance for each month plus the
                ' month-weighted sum of the new installments. This is added only when at least one
                ' month remains.
                TerminalIntReturn = (tamt * nInst) + (nInst * (nInst + 1) * iamt) / 2
                If nInst Then
                    lInstNewBalance = lInstNewBalance + TerminalIntReturn * Rate_Renamed / 1200

                End If
            Else

                ' Counts the whole periods between ddat and mdat and moves ldDate to the start of
                ' the unfinished one. Example: 1 Jan to 15 Aug quarterly stops at a count of 2
                ' with ldDate on 1 Jul, because 1 Oct is past mdat.
                If IIc = 1 Or PrMon <> 0 Then
                    While DateAdd(DateInterval.Month, CDec((meti_nper * lFreq) + lFreq), ddat) <= mdat
                        meti_nper = meti_nper + 1
                        ldDate = DateAdd(DateInterval.Month, CDec(meti_nper * lFreq), ddat)
                    End While
                End If

                ' Days in the unfinished period, 45 in the example above; a negative value is
                ' clamped to zero.
                fDays = DateDiff(DateInterval.Day, ldDate, CDate(mdat))

                If fDays < 0 Then fDays = 0

                ' Indicator 2 pays interest out instead of compounding it.
                If IIc = 2 Then
                    ' Monthly payout with interest reference 0. The principal is first adjusted by
                    ' a rate-based term, a year of quarterly compounding at LRate/400 per quarter
                    ' is applied, and the yearly gain is turned into a monthly figure with PPmt
                    ' over 12 months at the monthly rate. That figure is truncated to six decimals
                    ' and scaled by the months plus the days pro rata (prday×12/365 months).
                    If (Freq = 1 And IRef = 0) Then
                        Dim LRat As Double
                        Dim LRate As Double
                        LRat = (Rate_Renamed / 1200)
                        LRate = Rate_Renamed
                        lInstNewBalance = tamt + (LRate * ((LRate * 1.036) - LRate / 10)) / 3000 * tamt / 100
                        lInstNewBalance = lInstNewBalance * (1 + LRate / 400) ^ 4 - lInstNewBalance
                        lInstNewBalance = Int(PPmt(LRat, 1, 12, 0, -lInstNewBalance) * 1000000) / 1000000
                        lInstNewBalance = lInstNewBalance * PrMon + (lInstNewBalance * prday * 12) / 365
                    Else
                        ' Simple interest for months and days. For example, 100000 at 6% for 3
                        ' months and 10 days gives 1500 + 164.38 = 1664.38.
                        lInstNewBalance = (tamt * Rate_Renamed * (PrMon / 1200)) + (tamt * Rate_Renamed * (prday / (365 * 100)))
                    End If

                Else
                    ' Compounding path. The balance grows by rate×lFreq/1200 for each whole period
                    ' counted above. For example, 10000 at 8% quarterly over 2 periods gives
                    ' 10000×1.02² = 10404.
                    Period = lFreq / 1200
                    lInstNewBalance = tamt * (1 + Period * Rate_Renamed) ^ meti_nper

                    ' With no day part, fDays is reused to hold the leftover months of the term.
                    ' For example, PrMon 7 with 2 quarterly periods leaves 1 month, and
                    ' 10404×8×1/1200 = 69.36 is added to the 404 of compounded gain.
                    If prday = 0 Then
                        fDays = CShort((PrMon - (meti_nper * lFreq)))

                        If fDays < 0 Then fDays = 0
                        lInstNewBalance = lInstNewBalance * Rate_Renamed * fDays / 1200 + (lInstNewBalance - tamt)

                    Else
                        ' With a day part, the unfinished period is charged by the day count from
                        ' the date walk at rate/36500 per day on the compounded balance, and the
                        ' compounded gain is added to it.
                        lInstNewBalance = lInstNewBalance * Rate_Renamed * fDays / 36500 + (lInstNewBalance - tamt)
                    End If
                End If
            End If
            Return CDbl(lInstNewBalance)
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "PeriodInterest", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Applies interest to each live deposit of one cumulative account that has reached its
    ''' frequency gap. It works out TDS and adds the interest and tax to the branch totals. When
    ''' PartyEffect is True, it also updates the deposit in memory and posts the customer entries.
    ''' It returns Nothing.
    ''' </summary>
    Public Function ApplyIntForAc(ByVal pAcNo As Double, ByVal pBranchCode As Integer)

        Try
            Dim objAccounts As New bAccounts
            Dim objAcType As New bAccountType
            Dim dtList As New DataTable
            Dim SDate As Object = ""
            objAccounts = New bAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster

            Dim dtDepDetl As DataTable
            Dim DepNo As Short
            Dim DepTotAmt, DepTodayAmt As Decimal
            Dim TotFiscalAmt As Decimal
            Dim SDays As Short
            Dim SMonths As Short
            Dim ArrDeposit() As Object
            Dim ArrDepDetl() As Object
            Dim depClosingDate As Date
            Dim IIc As Short
            Dim FdMaturityDate As Date
            Dim TDSAmt As Decimal
            Dim TotalTDS As Decimal
            Dim CurTaxAmt As Decimal
            Dim TotAcCurTaxAmt As Decimal
            Dim TotCurTaxAmt As Decimal
            Dim UpdateVal As Integer
            Dim PaidMonths As Short
            Dim PaidDays As Short
            Dim IntRefFlag As Short
            Dim TDSApplyFlag As Boolean
            Dim TDSRate As Single
            Dim Percentile As Short
            Dim AcCumTotFiscalAmt As Decimal
            Dim NoOfDep As Integer
            Dim ii As Integer
            Dim lString As Object

            dtDepDetl = objDeposit.GetList(pAcNo, False)
            lString = Split(dtList.Rows.Count, "|")
            objAccounts.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            For Each DepDetlRow As DataRow In dtDepDetl.Rows
                DepNo = DepDetlRow("DepositNumber")
                If objDeposit.GetRecord(pAcNo, DepNo, 0) Then
                    'If deposit has matured then no need to calculate int.
                    If CDate(objDeposit.MaturityDate) < CDate(IntDate) Then
                        Continue For
                    End If
                    'Deposit total amt being calculated based on no of days. OR no of month ex 3, 6, 1 yr
                    'Day difference between depositamt and partwidrawal amount varriable.
                    DepTotAmt = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)

                    With objDeposit
                        If .InterestIndicator = vcCumDeposit Then

                            ' For cumulative deposits, interest already accumulated is added to
                            ' the principal, so it earns interest too. For example, 40000 plus
                            ' 1200 accumulated gives a base of 41200.
                            DepTotAmt = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                            DepTotAmt = DepTotAmt + .AccumulateInterest
                        ElseIf .InterestIndicator = vcNonCumDeposit Then


                        End If

                        IntRefFlag = 0
                        ' The interest-reference flag reaches GetInterest as True only for monthly
                        ' deposits with InterestReference 1.
                        If .InterestFrequency = vcMonthly AndAlso .InterestReference = 1 Then
                            IntRefFlag = vcYesFlag
                        End If

                        'Paid date stores the last date int paid
                        SDate = Nothing
                        ' Interest runs from the last paid date when one is recorded as a date;
                        ' otherwise it runs from the deposit date.
                        If Not IsDBNull(objDeposit.InterestPaidDate) And IsDate(objDeposit.InterestPaidDate) Then
                            SDate = CDate(objDeposit.InterestPaidDate)
                        End If

                        If IsNothing(SDate) Or Not IsDate(SDate) Then
                            SDate = CDate(objDeposit.DepositDate)
                        End If

                        ''BASED ON THE FREQUENCY OF INTEREST APPLICATION, DECIDES WHETHER THE CURRENT MONTH OR DAYS ARE ELIGIBLE FOR
                        ''THE APPLICATION OF INTEREST 
                        SDays = CShort(DateDiff(DateInterval.Day, CDate(SDate), CDate(IntDate)))
                        ' Skips deposits whose last payment is too recent for their frequency. In
                        ' a non-leap year, a quarterly deposit last paid on 1 Jan is skipped on 31
                        ' Mar (89 days) and processed on 1 Apr (90 days). Frequency codes outside
                        ' 1 to 4 have no gate.
                        With objDeposit
                            If .InterestFrequency = vcMonthly Then
                                If SDays < 30 Then
                                    Continue For
                                End If
                            ElseIf .InterestFrequency = vcQuaterly Then
                                If SDays < 90 Then
                                    Continue For
                                End If
                            ElseIf .InterestFrequency = vcHalfYear Then
                                If SDays < 180 Then
                                    Continue For
                                End If
                            ElseIf .InterestFrequency = vcYearly Then
                                If SDays < 365 Then
                                    Continue For
                                End If
                            End If
                        End With
                        ' The period is counted in months or in days according to PeriodMonth,
                        ' ending at IntDate rather than at a provision due date.
                        If objDeposit.PeriodMonth Then
                            PaidMonths = CShort(DateDiff(DateInterval.Month, CDate(SDate), CDate(IntDate)))
                        Else
                            PaidDays = CShort(DateDiff(DateInterval.Day, CDate(SDate), CDate(IntDate)))
                        End If
                        ' This loads the local objAcType declared in this method, so the field
                        ' used by the branch postings keeps the type loaded by CalculateInt or
                        ' CalcProvForAc.
                        If objAcType.GetRecord(objAccounts.AcType, objAccounts.CurrencyCode) Then
                            If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                Exit For
                            End If
                            If objAcType.SchemeNature = vcFixedDeposit Then
                                Dim TDNature As Short

                                TDNature = TDNatureEnum.Deposit
                                ' The TDS test uses the account's total fiscal interest plus
                                ' today's interest for this deposit, so the yearly limit is
                                ' checked against the running total and not against this amount
                                ' alone.
                                AcCumTotFiscalAmt = GetTotalIntAppliedInAcNo(pAcNo)
                                DepTodayAmt = objDeposit.GetInterest(TDNature, objAccounts.AcType, DepTotAmt, PaidMonths, PaidDays, CDate(SDate), CDate(IntDate), _
                               objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, CBool(IntRefFlag))

                                AcCumTotFiscalAmt = AcCumTotFiscalAmt + DepTodayAmt

                                'Calculating TDS for cummulative upto current deposit no.
                                If IsTDSApplicable(pAcNo, AcCumTotFiscalAmt, TDSRate) Then
                                    ' Tax is charged on today's interest only, at the customer's
                                    ' rate; 2500 at a 10% rate gives 250.
                                    TDSAmt = DepTodayAmt * TDSRate / 100
                                    TotalTDS = TotalTDS + TDSAmt
                                End If
                                'Totaling the interest amt for total interest amt

                                'Totaling the tax amt for total tax amt whose value will get updated
                                'In taxmast.

                                TotFiscalAmt = TotFiscalAmt + DepTodayAmt
                                If PartyEffect Then
                                    ' Writes the apply fields into objDeposit with the tax
                                    ' figures, then posts the interest credit and any tax debit on
                                    ' the deposit account. The branch totals below are updated
                                    ' whether or not PartyEffect is set.
                                    UpdateDepositMst(SDate, _
                                                     DepTodayAmt, vcApply, _
                                                     TDSApplyFlag, TDSAmt)

                                    ' Post Ac Entries
                                    PostAcEntries(pAcNo, DepTodayAmt, TDSAmt, pBranchCode)
                                End If
                            Else
                                Exit For
                            End If
                        End If

                    End With 'with objDeposit
                End If  'objDeposit.getrecord


            Next
            ' The account's interest and tax go into the branch totals CalculateInt posts
            ' (PostBankAggEntries: Dr interest paid, Cr TDS payable).
            vCurBrIntAmt = vCurBrIntAmt + TotFiscalAmt
            vCurBrTaxTotal = vCurBrTaxTotal + TotalTDS

            ' Returns Nothing; the results go out through the branch totals and the posted
            ' entries.
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyIntForAc", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' pRetRate is set whenever the account, customer and income tax records are all found, even if
    ''' the result is False. Any failed lookup, a zero rate or a total not above the limit gives
    ''' False. For example, with a limit of 10000 a total of exactly 10000 is not taxed.
    ''' </summary>
    Private Function IsTDSApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single) As Boolean

        Try
            Dim objAccounts As New bAccounts 'Single
            Dim objCustomer As New bCustomer
            Dim objIncomeTax As New bIncomeTax
            objAccounts = New bAccounts
            objCustomer = New bCustomer
            objIncomeTax = New bIncomeTax
            ' The customer's income tax code gives the rate and the yearly limit: tax is due on a
            ' fiscal total above the limit, unless the customer is exempted (15G/15H).
            If objAccounts.GetRecord(pAcNo) AndAlso objCustomer.GetRecord(objAccounts.CustomerNumber) AndAlso objIncomeTax.GetRecord(objCustomer.ITCode) Then
                pRetRate = objIncomeTax.Rate_Renamed
                If pRetRate <> 0 AndAlso pTotalFiscalAmt > objIncomeTax.Limit Then
                    Return Not New dTDSExemption().IsTDSExemption(objAccounts.CustomerNumber)
                End If
            End If
            Return False
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "IsTDSApplicable", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts the branch provision total as a pair of system-generated, authorised entries of equal
    ''' amount dated WorkingDate. The first goes to the type's InterestPaidAccount and the second to
    ''' its GLAccountNumber. There is no zero check, so a branch with no provision still gets two
    ''' zero entries.
    ''' </summary>
    Private Function PostProvEntry(ByVal pProvAmt As Decimal, ByVal pBranchCode As Integer) As Boolean
        'GL Entry is Passed in Case of BankAggregateEntries.
        Try
            Dim oBankObj As New bDailyTransactions
            Dim BOXFDIntExpGLAcno As Double
            Dim BOXFDIntPayableAcNo As Double
            Dim BOXTDSDBGLAcNo As Double
            Dim GLPerAcno As Double
            oBankObj = New bDailyTransactions

            ' Every account number here comes from the field objAcType, whatever type was loaded
            ' into it last.
            BOXTDSDBGLAcNo = objAcType.TDSPayableGLAccount

            BOXFDIntExpGLAcno = objAcType.InterestPaidAccount
            BOXFDIntPayableAcNo = objAcType.InterestPayableAccount
            GLPerAcno = objAcType.GLAccountNumber

            'daily trans entry
            With oBankObj
                'Crdr 6 is internal  complementry contra entry.

                'IntPayable will be Debited 
                .CrDr = TransactionNatureEnum.Provision
                .TrnType = TransactionTypeEnum.IntAppl
                ' First leg, with Provision nature, goes to the interest-paid GL account.
                .AcNo = BOXFDIntExpGLAcno
                .TrnDate = WorkingDate
                .Amount = pProvAmt
                .VoucherType = VoucherTypesEnum.IntApplInRecon
                .VoucherTakenFrom = ModuleTypesEnum.DepositRecon 'interest Apply processes of Advances
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = 1
                .BranchCode = pBranchCode
                .Particulars = " Interest Receive "
                .SystemGenerated = 1
                .DenominationFlag = 1
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            ' The same transaction object is reused, and every property the first leg set is set
            ' again before the second insert.
            With oBankObj
                'Crdr 3 is internal  complementry contra entry.

                .CrDr = TransactionNatureEnum.Supplementary
                .TrnType = TransactionTypeEnum.IntAppl
                ' Second leg, with Supplementary nature, goes to the type's own GL account.
                .AcNo = GLPerAcno
                .TrnDate = WorkingDate
                .Amount = pProvAmt
                .VoucherType = VoucherTypesEnum.IntApplInRecon
                .VoucherTakenFrom = ModuleTypesEnum.DepositRecon 'interest Apply processes of Advances
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = 1
                .BranchCode = pBranchCode
                .Particulars = " Interest Receive "
                .SystemGenerated = 1
                .DenominationFlag = 1
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            Return Nothing
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "PostProvEntry", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts the per-account entries on the deposit account itself. The interest credit is posted
    ''' only for a positive amount and the TDS entry only for a positive tax, so a zero or negative
    ''' value posts nothing.
    ''' </summary>
    Private Function PostAcEntries(ByVal pdblAcNo As Double, ByVal pCurAmt As Decimal, ByVal pCurTaxAmt As Decimal, ByVal pBranchCode As Integer) As Boolean
        'Passign entry for perticular customer liability a/c.
        'i.e.Deposit Ledger Account No (DepAcNo) 
        'paid amount will be debited in IntPayable account and Credited in particular customer ac
        Try
            Dim oBankObj As New bDailyTransactions
            Dim BOXFDIntExpGLAcno As Double
            Dim BOXFDIntPayableAcNo As Double
            Dim BOXTDSDBGLAcNo As Double
            oBankObj = New bDailyTransactions
            BOXTDSDBGLAcNo = objAcType.TDSPayableGLAccount
            BOXFDIntExpGLAcno = objAcType.InterestPaidAccount
            BOXFDIntPayableAcNo = objAcType.InterestPayableAccount

            'daily trans entry
            If pCurAmt > 0 Then
                With oBankObj
                    ' Inside this block pCurAmt is positive, so the Supplementary nature is the
                    ' one used.
                    .CrDr = If(pCurAmt > 0, TransactionNatureEnum.Supplementary, TransactionNatureEnum.Contra)
                    .TrnType = TransactionTypeEnum.IntAppl
                    .AcNo = pdblAcNo
                    .TrnDate = WorkingDate
                    .Amount = pCurAmt
                    .VoucherType = VoucherTypesEnum.IntPaid
                    .VoucherTakenFrom = ModuleTypesEnum.Savings 'interest Apply processes of Advances
                    .Particulars = " Interest Payment /apply"
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBranchCode
                    .Particulars = " Interest Receive "
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
            If pCurTaxAmt > 0 Then
                With oBankObj
                    ' The tax entry goes on the same deposit account with Contra nature and a
                    ' transfer voucher, which keeps it apart from the interest credit above.
                    .CrDr = TransactionNatureEnum.Contra
                    .TrnType = TransactionTypeEnum.DividendPaid
                    .AcNo = pdblAcNo
                    .TrnDate = WorkingDate
                    .Amount = pCurTaxAmt
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.IntPayableForSaving
                    .Particulars = " TDS Deduction "
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBranchCode
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "PostAcEntries", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts the branch aggregates: the interest total to the type's InterestPaidAccount and the
    ''' TDS total to its TDSPayableGLAccount. A nonzero amount is posted, negative included, and a
    ''' zero amount is skipped.
    ''' </summary>
    Private Function PostBankAggEntries(ByVal pCurPaidAmt As Decimal, ByVal pCurTaxAmt As Decimal, ByVal pBranchCode As Integer) As Boolean
        'Gl Entry is passed consulidated for all account for perticular branch.
        Try
            Dim oBankObj As New bDailyTransactions
            Dim BOXFDIntExpGLAcno As Double
            Dim BOXFDIntPayableAcNo As Double
            Dim BOXTDSDBGLAcNo As Double


            oBankObj = New bDailyTransactions

            BOXTDSDBGLAcNo = objAcType.TDSPayableGLAccount

            BOXFDIntExpGLAcno = objAcType.InterestPaidAccount
            BOXFDIntPayableAcNo = objAcType.InterestPayableAccount

            'daily trans entry
            If pCurPaidAmt <> 0 Then
                ' The interest entry is dated WorkingDate and uses Contra nature.
                With oBankObj
                    'Crdr 6 is internal  complementry contra entry.

                    'IntPayable will be Debited 
                    .CrDr = TransactionNatureEnum.Contra
                    .TrnType = TransactionTypeEnum.IntAppl
                    .AcNo = objAcType.InterestPaidAccount
                    .TrnDate = WorkingDate
                    .Amount = pCurPaidAmt
                    .VoucherType = VoucherTypesEnum.IntPaid
                    .VoucherTakenFrom = ModuleTypesEnum.Savings 'interest Apply processes of Advances
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .Particulars = " Interest pay / payable "
                    .BranchCode = pBranchCode
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
            ' The tax entry is dated IntDate, not WorkingDate. It does not set TrnType, so when
            ' the interest entry was posted first on the same object it keeps that entry's IntAppl
            ' type.
            If pCurTaxAmt <> 0 Then
                With oBankObj
                    'Crdr 3 is internal  complementry contra entry.

                    .CrDr = TransactionNatureEnum.Supplementary
                    .AcNo = objAcType.TDSPayableGLAccount
                    .TrnDate = IntDate
                    .Amount = pCurTaxAmt
                    .VoucherType = VoucherTypesEnum.IntPaid
                    .VoucherTakenFrom = ModuleTypesEnum.DepositRecon 'interest Apply processes of Advances
                    .Particulars = " TDS payable by party "
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBranchCode
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If

        Catch Exp As System.Exception
            Throw LANVOVEXError(Exp, "PostBankAggEntries", g_modName)
        End Try

    End Function

End Class
