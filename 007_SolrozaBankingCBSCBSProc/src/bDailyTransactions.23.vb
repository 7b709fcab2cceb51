' Supports daily transaction posting: it resets the transaction's fields, hands daily data to the
' monthly table, validates locker and pension vouchers, records locker and passbook side effects,
' splits inter-branch entries and runs first-entry and new-account checks. Work on the current
' transaction goes through the class's mvar fields and properties, and rsMain receives tables
' fetched from the data layer. The validators report failures by appending a resource message plus
' a "|" separator to ErrorStr and returning False, so one call can collect several messages.
' Storage is reached only through the d-prefixed data classes. Every method wraps any exception
' with LANVOVEXError, tagged with its own name and g_modName, and rethrows it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

#Region "Common Function"

    ''' <summary>
    ''' Resets every transaction field to a neutral value: numbers to 0, text to empty strings, the
    ''' transaction and cheque dates to the head-office working date, and the timing fields to
    ''' DBNull. A transaction held in this object after the reset carries no values from an earlier
    ''' one.
    ''' </summary>
    Public Sub InitTrn()
        Try
            mvarAuto = 0
            mvarTrnDate = gWorkingDateOfHO
            mvarBranchCode = 0
            mvarAcNo = 0
            mvarDepositNumber = 0
            mvarStatus = 0
            mvarTrnType = 0
            mvarCrDr = 0
            mvarAmount = 0
            mvarParticulars = ""
            mvarAcType = 0
            mvarLedgerNumber = 0
            mvarChequeNumber = 0
            mvarChequeAlpha = ""
            mvarChequeDate = gWorkingDateOfHO
            mvarPassingIndicator = 0
            mvarLoanAdjIndicator = 0
            mvarFriTransIndicator = 0
            mvarVoucherNumber = 0
            mvarVoucherTakenFrom = 0
            mvarVoucherType = 0
            mvarScrollID = 0
            mvarTDBatchNumber = 0
            mvarAdviceFlag = 0
            mvarSystemGenerated = 0
            mvarCorrectionInd = 0
            mvarCorrectionTime = System.DBNull.Value
            mvarCorrectionOperator = 0
            mvarCorrectionAuthoriser = 0
            mvarCorrectionNode = 0
            mvarValueDate = System.DBNull.Value
            mvarPrintedInPassBook = 0
            mvarEntryTime = System.DBNull.Value
            mvarEntryNode = 0
            mvarAuthorisationTime = System.DBNull.Value
            mvarAuthorisationNode = 0
            mvarOperator = 0
            mvarSupervisor = 0
            mvarAuthorised = 0
            mvarTokenID = ""
            mvarCashierOption = 0
            mvarDenominationFlag = 0
            mvarCashierAuto = 0
            mvarChannelID = 0
            mvarChannelSubID = 0
            mvarOffLineInd = 0
            mvarLoanRecPrinciple = 0
            mvarLoanRecInterest = 0
            mvarLoanRecCharges = 0
            mvarLoanRecPenal = 0
            mvarLoanDuePrinciple = 0
            mvarLoanDueInterest = 0
            mvarLoanDueCharges = 0
            mvarLoanDuePenal = 0
            mvarLoanDueSilentCharges = 0
            mvarLoanDueSilentInterest = 0
            mvarLoanDueSilentPenal = 0
            mvarLateIntRec = 0
            mvarLateIntDue = 0

            mvarTransactionCode = 0

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitTrn", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Passes strQuery to dDailytransactions.GetRecord, along with 0, the working date returned for
    ''' 9999 and 1, and stores the resulting table in rsMain. It returns True whenever the fetch
    ''' raises no exception.
    ''' </summary>
    Public Function InsertRecordFromDaily(ByVal strQuery As String) As Boolean
        Try

            Dim objDailyTrn As New dDailytransactions

            objDailyTrn = New dDailytransactions
            rsMain = objDailyTrn.GetRecord(0, FetchWorkingDate(9999), 1, strQuery)
            InsertRecordFromDaily = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecordFromDaily", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the working date returned for 9999 and passes it, as a Date, to the data layer's
    ''' Transfer2MonthlyTable. It returns that call's Boolean result unchanged.
    ''' </summary>
    Public Function Transfer2MonthlyTable() As Boolean
        Try
            Dim objDailyTrn As dDailytransactions
            objDailyTrn = New dDailytransactions

            Dim vWorkingDate As Object
            objDailyTrn = New dDailytransactions
            vWorkingDate = FetchWorkingDate(9999)
            ' CDate throws if the working date cannot be converted, and the error is rethrown
            ' through LANVOVEXError.
            If objDailyTrn.Transfer2MonthlyTable(CDate(vWorkingDate)) = True Then
                Transfer2MonthlyTable = True
            Else
                Transfer2MonthlyTable = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Transfer2MonthlyTable", g_modName)
        End Try
    End Function
#End Region


#Region "Locker Transactions"

    ''' <summary>
    ''' Validates LockerDetails in a fixed order: type, number, period start, period end, and
    ''' finally the locker's existence. It stops at the first failure, so at most one message is
    ''' added per call. For example, a record with a blank type and a zero number reports only
    ''' Trn0329.
    ''' </summary>
    Public Function IsValidLocker() As Boolean
        Dim objLocker As bLocker
        Try
            objLocker = New bLocker
            IsValidLocker = True

            With LockerDetails
                If VB.Trim(.LockerType) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0329") & "|"
                    IsValidLocker = False
                    Exit Function
                End If
                If .LockerNumber = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0330") & "|"
                    IsValidLocker = False
                    Exit Function
                End If
                ' A period bound is rejected when it is DBNull or when its text form trims to
                ' empty; both cases give the same message.
                If IsDBNull(.PeriodFrom) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0331") & "|"
                    IsValidLocker = False
                    Exit Function
                Else
                    If VB.Trim(CStr(.PeriodFrom)) = "" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0331") & "|"
                        IsValidLocker = False
                        Exit Function
                    End If
                End If
                If IsDBNull(.PeriodTo) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0332") & "|"
                    IsValidLocker = False
                    Exit Function
                Else
                    If Not IsDBNull(.PeriodTo) Then
                        If VB.Trim(CStr(.PeriodTo)) = "" Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0332") & "|"
                            IsValidLocker = False
                            Exit Function
                        End If
                    End If
                End If


                ' The last check looks up the locker under this transaction's BranchCode with the
                ' occupied status. A type and number that exist but are not occupied in this
                ' branch still fail with Trn0333.
                objLocker = New bLocker
                If objLocker.GetRecord(BranchCode, .LockerType, .LockerNumber, bLocker.eLockerStatus.eOccupied) = False Then
                    IsValidLocker = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0333") & "|"
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidLocker", g_modName)
        Finally
            objLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only locker vouchers load anything here. LockerDetails is replaced with a fresh bTrnLocker,
    ''' read by branch, transaction date and TrnAuto, and the result is False when no such row is
    ''' found. Every other voucher type returns True and leaves LockerDetails untouched.
    ''' </summary>
    Private Function GetLockerTrnDetails(Optional ByVal Ddt As DataTable = Nothing) As Boolean

        Try

            GetLockerTrnDetails = True

            If VoucherType = VoucherTypesEnum.Locker Then
                LockerDetails = New bTrnLocker
                With LockerDetails
                    If .GetRecord(BranchCode, CDate(TrnDate), TrnAuto) = False Then
                        GetLockerTrnDetails = False
                        Exit Function
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerTrnDetails", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Checks the pension entry itself first (PPO number present, credit account non-zero, status
    ''' not closed). It then checks the pension master loaded by PPO number: the master must exist,
    ''' have Authorised equal to 1 and not be closed. Each failure returns False right away with its
    ''' own message.
    ''' </summary>
    Private Function IsValidPensionPayment() As Boolean

        Dim objPension As bPensionMaster

        Try

            With PensionPayment

                If VB.Trim(.PPONo) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0541") & "|"
                    Return False
                End If

                If .CreditAcNo = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0542") & "|"
                    Return False
                End If

                If .Status = PensionStatusEnum.PensionClosed Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0543") & "|"
                    Return False
                End If

                objPension = New bPensionMaster
                If objPension.GetRecord(.PPONo) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0544") & "|"
                    Return False
                End If

                If objPension.Authorised <> 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0545") & "|"
                    Return False
                End If

                If objPension.Status = PensionStatusEnum.PensionClosed Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0546") & "|"
                    Return False
                End If

                ' The amount ceiling applies only to vtPensionPayment vouchers. For example, an
                ' amount of 12000 against a TotalCommutedAmount of 10000 fails with Trn0547, while
                ' the same amount on any other voucher type passes.
                If Amount > objPension.TotalCommutedAmount And VoucherType = VoucherTypesEnum.vtPensionPayment Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0547") & "|"
                    Return False
                End If

            End With

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPensionPayment", g_modName)
        Finally
            objPension = Nothing
        End Try

    End Function

