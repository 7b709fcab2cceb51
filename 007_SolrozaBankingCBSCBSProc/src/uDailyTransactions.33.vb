' Builds locker-rent vouchers from the transaction loaded on this object, reusing its own fields
' as the record to insert. Bank parameters supply the year-end and working dates. Locker
' parameters supply the PL and GL account numbers and whether prorated rent applies. The account's
' locker record supplies the due date and the annual rent. When proration is on and the rent is
' positive, a PL voucher is inserted first; a GL voucher is then inserted in every case, and both
' outcomes feed DisplayEventMsg and the Boolean result.
Imports System.Web
Imports Solroza.Banking.CBS

Imports Organisation.Data

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Private"


    ''' <summary>
    ''' Posts a PL voucher for the prorated locker rent, then always posts a GL voucher. Both are
    ''' system-generated and pre-authorised. The return value and DisplayEventMsg reflect the last
    ''' insert attempted, unless the PL voucher insert failed, which is then reported instead.
    ''' </summary>
    Private Function GeneratePLLockerRentVoucher() As Boolean
        GeneratePLLockerRentVoucher = False
        Dim PLAccount As Double
        Dim GLAccount As Double
        Dim ClosingDate As Date
        Dim LockerRent As Decimal
        Dim DayDiff As Integer
        Dim AllowProposClosingInLockerRent As Integer
        Dim PLInsertFailed As Boolean
        Dim YearEndDate As Object

        Dim LoopCount As Integer
        Dim LockerParam As New bLockerParameter

        Dim BankParam As New bBankParameters
        Try
            If BankParam.GetRecord() Then
                YearEndDate = BankParam.YearEndDate

                ' In January to March the closing date is the working date itself; in any later
                ' month it moves one year ahead, so a working date in July gives the same day in
                ' July of the next year.
                Select Case DateAndTime.Month(BankParam.WorkingDate)
                    Case 1, 2, 3
                        ClosingDate = BankParam.WorkingDate
                    Case Else
                        ClosingDate = DateAdd(DateInterval.Year, 1, BankParam.WorkingDate)
                End Select
            End If
            LockerParam = New bLockerParameter
            If LockerParam.GetRecord() Then
                PLAccount = LockerParam.PLAccountNumber
                GLAccount = LockerParam.GLAccountNumber
                AllowProposClosingInLockerRent = LockerParam.AllowedProposAmtCloAc
            End If

            Dim objAC As New bAccounts
            ' Keeps the source transaction number before Auto_Renamed is cleared, so both
            ' vouchers' particulars can refer back to it.
            LoopCount = Me.Auto_Renamed

            If AllowProposClosingInLockerRent = 1 Then
                Dim lac As bLockerAccount
                If objAC.GetRecord(Me.AcNo) Then
                    lac = objAC.LockerAccount

                    ' DayDiff stays 0 unless the due date is before the year-end date, and a
                    ' DayDiff of 0 makes the rent 0 below.
                    If CDate(lac.DueDate) < CDate(YearEndDate) Then

                        DayDiff = DateDiff(DateInterval.Day, lac.DueDate, ClosingDate)
                    End If
                    If DayDiff > 0 Then
                        ' Prorates the annual rent by the days outstanding over 365: an annual
                        ' rent of 3650 with DayDiff 73 gives 3650 * 73 / 365 = 730.
                        LockerRent = Val(Val(lac.LockerRent) * DayDiff / 365)
                    Else
                        LockerRent = 0
                    End If

                    lac = Nothing
                End If
                If LockerRent > 0 Then
                    ''Voucher 1 PLAccount
                    Me.Auto_Renamed = 0
                    Me.AdviceFlag = 0
                    Me.CashierAuto = 0
                    Me.CashierOption = 0
                    Me.DepositNumber = 0
                    Me.ChequeAlpha = ""
                    Me.ChequeDate = DBNull.Value
                    Me.ChequeNumber = 0
                    Me.CorrectionAuthoriser = 0
                    Me.CorrectionInd = 0
                    Me.CorrectionNode = 0
                    Me.CorrectionOperator = 0
                    Me.LedgerNumber = 0
                    Me.LoanAdjIndicator = 0
                    Me.PrintedInPassBook = 0
                    Me.TDBatchNumber = 0
                    Me.TokenID = 0
                    Me.ValueDate = DBNull.Value

                    Me.AcNo = PLAccount
                    Me.Amount = LockerRent

                    ' TrnType follows the current CrDr: Credit gives 1 and Debit gives 3. Any
                    ' other nature leaves TrnType as it was.
                    If Me.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit Then
                        Me.TrnType = 1
                    ElseIf Me.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit Then
                        Me.TrnType = 3
                    End If

                    Me.Particulars = "Locker Rent PL Voucher Against Trans# " & LoopCount
                    Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.Voucher
                    Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.LockerRent
                    Me.Authorised = 1
                    Me.DenominationFlag = 1
                    Me.SystemGenerated = 1
                    ' Operator and entry node come from the supervisor and the authorisation node,
                    ' matching the Authorised flag set above.
                    Me.Operator_Renamed = Me.Supervisor
                    Me.EntryNode = Me.AuthorisationNode
                    If Me.TrnType = 1 Then Me.ScrollID = 0

                    If IsValid() Then
                        If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                            ' The message reads Auto_Renamed after the insert, so it shows
                            ' whatever number the insert leaves on the record.
                            DisplayEventMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0529"), Me.Auto_Renamed, Me.Amount)
                            GeneratePLLockerRentVoucher = True
                        Else
                            DisplayEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0530") & ErrorStr
                            GeneratePLLockerRentVoucher = False
                            PLInsertFailed = True
                        End If
                    Else
                        ' A validation failure also sets PLInsertFailed, which keeps this message
                        ' from being replaced if the GL voucher later succeeds.
                        DisplayEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0531") & ErrorStr
                        PLInsertFailed = True
                    End If

                End If

            End If
            ''voucher 2 GLAccount
            Me.Auto_Renamed = 0
            Me.AdviceFlag = 0
            Me.CashierAuto = 0
            Me.CashierOption = 0
            Me.DepositNumber = 0
            Me.ChequeAlpha = ""
            Me.ChequeDate = DBNull.Value
            Me.ChequeNumber = 0
            Me.CorrectionAuthoriser = 0
            Me.CorrectionInd = 0
            Me.CorrectionNode = 0
            Me.CorrectionOperator = 0
            Me.LedgerNumber = 0
            Me.LoanAdjIndicator = 0
            Me.PrintedInPassBook = 0
            Me.TDBatchNumber = 0
            Me.TokenID = 0
            Me.ValueDate = DBNull.Value

            ' Amount is not reassigned here, so the GL voucher carries Me.Amount as it stands: the
            ' prorated rent when the PL voucher was built, otherwise the amount already on the
            ' record. CrDr is also unchanged, so both vouchers get the same TrnType.
            Me.AcNo = GLAccount


            If Me.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit Then
                Me.TrnType = 1
            ElseIf Me.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit Then
                Me.TrnType = 3
            End If

            Me.Particulars = "Locker Rent GL Voucher Against Trans# " & LoopCount
            Me.VoucherType = Enums.EnumClass.VoucherTypesEnum.Voucher
            Me.TrnProcessType = Enums.EnumClass.TransProcessEnum.LockerRent
            Me.Authorised = 1
            Me.DenominationFlag = 1
            Me.SystemGenerated = 1
            Me.Operator_Renamed = Me.Supervisor
            Me.EntryNode = Me.AuthorisationNode
            If Me.TrnType = 1 Then Me.ScrollID = 0


            ' Each outcome overwrites DisplayEventMsg, except that a failed PL voucher insert
            ' stays reported when the GL voucher succeeds.
            If IsValid() Then
                If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                    If Not PLInsertFailed Then
                        DisplayEventMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0529"), Me.Auto_Renamed, Me.Amount)
                        GeneratePLLockerRentVoucher = True
                    End If
                Else
                    DisplayEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0530") & ErrorStr
                    GeneratePLLockerRentVoucher = False
                End If
            Else
                ' A GL validation failure leaves the result as it was, True only when a PL voucher
                ' was inserted earlier.
                DisplayEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0531") & ErrorStr
            End If

            LockerParam = Nothing
        Catch ex As Exception
            ' Any exception in either voucher is reported with the insert-failure message plus the
            ' exception text, and the function returns False.
            DisplayEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0530") & ex.Message
            GeneratePLLockerRentVoucher = False
        End Try
    End Function


#End Region


End Class
