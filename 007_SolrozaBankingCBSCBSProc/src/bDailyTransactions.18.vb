' Business-layer routines for daily transactions: loading and checking the multiple-debit entries
' behind a cashier token, reading government head descriptions, generating a commission or
' exchange system voucher for a remittance, and querying branch cashier settings. Most methods
' create a data or business object, delegate to it and rethrow any exception through LANVOVEXError
' with the procedure name. User-facing problems are reported by appending resource messages to
' ErrorStr, each ending in "|", and returning False. Loaded debit rows go into the shared
' MyMultipleCashWithDr collection. A generated voucher is written through a separate
' bDailyTransactions instance, then logged as income leakage and announced through NotifyEventMsg.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True once every row for the token is appended to MyMultipleCashWithDr. The
    ''' collection is created on first use and never cleared here, so repeated calls keep adding
    ''' entries. DenominationStat and TrnAuthoStat go to the data layer unchanged as filters.
    ''' </summary>
    Public Function GetMultipleDrRecordsByTokenID(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal strTokenID As String, ByRef DenominationStat As DenominationStatusEnum, ByRef TrnAuthoStat As TransactionAuthoriseEnum, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim MyDataRow As DataRow
        Const ProcName As String = "GetMultipleDrRecordsByTokenID"
        Dim MyTable As DataTable
        Dim MyDailyData As dDailytransactions
        Try
            ErrorStr = ""
            MyDailyData = New dDailytransactions

            MyTable = MyDailyData.GetMultipleDrRecordsByTokenID(iBranchId, vTrnDate, strTokenID, DenominationStat, TrnAuthoStat, dt)
            dt = MyTable

            ' No rows for the token: the function leaves with its default False, and only message
            ' Trn0248 is set.
            If MyTable.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0248") & "|"
                Exit Function
            End If

            If MyMultipleCashWithDr Is Nothing Then
                MyMultipleCashWithDr = New bMultipleCashColl
            End If

            For Each MyDataRow In MyTable.Rows
                With MyMultipleCashWithDr.MyCashInfo
                    ' Val reads only the leading number of the text, so a non-numeric account
                    ' number becomes 0 rather than raising an error.
                    .MAcno = Val(MyDataRow("AcNo").ToString)
                    .MAcName = MyDataRow("Name").ToString
                    .MBranchCode = iBranchId

                    ' A null Particulars is skipped, so MyCashInfo keeps whatever Particulars
                    ' value it already holds.
                    If Not IsDBNull(MyDataRow("Particulars")) Then
                        .MParticulars = Trim(CStr(MyDataRow("Particulars")))
                    End If

                    ' ChequeDate is assigned without a null check, so DBNull is carried through as
                    ' is.
                    .MCheqDate = MyDataRow("ChequeDate")

                    If Not IsDBNull(MyDataRow("ChequeNumber")) Then
                        .MCheqNo = CInt(MyDataRow("ChequeNumber"))
                    End If

                    .MAmount = Val(MyDataRow("Amount").ToString)
                End With
                ' Add runs before NewCashInfoInit so the filled MyCashInfo is stored before a
                ' fresh one is started for the next row.
                MyMultipleCashWithDr.Add()
                MyMultipleCashWithDr.NewCashInfoInit()
            Next

            GetMultipleDrRecordsByTokenID = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A token passes only if it has rows, every row is authorised and at least one row has
    ''' DenominationFlag 0. For example, 5 rows with 2 unauthorised give Trn0260 with 5, Trn0261
    ''' with 2 and Trn0262 with 3, and the result is False.
    ''' </summary>
    Public Function IsValidToken_MultipleDr(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal strTokenID As String, ByRef DenominationStat As DenominationStatusEnum, ByRef TrnAuthoStat As TransactionAuthoriseEnum) As Boolean
        Dim MyDataRow As DataRow
        Const ProcName As String = "IsValidToken_MultipleDr"
        Dim MyTable As DataTable
        Dim MyDailyData As dDailytransactions
        Dim iCount As Short
        Dim bCashierOpen As Boolean
        Dim iAuthCount As Short

        iCount = 0
        iAuthCount = 0
        Try
            ErrorStr = ""
            MyDailyData = New dDailytransactions

            MyTable = MyDailyData.GetMultipleDrRecordsByTokenID(iBranchId, vTrnDate, strTokenID, DenominationStat, TrnAuthoStat, Nothing)

            If MyTable.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0248") & "|"
                IsValidToken_MultipleDr = False
                Exit Function
            Else
                iCount = 0
                bCashierOpen = False

                For Each MyDataRow In MyTable.Rows
                    ' Appending "" turns a DBNull field into an empty string, so Val returns 0 and
                    ' a null flag counts the same as 0.
                    If Val(MyDataRow("DenominationFlag") & "") = 0 And bCashierOpen = False Then
                        bCashierOpen = True
                    End If

                    If Val(MyDataRow("Authorised") & "") = 0 Then
                        IsValidToken_MultipleDr = False
                        iCount += 1
                        ' The total-row message is written once, at the first unauthorised row,
                        ' however many follow.
                        If iCount = 1 Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0260"), MyTable.Rows.Count) & "|"
                        End If
                    End If
                Next

                If iCount > 0 Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0261"), iCount) & "|"
                    ' The count of authorised rows is reported only when some rows are authorised
                    ' and some are not.
                    If iCount <> MyTable.Rows.Count Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0262"), MyTable.Rows.Count - iCount) & "|"
                    End If

                    IsValidToken_MultipleDr = False
                    Exit Function
                Else
                    ' Every row is authorised, but none has DenominationFlag 0, so Trn0253 is
                    ' reported.
                    If bCashierOpen = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0253") & "|"
                        IsValidToken_MultipleDr = False
                        Exit Function
                    End If
                End If
            End If

            IsValidToken_MultipleDr = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both descriptions are blanked first, so a failed lookup leaves them empty. The sub-head is
    ''' read only when the head is found, and it is looked up by its own code alone. The result is
    ''' always Nothing.
    ''' </summary>
    Public Function FillGovtPropertiesDescr(ByVal iGovtHd As Short, ByVal iGovtSubHead As Short)
        Const ProcName As String = "FillGovtPropertiesDescr"
        Dim objGHd As New bGovernmentHead
        Dim objGSHd As New bGovernmentSubHead
        Try
            objGHd = New bGovernmentHead
            objGSHd = New bGovernmentSubHead

            mvarGovtHeadDesc = ""
            mvarGovtSubHeadDesc = ""

            If objGHd.GetRecord(iGovtHd, Nothing) = True Then
                mvarGovtHeadDesc = Trim(objGHd.Discription)
                If objGSHd.GetRecord(iGovtSubHead, Nothing) = True Then
                    mvarGovtSubHeadDesc = Trim(objGSHd.Descr)
                End If
            End If

            objGHd = Nothing
            objGSHd = Nothing

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Thin pass-through to the data layer. TrnAuthoStat is forwarded ByRef as given.
    ''' </summary>
    Public Function GetListForMultipleDepTakenFromCashier(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal lngCashierAuto As Integer, ByRef TrnAuthoStat As TransactionAuthoriseEnum) As DataTable
        Dim MyDailyData As dDailytransactions
        Const ProcName As String = "GetListForMultipleDepTakenFromCashier"

        Try
            MyDailyData = New dDailytransactions

            Return MyDailyData.GetListForMultipleDepTakenFromCashier(iBranchId, vTrnDate, lngCashierAuto, TrnAuthoStat)
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one system voucher for the charge. For iVchTp 2 and iCmExch 2, the remittance account
    ''' comes from EditDrawalAC and pattern 175 prices it. Particulars becomes Trn0267 followed by
    ''' Trn0266 and "|", and Trn0271 then wraps that text with pAgstAutoNo.
    ''' </summary>
    Public Function GenerateComm_ExchgVch(ByVal dblAcNo As Double, ByVal iVchTp As Short, ByVal crVchAmt As Decimal, ByVal iCmExch As Short, ByVal pAgstAutoNo As Integer, ByVal pPatNo As String, ByVal pSubPatNo As String, ByVal crTrnAmt As Decimal, ByVal dblRemitAc As Double) As Boolean
        Const ProcName As String = "GenerateComm_ExchgVch"
        Dim objChrgClc As bChargeCalc
        Dim MyNewDaily As New bDailyTransactions
        Dim objMstRem As bRemitParameters
        Dim bRetVal As Boolean
        Dim crTotCharge As Decimal
        Dim dblAcCharge As Double
        Dim iPattern As Integer

        Try
            ' MyNewDaily starts from this instance's current values. Its BranchCode, TrnDate, CrDr
            ' and VoucherTakenFrom are read below without being set here.
            SetCurrentvaluestoDailyForLocker(MyNewDaily)

            ' Defaults to success, and each failure path below sets False before leaving.
            GenerateComm_ExchgVch = True

            objMstRem = New bRemitParameters
            objChrgClc = New bChargeCalc
            With objMstRem
                ' Any iVchTp other than 2, 3, 4 or 20 leaves bRetVal False, so it fails with
                ' Trn0263.
                Select Case iVchTp
                    Case 2
                        bRetVal = .GetRecord(MyNewDaily.BranchCode, RemittanceParam.EditDrawalAC, dblRemitAc)
                    Case 4
                        bRetVal = .GetRecord(MyNewDaily.BranchCode, RemittanceParam.EditSwiftMTA, dblRemitAc)
                    Case 20
                        bRetVal = .GetRecord(MyNewDaily.BranchCode, RemittanceParam.EditNostroAC, dblRemitAc)
                    Case 3
                        bRetVal = .GetRecord(MyNewDaily.BranchCode, RemittanceParam.EditIBankAC, dblRemitAc)
                End Select
            End With

            If bRetVal = False Then
                GenerateComm_ExchgVch = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0263") & "|"
                Exit Function
            End If

            ' iVchTp 20 has no charge case here, and iVchTp 2 with iCmExch other than 1 or 2 makes
            ' no call. In both cases dblAcCharge stays 0 and the voucher is refused with Trn0264.
            Select Case iVchTp
                Case 2
                    If iCmExch = 1 Then
                        crTotCharge = objChrgClc.GetRunTimeChgForPatternSubPattern(dblAcNo, 31, pPatNo, pSubPatNo, dblAcCharge, crTrnAmt, crTrnAmt, MyNewDaily.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
                        iPattern = 31
                    ElseIf iCmExch = 2 Then
                        crTotCharge = objChrgClc.GetRunTimeChgForPatternSubPattern(dblAcNo, 175, pPatNo, pSubPatNo, dblAcCharge, crTrnAmt, crTrnAmt, MyNewDaily.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
                        iPattern = 175
                    End If
                Case 3
                    crTotCharge = objChrgClc.GetRunTimeChgForPatternSubPattern(dblAcNo, 35, pPatNo, pSubPatNo, dblAcCharge, crTrnAmt, crTrnAmt, MyNewDaily.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
                    iPattern = 35
                Case 4
                    crTotCharge = objChrgClc.GetRunTimeChgForPatternSubPattern(dblAcNo, 39, pPatNo, pSubPatNo, dblAcCharge, crTrnAmt, crTrnAmt, MyNewDaily.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
                    iPattern = 39
            End Select

            ' The charge account is known only if the charge call sets dblAcCharge, and 0 means no
            ' account.
            If dblAcCharge = 0 Then
                GenerateComm_ExchgVch = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0264") & "|"
                Exit Function
            End If

            MyNewDaily.TrnAuto = 0
            MyNewDaily.AdviceFlag = 0

            ' Batch-entry vouchers keep the inherited cashier, denomination and deposit fields,
            ' while other sources clear them.
            If MyNewDaily.VoucherTakenFrom <> ModuleTypesEnum.BatchEntry Then
                MyNewDaily.CashierAuto = 0
                MyNewDaily.CashierOption = 0
                MyNewDaily.DenominationFlag = 0
                MyNewDaily.DepositNumber = 0
            End If
            MyNewDaily.ChequeAlpha = ""
            MyNewDaily.ChequeDate = System.DBNull.Value
            MyNewDaily.ChequeNumber = 0
            MyNewDaily.CorrectionAuthoriser = 0
            MyNewDaily.CorrectionInd = 0
            MyNewDaily.CorrectionNode = 0
            MyNewDaily.CorrectionOperator = 0
            MyNewDaily.LedgerNumber = 0
            MyNewDaily.LoanAdjIndicator = 0
            MyNewDaily.PrintedInPassBook = 0
            MyNewDaily.TokenID = 0
            MyNewDaily.ValueDate = System.DBNull.Value
            ' The voucher posts the given amount to the charge account, with ActualCharge holding
            ' the computed charge.
            MyNewDaily.TrnType = 15
            MyNewDaily.AcNo = dblAcCharge
            MyNewDaily.Amount = crVchAmt
            MyNewDaily.ActualCharge = crTotCharge

            ' With any other iCmExch value, Particulars keeps its inherited text, which is then
            ' prefixed and formatted below.
            If iCmExch = 1 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0265") & "|"
            ElseIf iCmExch = 2 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0266") & "|"
            End If

            If iVchTp = 2 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0267") & MyNewDaily.Particulars
            ElseIf iVchTp = 4 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0268") & MyNewDaily.Particulars
            ElseIf iVchTp = 20 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0269") & MyNewDaily.Particulars
            ElseIf iVchTp = 3 Then
                MyNewDaily.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0270") & MyNewDaily.Particulars
            End If
            MyNewDaily.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0271"), MyNewDaily.Particulars, pAgstAutoNo)

            MyNewDaily.VoucherType = VoucherTypesEnum.SystemVoucher
            ' For batch entry the scroll ID is reset on this instance, not on MyNewDaily. Other
            ' sources are re-marked as head-office updates.
            If MyNewDaily.VoucherTakenFrom = ModuleTypesEnum.BatchEntry Then
                mvarScrollID = 0
            Else
                MyNewDaily.VoucherTakenFrom = ModuleTypesEnum.HeadOfficeUpdate
            End If
            MyNewDaily.TrnProcessType = 5
            MyNewDaily.Status = False
            ' Overrides the DenominationFlag 0 set above for non-batch sources, so the system
            ' voucher always goes in with flag 1.
            MyNewDaily.DenominationFlag = 1
            MyNewDaily.SystemGenerated = 1
            ' An insert failure returns False without adding its own message to ErrorStr.
            If MyNewDaily.InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                GenerateComm_ExchgVch = False
                Exit Function
            End If

            ' TrnAuto was set to 0 before the insert, so the leakage record relies on
            ' InsertUpdateRecord filling it. CLng rounds both account numbers to whole values.
            MyNewDaily.AddRecToIncomeLekage(iCmExch, MyNewDaily.BranchCode, MyNewDaily.TrnDate, MyNewDaily.TrnAuto, CLng(dblAcNo), CLng(dblAcCharge), MyNewDaily.CrDr, MyNewDaily.Particulars, iPattern, pPatNo, pSubPatNo, MyNewDaily.ActualCharge, MyNewDaily.Amount, crTrnAmt, 0)

            If iCmExch = 1 Then
                strEventMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0272")
            ElseIf iCmExch = 2 Then
                strEventMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0273")
            End If
            ' Trn0274 combines the commission or exchange label with the new voucher's TrnAuto and
            ' amount for the notification.
            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0274"), strEventMsg, MyNewDaily.TrnAuto, MyNewDaily.Amount)
            RaiseEvent NotifyEventMsg(strEventMsg)

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            ' The helper references are released whether the voucher succeeds, fails or throws.
            objMstRem = Nothing
            objChrgClc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resets the per-voucher fields on this instance. Unlike the inline reset in
    ''' GenerateComm_ExchgVch, it always clears the cashier fields and also clears TDBatchNumber. It
    ''' always returns Nothing.
    ''' </summary>
    Private Function ClearSpecificValues()
        Const ProcName As String = "ClearSpecificValues"
        Try
            TrnAuto = 0
            AdviceFlag = 0
            CashierAuto = 0
            CashierOption = 0
            ChequeAlpha = ""
            ChequeDate = System.DBNull.Value
            ChequeNumber = 0
            CorrectionAuthoriser = 0
            CorrectionInd = 0
            CorrectionNode = 0
            CorrectionOperator = 0
            DenominationFlag = 0
            DepositNumber = 0
            LedgerNumber = 0
            LoanAdjIndicator = 0
            PrintedInPassBook = 0
            TDBatchNumber = 0
            TokenID = 0
            ValueDate = System.DBNull.Value
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to bTokenMaster.ReleaseToken and returns its result unchanged.
    ''' </summary>
    Private Function ReleaseToken(ByVal iBranchId As Integer, ByVal sTokenId As String) As Boolean
        Const ProcName As String = "ReleaseToken"
        Dim objToken As New bTokenMaster

        Try
            objToken = New bTokenMaster
            ReleaseToken = objToken.ReleaseToken(iBranchId, sTokenId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' True only when the branch record is found and its CashierWindowOption is 2. A missing branch
    ''' or any other option gives False.
    ''' </summary>
    Public Function LiveCashierWindow(ByVal iBranchId As Integer) As Boolean
        Const ProcName As String = "LiveCashierWindow"
        Dim bResult As Boolean
        Dim objBranch As New bBranchMaster

        Try
            objBranch = New bBranchMaster

            bResult = False
            If objBranch.GetRecord(iBranchId) Then
                If objBranch.CashierWindowOption = 2 Then
                    'live cashier
                    bResult = True
                    ' Exit Try skips the release of objBranch and goes straight to the Return with
                    ' True.
                    Exit Try
                End If
            End If

            objBranch = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try

        Return bResult
    End Function


End Class