#End Region

#Region "Save Record"

    ''' <summary>
    ''' Runs up to three independent steps for voucher type 156, each gated by the processing stage:
    ''' saving the locker transaction details, running the provision work, and removing the locker
    ''' row at authorisation.
    ''' </summary>
    Private Function UpdateLockerDetails(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objLocker As New bLocker
        Dim objLockerAccount As New bLockerAccount
        Dim objTrnLocker As New dTrnLocker
        Dim aDt As New DataTable
        Dim vOffLineInd As Boolean
        Dim vAccountNumber As Double
        Dim objDailyTransaction As dDailytransactions
        Try
            ' VB gives And higher precedence than Or. The middle group therefore reads as main
            ' transaction, or provision with an Insert update mode. PostOffLine must be False in
            ' either case.
            If CType(mvarVoucherType, Integer) = 156 And _
               (TrnProcessType = TransProcessEnum.TP_MainTransaction Or TrnProcessType = TransProcessEnum.tpProvision And UpdateMode = DataUpdateEnum.Insert) _
                              And PostOffLine = False Then

                With LockerDetails
                    ' Copies the account, branch, auto number and date into LockerDetails before
                    ' saving, so the locker row is keyed to this transaction. A failed save adds
                    ' Trn0334 to ErrorStr.
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .Auto_Renamed = TrnAuto
                    .TrnDate = TrnDate
                    UpdateLockerDetails = .InsertUpdateRecord(UpdateMode)
                    If UpdateLockerDetails = False Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.TransResource, "Trn0334") & "|"
                    End If
                End With
            End If


            ' Because of operator precedence, this step runs when the stage is provision and the
            ' offline indicator is not oimOffLineNStatus, or whenever PostOffLine is True,
            ' whatever the stage.
            If CType(mvarVoucherType, Integer) = 156 And _
                (TrnProcessType = TransProcessEnum.tpProvision And mvarOffLineInd <> OffLineIndEnum.oimOffLineNStatus Or PostOffLine = True) Then
                objDailyTransaction = New dDailytransactions
                ' AcNo is captured before the rent and penal voucher generators run and is
                ' restored afterwards. The transaction therefore keeps its own account number even
                ' if those routines change it.
                vAccountNumber = AcNo
                GeneratePLLockerRentVoucherTem()
                GenerateLockerPenalVoucher()
                ' The last argument is the day after PeriodTo. For example, a period ending on the
                ' 30th of a 30-day month passes the 1st of the next month.
                UpdateLockerDetails = objDailyTransaction.UpdateLockerDetails(mvarBranchCode, VoucherTypesEnum.Locker, TransProcessEnum.tpProvision, mvarAuto, CDate(mvarTrnDate), LockerDetails.Acno, LockerDetails.LockerType, LockerDetails.LockerNumber, 1, mvarAmount, VB.DateAdd(DateInterval.Day, 1, LockerDetails.PeriodTo))
                AcNo = vAccountNumber
            End If
            If CType(mvarVoucherType, Integer) = 156 And TrnProcessType = TransProcessEnum.Authorisation Then
                objTrnLocker = New dTrnLocker
                aDt = objTrnLocker.GetRecord(BranchCode, CDate(TrnDate), TrnAuto)
                If aDt.Rows.Count <> 0 Then
                    ' DataRow.Delete only marks the row as Deleted; it does not remove it. The
                    ' table handed to InsertUpdateRecord therefore still carries the row, in that
                    ' state.
                    aDt.Rows(0).Delete()
                    objTrnLocker.InsertUpdateRecord(aDt)
                End If
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Splits one inter-branch entry into several new records whose amounts must add up to the
    ''' original. Zero amounts are skipped, and the original is then marked as split and everything
    ''' is saved.
    ''' </summary>
    Public Function SplitEntry(ByVal pBranchCode As Integer, ByVal pCode As Integer, ByVal pyear As Integer, ByVal pNumber As Integer, ByVal pDailyAuto As Integer _
    , ByVal pIBITDate As Object, ByVal issueOpr As Integer, ByVal pSplitAmount() As Decimal) As Boolean
        SplitEntry = True
        Dim aDt As DataTable
        Dim aDaily As dIBIT
        Dim pAmount(0) As Object
        Dim i As Short
        Dim pIBITorg As IBITOrgRespEnum
        Dim objDaily As dDailytransactions
        Dim TotalSplitAmount As Decimal
        Dim pTemp As Object
        Try
            aDt = New DataTable
            aDaily = New dIBIT
            pTemp = Nothing
            objDaily = New dDailytransactions

            ReDim pAmount(UBound(pSplitAmount))
            aDaily = New dIBIT
            objDaily = New dDailytransactions
            ' Loads the transaction from the daily table first. If it is not found there, the
            ' transaction is read from the monthly table, and the properties are filled only when
            ' that lookup returns a row.
            If GetRecord(pBranchCode, pIBITDate, pDailyAuto) = False Then
                rsMain = objDaily.GetRecForIBITFromMthly(pBranchCode, CDate(pIBITDate), pDailyAuto)
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                End If
            End If
            ' The working date is fetched for BranchCode, which may already have been set by the
            ' FillProperties call above. That date becomes the date of every new split record.
            pTemp = FetchWorkingDate(BranchCode)
            aDt = aDaily.GetRecord(pBranchCode, pCode, pyear, pNumber)
            ' The parts are copied into an Object array and totalled as Decimal. For example,
            ' parts of 600, 400 and 0 give 1000.
            For i = 0 To UBound(pSplitAmount)
                pAmount(i) = pSplitAmount(i)
                TotalSplitAmount = TotalSplitAmount + CType(pAmount(i), Decimal)
            Next

            ' The parts must add up exactly to the stored amount of the first row returned. A
            ' stored 1000 split as 600 and 300 sums to 900, which replaces ErrorStr with Trn0337
            ' and returns False. If no row is found, Rows(0) throws, and the error is rethrown.
            If TotalSplitAmount <> aDt.Rows(0).Item("Amount") Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0337")
                SplitEntry = False
                Exit Function
            End If

            ' CrDr values below 4 select the response-side record; 4 and above select the
            ' originating side.
            If CType(CrDr, Integer) < 4 Then
                pIBITorg = IBITOrgRespEnum.iorIBITResp
            Else
                pIBITorg = IBITOrgRespEnum.iorIBITOrg
            End If
            ' The original record is loaded before the loop. Each split insert therefore inherits
            ' every field not reassigned below, and points back to the original through
            ' SplitIBITnumber.
            IBIT.GetRecord(pBranchCode, pCode, pyear, pNumber, pIBITorg)
            For i = 0 To UBound(pSplitAmount)
                With aDt
                    If pAmount(i) = 0 Then
                    Else
                        IBIT.SplitIBITnumber = pNumber
                        IBIT.Amount = CType(pAmount(i), Decimal)
                        IBIT.IBITdate = pTemp
                        IBIT.DailyAuto = 0
                        IBIT.CurrencyAmount = CType(pAmount(i), Decimal)
                        IBIT.Status = 10
                        IBIT.IssueOperator = issueOpr
                        IBIT.InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End With
            Next
            ' The original is reloaded, because the loop overwrote the loaded fields. It is then
            ' flagged with IsEntrySplit 2, and SaveAll runs only if that update succeeds.
            If IBIT.GetRecord(pBranchCode, pCode, pyear, pNumber, pIBITorg) Then
                IBIT.IsEntrySplit = 2
                IBIT.IssueOperator = issueOpr
                If IBIT.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Me.SaveAll()
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SpliEntry", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one passbook row keyed by this transaction's auto number, date, branch, account and
    ''' deposit number. It returns the insert's own result.
    ''' </summary>
    Private Function MakeEntryInTrnPassBook() As Boolean

        Dim objPassBook As New bTrnPassBook

        Try

            objPassBook = New bTrnPassBook
            With objPassBook
                .AutoID = TrnAuto
                .TrnDate = TrnDate
                .BranchCode = BranchCode
                .Acno = AcNo
                .DepositNumber = DepositNumber
                MakeEntryInTrnPassBook = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MakeEntryInTrnPassBook", g_modName)
        End Try

    End Function

