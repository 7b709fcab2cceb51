' Runs the day-begin batch that moves the bank from its current working date to the next open
' date, reporting each stage through the Process event. DayBegin drives the sequence.
' CheckDayEndStatus first demands the system lock. GetNextBankWorkingDate then loads PreviousDate
' and the dormancy and vault settings and skips calendar holidays. After that, dDayBegin calls
' roll account, customer, balance, clearing and running-number data forward around the call to
' UpdateBankWorkingDate, which stores the new date. The objDB instance and PreviousDate are shared
' state that DayBegin resets and fills before later steps read them, while OpenBankSystemLock
' clears the lock that the check demands.
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bDayBegin
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError together with the method name whenever an exception is
    ''' rethrown.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyTrnColl"
    ''' <summary>
    ''' Shared data-access object used by DayBegin and SetClearingPresentationDate; DayBegin
    ''' replaces it with a fresh instance at the start of each run.
    ''' </summary>
    Private objDB As New dDayBegin
    ''' <summary>
    ''' Cleared at the start of DayBegin and appended to by CheckDayEndStatus, so it holds only the
    ''' current run's refusal reason.
    ''' </summary>
    Private mvarErrorMessage As String
    ''' <summary>
    ''' Bank working date read by GetNextBankWorkingDate; DayBegin passes it to the steps that act
    ''' on the day being closed, such as the daily-to-monthly transfer and daily product generation.
    ''' </summary>
    Private PreviousDate As Date
    Private mvarUserId As Integer
    Private mvarNodeID As Integer
    Private mvarPrtPath As String
    ''' <summary>
    ''' Copied from bank parameters by GetNextBankWorkingDate and exposed read-only; it stays zero
    ''' until that method has run.
    ''' </summary>
    Private mvarVaultMaintenanceReqd As Short
    ''' <summary>
    ''' Also loaded by GetNextBankWorkingDate, so DayBegin may read it only after that call.
    ''' </summary>
    Private mvarDormantNotAllowed As Short

    ''' <summary>
    ''' Raised with a progress text before each stage so a listening form can show how far the batch
    ''' has gone.
    ''' </summary>
    Public Event Process(ByRef strMessage As String)
    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property
    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property
    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = mvarErrorMessage
        End Get
    End Property
    Public Property PrtPath() As String
        Get
            PrtPath = mvarPrtPath
        End Get
        Set(ByVal Value As String)
            mvarPrtPath = Value
        End Set
    End Property
    Public ReadOnly Property VaultMaintenanceReqd() As Short
        Get
            VaultMaintenanceReqd = mvarVaultMaintenanceReqd
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when every step finishes. pCurrentDate receives the new working date
    ''' and pPreviousDate the old one. Exceptions are rethrown wrapped by LANVOVEXError.
    ''' </summary>
    Public Function DayBegin(ByRef pCurrentDate As Date, ByRef pPreviousDate As Date) As Boolean
        Try
            Dim p_CurrentDate As Date
            Dim bOK As Boolean
            Dim intCnt As Byte
            mvarErrorMessage = ""
            ' A new data object per run, so nothing from an earlier run carries over.
            objDB = New dDayBegin
            ' Nothing converts to False, so every early exit reports failure to the caller.
            DayBegin = Nothing

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0437"))
            ' Pumps the Windows message queue five times so the form handling Process can repaint
            ' before the next long database step; the same loop follows most stages below.
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Refuses to run unless the system lock is set; ErrorMessage then gives the reason and
            ' the function returns False.
            If Not CheckDayEndStatus() Then
                objDB = Nothing
                Exit Function
            End If

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0438"))
            ' Must come before the dormancy test below, because this call loads
            ' mvarDormantNotAllowed along with PreviousDate.
            GetNextBankWorkingDate(p_CurrentDate)
            pCurrentDate = p_CurrentDate
            pPreviousDate = PreviousDate

            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg1409"))
            ' bOK is overwritten by each step and never tested, so only an exception halts the
            ' sequence.
            bOK = objDB.UpdateLastOperationDate(PreviousDate)

            If GetBankNature() = BankNatureEnum.CoOperativeBank Then
                RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0331"))
                bOK = objDB.UpdateDrInterestIndAfterDrIntApplyPeriod(p_CurrentDate)
                For intCnt = 1 To 5
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            ' The dormancy passes with True as second argument run for microfinance banks or when
            ' bank parameters forbid dormant accounts; the general passes with False that follow
            ' run in every case.
            If GetBankNature() = BankNatureEnum.MicroFinance Or mvarDormantNotAllowed > 0 Then
                RaiseEvent Process("Updation of Accounts To Dormant From Operative")
                bOK = objDB.UpdateAcnoStatusToInOprFrmOpr(PreviousDate, True, p_CurrentDate, mvarUserId, True)
                For intCnt = 1 To 5
                    System.Windows.Forms.Application.DoEvents()
                Next
                RaiseEvent Process("Updation of Accounts To Operative From Dormant")
                bOK = objDB.UpdateAcnoStatusToOprFrmInOpr(PreviousDate, True, p_CurrentDate, mvarUserId, True, 0)
                For intCnt = 1 To 5
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0439"))
            bOK = objDB.UpdateAcnoStatusToInOprFrmOpr(PreviousDate, False, p_CurrentDate, mvarUserId, True)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0440"))
            bOK = objDB.UpdateAcnoStatusToOprFrmInOpr(PreviousDate, False, p_CurrentDate, mvarUserId, True, 0)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Appending an empty string turns a missing setting into an empty string, so ToUpper
            ' cannot fail and the comparison ignores case.
            If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MHC" Then
                objDB.ConvertJPSToPEL(pCurrentDate, mvarUserId, 1, 0)
            End If

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0441"))
            bOK = objDB.UpdatingCustomersToMajorFromMinor(p_CurrentDate)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            RaiseEvent Process(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0126"))
            bOK = objDB.MarkCustomersInOperative(p_CurrentDate)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            ' An exception while updating the senior citizen flag is swallowed, so the run
            ' continues.
            Try
                RaiseEvent Process(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0133"))
                bOK = objDB.UpdateCustomerSeniorCitizenFlag(p_CurrentDate)
                For intCnt = 1 To 5
                    System.Windows.Forms.Application.DoEvents()
                Next
            Catch ex As Exception

            End Try

            ' For this bank setting, the rate changes, daily product generation and installment
            ' alerts each sit in their own Try, so a failure in one neither stops the others nor
            ' aborts the day-begin.
            If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MHC" Then
                Dim bRate As New bLoanRatePatternFixedFloat
                Dim bPLRRate As New bPLRRate
                Try
                    bRate.ChangeRateforFixedFloat(pCurrentDate, mvarUserId)
                Catch ex As Exception
                Finally
                    bRate = Nothing

                End Try
                Try
                    bPLRRate.ChangeRateforFixedPLR(pCurrentDate, mvarUserId)
                Catch ex As Exception

                End Try
                Try
                    bPLRRate.ChangeRateforOnlyPLR(pCurrentDate, mvarUserId)

                Catch ex As Exception
                    bPLRRate = Nothing

                End Try
                Try

                    objDB.GenerateDailyProductForAccounts(PreviousDate)
                Catch ex As Exception

                End Try

                Try
                    geneatealertforInstallmentchange(pCurrentDate)
                Catch ex As Exception

                End Try

            End If
            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0442"))
            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0443"))
            ' Carries balances from the closing day to the new date before the working date itself
            ' is changed below.
            bOK = objDB.TransferClosingBalanceToOpeningBalance(p_CurrentDate, PreviousDate)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0444"))
            ' Stores the new working date, rolling the period-end dates forward when a year end
            ' has been passed.
            bOK = UpdateBankWorkingDate(p_CurrentDate)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Reports the new date formatted as day, short month name and four-digit year.
            RaiseEvent Process(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0445"), p_CurrentDate.ToString("dd-MMM-yyyy")))

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0446"))
            bOK = objDB.OpenDateForBranches()
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0447"))
            ' Sets the next clearing presentation date for every branch, stepping past days the
            ' branch cannot work.
            bOK = SetClearingPresentationDate()
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0448"))
            bOK = objDB.CleaningOfClearingTransactions()
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0449"))
            bOK = objDB.CleaningOfDepositTransactions()
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0450"))
            ' Moves the closed day's rows, keyed by PreviousDate, before the daily table is
            ' cleaned two steps later.
            bOK = objDB.TransferFromDailyToMonthlyTable(PreviousDate)
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0451"))
            bOK = objDB.CleaningOfDailyTransactions()
            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0452"))
            ' Resets the counters held by the data layer, then re-seeds the ones listed for the
            ' day-begin phase from their own tables.
            bOK = objDB.InitialiseRunningNumbers()
            InitialiseRunningNumbersFromTables(RunningNumberIntialiseWhen.DayBegin)

            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0453"))
            bOK = objDB.InitialiseTokens()
            ' Compares month numbers only; moving from 31 January to 1 February creates the new
            ' month's transaction and access-log tables and builds the month-end tables for the
            ' old date.
            If Month(pPreviousDate) <> Month(pCurrentDate) Then
                RaiseEvent Process(GetBusinessMessage(BusinessResource.CommonResource, "Msg0454"))
                ' The year is passed as a Short parsed from the four-digit year text.
                objDB.CreateMonthTrnTable(Month(pCurrentDate), CShort(Val(pCurrentDate.ToString("yyyy"))))
                objDB.CreateAccessLogTable(Month(pCurrentDate), CShort(Val(pCurrentDate.ToString("yyyy"))))
                objDB.CreateMonthEndTables(pPreviousDate)
            End If

            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next


            ' The receivable product is built from both dates only when GetBankNature returns 11.
            If GetBankNature() = 11 Then
                objDB.MakeReceivableProduct(pCurrentDate, pPreviousDate)
            End If

            For intCnt = 1 To 5
                System.Windows.Forms.Application.DoEvents()
            Next

            ' Reached only when no step threw.
            DayBegin = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DayBegin", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the bank parameters record has SystemLock equal to 1; otherwise it
    ''' appends an English text plus a resource message to ErrorMessage and returns False.
    ''' </summary>
    Private Function CheckDayEndStatus() As Boolean
        Try
            Dim bBankParameters As New bBankParameters
            bBankParameters = New bBankParameters
            bBankParameters.GetRecord()
            If bBankParameters.SystemLock <> 1 Then 'System is not locked
                mvarErrorMessage = mvarErrorMessage & "System Status is not in a Day-End Mode"
                mvarErrorMessage = mvarErrorMessage & GetBusinessMessage(BusinessResource.CommonResource, "Msg0455")
                CheckDayEndStatus = False
                Exit Function
            End If
            CheckDayEndStatus = True
            bBankParameters = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDayEndStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Gives each branch without same-day clearing a presentation date after its working date, then
    ''' lets the data layer handle branches that clear the same day.
    ''' </summary>
    Private Function SetClearingPresentationDate() As Boolean
        Dim bOK As Boolean
        Dim dtrBranch As DataRow
        Dim dtBranch As New DataTable
        Try
            Try
                dtBranch = objDB.GetBranchesNotHavingSameDayClearing()
                If Not dtBranch Is Nothing Then
                    With dtBranch
                        If .Rows.Count > 0 Then

                            For Each dtrBranch In dtBranch.Rows
                                bOK = False
                                ' Starts at the branch's working date and steps forward one day at
                                ' a time; with a working date on the 10th and the 11th rejected by
                                ' CanBranchWork, the 12th is stored. The loop ends only when
                                ' CanBranchWork returns True, so the result is always at least one
                                ' day later.
                                dtrBranch("ClgPresentationDate") = dtrBranch("WorkingDate")
                                Do
                                    dtrBranch("ClgPresentationDate") = DateAdd(DateInterval.Day, 1, dtrBranch("ClgPresentationDate"))
                                    bOK = objDB.CanBranchWork(dtrBranch("Code"), dtrBranch("ClgPresentationDate"))
                                Loop Until bOK = True
                            Next
                            ' All branch rows are written back in one call after every date has
                            ' been set.
                            bOK = objDB.UpdateClgPresentationDate(dtBranch)
                        End If
                    End With
                End If
                ' Runs even when the table was empty or Nothing, so same-day branches are always
                ' updated.
                Call objDB.UpdateBranchesHavingSameDayClearing()
                SetClearingPresentationDate = True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "SetClearingPresentationDate", g_modName)
            End Try
        Finally
            ' Releases the table whether or not an update threw.
            If Not dtBranch Is Nothing Then
                dtBranch.Rows.Clear()
                dtBranch.Clear()
                dtBranch.Dispose()
                dtBranch = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads bank parameters and stores the current working date in PreviousDate and the vault and
    ''' dormancy settings in fields. It then proposes the next calendar day and lets
    ''' GetNextOpeningDate move it past holidays, returning the result in TDate. Calling it outside
    ''' DayBegin refreshes those fields as a side effect.
    ''' </summary>
    Public Function GetNextBankWorkingDate(ByRef TDate As Date) As Boolean
        Dim bBankParameters As New bBankParameters
        Try
            bBankParameters = New bBankParameters
            bBankParameters.GetRecord()
            PreviousDate = bBankParameters.WorkingDate
            mvarVaultMaintenanceReqd = bBankParameters.VaultMaintenanceReqd
            mvarDormantNotAllowed = bBankParameters.DormantNotAllowed
            TDate = DateAdd(DateInterval.Day, 1, PreviousDate)
            GetNextOpeningDate(TDate)
            bBankParameters = Nothing
            GetNextBankWorkingDate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBankWorkingDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes TDate as the new working date and, once the year end is passed, moves all period-end
    ''' dates forward. When GetRecord fails nothing is written, yet the function still returns True.
    ''' </summary>
    Private Function UpdateBankWorkingDate(ByRef TDate As Date) As Boolean
        Dim bOK As Boolean
        Dim QuarterEndingDate As Date = Nothing
        Dim HalfYearEndingDate As Date = Nothing
        Dim YearEndDate As Date = Nothing
        Try
            Dim bBankParameters As New bBankParameters
            bOK = bBankParameters.GetRecord()
            If bOK Then
                bBankParameters.WorkingDate = TDate

                If IsDate(bBankParameters.QuarterEndingDate) Then
                    ' Rebuilding from year, month and day drops any time of day stored with the
                    ' value.
                    QuarterEndingDate = New Date(CDate(bBankParameters.QuarterEndingDate).Year, CDate(bBankParameters.QuarterEndingDate).Month, CDate(bBankParameters.QuarterEndingDate).Day)
                End If
                If IsDate(bBankParameters.HalfYearEndingDate) Then
                    HalfYearEndingDate = New Date(CDate(bBankParameters.HalfYearEndingDate).Year, CDate(bBankParameters.HalfYearEndingDate).Month, CDate(bBankParameters.HalfYearEndingDate).Day)
                End If
                If IsDate(bBankParameters.YearEndDate) Then
                    YearEndDate = New Date(CDate(bBankParameters.YearEndDate).Year, CDate(bBankParameters.YearEndDate).Month, CDate(bBankParameters.YearEndDate).Day)
                End If

                ' If no valid year end is stored, the local keeps Date's minimum value and any
                ' TDate exceeds it. After the year end, the year end moves by one year, the half
                ' year by six months and the quarter by three months; AddMonths clamps to month
                ' end, so a quarter end of 31 March becomes 30 June.
                If TDate > YearEndDate Then
                    bBankParameters.YearEndDate = YearEndDate.AddYears(1)
                    bBankParameters.HalfYearEndingDate = HalfYearEndingDate.AddMonths(6)
                    bBankParameters.QuarterEndingDate = QuarterEndingDate.AddMonths(3)
                End If

                bOK = bBankParameters.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            bBankParameters = Nothing
            UpdateBankWorkingDate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankWorkingDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sets both SystemLock and TreasurySystemLock to 0 and saves them; CheckDayEndStatus then
    ''' refuses DayBegin until SystemLock is 1 again.
    ''' </summary>
    Public Function OpenBankSystemLock() As Boolean
        Try
            Dim bBankParameters As New bBankParameters
            Dim bOK As Boolean
            bBankParameters = New bBankParameters
            bOK = bBankParameters.GetRecord()
            bBankParameters.SystemLock = 0
            bBankParameters.TreasurySystemLock = 0
            bOK = bBankParameters.InsertUpdateRecord(DataUpdateEnum.Update)
            bBankParameters = Nothing
            OpenBankSystemLock = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenBankSystemLock", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Walks calendar rows fetched from pNewDate, moving the date on one day for each row equal to
    ''' it and stopping at the first row that differs, so it relies on rows arriving in ascending
    ''' date order. With pNewDate the 10th and rows for the 10th, 11th and 15th, the result is the
    ''' 12th. pNewDate carries the result, while the return value is Nothing.
    ''' </summary>
    Private Function GetNextOpeningDate(ByRef pNewDate As Date)
        Dim dtrHoliday As DataRow
        ' Uses its own dDayBegin instance, which hides the class field inside this method.
        Dim objDB As New dDayBegin
        Dim dtHolidayDate As Date
        Dim dtHoliday As New DataTable
        Try
            objDB = New dDayBegin
            dtHoliday = objDB.GetDatesForDayBeginFromCalender(pNewDate)
            If dtHoliday.Rows.Count <> 0 Then
                For Each dtrHoliday In dtHoliday.Rows
                    dtHolidayDate = dtrHoliday("HolidayDate")
                    If pNewDate <> dtHolidayDate Then
                        Exit For
                    Else
                        pNewDate = DateAdd(DateInterval.Day, 1, pNewDate)
                    End If
                Next
            End If
            dtHoliday = Nothing
            objDB = Nothing
            GetNextOpeningDate = dtHoliday
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenBankSystemLock", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Posts each offline transaction for pNewdate through InsertThruSP_ARS as an authorised
    ''' day-begin transaction dated pNewdate, passing the row's Auto value, original Trndate and
    ''' branch to that call.
    ''' </summary>
    Public Function OfflinetoOnlineTrn(ByVal pNewdate As Date, ByVal pWorkingdate As Date) As Boolean
        Try
            Dim Errorstr As String
            Dim dtoffline As New DataTable
            Dim drRow As DataRow
            Dim dDayBegin As New dDayBegin
            Dim tdbnum As Double
            Dim sid As Double
            Dim optrnauto As Long
            Dim bDailyTransactions As New bDailyTransactions
            Dim scr As Long

            optrnauto = 0
            tdbnum = 0
            sid = 0
            dtoffline = dDayBegin.GetRecordOfflineTrn(pNewdate, Nothing)
            For Each drRow In dtoffline.Rows
                ' When the scroll id differs from the previous row's, batch number and scroll id
                ' go back to 0 so the insert allocates fresh ones; rows sharing a scroll id reuse
                ' the values the previous insert returned and stay in one batch. scr starts at 0.
                If scr <> Val("" & drRow("Scrollid")) Then
                    tdbnum = 0
                    sid = 0
                End If

                With bDailyTransactions
                    .TrnAuto = 0
                    .Amount = drRow("Amount")
                    .CrDr = drRow("CrDr")
                    .Particulars = drRow("Particulars")
                    .AcNo = drRow("AcNo")
                    .TrnType = drRow("Type")
                    .BranchCode = drRow("BranchCode")
                    .TDBatchNumber = tdbnum
                    .ScrollID = sid
                    .VoucherType = drRow("VoucherType")
                    .VoucherTakenFrom = drRow("VoucherTakenFrom")
                    .EntryNode = drRow("EntryNode")
                    .EntryTime = Today
                    .AuthorisationNode = drRow("AuthorisationNode")
                    .AuthorisationTime = Today
                    .Supervisor = drRow("Supervisor")
                    .OperatorID = drRow("Operator")
                    .Authorised = 1
                    .TrnDate = pNewdate
                    .ChequeDate = pNewdate
                    .ValueDate = drRow("ValueDate")
                    .SystemGenerated = drRow("SystemGenerated")
                    .DispAcCurrency = drRow("CurrencyCode")
                    .DenominationFlag = drRow("DenominationFlag")
                    .CurrencyAmount = drRow("CurrencyAmount")
                    .CurrencyRate = drRow("CurrencyRate")
                    ' This replaces the ChequeDate of pNewdate set above with the row's own cheque
                    ' date.
                    .ChequeDate = drRow("chequedate")
                    .AcType = drRow("AcType")
                    .LedgerNumber = drRow("LedgerNumber")
                    .TransactionCode = drRow("TransactionCode")
                    .TrnProcessType = TransProcessEnum.DayBegin
                    scr = Val("" & drRow("Scrollid"))
                    ' Zero-amount rows are not posted, though scr has already moved to their
                    ' scroll id.
                    If .Amount <> 0 Then
                        If InsertThruSP_ARS(bDailyTransactions, Val("" & drRow("Auto")), CDate(drRow("Trndate")), drRow("BranchCode")) Then
                            optrnauto = .TrnAuto
                            tdbnum = .TDBatchNumber
                            sid = .ScrollID
                        Else
                            ' A failed insert adds its error text and moves on to the next row
                            ' instead of stopping.
                            Errorstr = Errorstr & .ErrorStr
                            GoTo Nextrec
                        End If
                    End If

                End With
Nextrec:
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OfflinetoOnlineTrn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' For each account listed for the working date, builds a message with the new installment
    ''' amount and records it both as a loan alert and as an alert-pool entry without a transaction
    ''' amount.
    ''' </summary>
    Private Sub geneatealertforInstallmentchange(ByVal dtworkingdate As Date)
        Dim i As Integer
        Dim dtinstmentchange As DataTable
        Dim ddailytrn As New dDailytransactions
        Dim objIntRate As dIntRateMaster
        Dim msg As String
        Try
            objIntRate = New dIntRateMaster
            dtinstmentchange = objIntRate.getListforInstallmentAlertchange(dtworkingdate)

            With dtinstmentchange
                For i = 0 To dtinstmentchange.Rows.Count - 1
                    msg = "Installment amount of a/c " & GetDoubleValue(.Rows(i).Item("acno")) & " will be changed to " & GetDoubleValue(.Rows(i).Item("amount")).ToString("0.00") & " w.e.f " & dtworkingdate
                    objIntRate.insertintoloanalert(CDbl(GetDoubleValue(.Rows(i).Item("acno"))), dtworkingdate, Nothing, GetDecimalValue(.Rows(i).Item("Amount")), msg, 0)

                    ddailytrn.MarkEntryInAlertPoolForWithoutTrnAmount(CDbl(GetDoubleValue(.Rows(i).Item("acno"))), GetDecimalValue(.Rows(i).Item("Amount")), 0, dtworkingdate, 0, 0, Now(), "", "", 0, False, 0, True, msg)
                Next
            End With
            dtinstmentchange = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "geneatealertforInstallmentchange", g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fetches the tables registered for the given phase and re-initialises running numbers from
    ''' each one in turn; rows with a blank table name are skipped, and an empty list does nothing.
    ''' </summary>
    Public Function InitialiseRunningNumbersFromTables(ByVal pEnumIntialiseWhen As RunningNumberIntialiseWhen) As Boolean
        Try
            Dim dtTables As DataTable
            Dim iCnt As Integer
            Dim dDayBegin As dDayBegin

            Try
                dDayBegin = New dDayBegin
                dtTables = dDayBegin.GetListForInitialiseRunningNumbersFromTables(pEnumIntialiseWhen)
                For iCnt = 0 To dtTables.Rows.Count - 1
                    If Convert.ToString(dtTables.Rows(iCnt)("TableName") & "").Trim <> "" Then
                        dDayBegin.InitialiseRunningNumbersFromTables(dtTables.Rows(iCnt)("TableName") & "")
                    End If
                Next
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InitialiseRunningNumbersFromTables", g_modName)
            End Try
        Finally

        End Try
    End Function

End Class
