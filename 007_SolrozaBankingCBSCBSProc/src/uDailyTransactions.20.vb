' Keeps locker records in step with locker vouchers, splits an inter-branch (IBIT) entry into
' child entries, and checks an entry against account-type rules for first entries, new-account
' limits and insurance expiry. It also writes passbook rows and moves a past entry from one
' account to another as a pair of transfer entries. The methods share the object's current
' transaction properties, such as AcNo, Amount, CrDr, TrnDate and Auto_Renamed. Inserting methods
' set these properties first and then call InsertUpdateRecord and SaveAll, so the order of
' assignment matters. The validation methods append "|"-separated messages to ErrorStr, while
' SplitEntry and MakeBackDatedCorrectionEntries overwrite it.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DBInterface
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Property"
    ''' <summary>
    ''' Each branch acts only on a Locker voucher, and which branch runs depends on TrnProcessType.
    ''' The result is True when no branch fails. A failed lookup or save appends a message to
    ''' ErrorStr and leaves through Exit Function, so the result stays False.
    ''' </summary>
    Private Function UpdateLockerDetails(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim oLocker As New bLocker
            Dim oLockerAccount As New bLockerAccount
            Dim objTrnLocker As New dTrnLocker
            Dim rsTrnLocker As New DataTable
            Dim intLockerNo As Integer
            Dim decAmount As Decimal
            Dim strLockerType As String

            ' The entry phase runs only for online entry, so rows posted offline are handled later
            ' by the day-closing branch when PostOffLine is set.
            If mvarVoucherType = VoucherTypesEnum.Locker And TrnProcessType = TransProcessEnum.Entry _
                And PostOffLine = False Then
                ' The branch fills only the key fields (account, branch, auto number, date).
                ' Locker type, number and period must already be on LockerDetails, because the
                ' day-closing branch reads them.
                If LockerDetails Is Nothing Then
                    LockerDetails = New bTrnLocker
                End If

                With LockerDetails
                    .AcNo = mvarAcNo
                    .BranchCode = BranchCode
                    .Auto_Renamed = Auto_Renamed
                    .TrnDate = TrnDate

                    ' UpdateMode comes from the caller unchanged, so the same call serves both
                    ' insert and update of the locker transaction row.
                    If .InsertUpdateRecord(UpdateMode) = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0334") & "|"
                        Exit Function
                    End If
                End With
            End If

            ' Not binds before And, and And binds before Or, so the bracket reads as (DayClosing
            ' And not offline) Or PostOffLine. For example, an offline entry at day closing is
            ' skipped unless PostOffLine is True.
            If mvarVoucherType = VoucherTypesEnum.Locker And (TrnProcessType = TransProcessEnum.DayClosing _
                And Not mvarOffLineInd = OffLineIndEnum.igOffLine Or PostOffLine = True) Then

                oLocker = New bLocker()
                oLockerAccount = New bLockerAccount()

                ' The locker is looked up by the branch taken from the account number plus the
                ' type and number held in LockerDetails. It matches only when its status is
                ' occupied, so a free locker fails with Trn0335.
                If oLocker.GetRecord(gBranchCode(mvarAcNo), LockerDetails.LockerType, LockerDetails.LockerNumber,
                    bLocker.eLockerStatus.eOccupied) = True Then
                    ' Rent paid accumulates: for example, 1200 already paid plus an Amount of 300
                    ' gives 1500. The due date moves to the end of the period just paid for.
                    oLocker.RentPaid = oLocker.RentPaid + Amount
                    oLocker.RentPaidDate = TrnDate
                    oLocker.RentDueDate = LockerDetails.PeriodTo

                    oLocker.InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0335") & "|"
                    Exit Function
                End If

                ' The locker account record is keyed by account number alone, and only its
                ' rent-paid date changes here.
                If oLockerAccount.GetRecord(mvarAcNo) = True Then
                    oLockerAccount.RentPaidDate = TrnDate

                    oLockerAccount.InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0336") & "|"
                    Exit Function
                End If
            End If

            ' Reversal removes the locker transaction row keyed by branch, date and auto number.
            ' The deletion is persisted by passing the table back to InsertUpdateRecord.
            If mvarVoucherType = VoucherTypesEnum.Locker And TrnProcessType = TransProcessEnum.Reversal Then
                objTrnLocker = New dTrnLocker
                rsTrnLocker = objTrnLocker.GetRecord(BranchCode, TrnDate, Auto_Renamed, "")

                If rsTrnLocker.Rows.Count <> 0 Then
                    rsTrnLocker.Rows(0).Delete()
                    objTrnLocker.InsertUpdateRecord(rsTrnLocker)
                End If
            End If

            If mvarVoucherType = VoucherTypesEnum.Locker And TrnProcessType = TransProcessEnum.Deletion Then
                objTrnLocker = New dTrnLocker
                rsTrnLocker = objTrnLocker.GetRecord(BranchCode, TrnDate, Auto_Renamed, "")
                If rsTrnLocker.Rows.Count <> 0 Then
                    ' Type, number and amount are read before Delete, because a DataRow marked
                    ' deleted no longer lets its current values be read.
                    strLockerType = rsTrnLocker.Rows(0).Item("LockerType").ToString
                    ' Val yields 0 for text that does not start with a number.
                    intLockerNo = Val(rsTrnLocker.Rows(0).Item("LockerNumber").ToString)
                    decAmount = Val(rsTrnLocker.Rows(0).Item("Amount").ToString)

                    rsTrnLocker.Rows(0).Delete()
                    objTrnLocker.InsertUpdateRecord(rsTrnLocker)

                    ' Once the row is gone, its effect on the locker is undone using the values
                    ' saved above.
                    objTrnLocker.ReverseLockerDetails(BranchCode, AcNo, strLockerType, intLockerNo, decAmount)
                End If
            End If

            Return True
        Catch ex As Exception
            ' Any exception is wrapped with the method and module name and rethrown to the caller.
            Throw LANVOVEXError(ex, "UpdateLockerDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The parent entry is loaded into this object. The split amounts must add up exactly to the
    ''' IBIT amount. One unauthorised entry is then inserted per nonzero split, and the IBIT is
    ''' flagged as split. When no IBIT record exists, the function returns True without inserting
    ''' anything.
    ''' </summary>
    Public Function SplitEntry(ByVal pBranchCode As Integer, ByVal pCode As Integer, ByVal pyear As Integer, ByVal pNumber As Integer, ByVal pDailyAuto As Integer, ByVal pIBITDate As Object, ByVal ParamArray pSplitAmount() As Object) As Boolean

        Try
            Dim i As Short
            Dim rsMRec As New DataTable
            Dim rsSplitAmt() As Object
            Dim totSplitAmount As Decimal
            Dim rsIBIT As New dIBIT
            Dim objTrn As New dDailytransactions
            Dim intIBITOrgResp As IBITOrgRespEnum
            Dim dtCurrentWorkingDate As Object
            dtCurrentWorkingDate = Nothing
            SplitEntry = True

            ' The working array gets the same upper bound as the ParamArray, so the indexes match
            ' one to one.
            ReDim rsSplitAmt(UBound(pSplitAmount))

            rsIBIT = New dIBIT
            objTrn = New dDailytransactions
            ' On success GetRecord fills this object's properties from the daily entry keyed by
            ' branch, IBIT date and auto number. Otherwise the monthly store is read into rsMain.
            If GetRecord(pBranchCode, CDate(pIBITDate), pDailyAuto, Nothing) Then
                'Record eixst for this entry ____
            Else
                'some error fired fetching from but record found in monthly ___
                rsMain = objTrn.GetRecForIBITFromMthly(pBranchCode, CDate(pIBITDate), pDailyAuto, "", Nothing)
                If rsMain.Rows.Count = 0 Then
                    FillProperties()
                End If
            End If

            dtCurrentWorkingDate = FetchWorkingDate(BranchCode)


            rsMRec = rsIBIT.GetRecord(pBranchCode, pCode, pyear, pNumber, Nothing)

            ' A missing table and an empty table both leave with the True set earlier, so the
            ' caller treats the IBIT as a normal one.
            If (rsMRec Is Nothing) Then
                Exit Function 'Now processing as normal iBit
            Else
                If (rsMRec.Rows.Count = 0) Then
                    'This i-bit is not present in monthly also.. Process as a new entry
                    Exit Function
                End If
            End If

            ' For example, splits 400, 0 and 600 give a total of 1000.
            For i = 0 To UBound(pSplitAmount)
                rsSplitAmt(i) = pSplitAmount(i)
                totSplitAmount = totSplitAmount + rsSplitAmt(i)
            Next i

            ' The match must be exact. On a mismatch ErrorStr is overwritten, the result becomes
            ' False, and control jumps to Exit_fun.
            If totSplitAmount = rsMRec.Rows(0).Item("Amount") Then
            Else
                'Error ';Total of split i-bit not equal to parent i-bit amount
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0337")
                SplitEntry = False
                GoTo Exit_fun
            End If

            ' Natures numbered below CashWithdrawal select the paying side, and all others select
            ' the transfer side. That side decides which IBIT record is loaded.
            If CrDr < TransactionNatureEnum.CashWithdrawal Then
                intIBITOrgResp = IBITOrgRespEnum.enuPaying
            Else
                intIBITOrgResp = IBITOrgRespEnum.enuTransfer
            End If

            ' The IBIT property is loaded before the loop, so each insert below carries its detail
            ' together with the parent number as SplitIBITnumber.
            IBIT.GetRecord(pBranchCode, pCode, pyear, pNumber, intIBITOrgResp, Nothing)
            For i = 0 To UBound(pSplitAmount)
                With rsMRec
                    ' A zero split produces no entry, so 400, 0, 600 inserts two entries of 400
                    ' and 600.
                    If rsSplitAmt(i) = 0 Then
                    Else
                        IBIT.SplitIBITnumber = pNumber
                        ' The auto number is reset to 0 before each insert, as the second leg of
                        ' MakeBackDatedCorrectionEntries also does. Each entry is unauthorised
                        ' with no supervisor and the IBIT status Closed.
                        Auto_Renamed = 0
                        Amount = rsSplitAmt(i)
                        Authorised = AuthorisedEnum.UnAuthorised
                        Supervisor = 0
                        ' The narration is "Split Against ", then the IBIT date as day/abbreviated
                        ' month/four-digit year, then "/" and the parent IBIT number.
                        Particulars = "Split Against " & VB6.Format(pIBITDate, "DD/MMM/YYYY") & "/" & pNumber
                        IBIT.Status = StatusEnum.Closed
                        ' Split entries take the current working date of the given branch, not the
                        ' date of the parent entry.
                        TrnDate = FetchWorkingDate(pBranchCode)
                        InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End With
            Next i

            ' The IBIT is re-read after the inserts and marked as split. SaveAll runs only when
            ' that update succeeds.
            If IBIT.GetRecord(pBranchCode, pCode, pyear, pNumber, intIBITOrgResp, Nothing) Then
                IBIT.IsEntrySplit = YesNoEnum.Yes
                If IBIT.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    SaveAll()
                End If
            End If

        Catch ex As Exception

        End Try
' Target of the GoTo on an amount mismatch, which skips every insert.
Exit_fun:
    End Function


    ''' <summary>
    ''' The passbook row takes its auto number, date, branch, account and deposit number from the
    ''' entry this object holds at the call. It therefore links to whatever Auto_Renamed holds then.
    ''' The result is the outcome of the insert.
    ''' </summary>
    Private Function MakeEntryInTrnPassBook() As Boolean
        Try
            Dim objPassBook As New bTrnPassBook()
            objPassBook = New bTrnPassBook
            With objPassBook
                .AutoID = Auto_Renamed
                .TrnDate = TrnDate
                .BranchCode = BranchCode
                .Acno = AcNo
                .DepositNumber = DepositNumber
                MakeEntryInTrnPassBook = .InsertUpdateRecord(DataUpdateEnum.Insert)

            End With
            objPassBook = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer with the account number and returns its answer unchanged.
    ''' </summary>
    Private Function IsFirstTrnEntryofTheAc(ByVal dblAcNo As Double) As Boolean
        Try
            Dim objDailyTransClass As New dDailytransactions

            objDailyTransClass = New dDailytransactions
            IsFirstTrnEntryofTheAc = objDailyTransClass.IsFirstTrnEntryofTheAc(dblAcNo)
            objDailyTransClass = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The result starts as True and is cleared by any failed rule. Each rule family (cash,
    ''' clearing, transfer) is checked only when the account type's allowed flag is nonzero. For
    ''' example, with MinFirstEntryCashAmt 500, a first cash deposit of 300 fails with Trn0344.
    ''' </summary>
    Private Function isTrnValidForFirstEntry(ByVal intAcType As Short, ByVal intCrDr As Short,
                                             ByVal lgTrnBranch As Integer, ByVal crTrnAmount As Decimal,
                                             pCurrencyCode As String) As Boolean
        Try
            Dim objAccType As New bAccountType

            isTrnValidForFirstEntry = True

            objAccType = New bAccountType
            ' The account type is read by type code and currency, so the same type can carry
            ' different minimums per currency.
            If objAccType.GetRecord(intAcType, pCurrencyCode) = True Then
                If (intCrDr = TransactionNatureEnum.CashDeposit Or intCrDr = TransactionNatureEnum.CashWithdrawal) _
                    And objAccType.FirstEntryCashAllowed <> 0 Then
                    If crTrnAmount < objAccType.MinFirstEntryCashAmt Then
                        isTrnValidForFirstEntry = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0344") & "|"
                    End If
                End If

                If (intCrDr = TransactionNatureEnum.enuClgProcessingDr Or intCrDr = TransactionNatureEnum.enuClgProcessingCr) _
                    And objAccType.FirstEntryClgAllowed <> 0 Then
                    If crTrnAmount < objAccType.MinFirstEntryClgAmt Then
                        isTrnValidForFirstEntry = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0345") & "|"
                    End If
                End If

                ' The same rule as the cash and clearing checks, written with nested Ifs:
                ' transfers below MinFirstEntryTrfAmt fail with Trn0346.
                If intCrDr = TransactionNatureEnum.TransferCredit Or intCrDr = TransactionNatureEnum.TransferDebit Then
                    If objAccType.FirstEntryTrfAllowed <> 0 Then
                        If crTrnAmount < objAccType.MinFirstEntryTrfAmt Then
                            isTrnValidForFirstEntry = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                     "Trn0346") & "|"
                        End If
                    End If
                End If
            Else
                ' An account type that cannot be found fails the check outright with Trn0347.
                isTrnValidForFirstEntry = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0347") & "|"
            End If
            objAccType = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The amount is compared against the account type's limits for a new account. Credit natures
    ''' use credit limits and debit natures use debit limits, and clearing uses the "other" limit
    ''' instead of the cash limit. When the account type is not found, the result stays True with no
    ''' message.
    ''' </summary>
    Private Function isTrnValidDuringNewAcPeriod(ByVal intAcType As Short, ByVal intCrDr As Short,
                ByVal crAmount As Decimal, ByVal lgTrnBranch As Integer, pCurrencyCode As String) As Boolean
        Try
            Dim objAccType As New bAccountType

            isTrnValidDuringNewAcPeriod = True

            objAccType = New bAccountType
            If objAccType.GetRecord(intAcType, pCurrencyCode) = True Then
                ' Codes below CashWithdrawal count as credits here. A clearing credit falls to the
                ' ElseIf and is held to CrOtherLimit, while every other credit is held to
                ' CrCashTrnsLimit.
                If intCrDr <> TransactionNatureEnum.enuClgProcessingCr And intCrDr < TransactionNatureEnum.CashWithdrawal Then
                    If crAmount > objAccType.CrCashTrnsLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0348") & "|"
                    End If
                ElseIf intCrDr < TransactionNatureEnum.CashWithdrawal Then
                    If crAmount > objAccType.CrOtherLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0349") & "|"
                    End If
                End If

                ' Codes above TransferCredit count as debits. For example, with DrCashTrnsLimit
                ' 10000, a withdrawal of 12000 fails with Trn0350, while a clearing debit is held
                ' to DrOtherLimit instead.
                If intCrDr <> TransactionNatureEnum.enuClgProcessingDr And intCrDr > TransactionNatureEnum.TransferCredit Then
                    If crAmount > objAccType.DrCashTrnsLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0350") & "|"
                    End If
                ElseIf intCrDr > TransactionNatureEnum.TransferCredit Then
                    If crAmount > objAccType.DrOtherLimit Then
                        isTrnValidDuringNewAcPeriod = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                 "Trn0351") & "|"
                    End If
                End If
            End If
            objAccType = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The limit details come back as one "^"-separated string for the account on the branch's
    ''' working date. An empty string, or an empty expiry field, means not expired, and the result
    ''' stays False.
    ''' </summary>
    Private Function isInsuranceExpired(ByVal dblAcNo As Double, ByVal lgTrnBranch As Integer) As Boolean
        Try
            Dim objLimit As dLimitAccount
            Dim strLimitDetail As String
            Dim arrLimitDetail As Object = Nothing
            Dim dtInsExpDate As Object

            Dim dtCurrenWorkingDate As Object = Nothing


            dtCurrenWorkingDate = FetchWorkingDate(lgTrnBranch)
            objLimit = New dLimitAccount
            strLimitDetail = objLimit.GetLimitDetailsList(dblAcNo, lgTrnBranch, dtCurrenWorkingDate, False, False, False)
            If strLimitDetail <> "" Then
                arrLimitDetail = Split(strLimitDetail, "^")
                ' Field index 9 of the split string is used as the insurance expiry date.
                dtInsExpDate = arrLimitDetail(9)
                If dtInsExpDate = "" Then
                Else
                    ' Expiry is strict: on the expiry day itself the insurance is still valid, and
                    ' it counts as expired from the following working day.
                    If CDate(dtCurrenWorkingDate) > CDate(dtInsExpDate) Then
                        isInsuranceExpired = True
                        Exit Function
                    End If
                End If
            End If
            objLimit = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The result is True unless the account type is found and its DrAllowedAfterInsExpired flag is
    ''' No. In that case Trn0352 is appended.
    ''' </summary>
    Private Function isDrTrnAllowedAfterInsExp(ByVal intAcType As Short, pCurrencyCode As String) As Boolean
        Try
            Dim objAccType As New bAccountType

            isDrTrnAllowedAfterInsExp = True

            objAccType = New bAccountType
            If objAccType.GetRecord(intAcType, pCurrencyCode) Then
                If objAccType.DrAllowedAfterInsExpired = YesNoEnum.No Then
                    isDrTrnAllowedAfterInsExp = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                             "Trn0352") & "|"
                End If
            End If
            objAccType = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The original entry is moved to another account by two transfer entries dated on the current
    ''' working date. The first leg reverses the entry on the old account and the second repeats it
    ''' on the new account, both valued at the new effective date. On success strRtnAutoNos receives
    ''' both auto numbers and the result is True.
    ''' </summary>
    Public Function MakeBackDatedCorrectionEntries(ByVal dblOldAcno As Double, ByVal lgOrgRecNo As Integer,
                        ByVal lgOrgBranchId As Integer, ByVal vOrgTrnDate As Object,
                        ByVal dblNewAcno As Double, ByVal vNewEffectiveDate As Object,
                        ByVal strParticulars As String, ByVal lgBranchId As Integer,
                        ByVal lgOpr As Integer, ByVal lgEntryNode As Integer, ByRef strRtnAutoNos As String) As Boolean
        Try

            Dim oDailyProcess As New dDailytransactions
            Dim oBusinessComponent As New BusinessCommon
            Dim ocrRec As Decimal
            Dim intCrDr As Short
            Dim lg1stEntryAcType As Short
            Dim strReturn As String
            Dim lgChqNo As Integer
            Dim vChqDt As Object

            Dim rsFor2ndEntry As New DataTable
            Dim strFor2ndEntryParticulars As String = ""
            Dim dtCurrenWorkingDate As Object = Nothing
            MakeBackDatedCorrectionEntries = False
            oDailyProcess = New dDailytransactions
            oBusinessComponent = New BusinessCommon

            ' The old account's type is read from cmAcType after gAcBAT succeeds for that account.
            If oBusinessComponent.gAcBAT(dblOldAcno) Then
                lg1stEntryAcType = oBusinessComponent.cmAcType
            End If
            dtCurrenWorkingDate = FetchWorkingDate(lgBranchId)
            ' An original dated before the branch's working date is read from the monthly store,
            ' and one dated on or after it is read from the daily store.
            If CDate(vOrgTrnDate) < CDate(dtCurrenWorkingDate) Then
                rsFor2ndEntry = oDailyProcess.GetRecordFromMonthly(lgOrgBranchId, CDate(vOrgTrnDate), lgOrgRecNo, "", Nothing, False)
            Else
                rsFor2ndEntry = oDailyProcess.GetRecord(lgOrgBranchId, CDate(vOrgTrnDate), lgOrgRecNo, "", Nothing)
            End If


            ' When the original entry is not found, ErrorStr is overwritten with Trn0353 and the
            ' result stays False.
            If rsFor2ndEntry.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0353") 'Record not found'
                Exit Function
            End If

            ' A null cheque number becomes 0 and a null cheque date becomes an empty string, so
            ' the narration below can be built without nulls.
            lgChqNo = IIf(IsDBNull(rsFor2ndEntry.Rows(0).Item("ChequeNumber")) = True, 0, rsFor2ndEntry.Rows(0).Item("ChequeNumber"))
            vChqDt = IIf(IsDBNull(rsFor2ndEntry.Rows(0).Item("ChequeDate")) = True, "", rsFor2ndEntry.Rows(0).Item("ChequeDate"))
            intCrDr = rsFor2ndEntry.Rows(0).Item("CrDr")
            ocrRec = rsFor2ndEntry.Rows(0).Item("Amount")

            ' The narration appends the original transaction number and cheque details to the
            ' caller's text, and the whole result is cut to 100 characters.
            strFor2ndEntryParticulars = Left(strParticulars & " TrnNo:" & lgOrgRecNo & " ChqNo:" & lgChqNo & " ChqDt:" &
                                             vChqDt, 100)

            rsFor2ndEntry = Nothing

            'Make entry with 1ST Party Account
            AcNo = dblOldAcno
            AcType = lg1stEntryAcType
            BranchCode = lgBranchId
            Particulars = strFor2ndEntryParticulars

            ' The first leg takes the opposite side of the original: an original credit nature
            ' (below CashWithdrawal) becomes a transfer debit on the old account, and any other
            ' nature becomes a transfer credit.
            If intCrDr < TransactionNatureEnum.CashWithdrawal Then
                CrDr = TransactionNatureEnum.TransferDebit
                TrnType = TransactionNatureEnum.TransferDebit
            Else
                CrDr = TransactionNatureEnum.TransferCredit
                TrnType = TransactionNatureEnum.TransferCredit
            End If


            Amount = ocrRec
            EntryNode = lgEntryNode
            Operator_Renamed = lgOpr
            VoucherType = VoucherTypesEnum.OTHERSVOUCHER
            VoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE
            ' Value date and transaction date differ on purpose: the entry is posted today but
            ' takes effect from the new effective date.
            ValueDate = vNewEffectiveDate
            TrnDate = dtCurrenWorkingDate
            TrnProcessType = TransProcessEnum.Entry

            ' When the original had no cheque date, the working date is used as the cheque date.
            If vChqDt = "" Then
                ChequeDate = dtCurrenWorkingDate
            End If

            ' Validation runs only for the first leg. The second leg reuses the same amount,
            ' narration, dates and voucher settings.
            If Not IsValid() Then
                Exit Function
            End If

            If (InsertUpdateRecord(DataUpdateEnum.Insert) = False) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                  "Trn0355") 'Error fired during updation'
                Exit Function
            End If

            'Make entry with 2nd Party Account
            strReturn = Auto_Renamed

            If oBusinessComponent.gAcBAT(dblNewAcno) Then
                lg1stEntryAcType = oBusinessComponent.cmAcType
            End If

            ' Only the account, account type, nature and auto number change for the second leg.
            ' Everything else carries over from the first leg, so both legs carry the same amount.
            AcNo = dblNewAcno
            AcType = lg1stEntryAcType

            ' The second leg takes the original's side on the new account. Because both legs carry
            ' the same amount, the pair balances.
            If intCrDr < TransactionNatureEnum.CashWithdrawal Then
                CrDr = TransactionNatureEnum.TransferCredit
                TrnType = TransactionNatureEnum.TransferCredit
            Else
                CrDr = TransactionNatureEnum.TransferDebit
                TrnType = TransactionNatureEnum.TransferDebit
            End If

            Auto_Renamed = 0
            TrnProcessType = TransProcessEnum.Entry

            If InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                  "Trn0355") 'Error fired during updation'
                Exit Function
            End If
            ' Message Trn0356 is formatted with the second auto number and ScrollID and appended
            ' after the first auto number, ending with "|".
            strReturn = strReturn & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource,
                                                                         "Trn0356"), Auto_Renamed, ScrollID) & "|"
            strRtnAutoNos = strReturn

            ' Nothing is saved until both inserts succeed. A failure in either leg leaves through
            ' Exit Function before SaveAll, with ErrorStr set to Trn0355.
            SaveAll()
            MakeBackDatedCorrectionEntries = True
            oBusinessComponent = Nothing
            oDailyProcess = Nothing
        Catch ex As Exception

        End Try
    End Function

#End Region
End Class
