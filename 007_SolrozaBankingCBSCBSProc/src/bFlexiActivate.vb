' Manages the link between an account and a term-deposit ("flexi") account. It loads and saves the
' link row, creates the link (optionally with a newly generated deposit account number), and
' approves or rejects activation and deactivation. GetRecord fills rsMain from dTDLink and copies
' row 0 into the properties through FillProperties; FillRs copies them back into that same row
' before PassReject saves it, so GetRecord must succeed first. InsertUpdate instead works through
' bAccountTypeBr and bTDLink objects, not rsMain. An approved deactivation calls
' ReverseToMainAcNo, which posts two system transactions for each deposit listed under the link
' account.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bFlexiActivate
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFlexiActivate"

    ''' <summary>
    ''' Account number held as Double. ReverseToMainAcNo also overwrites it with the main account
    ''' number during posting.
    ''' </summary>
    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property

    ''' <summary>
    ''' BranchCode is never loaded by FillProperties. It keeps whatever the caller set, and
    ''' ReverseToMainAcNo replaces it with the main account's branch.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarPeriodDaysForFD As Short
    Private mvarPeriodMonthsForFD As Short
    Private mvarAmountForFD As Decimal
    Private mvarFlexiOperator As Short
    Private mvarFlexiSupervisor As Short
    Private mvarIsFlexiAuthorised As Short
    Private mvarFlexiStatus As Short
    Private mvarFlexiAcNo As Double
    Private mvarIsNewFDAcOnActive As Short
    Private mvarFDRatePattern As Short
    Private mvarAutoRenewal As Short
    Private mvarMinBalForWithdrawal As Decimal
    Private mvarBalanceOver As Decimal
    ''' <summary>
    ''' The two dates are Object so they can hold a date, Nothing or DBNull. FillRs writes them to
    ''' the row only when IsDate accepts them.
    ''' </summary>
    Private mvarTdLinkDate As Object
    Private mvarTdDeactivateDate As Object

    Public Property FlexiOperator() As Short
        Get
            FlexiOperator = mvarFlexiOperator
        End Get
        Set(value As Short)
            mvarFlexiOperator = value
        End Set
    End Property

    Public Property FlexiSupervisor() As Short
        Get
            FlexiSupervisor = mvarFlexiSupervisor
        End Get
        Set(value As Short)
            mvarFlexiSupervisor = value
        End Set
    End Property

    Public Property IsFlexiAuthorised() As Short
        Get
            IsFlexiAuthorised = mvarIsFlexiAuthorised
        End Get
        Set(value As Short)
            mvarIsFlexiAuthorised = value
        End Set
    End Property

    Public Property FlexiStatus() As Short
        Get
            FlexiStatus = mvarFlexiStatus
        End Get
        Set(value As Short)
            mvarFlexiStatus = value
        End Set
    End Property

    Public Property BalanceOver() As Decimal
        Get
            BalanceOver = mvarBalanceOver
        End Get
        Set(value As Decimal)
            mvarBalanceOver = value
        End Set
    End Property

    Public Property FlexiAcNo() As Double
        Get
            FlexiAcNo = mvarFlexiAcNo
        End Get
        Set(value As Double)
            mvarFlexiAcNo = value
        End Set
    End Property

    Public Property PeriodDaysForFD() As Short
        Get
            PeriodDaysForFD = mvarPeriodDaysForFD
        End Get
        Set(value As Short)
            mvarPeriodDaysForFD = value
        End Set
    End Property

    Public Property PeriodMonthsForFD() As Short
        Get
            PeriodMonthsForFD = mvarPeriodMonthsForFD
        End Get
        Set(value As Short)
            mvarPeriodMonthsForFD = value
        End Set
    End Property

    Public Property AmountForFD() As Decimal
        Get
            AmountForFD = mvarAmountForFD
        End Get
        Set(value As Decimal)
            mvarAmountForFD = value
        End Set
    End Property

    Public Property FDRatePattern() As Short
        Get
            FDRatePattern = mvarFDRatePattern
        End Get
        Set(value As Short)
            mvarFDRatePattern = value
        End Set
    End Property

    Public Property IsNewFDAcOnActive() As Short
        Get
            IsNewFDAcOnActive = mvarIsNewFDAcOnActive
        End Get
        Set(value As Short)
            mvarIsNewFDAcOnActive = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property AutoRenewal() As Short
        Get
            AutoRenewal = mvarAutoRenewal
        End Get
        Set(value As Short)
            mvarAutoRenewal = value
        End Set
    End Property
    Public Property MinBalForWithdrawal() As Decimal
        Get
            MinBalForWithdrawal = mvarMinBalForWithdrawal
        End Get
        Set(value As Decimal)
            mvarMinBalForWithdrawal = value
        End Set
    End Property

    Public Property TdLinkDate() As Object
        Get
            TdLinkDate = mvarTdLinkDate
        End Get
        Set(value As Object)
            mvarTdLinkDate = value
        End Set
    End Property
    Public Property TdDeactivateDate() As Object
        Get
            TdDeactivateDate = mvarTdDeactivateDate
        End Get
        Set(value As Object)
            mvarTdDeactivateDate = value
        End Set
    End Property

    ''' <summary>
    ''' Appended after each message added to ErrorStr, so a caller can split the accumulated
    ''' messages on it.
    ''' </summary>
    Private Const vcRECORDDELIMITER As String = "|"
    Private Const vcFIELDDELIMITER As String = "^"


    Private Const vcYesFlag As Short = 1
    ''' <summary>
    ''' Replaced by the table from dTDLink.GetRecord. FillProperties and FillRs read and write only
    ''' row 0, so they need at least one row.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' IsValid appends to this string and does not reset it, so earlier messages remain until the
    ''' caller clears it.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull numeric columns into 0. The
    ''' caller must ensure a row exists, as GetRecord does by checking Rows.Count first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                PeriodDaysForFD = IIf(IsDBNull(.Rows(0).Item("PeriodDaysForFD")), 0, .Rows(0).Item("PeriodDaysForFD"))
                PeriodMonthsForFD = IIf(IsDBNull(.Rows(0).Item("PeriodMonthsForFD")), 0, .Rows(0).Item("PeriodMonthsForFD"))
                AmountForFD = IIf(IsDBNull(.Rows(0).Item("AmountForFD")), 0, .Rows(0).Item("AmountForFD"))
                FlexiOperator = IIf(IsDBNull(.Rows(0).Item("FlexiOperator")), 0, .Rows(0).Item("FlexiOperator"))
                FlexiSupervisor = IIf(IsDBNull(.Rows(0).Item("flexisupervisor")), 0, .Rows(0).Item("flexisupervisor"))
                FlexiStatus = IIf(IsDBNull(.Rows(0).Item("FlexiStatus")), 0, .Rows(0).Item("FlexiStatus"))
                IsFlexiAuthorised = IIf(IsDBNull(.Rows(0).Item("IsFlexiAuthorised")), 0, .Rows(0).Item("IsFlexiAuthorised"))
                ' The TDLinkAccount column feeds FlexiAcNo, so the property and column names
                ' differ here and in FillRs.
                FlexiAcNo = IIf(IsDBNull(.Rows(0).Item("TDLinkAccount")), 0, .Rows(0).Item("TDLinkAccount"))
                FDRatePattern = IIf(IsDBNull(.Rows(0).Item("FDRatePattern")), 0, .Rows(0).Item("FDRatePattern"))
                AutoRenewal = IIf(IsDBNull(.Rows(0).Item("AutoRenewal")), 0, .Rows(0).Item("AutoRenewal"))
                IsNewFDAcOnActive = IIf(IsDBNull(.Rows(0).Item("IsNewFDAcOnActive")), 0, .Rows(0).Item("IsNewFDAcOnActive"))
                MinBalForWithdrawal = IIf(IsDBNull(.Rows(0).Item("MinBalForWithdrawal")), 0, .Rows(0).Item("MinBalForWithdrawal"))
                BalanceOver = IIf(IsDBNull(.Rows(0).Item("balanceover")), 0, .Rows(0).Item("balanceover"))
                ' A DBNull date is not Nothing, so it passes through into the property as DBNull.
                ' FillRs then writes DBNull back because IsDate rejects it.
                TdLinkDate = IIf(IsNothing(.Rows(0).Item("TdLinkDate")), Nothing, .Rows(0).Item("TdLinkDate"))
                TdDeactivateDate = IIf(IsNothing(.Rows(0).Item("TdDeactivateDate")), Nothing, .Rows(0).Item("TdDeactivateDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain for dTDLink.InsertUpdateRecord. Acno and
    ''' MinBalForWithdrawal are not written, so the row keeps its loaded values for those columns.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("TDLinkAccount") = IIf(IsNothing(FlexiAcNo), 0, FlexiAcNo)
                .Rows(0).Item("PeriodDaysForFD") = IIf(IsNothing(PeriodDaysForFD), 0, PeriodDaysForFD)
                .Rows(0).Item("PeriodMonthsForFD") = IIf(IsNothing(PeriodMonthsForFD), 0, PeriodMonthsForFD)
                .Rows(0).Item("AmountForFD") = IIf(IsNothing(AmountForFD), 0, AmountForFD)
                .Rows(0).Item("FlexiOperator") = IIf(IsNothing(FlexiOperator), 0, FlexiOperator)
                .Rows(0).Item("FlexiSupervisor") = IIf(IsNothing(FlexiSupervisor), 0, FlexiSupervisor)
                .Rows(0).Item("FlexiStatus") = IIf(IsNothing(FlexiStatus), 0, FlexiStatus)
                .Rows(0).Item("IsFlexiAuthorised") = IIf(IsNothing(IsFlexiAuthorised), 0, IsFlexiAuthorised)
                .Rows(0).Item("FDRatePattern") = IIf(IsNothing(FDRatePattern), 0, FDRatePattern)
                .Rows(0).Item("AutoRenewal") = IIf(IsNothing(AutoRenewal), 0, AutoRenewal)
                .Rows(0).Item("IsNewFDAcOnActive") = IIf(IsNothing(IsNewFDAcOnActive), 0, IsNewFDAcOnActive)
                .Rows(0).Item("BalanceOver") = BalanceOver

                ' Only values IsDate accepts are converted through GetDateForDB. Nothing, DBNull
                ' or non-date text all become DBNull in the row.
                If IsDate(TdLinkDate) Then
                    .Rows(0).Item("TdLinkDate") = GetDateForDB(TdLinkDate)
                Else
                    .Rows(0).Item("TdLinkDate") = DBNull.Value
                End If

                If IsDate(TdDeactivateDate) Then
                    .Rows(0).Item("TdDeactivateDate") = GetDateForDB(TdDeactivateDate)
                Else
                    .Rows(0).Item("TdDeactivateDate") = DBNull.Value
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, leaving the properties unchanged, when dTDLink finds no row; otherwise loads
    ''' them and returns True. sQuery is passed by reference on to dTDLink.GetRecord.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, Optional ByRef sQuery As Object = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As dTDLink
        Try
            objData = New dTDLink()

            rsMain = objData.GetRecord(pAcNo, sQuery)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If

            FillProperties()

            GetRecord = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally

            objData = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Marks the account itself as taking part in TD linking by setting TDLinkProcess to 1 and
    ''' saving. Nothing happens if the account record is not found.
    ''' </summary>
    Private Sub UpdateAcForTDLink()
        Dim objAccounts As bAccounts
        Try
            objAccounts = New bAccounts()

            If objAccounts.GetRecord(Acno) Then
                With objAccounts
                    .TDLinkProcess = 1

                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcForTDLink", g_modName)
        Finally

            objAccounts = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Inserts or updates the bTDLink record for Acno from this object's properties. Because True
    ''' is set before any work, it returns True on every path that does not throw.
    ''' </summary>
    Private Function AddRecordToTDLink() As Boolean
        Dim lNewRecord As Byte
        Dim objTDLink As bTDLink
        Dim objAcType As bAccountType
        Dim objAccounts As bAccounts

        Try
            objTDLink = New bTDLink()
            objAcType = New bAccountType()
            objAccounts = New bAccounts()

            ' Loads the account to get its type and currency, which select the account-type record
            ' supplying RegMinBalForFlexi below.
            objAccounts.GetRecord(Acno)
            objAcType.GetRecord(objAccounts.AcType, objAccounts.CurrencyCode)

            AddRecordToTDLink = True
            With objTDLink

                ' An existing link record means update (2); none means insert (1).
                If .GetRecord(Acno) Then
                    lNewRecord = 2
                Else
                    lNewRecord = 1
                End If

                .BranchCode = BranchCode
                .Acno = Acno
                ' FlexiAcNo was set either by the caller or by AddRecordInDepAccounts earlier in
                ' InsertUpdate.
                .TDLinkAccount = FlexiAcNo
                ' A zero BalanceOver falls back to the account type's value. For example,
                ' BalanceOver 0 with RegMinBalForFlexi 5000 stores 5000, while BalanceOver 8000
                ' stores 8000.
                .BalanceOver = IIf(BalanceOver = 0, objAcType.RegMinBalForFlexi, BalanceOver)
                ' FDOn is reset to 0 on both insert and update.
                .FDOn = 0
                .PeriodDaysForFD = IIf(IsDBNull(PeriodDaysForFD), 0, PeriodDaysForFD)
                .PeriodMonthsForFD = IIf(IsDBNull(PeriodMonthsForFD), 0, PeriodMonthsForFD)
                .AmountForFD = IIf(IsDBNull(AmountForFD), 0, AmountForFD)
                .FlexiOperator = IIf(IsDBNull(FlexiOperator), 0, FlexiOperator)
                .FlexiSupervisor = IIf(IsDBNull(FlexiSupervisor), 0, FlexiSupervisor)
                .FlexiStatus = IIf(IsDBNull(FlexiStatus), 0, FlexiStatus)
                .IsFlexiAuthorised = IIf(IsDBNull(IsFlexiAuthorised), 0, IsFlexiAuthorised)
                .FDRatePattern = IIf(IsDBNull(FDRatePattern), 0, FDRatePattern)
                .AutoRenewal = IIf(IsDBNull(AutoRenewal), 0, AutoRenewal)
                .MinBalForWithdrawal = IIf(IsDBNull(MinBalForWithdrawal), 0, MinBalForWithdrawal)
                ' TdLinkDate is not assigned here; it is set in PassReject when activation is
                ' approved.
                .TdDeactivateDate = IIf(IsNothing(TdDeactivateDate), DBNull.Value, TdDeactivateDate)
                .IsNewFDAcOnActive = IIf(IsDBNull(IsNewFDAcOnActive), 0, IsNewFDAcOnActive)
                '***************************************************************************************************
                '   Record addition/Update to database
                '***************************************************************************************************
                If lNewRecord = 1 Then
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    ' Change history is recorded only for a new link, not when an existing link
                    ' record is updated.
                    ADDChangeHistory(BranchCode, "TDLINK", "ACNO", Acno, "New TD Link For A/c :" & Acno, Acno, 0, FlexiOperator, 0, 0, 0, Acno, 0, Nothing, Nothing, 0)
                Else
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecordToTDLink", g_modName)
        Finally
            objTDLink = Nothing
            objAcType = Nothing
            objAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Generates a new deposit account number into FlexiAcNo and advances that branch's
    ''' last-account counter. Returns True on every path that does not throw.
    ''' </summary>
    Private Function AddRecordInDepAccounts(ByVal pdblSBCAAcno As Double, ByVal pwrkDate As Object) As Boolean
        Dim lAtAGlance As Short
        Dim ldblLastAC As Double
        Dim lstrNo As String
        Dim objAccounts As bAccounts
        Dim objAcType As bAccountType
        Dim objAcTypeBr As bAccountTypeBr
        Dim lStrAcNo As String
        Dim objAcTran As dAccountType
        Dim dtAcTran As New DataTable
        Dim Cnt As Object
        Try
            AddRecordInDepAccounts = True

            objAccounts = New bAccounts()
            objAcType = New bAccountType()

            objAccounts.GetRecord(pdblSBCAAcno)
            objAcType.GetRecord(objAccounts.AcType, objAccounts.CurrencyCode)

            objAcTypeBr = New bAccountTypeBr()

            objAcTran = New dAccountType

            ' The deposit account type is found from the source account type's
            ' AutoTransferFromSBToFD value and the account's currency.
            dtAcTran = objAcTran.GetRecordForFlexi(objAcType.AutoTransferFromSBToFD, objAccounts.CurrencyCode)

            ' Only the first row is read. An empty result throws, the error is rethrown through
            ' LANVOVEXError, and no number is generated.
            lAtAGlance = dtAcTran.Rows(0).Item("Code")

            objAccounts = Nothing
            objAcType = Nothing

            With objAcTypeBr
                ' The branch-level counter for the deposit type supplies the next serial number.
                If .GetRecord(lAtAGlance, BranchCode, gAcCurrency(pdblSBCAAcno)) Then

                    ldblLastAC = objAcTypeBr.LastAccountNumber + 1
                    lstrNo = lAtAGlance

                    ' Pads the type code to three digits. A length-1 code runs the loop for 1 and
                    ' 2, adding two zeros, so 7 becomes "007"; a length-3 code skips the loop.
                    For Cnt = Len(lstrNo) To 2
                        lstrNo = "0" & lstrNo
                    Next Cnt

                    lStrAcNo = ldblLastAC
                    ' Pads the serial number to six digits. For example, 42 runs the loop five
                    ' times (1 to 5) and becomes "000042".
                    For Cnt = Len(lStrAcNo) To 5
                        lStrAcNo = "0" & lStrAcNo
                    Next Cnt

                    ' Concatenates branch, type and serial, then converts to Double. Branch 12,
                    ' type "007" and serial "000042" give 12007000042.
                    FlexiAcNo = BranchCode & lstrNo & lStrAcNo

                End If
            End With
            ' Stores the incremented serial so the next generated number follows this one.
            objAcTypeBr.LastAccountNumber = ldblLastAC

            '***************************************************************************************************
            '       Record addition to database
            '***************************************************************************************************
            objAcTypeBr.InsertUpdateRecord(DataUpdateEnum.Update)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecordInDepAccounts", g_modName)
        Finally

            objAcTypeBr = Nothing
            objAcTran = Nothing
            objAccounts = Nothing
            dtAcTran = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Creates or refreshes the link. AddRecordInDepAccounts must run first because it sets
    ''' FlexiAcNo, which AddRecordToTDLink then stores. pwrkDate is passed along but only forwarded.
    ''' </summary>
    Public Function InsertUpdate(ByVal IsNewFDAcNo As Boolean, ByVal pwrkDate As Object) As Boolean

        Try


            InsertUpdate = True

            If IsNewFDAcNo Then
                ' Set before AddRecordToTDLink, which copies IsNewFDAcOnActive into the link
                ' record.
                IsNewFDAcOnActive = 1
                If Not AddRecordInDepAccounts(Acno, pwrkDate) Then
                    InsertUpdate = False
                    Exit Function
                End If
            Else
                IsNewFDAcOnActive = 0
            End If

            If Not AddRecordToTDLink() Then
                InsertUpdate = False
                Exit Function
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to dFlexiActivate. pSpr and flexiActive are forwarded unchanged, with defaults
    ''' 0 and 1.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0, Optional ByVal flexiActive As Integer = 1) As DataTable
        Dim objTDLink As dFlexiActivate
        Try
            objTDLink = New dFlexiActivate

            Return objTDLink.GetUnAuthorisedList(pBranchCode, pSpr, flexiActive)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        Finally
            objTDLink = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Approves or rejects a pending activation (Activate = 1) or deactivation (Activate = 2). Both
    ''' outcomes mark the record as authorised by pnSpr. Returns False when the record is missing,
    ''' the save fails, or Activate is neither 1 nor 2 on approval.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnAcno As Double, ByVal pWorkingDate As Object, ByVal pntPassReject As TransactionPassRejectEnum, ByVal Activate As Short, ByVal terminalId As Integer) As Boolean
        Dim lngBranchCode As Object
        Dim objTDLink As dTDLink
        Try
            lngBranchCode = gWorkingDateOfHO
            objTDLink = New dTDLink

            PassReject = False
            ' Loads rsMain and the properties. FillRs below depends on this row being present.
            If GetRecord(pnAcno) Then
                IsFlexiAuthorised = 1
                FlexiSupervisor = pnSpr
                If pntPassReject = TransactionPassRejectEnum.Pass Then

                    If Activate = 1 Then
                        ' Status 1 with the working date as link date makes the link active. After
                        ' the row saves, the account is flagged and change history is recorded
                        ' with pass flag 1.
                        FlexiStatus = 1
                        TdLinkDate = pWorkingDate
                        FillRs()
                        If objTDLink.InsertUpdateRecord(rsMain) Then
                            PassReject = True
                            UpdateAcForTDLink()
                            UpdateChangeHistory(BranchCode, "TDLINK", Acno, pnSpr, 1, terminalId, Acno, 0)
                        End If
                    ElseIf Activate = 2 Then
                        ' Deactivation first updates the link through dTDLink, then moves the
                        ' linked deposits' balances back to the main account. It succeeds only if
                        ' both steps report True.
                        If objTDLink.DeActivateFlexi(Acno) Then
                            ' Arguments map by position: terminalId becomes mvarNodeID and pnSpr
                            ' becomes mvarUserId in ReverseToMainAcNo.
                            If ReverseToMainAcNo(Acno, FlexiAcNo, pWorkingDate, terminalId, pnSpr) Then
                                PassReject = True
                            End If

                        End If
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    If Activate = 1 Then
                        ' A rejected activation gets status 9, which IsAcNoAlreadyActive treats as
                        ' not active.
                        FlexiStatus = 9
                    ElseIf Activate = 2 Then
                        ' A rejected deactivation restores the active status and clears the
                        ' pending deactivation date.
                        FlexiStatus = 1
                        TdDeactivateDate = Nothing
                    End If

                    ' The rejection is saved for any Activate value, and change history is
                    ' recorded with pass flag 0.
                    FillRs()
                    If objTDLink.InsertUpdateRecord(rsMain) Then
                        UpdateChangeHistory(BranchCode, "TDLINK", Acno, pnSpr, 0, terminalId, Acno, 0)
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
            objTDLink = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the customer owning pAcNo and returns that customer's deposit list. Returns Nothing if
    ''' the account is not found.
    ''' </summary>
    Public Function GetFDAcListForAc(ByVal pAcNo As Double) As DataTable
        Dim objAcc As bAccounts
        Dim objFlexiActivate As dFlexiActivate
        Try
            objAcc = New bAccounts
            objFlexiActivate = New dFlexiActivate

            If objAcc.GetRecord(pAcNo) Then
                Dim lCustID As Double
                lCustID = objAcc.CustomerNumber
                Return objFlexiActivate.GetFDListForCustId(lCustID)
            End If

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDAcListForAc", g_modName)
        Finally
            objAcc = Nothing
            objFlexiActivate = Nothing
        End Try

    End Function
    ''' <summary>
    ''' True only when a link record exists, its status is not 9 (rejected) and it has a non-zero
    ''' link account.
    ''' </summary>
    Public Function IsAcNoAlreadyActive(ByVal pAcNo As Double) As Boolean
        Dim objTDLink As bTDLink
        Try
            objTDLink = New bTDLink

            If objTDLink.GetRecord(pAcNo) Then
                If objTDLink.FlexiStatus = 9 Or objTDLink.TDLinkAccount = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcNoAlreadyActive", g_modName)
        Finally
            objTDLink = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Flags the account as invalid for linking unless its account type's BaseType is 2 or 3. If
    ''' the account-type record is not found, the result stays True.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objAcType As bAccountType
        Try
            IsValid = True
            objAcType = New bAccountType
            ' The account type comes from Me(Acno) and the currency from gAcCurrency(Acno).
            If objAcType.GetRecord(Me(Acno), gAcCurrency(Acno)) Then
                If objAcType.BaseType <> 3 And objAcType.BaseType <> 2 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0668") & vcRECORDDELIMITER
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objAcType = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pays each deposit listed for TDLinkAccount out to mainAcNo as a pair of system-generated,
    ''' pre-authorised transactions. Returns True whenever no exception occurs, including when the
    ''' main account is not found or no deposits are listed.
    ''' </summary>
    Public Function ReverseToMainAcNo(ByVal mainAcNo As Long, ByVal TDLinkAccount As Long, ByVal WorkingDate As Object, ByVal mvarNodeID As Integer, ByVal mvarUserId As Integer) As Boolean
        Dim dsFD As New DataTable
        Dim sMsg As String = ""
        Dim oFriTran As dFriTrans = New dFriTrans
        Dim objAccount As bAccounts
        Dim lConS As Boolean
        Dim objDaily As bDailyTransactions = New bDailyTransactions

        Try
            dsFD = New DataTable

            objDaily.InitTrn()

            ' objAccount is the same object as objDaily.Accounts, so the GetRecord calls below
            ' change the account data that objDaily posts against.
            objAccount = objDaily.Accounts

            With objAccount
                If objAccount.GetRecord(mainAcNo) Then
                    ' Replaces this object's BranchCode with the main account's branch, which is
                    ' used for both postings.
                    mvarBranchCode = .BranchCode
                    dsFD = oFriTran.SaviFixFD2SBDeposits(TDLinkAccount)
                    Dim rw As DataRow
                    For Each rw In dsFD.Rows
                        ' Reloads the main account's master record before each deposit is loaded
                        ' over objAccount.
                        objDaily.Accounts.AccountMaster.GetRecord(mainAcNo, True)
                        If objAccount.GetRecord(rw.Item("Acno"), rw.Item("DepositNumber"), 0) Then
                            With objDaily
                                .TrnDate = WorkingDate
                                .BranchCode = mvarBranchCode
                                .AcNo = rw.Item("Acno")
                                .DepositNumber = rw.Item("DepositNumber")
                                ' CrDr 6 is the entry against the deposit; the main account's
                                ' entry below uses CrDr 3.
                                .CrDr = 6
                                .TrnType = 3
                                .VoucherTakenFrom = ModuleTypesEnum.DepSys_Acc
                                .VoucherType = 81
                                .SystemGenerated = 1
                                .Authorised = 1
                                .EntryNode = mvarNodeID
                                .OperatorID = mvarUserId
                                .Supervisor = mvarUserId
                                .AuthorisationNode = mvarNodeID
                                .TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                                .Particulars = "Payment transfer to " & mainAcNo
                            End With
                            ' The deposit's NetPayable becomes the amount. It is not reassigned
                            ' before the second insert, so the main account receives the same
                            ' amount.
                            objDaily.Amount = objAccount.DepositMaster.NetPayable
                            lConS = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' The deposit-side entry is inserted and then saved as a deposit
                            ' transaction before the main-account entry is built.
                            lConS = objDaily.SaveDepositTransaction()
                            ' Overwrites this object's Acno with mainAcNo, which the second
                            ' posting uses for both AcNo and AcType.
                            Acno = mainAcNo
                            With objDaily
                                .TrnDate = WorkingDate
                                .BranchCode = mvarBranchCode
                                .AcNo = Acno
                                .AcType = Me(Acno)
                                .DepositNumber = 0
                                .CrDr = 3
                                .TrnType = 3
                                .VoucherTakenFrom = ModuleTypesEnum.DepSys_Acc
                                .VoucherType = VoucherTypesEnum.Smch
                                ' The deposit number in the particulars comes from the deposit
                                ' just loaded into DepositMaster for this row.
                                .Particulars = "Payment from " & objDaily.Accounts.DepositMaster.Acno & "/" & objDaily.Accounts.DepositMaster.DepositNumber
                                .Authorised = 1
                                .EntryNode = mvarNodeID
                                .OperatorID = mvarUserId
                                .Supervisor = mvarUserId
                                .AuthorisationNode = mvarNodeID
                                .TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                                lConS = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With

                        End If
                    Next
                End If
                ReverseToMainAcNo = True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseToMainAcNo", g_modName)
        Finally
            dsFD = Nothing
            objDaily = Nothing
            oFriTran = Nothing
        End Try
    End Function

End Class
