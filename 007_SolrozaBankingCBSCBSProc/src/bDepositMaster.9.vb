' Business routines for deposits that recompute interest rates and maturity amounts after a change
' in a rate pattern, authorise or reject placing deposit receipts in custody and revoking that
' custody, and fetch the matching lists. Each routine creates its own dDepositmaster data object
' and hands the query or save to it. Any exception is rethrown through LANVOVEXError with the
' routine name and g_modName. For custody, IsValidCustody or IsValidRevoke check the stored row
' for the current Acno and DepositNumber. PassRejectTrn then loads the record, sets the
' authorisation flags and saves it with a change-history entry.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Reprices every deposit row the data layer returns for the pattern and date window. For each
    ''' repriced row it logs the old and new maturity amount and rate to change history, then saves
    ''' the whole table back in one call. Returns True only when that save succeeds.
    ''' </summary>
    Public Function GiveRateChangeEffect(ByVal pEffFromDate As Object, ByVal pDepositToDate As Object, ByVal pPatterNo As Short, ByVal pOpr As Short, ByVal pNodeId As Short, ByVal pWorkingDate As Object) As Boolean
        Dim mDepositMaster As dDepositmaster
        Dim mChangeHistory As bChangeHistory
        Dim mAcType As bAccountType
        Dim mFD As bFDInterestRate
        Dim mRunningNumbers As bRunningNumbers
        Dim bMaturityAmount As Decimal
        Dim nChangeSetNo As Int32
        Dim nScheme1 As Short
        Dim oEnumerator As IEnumerator
        Dim SchmeNature As Short
        Dim dt As New DataTable
        Try
            mDepositMaster = New dDepositmaster
            mChangeHistory = New bChangeHistory
            mAcType = New bAccountType
            mFD = New bFDInterestRate
            mRunningNumbers = New bRunningNumbers
            ' One batch number is drawn for the whole run, so every before/after pair written
            ' below shares the same nChangeSetNo.
            nChangeSetNo = mRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            dt = mDepositMaster.GiveRateChangeEffect(pEffFromDate, pDepositToDate, pPatterNo)
            nScheme1 = 0
            Dim nTablCode, nFieldCode, nFieldCode1 As Short
            nTablCode = mChangeHistory.GetTableCode("DepositMaster")
            nFieldCode = mChangeHistory.GetFieldCode("DepositMaster", "InterestRate")
            nFieldCode1 = mChangeHistory.GetFieldCode("DepositMaster", "MaturityAmount")
            With dt
                If dt.Rows.Count > 0 Then
                    ' nScheme1 starts at 0, so the first row's scheme is looked up before the loop
                    ' and SchmeNature is ready for row one. If GetRecord returns False,
                    ' SchmeNature stays 0.
                    If nScheme1 <> dt.Rows(0).Item("Scheme") Then  'Scheme has changed?
                        nScheme1 = dt.Rows(0).Item("Scheme")
                        If mAcType.GetRecord(dt.Rows(0).Item("Scheme"), gAcCurrency(dt.Rows(0).Item("Acno"))) Then
                            ' Only a nature of "F" maps to FDR; any other value maps to Dailing.
                            If mAcType.SchemeNature = "F" Then
                                SchmeNature = TDNatureEnum.FDR
                            Else
                                SchmeNature = TDNatureEnum.Dailing
                            End If
                        End If
                    End If
                End If
                oEnumerator = .Rows.GetEnumerator
                Dim oDataRow As DataRow
                Dim pInt As Single
                While oEnumerator.MoveNext
                    oDataRow = oEnumerator.Current
                    With oDataRow
                        ' The new rate depends on the pattern, deposit date, amount and period,
                        ' with DBNull periods read as 0. For example, a row with PeriodMonth 12
                        ' and a null PeriodDays is rated for 12 months and 0 days.
                        pInt = mFD.GetInterestRate(pPatterNo, .Item("DepositDate"), .Item("DepositAmount"), IIf(IsDBNull(oDataRow("PeriodMonth")) = True, 0, oDataRow("PeriodMonth")), IIf(IsDBNull(oDataRow("PeriodDays")) = True, 0, oDataRow("PeriodDays")), False)
                        ' The two calls differ only in the interest-reference flag. A null
                        ' InterestReference passes False; otherwise 0 passes False and any other
                        ' value passes True.
                        If IsDBNull(oDataRow("InterestReference")) Then
                            bMaturityAmount = GetMaturity(SchmeNature, oDataRow("Scheme"), oDataRow("DepositAmount"), IIf(IsDBNull(oDataRow("PeriodMonth")) = True, 0, oDataRow("PeriodMonth")), IIf(IsDBNull(oDataRow("PeriodDays")) = True, 0, oDataRow("PeriodDays")), (oDataRow("DepositDate")), (oDataRow("MaturityDate")), IIf(IsDBNull(pInt), 0, pInt), IIf(IsDBNull(oDataRow("InterestIndicator")) = True, 0, oDataRow("InterestIndicator")), IIf(IsDBNull(oDataRow("InterestFrequency")) = True, 0, oDataRow("InterestFrequency")), False, IIf(IsDBNull(oDataRow("InstallmentAmount")) = True, 0, oDataRow("InstallmentAmount")), gAcCurrency(oDataRow("Acno")), False, True)
                        Else
                            bMaturityAmount = GetMaturity(SchmeNature, oDataRow("Scheme"), oDataRow("DepositAmount"), IIf(IsDBNull(oDataRow("PeriodMonth")) = True, 0, oDataRow("PeriodMonth")), IIf(IsDBNull(oDataRow("PeriodDays")) = True, 0, oDataRow("PeriodDays")), oDataRow("DepositDate"), oDataRow("MaturityDate"), IIf(IsDBNull(pInt), 0, pInt), IIf(IsDBNull(oDataRow("InterestIndicator")) = True, 0, oDataRow("InterestIndicator")), IIf(IsDBNull(oDataRow("InterestFrequency")) = True, 0, oDataRow("InterestFrequency")), IIf(oDataRow("InterestReference") = 0, False, True), IIf(IsDBNull(oDataRow("InstallmentAmount")) = True, 0, oDataRow("InstallmentAmount")), gAcCurrency(oDataRow("Acno")), False, True)
                        End If
                        ' Only a positive maturity amount leads to history entries and row
                        ' updates. A zero or negative result leaves the row as loaded, but the
                        ' scheme check below still runs.
                        If bMaturityAmount > 0 Then

                            ' Rows with a date in InterestPaidDate jump straight to the scheme
                            ' check, keeping their stored rate and maturity and writing no
                            ' history.
                            If IsDate(oDataRow("InterestPaidDate")) Then
                                GoTo JUMP
                            End If

                            With mChangeHistory

                                ' A null stored maturity is logged as an empty string for the old
                                ' value. The new value is the amount just computed, and both
                                ' values are tied to the account, deposit number and
                                ' effective-from date.
                                .AddChanges(oDataRow("BranchCode"), nChangeSetNo, "DepositMaster", "MaturityAmount", IIf(IsDBNull(oDataRow("MaturityAmount")), "", oDataRow("MaturityAmount")), "Mat.Amt.Before Rt.Chg", bMaturityAmount, "New Mat.Amt.After Rt.Chg", oDataRow("Acno"), oDataRow("DepositNumber"), pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, oDataRow("Acno"), oDataRow("DepositNumber"), Nothing, Nothing)
                                If IsDBNull(oDataRow("InterestRate")) Then
                                    .AddChanges(oDataRow("BranchCode"), nChangeSetNo, "DepositMaster", "InterestRate", "", "Rate.Before Chg in pattern", pInt, "New Rate After Chg in pattern ", oDataRow("Acno"), oDataRow("DepositNumber"), pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, oDataRow("Acno"), oDataRow("DepositNumber"), Nothing, Nothing)
                                Else
                                    .AddChanges(oDataRow("BranchCode"), nChangeSetNo, "DepositMaster", "InterestRate", oDataRow("InterestRate"), "Rate.Before Chg in pattern", pInt, "New Rate After Chg in pattern ", oDataRow("Acno"), oDataRow("DepositNumber"), pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, oDataRow("Acno"), oDataRow("DepositNumber"), Nothing, Nothing)
                                End If
                            End With
                            ' The row is changed in place only after its history is written. The
                            ' single save at the end then persists the new maturity and rate.
                            oDataRow("MaturityAmount") = bMaturityAmount
                            oDataRow("InterestRate") = pInt
                        End If
JUMP:
                        ' SchmeNature is looked up again whenever this row's Scheme differs from
                        ' the last one looked up. The refreshed value is what the following rows
                        ' are priced with.
                        If dt.Rows.Count > 0 Then
                            If nScheme1 <> oDataRow("Scheme") Then  'Scheme has changed?
                                nScheme1 = oDataRow("Scheme")
                                If mAcType.GetRecord(oDataRow("Scheme"), gAcCurrency(oDataRow("Acno"))) Then
                                    If mAcType.SchemeNature = "F" Then
                                        SchmeNature = TDNatureEnum.FDR
                                    Else
                                        SchmeNature = TDNatureEnum.Dailing
                                    End If
                                End If
                            End If
                        End If

                    End With
                End While
            End With

            ' With no rows, the function leaves through Exit Function and returns the default
            ' False, so nothing is saved.
            If dt.Rows.Count = 0 Then
                Exit Function
            End If

            ' The full table goes to the data layer, including rows that were skipped or left
            ' unchanged, and the boolean result is returned as is.
            If mDepositMaster.InsertUpdateRecord(dt) Then
                GiveRateChangeEffect = True
            Else
                GiveRateChangeEffect = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GiveRateChangeEffect", g_modName)
        Finally
            mDepositMaster = Nothing
            mChangeHistory = Nothing
            mRunningNumbers = Nothing
            mAcType = Nothing
            mFD = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing whatever dates are given; neither parameter is read.
    ''' </summary>
    Public Function DepositHistory(ByVal pFromDate As Object, ByVal pToDate As Object) As String

        Try

            DepositHistory = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GiveRateChangeEffect", g_modName)
        End Try
    End Function

    Public Function GetUnAuthorisedCustodyList(ByVal pBranchId As Short, ByVal pSpr As Short) As System.Data.DataTable
        Dim mDeposit As dDepositmaster
        Try
            mDeposit = New dDepositmaster
            Return mDeposit.GetUnAuthorisedCustodyList(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCustodyList", g_modName)
        Finally
            mDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both a missing table and an empty one come back as Nothing, so callers need only one test.
    ''' </summary>
    Public Function GetUnAuthorisedRevokeList(ByVal pBranchId As Short, ByVal pSpr As Short) As System.Data.DataTable
        Dim mDeposit As dDepositmaster
        Dim dt As New DataTable
        Try
            mDeposit = New dDepositmaster
            dt = mDeposit.GetUnAuthorisedRevokeList(pBranchId, pSpr)
            If dt Is Nothing Then
                Return Nothing
            ElseIf dt.Rows.Count = 0 Then
                Return Nothing
            Else
                Return dt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedRevokeList", g_modName)
        Finally
            dt = Nothing
            mDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the deposit by account and deposit number, then sets the custody or revoke fields for
    ''' a pass or a reject, saves them and records the change. Returns False when the record is not
    ''' found, the save fails, or the decision is neither Pass nor Reject.
    ''' </summary>
    Public Overloads Function PassRejectTrn(ByVal pnSpr As Short, ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pIsForCustody As Boolean, ByVal pIsForRevoke As Boolean, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            PassRejectTrn = False
            If GetRecord(pAcNo, pDepositNo, TrnFDOptionEnum.NoOption, Nothing, 0, 0) Then
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    With Me
                        ' Custody takes precedence when both flags are set. If neither is set, the
                        ' record is still saved unchanged and the change history is still written.
                        If pIsForCustody Then 'Deposit Receipt in Custody
                            ' A value of 1 marks custody as authorised, and any earlier revoke
                            ' authorisation is reset to 0.
                            .IsCustodyAuthorised = 1
                            .CustodySupervisor = pnSpr
                            .IsCustodyRevokeAuthorised = 0
                        ElseIf pIsForRevoke Then 'Deposit Receipt being revoked
                            ' Approving a revoke also clears ReceiptInCustody, FDRinCostody and
                            ' the custody authorisation, so the receipt is no longer held in
                            ' custody.
                            .IsCustodyRevokeAuthorised = 1
                            .CustodyRevokeSupervisor = pnSpr
                            .ReceiptInCustody = 0
                            .FDRinCostody = 0
                            .IsCustodyAuthorised = 0
                        End If
                        If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                            PassRejectTrn = True
                            ' The fifth argument, 1, marks this history entry as a pass; the
                            ' reject path passes 0.
                            UpdateChangeHistory(.BranchCode, "DEPOSITMASTER", .Acno, pnSpr, 1, mNodeId, .Acno, .DepositNumber, Nothing)
                        End If
                    End With
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    With Me
                        If pIsForCustody Then 'Deposit Receipt in Custody
                            ' A value of 9 marks rejection, and both custody flags are cleared so
                            ' the deposit reads as not in custody.
                            .IsCustodyAuthorised = 9
                            .CustodySupervisor = pnSpr
                            .ReceiptInCustody = 0
                            .FDRinCostody = 0
                        ElseIf pIsForRevoke Then 'Deposit Receipt being revoked
                            .IsCustodyRevokeAuthorised = 9
                            .CustodyRevokeSupervisor = pnSpr
                            ' Rejecting a revoke clears only the revoke node and date and leaves
                            ' the custody flags as they were, so the receipt stays in custody.
                            .RevokeNode = 0
                            .CustodyRevokeDate = DBNull.Value
                        End If
                        If Me.InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                            PassRejectTrn = True
                            UpdateChangeHistory(.BranchCode, "DEPOSITMASTER", .Acno, pnSpr, 0, mNodeId, .Acno, .DepositNumber, Nothing)
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Reads the stored row afresh for the current Acno and DepositNumber instead of using the
    ''' loaded properties. Both checks always run and their messages accumulate in mvarErrorStr. If
    ''' no row is found, Rows(0) throws and the error is wrapped.
    ''' </summary>
    Public Function IsValidCustody() As Boolean
        Dim mDeposit As dDepositmaster
        Dim dt As New DataTable
        Try
            mDeposit = New dDepositmaster
            dt = mDeposit.GetRecord(Acno, DepositNumber, "", Nothing)
            ' A null or zero ReceiptInCustody means the receipt is free to be placed in custody.
            If IsDBNull(dt.Rows(0).Item("ReceiptInCustody")) Then
                IsValidCustody = True
            ElseIf dt.Rows(0).Item("ReceiptInCustody") = 0 Then
                IsValidCustody = True
            Else
                mvarErrorStr = mvarErrorStr + " Receipt is already in Custody "
                IsValidCustody = False
            End If

            ' A Status of 9 makes the deposit invalid even when it is not in custody, and a second
            ' message is appended.
            If Not IsDBNull(dt.Rows(0).Item("Status")) Then
                If dt.Rows(0).Item("Status") = 9 Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0565")
                    IsValidCustody = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustody", g_modName)
        Finally
            mDeposit = Nothing
            dt = Nothing
        End Try
    End Function
    Public Function IsValidRevoke() As Boolean
        Dim mDeposit As dDepositmaster
        Dim dt As New DataTable
        Try
            mDeposit = New dDepositmaster
            dt = mDeposit.GetRecord(Acno, DepositNumber, "", Nothing)
            ' This is the inverse of the custody check: a revoke is valid only when
            ' ReceiptInCustody is present and non-zero.
            If IsDBNull(dt.Rows(0).Item("ReceiptInCustody")) OrElse dt.Rows(0).Item("ReceiptInCustody") = 0 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0566")
                IsValidRevoke = False
            Else
                IsValidRevoke = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidRevoke", g_modName)
        Finally
            mDeposit = Nothing
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as the revoke list: a missing or empty table is returned as Nothing.
    ''' </summary>
    Public Function GetListForRevoke(ByVal pBranchId As Short) As DataTable
        Dim mDeposit As dDepositmaster
        Dim dt As New DataTable
        Try
            mDeposit = New dDepositmaster
            dt = mDeposit.GetListForRevoke(pBranchId)
            If dt Is Nothing Then
                Return Nothing
            ElseIf dt.Rows.Count = 0 Then
                Return Nothing
            Else
                Return dt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForRevoke", g_modName)
        Finally
            mDeposit = Nothing
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Branch, date and account ranges and the active/closed flags are passed straight through,
    ''' with 0.0 account numbers and Nothing dates as defaults. Unlike the list routines above, an
    ''' empty table is returned as is.
    ''' </summary>
    Public Function GetDepHistData(ByVal pFromBr As Int32, ByVal pToBr As Int32, Optional ByVal pFromDt As Object = Nothing, Optional ByVal pToDt As Object = Nothing, Optional ByVal pFromAcNo As Double = 0.0, Optional ByVal pToAcNo As Double = 0.0, Optional ByVal pActiveDeposit As Boolean = False, Optional ByVal pClosedDeposit As Boolean = False) As DataTable
        Dim mDeposit As dDepositmaster

        Dim dt As New DataTable
        Try
            mDeposit = New dDepositmaster

            dt = mDeposit.GetDepHistData(pFromBr, pToBr, pFromDt, pToDt, pFromAcNo, pToAcNo, pActiveDeposit, pClosedDeposit)

            GetDepHistData = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepHistData", g_modName)
        Finally
            mDeposit = Nothing

            dt = Nothing
        End Try
    End Function

End Class
