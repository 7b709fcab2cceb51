' Supports a new-day (day-begin) run in a banking back end. It opens account rows, provisions FD
' interest, and pays out matured capital-notes FDs as three linked postings. It copies bullion
' rates and stock balances forward to the working date, finds or opens an NPA interest credit
' account, and logs service tax vouchers. Several routines share instance state (WorkingDate,
' AcNo, Amount, VoucherType and the like), which must be set before each DailyTransaction call.
' Try/Catch methods rethrow through LANVOVEXError with their procedure name, while the On Error
' methods report failure by returning False or 0.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bNewDate
    Inherits BusinessCommon


#Region " Class Level Declarations "


#End Region

#Region " Private Procedure "

    ''' <summary>
    ''' Returns True only when UpdateRecordSet saves the new row; on any other path the function
    ''' result keeps its default of False. CurrencyCode is passed ByRef but is only read here.
    ''' </summary>
    Private Function OpenAccounts(ByVal AcnoID As Double, ByRef CurrencyCode As String) As Boolean
        Const ProcName As String = "OpenAccounts"
        Dim objAcDet As dAccounts

        Dim rsTemp As New DataTable
        Dim row As DataRow

        Try
            objAcDet = New dAccounts
            Dim sqlstr As String = ""

            ' The impossible condition returns no rows, only the accounts table's columns, so
            ' rsTemp becomes an empty template for one new row.
            sqlstr = "select * from accounts where 1 = 2"
            rsTemp = objAcDet.GetRecord(0, sqlstr)

            With rsTemp
                row = .NewRow
                ' Account type, base type and branch are all derived from the account number
                ' itself, while customer, ledger and name come from objDaily.Accounts, which the
                ' caller must already have filled.
                row!AcType = Me.gAccountType(AcnoID)
                row!AcNo = AcnoID
                row!BaseType = Me.gBaseType(AcnoID)
                row!Status = EnumClass.AccountStatusEnum.Allocated
                row!BranchCode = Me.gBranchCode(AcnoID)

                row!CustomerNumber = objDaily.Accounts.CustomerNumber

                row!Ledger = objDaily.Accounts.Ledger
                row!Name = objDaily.Accounts.Name
                row!OpeningDate = WorkingDate
                row!OpeningBalance = 0
                row!StatementDate = System.DBNull.Value
                row!NextStmtDate = System.DBNull.Value
                row!Operator = UserId
                row!Supervisor = UserId
                row!LastCorrectionOpr = 0
                row!Authorised = EnumClass.AuthorisedEnum.UnAuthorised
                row!ProcessOver = EnumClass.SuccessFailureEnum.Success
                row!CurrencyCode = CurrencyCode
                .Rows.Add(row)
            End With

            If objAcDet.UpdateRecordSet(rsTemp) Then
                OpenAccounts = True
            Else
                rsTemp = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)

        Finally
            rsTemp = Nothing
            objAcDet = Nothing
        End Try
    End Function


    Public Sub InterestProvison(ByVal pAcno As Double, ByVal pDepositNumber As Short)
        Const ProcName As String = "InterestProvision"
        Dim objInt As Object
        Dim objDecimal As Decimal
        Dim pWorkingDate As Object

        Try
            ' TrnFieldINI runs before the working date is read, so the copy made below is the one
            ' passed to DayBeginFDInt.
            TrnFieldINI()

            pWorkingDate = WorkingDate

            ' Bank nature 10 uses bFDInteresEVBEFEN. Both classes are called through late binding
            ' with the same arguments, and the returned amount is not used.
            If GetBankNature() = 10 Then
                objInt = New bFDInteresEVBEFEN
                objInt.Nodeid = NodeID
                ' Because objInt is typed As Object, Nodeid and DayBeginFDInt are resolved at run
                ' time, so a member missing from either class fails only when this line runs.
                objDecimal = objInt.DayBeginFDInt(pAcno, pDepositNumber, pWorkingDate, UserId, True)
            Else
                objInt = New bFDInterest
                objInt.Nodeid = NodeID
                objDecimal = objInt.DayBeginFDInt(pAcno, pDepositNumber, pWorkingDate, UserId, True)
            End If
            objInt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            objInt = Nothing
        End Try

    End Sub

    Public Function CapitalNotesFDIntAppl(ByVal pWorkingDate As DateTime) As Boolean
        Const ProcName As String = "CapitalNotesFDIntAppl"
        ' This local objNewDate is separate from the objNewDate used by GetInterestProvisonRS and
        ' the methods below it, so clearing it in Finally affects only this call.
        Dim objNewDate As New dNewDate
        Dim vAcno As Double
        Dim MaturityAcno As Double
        Dim InterestAcno As Double
        Dim MaturityAmount As Double
        Dim DepositAmount As Double
        Dim vBranchCode As Integer
        Dim rsTemp As DataTable
        Dim row As DataRow
        Dim vDepositNumber As Short
        Dim PeriodDays As Short
        Dim InterestRate As Single

        'To display processing status to user
        Dim k As Short
        Dim Arg2 As Integer
        Dim Arg3 As Integer
        Arg3 = 0
        Arg2 = 0
        Try
            rsTemp = objNewDate.GetListForCapitalNotesFDIntAppl(pWorkingDate)
            ' A Nothing or empty list counts as success, so the day-begin run continues.
            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                Return True
            End If
            Arg3 = rsTemp.Rows.Count

            For Each row In rsTemp.Rows
                Arg2 = Arg2 + 1

                vBranchCode = row!BranchCode
                vAcno = row!Acno
                vDepositNumber = row!DepositNumber
                ' Null payout, interest or period columns become 0. A row with a zero payout or
                ' interest account then fails the test below, gets no postings and is not closed,
                ' but it is still counted in Arg2.
                MaturityAcno = IIf(IsDBNull(row!PayToAcno), 0, row!PayToAcno)
                InterestAcno = IIf(IsDBNull(row!InterestPaidAccount), 0, row!InterestPaidAccount)
                PeriodDays = IIf(IsDBNull(row!PeriodDays), 0, row!PeriodDays)
                DepositAmount = row!DepositAmount
                MaturityAmount = row!MaturityAmount
                InterestRate = IIf(IsDBNull(row!InterestRate), 0, row!InterestRate)

                ' The loop posts three entries per deposit. With deposit 10000 and maturity 10800,
                ' the FD account gets 10000, the interest account 800 (10800 - 10000) and the
                ' payout account 10800.
                If vAcno > 0 And MaturityAcno > 0 And InterestAcno > 0 Then

                    ' DoEvents keeps the calling form responsive, and its progress display
                    ' current, during a long list.
                    For k = 1 To 10
                        System.Windows.Forms.Application.DoEvents()
                    Next

                    'Raises the Process event to display process status
                    RaiseEvent Process("Processing FD A/c " & vAcno, Arg2, Arg3)

                    AcNo = vAcno
                    DepositNumber = vDepositNumber
                    BranchCode = vBranchCode
                    ' WorkingDate is overwritten with pWorkingDate and keeps that value after this
                    ' method returns.
                    WorkingDate = pWorkingDate
                    Me.CreditDebit = EnumClass.CRDRIndicatorEnum.PostDatedPayment
                    Me.TrnType = EnumClass.TransactionCodeEnum.FDOpening
                    Me.Amount = DepositAmount
                    Me.Particulars = "Capital Notes FD Payment Against A/c#" & MaturityAcno
                    Me.TransferBatchNumber = 0
                    Me.TDBatchNumber = 0
                    Me.VoucherType = 1055
                    ' BranchCode, WorkingDate, TrnType and the zero batch numbers set for this
                    ' first posting carry over unchanged into the next two DailyTransaction calls.
                    DailyTransaction(True)

                    AcNo = InterestAcno
                    ' DepositNumber is reset to 0 so the interest and payout postings are not tied
                    ' to the deposit. The third posting inherits this 0.
                    DepositNumber = 0
                    Me.CreditDebit = EnumClass.CRDRIndicatorEnum.PostDatedPayment
                    Me.Amount = MaturityAmount - DepositAmount
                    Me.Particulars = "Capital Notes FD Interest Payment Against A/c#" & vAcno & " @ " & InterestRate & "%"
                    Me.VoucherType = EnumClass.VoucherTypesEnum.CreditVoucher 'Transfer Voucher
                    DailyTransaction(True)

                    AcNo = MaturityAcno
                    Me.CreditDebit = EnumClass.TransactionNatureEnum.Deposit
                    Me.Amount = MaturityAmount
                    Me.Particulars = "Capital Notes FD Maturity Amount From A/c#" & vAcno
                    Me.VoucherType = EnumClass.VoucherTypesEnum.CreditVoucher 'Transfer Voucher
                    DailyTransaction(True)

                    ' The deposit is closed only after all three postings return, so an exception
                    ' in any posting leaves the FD open for the next run.
                    objNewDate.CloseCapitalNotesFD(vAcno, vDepositNumber, pWorkingDate, DepositAmount)
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            objNewDate = Nothing
        End Try

    End Function

