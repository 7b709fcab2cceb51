' Keeps one record of an account's inactive period: its from and up-to dates, charge pattern and
' sub-pattern, charge amount and authorisation state. It carries that record through entry,
' authorisation and reversal. Records are read through dInActiveAccountHistory into the table held
' in rsMain. FillProperties copies its first row into the properties, and FillRs copies the
' properties back before a save. Saving a new entry also flags the account row as inactive.
' PassReject later either posts the inactive charge as a debit and credit pair or returns the
' account to regular status, depending on pass or reject and on the record's current status.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS.CBSData

Public Class bInActiveAccountHistory
    Inherits BusinessCommon

    ''' <summary>
    ''' Table of the record being worked on. Its first row is the only one read by FillProperties
    ''' and written by FillRs, and GetRecord, InsertUpdateRecord and PassReject all replace or
    ''' change it, so each of these calls changes what the others see.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; FillRs always rebinds it to the first row of rsMain before
    ''' writing.
    ''' </summary>
    Private dr As DataRow
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInActiveAccountHistory"
    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarInActiveFrom As Date 'local copy
    Private mvarInActiveUpTo As Date 'local copy
    Private mvarEntryDate As Date 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthoDate As Date 'local copy
    ''' <summary>
    ''' Read by InsertUpdateRecord; only when both are False does a save go on to mark the account
    ''' inactive.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarInActivePattern As String 'local copy
    Private mvarInActiveSubPattern As String 'local copy
    Private mvarInActiveCharges As Double 'local copy
    ''' <summary>
    ''' Node number taken from PassReject's pNodeId and stamped as both entry and authorisation node
    ''' on the charge transactions.
    ''' </summary>
    Private NodeID As Integer

    ''' <summary>
    ''' Charge worked out by IsValid from the pattern and sub-pattern; it keeps its earlier value
    ''' when either of them is empty.
    ''' </summary>
    Public CalcInActiveChg As Decimal
    ''' <summary>
    ''' Validation messages, each followed by a pipe. IsValid and IsValidAccount append to it and
    ''' nothing here clears it, so messages from earlier calls remain until the caller resets it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Filled from the account by GetRecord and IsValidAccount.
    ''' </summary>
    Public AccountName As String
    Public AcAlpha As String
    Public AcCurrency As String
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Double but narrowed with CLng wherever the account row is loaded, so a fractional
    ''' value is rounded there.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property InActiveFrom() As Date
        Get
            InActiveFrom = mvarInActiveFrom
        End Get
        Set(ByVal Value As Date)
            mvarInActiveFrom = Value
        End Set
    End Property
    Public Property InActiveUpTo() As Date
        Get
            InActiveUpTo = mvarInActiveUpTo
        End Get
        Set(ByVal Value As Date)
            mvarInActiveUpTo = Value
        End Set
    End Property
    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    ''' <summary>
    ''' Compared with AuthStatusEnum values in PassReject to choose which branch runs.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property AuthoDate() As Date
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Date)
            mvarAuthoDate = Value
        End Set
    End Property
    Public Property InActivePattern() As String
        Get
            InActivePattern = mvarInActivePattern
        End Get
        Set(ByVal Value As String)
            mvarInActivePattern = Value
        End Set
    End Property
    Public Property InActiveSubPattern() As String
        Get
            InActiveSubPattern = mvarInActiveSubPattern
        End Get
        Set(ByVal Value As String)
            mvarInActiveSubPattern = Value
        End Set
    End Property
    Public Property InActiveCharges() As Double
        Get
            InActiveCharges = mvarInActiveCharges
        End Get
        Set(ByVal Value As Double)
            mvarInActiveCharges = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties. Null numbers become 0, null strings
    ''' become empty, and null dates pass through GetDateFromDB. The Auto key is read here, but
    ''' FillRs does not write it back, so the key stays as the data layer set it.
    ''' </summary>
    Private Sub FillProperties()

        Try
            Auto_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto")))
            Acno = CDbl(IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno")))
            BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode")))
            InActiveFrom = GetDateFromDB(IIf(IsDBNull(rsMain.Rows(0).Item("InActiveFrom")), DBNull.Value, rsMain.Rows(0).Item("InActiveFrom")))
            InActiveUpTo = GetDateFromDB(IIf(IsDBNull(rsMain.Rows(0).Item("InActiveUpTo")), DBNull.Value, rsMain.Rows(0).Item("InActiveUpTo")))
            EntryDate = GetDateFromDB(IIf(IsDBNull(rsMain.Rows(0).Item("EntryDate")), DBNull.Value, rsMain.Rows(0).Item("EntryDate")))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator")))
            Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor")))
            Authorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised")))
            Status = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status")))
            AuthoDate = GetDateFromDB(IIf(IsDBNull(rsMain.Rows(0).Item("AuthoDate")), DBNull.Value, rsMain.Rows(0).Item("AuthoDate")))
            InActivePattern = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("InActivePattern")), "", rsMain.Rows(0).Item("InActivePattern")))
            InActiveSubPattern = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("InActiveSubPattern")), "", rsMain.Rows(0).Item("InActiveSubPattern")))
            InActiveCharges = CDbl(IIf(IsDBNull(rsMain.Rows(0).Item("InActiveCharges")), 0, rsMain.Rows(0).Item("InActiveCharges")))
            ServiceTaxVoucherInfo = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("ServiceTaxVoucherInfo")), "", rsMain.Rows(0).Item("ServiceTaxVoucherInfo")))
            SysCalcInActiveCharges = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("SysCalcInActiveCharges")), 0, rsMain.Rows(0).Item("SysCalcInActiveCharges")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the properties into the first row of rsMain, storing null for a zero account, branch,
    ''' operator, supervisor or system charge and for empty text, so 0 can never be saved in those
    ''' columns. Authorised, Status and InActiveCharges are written as they are, zero included.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Acno") = IIf(Acno = 0.0, DBNull.Value, Acno)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("InActiveFrom") = GetDateForDB(InActiveFrom)
            dr("InActiveUpTo") = GetDateForDB(InActiveUpTo)
            dr("EntryDate") = GetDateForDB(EntryDate)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            dr("Status") = Status
            dr("AuthoDate") = GetDateForDB(IIf(IsNothing(AuthoDate), DBNull.Value, AuthoDate))
            dr("InActivePattern") = IIf(InActivePattern = "", DBNull.Value, InActivePattern)
            dr("InActiveSubPattern") = IIf(InActiveSubPattern = "", DBNull.Value, InActiveSubPattern)
            dr("InActiveCharges") = InActiveCharges
            dr("ServiceTaxVoucherInfo") = IIf(String.IsNullOrEmpty(ServiceTaxVoucherInfo), DBNull.Value, ServiceTaxVoucherInfo)
            dr("SysCalcInActiveCharges") = IIf(SysCalcInActiveCharges = 0, DBNull.Value, SysCalcInActiveCharges)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads record lgAuto into rsMain and, when a row is found, fills the properties and looks up
    ''' the account's alpha code, name and currency. When the table is missing or empty it returns
    ''' False and leaves the properties untouched, but rsMain is replaced either way.
    ''' </summary>
    Public Function GetRecord(ByRef lgAuto As Integer) As Boolean
        Dim objiCBS As dInActiveAccountHistory
        Dim objbAccount As bAccounts
        Try
            objiCBS = New dInActiveAccountHistory
            rsMain = objiCBS.GetRecord(lgAuto, Nothing)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                    objbAccount = New bAccounts
                    ' Uses the account number just set by FillProperties, so it must come after
                    ' that call.
                    objbAccount.GetAcAlpha_Name_Currency(mvarAcno, AcAlpha, AccountName, AcCurrency)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objiCBS = Nothing
            objbAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the record and then marks the account inactive. A new row is added when nothing is
    ''' loaded yet or the mode asks for a successive transaction; otherwise the loaded row is
    ''' overwritten. The account is updated only after a True save, and the result then becomes that
    ''' of the account update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objiCBS As dInActiveAccountHistory
        Try
            objiCBS = New dInActiveAccountHistory
            If rsMain Is Nothing = True Or UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate_SucessiveTransaction Then
                ' Key 0 is used to get the table; if no row comes back, FillProperties does not
                ' run, so the properties the caller set are kept.
                GetRecord(0)
                ' Entry date comes from the branch working date, not from the caller, and is set
                ' only on this new-row path.
                EntryDate = FetchWorkingDate(BranchCode)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = objiCBS.InsertUpdateRecord(rsMain)
            ' For example, a save that returns True leads to UpdateAccountsStatus, and if that
            ' finds no account row, the whole call returns False even though the history row was
            ' written.
            If InsertUpdateRecord = True And blnPass = False And blnReject = False Then
                InsertUpdateRecord = UpdateAccountsStatus()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Hands the branch number to the data class and returns its table of records waiting for
    ''' reversal authorisation.
    ''' </summary>
    Public Function GetListForReversalAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim objiCBS As dInActiveAccountHistory
        Dim Rs As DataTable
        Try
            objiCBS = New dInActiveAccountHistory
            Rs = objiCBS.GetListForReversalAuthorisation(lgBranchId)
            GetListForReversalAuthorisation = Rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversalAuthorisation", g_modName)
        Finally
            objiCBS = Nothing
            Rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data class's list of records waiting for authorisation in the branch; pSpr is
    ''' passed on unchanged, as 0 when omitted.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objiCBS As dInActiveAccountHistory
        Try
            objiCBS = New dInActiveAccountHistory
            GetListForAuthorisation = objiCBS.GetListForAuthorisation(lgBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            objiCBS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises or rejects record lgAuto. Changes are written straight into the row of rsMain and
    ''' copied back into the properties by FillProperties before the save, so the saved row and the
    ''' properties agree. Returns False when the record is not found or the charge posting fails.
    ''' </summary>
    Public Function PassReject(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassRej As TransactionPassRejectEnum, Optional ByRef pNodeId As Object = Nothing) As Boolean
        Dim objldacref As dAccounts
        Dim lblnReturn As Boolean
        Dim rsAcc As DataTable
        Dim objiCBS As dInActiveAccountHistory
        Try
            objldacref = New dAccounts
            objiCBS = New dInActiveAccountHistory
            lblnReturn = GetRecord(lgAuto)
            If lblnReturn = True Then
                If pNodeId Is Nothing Then
                    NodeID = 0
                Else
                    ' Val reads the leading number of the value's text, so a non-numeric node
                    ' gives 0.
                    NodeID = CInt(Val(pNodeId))
                End If
                ' The branch working date serves as the authorisation date for both pass and
                ' reject.
                Dim dtAsOn As Date = FetchWorkingDate(BranchCode)
                If intPassRej = CInt(TransactionPassRejectEnum.Pass) Then
                    ' These writes go to the row only; the properties pick them up at
                    ' FillProperties below.
                    rsMain.Rows(0).Item("Supervisor") = iSpr
                    rsMain.Rows(0).Item("Authorised") = 1
                    rsMain.Rows(0).Item("AuthoDate") = dtAsOn
                    ' Passing a pending entry posts the charge. Supervisor is set on the property
                    ' here because GenerateInActiveChargesEntries reads it and FillProperties has
                    ' not yet run.
                    If Status = AuthStatusEnum.Pending Then
                        Supervisor = iSpr
                        lblnReturn = GenerateInActiveChargesEntries()
                        If lblnReturn = False Then
                            ' Leaves without saving the history row, so the row's changes stay in
                            ' memory only and PassReject returns False.
                            Exit Function
                        End If
                    ElseIf Status = AuthStatusEnum.HoldForReversal Then
                        'Insert account status
                        rsAcc = objldacref.GetRecord(CLng(Acno), "")
                        ' Passing a hold-for-reversal request clears the account's inactive flag
                        ' and dates and sets it back to regular; the history row's Status is not
                        ' changed in this branch.
                        If Not rsAcc Is Nothing AndAlso rsAcc.Rows.Count > 0 Then
                            rsAcc.Rows(0).Item("IsInActive") = BooleanEnum.FALSE
                            rsAcc.Rows(0).Item("InActiveDate") = DBNull.Value
                            rsAcc.Rows(0).Item("InActiveUptoDate") = DBNull.Value
                            rsAcc.Rows(0).Item("Status") = AccountStatusEnum.Regular
                            lblnReturn = objldacref.InsertUpdateRecord(rsAcc)
                        End If
                    End If
                ElseIf intPassRej = CInt(TransactionPassRejectEnum.Reject) Then
                    ' Rejecting a pending entry undoes the inactivity that InsertUpdateRecord set
                    ' on the account, then stamps the row as authorised with status Reject.
                    If Status = AuthStatusEnum.Pending Then
                        'Insert account status
                        rsAcc = objldacref.GetRecord(CLng(Acno), "")
                        If Not rsAcc Is Nothing AndAlso rsAcc.Rows.Count > 0 Then
                            rsAcc.Rows(0).Item("IsInActive") = BooleanEnum.FALSE
                            rsAcc.Rows(0).Item("InActiveDate") = DBNull.Value
                            rsAcc.Rows(0).Item("InActiveUptoDate") = DBNull.Value
                            rsAcc.Rows(0).Item("Status") = AccountStatusEnum.Regular
                            lblnReturn = objldacref.InsertUpdateRecord(rsAcc)
                        End If
                        rsMain.Rows(0).Item("Supervisor") = iSpr
                        rsMain.Rows(0).Item("Authorised") = 1
                        rsMain.Rows(0).Item("Status") = EnumClass.AuthStatusEnum.Reject
                        rsMain.Rows(0).Item("AuthoDate") = dtAsOn
                    ElseIf Status = AuthStatusEnum.HoldForReversal Then
                        ' Rejecting a reversal request only puts the status back to pending; the
                        ' account stays inactive and Supervisor, Authorised and AuthoDate are not
                        ' touched.
                        rsMain.Rows(0).Item("Status") = AuthStatusEnum.Pending
                    End If
                End If
                ' Reloads the properties from the edited row.
                FillProperties()
                ' The result is that of this save alone. A False from the account update above is
                ' replaced.
                lblnReturn = objiCBS.InsertUpdateRecord(rsMain)
            End If
            PassReject = lblnReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
            rsAcc = Nothing
            objldacref = Nothing
            objiCBS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Marks the account row inactive over the record's from and up-to dates. When no account row
    ''' is found it returns False and leaves the account as it was.
    ''' </summary>
    Private Function UpdateAccountsStatus() As Boolean
        Dim objDacRef As dAccounts
        Dim rsAcc As DataTable
        Try
            objDacRef = New dAccounts
            'Insert account status
            rsAcc = objDacRef.GetRecord(CLng(Acno), "")
            If Not rsAcc Is Nothing AndAlso rsAcc.Rows.Count > 0 Then
                rsAcc.Rows(0).Item("IsInActive") = BooleanEnum.TRUE
                rsAcc.Rows(0).Item("InActiveDate") = InActiveFrom
                rsAcc.Rows(0).Item("InActiveUptoDate") = InActiveUpTo
                rsAcc.Rows(0).Item("Status") = AccountStatusEnum.Inactive
                UpdateAccountsStatus = objDacRef.InsertUpdateRecord(rsAcc)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsStatus", g_modName)
        Finally
            rsAcc = Nothing
            objDacRef = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts the inactive charge as two linked entries through one bDailyTransactions object: a
    ''' debit on the account, then a credit to the account that GetPlAcNoForChg returns for the
    ''' charge. Returns True with nothing posted when that number is 0 or less, and returns False as
    ''' soon as either posting fails.
    ''' </summary>
    Private Function GenerateInActiveChargesEntries() As Boolean
        Dim objTransB As bDailyTransactions
        Dim objChargeB As bChargeCalc
        Dim lngAcNo As Double
        Try
            objTransB = New bDailyTransactions
            objChargeB = New bChargeCalc

            GenerateInActiveChargesEntries = True
            lngAcNo = objChargeB.GetPlAcNoForChg(ChargesEnum.chgAccountINOperativeDormant, Acno, BranchCode)
            If lngAcNo > 0 Then
                With objTransB
                    .AcNo = Acno
                    .BranchCode = BranchCode
                    ' The amount is the stored InActiveCharges, not CalcInActiveChg or
                    ' SysCalcInActiveCharges.
                    .Amount = CDec(InActiveCharges)
                    .Particulars = "In-Active Charges"
                    .TrnType = CShort(TransactionTypeEnum.VarCharges)
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnProcessType = TransProcessEnum.OtherTransactions
                    .SystemGenerated = 1
                    .EntryNode = CShort(NodeID)
                    .AuthorisationNode = CShort(NodeID)
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor
                    .ServiceTaxVoucherInfo = ServiceTaxVoucherInfo
                    GenerateInActiveChargesEntries = .InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdate_SucessiveTransaction)
                    If GenerateInActiveChargesEntries = False Then Exit Function
                    .AcNo = lngAcNo
                    .CrDr = TransactionNatureEnum.Credit
                    ' The narration is built before TrnAuto is reset below, so it carries the
                    ' debit's transaction number. For example, account 1001 with debit number 57
                    ' gives "In-Active Charges Against A/c:1001, Trans#57".
                    .Particulars = "In-Active Charges Against A/c:" & Acno & ", Trans#" & .TrnAuto
                    .TrnProcessType = TransProcessEnum.OtherTransactions
                    .SystemGenerated = 1
                    ' Reset so the second save is not tied to the debit's transaction number.
                    .TrnAuto = 0
                    ' Only the debit carries the service tax voucher details.
                    .ServiceTaxVoucherInfo = String.Empty
                    GenerateInActiveChargesEntries = .InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdate_SucessiveTransaction)
                    If GenerateInActiveChargesEntries = True Then
                        ' Records the charge once the credit succeeds, using the credit's branch,
                        ' date, number and nature, and passing the charged amount next to the
                        ' system-calculated one.
                        AddRecToIncomeLekage(1, .BranchCode, .TrnDate, .TrnAuto, CLng(Acno), CLng(lngAcNo), .CrDr, .Particulars, ChargesEnum.chgAccountINOperativeDormant, InActivePattern, InActiveSubPattern, CDec(InActiveCharges), SysCalcInActiveCharges, 0D, 0)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInActiveChargesEntries", g_modName)
        Finally
            objTransB = Nothing
            objChargeB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks bChargeCalc for the run-time inactive charge for this account's pattern and
    ''' sub-pattern; the account number for the charge comes back through poutPLAcno.
    ''' </summary>
    Private Function getInActiveCharges(ByRef poutPLAcno As Double) As Double
        Dim objChargeB As bChargeCalc
        Try
            objChargeB = New bChargeCalc
            getInActiveCharges = CDec(objChargeB.GetRunTimeChgForPatternSubPattern(Acno, ChargesEnum.chgAccountINOperativeDormant, InActivePattern, InActiveSubPattern, poutPLAcno, 0, 0, BranchCode, True, False, 0D, 0D, "", "", 0D, False, 0, 0D))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInActiveCharges", g_modName)
        Finally
            objChargeB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks the entry and appends one message per failed check to ErrorStr. Every check runs, so
    ''' one call can collect several messages. For example, with a working date of 10 March, an
    ''' up-to date of 9 March fails Msg0925, and a from date of 12 March with an up-to date of 11
    ''' March also fails Msg0926.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim dtAsOnDate As Date
        Try
            'Get AsOn TransDate
            dtAsOnDate = FetchWorkingDate(BranchCode)
            IsValid = True
            'account no
            If Acno = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0594") & "|"
            Else
                If IsValidAccount() = False Then
                    IsValid = False
                End If
            End If
            ' An up-to date equal to the working date passes; only an earlier one fails.
            If InActiveUpTo < dtAsOnDate Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0925") & "|"
            End If
            If IsDate(InActiveFrom) And IsDate(InActiveUpTo) Then
                If InActiveFrom > InActiveUpTo Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0926") & "|"
                End If
            End If
            ' Runs even when the account number is 0.
            If entryAlreadyExists() Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0927") & "|"
            End If
            ' The charge is worked out only when both pattern and sub-pattern are set; the account
            ' number it returns is discarded.
            If InActivePattern <> "" And InActiveSubPattern <> "" Then
                CalcInActiveChg = CDec(getInActiveCharges(0.0))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Asks the data class whether this account already has an entry as of the branch working date.
    ''' </summary>
    Private Function entryAlreadyExists() As Boolean
        Dim objBankAcc As dInActiveAccountHistory
        Dim dtAsOn As Date
        Try
            objBankAcc = New dInActiveAccountHistory
            dtAsOn = FetchWorkingDate(BranchCode)
            entryAlreadyExists = objBankAcc.CheckEntryExistsofTheAccount(Acno, dtAsOn)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "entryAlreadyExists", g_modName)
        Finally
            objBankAcc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data class's list of the branch's records that can be marked for reversal.
    ''' </summary>
    Public Function GetListForReversal(ByVal pBranchId As Integer) As DataTable
        Dim objInActive As New dInActiveAccountHistory
        Dim Rs As DataTable
        Try
            Rs = objInActive.GetListForReversal(pBranchId)
            GetListForReversal = Rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversal", g_modName)
        Finally
            objInActive = Nothing
            Rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the account through bAccounts, copies its name, alpha code and currency, and relies on
    ''' the account's own IsValidAccount, adding its ErrorStr to this one. An account that cannot be
    ''' loaded gives Msg0171.
    ''' </summary>
    Private Function IsValidAccount() As Boolean
        Dim objAccount As bAccounts
        objAccount = New bAccounts
        Try
            IsValidAccount = True

            If objAccount.GetRecord(Acno, Nothing, 0, 0.0F, True, True) Then
                AccountName = objAccount.Name
                AcAlpha = objAccount.AccountType.AlphaCode
                AcCurrency = objAccount.CurrencyCode
                If objAccount.IsValidAccount = False Then
                    IsValidAccount = False
                    ErrorStr = ErrorStr & objAccount.ErrorStr & "|"
                End If
            Else
                IsValidAccount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0171") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            objAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes status code 1, clears Authorised and saves straight through the data class. This
    ''' object's rsMain and properties, and the account row, are left as they are. Returns False
    ''' when the record is not found.
    ''' </summary>
    Public Function MarkForReversal(ByVal pAutoNo As Integer) As Boolean
        Dim obj As New dInActiveAccountHistory
        Dim Rs As DataTable
        Try
            Rs = obj.GetRecord(pAutoNo, Nothing)
            If Not Rs Is Nothing Then
                If Rs.Rows.Count > 0 Then
                    Rs.Rows(0).Item("Status") = 1
                    Rs.Rows(0).Item("Authorised") = 0
                    MarkForReversal = obj.InsertUpdateRecord(Rs)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkForReversal", g_modName)
        Finally
            obj = Nothing
            Rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Service tax voucher details, copied onto the debit charge entry only.
    ''' </summary>
    Private mvarServiceTaxVoucherInfo As String
    Public Property ServiceTaxVoucherInfo() As String
        Get
            ServiceTaxVoucherInfo = mvarServiceTaxVoucherInfo
        End Get
        Set(ByVal value As String)
            mvarServiceTaxVoucherInfo = value
        End Set
    End Property
    ''' <summary>
    ''' System-calculated charge, stored as null when 0 and passed alongside the charged amount when
    ''' the charge is recorded after posting.
    ''' </summary>
    Private mvarSysCalcInActiveCharges As Decimal
    Public Property SysCalcInActiveCharges() As Decimal
        Get
            SysCalcInActiveCharges = mvarSysCalcInActiveCharges
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcInActiveCharges = value
        End Set
    End Property
End Class
