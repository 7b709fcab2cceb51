' Releases pending clearing credits and wraps two clearing queries. ReleaseClearing loads
' post-credit clearing rows for a branch and date and walks them one by one. For each row it sets
' drMain, calls FillProperties and reads member properties such as AcNo, VoucherType and
' Particulars. Depending on the voucher type and source module, it updates loan recoveries, marks
' government or utility entries valid, or updates outward, DD or inward records, then sets the
' row's Status to 3. After the loop it saves balances, then credit dates, then the changed rows.
' GetTransactionListForQry and GetListToMarkReturn call the clearing data class and return a
' DataTable, or Nothing when there are no rows.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uCleringTransactions
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns False when no rows match (Msg0285 is appended to ErrorStr) or when a loan account
    ''' lookup fails, and otherwise returns the result of the last save. Omitted iClgType and
    ''' vrlgRecNo are forwarded as Nothing. Any exception is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function ReleaseClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrlgRecNo As Object = Nothing) As Boolean
        Dim BolRet As Boolean
        Dim objTrnClgDetails As New bTrnClgDetails
        Dim ObjAcMast As New bAccounts
        Dim ObjTrnOccObc As New bOCCOBCReceive
        Dim objClgOutward As New bicc
        Dim objClgInward As New bibc
        Dim lparticulars As Object
        Dim iClgBankNo As Short
        Dim iClgBankBr As Integer
        Dim iClgBankChqNo As Integer
        Dim ObjTrnGovernment As New bTrnGovernment
        Dim objTrnUtility As New bTrnUtility
        Dim CrAcNo As Double
        Dim lValueAuto As Integer
        Dim lValueDate As Object
        Dim iClgMultiRec As Short
        Dim drRow As DataRow
        ' lxAuto and lxdate build comma-separated id lists for the batch updates. For example,
        ' autos 101 and 102 give "101,102,", and the trailing comma is trimmed after the loop.
        Dim lxAuto As String = ""
        Dim lxdate As String = ""
        Try
            objTrans = New dClearingTransactions


            Dim Snode As Short
            Snode = CShort(Operator_Renamed)
            Dim lxEntryNode As Short
            lxEntryNode = EntryNode
            BolRet = True

            ' Each branch makes the same query and differs only in which optional filters it
            ' forwards and which it replaces with Nothing.
            If IsNothing(iClgType) = True Then
                If IsNothing(vrlgRecNo) Then
                    rsMain = objTrans.GetRsToUpdatePost_Cr(EnumClass.ClearingPostCreditEnum.OnlyPostcredit, BranchID, vrClgDate, Nothing, Nothing)
                Else
                    rsMain = objTrans.GetRsToUpdatePost_Cr(EnumClass.ClearingPostCreditEnum.OnlyPostcredit, BranchID, vrClgDate, Nothing, vrlgRecNo)
                End If
            ElseIf IsNothing(iClgType) = False Then
                'if only iClgtype and vrClgDate is mentioned 
                If IsNothing(vrlgRecNo) Then
                    rsMain = objTrans.GetRsToUpdatePost_Cr(EnumClass.ClearingPostCreditEnum.OnlyPostcredit, BranchID, vrClgDate, iClgType, Nothing)
                Else
                    rsMain = objTrans.GetRsToUpdatePost_Cr(EnumClass.ClearingPostCreditEnum.OnlyPostcredit, BranchID, vrClgDate, iClgType, vrlgRecNo)
                End If
            End If

            ' With no rows nothing is updated, and the function drops straight through to Label
            ' with False.
            If rsMain.Rows.Count = 0 Then
                BolRet = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0285") & "|"
            Else
                Dim WDate As Object
                ' WDate is the branch working date and is used only by UpdateCreditDateInClearing.
                WDate = FetchWorkingDate(BranchID)
                objTrnClgDetails = New bTrnClgDetails
                ObjAcMast = New bAccounts


                ' Rows.Count is converted implicitly to Boolean, so any nonzero count enters this
                ' block.
                If rsMain.Rows.Count Then

                    Dim vValueDate As Object
                    ' One value date, taken from the first row only, is used for the whole batch's
                    ' credit-date update. It is formatted as day, three-letter month and
                    ' four-digit year.
                    vValueDate = VB6.Format(rsMain.Rows(0).Item("ValueDate"), "dd-MMM-yyyy")


                    For Each drRow In rsMain.Rows
                        'Purpose   : WHEN CLEARING VOUCHER IS POSTED
                        'This will convert the float entry to actual debit and detailed
                        drMain = drRow
                        ' drMain must be assigned before FillProperties, because the properties
                        ' read below belong to the current row.
                        FillProperties()
                        Post_Credit = EnumClass.ClearingPostCreditEnum.OnlyPostcredit

                        ' These single-credit defaults are replaced for each child record when the
                        ' row is a multi-credit.
                        CrAcNo = CDbl(AcNo)
                        lValueAuto = ValueAuto
                        lValueDate = ValueDate
                        ' Every row's Auto goes into lxAuto. Only single-credit rows add their
                        ' ValueAuto to lxdate here, while multi-credit rows add one ValueAuto per
                        ' child record inside the inner loop.
                        lxAuto = CStr(lxAuto & Auto_Renamed & ",")
                        If CreditMultiIndicator = 0 Then
                            lxdate = CStr(lxdate & ValueAuto & ",")
                        End If
                        With objTrnClgDetails
                            Dim iClgMultiRecCount As Short
                            iClgMultiRecCount = 1
                            ' For a multi-credit row the inner loop runs once per child record
                            ' from ObjTrnClgMultipleCrColl. With zero children the loop body never
                            ' runs, but the row is still set to Status 3.
                            If CreditMultiIndicator = 1 Then
                                'Get This Value From New Class/ Collection Created TrnClgMultipleCredit
                                ObjTrnClgMultipleCrColl.GetRecords(BranchID, Auto_Renamed, TrnDate)
                                iClgMultiRecCount = ObjTrnClgMultipleCrColl.Count
                            End If
                            For iClgMultiRec = 1 To iClgMultiRecCount
                                If CreditMultiIndicator = 1 Then
                                    lValueAuto = CInt(ObjTrnClgMultipleCrColl.Item(iClgMultiRec).ValueAuto)
                                    lValueDate = ObjTrnClgMultipleCrColl.Item(iClgMultiRec).ValueDate
                                    CrAcNo = ObjTrnClgMultipleCrColl.Item(iClgMultiRec).CreditAcno
                                    lxdate = CStr(lxdate & lValueAuto & ",")
                                End If
                                Dim debitAmount As Decimal
                                Dim enrolAmount As Decimal
                                ' A loan voucher changes figures only when the account's BaseType
                                ' is LoanAccounts, and the Deposit and BankAccounts cases do
                                ' nothing. If the account is not found, control jumps to Label and
                                ' skips every save, so no Status change is persisted.
                                If VoucherType = EnumClass.VoucherTypesEnum.Loan Then  ''''for interest in advance
                                    BolRet = ObjAcMast.GetRecord(CrAcNo, Nothing, 0, 0, True, True)
                                    If Not BolRet Then
                                        ErrorStr = ErrorStr & "Record Not Found In A/c Master" & "|"
                                        GoTo Label
                                    Else
                                        With ObjAcMast  'Ac Title
                                            Select Case .BaseType
                                                Case EnumClass.BaseTypeEnum.Deposit
                                                Case EnumClass.BaseTypeEnum.BankAccounts
                                                Case EnumClass.BaseTypeEnum.LoanAccounts
                                                    With .LoanDetails
                                                        'Updating for Recoveries
                                                        .RecPrinciple = .RecPrinciple + LoanRecPrinciple
                                                        .RecCharges = .RecCharges + LoanRecCharges
                                                        .RecInterest = .RecInterest + LoanRecInterest
                                                        .RecPenal = .RecPenal + LoanRecPenal


                                                        'If due till date is fulfilled then update paid Installment
                                                        If .InstalmentAmount <> 0 Then  'For NMI Amt Can be Zero
                                                            ' EMI loans compare total dues with total recoveries
                                                            ' across principal, interest, charges and penal, and
                                                            ' other instalment types compare principal alone.
                                                            If .InstallmentType = EnumClass.LoanInstallmentTypeEnum.EMI Then
                                                                debitAmount = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                                                enrolAmount = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                                            Else
                                                                debitAmount = .DuePrinciple
                                                                enrolAmount = .RecPrinciple
                                                            End If

                                                            ' Worked example with DueInstalment 10 and
                                                            ' InstalmentAmount 1000. Due 2500 against recovered
                                                            ' 1000 gives 10 - 1.5 = 8.5, and Int makes it 8.
                                                            ' Recovered 3500 against due 1000 gives 10 + 2.5 =
                                                            ' 12.5, and Int makes it 12.
                                                            If debitAmount >= enrolAmount Then
                                                                .PaidInstalment = CInt(Int(.DueInstalment - ((debitAmount - enrolAmount) / .InstalmentAmount)))
                                                            Else
                                                                .PaidInstalment = CInt(Int(.DueInstalment + ((enrolAmount - debitAmount) / .InstalmentAmount)))
                                                            End If

                                                            'Mark Date In RepaySchedule when Rec Prin is Cleared
                                                            If Amount >= .InstalmentAmount Then
                                                                ' The repay schedule is marked only when the voucher
                                                                ' amount covers at least one instalment. The amount
                                                                ' passed to it excludes the penal recovery.
                                                                If ((Amount - LoanRecPenal) >= 0) Then
                                                                    BolRet = .MarkPaidDateInRepaySchd(CrAcNo, Amount - LoanRecPenal, .InstalmentAmount, ValueDate, 0, False)
                                                                End If
                                                            End If

                                                        End If


                                                        ' The loan details are saved whenever the account is
                                                        ' a loan, and the result replaces BolRet.
                                                        BolRet = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                                    End With
                                            End Select
                                        End With
                                    End If
                                End If

                                'GOVERNMENT
                                If VoucherType = EnumClass.VoucherTypesEnum.Government Then
                                    ObjTrnGovernment = New bTrnGovernment
                                    ' Government and utility records are looked up by value auto,
                                    ' value date and branch, and each is set to Valid = 1 only
                                    ' when found.
                                    If ObjTrnGovernment.GetRecord(lValueAuto, lValueDate, BranchCode) Then
                                        ObjTrnGovernment.Valid = 1
                                        ObjTrnGovernment.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                    End If
                                End If
                                'UTILITY
                                If VoucherType = EnumClass.VoucherTypesEnum.UtilityPayment Then
                                    objTrnUtility = New bTrnUtility
                                    If objTrnUtility.GetRecord(lValueAuto, lValueDate, BranchCode) Then
                                        objTrnUtility.Valid = 1
                                        objTrnUtility.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                    End If
                                End If


                                'POST CREDIT

                                If VoucherTakenFrom = EnumClass.ModuleTypesEnum.ParallelEntry Then

                                    ' For a parallel entry, Particulars holds bank number, bank
                                    ' branch and cheque number separated by "@". For example,
                                    ' "12@345@67890" gives 12, 345 and 67890. Fewer than three
                                    ' parts raise an index error, which goes to the Catch.
                                    lparticulars = Split(Particulars, "@")
                                    iClgBankNo = CShort(Val(lparticulars(0)))
                                    iClgBankBr = CInt(Val(lparticulars(1)))
                                    iClgBankChqNo = CInt(Val(lparticulars(2)))

                                    objClgOutward = New bicc
                                    With objClgOutward
                                        If .GetRecord(BranchCode, iClgBankNo, iClgBankBr, iClgBankChqNo, Nothing) Then
                                            ' The outward cheque is posted with the current
                                            ' operator recorded as both operator and supervisor,
                                            ' and its realise date is set to WorkingDate.
                                            .OperationType = EnumClass.EnICCOperationType.ClearingPost
                                            .Operator_Renamed = Operator_Renamed
                                            .Supervisor = Operator_Renamed
                                            .remtnode = EntryNode
                                            .realisedate = WorkingDate
                                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                            .SaveAll()
                                        End If
                                    End With
                                End If

                                If VoucherTakenFrom = EnumClass.ModuleTypesEnum.DDIssue Then
                                    ObjTrnOccObc = New bOCCOBCReceive
                                    With ObjTrnOccObc
                                        .OperationType = EnumClass.OCCOBCReceiveOperations.ChangeTran
                                        lparticulars = Split(Particulars, "@")
                                        ' The second "@" field is passed as GetRecord's first
                                        ' argument, and the first field as its second argument.
                                        If .GetRecord(lparticulars(1), lparticulars(0), True, False) Then
                                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                            ObjTrnOccObc.SaveAll()
                                        End If
                                    End With
                                End If

                                'UNREALISED inward Clearing

                                If VoucherTakenFrom = EnumClass.ModuleTypesEnum.ChequeNonRealised Then
                                    objClgInward = New bibc
                                    lparticulars = Split(Particulars, "@")
                                    With objClgInward
                                        ' The four "@"-separated fields are converted with Val, so
                                        ' non-numeric text becomes 0 instead of raising an error.
                                        .ChqRealisedFromClearing(CInt(Val(lparticulars(0))), _
                                                                CShort(Val(lparticulars(1))), _
                                                                CInt(Val(lparticulars(2))), _
                                                                CInt(Val(lparticulars(3))), _
                                                                mvarOperator, mvarEntryNode, False)
                                    End With
                                End If
                            Next
                        End With
                        ' The status change is made only on the in-memory row and is written by
                        ' the InsertUpdateRecord(rsMain) call below.
                        drMain.Item("Status") = 3

                    Next

                    ' If nothing was appended to a list (for example, every row is a multi-credit
                    ' row with no children), Len - 1 is -1 and Left throws.
                    lxAuto = Left(lxAuto, Len(lxAuto) - 1)
                    lxdate = Left(lxdate, Len(lxdate) - 1)

                    ' Order matters: balances first, then credit dates, then the Status
                    ' changes are saved. A failed balance update stops the release; after it,
                    ' BolRet is overwritten by each call, so only the last result reaches the caller.
                    BolRet = objTrans.UpdateBalance(BranchID, vrClgDate, lxAuto)
                    If Not BolRet Then GoTo Label
                    BolRet = objTrans.UpdateCreditDateInClearing(BranchID, vValueDate, lxdate, WDate)

                    BolRet = objTrans.InsertUpdateRecord(rsMain)
                End If
            End If

' Label is reached both on normal completion and on failure jumps. Either way it returns BolRet
' and releases the working objects.
Label:
            ReleaseClearing = BolRet
            objTrans = Nothing : objTrnClgDetails = Nothing : ObjAcMast = Nothing
            objClgOutward = Nothing : objClgInward = Nothing : ObjTrnOccObc = Nothing
            ObjTrnGovernment = Nothing : objTrnUtility = Nothing
            rsMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseClearing", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Tries clearing voucher type 1 and then type 2, and returns the first table that has rows
    ''' after filling its description columns. It returns Nothing if neither type has rows.
    ''' sRetBookingList and sRetPendingList are not assigned here.
    ''' </summary>
    Public Function GetTransactionListForQry(ByVal dblAcNo As Double, ByRef sRetBookingList As String, ByRef sRetPendingList As String) As Object
        Dim clgVtype As Short
        Dim objTrnClearing As New dClearingTransactions

        Dim rsClg As New DataTable
        Dim dr As DataRow
        Try
            objTrnClearing = New dClearingTransactions
            clgVtype = 1

            Do

                ' Both a Nothing result and an empty table move on to the next voucher type.
                rsClg = objTrnClearing.GetTransactionListForQry(dblAcNo, clgVtype, False, Nothing, Nothing)
                If rsClg Is Nothing Then
                    GoTo NextRec
                End If
                If rsClg.Rows.Count = 0 Then
                    GoTo NextRec
                End If
                For Each dr In rsClg.Rows
                    ' Codes 1 to 6 map to fixed descriptions, and any other code leaves
                    ' clgtypedesc unchanged.
                    Select Case Val(dr.Item("ClgType"))
                        Case Is = 1 : dr.Item("clgtypedesc") = "Normal Clearing"
                        Case Is = 2 : dr.Item("clgtypedesc") = "Second Clearing"
                        Case Is = 3 : dr.Item("clgtypedesc") = "High Value"
                        Case Is = 4 : dr.Item("clgtypedesc") = "Instrument"
                        Case Is = 5 : dr.Item("clgtypedesc") = "Special"
                        Case Is = 6 : dr.Item("clgtypedesc") = "Return"
                    End Select

                    ' With Option Strict Off the field is compared loosely with 1, and any other
                    ' value is described as Un-Authorised.
                    If dr.Item("Authorised") = 1 Then
                        dr.Item("authodesc") = "Authorised"
                    Else
                        dr.Item("authodesc") = "Un-Authorised"
                    End If
                Next
                ' clgVtype can only be 1 or 2 here, so the filled table is the one returned.
                If clgVtype = 1 Then
                    GetTransactionListForQry = rsClg
                ElseIf clgVtype = 2 Then
                    GetTransactionListForQry = rsClg
                Else
                    GetTransactionListForQry = Nothing
                End If
                'Exit of Function - GoTo Lbl
                GoTo Lbl
NextRec:
                clgVtype = clgVtype + 1
                ' Stopping at 3 limits the search to voucher types 1 and 2.
                If clgVtype = 3 Then
                    Exit Do
                End If
            Loop
            ' Reached only when both voucher types returned no rows.
            GetTransactionListForQry = Nothing
Lbl:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionListForQry", g_modName)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the cheques that can be marked as returned for the given branch, date, clearing
    ''' type, bank and cheque number. An empty result comes back as Nothing, so callers must test
    ''' for Nothing before reading Rows.
    ''' </summary>
    Public Function GetListToMarkReturn(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal pChequeNo As Integer) As DataTable
        Dim rslist As New DataTable
        Dim objTrnClearing As New dClearingTransactions
        Try
            objTrnClearing = New dClearingTransactions
            rslist = objTrnClearing.GetListToMarkReturn(iBranchId, vrClgDate, iClgTp, lgClgBank, pChequeNo)
            ' Rows.Count is converted implicitly to Boolean, so any nonzero count returns the
            ' table.
            If rslist.Rows.Count Then
                GetListToMarkReturn = rslist
            Else
                GetListToMarkReturn = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturn", g_modName)
        End Try
    End Function
End Class
