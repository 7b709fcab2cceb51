' Handles outward clearing cheques for a branch: it turns a fixed-width file payload into valid
' and invalid row lists, inserts the validated rows as authorised clearing records, and lists,
' re-types and prices cheques. The class's record properties (AcNo, Amount, ClgType and so on) act
' as one shared current record. Each method loads them for a row before calling IsValid, GetRecord
' or InsertUpdateRecord. The voucher string that ProcessingClgThroughFileData returns uses the
' exact field order that MarkEntriesThroughFileData splits back apart, so the first must run
' before the second. Errors are rethrown through LANVOVEXError tagged with the method name and
' g_modName.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumDeclarations
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions

Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    'to Post Credit the Cleared Cheque
    '-----------------------------------

    'to Process Clearing Cheque Through File
    '----------------------------------------

    Public Function ProcessingClgThroughFileData(ByVal sToProcessData As String, ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByVal intCityCode As Short, ByVal lgEntryNode As Integer, ByVal iSpr As Integer, ByRef strRtnValidTrns As String, ByRef strRtnInValidTrns As String, ByRef strRtnValidVchrData As String) As Boolean
        ' Parses rows separated by "|", each a fixed-width record, validates each row through the
        ' shared record state, and sorts it into valid or invalid output strings; nothing is
        ' written to storage here.
        Dim sData As String
        Dim lgIndex As Integer
        Dim bInvalid As Boolean 'local var to store validation result of the operation
        Dim strRtnValidTransactions As String = ""
        Dim strRtnInValidTransactions As String = ""
        Dim strRtnValidVoucherData As String = ""
        Dim strAllTransactions As String
        Dim objArray As Object
        Dim dtWorkingDate As Object
        Try
            sData = sToProcessData
            objArray = Split(sData, "|") 'spliting rows

            ' One working date is fetched before the loop and applied to every row, so all rows
            ' from one call carry the same transaction date.
            dtWorkingDate = FetchWorkingDate(lgBranchId)

            For lgIndex = 0 To UBound(objArray)
                ' Columns 1-13 hold the account number; Val reads leading digits, so
                ' "0001234567890" becomes 1234567890 and a non-numeric start gives 0.
                AcNo = Val(Mid(CStr(objArray(lgIndex)), 1, 13))
                BranchCode = lgBranchId
                TrnDate = dtWorkingDate
                CrDr = TransactionNatureEnum.Credit
                ClgType = intClgTp
                Particulars = "O/w Clg Through File"
                TrnType = TransactionTypeEnum.OutwardClearing
                VoucherType = VoucherTypesEnum.ContraVoucher
                VoucherTakenFrom = ModuleTypesEnum.OutwardClearing

                ' Columns 14-21 hold the cheque date as eight characters; when IsDate accepts
                ' them, hyphens are inserted after characters 2 and 4 to give a 2-2-4 layout,
                ' otherwise the raw text is kept.
                ChequeDate = Mid(CStr(objArray(lgIndex)), 14, 8)
                If IsDate(ChequeDate) Then
                    ChequeDate = Mid(ChequeDate, 1, 2) + "-" + Mid(ChequeDate, 3, 2) + "-" + Mid(ChequeDate, 5, 4)
                End If
                ' Remaining fixed columns: 22-35 amount (14 chars), 36-42 cheque number (7), 43-46
                ' bank code, 47-50 clearing branch, 51-100 drawer name; they are read before the
                ' number so the order here differs from the file order.
                ChequeNumber = Mid(CStr(objArray(lgIndex)), 36, 7)
                Amount = Mid(CStr(objArray(lgIndex)), 22, 14)
                BankCode = Mid(CStr(objArray(lgIndex)), 43, 4)
                ClgBranch = Mid(CStr(objArray(lgIndex)), 47, 4)
                drawername = Mid(CStr(objArray(lgIndex)), 51, 50)


                EntryNode = lgEntryNode
                Operator_Renamed = iSpr
                ' IsValid checks the properties set above; a True result sends the row to the
                ' valid lists.
                bInvalid = IsValid((Nothing))
                ' Display row order:
                ' AcNo^AccountName^ChequeDate^Amount^ChequeNumber^BankCode^BankName^ClgBranch^ClgBranchName^drawername;
                ' the name fields are read from the class state as it stands after IsValid.
                strAllTransactions = AcNo & "^" & AccountName & "^" & ChequeDate & "^" & Amount & "^" & ChequeNumber & "^" & BankCode & "^" & BankName & "^" & ClgBranch & "^" & ClgBranchName & "^" & drawername
                If bInvalid Then
                    strRtnValidTransactions = strRtnValidTransactions & strAllTransactions & "|"
                    ' The voucher row drops the name fields, leaving seven fields in the order
                    ' MarkEntriesThroughFileData indexes as 0 to 6.
                    strAllTransactions = AcNo & "^" & ChequeDate & "^" & Amount & "^" & ChequeNumber & "^" & BankCode & "^" & ClgBranch & "^" & drawername
                    strRtnValidVoucherData = strRtnValidVoucherData & strAllTransactions & "|"
                Else
                    strRtnInValidTransactions = strRtnInValidTransactions & strAllTransactions & "|"
                End If

            Next

            ' The ByRef outputs are assigned only after every row is processed, so an exception
            ' leaves the caller's strings untouched.
            ProcessingClgThroughFileData = True
            strRtnValidTrns = strRtnValidTransactions
            strRtnInValidTrns = strRtnInValidTransactions
            strRtnValidVchrData = strRtnValidVoucherData

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessingClgThroughFileData", g_modName)
        End Try


    End Function

    'to Mark Entries from the File Validate Data
    '-----------------------------------------------------

    Public Function MarkEntriesThroughFileData(ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByVal iSpr As Integer, ByVal lgEntryNode As Integer, ByVal sValidData As String) As Boolean
        ' Inserts one authorised outward clearing record per voucher row produced by
        ' ProcessingClgThroughFileData.
        Dim lgIndex As Integer
        Dim dtWorkingDate As Object
        Try

            dtWorkingDate = FetchWorkingDate(lgBranchId)
            MarkEntriesThroughFileData = False

            Dim objArray As Object
            Dim objArray1 As Object
            objArray = Split(sValidData, "|")

            For lgIndex = 0 To UBound(objArray)
                ' Field positions: 0 account, 1 cheque date, 2 amount, 3 cheque number, 4 bank
                ' code, 5 clearing branch, 6 drawer name.
                objArray1 = Split(objArray(lgIndex), "^")
                AcNo = Val(objArray1(0))
                BranchCode = lgBranchId
                TrnDate = dtWorkingDate
                ClgType = intClgTp
                CrDr = TransactionNatureEnum.Credit
                TrnType = TransactionTypeEnum.OutwardClearing
                Amount = objArray1(2)
                ChequeDate = objArray1(1)
                ChequeNumber = objArray1(3)
                BankCode = objArray1(4)
                ClgBranch = objArray1(5)
                drawername = objArray1(6)
                ' File entries are saved as ClearingVoucher from the OutwardClearingFile module,
                ' unlike the ContraVoucher used during validation.
                VoucherType = VoucherTypesEnum.ClearingVoucher
                VoucherTakenFrom = ModuleTypesEnum.OutwardClearingFile
                ' The same operator is recorded as both entry operator and supervisor, and the
                ' entry node as the authorisation node, so each row is stored already authorised.
                Operator_Renamed = iSpr
                Supervisor = iSpr
                EntryNode = lgEntryNode
                AuthorisationNode = lgEntryNode
                AuthorisationTime = Now()
                Authorised = BooleanEnum.Yes

                'Save the Record.
                If InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    ' The event is raised only for rows whose insert returned True; its message is
                    ' formatted with Auto_Renamed as the record stood after the insert.
                    RaiseEvent PostCreditEvent(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0307"), Auto_Renamed))
                End If
            Next

            ' True is returned once the loop completes, whatever the individual insert results;
            ' only an exception stops processing.
            MarkEntriesThroughFileData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkEntriesThroughFileData", g_modName)
        End Try


    End Function

    'to Get List Of Cleared Cheque which Meets Operators Criteria..
    '---------------------------------------------------------------

    Public Function GetListForSpecifiedCritierias(ByVal lgBranchCode As Integer, ByVal vFDate As Object, ByVal vTDate As Object, ByVal lgChqNo As Integer, ByVal crFAmount As Decimal, ByVal crTAmount As Decimal, ByVal iClgBk As Short, ByVal iClgBr As Short) As DataTable
        ' Fetches matching cleared cheques from the data layer and fills the clgdesc and StatDesc
        ' text columns in place.
        Dim objCln As New dClearingTransactions
        Dim dTRecords As New DataTable
        Dim dRow As DataRow

        Try
            objCln = New dClearingTransactions
            dTRecords = objCln.GetListForSpecifiedCritierias(lgBranchCode, vFDate, vTDate, lgChqNo, crFAmount, crTAmount, iClgBk, iClgBr)

            If dTRecords.Rows.Count <> 0 Then
                For Each dRow In dTRecords.Rows
                    ' Clearing type codes map to text; a code outside these six leaves clgdesc as
                    ' returned by the query.
                    If dRow.Item("ClgType") = EnumClearingTypes.Normal Then
                        dRow.Item("clgdesc") = "Normal"
                    ElseIf dRow.Item("ClgType") = EnumClearingTypes.Second Then
                        dRow.Item("clgdesc") = "Second"
                    ElseIf dRow.Item("ClgType") = EnumClearingTypes.HighValue Then
                        dRow.Item("clgdesc") = "High Value"
                    ElseIf dRow.Item("ClgType") = EnumClearingTypes.Instrument Then
                        dRow.Item("clgdesc") = "Instrument"
                    ElseIf dRow.Item("ClgType") = EnumClearingTypes.Special Then
                        dRow.Item("clgdesc") = "Special"
                    ElseIf dRow.Item("ClgType") = EnumClearingTypes.Returned Then
                        dRow.Item("clgdesc") = "Returned"
                    End If
                    ' ReturnIndicator 1 overrides the type text with "Returned" whatever the
                    ' clearing type was.
                    If dRow.Item("ReturnIndicator") = 1 Then
                        dRow.Item("clgdesc") = "Returned"
                    End If
                    ' Status 0, 2 and 3 map to Booked, Pending and Credited; any other status
                    ' leaves StatDesc unchanged.
                    If dRow.Item("Status") = 0 Then
                        dRow.Item("StatDesc") = "Booked"
                    ElseIf dRow.Item("Status") = 2 Then
                        dRow.Item("StatDesc") = "Pending"
                    ElseIf dRow.Item("Status") = 3 Then
                        dRow.Item("StatDesc") = "Credited"
                    End If
                Next
                Return dTRecords
            Else
                ' An empty result gives Nothing rather than an empty table, so callers must test
                ' for Nothing.
                Return Nothing
            End If

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetListForSpecifiedCritierias", g_modName)
        End Try
    End Function

    'to Get Cheque Return Charges & Postage
    '---------------------------------------

    Public Function GetReturnCharges(ByVal dblAcNo As Double, ByVal lgBranchCode As Integer, ByVal crAmount As Decimal, ByRef dblPLChgAcno As Double, ByVal pRetPattern As String, ByVal pRetSubPattern As String, ByRef pOutServiceTax As Decimal, ByRef pOutServiceTaxInfo As String, ByRef pOutServiceTaxVouchInfo As String) As Decimal 'to get Charges for Return Cheque
        ' Computes the return charge for the amount through bChargeCalc using the SBReturn
        ' operation code and the given pattern and sub-pattern.
        Dim objCurrency As New bChargeCalc
        Dim vWorkingDate As Object
        Dim pRetPostage As Decimal
        Try
            objCurrency = New bChargeCalc
            vWorkingDate = FetchWorkingDate(lgBranchCode)
            ' dblPLChgAcno and the three service tax values are passed by reference into the
            ' charge call, so whatever it writes reaches this method's caller.
            pRetPostage = objCurrency.GetRunTimeChgForPatternSubPattern(dblAcNo, GLTransactionOpCodeEnum.SBReturn, pRetPattern, pRetSubPattern, dblPLChgAcno, crAmount, crAmount, 0, False, False, 0, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, 0, False, 0, 0)
            GetReturnCharges = pRetPostage
            objCurrency = Nothing
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetReturnCharges", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Same call as GetReturnCharges except for the SBPostage operation code, so the value comes
    ''' from the postage charge setup.
    ''' </summary>
    Public Function GetReturnPostage(ByVal dblAcNo As Double, ByVal lgBranchCode As Integer, ByVal crAmount As Decimal, ByRef dblPLChgAcno As Double, ByVal pRetPattern As String, ByVal pRetSubPattern As String, ByRef pOutServiceTax As Decimal, ByRef pOutServiceTaxInfo As String, ByRef pOutServiceTaxVouchInfo As String) As Decimal 'to get Charges for Return Cheque
        Dim objCurrency As New bChargeCalc
        Dim vWorkingDate As Object
        Dim pRetPostage As Decimal

        Try
            objCurrency = New bChargeCalc
            vWorkingDate = FetchWorkingDate(lgBranchCode)
            pRetPostage = objCurrency.GetRunTimeChgForPatternSubPattern(dblAcNo, GLTransactionOpCodeEnum.SBPostage, pRetPattern, pRetSubPattern, dblPLChgAcno, crAmount, crAmount, 0, False, False, 0, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, 0, False, 0, 0)
            GetReturnPostage = pRetPostage
            objCurrency = Nothing
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetReturnPostage", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Passes the clearing date, type and city to the data layer and returns Nothing when no rows
    ''' come back.
    ''' </summary>
    Public Function GetClearingStatusListCityWise(ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable

        Dim objClg As New dClearingTransactions
        Dim dtRecordSet As New DataTable

        Try
            objClg = New dClearingTransactions
            dtRecordSet = objClg.GetClearingStatusListCityWise(vrClgDate, intClgTp, intCityCode)
            ' With Option Strict Off the row count converts to Boolean: any non-zero count is
            ' True.
            If dtRecordSet.Rows.Count Then
                Return dtRecordSet
            Else
                Return Nothing
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetClearingStatusListCityWise", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Branch-wise counterpart of the city-wise list; it has the same parameters and the same rule
    ''' of returning Nothing on no rows.
    ''' </summary>
    Public Function GetClearingStatusListBrWise(ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable

        Dim objClg As New dClearingTransactions
        Dim dtRecordSet As New DataTable

        Try
            objClg = New dClearingTransactions
            dtRecordSet = objClg.GetClearingStatusListBrWise(vrClgDate, intClgTp, intCityCode)
            If dtRecordSet.Rows.Count Then
                Return dtRecordSet
            Else
                Return Nothing
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetClearingStatusListBrWise", g_modName)
        End Try


    End Function

    'to Get List of Outward Clearing..
    '----------------------------------

    Public Function GetListToChangeClearingType(ByVal lgBranchCode As Integer, ByVal intClgType As Short, ByVal vrClgDate As Object, ByVal lgStRecNo As Integer, ByVal lgEndRecNo As Integer) As DataTable
        ' lgStRecNo and lgEndRecNo pass a record range to the data layer, so a caller can page
        ' through the day's outward clearing list.
        Dim objClg As New dClearingTransactions
        Dim dtRecordSet As New DataTable

        Try
            objClg = New dClearingTransactions
            dtRecordSet = objClg.GetListToChangeClearingType(lgBranchCode, intClgType, vrClgDate, lgStRecNo, lgEndRecNo)
            If dtRecordSet.Rows.Count Then
                Return dtRecordSet
            Else
                Return Nothing
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetListToChangeClearingType", g_modName)
        End Try


    End Function

    'to Mark the Change of Clearing Type by reading the Auto From GridView
    '--------------------------------------------------------------------------------
    Public Function MarkClearingTypeChange(ByVal lgBranchCode As Integer, ByVal intOldClgType As Short, ByVal intNewClgType As Short, ByVal vrClgDate As Object, ByVal strAutoNos As String) As Boolean
        ' Sets a new clearing type on each listed entry; rows are separated by "|" and the first
        ' "^" field of each row is the auto number.
        Dim lgIndex As Integer
        Dim strArray As Object
        Dim strAutoArray As Object
        Try
            ' An empty list returns False and leaves a user message in ErrorStr instead of raising
            ' an error.
            If CStr(strAutoNos) = "" Then
                MarkClearingTypeChange = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0308")
                Exit Function
            Else
                MarkClearingTypeChange = True
            End If

            strArray = Split(strAutoNos, "|") 'spliting rows

            For lgIndex = 0 To UBound(strArray)
                strAutoArray = Split(strArray(lgIndex), "^")
                ' GetRecord loads the entry into the shared record state, so only ClgType changes
                ' before the update writes it back; rows not found are skipped.
                If GetRecord(Val(strAutoArray(0)), vrClgDate, lgBranchCode, Nothing) Then
                    ClgType = intNewClgType
                    ' The result is overwritten on each update, so the last update decides it:
                    ' updates returning True, False, True give True.
                    MarkClearingTypeChange = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            Next

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "MarkClearingTypeChange", g_modName)
        End Try


    End Function


    'PRIVATE ROUTINES OF THE BUSINESS LAYER ARE BELOW THIS.....
    '************************************************************

    'to Mark Narration Remarks While Deleting,Authorising Entries
    '--------------------------------------------------------------------
    Private Function MarkNarrationRemarks(ByVal lgDlyAuto As Integer, ByVal lgDlyBr As Integer, ByVal vrTrnDate As Object, ByVal lgOpr As Integer, ByVal strRemarks As String)
        ' Inserts one memo row keyed by branch, daily auto number and transaction date, holding
        ' the operator and remarks text.
        Dim objMemo As New bTrnMemoDetails
        Try
            objMemo = New bTrnMemoDetails
            With objMemo
                .BranchCode = lgDlyBr
                .DailyAuto = lgDlyAuto
                .TrnDate = vrTrnDate
                .OperatorID = lgOpr
                .Remarks = strRemarks
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            objMemo = Nothing
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "MarkNarrationRemarks", g_modName)
        End Try

    End Function

    'to Update Amounts if Any in TrnLoan if Shadow Values exists with Account or Else Update Shadow Values
    '-----------------------------------------------------------------------------------------------------

    Private Function UpdateTrnLoanDetails(ByVal iClgPost As ClearingPostCreditEnum) As Boolean
        ' Records loan recovery amounts only when posting credit without clearing; for any other
        ' mode it returns True and changes nothing.
        Dim objTrnLoan As New bTrnLoanDetails
        Dim bOutput As Boolean

        Try
            UpdateTrnLoanDetails = True
            objTrnLoan = New bTrnLoanDetails
            If iClgPost = ClearingPostCreditEnum.PostCreditWithNoClearng Then
                With objTrnLoan
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    ' ValueDate and ValueAuto, not TrnDate, key the loan transaction row.
                    .TrnDate = ValueDate
                    .DailyAuto = ValueAuto
                    .RecPrinciple = LoanRecPrinciple
                    .RecCharges = LoanRecCharges
                    .RecInterest = LoanRecInterest
                    .RecPenal = LoanRecPenal
                    bOutput = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    'update Shadow values in Loan for TrnLoanRec....
                    bOutput = objTrans.UpdateShadowValuesInLoan(LoanDetailsRecType.ValueOf_ShadowLoan, AcNo, LoanRecPrinciple, LoanRecInterest, LoanRecCharges, LoanRecPenal)

                End With
                UpdateTrnLoanDetails = bOutput
            End If
            objTrnLoan = Nothing

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "UpdateTrnLoanDetails", g_modName)
        End Try
    End Function

    'to Delete Loan Details
    '-----------------------
    Private Function DeleteLoanDetails() As Boolean
        ' Returns True without changes unless setToDelete is set and the loan account is found.
        Dim objLoan As New bLoanDetails

        Try
            DeleteLoanDetails = True
            objLoan = New bLoanDetails
            If setToDelete = True Then
                If objLoan.GetRecord(AcNo) Then
                    With objLoan
                        ' The recovery amounts held in this class are subtracted from each shadow
                        ' balance; a shadow principal of 500 with LoanRecPrinciple 200 becomes
                        ' 300.
                        .ShadowPrinciple = .ShadowPrinciple - LoanRecPrinciple
                        .ShadowCharges = .ShadowCharges - LoanRecCharges
                        .ShadowInterest = .ShadowInterest - LoanRecInterest
                        .ShadowPenal = .ShadowPenal - LoanRecPenal

                        DeleteLoanDetails = .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With
                End If
            End If
            objLoan = Nothing
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "DeleteLoanDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Performs no work and always reports success.
    ''' </summary>
    Public Function SaveAll() As Boolean
        SaveAll = True
    End Function

    'to get Clearing Type Description
    '--------------------------------
    Private Function GetClearingTypeDescr(ByVal intClgType As Short) As String
        ' Maps codes 1 to 6 to text and returns an empty string for any other code; code 6 yields
        ' "Return", while the list method writes "Returned".
        Dim ClgDescr As String = ""

        Try
            'retrieving clearing type description
            If intClgType = 1 Then ClgDescr = "Normal"
            If intClgType = 2 Then ClgDescr = "Second"
            If intClgType = 3 Then ClgDescr = "High Value"
            If intClgType = 4 Then ClgDescr = "Instrument"
            If intClgType = 5 Then ClgDescr = "Special"
            If intClgType = 6 Then ClgDescr = "Return"
            Return ClgDescr

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetClearingTypeDescr", g_modName)
        End Try

    End Function

End Class
