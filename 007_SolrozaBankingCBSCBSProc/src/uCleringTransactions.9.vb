' Posts the ledger entries that reverse clearing items when cheques are returned, and lets a
' supervisor pass or reject a batch of transactions. The per-party methods build a
' uDailyTransactions entry for each credit. When CreditMultiIndicator is 1 they loop over the
' multiple-credit collection; when it is 0 they post one entry from the class fields. The GL and
' P&L methods post single total entries. All methods share class state (BranchCode, ClgType,
' operator and scroll fields, strEventMsg), report postings through PostCreditEvent, and rethrow
' any exception through LANVOVEXError under their own name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class uCleringTransactions
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Debits the party for the returned cheque amount, one entry per credit. When
    ''' CreditMultiIndicator is 1, credit rows are loaded for BranchCode, Auto_Renamed and TrnDate,
    ''' and the loop runs once per row, so 3 rows post 3 entries; otherwise the loop runs once. Each
    ''' entry carries clearing details marked as a return. The same objTran is reused across passes,
    ''' so a field set in one pass, such as DepositNumber, stays set in later passes.
    ''' </summary>
    Function DailyInsForPartyDrClgAmt_Return(ByVal pBankNature As Short) As Boolean
        Dim objTran As New uDailyTransactions

        Dim dtTmp As DataTable
        Dim ActualChrg As Double
        Dim TaxableAmount As Decimal
        Dim ServiceTaxVouchInfo As String = ""
        Dim GlobalstrError As String = ""

        Try
            DailyInsForPartyDrClgAmt_Return = True

            ' Defaults to 1 so the single-credit path still makes one pass. If the loaded
            ' collection is empty, the count becomes 0, nothing is posted, and the function still
            ' returns True.
            Dim MultipleCrCount As Integer = 1
            Dim m As Integer = 1

            'Nov 01 2004
            If CreditMultiIndicator = 1 Then
                ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
                With ObjTrnClgMultipleCrColl
                    .GetRecords(BranchCode, Auto_Renamed, TrnDate)
                    MultipleCrCount = .Count
                End With
            End If

            For m = 1 To MultipleCrCount
                ' Only guards against Nothing; the object created above is kept, so each later
                ' pass overwrites fields of the same entry object before inserting it.
                If objTran Is Nothing Then objTran = New uDailyTransactions
                If objTran.ClearingDetails Is Nothing Then objTran.ClearingDetails = New bTrnClgDetails

                With objTran
                    .BranchCode = BranchCode

                    ' In the multiple-credit case each pass takes the account and amount of row m
                    ' instead of the class-level AcNo and Amount.
                    If CreditMultiIndicator = 0 Then
                        .AcNo = AcNo
                        .Amount = Amount
                    ElseIf CreditMultiIndicator = 1 Then
                        '13 Oct 2005
                        .AcNo = ObjTrnClgMultipleCrColl.Item(m).CreditAcno
                        .Amount = ObjTrnClgMultipleCrColl.Item(m).Amount

                    End If


                    ' Starts from the class VoucherType and overrides it: CRTransfer becomes 40,
                    ' TransferChallan becomes CreditReceiptVoucher with DepositNumber 1, and 71,
                    ' 51, 1088 or 1089 become 1; any other type passes through. Every test reads
                    ' the class VoucherType, not the value already written to the entry, so the
                    ' checks cannot chain.
                    .VoucherType = VoucherType

                    If VoucherType = VoucherTypesEnum.CRTransfer Then
                        .VoucherType = 40 '03-Sep-2002
                    ElseIf VoucherType = VoucherTypesEnum.TransferChallan Then
                        .VoucherType = VoucherTypesEnum.CreditReceiptVoucher
                        .DepositNumber = 1
                    End If
                    If VoucherType = 71 Or VoucherType = 51 Then
                        .VoucherType = 1 'VoucherTypesEnum.DebitVoucher
                    End If
                    '08 Aug 2005

                    If VoucherType = 1088 Then
                        .VoucherType = 1
                    End If
                    If VoucherType = 1089 Then
                        .VoucherType = 1
                    End If

                    .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                    .TrnType = 25

                    .CrDr = 5

                    .ChequeDate = ChequeDate
                    .ChequeNumber = ChequeNumber

                    ' The return operator fills both operator and supervisor; EntryTime comes from
                    ' the class while AuthorisationTime is stamped with the current time.
                    .Operator_Renamed = mvarReturnOperator
                    .Supervisor = mvarReturnOperator
                    .EntryNode = EntryNode
                    .EntryTime = EntryTime
                    .AuthorisationTime = Now
                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0286"), GetClearingTypeDescr(ClgType))

                    ' Only individual banks look up slip-booking records. When the first row has
                    ' non-empty StmtParticulars it is put in front of the standard text, so "ABC"
                    ' gives "ABC; " followed by the Msg0286 text. Appending an empty string before
                    ' the comparison makes a null column count as empty. Only row 0 is read even
                    ' if more rows come back.
                    If pBankNature = BankNatureEnum.IndividualBank Then
                        If objTrans Is Nothing Then objTrans = New dClearingTransactions
                        dtTmp = objTrans.GetSlipBookingRecordsForClgAuto(Auto_Renamed, BranchCode, TrnDate)
                        If Not dtTmp Is Nothing Then
                            If Not dtTmp.Rows.Count <= 0 Then
                                If dtTmp.Rows(0).Item("StmtParticulars") & "" <> "" Then
                                    .Particulars = dtTmp.Rows(0).Item("StmtParticulars") & "; " & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0286"), GetClearingTypeDescr(ClgType))
                                End If
                            End If
                        End If
                    End If

                    .SystemGenerated = 1

                    .DenominationFlag = 1
                    .ScrollID = ScrollID


                    .TrnProcessType = TransProcessEnum.ClearingTransaction
                    ' Clearing details take the entry's account, so in the multiple-credit case
                    ' they point at row m's credit account rather than the class AcNo.
                    .ClearingDetails.Acno = .AcNo
                    .ClearingDetails.BranchCode = BranchCode

                    .ClearingDetails.BankCode = BankCode
                    .ClearingDetails.Branch = ClgBranch
                    .ClearingDetails.ClearingType = ClgType
                    .ClearingDetails.CreditMultiIndicator = CreditMultiIndicator

                    '03 Dec 2004
                    .ClearingDetails.ReturnIndicator = 1

                    .ClearingDetails.CreditDate = WorkingDate

                    ' A single credit copies the class ReturnCharges as is; multiple credits
                    ' recompute the charge for each row from its account and amount with
                    ' GetReturnCharges and the return patterns.
                    If CreditMultiIndicator = 0 Then
                        .ClearingDetails.ReturnCharges = ReturnCharges
                    ElseIf CreditMultiIndicator = 1 Then
                        '13 Oct 2005
                        .ClearingDetails.ReturnCharges = GetReturnCharges(ObjTrnClgMultipleCrColl.Item(m).CreditAcno, BranchCode, ObjTrnClgMultipleCrColl.Item(m).Amount, ActualChrg, ReturnPattern, ReturnSubPattern, TaxableAmount, ServiceTaxVouchInfo, GlobalstrError)
                    End If

                    ' The empty Then branch means only failure acts: the function returns False
                    ' and leaves the loop. Entries inserted in earlier passes are not undone here.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    Else
                        DailyInsForPartyDrClgAmt_Return = False
                        Exit For
                    End If

                    ' Raised only after a successful insert, so there is one message per posted
                    ' entry.
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0287"), .AcNo, .Amount, ClgType)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End With

            Next m

            objTran = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForPartyDrClgAmt_Return", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts return charges against each party and, when dChargesAc is positive, a second entry on
    ''' that charges account. For a single credit the amount is PostReturnCharges or ReturnCharges,
    ''' chosen by mIsForPostage. For multiple credits it is computed per row by GetReturnPostage or
    ''' GetReturnCharges. retAuto gets the Auto_Renamed of the last charges-account entry written
    ''' and keeps its incoming value when no such entry is made.
    ''' </summary>
    Function DailyInsForPartyDrChgAmt_Return(ByVal dChargesAc As Double, Optional ByVal mIsForPostage As Boolean = False, Optional ByRef retAuto As Integer = 0) As Boolean

        Dim currentBankCharges As Decimal
        Dim DwsChargesAcno As Double
        Dim AuthuDate As Object
        Dim dOldTaxAmt As Double, tblAuto As Integer
        Dim MultipleCrCount As Integer = 1
        Dim m As Integer = 1
        Dim objTran As New uDailyTransactions
        Dim TaxableAmount As Decimal
        Dim TaxVouchInfo As String = ""
        Dim GlobalstrError As String = ""

        Try

            DailyInsForPartyDrChgAmt_Return = True
            DwsChargesAcno = dChargesAc
            ' Fetched once for the branch and used only as the date handed to the service tax log.
            AuthuDate = FetchWorkingDate(mvarBranchCode)

            'Nov 01 2004
            If CreditMultiIndicator = 1 Then
                ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
                With ObjTrnClgMultipleCrColl
                    .GetRecords(BranchCode, Auto_Renamed, TrnDate)
                    MultipleCrCount = .Count
                End With
            End If

            For m = 1 To MultipleCrCount

                ' Unlike the cheque-amount method, a fresh entry object is made on every pass, so
                ' no field carries over between credits.
                objTran = New uDailyTransactions
                With objTran
                    .BranchCode = BranchCode
                    If CreditMultiIndicator = 0 Then
                        .AcNo = AcNo
                        If mIsForPostage Then
                            .Amount = PostReturnCharges
                        Else
                            .Amount = ReturnCharges
                        End If
                        ' This is the class-level cheque amount, not the charge. It is what the
                        ' service tax log later receives; in the multiple-credit branch the row's
                        ' cheque amount plays that role.
                        currentBankCharges = Amount
                    ElseIf CreditMultiIndicator = 1 Then
                        '13 Oct 2005
                        ServiceTaxVouchInfo = ""
                        .AcNo = ObjTrnClgMultipleCrColl.Item(m).CreditAcno
                        If mIsForPostage Then
                            .Amount = GetReturnPostage(ObjTrnClgMultipleCrColl.Item(m).CreditAcno, BranchCode, ObjTrnClgMultipleCrColl.Item(m).Amount, DwsChargesAcno, PostageReturnPattern, PostageReturnSubPattern, TaxableAmount, TaxVouchInfo, GlobalstrError)
                        Else
                            .Amount = GetReturnCharges(ObjTrnClgMultipleCrColl.Item(m).CreditAcno, BranchCode, ObjTrnClgMultipleCrColl.Item(m).Amount, DwsChargesAcno, ReturnPattern, ReturnSubPattern, TaxableAmount, TaxVouchInfo, GlobalstrError)
                        End If
                        ' Whatever GlobalstrError holds after the charge calculation becomes the
                        ' trigger for the service tax log: any non-empty text leads to
                        ' ApplyServiceTaxLog after the postings.
                        ServiceTaxVouchInfo = GlobalstrError
                        currentBankCharges = ObjTrnClgMultipleCrColl.Item(m).Amount
                    End If
                    .ActualCharge = .Amount '22-Oct-2002
                    ' A non-zero dLCPAcno receives the charge instead of the party, but dOldTaxAmt
                    ' still keeps the party account number. That number later fills the Msg0290
                    ' particulars and the service tax log. Example: party 1001 with dLCPAcno 2002
                    ' posts to 2002 while 1001 is recorded.
                    If dLCPAcno <> 0 Then
                        dOldTaxAmt = .AcNo
                        .AcNo = dLCPAcno
                    Else
                        dOldTaxAmt = .AcNo
                    End If

                    .VoucherType = VoucherType

                    ' Same override as in the cheque-amount method: 71, 51, 1088 and 1089 become
                    ' 1. CRTransfer and TransferChallan are not remapped here.
                    If VoucherType = 71 Or VoucherType = 51 Then
                        .VoucherType = 1 'VoucherTypesEnum.DebitVoucher
                    End If

                    '08 Aug 2005
                    If VoucherType = 1088 Then
                        .VoucherType = 1 'VoucherTypesEnum.DebitVoucher

                    End If
                    If VoucherType = 1089 Then
                        .VoucherType = 1 'VoucherTypesEnum.DebitVoucher
                    End If

                    .VoucherTakenFrom = ModuleTypesEnum.ClearingModule

                    .TrnType = 15
                    .CrDr = 6

                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0288"), GetClearingTypeDescr(ClgType))

                    .Operator_Renamed = mvarReturnOperator
                    .Supervisor = mvarReturnOperator
                    .EntryNode = EntryNode
                    .EntryTime = Now

                    .ScrollID = dblTrfBatchNo
                    .AuthorisationNode = EntryNode
                    .AuthorisationTime = Now

                    .DenominationFlag = 1
                    .TrnProcessType = TransProcessEnum.GeneralTransaction
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then ' 05-Sep-2002
                    Else
                        DailyInsForPartyDrChgAmt_Return = False
                        Exit For
                    End If
                    ' Saves the first entry's Auto_Renamed before the object is reused for the
                    ' second insert; the service tax log is tied to this first entry.
                    tblAuto = .Auto_Renamed
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0289"), .AcNo, .Amount, .Auto_Renamed)
                    RaiseEvent PostCreditEvent(strEventMsg)
                    ' The second entry reuses the same object and changes only the fields set
                    ' below. The charges account therefore gets the same Amount, ScrollID and
                    ' operator as the party entry.
                    If DwsChargesAcno > 0 Then
                        .AcNo = DwsChargesAcno
                        .CrDr = 3
                        .VoucherType = VoucherTypesEnum.DebitVoucher
                        .EntryTime = Now
                        .AuthorisationTime = Now

                        .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0290"), dOldTaxAmt, GetClearingTypeDescr(ClgType))

                        .ValueDate = System.DBNull.Value
                        .SystemGenerated = 1
                        .TrnProcessType = TransProcessEnum.GeneralTransaction

                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then ' 05 Oct 2003
                        Else
                            DailyInsForPartyDrChgAmt_Return = False
                            Exit For

                        End If
                        retAuto = .Auto_Renamed
                    End If
                    ' Raised whether or not the second entry was written. Auto_Renamed is that of
                    ' the charges-account entry if one was inserted, and of the party entry
                    ' otherwise.
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0291"), .Amount, .Auto_Renamed)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End With


                ' Runs after the With block, once per credit, and only when the charge calculation
                ' left text in ServiceTaxVouchInfo.
                If ServiceTaxVouchInfo <> "" Then
                    ApplyServiceTaxLog(DataUpdateEnum.Insert, mvarBranchCode, dOldTaxAmt, currentBankCharges, tblAuto, AuthuDate, EntryNode, Operator_Renamed)
                End If
            Next m

            objTran = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForPartyDrChgAmt_Return", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the total returned clearing amount to a GL account chosen from the branch's city. The
    ''' city's OutwardClgReturnGLAc is used when positive; otherwise ClearingGLAc if this branch is
    ''' the city's nodal branch, else HOClearingGLAc. If the account record is not found or is not a
    ''' GL account, only an event is raised and the method still returns True. A positive
    ''' lngOperatorId replaces the class operator.
    ''' </summary>
    Function DailyInsForGLCrTotalClgAmt_Return(ByVal crTotalRtnClgAmt As Decimal, Optional ByVal lngOperatorId As Long = 0) As Boolean
        Dim objTran As New uDailyTransactions
        Dim objAcc As New bAccounts()
        Dim objBranch As New bBranchMaster()
        Dim objCities As New bCities()

        Try

            DailyInsForGLCrTotalClgAmt_Return = True

            objAcc = New bAccounts()
            objTran = New uDailyTransactions()
            objTran.ClearingDetails = New bTrnClgDetails()
            objBranch = New bBranchMaster()
            objCities = New bCities()

            Dim ObrCity As Short
            Dim OGLACcity As Double
            If objBranch.GetRecord(BranchCode) Then 'Check Branch whether exists or not
                ObrCity = objBranch.CityCode
            End If

            ' If the branch record or its city is not found, OGLACcity stays 0 and that 0 is what
            ' the account lookup below receives. Example: a city with OutwardClgReturnGLAc 0 and
            ' NodalBranchCode equal to BranchCode selects ClearingGLAc.
            If ObrCity > 0 Then
                If objCities.GetRecord(ObrCity) Then
                    If objCities.OutwardClgReturnGLAc > 0 Then
                        OGLACcity = objCities.OutwardClgReturnGLAc
                    Else
                        If objCities.NodalBranchCode = BranchCode Then
                            OGLACcity = objCities.ClearingGLAc
                        Else
                            OGLACcity = objCities.HOClearingGLAc
                        End If
                    End If
                End If
            End If

            If Not objAcc.GetRecord(OGLACcity, Nothing, 0, 0, True, True) Then
                ' Both rejection messages end in "|", like the failure message built in
                ' PassTrnGlobally.
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0292"), OGLACcity) & "|"
                RaiseEvent PostCreditEvent(strEventMsg)
            Else
                If objAcc.BaseType <> 1 Then ' Only G/L account is allowed
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0293"), OGLACcity) & "|"
                    RaiseEvent PostCreditEvent(strEventMsg)
                Else

                    With objTran
                        .BranchCode = BranchCode
                        ' TrnDate is the branch's current working date, and ValueDate is set to
                        ' the same value below.
                        .TrnDate = FetchWorkingDate(BranchCode)
                        .AcNo = OGLACcity
                        .Amount = crTotalRtnClgAmt
                        .VoucherType = VoucherTypesEnum.DebitVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                        .TrnType = TransactionTypeEnum.CASH
                        .CrDr = 2

                        .Particulars = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0294")
                        If lngOperatorId > 0 Then
                            .Operator_Renamed = lngOperatorId
                        Else
                            .Operator_Renamed = Operator_Renamed
                        End If
                        .Supervisor = Supervisor
                        .EntryNode = EntryNode
                        .EntryTime = EntryTime
                        .ScrollID = ScrollID
                        .AuthorisationNode = EntryNode
                        .AuthorisationTime = Now
                        .SystemGenerated = 1
                        .DenominationFlag = BooleanDataEnum.BooleanTrue
                        .TrnProcessType = TransProcessEnum.GeneralTransaction
                        ' The entry is posted to the GL account, but its clearing details record
                        ' the class AcNo, linking the total back to the party side.
                        .ClearingDetails.Acno = AcNo
                        .ClearingDetails.BranchCode = BranchCode
                        .ClearingDetails.ClearingType = ClgType
                        .ValueDate = .TrnDate
                        ' On failure, Exit Function leaves before the event and before the object
                        ' references are cleared.
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        Else
                            DailyInsForGLCrTotalClgAmt_Return = False
                            Exit Function
                        End If
                        strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0295"), .AcNo, .Amount, .Auto_Renamed)
                        RaiseEvent PostCreditEvent(strEventMsg)

                    End With
                End If
            End If
            objTran = Nothing
            objAcc = Nothing
            objBranch = Nothing
            objCities = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForGLCrTotalClgAmt_Return", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the total return charges as one entry on vPLChargesAc. Like the per-party charges
    ''' method, it uses dblTrfBatchNo as the scroll, and it writes fixed literal particulars instead
    ''' of a resource message.
    ''' </summary>
    Function DailyInsForPLCrTotalChgAmt_Return(ByVal crTotalRtnChgAmt As Object, ByVal vPLChargesAc As Double) As Boolean
        Dim objTran As New uDailyTransactions
        Try
            DailyInsForPLCrTotalChgAmt_Return = True

            objTran = New uDailyTransactions()
            With objTran
                .BranchCode = BranchCode
                .AcNo = vPLChargesAc
                ' crTotalRtnChgAmt is an Object converted on assignment under Option Strict Off. A
                ' value that cannot convert to a number throws and is rethrown through LANVOVEXError.
                .Amount = crTotalRtnChgAmt
                .VoucherType = VoucherTypesEnum.DebitVoucher
                .VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                .TrnType = 15
                .CrDr = 3

                .Particulars = "Clearing Cheque Return Charges"
                .Operator_Renamed = Operator_Renamed
                .Supervisor = Supervisor
                .EntryNode = EntryNode
                .EntryTime = EntryTime
                .AuthorisationNode = EntryNode
                .AuthorisationTime = Now
                .ScrollID = dblTrfBatchNo
                .SystemGenerated = 1
                .DenominationFlag = BooleanDataEnum.BooleanTrue
                .TrnProcessType = TransProcessEnum.GeneralTransaction

                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                Else
                    DailyInsForPLCrTotalChgAmt_Return = False
                    Exit Function
                End If
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0296"), .AcNo, .Amount, .Auto_Renamed)
                RaiseEvent PostCreditEvent(strEventMsg)
            End With
            objTran = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForPLCrTotalChgAmt_Return", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the rows already marked for return for the branch, clearing date, type, bank and
    ''' branch, or Nothing when there are none. Callers must test for Nothing rather than for an
    ''' empty table.
    ''' </summary>
    Public Function GetAlreadyReturnMarkedList(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal lgClgBranch As Integer) As DataTable
        Dim objClearingTran As New dClearingTransactions
        Dim reDataTable As New DataTable

        Try
            objClearingTran = New dClearingTransactions
            reDataTable = objClearingTran.GetAlreadyReturnMarkedList(iBranchId, vrClgDate, iClgTp, lgClgBank, lgClgBranch)
            If Not reDataTable.Rows.Count = 0 Then
                GetAlreadyReturnMarkedList = (reDataTable)
            Else
                GetAlreadyReturnMarkedList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlreadyReturnMarkedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves one record per cheque in ObjMultipleChq by copying each item into this object's own
    ''' fields with setValuesToOwnObject and then saving this object. Afterwards the class fields
    ''' hold the last processed cheque's values. ObjMultipleChq is set to Nothing whether the loop
    ''' finished or stopped at a failure, so the collection must be rebuilt before another call.
    ''' </summary>
    Function InsertUpdateForMultipleCheques(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Count As Short
        Try
            InsertUpdateForMultipleCheques = True

            With ObjMultipleChq
                For Count = 1 To .Count
                    setValuesToOwnObject(.Item(Count))

                    If InsertUpdateRecord(UpdateMode) Then
                    Else
                        InsertUpdateForMultipleCheques = False
                        Exit For
                    End If

                    ' Uses this object's Auto_Renamed as it stands right after the save.
                    RaiseEvent PostCreditEvent(String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0296"), Auto_Renamed))
                Next Count
            End With
            ObjMultipleChq = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateForMultipleCheques", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes or rejects each transaction in vTransList, a "|"-separated list of items written as
    ''' auto^branch^date. For example, "101^5^d1|102^7^d2" handles transaction 101 of branch 5, then
    ''' 102 of branch 7. Each item is reported through PostCreditEvent as passed, rejected or
    ''' failed.
    ''' </summary>
    Function PassTrnGlobally(ByVal OptionForAutho As EnumClass.TransactionPassRejectEnum, ByVal vTransList As Object) As Boolean

        Dim reBool As Boolean
        Dim i As Integer, UserID As Integer, AuthorizationNode As Integer, TransAuto As Integer, TrnBranchCode As Integer
        Dim tmpArr As Object, arrTrans As Object, vrTrfDate As Object

        Try
            ' Captured once and restored before every item, so each PassTrn or RejectTrn call
            ' starts from the caller's supervisor and node, whatever an earlier item left there.
            ' blnSamePassingUsr is reset to 0 before each item as well.
            UserID = mvarSupervisor
            AuthorizationNode = mvarAuthorisationNode

            tmpArr = Split(vTransList, "|")
            ' Set only here. If OptionForAutho is neither Pass nor Reject, reBool stays False and
            ' every item is reported as failed.
            reBool = False
            PassTrnGlobally = True
            For i = 0 To UBound(tmpArr)
                arrTrans = Split(tmpArr(i), "^")
                ' Each field is converted on assignment under Option Strict Off. An empty or short
                ' item throws, which abandons the rest of the list through LANVOVEXError.
                TransAuto = arrTrans(0)
                TrnBranchCode = arrTrans(1)
                vrTrfDate = arrTrans(2)

                mvarSupervisor = UserID
                mvarAuthorisationNode = AuthorizationNode
                blnSamePassingUsr = 0

                If OptionForAutho = TransactionPassRejectEnum.Pass Then
                    reBool = PassTrn(TransAuto, TrnBranchCode, vrTrfDate, True)
                ElseIf OptionForAutho = TransactionPassRejectEnum.Reject Then
                    reBool = RejectTrn(TransAuto, TrnBranchCode, vrTrfDate)
                End If

                ' A failure is reported, and processing moves on to the next item. The function
                ' returns False once the loop finishes if any item failed.
                If reBool = False Then
                    PassTrnGlobally = False
                    ' The failure message starts with whatever ErrorStr holds at that point.
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0297"), TrnBranchCode) & "|"
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If

                If OptionForAutho = TransactionPassRejectEnum.Reject And reBool = True Then
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0298"), TrnBranchCode)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If

                If reBool = True And OptionForAutho = TransactionPassRejectEnum.Pass Then
                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0299"), TrnBranchCode)
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            Next i
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrnGlobally", g_modName)
        End Try
    End Function

End Class
