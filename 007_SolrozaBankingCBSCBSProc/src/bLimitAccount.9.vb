' Limit-account utilities that read rows through data-layer classes and write each result back
' with InsertUpdateRecord, using DataUpdateEnum.Insert or DataUpdateEnum.Update. They build
' inspection and review schedules, restore security data from history and recompute
' security-master used amounts, adjust used amounts when a limit's status changes, split
' term-deposit rate records when the rate changes, and mark insurance authorised. The private
' methods read instance properties such as Acno, BranchCode, LimitNumber, ReviewDate, ReviewFreq
' and the two security display tables, so those must be filled before they run. Errors are wrapped
' by LANVOVEXError and rethrown, except in MarkInsuranceAuthorised, which returns False.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports Solroza.Banking.CBS.Functions


Partial Public Class bLimitAccount
    Inherits BusinessCommon

    ''' <summary>
    ''' Inserts one inspection transaction for each row returned for the branch and account range.
    ''' It returns True only when rows were found; with no rows the function keeps its default
    ''' False.
    ''' </summary>
    Public Function GenerateInspectionScheduleUtility(ByVal pFBranchCode As Integer, ByVal pTBranchCode As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pOpr As Integer) As Boolean
        Dim objInspTrn As bInspectionTransaction
        Dim objInspTrnD As dInspectionTransaction
        Dim objBankParm As bBankParameters
        Dim lintLoopCounter As Integer
        Dim ldtNextDueDate As Object, lconWorkingDate As Object
        Dim ldtTable As DataTable
        Try
            Dim lconYearEnd As Object = ""
            objInspTrn = New bInspectionTransaction()
            objBankParm = New bBankParameters()
            objInspTrnD = New dInspectionTransaction()

            ' The working date is set only when the bank parameter record loads. It is the
            ' fallback base date and the entry date of every inserted row.
            If objBankParm.GetRecord = True Then
                lconYearEnd = objBankParm.YearEndDate
                lconWorkingDate = objBankParm.WorkingDate
            End If
            ldtTable = objInspTrnD.GetInspectionGenerateRecord(pFBranchCode, pTBranchCode, pFAcno, pTAcno)
            If ldtTable.Rows.Count > 0 Then
                For lintLoopCounter = 0 To ldtTable.Rows.Count - 1
                    ' The base date is the last inspection date, else the sanction date, else the
                    ' working date; InspFreq days are added to it, and a null frequency counts as
                    ' 0. Example: InspDate and sanctionDate both null, InspFreq 90, so the due
                    ' date is the working date plus 90 days.
                    If IsDBNull(ldtTable.Rows(lintLoopCounter)("InspDate")) Then
                        If IsDBNull(ldtTable.Rows(lintLoopCounter)("sanctionDate")) Then
                            ldtNextDueDate = DateAdd(DateInterval.Day, IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("InspFreq")), 0, ldtTable.Rows(lintLoopCounter)("InspFreq")), FormatDateForDB(lconWorkingDate))
                        Else
                            ldtNextDueDate = DateAdd(DateInterval.Day, IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("InspFreq")), 0, ldtTable.Rows(lintLoopCounter)("InspFreq")), FormatDateForDB(ldtTable.Rows(lintLoopCounter)("sanctionDate")))
                        End If
                    Else
                        ldtNextDueDate = DateAdd(DateInterval.Day, IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("InspFreq")), 0, ldtTable.Rows(lintLoopCounter)("InspFreq")), FormatDateForDB(ldtTable.Rows(lintLoopCounter)("InspDate")))
                    End If
                    With objInspTrn
                        .Acno = IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("Acno")), 0, ldtTable.Rows(lintLoopCounter)("Acno"))
                        ' The customer number is looked up from the account number, and a null
                        ' Acno is passed as 0.
                        .CustNo = gCustomerID(IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("Acno")), 0, ldtTable.Rows(lintLoopCounter)("Acno")))
                        .BranchCode = IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("BranchCode")), 0, ldtTable.Rows(lintLoopCounter)("BranchCode"))
                        .LimitNo = IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("LimitNumber")), 0, ldtTable.Rows(lintLoopCounter)("LimitNumber"))
                        .SecurityCrLineNo = IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("CustCrLineNo")), 0, ldtTable.Rows(lintLoopCounter)("CustCrLineNo"))
                        .NextDueDate = ldtNextDueDate
                        .Operator_Renamed = pOpr
                        .EntryDate = lconWorkingDate
                        ' New schedule rows start active (StatusInd 1) and unauthorised
                        ' (Authorised 0).
                        .StatusInd = 1
                        .Authorised = 0
                        ldtNextDueDate = DateAdd(DateInterval.Day, IIf(IsDBNull(ldtTable.Rows(lintLoopCounter)("InspFreq")), 0, ldtTable.Rows(lintLoopCounter)("InspFreq")), ldtNextDueDate)
                        ' The same objInspTrn is reused for every row, so each field is reassigned
                        ' before each Insert.
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                Next
                GenerateInspectionScheduleUtility = True
            End If
        Catch excp As Exception
            ' Rows inserted before the failure are not undone here.
            Throw LANVOVEXError(excp, "GenerateInspectionScheduleUtility", g_ModName)
        Finally
            objBankParm = Nothing
            objInspTrn = Nothing
            objInspTrnD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each history row for the account and limit overwrites its current security data record, and
    ''' pCorrId is passed through as given. The security master's used amount is then recomputed,
    ''' and the method returns True even when no history rows exist.
    ''' </summary>
    Public Function ReverseOldSecurityDataValues(ByVal pAcno As Double, ByVal pLimitNo As Integer, Optional ByVal pCorrId As Integer = 0) As Boolean
        Dim objSecurityData As bSecurityData
        Dim objSecurityDataHisD As dSecurityDataHistory
        Dim ldtSecurityDataTable As DataTable
        Dim lobjRow As DataRow
        Dim lTotalUsedAmount As Decimal
        Dim objSecMaster As bSecurityMaster
        Try
            objSecurityData = New bSecurityData()
            objSecurityDataHisD = New dSecurityDataHistory()

            ldtSecurityDataTable = objSecurityDataHisD.GetSecurityDataListForReverseValues(pAcno, pLimitNo, pCorrId)
            objSecMaster = New bSecurityMaster()
            If ldtSecurityDataTable.Rows.Count > 0 Then
                For Each lobjRow In ldtSecurityDataTable.Rows
                    ' A history row whose current record cannot be loaded is skipped completely,
                    ' including the master recalculation.
                    If objSecurityData.GetRecord(lobjRow("BranchCode"), lobjRow("Acno"), lobjRow("LimitNumber"), lobjRow("SerialNumber"), lobjRow("FieldNumber")) = True Then
                        objSecurityData.BranchCode = lobjRow("BranchCode")
                        objSecurityData.Acno = lobjRow("Acno")
                        objSecurityData.LimitNumber = lobjRow("LimitNumber")
                        objSecurityData.SerialNumber = lobjRow("SerialNumber")
                        objSecurityData.SecurityCode = lobjRow("SecurityCode")
                        objSecurityData.SecurityBaseCode = lobjRow("SecurityBaseCode")
                        objSecurityData.FieldNumber = lobjRow("FieldNumber")
                        ' A null caption or text value becomes "", and null numeric value and
                        ' status become 0. ValueD, SecurityId and SecurityType are copied as they
                        ' are.
                        objSecurityData.Caption = IIf(IsDBNull(lobjRow("Caption")), "", lobjRow("Caption"))
                        objSecurityData.ValueV = IIf(IsDBNull(lobjRow("ValueV")), "", lobjRow("ValueV"))
                        objSecurityData.ValueN = IIf(IsDBNull(lobjRow("ValueN")), 0, lobjRow("ValueN"))
                        objSecurityData.ValueD = lobjRow("ValueD")
                        objSecurityData.Status = IIf(IsDBNull(lobjRow("Status")), 0, lobjRow("Status"))
                        objSecurityData.SecurityId = lobjRow("SecurityId")
                        objSecurityData.SecurityType = lobjRow("SecurityType")
                        objSecurityData.InsertUpdateRecord(DataUpdateEnum.Update)

                        ' UsedAmount is set to the full recomputed total for the security id
                        ' rather than adjusted by a difference, so repeating the call gives the
                        ' same amount.
                        lTotalUsedAmount = 0
                        ' GetTotalSecurityAmtForSecId runs after the Update above, so the total
                        ' includes the restored values.
                        If objSecMaster.GetRecordBySecurityID(objSecurityData.SecurityId) = True Then
                            lTotalUsedAmount = objSecurityData.GetTotalSecurityAmtForSecId(objSecurityData.SecurityId)
                            objSecMaster.UsedAmount = lTotalUsedAmount
                            objSecMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                Next
            End If
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "ReverseOldSecurityDataValues", g_ModName)
        Finally
            objSecurityData = Nothing
            objSecurityDataHisD = Nothing
            objSecMaster = Nothing
            ' The table is cleared and disposed whether or not the loop succeeded.
            If Not ldtSecurityDataTable Is Nothing Then
                ldtSecurityDataTable.Clear()
                ldtSecurityDataTable.Dispose()
                ldtSecurityDataTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Inserts one pending review row for this instance's account and limit. Its due date is
    ''' ReviewFreq days after ReviewDate, or after the branch working date when ReviewDate is
    ''' Nothing; with ReviewFreq 180 and no ReviewDate, the due date is the working date plus 180
    ''' days.
    ''' </summary>
    Private Function GenerateReviewSchedule() As Boolean
        Dim objLimitReviewTrn As bLimitReviewTrn
        Dim lContWorkingdate As Object, lconDueDate As Object

        Try
            Dim lYearEndDate As Object = ""
            objLimitReviewTrn = New bLimitReviewTrn()
            lContWorkingdate = FetchWorkingDate(BranchCode)

            If ReviewDate Is Nothing Then
                lconDueDate = DateAdd(DateInterval.Day, ReviewFreq, lContWorkingdate)
            Else
                lconDueDate = DateAdd(DateInterval.Day, ReviewFreq, ReviewDate)
            End If
            With objLimitReviewTrn
                .Acno = Acno
                .BranchCode = BranchCode
                .LimitNo = LimitNumber
                ' The review date stays DBNull because the review has not yet taken place; only
                ' the due date is set.
                .ReveiewDate = DBNull.Value
                .DueDate = lconDueDate
                .Operator_Renamed = Operator_Renamed
                ' EntryDate comes from the system clock (Now), not from the branch working date
                ' used for the due date.
                .EntryDate = Now
                .Status = 1
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            GenerateReviewSchedule = True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GenerateReviewSchedule", g_ModName)
        Finally
            objLimitReviewTrn = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Delegates to the data layer, passing blnTODLimit through unchanged.
    ''' </summary>
    Public Function GetAcTotalLimit(ByVal dblAcno As Double, ByVal dtWorkingDate As Date, Optional ByVal blnTODLimit As Boolean = False) As Decimal
        Dim ObjLimit As dLimitAccount
        Try
            ObjLimit = New dLimitAccount
            Return ObjLimit.getAcTotalLimit(dblAcno, dtWorkingDate, blnTODLimit)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTotalLimit", g_modName)
        Finally
            ObjLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer, and an omitted limit number is passed as 0.
    ''' </summary>
    Public Function GetSecuritycodefromLimit(ByVal dblacno As Double, Optional ByVal intLimitNo As Integer = 0) As Integer
        Dim ObjLimit As dLimitAccount
        Try
            ObjLimit = New dLimitAccount
            Return ObjLimit.GetSecuritycodefromLimit(dblacno, intLimitNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecuritycodefromLimit", g_modName)
        Finally
            ObjLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table unchanged.
    ''' </summary>
    Private Function GetLastTODRecord(ByVal dblacno As Double) As DataTable
        Dim objLimit As New dLimitAccount
        Try
            Return objLimit.GetLastTODRecord(dblacno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastTODRecord", g_ModName)
        Finally
            objLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each row in SecurityDataDisplayList1, loads field 99 of the security data for that
    ''' serial, finds its security master and moves UsedAmount by the row's ValueN. pStatus 1 adds
    ''' the amount, pStatus 9 subtracts it and closes the marking, and any other status writes the
    ''' master back unchanged. Example: UsedAmount 500, ValueN 800 and pStatus 9 give -300, which is
    ''' clamped to 0.
    ''' </summary>
    Private Function UpdateSecurityMaster1(ByVal mvarBranchCode As Integer, ByVal Acno As Double, _
                                           ByVal LimitNumber As Integer, ByVal pStatus As Short) As Boolean
        Dim objSecMaster As bSecurityMaster
        Dim ldecSecAmount As Decimal
        Dim lintSerialNumber As Integer
        Dim lintSecID As Integer
        Dim lobjRow As DataRow
        Dim objSecurityData As bSecurityData
        Try
            UpdateSecurityMaster1 = True
            objSecMaster = New bSecurityMaster()
            objSecurityData = New bSecurityData()

            For Each lobjRow In SecurityDataDisplayList1.Rows
                lintSerialNumber = lobjRow("SerialNumber")
                ' Appending "" lets Val turn DBNull or an empty value into 0.
                ldecSecAmount = Val(lobjRow("ValueN") & "")

                If objSecurityData.GetRecord(mvarBranchCode, Acno, LimitNumber, lintSerialNumber, 99) Then
                    lintSecID = objSecurityData.SecurityId
                    If objSecMaster.GetRecordBySecurityID(lintSecID) Then
                        If pStatus = 1 Then
                            objSecMaster.UsedAmount = objSecMaster.UsedAmount + ldecSecAmount
                        ElseIf pStatus = 9 Then
                            objSecMaster.UsedAmount = objSecMaster.UsedAmount - ldecSecAmount
                            If objSecMaster.UsedAmount < 0 Then objSecMaster.UsedAmount = 0
                            ' Runs once for every matching row, each time with the same account
                            ' and limit.
                            objSecurityData.CloseMarkingForAcClose(Acno, LimitNumber)
                        End If
                        objSecMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityMaster1", g_ModName)
        Finally
            objSecMaster = Nothing
            objSecurityData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the account uses a term-deposit base code and takes the rate supplied in
    ''' lintNewRate. When the current TermDepositRate record differs from that rate, the record is
    ''' closed the day before the working date, and a new record carries the new rate from the
    ''' working date to the old ending date. Example: an old record ending on day E becomes working
    ''' date minus one, and the new record runs from the working date to E.
    ''' </summary>
    Private Function GenerateIntRateForDepositLimit(ByVal pAcno As Double, ByVal pworkingDate As Object, ByVal pblOperator As Integer) As Object
        Dim objBasecode As New dLimitAccount
        Dim objIntRateMaster As bIntRateMaster
        Dim objIntRateMasterD As dIntRateMaster
        Dim lblnSuccess As Boolean
        Dim lintNewRate As Decimal
        Dim ldtOldEndingDate As Object
        Try
            lblnSuccess = objBasecode.IsTermDepositBaseCode(pAcno, 1, lintNewRate)
            If lblnSuccess = True Then
                objIntRateMaster = New bIntRateMaster()
                objIntRateMasterD = New dIntRateMaster()
                ' No change is made when no rate record exists for the working date or when the
                ' rate is already equal.
                If objIntRateMaster.GetRecord(pAcno, InterestRateTypeEnum.TermDepositRate, pworkingDate) = True Then
                    If objIntRateMaster.Rate1 <> lintNewRate Then
                        ldtOldEndingDate = objIntRateMaster.EndingDate
                        objIntRateMaster.EndingDate = CDate(pworkingDate).AddDays(-1)
                        objIntRateMaster.ModifiedDate = pworkingDate
                        ' The new record is inserted only if closing the old one succeeded.
                        ' Because the same object is reused, the account and rate type carry over
                        ' from the loaded record.
                        If objIntRateMaster.InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                            With objIntRateMaster
                                .CreationDate = pworkingDate
                                .Rate1 = lintNewRate
                                .Operator_Renamed = pblOperator
                                ' The same operator is stored as both operator and supervisor, and
                                ' the new rate is left unauthorised.
                                .Supervisor = pblOperator
                                .Authorised = 0
                                .StartingDate = pworkingDate
                                .EndingDate = ldtOldEndingDate
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateIntRateForDepositLimit", g_ModName)
        Finally
            objIntRateMaster = Nothing
            objBasecode = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Flags insurance as authorised for each serial in SecurityDataDisplayList, using this
    ''' instance's account and limit and the supervisor pSpr (0 when omitted).
    ''' </summary>
    Private Function MarkInsuranceAuthorised(Optional ByVal pSpr As Integer = 0) As Boolean
        Dim objLimit As dLimitAccount
        Dim lobjRow As DataRow
        Dim lintSerialNumber As Integer
        Try
            MarkInsuranceAuthorised = True
            objLimit = New dLimitAccount()
            For Each lobjRow In SecurityDataDisplayList.Rows
                lintSerialNumber = lobjRow("SerialNumber")
                objLimit.UpdateInsuranceAuthorised(Acno, LimitNumber, lintSerialNumber, pSpr)
            Next
        Catch ex As Exception
            ' The wrapped exception is built but not thrown, so a failure reaches the caller only
            ' as a False return, and serials updated before it stay updated.
            LANVOVEXError(ex, "MarkInsuranceAuthorised", g_modName)
            MarkInsuranceAuthorised = False
        Finally
            objLimit = Nothing
        End Try
    End Function

End Class
