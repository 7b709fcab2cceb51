' Authorises or rejects a pending limit account record and applies the decision to the customer
' credit line, security data, change history and follow-up schedules. Pass and Reject both load
' the record through GetRecord into rsMain, branch on whether Authorised is 5, edit row 0 in place
' and save it through objDTrans, which each of them creates at the start and clears in Finally.
' The follow-up work depends on pAuthoId: Limit_Acc builds stock, inspection and review schedules
' and may raise a charges voucher, while Limit_Acc_Security replays or reverses the values logged
' in change history under BatchIdForPassReject. Step results are combined with And, which in
' Visual Basic does not short-circuit, so later steps still run after an earlier one fails.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Partial Public Class bLimitAccount
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns False and changes nothing when GetRecord finds no row, because the function result
    ''' starts as False. When Authorised is 5, the row gets Status 9, or a new RenewalDate when
    ''' called from lien cancellation, and Amount is taken back off the customer credit line.
    ''' Otherwise the pending entry is authorised and its schedules, security, insurance and history
    ''' are updated.
    ''' </summary>
    Public Function Pass(ByVal pAuthoId As EnumClass.AuthoIDEnum, ByVal pBranchId As Int32, _
                         ByVal pAcNo As Double, ByVal pLimitNo As Int16, ByVal pSpr As Int32, Optional ByVal pSecEffDate As Object = Nothing, _
                         Optional ByVal pFromLienCancelAutho As Boolean = False, Optional pMatDate As Object = Nothing) As Boolean


        Try

            objDTrans = New dLimitAccount
            Dim objChgHist As New dChangeHistory
            Dim lAuthorisationNode As Int32
            Dim lCustNo As Int32
            lAuthorisationNode = AuthorisationNode

            ' The customer number comes from the account number before the record is loaded, and
            ' it is used for both credit line updates below.
            lCustNo = gCustomerID(pAcNo)
            If GetRecord(pAcNo, pLimitNo) = True Then
                Pass = True

                If Me.Authorised = 5 Then
                    If pFromLienCancelAutho = False Then
                        rsMain.Rows(0).Item("Status") = 9
                    Else
                        ' RenewalDate becomes the day before the earlier of the maturity date and
                        ' the working date. For example, maturity on the 10th with a working date
                        ' of the 20th gives the 9th; a later maturity, or none at all, gives the
                        ' 19th.
                        If Not IsDateNull(pMatDate) Then
                            Dim lWorkingDate As Object
                            lWorkingDate = FetchWorkingDate(Me.BranchCode)
                            If CDate(pMatDate) < lWorkingDate Then
                                rsMain.Rows(0).Item("RenewalDate") = CDate(pMatDate).AddDays(-1)
                            Else
                                rsMain.Rows(0).Item("RenewalDate") = CDate(lWorkingDate).AddDays(-1)
                            End If
                        Else
                            Dim lWorkingDate As Object
                            lWorkingDate = FetchWorkingDate(Me.BranchCode)
                            rsMain.Rows(0).Item("RenewalDate") = CDate(lWorkingDate).AddDays(-1)
                        End If
                    End If
                    rsMain.Rows(0).Item("Authorised") = 0
                    rsMain.Rows(0).Item("CorrSpr") = pSpr
                    rsMain.Rows(0).Item("AuthorisationNode") = lAuthorisationNode
                    ' In this branch the row is saved only once, after all its column edits. The
                    ' change history result below is not combined into Pass.
                    Pass = objDTrans.InsertUpdateRecord(rsMain) And Pass
                    UpdateChangeHistory(Me.BranchCode, "LimitAccount", Me.Acno, pSpr, 1, lAuthorisationNode, Me.Acno, Me.LimitNumber, Nothing)


                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc_Security Then
                        UpdateSecurityMaster(9, pAuthoId, pFromLienCancelAutho, pSpr)
                    End If

                    Dim objCustCL As New bCustomerCreditLine
                    ' The credit line is found by the record's CustCreditLineNo and the customer.
                    ' If none is found it is skipped and Pass is unchanged. For example,
                    ' UsedAmount 500000 less an Amount of 200000 is saved as 300000.
                    If objCustCL.GetRecord(CustCreditLineNo, lCustNo, 0) = True Then
                        objCustCL.UsedAmount = objCustCL.UsedAmount - Amount
                        Pass = objCustCL.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) And Pass
                    End If
                    objCustCL = Nothing

                Else
                    ' Schedules are built only for Limit_Acc and only for a frequency above zero.
                    ' pSecEffDate lets the stock schedule start from the security effective date
                    ' instead of the working date.
                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc Then
                        If Me.StockFreq > 0 Then


                            Pass = GenerateStockSchedule(mSecEffDate:=pSecEffDate) And Pass


                        End If
                        If Me.InspFreq > 0 Then
                            Pass = GenerateInspectionSchedule() And Pass
                        End If

                        If GetBankNature() = EnumClass.BankNatureEnum.BankOfDhaka Or GetBankNature = 20 Then
                            If Me.ReviewFreq > 0 Then
                                Pass = GenerateReviewSchedule() And Pass
                            End If
                        End If

                        ' The voucher is posted on the branch working date. It is raised only when
                        ' both the processing charge amount and its account number are nonzero.
                        If GetBankNature() = EnumClass.BankNatureEnum.GujaratStateCooPBank_Ltd Or IsRuleEnable(EnumClass.RuleNo.LoanValueDateCharges) Then
                            If mvarProcessingChgAmt <> 0 And mvarProcessingChgAcNo <> 0 Then
                                Dim objLoan As New bLoanDetails
                                Pass = objLoan.GenerateChargesVoucher(FetchWorkingDate(mvarBranchCode), mvarAcno, 1, mvarProcessingChgAmt, pSpr, lAuthorisationNode, mvarBranchCode, mvarProcessingChgAcNo) And Pass
                                objLoan = Nothing
                            End If

                        End If

                    Else
                        ' For other authorisation types, a review schedule is added only when none
                        ' exists yet for this account and limit, so a second authorisation does
                        ' not create duplicate rows.
                        If GetBankNature() = EnumClass.BankNatureEnum.BankOfDhaka Or GetBankNature = 20 Then
                            If Me.ReviewFreq > 0 Then
                                'IS EXIT RECORD IN REVIEW SCHEDULE?
                                If Me.CheckAlreadyExitRecord(Me.Acno, Me.LimitNumber) = False Then
                                    Pass = GenerateReviewSchedule() And Pass
                                End If

                            End If
                        End If

                    End If

                    ' The credit line is updated before the row is marked authorised and saved.
                    ' Pass is False when any step, or the save below, fails.
                    Pass = UpdateCustCreditLine_PassRejEntry(pAuthoId, EnumClass.TransactionPassRejectEnum.Pass, lCustNo) And Pass

                    rsMain.Rows(0).Item("Authorised") = 0

                    ' Limit_Acc records the approver in Supervisor, while other types record it in
                    ' CorrSpr. Security master status 1 and the insurance marking are applied in
                    ' both cases, and their results are not combined into Pass.
                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc Then


                        rsMain.Rows(0).Item("Supervisor") = pSpr
                        rsMain.Rows(0).Item("AuthorisationNode") = lAuthorisationNode
                        UpdateSecurityMaster(1, pAuthoId, False, pSpr)
                        MarkInsuranceAuthorised(pSpr)

                    Else
                        UpdateSecurityMaster(1, pAuthoId, False, pSpr)
                        rsMain.Rows(0).Item("CorrSpr") = pSpr
                        MarkInsuranceAuthorised(pSpr)
                    End If

                    ' This save writes the Authorised, approver and node columns set above. A
                    ' False result lowers Pass, but the history and interest steps below still
                    ' run.
                    Pass = objDTrans.InsertUpdateRecord(rsMain) And Pass


                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc_Security Then
                        If GetBankNature() = EnumClass.BankNatureEnum.JKBank Then
                            Dim objLoanParam As New dLoanAccountTypePara
                            If objLoanParam.IsGoldMaxplus(Me(Acno), gAcCurrency(Acno)) = True Then
                                Dim lWorkingDate As Object
                                lWorkingDate = FetchWorkingDate(Me.BranchCode)
                                objDTrans.UpdateLoanDetandScheduleForGoldPlus(Me.Acno, lWorkingDate, Me.RenewalDate)
                            End If
                            objLoanParam = Nothing
                        End If
                        ' The False argument marks the batch history as passed; Reject makes the
                        ' same call with True.
                        objChgHist.MarkhistoryAutho(BatchIdForPassReject, pBranchId, pSpr, lAuthorisationNode, False, Nothing, Nothing, Nothing, "")
                    ElseIf pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc Then
                        UpdateChangeHistory(Me.BranchCode, "LimitAccount", Me.Acno, pSpr, 1, lAuthorisationNode, Me.Acno, Me.LimitNumber, Nothing)
                    End If

                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc_Security Or pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc Then
                        'DEPOSIT LIMIT INTEREST ON CREDIT
                        If GetBankNature() = 20 Then
                            Dim lWorkingDate As Object
                            lWorkingDate = FetchWorkingDate(Me.BranchCode)
                            GenerateIntRateForDepositLimit(Me.Acno, lWorkingDate, pSpr)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' The exception is wrapped with the method name and g_modName and rethrown. Finally
            ' still clears objDTrans.
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            objDTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the lookup straight to dLimitAccount and returns whether a review schedule row
    ''' already exists for the account and limit.
    ''' </summary>
    Public Function CheckAlreadyExitRecord(ByVal AcNo As Long, ByVal LimitNo As Long) As Boolean
        Dim objlimitAcc As dLimitAccount
        Try
            objlimitAcc = New dLimitAccount
            CheckAlreadyExitRecord = objlimitAcc.CheckAlreadyExitRecord(AcNo, LimitNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAlreadyExitRecord", g_modName)
        Finally
            objlimitAcc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no row is loaded. When Authorised is 5, only the pending flag, CorrSpr
    ''' and node are reset and saved, and Status keeps its loaded value. Otherwise Limit_Acc gets
    ''' Status 9 and its security data marked 9, while Limit_Acc_Security is rolled back to the
    ''' values logged in its change batch and its old security data is reversed.
    ''' </summary>
    Public Function Reject(ByRef pAuthoId As EnumClass.AuthoIDEnum, ByVal pBranchId As Int32, ByVal pAcNo As Double, ByVal pLimitNo As Int16, ByVal pSpr As Int32) As Boolean
        Try
            objDTrans = New dLimitAccount
            Dim objChgHist As New dChangeHistory
            Dim lCustNo As Int32
            Dim lAuthorisationNode As Int32
            lCustNo = gCustomerID(pAcNo)
            lAuthorisationNode = AuthorisationNode
            If GetRecord(pAcNo, pLimitNo) = True Then
                Reject = True
                If Me.Authorised = 5 Then
                    rsMain.Rows(0).Item("Authorised") = 0
                    rsMain.Rows(0).Item("CorrSpr") = pSpr
                    rsMain.Rows(0).Item("AuthorisationNode") = lAuthorisationNode
                    Reject = objDTrans.InsertUpdateRecord(rsMain) And Reject
                Else


                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc Then
                        rsMain.Rows(0).Item("Status") = 9
                    End If
                    rsMain.Rows(0).Item("Authorised") = 0
                    rsMain.Rows(0).Item("Supervisor") = pSpr
                    rsMain.Rows(0).Item("AuthorisationNode") = lAuthorisationNode

                    ' The columns set above are saved by UpdateLimitOldValuesByRejection, which
                    ' restores the logged columns on the same rsMain before saving. A logged
                    ' column with the same ordinal as one set above would take its old value
                    ' instead.
                    If pAuthoId = EnumClass.AuthoIDEnum.Limit_Acc_Security Then
                        Reject = UpdateLimitOldValuesByRejection(Me.BatchIdForPassReject, pAcNo, pLimitNo, pBranchId) And Reject
                        objChgHist.MarkhistoryAutho(BatchIdForPassReject, pBranchId, pSpr, lAuthorisationNode, True, Nothing, Nothing, Nothing, "")
                        Reject = ReverseOldSecurityDataValues(pAcNo, pLimitNo, CorrectionID) And Reject
                    Else
                        ' This branch saves rsMain here, because the security branch saves it
                        ' inside UpdateLimitOldValuesByRejection.
                        Reject = UpdateSecurityDataStatusRejectNewLimit(pAcNo, pLimitNo) And Reject
                        Reject = objDTrans.InsertUpdateRecord(rsMain) And Reject
                        UpdateChangeHistory(Me.BranchCode, "LimitAccount", pAcNo, pSpr, 0, lAuthorisationNode, Me.Acno, Me.LimitNumber, Nothing)
                    End If

                    Reject = UpdateCustCreditLine_PassRejEntry(pAuthoId, EnumClass.TransactionPassRejectEnum.Reject, lCustNo) And Reject
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            objDTrans = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Each change-history row's FieldCode is treated as a column ordinal of rsMain, and its
    ''' OldValue is written into row 0. For example, FieldCode 4 with OldValue "12" sets column 4 to
    ''' "12". A FieldCode outside the column range is ignored. Returns True only when rsMain has a
    ''' row and the save succeeds; with no history rows the row is saved unchanged, and an empty
    ''' rsMain saves nothing and returns False.
    ''' </summary>
    Public Function UpdateLimitOldValuesByRejection(ByVal pBatchID As Integer, ByVal pAcNo As Double, ByVal pLimitNo As Short, ByVal pBranchId As Int32) As Boolean
        Dim objChgHist As dChangeHistory
        Dim objLimit As dLimitAccount
        Dim lOldFieldData As DataTable
        Try
            objChgHist = New dChangeHistory
            objLimit = New dLimitAccount
            Dim Count As Int16
            Dim drOldVal As DataRow


            lOldFieldData = objChgHist.GetListByBatchId(pBatchID, pBranchId, pAcNo, pLimitNo, Nothing, "")


            If (Me.rsMain.Rows.Count > 0) Then
                If lOldFieldData.Rows.Count > 0 Then
                    For Each drOldVal In lOldFieldData.Rows
                        For Count = 0 To rsMain.Columns.Count - 1
                            If Count = drOldVal.Item("FieldCode") Then
                                ' RecordChanges logs a null column as an empty old value; it
                                ' restores null, as a numeric or date column takes no "".
                                Me.rsMain.Rows(0).Item(Count) = IIf((drOldVal.Item("OldValue") & "") = "", DBNull.Value, drOldVal.Item("OldValue"))
                                Exit For
                            End If
                        Next
                    Next
                End If

                If objLimit.InsertUpdateRecord(Me.rsMain) = True Then
                    UpdateLimitOldValuesByRejection = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLimitOldValuesByRejection", g_modName)
        Finally
            objChgHist = Nothing
            objLimit = Nothing
            lOldFieldData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the stock statement schedule from the first due date to one month past the financial
    ''' year end in the bank parameters. Each row's stock month is the month before its due date, or
    ''' the due date's month when StockFreq is 0.
    ''' </summary>
    Public Function GenerateStockSchedule(Optional ByVal mStockDay As Integer = 0, Optional ByVal mSecEffDate As Object = Nothing) As Boolean
        Dim objStock As bStockTransaction
        Dim objBankPara As bBankParameters
        Try
            Dim mFinYearEnd As Object
            Dim lWorkingDate As Date
            Dim mNewDate As Date
            mFinYearEnd = ""
            objStock = New bStockTransaction
            objBankPara = New bBankParameters
            If objBankPara.GetRecord Then
                mFinYearEnd = objBankPara.YearEndDate
            End If
            If IsDateNull(mSecEffDate) Then
                lWorkingDate = FetchWorkingDate(Me.BranchCode)
            Else
                lWorkingDate = CDate(mSecEffDate)
            End If

            ' The base date moves to its month end, so a mid-March base becomes 31 March. With
            ' mStockDay 5, the first date is then 5 April, and December rolls over to 5 January of
            ' the next year.
            lWorkingDate = DateSerial(lWorkingDate.Year, lWorkingDate.Month, Date.DaysInMonth(lWorkingDate.Year, lWorkingDate.Month))

            If mStockDay <> 0 Then
                If Month(lWorkingDate) = 12 Then
                    mNewDate = DateSerial(Year(lWorkingDate) + 1, 1, mStockDay)
                Else
                    mNewDate = DateSerial(Year(lWorkingDate), Month(lWorkingDate) + 1, mStockDay)
                End If
            Else
                mNewDate = lWorkingDate
            End If

            If (GetBankNature() = 20) Then
                'mNewDate is +25days is the Due date
                mNewDate = mNewDate.AddDays(25)
            Else
                'mNewDate is + 10days is the Due date
                mNewDate = mNewDate.AddDays(10)
            End If

            'mNewDate is effective date for upto month




            Do
                ' The same bStockTransaction object is refilled and inserted on each pass. Because
                ' the end test follows the insert, at least one row is always written.
                With objStock

                    .Acno = Me.Acno
                    .CustNo = gCustomerID(Me.Acno)
                    .BranchCode = Me.BranchCode
                    If Me.StockFreq <> 0 Then


                        ' The stock month is the month before the due date. A due date of 10 April
                        ' gives StockMth 3 and a DPEffectiveDate of 1 March, and a January due
                        ' date gives month 12 of the previous year.
                        If Month(mNewDate) = 1 Then
                            .StockMth = 12
                            .StockYr = Val(mNewDate.ToString("yyyy")) - 1
                        Else
                            .StockMth = Month(mNewDate) - 1
                            .StockYr = Val(mNewDate.ToString("yyyy"))
                        End If


                    Else

                        .StockMth = Month(mNewDate)
                        .StockYr = Val(mNewDate.ToString("yyyy"))

                    End If
                    .DueDate = mNewDate

                    .DPEffectiveDate = New Date(.StockYr, .StockMth, 1)
                    .DrawingPower = Me.DrawingPower
                    .Margin = Me.MarginPercentage
                    .Operator_Renamed = Me.Operator_Renamed
                    .SecurityCode = Me.SecurityCode
                    .StockValue = Me.StockValue
                    .StockDate = Me.StockEffectiveDate

                    .LimitNo = Me.LimitNumber

                    ' With mStockDay set, the step is Fix(StockFreq / 30) whole months, so 45
                    ' gives 1 month. Without it, a multiple of 30 steps by months, so 90 gives 3,
                    ' and any other value steps by days, so 45 gives 45 days.
                    If mStockDay <> 0 Then
                        mNewDate = DateAdd(DateInterval.Month, Fix(Me.StockFreq / 30), mNewDate)
                    Else
                        If (Me.StockFreq Mod 30) = 0 Then
                            mNewDate = DateAdd(DateInterval.Month, Me.StockFreq / 30, mNewDate)
                        Else
                            mNewDate = DateAdd(DateInterval.Day, CDbl(Me.StockFreq), mNewDate)
                        End If
                    End If

                    GenerateStockSchedule = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            Loop While mNewDate <= CDate(mFinYearEnd).AddMonths(1)
            ' Reached only once the loop ends, so the method reports True whatever each insert
            ' returned; a failure reaches the caller only as an exception.
            GenerateStockSchedule = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateStockSchedule", g_modName)
        Finally
            objBankPara = Nothing
            objStock = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Setting rs to Nothing in Finally clears only the local reference; the table already assigned
    ''' as the result is still returned.
    ''' </summary>
    Public Function GetDistSecurityListForChgReg(ByVal pAcNo As Double) As DataTable
        Dim objLimit As dLimitAccount
        Dim rs As DataTable
        Try
            objLimit = New dLimitAccount
            rs = objLimit.GetDistSecurityLstForChgReg(pAcNo)
            GetDistSecurityListForChgReg = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistSecurityListForChgReg", g_modName)
        Finally
            rs = Nothing
            objLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reuses the objDTrans that Reject created, or creates one when called on its own. It sets the
    ''' security data for the account and limit to status 9 with a False flag.
    ''' </summary>
    Private Function UpdateSecurityDataStatusRejectNewLimit(ByVal pAcNo As Double, ByVal pLimitNumber As Int16) As Boolean
        Try
            If objDTrans Is Nothing Then objDTrans = New dLimitAccount
            UpdateSecurityDataStatusRejectNewLimit = objDTrans.UpdateSecurityDataStatus(pAcNo, pLimitNumber, 9, False)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityDataStatusRejectNewLimit", g_modName)
        End Try

    End Function

End Class