#End Region

    Public Function GetInterestProvisonRS() As DataTable
        Return objNewDate.GetRecordsForInterestProvision(Me.WorkingDate)
    End Function

    Public Function GetRecordsForInterestProvisionForCapitalnotes() As DataTable
        Return objNewDate.GetRecordsForInterestProvisionForCapitalnotes(Me.WorkingDate)
    End Function

#Region " Misc Modules "
    ''' <summary>
    ''' Gives the days in a month using the Gregorian leap rule: 2024 and 2000 give 29 for February,
    ''' 1900 gives 28. Any month value not listed, including 0 or 13, falls to Case Else and gives
    ''' 30.
    ''' </summary>
    Private Function getLastDayOfMonth(ByVal pMonth As Short, _
    ByVal pyear As Short) As Short
        Select Case pMonth
            Case 1, 3, 5, 7, 8, 10, 12      ' For Jan, Mar, May, Jul, Aug, Oct, Dec
                getLastDayOfMonth = 31
            Case 2  ' For Feb
                getLastDayOfMonth = 28
                If ((pyear Mod 4) = 0 And (pyear Mod 100) <> 0) Or ((pyear Mod 400) = 0) Then
                    getLastDayOfMonth = 29
                End If
            Case Else   ' For Apr, Jun, Sep, Nov
                getLastDayOfMonth = 30
        End Select
    End Function

    ''' <summary>
    ''' Queues a new FD for printing by inserting an authorised, open reprint record. Any runtime
    ''' error jumps to ERR_PROC and returns False, while a normal run returns whatever
    ''' InsertUpdateRecord returns.
    ''' </summary>
    Private Function AddFDInPrintQ(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal pOpr As Integer, _
    ByVal pBranchcode As Integer) As Boolean
        On Error GoTo ERR_PROC
        AddFDInPrintQ = True
        Dim objFDReprint As New bFDReprint

        With objFDReprint
            .Acno = pAcno
            .DepositNo = pDepNo
            .IsAuthorised = EnumClass.AuthorisedEnum.Authorised
            .Remark = "New FD"
            .Status = EnumClass.EnumAcInfo.Open
            .Operator_Renamed = pOpr
            .Supervisor = pOpr
            .ReprintFromModule = EnumClass.EnumInstrumentType.DailyTransactions
            .ReprintCode = EnumClass.EnumInstrumentType.DailyTransactions
            ' The branch code is stored in TransactionCode as given.
            .TransactionCode = pBranchcode
            AddFDInPrintQ = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
        End With
        objFDReprint = Nothing


        On Error GoTo 0
        Exit Function
