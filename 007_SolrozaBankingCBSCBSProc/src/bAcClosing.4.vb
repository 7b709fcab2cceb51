' Supports closing an account in three ways: it checks a closing cheque against the account's
' cheque book records, works out the folio charge due up to the closing date, and copies a closing
' record from rsMain into the class properties. Validation failures are added to ErrorStr and
' notices to WarningMessages, each message ending with "|", so several can pile up across calls.
' The folio charge is stored in mvarfoliocharge as well as returned. FillProperties needs rsMain
' to be loaded first.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.DataAccessLayer
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bAcClosing
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns True only when the cheque exists in an issued book and its status is PostedToUnused.
    ''' Every rejection adds a message to ErrorStr before returning False.
    ''' </summary>
    Private Function IsValidChequeNumber(ByVal pAcNo As Double, ByVal ChequeNumber As Integer, ByVal BranchCode As Integer, ByVal pChequeAlpha As String) As Boolean

        Dim objChequeBook As bChequeBook
        Dim objDailyTrn As bDailyTransactions
        Dim rsCheque As New DataTable
        Try

            ' Setting True first means only an explicit Return False fails the check; the
            ' PostedToUnused branch below has no body and so keeps this value.
            IsValidChequeNumber = True

            objChequeBook = New bChequeBook
            objDailyTrn = New bDailyTransactions

            rsCheque = objChequeBook.GetValidChequeBookList(mvarAcno)
            ' Existing valid cheque books only add a warning; they do not stop validation.
            If Not rsCheque Is Nothing AndAlso rsCheque.Rows.Count <> 0 Then
                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.AccountResource, "Msg0147") & "|" 'A / C have valid cheque books
            End If

            ' This lookup loads the cheque book state that the Indicator test and the status
            ' indexer below read, so it must run before them. A missing record fails here with
            ' Msg0148.
            If Not objChequeBook.GetRecordForTransaction(BranchCode, pAcNo, ChequeNumber, pChequeAlpha) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0148") & "|"
                Return False
            End If
            ' A record whose Indicator is 9 is rejected with two messages before its per-cheque
            ' status is looked at.
            If objChequeBook.Indicator = 9 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0149") & "|" & GetBusinessMessage(BusinessResource.AccountResource, "Msg0150") & "|"
                Return False
            End If
            ' The cheque book's default indexer gives the status for this cheque number, and that
            ' status decides the outcome.
            Select Case objChequeBook(ChequeNumber)
                Case ChequeBookStatusEnum.PostedToClosed
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0151") & "|" 'This cheque is closed
                    Return False
                Case ChequeBookStatusEnum.PostedToInProcess
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0152") & "|" 'This cheque is not authorised
                    Return False
                Case ChequeBookStatusEnum.PostedToUnused
                ' Any status not named above, including an unknown one, counts as a cheque outside
                ' the issued book.
                Case Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0153") & "|" 'Invalid cheque supplied(not in issued cheque book)
                    Return False
            End Select

        Catch ex As Exception
            ' Any exception is wrapped with the method name and module name and thrown again.
            Throw LANVOVEXError(ex, "IsValidChequeNumber", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Finds the folio charge (charge number 156) for this account's branch and account type, over
    ''' the period from the derived start date to CloseDate. Returns 0 when no start date can be
    ''' found.
    ''' </summary>
    Public Function GetFolioChargesOnAcClose() As Decimal
        Dim objChargeCalc As bChargeCalc
        Dim ObjBgrp As New bBrGradeAcTypeCharges
        Dim objAccounts As bAccounts
        Dim objBranchMaster As bBranchMaster
        Dim vardtdparam As Object


        objBranchMaster = New bBranchMaster
        objAccounts = New bAccounts

        Try
            ' The account number holds the branch in its first four digits and the account type in
            ' digits 5 to 7. For example, Acno 123456789012 gives branch 1234 and type 567.
            objBranchMaster.GetRecord(CShort(Left(CStr(Acno), 4)))

            objAccounts.GetRecord(Acno)
            ObjBgrp.GetRecord(objBranchMaster.BranchGrade, CShort(Mid(CStr(Acno), 5, 3)), CShort(156))
            ' The period start comes from FindMaxDate over the account opening date and the
            ' charge's last applied date for this branch grade and account type.
            vardtdparam = FindMaxDate(objAccounts.OpeningDate, ObjBgrp.LastApplDate)
            ' With no start date the function exits without assigning a result, so it returns the
            ' Decimal default of 0 and leaves mvarfoliocharge as it was.
            If IsDateNull(vardtdparam) Then
                objAccounts.Dispose()
                objAccounts = Nothing
                objBranchMaster.Dispose()
                objBranchMaster = Nothing
                ObjBgrp = Nothing
                Exit Function
            End If

            objAccounts.Dispose()
            objAccounts = Nothing
            objBranchMaster.Dispose()
            objBranchMaster = Nothing
            ObjBgrp = Nothing
            objChargeCalc = New bChargeCalc

            ' Each start and end pair is set to the same value, so the calculation covers only
            ' this branch, this account type and charge 156.
            With objChargeCalc
                vstrPrdCharges = ""
                .StartAcType = CShort(Mid(CStr(Acno), 5, 3))
                .EndAcType = CShort(Mid(CStr(Acno), 5, 3))
                .StartBranch = CShort(Left(CStr(Acno), 4))
                .EndBranch = CShort(Left(CStr(Acno), 4))
                .StartChargeNo = 156
                .EndChargeNo = 156
                ' CloseDate serves as both the apply date and the period end, so it must be set
                ' before this method is called.
                .ApplyDate = CloseDate
                .Startdate = vardtdparam
                .EndDate = CloseDate
                .IsCalForPeriodical = 1

                ' The calculator fills vstrPrdCharges, which is cleared just above so no earlier
                ' detail carries over.
                mvarfoliocharge = .fCalculateChargesForAcClose(Acno, vstrPrdCharges)
            End With

            GetFolioChargesOnAcClose = mvarfoliocharge
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFolioChargesOnAcClose", gModuleName)
        End Try

    End Function
    ''Function to fill class level properties from recordset
    Private Sub FillProperties()
        Try

            ' Only the first row is read, so rsMain must hold at least one row. An empty table
            ' raises an error that is rethrown through LANVOVEXError.
            With rsMain

                ClosingDate = GetDateFromDB(.Rows(0)("ClosingDate"))
                ' Each nullable column uses the same pattern: DBNull becomes 0 or "" and is then
                ' converted to the property's type. For example, a null ClosingAmount becomes
                ' CDec(0) = 0.
                ClosingAmount = CDec(IIf(IsDBNull(.Rows(0)("ClosingAmount")), 0, .Rows(0)("ClosingAmount")))
                ClosingCrDr = CShort(IIf(IsDBNull(.Rows(0)("ClosingCrDr")), 0, .Rows(0)("ClosingCrDr")))
                ClosingChequeNo = CInt(IIf(IsDBNull(.Rows(0)("ClosingChequeNo")), 0, .Rows(0)("ClosingChequeNo")))
                ClosingChequeDate = GetDateFromDB(.Rows(0)("ClosingChequeDate"))
                ClosingTrsfAcNo = CDbl(IIf(IsDBNull(.Rows(0)("ClosingTrsfAcNo")), 0, .Rows(0)("ClosingTrsfAcNo")))
                ClosingOperator = CShort(IIf(IsDBNull(.Rows(0)("ClosingOperator")), 0, .Rows(0)("ClosingOperator")))
                ' The column name here is lower case. DataTable column lookup by name still finds
                ' a column whose case differs, as long as only one column matches.
                ClosingSupervisor = CShort(IIf(IsDBNull(.Rows(0)("closingsupervisor")), 0, .Rows(0)("closingsupervisor")))
                IsClosingAuthorised = CShort(IIf(IsDBNull(.Rows(0)("IsClosingAuthorised")), 0, .Rows(0)("IsClosingAuthorised")))
                OptionType = CShort(IIf(IsDBNull(.Rows(0)("OptionType")), 0, .Rows(0)("OptionType")))
                OldStatus = CShort(IIf(IsDBNull(.Rows(0)("OldStatus")), 0, .Rows(0)("OldStatus")))
                Status = CShort(IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")))
                ClosingBranch = CInt(IIf(IsDBNull(.Rows(0)("ClosingBranch")), 0, .Rows(0)("ClosingBranch")))
                DailyTrnNo = CInt(IIf(IsDBNull(.Rows(0)("DailyTrnNo")), 0, .Rows(0)("DailyTrnNo")))
                ' Text columns are assigned without an explicit conversion and depend on Option
                ' Strict Off converting the Object value on assignment.
                TokenNo = IIf(IsDBNull(.Rows(0)("TokenNo")), "", .Rows(0)("TokenNo"))
                Acno = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                ClosingPeriodChg = CDec(IIf(IsDBNull(.Rows(0)("ClosingPeriodChg")), 0, .Rows(0)("ClosingPeriodChg")))
                ClosingCharges = CDec(IIf(IsDBNull(.Rows(0)("ClosingCharges")), 0, .Rows(0)("ClosingCharges")))
                IsBCPO = CByte(IIf(IsDBNull(.Rows(0)("IsBCPO")), 0, .Rows(0)("IsBCPO")))
                CloseChgPatt = IIf(IsDBNull(.Rows(0)("CloseChgPatt")), "", .Rows(0)("CloseChgPatt"))
                CloseChgSubPatt = IIf(IsDBNull(.Rows(0)("CloseChgSubPatt")), "", .Rows(0)("CloseChgSubPatt"))
                BCAuto = CInt(IIf(IsDBNull(.Rows(0)("BCAuto")), 0, .Rows(0)("BCAuto")))
                BCAcno = CDbl(IIf(IsDBNull(.Rows(0)("BCAcno")), 0, .Rows(0)("BCAcno")))
                BCSubTrCode = IIf(IsDBNull(.Rows(0)("BCSubTrCode")), "", .Rows(0)("BCSubTrCode"))
                BCFavouring = IIf(IsDBNull(.Rows(0)("BCFavouring")), "", .Rows(0)("BCFavouring"))
                BCRemarks = IIf(IsDBNull(.Rows(0)("BCRemarks")), "", .Rows(0)("BCRemarks"))
                BCProtectionNumber = CInt(IIf(IsDBNull(.Rows(0)("BCProtectionNumber")), 0, .Rows(0)("BCProtectionNumber")))
                BCCrossMarking = CShort(IIf(IsDBNull(.Rows(0)("BCCrossMarking")), 0, .Rows(0)("BCCrossMarking")))
                BCRemmiterName = IIf(IsDBNull(.Rows(0)("BCRemmiterName")), "", .Rows(0)("BCRemmiterName"))
                BCAuthoriseSign1 = CInt(IIf(IsDBNull(.Rows(0)("BCAuthoriseSign1")), 0, .Rows(0)("BCAuthoriseSign1")))
                BCAuthoriseSign2 = CInt(IIf(IsDBNull(.Rows(0)("BCAuthoriseSign2")), 0, .Rows(0)("BCAuthoriseSign2")))
                BCRePrintReason = CShort(IIf(IsDBNull(.Rows(0)("BCRePrintReason")), 0, .Rows(0)("BCRePrintReason")))
                ServiceTaxVoucherInfo = IIf(IsDBNull(.Rows(0)("ServiceTaxVoucherInfo")), "", .Rows(0)("ServiceTaxVoucherInfo"))
                MinBalChg = CDec(IIf(IsDBNull(.Rows(0)("MinBalChg")), 0, .Rows(0)("MinBalChg")))
                AvgBalChg = CDec(IIf(IsDBNull(.Rows(0)("AvgBalChg")), 0, .Rows(0)("AvgBalChg")))
                CashierAuto = CInt(IIf(IsDBNull(.Rows(0)("CashierAuto")), 0, .Rows(0)("CashierAuto")))
                ClosingChequeAlpha = IIf(IsDBNull(.Rows(0)("ClosingChequeAlpha")), "", .Rows(0)("ClosingChequeAlpha"))
                PendingCharges = CDec(IIf(IsDBNull(.Rows(0)("PendingCharges")), 0, .Rows(0)("PendingCharges")))
                TrnType = CShort(IIf(IsDBNull(.Rows(0)("TrnType")), 0, .Rows(0)("TrnType")))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                closereason = CInt(IIf(IsDBNull(.Rows(0)("closereason")), 0, .Rows(0)("closereason")))
            End With
        Catch ex As Exception
            ' Errors, including a missing row or column, are wrapped with the method name and
            ' rethrown.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
