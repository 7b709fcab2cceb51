' Validation and posting routines for teller transactions on the shared uDailyTransactions
' instance: deposit-payment checks, token lookups for debit vouchers, and a multi-row cash
' withdrawal flow. Methods pass data mostly through instance state. ErrorStr collects
' pipe-terminated messages, and properties such as AcNo, CrDr, VoucherType and TrnDate are set
' before calling helpers like IsValidAccount or InsertUpdateRecord. The multiple-withdrawal flow
' centres on MyMultipleCashWithDr: GetMultipleDrRecordsByTokenID appends rows to it,
' IsValidForMultipleWithDr checks its current staging entry, and UpdateMultipleCashWithDrawal
' inserts one transaction per row and then releases it. A failure is reported by a False result
' plus ErrorStr, while unexpected exceptions are wrapped by LANVOVEXError and rethrown.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Declarations"
#End Region

#Region "Deposit Payment"
    ''' <summary>
    ''' Returns True only when the account record is found and passes every status check; ErrorStr
    ''' is cleared first and each failed check appends one message to it. Both arguments are ByRef,
    ''' yet nothing here assigns them.
    ''' </summary>
    Public Function DepositPayment(ByRef iAcno As Double, ByRef SerialNumber As Short) As Boolean
        Try
            ErrorStr = ""
            ' A zero account number or a zero serial number fails at once through the exit label,
            ' before the account record is read.
            If iAcno = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0498") & "|"
                DepositPayment = False
                GoTo LANVOVEXExit
            End If
            '---------------------------------------------------
            If SerialNumber = 0 Then
                '-----CHECK FOR THE ENTERING OF SERIAL NUMBER--------
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0246") & "|"
                DepositPayment = False
                GoTo LANVOVEXExit
            End If
            '----- Check for the Validity Of A/C Number where Deposit Maturity Will Take-Place
            DepositPayment = Accounts.GetRecord(iAcno, SerialNumber, 0, 0.0F, True, True)
            '-------------------------------------------------------------
            If Not DepositPayment Then
                '------First Check for the Validity Of  A/C Number Enterred That Exist In Master Table
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"

            ElseIf Accounts.Status = EnumClass.AccountStatusEnum.AccountClosed Then
                ' The ElseIf chain reports only the first failing condition. Closed status is
                ' tested before the base type, and the base type before the deposit master status,
                ' so a closed account gets only Trn0022 even if its base type also fails.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"

                DepositPayment = False
            ElseIf Accounts.BaseType <> 6 Then
                ' Only accounts whose BaseType is 6 pass here; IsValidForMultipleWithDr rejects
                ' that same value, so the two flows accept different base types.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0247") & "|"

                DepositPayment = False
            ElseIf Accounts.DepositMaster.Status = 9 Then
                ' DepositMaster is read only after the earlier checks pass, so it is reached only
                ' for a found, open account of base type 6.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0081") & "|"

                DepositPayment = False
            End If
LANVOVEXExit:
        Catch ex As Exception
            ' Unexpected exceptions are wrapped with the method name and rethrown; validation
            ' failures never raise, they only return False.
            Throw LANVOVEXError(ex, "DepositPayment", g_modName)
        End Try
    End Function
#End Region

#Region "GET DRs BY TOKEN_ID ||| PENALITY FOR FD REPAYMENT"
    '--------------------------------------------------------------------
    ' MODULE    : GetRecordByTokenID
    ' TYPE      : Public Function
    ' ARGUMENT  : iBranchId,vTrnDate,sTokenID
    '--------------------------------------------------------------------
    Public Function GetRecordByTokenId(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal sTokenId As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        ' Resolves a token to one transaction. The data layer returns the matching rows, only the
        ' first row's Auto is kept, and the instance's own GetRecord then loads that transaction
        ' into CrDr, Authorised, CashierAuto and DenominationFlag, which the checks below read.
        ' ErrorStr is appended to, not cleared, so earlier messages survive.
        Dim daDailyTransAdapter As New dDailytransactions()
        Dim dtTransTable As New DataTable
        Dim vAutoNo As Integer = 0
        Try
            daDailyTransAdapter = New dDailytransactions
            ' Starts True and is turned False by any failed check; on success the instance is left
            ' holding the loaded transaction.
            GetRecordByTokenId = True
            dtTransTable = daDailyTransAdapter.GetRecordByTokenId(iBranchId, vTrnDate, sTokenId, Nothing)

            ' No row for the token and a failed reload of the found Auto both report Trn0248, so
            ' the message alone does not tell them apart.
            If dtTransTable.Rows.Count = 0 Then
                GetRecordByTokenId = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0248") & "|"
            Else
                vAutoNo = CInt(dtTransTable.Rows(0).Item("Auto"))
                dtTransTable = Nothing

                If GetRecord(iBranchId, vTrnDate, vAutoNo, Nothing) Then ' ------1
                    ' Compares enum values by order: any nature ordered below Debit is rejected,
                    ' and Contra is rejected separately, so only the remaining debit-side natures
                    ' reach the voucher checks.
                    If CrDr < EnumClass.TransactionNatureEnum.Debit Then '-------2
                        GetRecordByTokenId = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0249") & "|"
                    Else
                        If CrDr = EnumClass.TransactionNatureEnum.Contra Then
                            GetRecordByTokenId = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0250") & "|"
                        Else
                            'if it is cash with dr multiple withdrawal then show all the txns
                            If mvarVoucherType = EnumClass.VoucherTypesEnum.CashPayment_Multiple_Dr Or mvarVoucherType = EnumClass.VoucherTypesEnum.ClearingPayment_Multiple Then
                                'Get the Remit Details
                                GetRemitDetails(dt)
                            End If
                            ' Remit details are loaded into the caller's table before these
                            ' checks, so dt can be filled even when the token is then rejected.
                            ' The checks run in a fixed priority: Authorised of zero first, then
                            ' CashierAuto above zero, then DenominationFlag of 1, and only the
                            ' first match adds a message.
                            If Authorised = 0 Then
                                GetRecordByTokenId = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0251") & "|"
                            ElseIf CashierAuto > 0 Then
                                GetRecordByTokenId = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0252") & "|"
                            ElseIf DenominationFlag = 1 Then
                                GetRecordByTokenId = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0253") & "|"
                            End If
                        End If
                    End If '-------2
                Else
                    GetRecordByTokenId = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0248") & "|"
                End If '----1
            End If
            daDailyTransAdapter = Nothing
            dtTransTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenID", g_modName)
        End Try
    End Function
#End Region

    '--------------------------------------------------------------------------------------
    'MODULE :-SaveDepositDetailsBeforeUpdation
    'Type   :-Private Function
    'Arguments: --NONE
    'Purpose : 1. Save the Deposit Transaction (Insert record) with the old dep values like:-
    '             intrest prin,maturity date,intrest amount for deposit(not edited case)
    '--------------------------------------------------------------------------------------
    Private Function SaveDepositDetailsBeforeUpdation() As Boolean
        Try
            SaveDepositDetailsBeforeUpdation = True
            ' Only fixed-deposit accounts with one of the six listed voucher types get the
            ' old-value insert; every other case returns True without writing, so a False result
            ' can only come from InsertDepositTransWithOldDepValues.
            If gBaseType(AcNo) = BaseTypeEnum.FixedDeposit Then ' -----1
                If VoucherType = EnumClass.VoucherTypesEnum.Fixed_Dep_Cr Or VoucherType = EnumClass.VoucherTypesEnum.Reinvestment _
                OrElse VoucherType = EnumClass.VoucherTypesEnum.Intt_Credit OrElse VoucherType = EnumClass.VoucherTypesEnum.Reinvestment_Principal _
                OrElse VoucherType = EnumClass.VoucherTypesEnum.Fixed_Dep_Intt_Cr OrElse VoucherType = EnumClass.VoucherTypesEnum.FDCumInttTransferInSB Then

                    SaveDepositDetailsBeforeUpdation = InsertDepositTransWithOldDepValues() 'Save the Deposit Trans With the OLD FD Values
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveDepositDetailsBeforeUpdation", g_modName)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------------*
    '
    ' Method name   : IsValidFOrMultipleWithDr
    ' Type          : Function
    ' Arguements    : None
    ' Return Value  : True/False
    '---------------------------------------------------------------------------------------------------------*
    Public Function IsValidForMultipleWithDr() As Boolean
        ' Validates the staging entry MyMultipleCashWithDr.MyCashInfo by loading its branch,
        ' account and cheque into the instance's transaction properties, because IsValidAccount
        ' and IsValidDebits read those properties rather than arguments. The collection must
        ' already exist, or the first access throws.
        Dim bBoolean As Boolean
        Dim sMyTokenErrorString As String = ""
        Dim bTranBoolean As Boolean

        Try
            IsValidForMultipleWithDr = True
            ' A cash-voucher debit context is set first, so the shared validators judge the entry
            ' as a cashier cash withdrawal.
            VoucherType = EnumClass.VoucherTypesEnum.CashVoucher
            VoucherTakenFrom = EnumClass.ModuleTypesEnum.CASHIERMODULE
            CrDr = EnumClass.TransactionNatureEnum.Debit
            ErrorStr = ""

            ' Each branch check stops validation at once: the branch must be found, SystemLock
            ' must be zero and MaintainanceMode must be zero.
            BranchMaster = New bBranchMaster
            With BranchMaster
                bBoolean = .GetRecord(MyMultipleCashWithDr.MyCashInfo.MBranchCode)
                If bBoolean = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    IsValidForMultipleWithDr = False
                    GoTo LANVOVEXExit
                End If
                If .SystemLock <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0015") & "|"
                    IsValidForMultipleWithDr = False
                    GoTo LANVOVEXExit
                End If
                If .MaintainanceMode <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                    IsValidForMultipleWithDr = False
                    GoTo LANVOVEXExit
                End If
            End With
            ' A missing token sets the result to False but does not jump to the exit, so the
            ' account and cheque checks still run.
            If TokenID = "" Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0499") & "|"
                IsValidForMultipleWithDr = False
            End If
            If TokenID <> "" Then
                ' sMyTokenErrorString is passed as a non-Nothing string, so IsValidTokenForTrn
                ' fills it with its reason, which is then appended to ErrorStr.
                bTranBoolean = IsValidTokenForTrn(MyMultipleCashWithDr.MyCashInfo.MBranchCode, TokenID, sMyTokenErrorString)
                If bTranBoolean = False Then
                    ErrorStr = ErrorStr & sMyTokenErrorString & "|"
                    IsValidForMultipleWithDr = False
                End If
            End If
            AcNo = MyMultipleCashWithDr.MyCashInfo.MAcno
            BranchCode = MyMultipleCashWithDr.MyCashInfo.MBranchCode
            ' TrnDate is set to the branch's working date before IsValidAccount and IsValidDebits
            ' read it.
            TrnDate = Me.FetchWorkingDate(MyMultipleCashWithDr.MyCashInfo.MBranchCode)

            If IsValidAccount() = False Then
                IsValidForMultipleWithDr = False
                GoTo LANVOVEXExit
            End If

            ' The account name loaded by IsValidAccount is trimmed and written back into the
            ' staging entry.
            MyMultipleCashWithDr.MyCashInfo.MAcName = Trim(Accounts.Name)
            If Accounts.BaseType = 6 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0256") & "|"
                IsValidForMultipleWithDr = False
                GoTo LANVOVEXExit
            End If
            ' Cheque validation runs only when the entry carries a cheque number above zero;
            ' otherwise the cheque properties are not set here.
            If MyMultipleCashWithDr.MyCashInfo.MCheqNo > 0 Then
                ChequeDate = MyMultipleCashWithDr.MyCashInfo.MCheqDate
                ChequeNumber = MyMultipleCashWithDr.MyCashInfo.MCheqNo
                If IsValidDebits() = False Then
                    IsValidForMultipleWithDr = False
                    GoTo LANVOVEXExit
                End If
            End If
' Every path except an exception passes through here and resets the borrowed properties to neutral
' values (zero, DBNull, NA, NotSet), so this validation context does not linger on the instance
' for the next operation.
LANVOVEXExit:

            BranchMaster = Nothing

            AcNo = 0
            ChequeDate = System.DBNull.Value
            ChequeNumber = 0
            CrDr = EnumClass.TransactionNatureEnum.NA
            VoucherType = EnumClass.VoucherTypesEnum.NotSet
            VoucherTakenFrom = EnumClass.ModuleTypesEnum.NA
            TrnDate = System.DBNull.Value

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidFOrMultipleWithDr", g_modName)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------*
    '
    ' Method name   : UpdateMultipleCashWithDrawal
    ' Type          : Function
    ' Arguements    : None
    ' Return Value  : True/False
    '---------------------------------------------------------------------------------------------------------*
    Public Function UpdateMultipleCashWithDrawal(Optional ByRef sRetVoucherNos As Object = Nothing) As Boolean
        ' Posts one transaction per entry of MyMultipleCashWithDr, all under the same TokenID, by
        ' filling the instance properties for each row and calling InsertUpdateRecord. It stops at
        ' the first failed insert and replaces ErrorStr with Trn0258.
        Dim i As Short
        Dim oldScrollID As Integer
        Dim sTokenID As String
        Dim MyGetCollection As bMultipleCashColl

        Try
            UpdateMultipleCashWithDrawal = True
            sTokenID = TokenID
            MyGetCollection = MyMultipleCashWithDr
            ' The voucher list is built only when the caller passed a value: it is replaced by the
            ' Trn0257 text and each inserted Auto is appended. Example: two rows inserted as Auto
            ' 101 and 102 give the Trn0257 text followed by 101|102|.
            If Not IsNothing(sRetVoucherNos) Then
                sRetVoucherNos = GetBusinessMessage(BusinessResource.TransResource, "Trn0257") & "|"
            End If
            ' The collection is indexed from 1; an empty collection inserts nothing and the method
            ' returns True.
            For i = 1 To MyGetCollection.Count
                AcNo = MyGetCollection.Item(i).MAcno
                TrnType = 18
                Amount = MyGetCollection.Item(i).MAmount
                TokenID = sTokenID
                ' Each row after the first starts from the ScrollID captured after the previous
                ' insert, carrying the scroll value from row to row; the first row uses whatever
                ' ScrollID is already set.
                If i > 1 Then ScrollID = oldScrollID
                BranchCode = MyGetCollection.Item(i).MBranchCode
                'Auto  is only one parameter which may or may not be passed
                If MyGetCollection.Item(i).MCheqNo > 0 Then
                    ChequeDate = MyGetCollection.Item(i).MCheqDate
                    ChequeNumber = MyGetCollection.Item(i).MCheqNo
                Else
                    ChequeDate = System.DBNull.Value
                    ChequeNumber = 0
                End If
                Particulars = MyGetCollection.Item(i).MParticulars
                Operator_Renamed = MyGetCollection.Item(i).MOpr
                EntryNode = MyGetCollection.Item(i).MEntryNode

                ' Nature, voucher type and source module are set as fixed raw numbers for every
                ' row, independent of the collection's contents.
                CrDr = 4
                VoucherType = 1
                VoucherTakenFrom = 1
                ' Only the first row is posted with MultiCashTrn False; every later row is marked
                ' True.
                If i = 1 Then
                    MultiCashTrn = False
                Else
                    MultiCashTrn = True
                End If

                TrnProcessType = EnumClass.TransProcessEnum.GeneralTransReverse
                If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then
                    UpdateMultipleCashWithDrawal = False
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0258") & "|"
                    GoTo LANVOVEXExit
                End If
                If Not IsNothing(sRetVoucherNos) Then
                    sRetVoucherNos = sRetVoucherNos & Auto_Renamed & "|"
                End If
                oldScrollID = ScrollID ' just to save a value  
                ' Auto is reset after it is recorded, so the next insert does not start with this
                ' row's voucher number.
                Auto_Renamed = 0
            Next i
            MyGetCollection = Nothing
LANVOVEXExit:

            ' The collection is released after the loop or after a failed insert, so it must be
            ' filled again before another validation or posting.
            MyMultipleCashWithDr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMultipleCashWithDrawal", g_modName)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------*
    '
    ' Method name	: IsValidTokenForTrn
    ' Type                       : Function
    ' Purpose               		: Check if Token is not cancelled/settlemement after approval
    ' Arguments     : None
    ' Return Value  			: True/False
    '
    '-----------------------------------------------------------------------------------------------------------
    Public Function IsValidTokenForTrn(ByVal iBranchId As Integer, ByVal strTokenID As String, Optional ByRef strMsg As Object = Nothing) As Boolean
        ' A token passes only when its record is found and its Status is not 1; a missing token
        ' and a Status of 1 give different messages. The message is written to strMsg only when
        ' the caller passed something other than Nothing, so a Nothing argument yields just the
        ' Boolean.
        Dim objToken As New bTokenMaster
        Try
            IsValidTokenForTrn = True
            objToken = New bTokenMaster
            If objToken.GetRecord(iBranchId, strTokenID) Then
                If objToken.Status = 1 Then
                    IsValidTokenForTrn = False
                    If Not IsNothing(strMsg) Then
                        strMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0500") & "|"
                    End If
                End If
            Else
                IsValidTokenForTrn = False
                If Not IsNothing(strMsg) Then
                    strMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0259") & "|"
                End If
            End If
            objToken = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTokenForTrn", g_modName)
        End Try
    End Function


    Public Function GetMultipleDrRecordsByTokenID(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal strTokenID As String, ByRef DenominationStat As EnumClass.DenominationStatusEnum, ByRef TrnAuthoStat As EnumClass.TransactionAuthoriseEnum, Optional ByVal dt As DataTable = Nothing) As Boolean
        ' Loads every debit row for the token and appends them to MyMultipleCashWithDr, creating
        ' the collection if it is missing; rows already in it are kept. DenominationStat and
        ' TrnAuthoStat are handed to the data layer by reference with the token.
        Dim dDailyTrns As New dDailytransactions
        Dim dtDailyTrans As New DataTable
        Dim cntr As Short
        GetMultipleDrRecordsByTokenID = False
        Try
            ErrorStr = ""
            GetMultipleDrRecordsByTokenID = True
            dDailyTrns = New dDailytransactions
            dtDailyTrans = dDailyTrns.GetMultipleDrRecordsByTokenID(iBranchId, vTrnDate, strTokenID, DenominationStat, TrnAuthoStat, Nothing)
            If dtDailyTrans.Rows.Count = 0 Then
                GetMultipleDrRecordsByTokenID = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0501") & "|" 'No  DrTransactions Exists For This Token ID
            Else
                Dim dtDailyTransRow As DataRow
                cntr = 0
                If MyMultipleCashWithDr Is Nothing Then MyMultipleCashWithDr = New bMultipleCashColl
                For Each dtDailyTransRow In dtDailyTrans.Rows
                    ' MyCashInfo works as a staging entry: its fields are set from the row, Add is
                    ' called, then NewCashInfoInit runs before the next row. Particulars and
                    ' cheque number are assigned only when the row holds a usable value, so a null
                    ' particular or a cheque number of zero or less leaves the staging value as it
                    ' was.
                    With MyMultipleCashWithDr.MyCashInfo
                        .MAcno = dtDailyTransRow("AcNo")
                        .MAcName = dtDailyTransRow("Name")
                        .MBranchCode = iBranchId
                        If Not IsDBNull(dtDailyTransRow("Particulars")) Then
                            .MParticulars = Trim(CType(dtDailyTransRow("Particulars"), String))
                        End If
                        .MCheqDate = dtDailyTransRow("ChequeDate")
                        If Not IsDBNull(dtDailyTransRow("ChequeNumber")) AndAlso dtDailyTransRow("ChequeNumber") > 0 Then
                            .MCheqNo = dtDailyTransRow("ChequeNumber")
                        End If
                        .MAmount = dtDailyTransRow("Amount")
                    End With

                    MyMultipleCashWithDr.Add()
                    MyMultipleCashWithDr.NewCashInfoInit()
                Next dtDailyTransRow
            End If
            dtDailyTrans = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultipleDrRecordsByTokenID", g_modName)
        End Try
    End Function

    Public Function IsValidToken_MultipleDr(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal strTokenID As String, ByRef DenominationStat As EnumClass.DenominationStatusEnum, ByRef TrnAuthoStat As EnumClass.TransactionAuthoriseEnum) As Boolean
        ' Runs the same query as GetMultipleDrRecordsByTokenID but only inspects the rows: the
        ' token is valid only if at least one row has DenominationFlag 0 and every row is
        ' authorised.
        Dim dDailyTrns As New dDailytransactions
        Dim dtDailyTrans As New DataTable
        Dim cntr, AuthCtr As Short, bIsValid As Boolean

        Try
            ErrorStr = ""
            IsValidToken_MultipleDr = True
            dDailyTrns = New dDailytransactions
            dtDailyTrans = dDailyTrns.GetMultipleDrRecordsByTokenID(iBranchId, vTrnDate, strTokenID, DenominationStat, TrnAuthoStat, Nothing)
            If dtDailyTrans.Rows.Count = 0 Then
                IsValidToken_MultipleDr = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0501") & "|" 'No  DrTransactions Exists For This Token ID
            Else
                Dim dtDailyTransRow As DataRow
                cntr = 0
                AuthCtr = 0
                bIsValid = False
                For Each dtDailyTransRow In dtDailyTrans.Rows
                    ' bIsValid turns True as soon as any row has DenominationFlag 0 and never
                    ' turns back.
                    If dtDailyTransRow("DenominationFlag") = 0 Then
                        If Not bIsValid Then
                            bIsValid = True
                        End If
                    End If

                    ' AuthCtr counts unauthorised rows; the Trn0260 message, formatted with the
                    ' total row count, is appended only once, on the first such row.
                    If dtDailyTransRow("Authorised") = 0 Then
                        IsValidToken_MultipleDr = False
                        AuthCtr = AuthCtr + 1
                        If AuthCtr = 1 Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0260"), dtDailyTrans.Rows.Count) & "|"
                        End If
                    End If
                Next dtDailyTransRow
                ' Summary counts follow: Trn0261 takes the unauthorised count and, when some rows
                ' are authorised, Trn0262 takes the remainder. Example: 5 rows with 2 unauthorised
                ' add Trn0260 with 5, Trn0261 with 2 and Trn0262 with 3. These two are appended
                ' without a pipe.
                If AuthCtr > 0 Then
                    IsValidToken_MultipleDr = False
                    ErrorStr += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0261"), AuthCtr)
                    If AuthCtr <> dtDailyTrans.Rows.Count Then
                        ErrorStr += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0262"), dtDailyTrans.Rows.Count - AuthCtr)
                    End If
                End If
                If Not bIsValid Then
                    IsValidToken_MultipleDr = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0502") & "|" '" All Transactions Have been Denominated|"
                End If

            End If
            dDailyTrns = Nothing
            dtDailyTrans = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidToken_MultipleDr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both descriptions are cleared first, so a missing head leaves both empty; the sub-head is
    ''' looked up only after the head is found, and its description stays empty when the sub-head is
    ''' not found.
    ''' </summary>
    Public Sub FillGovtPropertiesDescr(ByVal iGovtHd As Short, ByVal iGovtSubHead As Short)
        Dim bGovtHeadBLL As New bGovernmentHead
        Dim bGovtSubHeadBLL As New bGovernmentSubHead
        Try
            bGovtHeadBLL = New bGovernmentHead
            bGovtSubHeadBLL = New bGovernmentSubHead
            mvarGovtHeadDesc = ""
            mvarGovtSubHeadDesc = ""
            If bGovtHeadBLL.GetRecord(iGovtHd, Nothing) Then
                mvarGovtHeadDesc = Trim(bGovtHeadBLL.Discription)
                If bGovtSubHeadBLL.GetRecord(iGovtSubHead, Nothing) Then
                    mvarGovtSubHeadDesc = Trim(bGovtSubHeadBLL.Descr)
                End If
            End If
            bGovtHeadBLL = Nothing
            bGovtSubHeadBLL = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillGovtPropertiesDescr", g_modName)
        End Try
    End Sub
End Class 'uDailyTransactions
