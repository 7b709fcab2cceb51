' Turns a posted loan charge into system-generated vouchers and then adds the charge to the loan's
' running balances. The charge entry record is read using the daily transaction's auto number,
' branch and date, and only charge types 1, 3 and 4 go on. The account type supplies the
' receivable, payable and received GL accounts, and the account master must pass the bank-nature
' checks. Vouchers are then inserted one after another, each adding a message to strMsg. Only
' after all of them are inserted are the account master and loan details updated. Skipped cases
' return False, and exceptions are wrapped and rethrown.
Imports Solroza.Banking.CBS.DataFields
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBInterface
Imports System.Configuration
Imports System.Web.HttpContext

#Region " Start of BusinessCommon "
Partial Public Class BusinessCommon
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "GenerateLoanChgRecPayVoucher"
    ''' <summary>
    ''' Returns True only when the whole voucher path completes, and every Exit Function or Return
    ''' False yields False. strError is filled only when a voucher insert fails. dblreceivableGlacno
    ''' is set as soon as the account type is read, so a caller sees it even when a later check
    ''' returns False. Messages are appended to strMsg and do not replace what the caller passed in.
    ''' </summary>
    Public Function GenerateLoanChgRecPayVoucher(ByVal pobjDaily As Object, ByVal intDailyAuto As Integer, _
                            ByVal intOprId As Integer, ByRef dblreceivableGlacno As Double, ByRef strError As String, ByRef strMsg As String) As Boolean
        Dim dblchargesReceivableAcno As Double
        Dim dblchargesINTPayableAcno As Double
        Dim dblChargesReceivedAcno As Double
        Dim objAcMast As bAccountMaster
        Dim objAcType As bAccountType
        Dim objDaily As bDailyTransactions
        Dim objChgDetails As bTrnDirectChargesEntry
        Dim objLoanDetails As bLoanDetails
        Try
            objChgDetails = New bTrnDirectChargesEntry

            Dim decAmount As Decimal
            ' pobjDaily is late-bound, so Amount, BranchCode, CrDr and its other members are
            ' resolved at run time. A zero amount ends the call with False before any record is
            ' read.
            decAmount = CDec(pobjDaily.Amount)
            If decAmount = 0 Then Return False
            objAcMast = New bAccountMaster
            objAcType = New bAccountType
            ' The charge entry is looked up by the daily auto number together with the posting's
            ' branch and date. When no entry is found, the function falls out and returns the
            ' Boolean default, False.
            If (objChgDetails.GetRecord(intDailyAuto, pobjDaily.BranchCode, pobjDaily.TrnDate) = False) Then Exit Function

            ' Only charge types 1, 3 and 4 are handled. The Particulars text later calls them
            ' insurance, inspection and recovery charges. Any other type returns False with
            ' nothing posted.
            If (objChgDetails.ChargesType = 1 Or _
                objChgDetails.ChargesType = 3 Or _
                objChgDetails.ChargesType = 4) = False Then
                Exit Function
            End If

            If objAcType.GetRecord(pobjDaily.AcType, pobjDaily.CurrencyCode) Then
                ' Type 1 takes its receivable account from the insurance receivable field and
                ' leaves the payable account at zero, so no payable voucher can follow for it.
                ' Types 3 and 4 use the general charges receivable and payable accounts. For
                ' example, a type 1 charge of 500 under the insurance nature yields only the
                ' received voucher and the loan voucher, which is two strMsg entries.
                If objChgDetails.ChargesType = 1 Then
                    dblchargesReceivableAcno = objAcType.InsuranceChgReceivableAcno
                Else
                    dblchargesReceivableAcno = objAcType.ChargesReceivableAcno
                    dblchargesINTPayableAcno = objAcType.ChargesPayableAcno
                End If
                dblChargesReceivedAcno = objAcType.ChargeReceivedAccount
                dblreceivableGlacno = dblchargesReceivableAcno
            Else
                Return False
            End If

            ' An account type whose GenerateInt7RecPayVch flag is zero does not take these
            ' vouchers, so the call returns False without touching any account.
            If objAcType.GenerateInt7RecPayVch = 0 Then Return False

            If objAcMast.GetRecord(pobjDaily.AcNo) = False Then
                Exit Function
            Else
                If getBankNature = BankNatureEnum.Insurance Then
                    ' Under the insurance bank nature, the loan account's InterestIndDr must be
                    ' Credit; any other value returns False before any voucher is written.
                    If objAcMast.InterestIndDr <> TransactionNatureEnum.Credit Then
                        Return False
                    End If
                End If
                If objAcType.GenerateInt7RecPayVch = 0 Then Return False

                If (objChgDetails.ChargesType = 1 Or _
                   objChgDetails.ChargesType = 3 Or _
                   objChgDetails.ChargesType = 4) Then
                    If decAmount <> 0 Then
                        ' A receivable account of zero or less counts as not configured, and the
                        ' call returns False. This check gates every voucher, including the loan
                        ' voucher, even though that one posts to pobjDaily.AcNo.
                        If dblchargesReceivableAcno > 0 Then
                            objDaily = New bDailyTransactions
                            ' Under the insurance bank nature, two extra vouchers come before the
                            ' loan voucher. One goes to the charges received account on the side
                            ' opposite the posted entry. The other credits the payable account, when one is set.
                            ' All vouchers carry the full charge amount. For example, a 500 debit
                            ' posting yields a received credit of 500, a payable credit of 500 and
                            ' a loan debit of 500, and strMsg gains three entries.
                            If getBankNature = BankNatureEnum.Insurance Then
                                With objDaily
                                    .AcNo = dblChargesReceivedAcno
                                    If pobjDaily.CrDr = TransactionNatureEnum.Debit Then
                                        .CrDr = TransactionNatureEnum.Credit
                                    Else
                                        .CrDr = TransactionNatureEnum.Debit
                                    End If
                                    .TrnType = TransactionTypeEnum.Charges
                                    .Amount = decAmount
                                    If objChgDetails.ChargesType = 1 Then
                                        .Particulars = "Insurance Charges"
                                    ElseIf objChgDetails.ChargesType = 3 Then
                                        .Particulars = "Inspection Charges"
                                    ElseIf objChgDetails.ChargesType = 4 Then
                                        .Particulars = "Recovery Charges"
                                    Else
                                        .Particulars = "Other Charges"
                                    End If
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                    .BranchCode = pobjDaily.BranchCode
                                    .VoucherTakenFrom = pobjDaily.VoucherTakenFrom
                                    .ScrollID = pobjDaily.ScrollID
                                    .TDBatchNumber = pobjDaily.TDBatchNumber
                                    .OperatorID = intOprId
                                    .AuthorisationNode = pobjDaily.EntryNode
                                    .EntryNode = pobjDaily.EntryNode
                                    .Supervisor = intOprId
                                    .SystemGenerated = 1
                                    .TrnAuto = 0
                                    .EntryTime = Now
                                    .AuthorisationTime = Now
                                    .Authorised = YesNoEnum.Yes
                                    .DenominationFlag = 0
                                    ' A zero amount skips the insert without failing. An insert
                                    ' failure sets strError and returns at once; vouchers already
                                    ' inserted stay in place and the balance updates below are
                                    ' skipped.
                                    If objDaily.Amount <> 0 Then
                                        If Not objDaily.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            strError = "Error While Insert Voucher"
                                            Return False
                                        Else
                                            ' Each successful insert appends one message built
                                            ' from the Trn0503 resource, filled with the voucher's
                                            ' TrnAuto and Amount and followed by a pipe as a
                                            ' separator.
                                            strMsg = strMsg & String.Format(objDaily.GetBusinessMessage( _
                                                                                    BusinessResource.TransResource, "Trn0503"), _
                                                                       .TrnAuto, .Amount) & "|"
                                        End If
                                    End If
                                    ' The same object is reused for the payable voucher, and only
                                    ' the account and side change. The type, amount, particulars
                                    ' and branch fields carry over from the received voucher.
                                    .AcNo = dblchargesINTPayableAcno
                                    .CrDr = TransactionNatureEnum.Credit
                                    If objDaily.Amount <> 0 And dblchargesINTPayableAcno > 0 Then
                                        If Not objDaily.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            strError = "Error While Insert Voucher"
                                            Return False
                                        Else
                                            strMsg = strMsg & String.Format(objDaily.GetBusinessMessage( _
                                                                                    BusinessResource.TransResource, "Trn0503"), _
                                                                       .TrnAuto, .Amount) & "|"
                                        End If
                                    End If
                                End With
                            End If
                            ' The loan voucher reuses objDaily again and keeps the same side as
                            ' the original posting. Fields not reassigned here, such as
                            ' Particulars, keep whatever the insurance branch set, and stay unset
                            ' when that branch did not run.
                            With objDaily
                                .AcNo = pobjDaily.AcNo
                                .CrDr = pobjDaily.CrDr
                                If objChgDetails.ChargesType = 1 Then
                                    .TrnType = TransactionTypeEnum.LoanInsuranceChg
                                Else
                                    .TrnType = TransactionTypeEnum.LoanCharges
                                End If
                                .Amount = decAmount
                                ' Under the insurance nature, only type 1 goes inter-branch. Under
                                ' co-operative bank or bank nature, the voucher goes inter-branch
                                ' when gBaseType for the account is OtherAccount. Everything else
                                ' is a transfer voucher. Or and And do not short-circuit, so
                                ' gBaseType is called for every non-insurance nature.
                                If getBankNature = BankNatureEnum.Insurance Then
                                    '--Insurance Charges recovery at Branch Group Accounting in inter Branch
                                    If objChgDetails.ChargesType = 1 Then
                                        .VoucherType = VoucherTypesEnum.InterBranchAccounting
                                    Else
                                        .VoucherType = VoucherTypesEnum.TransferVoucher
                                    End If
                                ElseIf (getBankNature = BankNatureEnum.CoOperativeBank _
                                        Or getBankNature = BankNatureEnum.Bank) _
                                          And Me.gBaseType(.AcNo) = BaseTypeEnum.OtherAccount Then
                                    .VoucherType = VoucherTypesEnum.InterBranchAccounting
                                Else
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                End If
                                .BranchCode = pobjDaily.BranchCode
                                .VoucherTakenFrom = pobjDaily.VoucherTakenFrom
                                .ScrollID = pobjDaily.ScrollID
                                .TDBatchNumber = pobjDaily.TDBatchNumber
                                .OperatorID = intOprId
                                .AuthorisationNode = pobjDaily.EntryNode
                                .EntryNode = pobjDaily.EntryNode
                                .Supervisor = intOprId
                                .SystemGenerated = 1
                                .TrnAuto = 0
                                .EntryTime = Now
                                .AuthorisationTime = Now
                                .Authorised = YesNoEnum.Yes
                                .DenominationFlag = 0
                                If objDaily.Amount <> 0 Then
                                    If Not objDaily.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                        strError = "Error While Insert Voucher"
                                        Return False
                                    Else
                                        strMsg = strMsg & String.Format(objDaily.GetBusinessMessage( _
                                                                                BusinessResource.TransResource, "Trn0503"), _
                                                                   .TrnAuto, .Amount) & "|"
                                    End If
                                End If
                            End With

                            ' Balances change only after every voucher has been inserted. Type 1
                            ' adds the amount to the account master's InsuranceChg, so a 500
                            ' charge on 1,200 leaves 1,700.
                            If objChgDetails.ChargesType = 1 Then

                                objAcMast.InsuranceChg = objAcMast.InsuranceChg + decAmount


                                ' Appending an empty string turns a missing BankShortName setting
                                ' into an empty string before the comparison. The loan's
                                ' DueCharges is also raised by the amount only when the setting
                                ' equals this exact value and a loan details row exists.
                                If ConfigurationManager.AppSettings("BankShortName") & "" = "RCBL" Then
                                    objLoanDetails = New bLoanDetails
                                    If objLoanDetails.GetRecord(objAcMast.Acno) Then
                                        objLoanDetails.DueCharges = CDec(objLoanDetails.DueCharges) + CDec(decAmount)
                                        objLoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                End If


                            ElseIf (objChgDetails.ChargesType = 3 Or _
                                    objChgDetails.ChargesType = 4) Then
                                ' Inspection and recovery charges build up by the full amount in
                                ' UnrecoverCharg on the account master. When a loan details row
                                ' exists for the account, they also build up in its
                                ' DueSilentCharges.
                                objAcMast.UnrecoverCharg = objAcMast.UnrecoverCharg + decAmount
                                objLoanDetails = New bLoanDetails
                                If objLoanDetails.GetRecord(objAcMast.Acno) Then
                                    objLoanDetails.DueSilentCharges = CDec(objLoanDetails.DueSilentCharges) + CDec(decAmount)
                                    objLoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End If

                            ' The master record, changed in memory above, is written back in a
                            ' single update for both charge branches.
                            Call objAcMast.InsertUpdateRecord(DataUpdateEnum.Update)
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            End If

            Return True
        Catch ex As Exception
            ' Any exception is wrapped by LANVOVEXError with the method and class names and
            ' rethrown, so callers receive an exception rather than False. The Finally block drops
            ' the object references either way.
            Throw LANVOVEXError(ex, "GenerateLoanChgRecPayVoucher", "BusinessCommon")
        Finally
            objAcMast = Nothing
            objAcType = Nothing

            objDaily = Nothing
            objChgDetails = Nothing
        End Try
    End Function
#End Region

End Class
#End Region
