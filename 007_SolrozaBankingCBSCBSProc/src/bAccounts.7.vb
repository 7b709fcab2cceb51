' Rejects a pending account authorisation and loads an account's child records, with helpers for
' credit-line checks and statement dates. Reject reloads the account through GetRecord and then
' branches on Authorised. A value of 1 closes the new account, rejects its dependent guarantee or
' limit records and cascades to sibling multi-currency accounts. A value of 2 reverses a
' correction batch from change history. SetNextStmtPrintDate uses GetNextWeekDay for weekly
' statements. The Get*Records methods each replace one child collection and, in mode 1, set
' CurrentProcess before calling GetNextScreenToProcess, which drives screen order.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bAccounts
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns True only when the reloaded account row is saved. ProcessId is read with Val into
    ''' flgRejectAllCurrencies, which goes to ReverseOldValuesFromHistory and to KeyField2 of the
    ''' reason record. IsLastBatch only matters for Authorised = 2.
    ''' </summary>
    Public Function Reject(ByVal AcNo As Double,
                           Optional ByRef ProcessId As Object = Nothing,
                           Optional ByRef IsLastBatch As Object = Nothing) As Boolean
        Dim dtMultiCurrAcs As DataTable
        Dim bnAc As bAccounts
        Dim flgRejectAllCurrencies As Short
        Dim flgMultiCurrencyReject As Short
        Try
            Dim dr As DataRow
            Dim prevSupervisor As Integer
            Dim objCh As Solroza.Banking.CBS.CBSData.dChangeHistory

            Reject = False

            ' Captured before GetRecord reloads the account, so the rejecting supervisor is
            ' written back into the loaded row and passed to every dependent reject.
            prevSupervisor = Supervisor

            Dim objAc As New Solroza.Banking.CBS.CBSData.dAccounts

            If IsNothing(ProcessId) = False Then flgRejectAllCurrencies = Val(ProcessId)

            ' blnReject stays True from a successful load until the normal exit, where both flags
            ' are cleared again.
            blnPass = False
            blnReject = False


            ' If the account cannot be loaded, nothing is written, Reject stays False and the
            ' multi-currency cascade is skipped because its flag is still 0.
            If GetRecord(AcNo, Nothing, 0, 0F, True, True) Then
                blnReject = True

                rsMain.Rows(0)("Supervisor") = prevSupervisor

                If Me.Authorised = 1 Then
                    ' Only a new-account rejection arms the cascade to sibling multi-currency
                    ' accounts; a correction rejection never does.
                    flgMultiCurrencyReject = 1

                    rsMain.Rows(0)("Authorised") = 0
                    rsMain.Rows(0)("Status") = AccountStatusEnum.AccountClosed
                    rsMain.Rows(0)("Closingdate") = FetchWorkingDate(Me.BranchCode)

                    ' Guarantee accounts also reject their guarantee limit, marked as coming from
                    ' new account opening, under the same supervisor.
                    If mvarBaseType = BaseTypes.BankGuarantee Then
                        BGLimitObj = New bGuaranteeLimit

                        With BGLimitObj
                            .IsEntryFromNewAcOpen = True
                            .Reject(mvarAcNo, 1, prevSupervisor)
                        End With
                    End If

                    ' Loan, overdraft and CC accounts first update their limit status, then the
                    ' next block rejects the limit account record itself if one loads.
                    If mvarBaseType = BaseTypes.Loans Or mvarBaseType = BaseTypes.OverDraftCash Or mvarBaseType = BaseTypes.CC Then
                        objAc.UpdateLimitStatusWhenNewAcReject(mvarAcNo, 1)
                    End If

                    If mvarBaseType = BaseTypes.OverDraftCash _
                        Or mvarBaseType = BaseTypes.CC _
                        Or mvarBaseType = BaseTypes.Loans Then
                        Dim objLimit As New bLimitAccount
                        If objLimit.GetRecord(AcNo, 1) Then
                            objLimit.AuthorisationNode = AuthoNode
                            objLimit.Reject(AuthoIDEnum.AccountOpening, Me.BranchCode, AcNo, 1, prevSupervisor)
                        End If
                    End If

                    If mvarBaseType = BaseTypes.DailyDeposits AndAlso Me.AccountType.SchemeNature = "D" Then
                        objAc.UpdateDailydeposit(AcNo)
                    End If

                    ' Appending an empty string turns a Nothing reason into "", so Trim cannot
                    ' fail.
                    sRejectReason = sRejectReason & ""
                    sRejectReason = sRejectReason.Trim

                    If sRejectReason <> "" Then
                        Dim dtTrans As Date
                        dtTrans = FetchWorkingDate(Me.BranchCode)
                        ' The reason is expected as "code^remarks" and is cut to 500 characters
                        ' before splitting. For example, "12^Documents missing" stores Reasoncode
                        ' 12 and Remarks "Documents missing". Text without a caret stores nothing,
                        ' and text after a second caret is dropped.
                        sRejectReason = Left(sRejectReason, 500)
                        Dim arrstr As String() = sRejectReason.Split("^"c)
                        If arrstr.Length > 1 Then
                            Dim objRejTrn As New bRejectReasonTrn
                            objRejTrn.TrnDate = dtTrans
                            objRejTrn.Progid = ProgIdEnum.AccountAuthorize
                            objRejTrn.Dailyauto = 0
                            objRejTrn.AcNo = Me.AcNo
                            objRejTrn.CustNo = Me.CustomerNumber
                            objRejTrn.Opr = prevSupervisor
                            objRejTrn.Reasoncode = Val(arrstr(0))
                            objRejTrn.Remarks = arrstr(1).Trim
                            objRejTrn.terminalId = AuthoNode
                            objRejTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                ElseIf Authorised = 2 Then
                    ' Authorised is reset to 0 only when the caller marks this as the last batch;
                    ' otherwise the row keeps Authorised = 2.
                    If IsNothing(IsLastBatch) = False AndAlso Val(IsLastBatch) = 1 Then
                        rsMain.Rows(0)("Authorised") = 0
                    End If

                    ' With a batch id, the old values are restored from change history for the
                    ' selected currencies, and the correction batch is updated with the rejecting
                    ' supervisor.
                    If iBatchID > 0 Then
                        Call ReverseOldValuesFromHistory(iBatchID, Me.BranchCode, Me.AcNo, flgRejectAllCurrencies)

                        objCh = New Solroza.Banking.CBS.CBSData.dChangeHistory
                        objCh.UpdateCorrectionBatch(iBatchID, Me.BranchCode, prevSupervisor, "", False)
                    End If

                    sRejectReason = sRejectReason & ""
                    sRejectReason = sRejectReason.Trim

                    If sRejectReason <> "" Then
                        Dim dtTrans As Date
                        dtTrans = FetchWorkingDate(Me.BranchCode)
                        sRejectReason = Left(sRejectReason, 500)
                        Dim arrstr As String() = sRejectReason.Split("^"c)
                        If arrstr.Length > 1 Then
                            Dim objRejTrn As New bRejectReasonTrn
                            objRejTrn.TrnDate = dtTrans
                            objRejTrn.Progid = ProgIdEnum.AccountReAuthorize
                            objRejTrn.Dailyauto = 0
                            objRejTrn.AcNo = Me.AcNo
                            objRejTrn.CustNo = Me.CustomerNumber
                            objRejTrn.Opr = prevSupervisor
                            objRejTrn.Reasoncode = Val(arrstr(0))
                            objRejTrn.Remarks = arrstr(1).Trim
                            objRejTrn.terminalId = AuthoNode
                            ' Batch id and the all-currencies flag are kept on the reason record
                            ' so it can be matched to the rejected correction batch.
                            objRejTrn.KeyField1 = iBatchID
                            objRejTrn.KeyField2 = flgRejectAllCurrencies
                            objRejTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                End If

                Dim blnRes As Boolean
                ' The whole loaded row, with the fields changed above, is saved in one call; its
                ' result alone decides the return value.
                blnRes = objAc.InsertUpdateRecord(rsMain)

                If blnRes Then Reject = True

            End If

            ' The cascade needs a successful new-account reject on a multi-currency account, and
            ' the current object must not itself be a cascaded reject.
            If Reject And flgMultiCurrencyReject = 1 Then
                If Me.IsMultiCurrency = 1 Then
                    If blnAcMultiPassProcStarted = False Then
                        ' Lists the customer's other accounts of the same base type in other
                        ' currencies for this account.
                        dtMultiCurrAcs = objAc.GetMultiCurrencyAccountList(Me.CustomerNumber, Me.AcNo, Me.BaseType, 1)
                        For Each dr In dtMultiCurrAcs.Rows
                            bnAc = New bAccounts
                            bnAc.NewAccountInitialise()
                            ' Each sibling gets a fresh object carrying this supervisor, time and
                            ' node, and blnAcMultiPassProcStarted = True so its own Reject does
                            ' not cascade again. Sibling results are ignored.
                            bnAc.Supervisor = Me.Supervisor
                            bnAc.AuthoDateTime = Me.AuthoDateTime
                            bnAc.AuthoNode = Me.AuthoNode
                            bnAc.blnAcMultiPassProcStarted = True
                            If bnAc.Reject(dr("AcNo")) Then
                            End If
                        Next
                    End If
                End If
            End If

            blnPass = False
            blnReject = False
            objCh = Nothing
            objAc = Nothing
        Catch ex As Exception
            ' Any failure is wrapped with the method and module name and rethrown, so callers
            ' never see a False return for an exception.
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            ' Runs on success and failure alike; it empties the sibling list and disposes the
            ' bAccounts object last created in the loop.
            If Not dtMultiCurrAcs Is Nothing Then
                dtMultiCurrAcs.Rows.Clear()
                dtMultiCurrAcs = Nothing
            End If
            If bnAc IsNot Nothing Then
                bnAc.Dispose()
                bnAc = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when the customer has credit lines, no authorised line has unused amount
    ''' left, and unauthorised lines still have unused amount. Each failed check appends a
    ''' "|"-terminated message to ErrorStr, and both amount checks can append. Lines with Status 9
    ''' are ignored.
    ''' </summary>
    Private Function isCustomerCrLineExists(ByVal lgCustID As Integer, Optional ByVal pCurrencyCode As String = "") As Boolean

        Try
            Dim objCr As New Solroza.Banking.CBS.CBSData.dCustomerCreditLine

            Dim dt As DataTable
            ' An empty currency code passes an empty filter and selects the general message
            ' Msg0075 instead of the currency-specific Msg0076.
            If pCurrencyCode = "" Then
                dt = objCr.GetListByCustNo(lgCustID, "", "")
            Else
                dt = objCr.GetListByCustNo(lgCustID, pCurrencyCode, "")
            End If

            isCustomerCrLineExists = True

            If dt.Rows.Count = 0 Then
                isCustomerCrLineExists = False
                If pCurrencyCode = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0075") & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0076"), pCurrencyCode) & "|"
                End If
                Exit Function
            End If

            Dim amountOk As Decimal
            amountOk = 0
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr("Authorised") = 1 And dr("Status") <> 9 Then
                    ' Null UsedAmount counts as 0. For example, an authorised line of 100000 with
                    ' 40000 used leaves 60000 > 0, so Msg0077 is added and the result is False.
                    amountOk = amountOk + dr("Amount") - IIf(IsDBNull(dr("UsedAmount")), 0, dr("UsedAmount"))
                End If
            Next

            If amountOk > 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0077") & "|"
                isCustomerCrLineExists = False
            End If

            amountOk = 0
            ' The same sum over unauthorised lines must be positive. For example, an unauthorised
            ' 50000 line with nothing used gives 50000 and passes.
            For Each dr In dt.Rows
                If dr("Authorised") = 0 And dr("Status") <> 9 Then
                    amountOk = amountOk + dr("Amount") - IIf(IsDBNull(dr("UsedAmount")), 0, dr("UsedAmount"))
                End If
            Next

            If amountOk <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0078") & "|"
                isCustomerCrLineExists = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCustomerCrLineExists", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Reloads the account, raises NextStmtDate to at least the working date, copies it into
    ''' StatementDate, then advances NextStmtDate by StatementFrequency and saves. When the load
    ''' fails, it exits before advancing or saving. A frequency outside 1 to 7 saves without moving
    ''' the date.
    ''' </summary>
    Public Sub SetNextStmtPrintDate(ByVal pWorkingDate As Date, ByVal pAcno As Double, Optional ByVal pDepNo As Object = Nothing)
        Dim dWeekDay As String = "Monday"
        Dim blnDone As Boolean
        Try
            If IsNothing(pDepNo) Then
                blnDone = Me.GetRecord(pAcno, Nothing, 0, 0F, True, True)
            Else
                blnDone = GetRecord(pAcno, pDepNo, 0, 0F, True, True)
            End If

            If IsDBNull(Me.NextStmtDate) OrElse Me.NextStmtDate < pWorkingDate Then
                Me.NextStmtDate = pWorkingDate
            End If
            Me.StatementDate = Me.NextStmtDate

            If blnDone = False Then Exit Sub

            ' Frequency 1 moves to the next day, and 2 moves to the next Monday after the current
            ' date.
            If Me.StatementFrequency = 1 Then
                Me.NextStmtDate = CDate(Me.NextStmtDate).AddDays(1)
            ElseIf Me.StatementFrequency = 2 Then
                Me.NextStmtDate = GetNextWeekDay(dWeekDay)
            ElseIf Me.StatementFrequency = 3 Then
                ' Frequency 3 alternates between the 1st and the 16th. For example, 10 March gives
                ' 16 March and 20 March gives 1 April.
                If CDate(Me.NextStmtDate).Day < 16 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, CDate(Me.NextStmtDate).Month, 16)
                Else
                    ' In December, Month + 1 would be 13, so the date rolls to 1 January of the
                    ' next year instead.
                    If CDate(Me.NextStmtDate).ToString("MMM").ToUpper <> "DEC" Then
                        Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, CDate(Me.NextStmtDate).Month + 1, 1)
                    Else
                        Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year + 1, 1, 1)
                    End If
                End If
            ElseIf Me.StatementFrequency = 4 Then
                ' Frequency 4 moves to the 1st of the following month, with the same December
                ' roll-over.
                If CDate(Me.NextStmtDate).ToString("MMM").ToUpper <> "DEC" Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, CDate(Me.NextStmtDate).Month + 1, 1)
                Else
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year + 1, 1, 1)
                End If
            ElseIf Me.StatementFrequency = 5 Then
                ' Frequency 5 moves to the next quarter start. For example, 15 May gives 1 July
                ' and 2 November gives 1 January of the next year.
                If Month(Me.NextStmtDate) >= 4 And Month(Me.NextStmtDate) <= 6 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, 7, 1)
                ElseIf Month(Me.NextStmtDate) >= 7 And Month(Me.NextStmtDate) <= 9 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, 10, 1)
                ElseIf Month(Me.NextStmtDate) >= 10 And Month(Me.NextStmtDate) <= 12 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year + 1, 1, 1)
                ElseIf Month(Me.NextStmtDate) >= 1 And Month(Me.NextStmtDate) <= 3 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, 4, 1)
                End If
            ElseIf Me.StatementFrequency = 6 Then
                ' Frequency 6 moves to 1 July or to 1 January of the next year; frequency 7 always
                ' moves to the next 1 January.
                If Month(Me.NextStmtDate) >= 1 And Month(Me.NextStmtDate) <= 6 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year, 7, 1)
                ElseIf Month(Me.NextStmtDate) >= 7 And Month(Me.NextStmtDate) <= 12 Then
                    Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year + 1, 1, 1)
                End If
            ElseIf Me.StatementFrequency = 7 Then
                Me.NextStmtDate = New Date(CDate(Me.NextStmtDate).Year + 1, 1, 1)
            End If

            Me.InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetNextStmtPrintDate", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Starts on the day after NextStmtDate, or on the branch working date itself when NextStmtDate
    ''' is null. It steps one day at a time until the "dddd" day name matches sWeekDay, ignoring
    ''' case and surrounding spaces. For example, a Wednesday NextStmtDate with "Monday" returns the
    ''' Monday five days later. An argument matching no formatted day name keeps the loop running.
    ''' </summary>
    Public Function GetNextWeekDay(ByVal sWeekDay As String) As Date
        Try
            If IsDBNull(Me.NextStmtDate) Then
                GetNextWeekDay = FetchWorkingDate(Me.BranchCode)
            Else
                GetNextWeekDay = CDate(Me.NextStmtDate).AddDays(1)
            End If
            Do While GetNextWeekDay.ToString("dddd").ToUpper <> sWeekDay.Trim.ToUpper
                ' Adding 1 to the OLE Automation date value moves exactly one calendar day.
                GetNextWeekDay = Date.FromOADate(GetNextWeekDay.ToOADate() + 1)
            Loop
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextWeekDay", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Replaces JointNames with a freshly loaded collection, dropping earlier entries. When gAcBAT
    ''' returns True for the account, BaseType is first taken from cmBaseType. Mode 1 also advances
    ''' screen navigation from process 2.
    ''' </summary>
    Public Function GetJointRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double, intDepNo As Short) As Boolean
        Try

            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            JointNames = New bJointNamesColl()
            ' The result is always True; load failures surface only as exceptions wrapped by
            ' LANVOVEXError.
            GetJointRecords = True
            JointNames.GetRecords(dblAcNo, intDepNo)

            If iMode = 1 Then
                CurrentProcess = 2
                Call GetNextScreenToProcess()

                'Signatories of a/c to be entered, only for individuals
                Select Case GetCustomerBaseType(CustomerNumber)
                    Case BaseTypes.Savings, BaseTypes.Current, BaseTypes.Minor
                        ' For these customer base types on overdraft or CC accounts, signatories
                        ' process and LastProcess are set to 2. GetNextScreenToProcess then runs
                        ' again from the screen it first chose, so navigation moves one screen
                        ' further.
                        If Me.BaseType = BaseTypes.OverDraftCash Or Me.BaseType = BaseTypes.CC Then
                            mvarSignatoriesProcess = 2
                            LastProcess = 2
                            CurrentProcess = NextScreenToProcess
                            Call GetNextScreenToProcess()
                        End If
                End Select
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointRecords", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces Nominees with the entries loaded for the account and deposit number. It always
    ''' returns True, and mode 1 advances navigation from process 3.
    ''' </summary>
    Public Function GetNomineesRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double, intDepNo As Short) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            Nominees = New bNomineesColl()
            GetNomineesRecords = True
            With Nominees
                .GetRecords(dblAcNo, intDepNo)
                If iMode = 1 Then
                    CurrentProcess = 3
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNomineesRecords", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Replaces PowerOfAttorney with the entries loaded by account number alone. It always returns
    ''' True, and mode 1 advances navigation from process 6.
    ''' </summary>
    Public Function GetPowerOfAttorneyRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            PowerOfAttorney = New bPowerOfAttorneyColl()
            GetPowerOfAttorneyRecords = True
            With PowerOfAttorney
                .GetRecords(dblAcNo)
                If iMode = 1 Then
                    CurrentProcess = 6
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPowerOfAttorneyRecords", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces Remarks with the entries loaded for the account and deposit number. It always
    ''' returns True, and mode 1 advances navigation from process 5.
    ''' </summary>
    Public Function GetRemarksRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double, intDepNo As Short) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            Remarks = New bRemarksColl()
            GetRemarksRecords = True
            With Remarks
                .GetRecords(dblAcNo, intDepNo)
                If iMode = 1 Then
                    CurrentProcess = 5
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRemarksRecords", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces Signatories with the entries loaded for the account and deposit number. It always
    ''' returns True, and mode 1 advances navigation from process 4.
    ''' </summary>
    Public Function GetSignatoriesRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double, intDepNo As Short) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            Signatories = New bSignatoriesColl()
            GetSignatoriesRecords = True
            With Signatories
                .GetRecords(dblAcNo, intDepNo)
                If iMode = 1 Then
                    CurrentProcess = 4
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSignatoriesRecords", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces SuretyAccounts with the entries loaded by account number. It always returns True,
    ''' and mode 1 advances navigation from process 9.
    ''' </summary>
    Public Function GetSuretyRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            SuretyAccounts = New bSuretyAccountColl()
            GetSuretyRecords = True
            With SuretyAccounts
                .GetRecords(dblAcNo)
                If iMode = 1 Then
                    CurrentProcess = 9
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuretyRecords", gModuleName)
        End Try
    End Function

    Public Function GetRepaymentScheduleRecords(iMode As AccountGetOptionsEnum, dblAcNo As Double) As Boolean
        Try
            If gAcBAT(dblAcNo) Then Me.BaseType = cmBaseType

            ' A new bLoanDetails replaces the whole LoanDetails object, not just its schedule, so
            ' values loaded into it earlier are dropped. Mode 1 advances navigation from process
            ' 12.
            LoanDetails = New bLoanDetails()
            GetRepaymentScheduleRecords = True
            With LoanDetails
                .MyLoanRepaymentSchColl.GetRecords(dblAcNo)
                If iMode = 1 Then
                    CurrentProcess = 12
                    Call GetNextScreenToProcess()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRepaymentScheduleRecords", gModuleName)
        End Try
    End Function


End Class
