' Keeps a one-row DataTable, rsMain, as the working copy of an account-closing record. GetRecord
' and GetRecordByAuto load rsMain through dAcClosing and then call FillProperties.
' InsertUpdateRecord reloads or creates a row, copies the properties into it with FillRs, and
' sends the table back to dAcClosing. So properties must be set before saving, and FillRs always
' writes row 0. The remaining methods hand work to other data and business classes: pending
' deposit, standing-instruction, chequebook and lien checks, loan interest lookup, TDS master
' entries, and a batch that gathers accounts to mark for closure.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bAcClosing : Inherits BusinessCommon


    ''' <summary>
    ''' Shared by the load and save methods. Each load replaces it with whatever table the data
    ''' layer returns, so after an empty lookup it holds that empty table rather than the previous
    ''' record.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    Public DailyTrans As New bDailyTransactions

    ''' <summary>
    ''' Copies every closing property into row 0 of rsMain. Zero numbers and empty strings become
    ''' DBNull, so a real zero is stored as NULL; for example ClosingCharges = 0 saves NULL, not 0.
    ''' IsClosingAuthorised and closereason are written as they are, and dates pass through
    ''' GetDateForDB. If rsMain has no rows, the first assignment throws, and the error is rewrapped
    ''' by LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("ClosingAmount") = IIf(ClosingAmount = 0, DBNull.Value, ClosingAmount)
                .Rows(0)("ClosingCrDr") = IIf(ClosingCrDr = 0, DBNull.Value, ClosingCrDr)
                .Rows(0)("ClosingChequeNo") = IIf(ClosingChequeNo = 0, DBNull.Value, ClosingChequeNo)
                .Rows(0)("ClosingChequeDate") = GetDateForDB(ClosingChequeDate)
                .Rows(0)("ClosingTrsfAcNo") = IIf(ClosingTrsfAcNo = 0, DBNull.Value, ClosingTrsfAcNo)
                .Rows(0)("ClosingOperator") = IIf(ClosingOperator = 0, DBNull.Value, ClosingOperator)
                .Rows(0)("ClosingSupervisor") = IIf(ClosingSupervisor = 0, DBNull.Value, ClosingSupervisor)
                .Rows(0)("IsClosingAuthorised") = IsClosingAuthorised
                .Rows(0)("OptionType") = IIf(OptionType = 0, DBNull.Value, OptionType)
                .Rows(0)("OldStatus") = IIf(OldStatus = 0, DBNull.Value, OldStatus)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("ClosingBranch") = IIf(ClosingBranch = 0, DBNull.Value, ClosingBranch)
                .Rows(0)("ClosingDate") = GetDateForDB(ClosingDate)
                .Rows(0)("DailyTrnNo") = IIf(DailyTrnNo = 0, DBNull.Value, DailyTrnNo)
                .Rows(0)("TokenNo") = IIf(TokenNo = "", DBNull.Value, TokenNo)
                .Rows(0)("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("ClosingPeriodChg") = IIf(ClosingPeriodChg = 0, DBNull.Value, ClosingPeriodChg)
                .Rows(0)("ClosingCharges") = IIf(ClosingCharges = 0, DBNull.Value, ClosingCharges)
                .Rows(0)("ISBCPO") = IIf(IsBCPO = 0, DBNull.Value, IsBCPO)
                .Rows(0)("DailyTrnNo") = IIf(DailyTrnNo = 0, DBNull.Value, DailyTrnNo)
                .Rows(0)("CloseChgPatt") = IIf(CloseChgPatt = "", DBNull.Value, CloseChgPatt)
                .Rows(0)("CloseChgSubPatt") = IIf(CloseChgSubPatt = "", DBNull.Value, CloseChgSubPatt)
                .Rows(0)("BCAuto") = IIf(BCAuto = 0, DBNull.Value, BCAuto)
                .Rows(0)("BCAcno") = IIf(BCAcno = 0, DBNull.Value, BCAcno)
                .Rows(0)("BCSubTrCode") = IIf(BCSubTrCode = "", DBNull.Value, BCSubTrCode)
                .Rows(0)("BCFavouring") = IIf(BCFavouring = "", DBNull.Value, BCFavouring)
                .Rows(0)("BCRemarks") = IIf(BCRemarks = "", DBNull.Value, BCRemarks)
                .Rows(0)("BCProtectionNumber") = IIf(BCProtectionNumber = 0, DBNull.Value, BCProtectionNumber)
                .Rows(0)("BCCrossMarking") = IIf(BCCrossMarking = 0, DBNull.Value, BCCrossMarking)
                .Rows(0)("BCRemmiterName") = IIf(BCRemmiterName = "", DBNull.Value, BCRemmiterName)
                .Rows(0)("BCAuthoriseSign1") = IIf(BCAuthoriseSign1 = 0, DBNull.Value, BCAuthoriseSign1)
                .Rows(0)("BCAuthoriseSign2") = IIf(BCAuthoriseSign2 = 0, DBNull.Value, BCAuthoriseSign2)
                .Rows(0)("BCRePrintReason") = IIf(BCRePrintReason = 0, DBNull.Value, BCRePrintReason)

                .Rows(0)("ServiceTaxVoucherInfo") = IIf(String.IsNullOrEmpty(ServiceTaxVoucherInfo), DBNull.Value, ServiceTaxVoucherInfo)
                .Rows(0)("MinBalChg") = IIf(MinBalChg = 0, DBNull.Value, MinBalChg)
                .Rows(0)("AvgBalChg") = IIf(AvgBalChg = 0, DBNull.Value, AvgBalChg)
                .Rows(0)("CashierAuto") = IIf(CashierAuto = 0, DBNull.Value, CashierAuto)
                .Rows(0)("ClosingChequeAlpha") = IIf(ClosingChequeAlpha = "", DBNull.Value, ClosingChequeAlpha)
                .Rows(0)("PendingCharges") = IIf(PendingCharges = 0, DBNull.Value, PendingCharges)
                .Rows(0)("TrnType") = IIf(TrnType = 0, DBNull.Value, TrnType)
                ' Particulars is read from the mvarParticulars backing field rather than from a
                ' property.
                .Rows(0)("Particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars)
                .Rows(0)("closereason") = closereason

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False (the function's default) when the data layer returns Nothing or no rows. In
    ''' that case FillProperties is not called, so the current property values stay as they were.
    ''' </summary>
    Public Function GetRecord(pAcNo As Double) As Boolean
        Try
            rsMain = (New dAcClosing).GetRecord(pAcNo)
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' AutoNo is passed ByRef but is only read here. The data object is released in the inner
    ''' Finally, even when the lookup throws.
    ''' </summary>
    Public Function GetRecordByAuto(ByRef AutoNo As Integer) As Boolean
        Try
            GetRecordByAuto = False
            Dim ODB As New dAcClosing
            Try
                rsMain = ODB.GetRecordByAuto(AutoNo)
            Finally
                ODB = Nothing
            End Try
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecordByAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Works out which table FillRs writes into. If rsMain is Nothing, it is reloaded for the
    ''' current Acno. For an insert, GetRecord(0) loads a table with the data layer's columns, and a
    ''' blank row is added for FillRs to fill. In update mode, row 0 of the table already loaded is
    ''' overwritten. The return value is whatever dAcClosing.InsertUpdateRecord reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objdb As New dAcClosing
            ' rsMain starts as an empty DataTable, so this branch runs only after a data-layer
            ' call has returned Nothing.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Me.Acno)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' If account 0 returns rows, GetRecord also calls FillProperties before FillRs
                ' runs.
                GetRecord(0)
                Dim newRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(newRow)
            End If
            FillRs()
            InsertUpdateRecord = objdb.InsertUpdateRecord(rsMain)
            objdb = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the current Acno to bLimitAccount and returns its result unchanged.
    ''' </summary>
    Private Function MarkLimitAsClose() As Boolean
        Try
            Dim bLAcPtr = New bLimitAccount
            Return bLAcPtr.MarkLimitAsCloseOnAcClosing(Acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLimitAsClose", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' poutEMIInt and poutDrInt are filled by dLoanDetails through ByRef. The Boolean result comes
    ''' from that call too.
    ''' </summary>
    Public Function GetLoanEMI_DrIntValues(pAcno As Double, pWorkingDate As Object, ByRef poutEMIInt As Decimal, ByRef poutDrInt As Decimal) As Boolean
        Dim objDB As New dLoanDetails
        Try
            GetLoanEMI_DrIntValues = objDB.GetEMIIntAndDrIntForAcClosing(pAcno, pWorkingDate, poutEMIInt, poutDrInt)
            objDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanEMI_DrIntValues", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Builds one unauthorised TDS master row for dblAcno from the account, account master and
    ''' customer records. ClosingOperator fills both Operator_Renamed and Supervisor, and CloseDate
    ''' sets both the provision and transaction dates. Returns the result of the insert. Errors are
    ''' tagged with the literal module name "bAcClosing".
    ''' </summary>
    Public Function AddRecToTDSMaster(dblAcno As Double, pIntAmt As Decimal, pTaxAmt As Decimal, pTaxRate As Single, intRate As Decimal, lngDailyAuto As Long) As Boolean
        Dim bTDSMaster As bTDSMaster = New bTDSMaster
        Dim bAccount As Solroza.Banking.CBS.CBSProc.bAccounts = New Solroza.Banking.CBS.CBSProc.bAccounts
        Dim bAccMaster As bAccountMaster = New bAccountMaster
        Dim bCustomer As bCustomer = New bCustomer
        Try
            'Add a TDS Rec in TDSMaster Table

            bTDSMaster = New bTDSMaster
            bAccount = New bAccounts
            bAccMaster = New bAccountMaster
            bCustomer = New bCustomer


            ' The account must be loaded first because the customer lookup uses its
            ' CustomerNumber.
            bAccount.GetRecord(dblAcno, Nothing, 0, 0.0F, True, True)
            bAccMaster.GetRecord(dblAcno, True)
            bCustomer.GetRecord(bAccount.CustomerNumber)

            With bTDSMaster
                .AcNo = dblAcno
                .Authorised = AuthorisedEnum.UnAuthorised
                .BranchCode = bAccount.BranchCode
                .CustNo = bAccount.CustomerNumber
                ' The deposit amount is the account master's ClearBalance as it was loaded just
                ' now.
                .DepositAmount = bAccMaster.ClearBalance
                .DepositDate = bAccount.OpeningDate
                .DepositNumber = 0
                .InterestAmount = pIntAmt
                .ITCode = bCustomer.ITCode
                .Operator_Renamed = Me.ClosingOperator
                .Supervisor = Me.ClosingOperator
                .TaxRate = pTaxRate
                .TDSAmount = pTaxAmt
                .DailyAuto = lngDailyAuto
                .Accounting = TDSAccountingEnum.enmTrfToIntAcc
                .ProvisionDate = CloseDate
                .TrnDate = CloseDate
                .ReversalInd = TDSReversalIndEnum.enmDebitReversal
                .TDSOperationsType = TDSOperationsEnum.TDSApplyFromIntApply
                .IsEntryFromIntApply = True
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToTDSMaster", "bAcClosing")
        Finally
            bAccount = Nothing
            bTDSMaster = Nothing
            bCustomer = Nothing
            bAccMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives back the data layer's answer for pAcNo as it is.
    ''' </summary>
    Public Function IsDepositPending(pAcNo As Double) As Boolean
        Try
            Dim ODB As New dAcClosing
            Dim strError As String = ""
            IsDepositPending = ODB.IsDepositPending(pAcNo)
            ODB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDepositPending", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns whichever of the two dates is later, keeping the original object. If one date is
    ''' null, the other is returned. If both are null, the first branch returns pDate2, which is
    ''' itself null. Errors are reported under the name MinimumDate.
    ''' </summary>
    Private Function FindMaxDate(pDate1 As Object, pDate2 As Object) As Object
        Try
            If IsDateNull(pDate1) Or IsDateNull(pDate2) Then
                If IsDateNull(pDate1) Then
                    Return pDate2
                ElseIf IsDateNull(pDate2) Then
                    Return pDate1
                End If
            Else
                ' Compared as dates, so equal values fall to the Else branch. For example, 1 March
                ' against 1 March returns pDate2.
                If CDate(pDate1) > CDate(pDate2) Then
                    Return pDate1
                Else
                    Return pDate2
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MinimumDate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The data object is released in Finally, whether the check returns or throws.
    ''' IsChequebookPending and IsLienPending below follow the same pattern.
    ''' </summary>
    Public Function IsSIPending(pAcNo As Double) As Boolean
        Dim ODB As New dAcClosing
        Try
            Dim strError As String = ""

            Return ODB.IsSIPending(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSIPending", gModuleName)
        Finally
            ODB = Nothing
        End Try
    End Function
    Public Function IsChequebookPending(pAcNo As Double) As Boolean
        Dim ODB As New dAcClosing
        Try
            Dim strError As String = ""

            Return ODB.IsChequebookPending(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChequebookPending", gModuleName)
        Finally
            ODB = Nothing
        End Try
    End Function
    Public Function IsLienPending(pAcNo As Double) As Boolean
        Dim ODB As New dAcClosing
        Try
            Dim strError As String = ""

            Return ODB.IsLienPending(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLienPending", gModuleName)
        Finally
            ODB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the mark-for-closure parameter table and processes each of its rows. Each row's Actype
    ''' goes to three data-layer calls, together with its limit for inward cheque returns, outward
    ''' cheque returns or missed minimum balance, each converted with GetIntegerValue. If the
    ''' parameter table is empty, nothing is processed.
    ''' </summary>
    Sub insertRecordforMarkAcclose(ByRef dttrndate As Date)
        Try
            Dim dtChqreturnParameter As DataTable
            Dim dbAcClosing As dAcClosing

            dbAcClosing = New dAcClosing

            dtChqreturnParameter = dbAcClosing.getlistMarkAcloseParameter()
            For i As Integer = 0 To dtChqreturnParameter.Rows.Count - 1
                ' All three calls for one account type use the same dttrndate. The calls run in
                ' order for each row before the loop moves to the next account type.
                dbAcClosing.GetInwardReturnListForMarkAcclose(dttrndate, GetIntegerValue(dtChqreturnParameter.Rows(i)("Actype")), GetIntegerValue(dtChqreturnParameter.Rows(i)("NoofInwardChqRtn")))
                dbAcClosing.GetOutwarddReturnListForMarkAcclose(dttrndate, GetIntegerValue(dtChqreturnParameter.Rows(i)("Actype")), GetIntegerValue(dtChqreturnParameter.Rows(i)("NoofOutwardChqRtn")))
                dbAcClosing.GetMinBalanceListForMarkAcclose(dttrndate, GetIntegerValue(dtChqreturnParameter.Rows(i)("Actype")), GetIntegerValue(dtChqreturnParameter.Rows(i)("MinimumBalNotMaitained")))

            Next


        Catch ex As Exception
            Throw LANVOVEXError(ex, "insertRecordforMarkAcclose", gModuleName)
        End Try
    End Sub

End Class
