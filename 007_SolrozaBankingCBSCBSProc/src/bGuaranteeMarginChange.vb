' Holds one bank guarantee margin change record and turns a change in margin into paired transfer
' vouchers between the customer account and the guarantee's margin account, with optional
' additional-charge vouchers. GetRecord loads a row through dGuaranteeMarginChange into rsMain,
' and FillProperties copies that row into the properties. InsertUpdateRecord runs IsValid against
' the guarantee limit, copies the properties back with FillRs, and checks each voucher through
' VoucherGeneration without posting it before saving rsMain. PassRecord reloads the entry and
' refuses authorisation by the operator who entered it. It then posts the same vouchers for real
' and has the data layer mark the record passed and write the new margin onto the guarantee.
' ErrorStr, FlashMsg and vScrollId carry messages and the last scroll number back to the caller.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSProc.basConst
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Public Class bGuaranteeMarginChange
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError as the module argument, so wrapped exceptions name this class as
    ''' their source.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeMarginChange"


    ''' <summary>
    ''' Account number held as a Double; FillRs writes 0 as DBNull, and IsValid compares it with the
    ''' limit record's account.
    ''' </summary>
    Private mvarAcNo As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarGuaranteeNo As Integer 'local copy
    ''' <summary>
    ''' Object because FillProperties stores either the row's date or an empty string when the
    ''' column does not hold a valid date.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarAmount As Decimal 'local copy
    ''' <summary>
    ''' The old and new margins are only compared to choose which account takes the credit leg; the
    ''' Decimal amounts give the voucher value.
    ''' </summary>
    Private mvarOldMargin As Single 'local copy
    Private mvarOldMarAmt As Decimal 'local copy
    Private mvarNewMargin As Single 'local copy
    ''' <summary>
    ''' The margin amount after the change; its absolute difference from the old amount is the
    ''' voucher amount.
    ''' </summary>
    Private mvarNewMarAmt As Decimal
    Private mvarRefAcNo As String 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    ''' <summary>
    ''' Compared with GuaranteeMarginEnum.Increase in IsValid to choose which limit test applies.
    ''' </summary>
    Private mvarStatus As Short
    ''' <summary>
    ''' Object so it can hold DBNull.Value as loaded; it goes through GetDateForDB when written
    ''' back.
    ''' </summary>
    Private mvarOprEntryDate As Object 'local copy
    Private mvarSupervisorDate As Object 'local copy
    Private mvarEntryNode As Integer
    Private mvarAuthoNode As Integer
    ''' <summary>
    ''' An extra charge posted on top of the margin difference; zero or less means no charge
    ''' vouchers are made.
    ''' </summary>
    Private mvarAdditionalChargesAmt As Decimal
    ''' <summary>
    ''' Set to the scroll ID of the most recently posted transaction, both by VoucherGeneration and
    ''' by the additional-charge postings in PassRecord.
    ''' </summary>
    Public vScrollId As Integer
    ''' <summary>
    ''' Message text for the caller when a method returns False; some paths append with a trailing
    ''' "|" separator while others overwrite it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Accumulates one formatted Msg0744 notice, ending in "|", for each additional-charge leg
    ''' posted in PassRecord.
    ''' </summary>
    Public FlashMsg As String
    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; every read and
    ''' write goes to row 0.
    ''' </summary>
    Private rsMain As DataTable 

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property


    Public Property GuaranteeNo() As Integer
        Get
            GuaranteeNo = mvarGuaranteeNo
        End Get
        Set(ByVal value As Integer)
            mvarGuaranteeNo = value
        End Set
    End Property


    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property


    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property


    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property


    Public Property OldMargin() As Single
        Get
            OldMargin = mvarOldMargin
        End Get
        Set(ByVal value As Single)
            mvarOldMargin = value
        End Set
    End Property


    Public Property OldMarAmount() As Decimal
        Get
            OldMarAmount = mvarOldMarAmt
        End Get
        Set(ByVal value As Decimal)
            mvarOldMarAmt = value
        End Set
    End Property


    Public Property NewMargin() As Single
        Get
            NewMargin = mvarNewMargin
        End Get
        Set(ByVal value As Single)
            mvarNewMargin = value
        End Set
    End Property


    Public Property NewMarAmount() As Decimal
        Get
            NewMarAmount = mvarNewMarAmt
        End Get
        Set(ByVal value As Decimal)
            mvarNewMarAmt = value
        End Set
    End Property


    ''' <summary>
    ''' InsertUpdateRecord stores the resolved customer account number here in the saved row,
    ''' replacing whatever FillRs wrote.
    ''' </summary>
    Public Property RefAcNo() As String
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(ByVal value As String)
            mvarRefAcNo = value
        End Set
    End Property


    ''' <summary>
    ''' PassRecord sets this in memory before posting; the properties are not saved back in that
    ''' path.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property


    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property


    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property


    Public Property OprEntryDate() As Object
        Get
            OprEntryDate = mvarOprEntryDate
        End Get
        Set(ByVal value As Object)
            mvarOprEntryDate = value
        End Set
    End Property

    ''' <summary>
    ''' PassRecord sets this before posting, and VoucherGeneration reads this property rather than a
    ''' parameter, so each margin voucher carries the authorising supervisor.
    ''' </summary>
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property


    Public Property SupervisorDate() As Object
        Get
            SupervisorDate = mvarSupervisorDate
        End Get
        Set(ByVal value As Object)
            mvarSupervisorDate = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property AdditionalChargesAmt() As Decimal
        Get
            AdditionalChargesAmt = mvarAdditionalChargesAmt
        End Get
        Set(ByVal value As Decimal)
            mvarAdditionalChargesAmt = value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties: numeric columns that are DBNull become 0, and
    ''' the two audit dates keep DBNull. Callers run it only after checking that Rows.Count &gt; 0.
    ''' </summary>
    Private Sub FillProperties()
        Dim Row As DataRow
        'Exit if Required Rows not found
        Row = rsMain.Rows(0)
        If IsNothing(Row) Then Exit Sub
        Try
            AcNo = IIf(IsDBNull(Row("Acno")), 0, Row("Acno"))
            BranchCode = IIf(IsDBNull(Row("BranchCode")), 0, Row("BranchCode"))
            GuaranteeNo = IIf(IsDBNull(Row("GuaranteeNo")), 0, Row("GuaranteeNo"))
            ' IsDate decides here rather than IsDBNull, so any value that is not a date, DBNull
            ' included, becomes "".
            TrnDate = IIf(IsDate(Row("TrnDate")) = False, "", Row("TrnDate"))
            Amount = IIf(IsDBNull(Row("Amount")), 0, Row("Amount"))
            OldMargin = IIf(IsDBNull(Row("OldMargin")), 0, Row("OldMargin"))
            OldMarAmount = IIf(IsDBNull(Row("OldMarAmount")), 0, Row("OldMarAmount"))
            NewMargin = IIf(IsDBNull(Row("NewMargin")), 0, Row("NewMargin"))
            NewMarAmount = IIf(IsDBNull(Row("NewMarAmount")), 0, Row("NewMarAmount"))
            ' RefAcNo is a String, so under Option Strict Off a null column is stored as "0".
            RefAcNo = IIf(IsDBNull(Row("RefAcNo")), 0, Row("RefAcNo"))
            Authorised = IIf(IsDBNull(Row("Authorised")), 0, Row("Authorised"))
            Status = IIf(IsDBNull(Row("Status")), 0, Row("Status"))
            ' The database column is named Operator, while the property is EntryOpr.
            EntryOpr = IIf(IsDBNull(Row("Operator")), 0, Row("Operator"))
            OprEntryDate = IIf(IsDBNull(Row("EntryDateTime")), DBNull.Value, Row("EntryDateTime"))
            Supervisor = IIf(IsDBNull(Row("Supervisor")), 0, Row("Supervisor"))
            SupervisorDate = IIf(IsDBNull(Row("SupervisorDateTime")), DBNull.Value, Row("SupervisorDateTime"))
            EntryNode = IIf(IsDBNull(Row("EntryNode")), 0, Row("EntryNode"))
            AuthoNode = IIf(IsDBNull(Row("AuthoNode")), 0, Row("AuthoNode"))
            AdditionalChargesAmt = IIf(IsDBNull(Row("AdditionalChargesAmt")), 0, Row("AdditionalChargesAmt"))

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The reverse of FillProperties: it writes the properties into row 0 of rsMain before saving.
    ''' A zero account number, branch code or amount is stored as DBNull. For the other numeric
    ''' fields IIf returns the same value in both branches, so 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim Row As DataRow
        'Exit if Required Rows not found
        Row = rsMain.Rows(0)
        If IsNothing(Row) Then Exit Sub
        Try
            Row("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
            Row("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' The guarantee number and TrnDate are written as they are, so an empty TrnDate from
            ' FillProperties goes back unconverted.
            Row("GuaranteeNo") = GuaranteeNo
            Row("TrnDate") = TrnDate
            Row("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            Row("OldMargin") = IIf(OldMargin = 0, 0, OldMargin)
            Row("OldMarAmount") = IIf(OldMarAmount = 0, 0, OldMarAmount)
            Row("NewMargin") = IIf(NewMargin = 0, 0, NewMargin)
            Row("NewMarAmount") = IIf(NewMarAmount = 0, 0, NewMarAmount)
            Row("RefAcNo") = IIf(RefAcNo = 0, 0, RefAcNo)
            Row("Authorised") = IIf(Authorised = 0, 0, Authorised)
            Row("Status") = IIf(Status = 0, 0, Status)
            Row("Operator") = IIf(EntryOpr = 0, 0, EntryOpr)
            ' Both audit dates go through GetDateForDB, so the DBNull kept by FillProperties is
            ' handed back through that conversion.
            Row("EntryDateTime") = GetDateForDB(OprEntryDate)
            Row("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)
            Row("SupervisorDateTime") = GetDateForDB(SupervisorDate)
            Row("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
            Row("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
            Row("AdditionalChargesAmt") = IIf(AdditionalChargesAmt = 0, 0, AdditionalChargesAmt)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads by the record's auto key. CLng rounds the Double to the nearest whole number, with
    ''' halves going to even, so 12.5 reads key 12. Returns True only when at least one row came
    ''' back. On a miss rsMain is still replaced, but the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Double) As Boolean
        Dim objData As New dGuaranteeMarginChange
        Dim MsgString As String = ""
        Try
            GetRecord = False 'Default Value
            rsMain = objData.GetRecord(CLng(pAuto), MsgString)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            objData = Nothing
            MsgString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keyed by account number and guarantee number. PassRecord depends on this overload to refresh
    ''' every property before it posts anything.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pGntNo As Integer) As Boolean
        Dim objData As New dGuaranteeMarginChange
        Dim MsgString As String = ""
        Try
            GetRecord = False 'Default Value
            rsMain = objData.GetRecord(pAcno, pGntNo, MsgString)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            objData = Nothing
            MsgString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves an entered change in this order: validate limits, make sure rsMain has a row, copy the
    ''' properties into it, resolve the accounts, check the margin and charge vouchers with
    ''' mOnlyValidate True, then save. Nothing is posted here, and any earlier False return leaves
    ''' the table unsaved.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objDataGuaranteeMarginChange As dGuaranteeMarginChange
        Dim UpValue As Boolean
        ' mAmount and mRefAccount hold account numbers, not amounts: mRefAccount receives the
        ' credit leg and mAmount the debit leg.
        Dim mAmount As Long
        Dim mRefAccount As Long
        Dim mTDBatchNumber As Integer
        Dim mScrollId As Integer
        Dim objDaily As bDailyTransactions
        Dim objAccounts As bAccounts
        Dim IsAccountFound As Boolean

        Try
            Dim mMarginAc As Long
            Dim mCustomerAc As Long
            Dim mChrAmt As Long
            Dim mNarration As String
            objDataGuaranteeMarginChange = New dGuaranteeMarginChange
            If IsValid() = False Then
                InsertUpdateRecord = False
                Exit Function
            End If
            ' With no loaded table, GetRecord(0) fetches a table from the data layer under key 0
            ' so the row structure exists. An Insert then appends a new row, which FillRs fills as
            ' row 0.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            objDataGuaranteeMarginChange = New dGuaranteeMarginChange
            ' Example: NewMargin 15 over OldMargin 10 puts the credit leg on the customer account
            ' and the debit leg on the margin account, while 10 down to 5 reverses them. Equal
            ' margins set neither account, so both stay 0.
            If objDataGuaranteeMarginChange.GetGuaranteeMarginAc(AcNo, GuaranteeNo, mCustomerAc, mMarginAc) = True Then
                If NewMargin > OldMargin Then
                    mRefAccount = mCustomerAc
                    mAmount = mMarginAc
                ElseIf NewMargin < OldMargin Then
                    mAmount = mCustomerAc
                    mRefAccount = mMarginAc
                End If
            End If

            ' Both checks read the accounts returned by GetGuaranteeMarginAc. If that call returns
            ' False they remain 0, and the method stops with Msg1435 or Msg1436.
            If mCustomerAc = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1435")
                InsertUpdateRecord = False
                Exit Function
            End If
            If mMarginAc = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1436")
                InsertUpdateRecord = False
                Exit Function
            End If

            ' Convert.ToInt64 rounds the Decimal difference to the nearest whole number, with
            ' halves going to even. Old 10000 against new 12500.50 gives 2500, and against new
            ' 12501.50 gives 2502.
            mChrAmt = Convert.ToInt64(System.Math.Abs(NewMarAmount - OldMarAmount))
            mNarration = "Bank Guarantee Margin Difference For Ac No " & AcNo.ToString & " | " & "Guarantee Sr. No " & GuaranteeNo.ToString
            ' A zero difference skips the margin vouchers entirely, leaving only additional
            ' charges, if any, to be checked.
            If mChrAmt > 0 Then
                objAccounts = New bAccounts
                ' bAccounts is reloaded for each leg, so the AcType, Ledger and CurrencyCode
                ' passed to VoucherGeneration belong to that leg's account.
                IsAccountFound = objAccounts.GetOnlyAccountsRecord(mRefAccount)
                If IsAccountFound = False Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mRefAccount & "|"
                    ' This exit, like the matching one on the debit leg, leaves the return value
                    ' unassigned, so the function returns False.
                    Exit Function  'Account Not On File
                End If
                objDaily = New bDailyTransactions
                ' Passing True as mOnlyValidate runs IsValid on the voucher but inserts nothing,
                ' so the batch and scroll numbers stay 0 here.
                If Not VoucherGeneration(objDaily, BranchCode, mRefAccount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Credit, mNarration, EntryOpr, EntryNode, ErrorStr, mTDBatchNumber, mScrollId, True, AuthoNode) Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
               
                objAccounts = New bAccounts
                IsAccountFound = objAccounts.GetOnlyAccountsRecord(mAmount)
                If IsAccountFound = False Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mAmount
                    Exit Function  'Account Not On File
                End If
                objDaily = New bDailyTransactions
                ' The debit leg uses the same mChrAmt as the credit leg above, so the checked pair
                ' balances.
                If Not VoucherGeneration(objDaily, BranchCode, mAmount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Debit, mNarration, EntryOpr, EntryNode, ErrorStr, mScrollId, mTDBatchNumber, True, AuthoNode) Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
            End If

            'Additional Charges Entry
            Dim objGuaraneeCtrl As bGuaranteeCtrl
            Dim PatternNo As String
            Dim SubPatternNo As String
            Dim objChargeCalc As bChargeCalc
            Dim objGuaranteeIssue As bGuaranteeIssue
            Dim mCapVouNo As Long
            ' Example: a margin difference of 2500 plus AdditionalChargesAmt 150 gives mChrAmt
            ' 2650. That total is checked as one credit to the customer account and one debit to
            ' the charge account. With no margin difference, the 150 alone is checked.
            If AdditionalChargesAmt > 0 Then
                If mChrAmt > 0 Then
                    mChrAmt = mChrAmt + AdditionalChargesAmt
                Else
                    mChrAmt = AdditionalChargesAmt
                End If
                objGuaranteeIssue = New bGuaranteeIssue
                ' The issued guarantee's VoucherType selects the bGuaranteeCtrl record that
                ' supplies the charge pattern and sub-pattern.
                objGuaranteeIssue.GetRecord(AcNo, GuaranteeNo)
                'Loading pattern Values
                objGuaraneeCtrl = New bGuaranteeCtrl
                If objGuaraneeCtrl.GetRecord(objGuaranteeIssue.VoucherType, GetRecordConditionEnum.ForEqual, GetRecordReasonEnum.ForDescription) = True Then
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                    InsertUpdateRecord = False
                    Exit Function
                End If
                PatternNo = objGuaraneeCtrl.ChargesPatternNo
                SubPatternNo = objGuaraneeCtrl.ChargesSubPatternNo

                objChargeCalc = New bChargeCalc()
                ' mCapVouNo starts at 0, and the check below reads whatever account number the
                ' call left in it. A 0 still there stops the method with Msg0207.
                Call objChargeCalc.GetRunTimeChgForPatternSubPattern(AcNo, 124, PatternNo, SubPatternNo, mCapVouNo, Amount, Amount, BranchCode)
                If mCapVouNo = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0207") & "|"
                    InsertUpdateRecord = False
                    Exit Function
                End If

                'Voucher Generation
                mAmount = mCustomerAc
                ' mAmount and mRefAccount are reused here: the customer account takes the credit
                ' leg and the charge account takes the debit leg.
                mRefAccount = mCapVouNo
                objAccounts = New bAccounts
                IsAccountFound = objAccounts.GetOnlyAccountsRecord(mAmount)
                If IsAccountFound = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mAmount & "|"
                    InsertUpdateRecord = False
                    Exit Function  'Account Not On File
                End If
                objDaily = New bDailyTransactions
                If Not VoucherGeneration(objDaily, BranchCode, mAmount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Credit, mNarration, EntryOpr, EntryNode, ErrorStr, mTDBatchNumber, mScrollId, True, AuthoNode) Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
                
                objAccounts = New bAccounts
                IsAccountFound = objAccounts.GetOnlyAccountsRecord(mRefAccount)
                If IsAccountFound = False Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mRefAccount
                    Exit Function  'Account Not On File
                End If
                objDaily = New bDailyTransactions
                If Not VoucherGeneration(objDaily, BranchCode, mRefAccount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Debit, mNarration, EntryOpr, EntryNode, ErrorStr, mTDBatchNumber, mScrollId, True, AuthoNode) Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
            End If

            ' Whatever FillRs wrote, the saved RefAcNo becomes the customer account resolved
            ' above.
            rsMain.Rows(0)("RefAcNo") = mCustomerAc
            ' The data layer's save result becomes this method's result.
            UpValue = objDataGuaranteeMarginChange.InsertUpdateRecord(rsMain)
            objDataGuaranteeMarginChange = Nothing
            InsertUpdateRecord = UpValue
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", CStr(UpValue))
        Finally
            objDaily = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch id straight to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchId As Integer) As DataTable
        Dim objData As New dGuaranteeMarginChange
        Try
            GetUnAuthorisedList = objData.GetUnAuthorisedList(pBranchId)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the entry against the guarantee limit loaded for AcNo. Each failing rule sets its own
    ''' message and returns False, and True is reached only after all of them pass.
    ''' </summary>
    Private Function IsValid() As Boolean
        Try
            Dim objLimit As bGuaranteeLimit
            Dim IsLimitFound As Boolean

            objLimit = New bGuaranteeLimit
            IsLimitFound = objLimit.GetRecord(AcNo, 1)
            If (IsLimitFound = True) Then
                If BranchCode = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0721")
                    Return False
                End If

                ' The limit must be authorised, except for the three bank natures listed, which
                ' skip this rule.
                If GetBankNature() <> BankNatureEnum.ExportImportBank AndAlso GetBankNature() <> BankNatureEnum.IIBBank AndAlso GetBankNature() <> BankNatureEnum.Syndicate AndAlso objLimit.Authorised = AuthorisedEnum.UnAuthorised Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0722")
                    Return False
                End If


                ' The limit record must belong to the same account as this entry.
                If AcNo <> objLimit.AcNo Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0723")
                    Return False
                End If

                ' Example: a Limit of 100000 with usedlimit 70000 leaves 30000, so an Increase of
                ' 40000 fails with Msg0725. Any other status only needs Amount within the full
                ' 100000.
                If Status = GuaranteeMarginEnum.Increase Then
                    If Amount > objLimit.Limit - objLimit.usedlimit Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0725")
                        Return False
                    End If

                Else
                    If Amount > objLimit.Limit Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0725")
                        Return False
                    End If
                End If


                If IsLimitFound = False Then Exit Function

            Else
                ' When no limit record is found for the account, validation fails with Msg0597.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0597")
                Return False
            End If
            IsValid = True
            objLimit = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises an entry. It refreshes the properties through GetRecord, posts the margin pair
    ''' and any additional charge, and then lets the data layer mark the record passed and update
    ''' the guarantee's margin. It returns the default False when the record is missing or the
    ''' data-layer pass fails.
    ''' </summary>
    Public Function PassRecord(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer, ByVal pSupervisorDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Dim mAmount As Long
        Dim mRefAccount As Long
        Dim mCustomerAc As Long
        Dim mMarginAc As Long
        Dim objAccounts As bAccounts
        Dim IsAccountFound As Boolean
        Dim objDaily As New bDailyTransactions
        Dim mTDBatchNumber As Integer
        Dim mScrollID As Integer
        Dim objGuaraneeIssue As dGuaranteeMarginChange
        'Charge Calculation
        Dim objGuaraneeCtrl As bGuaranteeCtrl
        Dim PatternNo As String
        Dim SubPatternNo As String
        Dim objChargeCalc As bChargeCalc
        Dim objGuaranteeIssue As bGuaranteeIssue
        Dim mNarration As String
        Dim ChargeVoucher As Long
        Dim mChrAmt As Double = 0
        Try
            If GetRecord(pAcno, pGuaranteeNo) Then
                ' The operator who entered the record is not allowed to authorise it.
                If EntryOpr = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0030")
                    Return False
                End If
                ' Set before posting so the Supervisor property reaches each voucher through
                ' VoucherGeneration.
                Authorised = AuthorisedEnum.Authorised
                Supervisor = pSupervisor
                objGuaraneeIssue = New dGuaranteeMarginChange
                ' The same direction rule as in InsertUpdateRecord: a rise in margin credits the
                ' customer account and debits the margin account, and a fall reverses them.
                If objGuaraneeIssue.GetGuaranteeMarginAc(pAcno, pGuaranteeNo, mCustomerAc, mMarginAc) = True Then

                    If NewMargin > OldMargin Then
                        mRefAccount = mCustomerAc
                        mAmount = mMarginAc
                    ElseIf NewMargin < OldMargin Then
                        mAmount = mCustomerAc
                        mRefAccount = mMarginAc
                    End If

                End If

                ' Here the difference is held as a Double and keeps any fraction.
                mChrAmt = System.Math.Abs(NewMarAmount - OldMarAmount)
                mNarration = "Bank Guarantee Margin Difference For Ac No " & AcNo.ToString & " | " & "Guarantee Sr. No " & GuaranteeNo.ToString
                If mChrAmt > 0 Then
                    objAccounts = New bAccounts
                    IsAccountFound = objAccounts.GetOnlyAccountsRecord(mRefAccount)
                    If IsAccountFound = False Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mRefAccount
                        Exit Function 'Account Not On File
                    End If
                    objDaily = New bDailyTransactions
                    ' Passing False as mOnlyValidate inserts the voucher. The first leg's batch
                    ' and scroll numbers come back through mTDBatchNumber and mScrollID and are
                    ' handed to the debit leg, so both legs share them.
                    If Not VoucherGeneration(objDaily, BranchCode, mRefAccount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Credit, mNarration, EntryOpr, EntryNode, ErrorStr, mTDBatchNumber, mScrollID, False, pAuthoNode) Then
                        Return False
                    End If
                  
                    objAccounts = New bAccounts
                    IsAccountFound = objAccounts.GetOnlyAccountsRecord(mAmount)
                    If IsAccountFound = False Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0949") & " " & mAmount
                        Exit Function  'Account Not On File
                    End If
                    objDaily = New bDailyTransactions
                    If Not VoucherGeneration(objDaily, BranchCode, mAmount, objAccounts.AcType, objAccounts.Ledger, objAccounts.CurrencyCode, mChrAmt, TransactionNatureEnum.Debit, mNarration, EntryOpr, EntryNode, ErrorStr, mTDBatchNumber, mScrollID, False, pAuthoNode) Then
                        Return False
                    End If
                End If

                'Additional Charge
                If AdditionalChargesAmt > 0 Then

                    objGuaranteeIssue = New bGuaranteeIssue
                    objGuaranteeIssue.GetRecord(pAcno, pGuaranteeNo)
                    'Loading pattern Values
                    objGuaraneeCtrl = New bGuaranteeCtrl
                    If objGuaraneeCtrl.GetRecord(objGuaranteeIssue.VoucherType, GetRecordConditionEnum.ForEqual, GetRecordReasonEnum.ForDescription) = True Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                        Return False
                    End If
                    PatternNo = objGuaraneeCtrl.ChargesPatternNo
                    SubPatternNo = objGuaraneeCtrl.ChargesSubPatternNo

                    objChargeCalc = New bChargeCalc()
                    ' ChargeVoucher receives the charge account used for the debit leg below.
                    Call objChargeCalc.GetRunTimeChgForPatternSubPattern(AcNo, 124, PatternNo, SubPatternNo, ChargeVoucher, Amount, Amount, BranchCode)

                    ' Posts the additional charge as two direct transfers of AdditionalChargesAmt,
                    ' a credit on the customer account and a debit on the charge account, both in
                    ' the customer account's currency. No InitTrn call comes first, so properties
                    ' not set here keep what objDaily already holds.
                    With objDaily
                        'Credit Entry
                        .TrnProcessType = TransProcessEnum.TDForFIFO
                        .AcNo = mCustomerAc
                        .BranchCode = BranchCode
                        .TrnDate = FetchWorkingDate(BranchCode)
                        .TrnType = TransactionTypeEnum.Transfer
                        .CrDr = TransactionNatureEnum.Credit
                        .Particulars = "Bank Guarantee Additional Chg For Ac No " & AcNo.ToString & " | " & "Guarantee Sr. No " & GuaranteeNo.ToString
                        .SystemGenerated = 1
                        .OperatorID = EntryOpr
                        .Supervisor = Supervisor
                        .Amount = AdditionalChargesAmt
                        .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                        .VoucherType = VoucherTypesEnum.BankGuarantee
                        .EntryNode = EntryNode
                        .EntryTime = DateTime.Now
                        .AuthorisationNode = AuthoNode
                        .AuthorisationTime = .EntryTime
                        .CurrencyCode = gAcCurrency(mCustomerAc)
                        If .IsValid Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                                ' Each posted leg overwrites vScrollId and appends a notice built
                                ' from the account, the amount and TrnAuto.
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & objDaily.ErrorStr
                                Return False
                            End If
                        End If
                        'Debit Entry
                        .TrnProcessType = TransProcessEnum.TDForFIFO
                        .AcNo = ChargeVoucher
                        .BranchCode = BranchCode
                        .TrnDate = FetchWorkingDate(BranchCode)
                        .TrnType = TransactionTypeEnum.Transfer
                        .CrDr = TransactionNatureEnum.Debit
                        .Particulars = "Bank Guarantee Additional Chg For Ac No " & AcNo.ToString & " | " & "Guarantee Sr. No " & GuaranteeNo.ToString
                        .SystemGenerated = 1
                        .OperatorID = EntryOpr
                        .Supervisor = Supervisor
                        .Amount = AdditionalChargesAmt
                        .EntryNode = EntryNode
                        .EntryTime = DateTime.Now
                        .AuthorisationNode = AuthoNode
                        .AuthorisationTime = .EntryTime
                        .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                        .VoucherType = VoucherTypesEnum.BankGuarantee
                        .CurrencyCode = gAcCurrency(mCustomerAc)
                        If .IsValid Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & objDaily.ErrorStr
                                Return False
                            End If
                        End If
                    End With
                End If

                ' The customer account is passed to the data-layer PassRecord. Only if that
                ' succeeds are the new margin and margin amount written onto the guarantee, and
                ' that update's result is what the method returns.
                If objGuaraneeIssue.PassRecord(pAcno, pGuaranteeNo, pSupervisor, pSupervisorDate, mCustomerAc, pAuthoNode) = True Then
                    PassRecord = objGuaraneeIssue.UpdateGuaranteeMargin(AcNo, GuaranteeNo, NewMargin, NewMarAmount)
                End If
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "PassRecord", g_modName)
        Finally

            objAccounts = Nothing
            objDaily = Nothing
            objGuaraneeIssue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills objDaily as an authorised, system-generated transfer of the margin-change voucher
    ''' type, validates it, and inserts it unless mOnlyValidate is True. Batch and scroll numbers
    ''' are shared through the ByRef arguments: a positive value passed in is set on the voucher,
    ''' and a 0 is replaced by the number of the posted transaction.
    ''' </summary>
    Private Function VoucherGeneration(ByRef objDaily As bDailyTransactions, ByVal pBranchId As Integer, ByVal mAcNo As Double, ByVal mAcType As Integer, ByVal mLedger As Integer, _
    ByVal mCurrencyCode As String, ByVal mAmout As Double, ByVal mCrDrType As TransactionNatureEnum, ByVal mParticulars As String, _
    ByVal mOperatorId As Integer, ByVal mEntryNode As Integer, ByRef mErrorStr As String, _
    ByRef mTDBatchNumber As Integer, ByRef mScrollID As Integer, ByVal mOnlyValidate As Boolean, ByVal mAuthoNode As Integer) As Boolean
        Try
            With objDaily
                .InitTrn()
                .AcNo = mAcNo
                .Amount = mAmout
                .BranchCode = pBranchId
                .CrDr = mCrDrType
                .AcType = mAcType
                .TrnType = TransactionTypeEnum.Transfer
                .Particulars = mParticulars
                .EntryNode = mEntryNode
                .Authorised = AuthorisedEnum.Authorised
                .OperatorID = mOperatorId
                ' The supervisor comes from the class property, not from a parameter.
                .Supervisor = Supervisor
                .AuthorisationNode = mAuthoNode
                .AuthorisationTime = Now
                .CurrencyCode = mCurrencyCode
                .LedgerNumber = mLedger
                .VoucherNumber = 1
                .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                .VoucherType = VoucherTypesEnum.BankGuaranteeMarginChange
                .TrnProcessType = TransProcessEnum.TDForFIFO
                .DepositNumber = 0
                .SystemGenerated = 1
                If mTDBatchNumber > 0 Then
                    .TDBatchNumber = mTDBatchNumber
                End If
                If mScrollID > 0 Then
                    .ScrollID = mScrollID
                End If
                ' On failure the voucher's message is appended to mErrorStr, and the caller's
                ' objDaily is set to Nothing through ByRef.
                If .IsValid = False Then
                    mErrorStr = mErrorStr & .ErrorStr
                    objDaily = Nothing
                    Return False
                End If
                If mOnlyValidate = False Then
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    ' vScrollId and the shared numbers are read from the object after the insert.
                    vScrollId = .ScrollID
                    ' Example: a first leg called with 0 and 0 that posts as batch 7, scroll 31
                    ' hands back 7 and 31. The second leg passes them in, so they are set on it.
                    If mTDBatchNumber = 0 Then
                        mTDBatchNumber = .TDBatchNumber
                    End If
                    If mScrollID = 0 Then
                        mScrollID = .ScrollID
                    End If
                End If
            End With
            Return True
        Catch exc As Exception
            Throw LANVOVEXError(exc, "VoucherGeneration", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Hands the rejection to RejectGuaranteeMargin in the data layer and returns its result. No
    ''' record is loaded and no vouchers are posted here.
    ''' </summary>
    Public Function RejectRecord(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer, ByVal pSupvervisorDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Try
            Dim objGuaraneeIssue As New dGuaranteeMarginChange
            RejectRecord = objGuaraneeIssue.RejectGuaranteeMargin(pAcno, pGuaranteeNo, pSupervisor, pSupvervisorDate, pAuthoNode)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "RejectRecord", g_modName)
        End Try
    End Function
End Class