#End Region

#Region "Checks During Posting"

    ''' <summary>
    ''' An account whose master already records a LastOperationDate is treated as not new, without
    ''' querying storage. Only when the account, its master or that date is missing does the data
    ''' layer decide.
    ''' </summary>
    Private Function IsFirstTrnEntryofTheAc(ByVal dblAcNo As Double) As Boolean
        Dim dailyAccount As New dDailytransactions
        Try
            dailyAccount = New dDailytransactions
            If Not myAccount Is Nothing Then
                If Not myAccount.AccountMaster Is Nothing Then
                    If (Not IsDateNull(myAccount.AccountMaster.LastOperationDate)) Then
                        Return False
                    End If
                End If
            End If

            Return dailyAccount.IsFirstTrnEntryofTheAc(dblAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFirstTrnEntryofTheAc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the code's own groups of CrDr values: 1 and 4 for cash, 2 and 5 for cheques, 3 and 6
    ''' for transfers. The mode's flag on the account type decides between a minimum-amount check
    ''' and an outright rejection. Messages are appended rather than returned early, and a missing
    ''' account type fails with Trn0347.
    ''' </summary>
    Private Function isTrnValidForFirstEntry(ByVal intAcType As Short, ByVal intCrDr As Short, ByVal lgTrnBranch As Integer, ByVal crTrnAmount As Decimal, ByVal pCurrencyCode As String) As Boolean
        Dim objType As New bAccountType
        Try
            isTrnValidForFirstEntry = True
            objType = New bAccountType
            If objType.GetRecord(intAcType, pCurrencyCode) = True Then
                If intCrDr = 1 Or intCrDr = 4 Then
                    If objType.FirstEntryCashAllowed = 1 Then
                        'checking for cash minimum limit
                        If crTrnAmount < objType.MinFirstEntryCashAmt Then
                            isTrnValidForFirstEntry = False
                            ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0344") & "|"
                        End If

                    ElseIf objType.FirstEntryCashAllowed = 0 Or objType.FirstEntryTrfAllowed = 1 Or objType.FirstEntryClgAllowed = 1 Then
                        'trn not allowed through cash
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0640") & "|"
                        isTrnValidForFirstEntry = False
                    End If
                End If
                If intCrDr = 2 Or intCrDr = 5 Then
                    If objType.FirstEntryClgAllowed = 1 Then
                        'cheking for minimum limit for cheque transactions
                        If crTrnAmount < objType.MinFirstEntryClgAmt Then
                            isTrnValidForFirstEntry = False
                            ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0345") & "|"
                        End If
                    ElseIf objType.FirstEntryClgAllowed = 0 Or objType.FirstEntryCashAllowed = 1 Or objType.FirstEntryTrfAllowed = 1 Then
                        'no point of cheques transactions
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0642") & "|"
                        isTrnValidForFirstEntry = False
                    End If
                End If
                If intCrDr = 3 Or intCrDr = 6 Then
                    If objType.FirstEntryTrfAllowed = 1 Then
                        'checking for transfer minimum limit
                        If crTrnAmount < objType.MinFirstEntryTrfAmt Then
                            isTrnValidForFirstEntry = False
                            ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0346") & "|"
                        End If
                    ElseIf objType.FirstEntryTrfAllowed = 0 Or objType.FirstEntryCashAllowed = 1 Or objType.FirstEntryClgAllowed = 1 Then
                        'no point of transfer transactions
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0641") & "|"
                        isTrnValidForFirstEntry = False
                    End If
                End If
            Else
                isTrnValidForFirstEntry = False
                ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0347") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidForFirstEntry", g_modName)
        Finally
            objType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Codes below 4 are checked against the credit limits and codes above 3 against the debit
    ''' limits; the two tests cannot both match one code. An account type that is not found leaves
    ''' the result True.
    ''' </summary>
    Private Function isTrnValidDuringNewAcPeriod(ByVal intAcType As Short, ByVal intCrDr As Short, ByVal crAmount As Decimal, ByVal lgTrnBranch As Integer, ByVal pCurrencyCode As String) As Boolean
        Dim objType As New bAccountType
        Try
            isTrnValidDuringNewAcPeriod = True
            objType = New bAccountType
            If objType.GetRecord(intAcType, pCurrencyCode) = True Then
                'checking new ac period cr trn limits for cash
                If intCrDr <> 2 And intCrDr < 4 Then
                    If crAmount > objType.CrCashTrnsLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0348") & "|"
                    End If

                    'checking new ac period cr trn limits for other modes
                ElseIf intCrDr < 4 Then
                    If crAmount > objType.CrOtherLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0349") & "|"
                    End If
                End If

                'checking new ac period dr trn limits for cash
                If intCrDr <> 5 And intCrDr > 3 Then
                    If crAmount > objType.DrCashTrnsLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0350") & "|"
                    End If

                    'checking new ac period dr trn limits for other modes
                ElseIf intCrDr > 3 Then
                    If crAmount > objType.DrOtherLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0351") & "|"
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidDuringNewAcPeriod", g_modName)
        Finally
            objType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the limit details as one "^"-separated string and takes the tenth field (index 9) as
    ''' the insurance expiry. A non-empty string with fewer fields makes the index throw, and the
    ''' error is rethrown.
    ''' </summary>
    Private Function isInsuranceExpired(ByVal dblAcNo As Double, ByVal lgTrnBranch As Integer) As Boolean
        Dim strLimitDetails As String = ""
        Dim vInsuranceExpiry As Object = Nothing
        Dim vLimitDetails As Object
        Dim workingDate As Object
        Dim limitAccount As dLimitAccount
        Try
            isInsuranceExpired = False
            workingDate = FetchWorkingDate(lgTrnBranch)
            limitAccount = New dLimitAccount
            strLimitDetails = limitAccount.GetLimitDetailsList(dblAcNo, lgTrnBranch, workingDate)
            If Not strLimitDetails = "" Then
                vLimitDetails = Split(strLimitDetails, "^")
                vInsuranceExpiry = vLimitDetails(9)
                If Not vInsuranceExpiry = "" Then
                    ' The comparison is strict. A working date one day after the expiry returns
                    ' True, while the expiry day itself still returns False. An empty details
                    ' string or an empty expiry field also gives False.
                    If CDate(workingDate) > CDate(vInsuranceExpiry) Then
                        Return True
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isInsuranceExpired", g_modName)
        Finally
            limitAccount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False, adding Trn0352, only when the account type is found and its
    ''' DrAllowedAfterInsExpired flag is 0. If the type is not found, the result stays True.
    ''' </summary>
    Private Function isDrTrnAllowedAfterInsExp(ByVal intAcType As Short, ByVal pCurrencyCode As String) As Boolean
        Dim objType As New bAccountType
        Try
            isDrTrnAllowedAfterInsExp = True
            objType = New bAccountType
            If objType.GetRecord(intAcType, pCurrencyCode) Then
                If objType.DrAllowedAfterInsExpired = 0 Then
                    'trn not allowed if dr allowed after insurance expiry 
                    'is set as no in account type master
                    isDrTrnAllowedAfterInsExp = False
                    ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0352") & "|"
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isDrTrnAllowedAfterInsExp", g_modName)
        Finally
            objType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's back-dated transaction list only when it has rows. Both a Nothing
    ''' result and an empty table become Nothing, so callers need to test for Nothing alone.
    ''' </summary>
    Public Function GetListForBackDatedTrn(ByVal lgBranchId As Integer, ByVal vTrnDate As Object, ByVal crTrnAmount As Decimal, ByVal intCrDr As Short, ByVal intTrnType As TransactionTypeEnum) As DataTable
        Dim objDailyTrn As New dDailytransactions
        Dim dtTemp As New DataTable
        Try
            objDailyTrn = New dDailytransactions
            dtTemp = objDailyTrn.GetListForBackDatedTrn(lgBranchId, vTrnDate, crTrnAmount, intCrDr, intTrnType)

            If dtTemp Is Nothing Then
                Return Nothing
            End If
            If dtTemp.Rows.Count <> 0 Then
                Return dtTemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBackDatedTrn", g_modName)
        End Try
    End Function

#End Region


End Class