ERR_PROC:
        AddFDInPrintQ = False
        objFDReprint = Nothing
    End Function

    ''' <summary>
    ''' Returns the NPA interest credit account number for pAcno, or 0 when none is found and
    ''' pCreateNewAcIfNotFound is False, or when the insert fails. On a runtime error it also
    ''' returns 0 and fills poutErrMsg with Err.Description.
    ''' </summary>
    Private Function GetNPAInterestCrAc(ByVal pBranchCode As Integer, ByVal pNPAAcType As Short, ByVal pAcno As Double, ByVal pCustNo As Integer, ByVal pName As String, ByVal pOpr As Integer, ByVal pEntryNode As Integer, ByVal pWorkingDate As Object, ByVal pCreateNewAcIfNotFound As Boolean, ByRef poutErrMsg As String) As Double
        On Error GoTo ERR_PROC
        Dim lngCurAcno As Short = Me.gAccountType(pAcno)

        Dim lngNPAAcType As Short = pNPAAcType
        Dim lngBaseType As Short

        Dim objActype As bAccountType
        Dim objAc As bAccounts

        Dim NpaIntCrAcno As Double

        ' With no NPA type supplied, it is read from pAcno's own account type. If that type has no
        ' NPA type either, the type's NpaInterestProvisionCr account is returned instead, or 0 if
        ' the type record was not found.
        If lngNPAAcType = 0 Then
            objActype = New bAccountType
            If objActype.GetRecord(lngCurAcno, Me.gAcCurrency(pAcno)) Then
                lngNPAAcType = objActype.NPAAcType
                NpaIntCrAcno = objActype.NpaInterestProvisionCr
            End If
            If lngNPAAcType = 0 Then
                GetNPAInterestCrAc = NpaIntCrAcno
                GoTo EXIT_PROC
            End If
        End If

        objActype = New bAccountType
        With objActype
            If Not .GetRecord(lngNPAAcType, Me.gAcCurrency(pAcno)) Then
                ' Apart from runtime errors, the only path that sets poutErrMsg. Every other
                ' failure returns 0 with no message.
                poutErrMsg = "NPA Account Type Is InValid"
                GetNPAInterestCrAc = 0
                GoTo EXIT_PROC
            End If
            lngBaseType = .BaseType
        End With

        'Get CustomerNumber
        If pCustNo = 0 Then
            objAc = New bAccounts
            If objAc.GetOnlyAccountsRecord(pAcno) Then
                pCustNo = objAc.CustomerNumber
                pName = Trim(objAc.Name)
            End If
        End If

        ' The account number is built from the first four digits of pAcno, the NPA type padded to
        ' three digits and the last six digits of pAcno. For example, 1234005000123 with NPA type
        ' 7 gives 1234007000123.
        NpaIntCrAcno = Val(Mid(pAcno, 1, 4) & VB6.Format(lngNPAAcType, "000") & Right(pAcno, 6))
        objAc = New bAccounts
        ' An existing account with the built number is returned as is, without checking its branch
        ' or customer.
        If objAc.GetOnlyAccountsRecord(NpaIntCrAcno) Then
            GetNPAInterestCrAc = NpaIntCrAcno
            GoTo EXIT_PROC
        End If

        If pCreateNewAcIfNotFound = False Then
            GoTo EXIT_PROC
        End If

        'Open Account
        objAc = New bAccounts
        With objAc
            ' Every process flag is marked Completed and the account is opened as directly
            ' authorised, so the new account needs none of the usual account-opening screens.
            .NewAccountInitialise()
            .MarkNotAvailableScreens(lngNPAAcType)

            .AcNo = NpaIntCrAcno
            .BranchCode = pBranchCode
            .CustomerNumber = pCustNo
            .Name = Trim(pName)
            .OpeningDate = pWorkingDate
            .OpeningBalance = 0
            .AcType = lngNPAAcType
            .BaseType = lngBaseType
            .OperationMode = EnumClass.EnumOperationMode.SingleOrAnyOne
            .OperatorID = pOpr
            .Supervisor = pOpr
            .Status = EnumClass.EnumAcInfo.Allocated
            .Authorised = EnumClass.AuthorisedEnum.UnAuthorised
            .GeneralDetProccess = EnumClass.EnumProcess.Completed
            .JointProcess = EnumClass.EnumProcess.Completed
            .SignatoriesProcess = EnumClass.EnumProcess.Completed
            .NomineesProcess = EnumClass.EnumProcess.Completed
            .RemarksProcess = EnumClass.EnumProcess.Completed
            .PowerofAttProcess = EnumClass.EnumProcess.Completed
            .LimitSecProcess = EnumClass.EnumProcess.Completed
            .ChargesProcess = EnumClass.EnumProcess.Completed
            .DrIntProcess = EnumClass.EnumProcess.Completed
            .CrIntProcess = EnumClass.EnumProcess.Completed
            .PenalIntProcess = EnumClass.EnumProcess.Completed
            .PenalIntCalcProcess = EnumClass.EnumProcess.Completed
            .AgClgIntProcess = EnumClass.EnumProcess.Completed
            .ProcessOver = EnumClass.EnumProcess.Completed

            .IsNewAcOpenedAuthorisedDirectly = True

            If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                GetNPAInterestCrAc = NpaIntCrAcno
            End If
        End With


EXIT_PROC:
        objActype = Nothing
        objAc = Nothing
        On Error GoTo 0
        Exit Function
ERR_PROC:
        poutErrMsg = Err.Description
        objActype = Nothing
        objAc = Nothing
    End Function

    ''' <summary>
    ''' Copies bullion rates and stock balances forward to the working date. It returns True or
    ''' throws, since the Catch always rethrows.
    ''' </summary>
    Public Function BullionRatesAndStocksCloseToOpen() As Boolean
        Const ProcName As String = "BullionRatesAndStocksCloseToOpen"
        Dim vObjBullionRates As dBullionRates
        Dim vObjBullionStocks As dBullionStocks
        Dim vRs As DataTable
        Dim vRsNew As DataTable
        Dim vRowNew As DataRow
        Dim vRow As DataRow
        Dim vDv As DataView
        Dim vStatus As Boolean = False
        Try

            'Bullion Rates

            vObjBullionRates = New dBullionRates
            vRs = vObjBullionRates.GetRecordListForDayBegin
            vDv = vRs.DefaultView
            ' Rates count as already copied for today when any row's RateDate matches WorkingDate
            ' in dd/MMM/yyyy form under en-US month names.
            vDv.RowFilter = "RateDate='" & Me.WorkingDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & "' "
            If vDv.Count = 0 Then
                vDv.RowFilter = ""
                ' vRsNew starts as a full copy of the listed rates, and one new row dated
                ' WorkingDate is appended for each original row.
                vRsNew = vRs.Copy
                For Each vRow In vRs.Rows
                    vRowNew = vRsNew.NewRow
                    For Each vcol As DataColumn In vRs.Columns
                        If vcol.ColumnName.ToUpper = "BOOLEANCATEGORY" Then
                            ' BOOLEANCATEGORY is converted with Val, so numeric text keeps its
                            ' value and non-numeric text becomes 0.
                            vRowNew.Item(vcol.ColumnName) = Val(vRow.Item(vcol.ColumnName).ToString)
                        Else
                            vRowNew.Item(vcol.ColumnName) = vRow.Item(vcol.ColumnName)
                        End If
                    Next

                    vRowNew.Item("RateDate") = Me.WorkingDate

                    vRsNew.Rows.Add(vRowNew)
                Next
                vObjBullionRates.InsertUpdateRecord(vRsNew)

            End If

            'Bullion Stocks
            vObjBullionStocks = New dBullionStocks
            ' The stock carry-forward runs on every call, whether or not rates were copied above.
            vRs = vObjBullionStocks.GetRecordForDayBegin(1)
            If vRs.Rows.Count > 0 Then
                vRowNew = vRs.NewRow
                vRowNew!BullionType = vRs.Rows(0)!BullionType
                vRowNew!ValueDate = Me.WorkingDate
                ' The first row's closing weight, rate, current rate and amount become both the
                ' previous and the closing values of the new day's row. For example, a closing
                ' weight of 120 gives PWeight 120 and CWeight 120.
                vRowNew!PWeight = vRs.Rows(0)!CWeight
                vRowNew!PRate = vRs.Rows(0)!CRate
                vRowNew!PCuRate = vRs.Rows(0)!CCuRate
                vRowNew!PAmount = vRs.Rows(0)!CAmount
                vRowNew!CWeight = vRs.Rows(0)!CWeight
                vRowNew!CRate = vRs.Rows(0)!CRate
                vRowNew!CCuRate = vRs.Rows(0)!CCuRate
                vRowNew!CAmount = vRs.Rows(0)!CAmount
                vRs.Rows.Add(vRowNew)

                vObjBullionStocks.InsertUpdateRecord(vRs)
            End If
            vStatus = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            vObjBullionRates = Nothing
            vObjBullionStocks = Nothing
            If Not vRsNew Is Nothing Then
                vRsNew.Rows.Clear()
                vRsNew.Clear()
                vRsNew.Dispose()
                vRsNew = Nothing
                vRsNew = Nothing
            End If
            If Not vRs Is Nothing Then
                vRs.Rows.Clear()
                vRs.Clear()
                vRs.Dispose()
                vRs = Nothing
                vRs = Nothing
            End If
            vDv = Nothing
        End Try
        Return vStatus
    End Function



    ''' <summary>
    ''' Writes one service tax log row for each '|'-separated voucher segment. Each segment holds
    ''' '^'-separated fields: charges type, pattern number, tax code, charges, ledger code and
    ''' P&amp;L account.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal mvarBrCode As Integer,
            ByVal mTrnDAte As Object, ByVal mvarAuto As Integer,
            ByVal mvarAmount As Decimal, ByVal mvarAcno As Double, ByVal mvarEntryNode As Integer,
            ByVal mvarEntryTime As Object, ByVal mvarOperator As Integer, ByVal ServiceTaxVoucherInfo As Object) As Boolean
        Const ProcName As String = "ApplyServiceTaxLog"
        Dim vArr As Object
        Dim vArr1 As Object
        Dim i As Short
        Dim vObjSTaxApplyLog As bSTaxApplyLog
        Dim vObjDataSTaxApplyLog As dSTaxApplyLog

        Try
            vObjSTaxApplyLog = New bSTaxApplyLog
            ' No voucher text, or text that is only blanks, means there is nothing to log, and the
            ' method reports success.
            If String.IsNullOrEmpty(ServiceTaxVoucherInfo) OrElse ServiceTaxVoucherInfo.Trim.Length = 0 Then
                Return True
            End If
            vArr = Split(ServiceTaxVoucherInfo, "|")

            ' The loop stops before the last element, so the text is expected to end with '|'. For
            ' example, "a|b|" splits into three elements and logs "a" and "b", while "a|b" logs
            ' only "a".
            For i = 0 To UBound(vArr) - 1
                vArr1 = Split(vArr(i), "^")
                ' One log object is reused, and every field is reassigned before each insert, so
                ' no value leaks from one segment into the next.
                With vObjSTaxApplyLog
                    .BranchCode = mvarBrCode
                    .RefDate = mTrnDAte
                    .RefNo = mvarAuto
                    .Amount = mvarAmount
                    .ChargesType = Val(vArr1(0))
                    .PatternNo = Val(vArr1(1))
                    .TaxCode = Val(vArr1(2))
                    ' Charges is stored as the raw text, while the other numeric fields go through
                    ' Val, which turns non-numeric text into 0.
                    .Charges = vArr1(3)
                    .LedgerCode = Val(vArr1(4))
                    .PLAcNo = Val(vArr1(5))
                    .PartyAcno = mvarAcno
                    .TerminalID = mvarEntryNode
                    .OprRunDate = mvarEntryTime
                    .OprUserId = mvarOperator

                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            Next

            vObjDataSTaxApplyLog = Nothing
            vObjSTaxApplyLog = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the instance's WorkingDate to the data layer and returns True, or throws if the call
    ''' fails.
    ''' </summary>
    Public Function InterestTODExpired() As Boolean
        Const ProcName As String = "InterestTODExpired"
        Try
            objNewDate.InterestTODExpired(Me.WorkingDate)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, gModuleName)
        End Try
    End Function


    Private Function IsServiceTaxApplicableInAc(ByVal pAcno As Double) As Boolean

        Const ProcName As String = "IsServiceTaxApplicableInAc"
        Dim vObjSTax As dNewDate
        Dim vRs As DataTable
        Try
            vObjSTax = New dNewDate
            vRs = vObjSTax.IsServiceTaxApplicableInAc(pAcno)
            ' The account counts as liable to service tax when the query returns at least one row.
            If vRs.Rows.Count <> 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception

            Throw LANVOVEXError(ex, ProcName, gModuleName)
        Finally
            vObjSTax = Nothing
            vRs = Nothing
        End Try


    End Function

#End Region
    ' Called by bLien after a lien's FD-to-OD link is closed before maturity, to reset the
    ' deposit's multiple rates from pWorkingDate. It changes nothing; the caller reads no result.
    Public Sub ReSetMultipleRate(ByVal pWorkingDate As Date, ByVal pblnFromLien As Boolean, ByVal pAcno As Double, ByVal pDepositNumber As Short)
    End Sub
End Class
