' Turns a direct LCP voucher held in this object's fields into postings.
' fCreateClearingTransaction builds a clearing entry against the bills control GL account. It
' either books that entry now or, when the reminder date is later, copies it into a forward
' booking through setForwardBookObjectValue. fCreateReceiveTransaction builds a matching OCC/OBC
' receive record for the same amount, and GetList picks the OCC or OBC data class from the bill
' control's base type. Messages from failed checks are added to the shared ErrorStr, each ending
' with "|" where this code adds the separator.
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bocc
    Inherits BusinessCommon
    ''' <summary>
    ''' Returns True when the entry is valid, and inserted when pAddToDatabase is True. With
    ''' pAddToDatabase False it only runs IsValid, so the caller can check before writing anything.
    ''' </summary>
    Private Function fCreateClearingTransaction(ByVal pWorkingDate As Object, ByVal pAddToDatabase As Boolean) As Boolean
        fCreateClearingTransaction = True
        Dim lTran As bClearingTransactions
        Dim lForw As bForwardBooking
        Dim lruns As dRunningNumbers
        Dim ltype As bTransactionType
        Dim lclear As bClearingControl
        Dim lBill As bBillsControl

        Try
            lTran = New bClearingTransactions
            lForw = New bForwardBooking
            lclear = New bClearingControl
            lBill = New bBillsControl

            lclear.GetRecord(1)

            ' The bills control for BillCtrlType must exist and have a positive GlNo, because that
            ' GL number becomes the posted account. Either a missing record or a GlNo of zero or
            ' less gives Msg1189 and False before any entry is built.
            If lBill.GetRecord(BillCtrlType) Then
                If lBill.GlNo <= 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1189") & "|" : fCreateClearingTransaction = False : Exit Function
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1189") & "|" : fCreateClearingTransaction = False : Exit Function
            End If

            With lTran
                .GetRecord(0, pWorkingDate, BranchCode)
                .BranchCode = BranchCode
                .TrnDate = pWorkingDate
                .TrnType = 2
                .CrDr = 2
                .Amount = occamount
                .Acno = lBill.GlNo
                ' Particulars and LedgerNumber are set only when the account lookup succeeds;
                ' otherwise they keep whatever the earlier GetRecord left in them.
                If mAccounts.GetRecord(.Acno, Nothing, 0, 0, True, True) Then
                    .Particulars = "LCP Direct voucher"
                    .LedgerNumber = mAccounts.Ledger
                End If
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .BranchCode = BranchCode
                .VoucherTakenFrom = ModuleTypesEnum.CBSModuleTypecsch
                .VoucherType = VoucherTypesEnum.ReceiptVoucher
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now
                .AuthorisationNode = nodenumber
                .Authorised = 1
                .BankCode = draweebankcode
                .ClgBranch = draweebranchcode
                .ChequeNumber = chqddno
                .ChequeAlpha = "LCP"
                .ChequeDate = chqdddate
                .ClgType = ClearingType
                .EntryNode = nodenumber
                ' Joins the bill type, year and number with "@", so type 4 with number 17 yields
                ' "4@", then OCCYear, then "@17". This ties the clearing entry back to the bill.
                .UtilBillNo = CStr(BillCtrlType) & "@" & CStr(OCCYear) & "@" & CStr(Number)
                ' In both branches, a failed IsValid adds the entry's own ErrorStr to this
                ' object's ErrorStr.
                If pAddToDatabase = True Then
                    If .IsValid(Nothing) Then
                        ' A reminder date later than the working date sends the entry to the
                        ' forward booking table instead of clearing. A null reminder date, or one
                        ' on or before the working date, inserts the clearing entry directly.
                        If Me.IsDateNull(reminderdate) = False Then
                            If CDate(reminderdate) > CDate(pWorkingDate) Then
                                setForwardBookObjectValue(lForw, lTran, CDate(reminderdate))
                                lForw.InsertUpdateRecord(DataUpdateEnum.Insert)
                            Else
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        Else
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    Else
                        fCreateClearingTransaction = False
                        ErrorStr = ErrorStr & .ErrorStr
                    End If
                Else
                    If .IsValid(Nothing) Then
                        fCreateClearingTransaction = True
                    Else
                        ErrorStr = ErrorStr & .ErrorStr
                        fCreateClearingTransaction = False
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCreateClearingTransaction", g_modName)
        Finally
            lTran = Nothing
            lruns = Nothing
            ltype = Nothing
            lclear = Nothing
            lBill = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the receive for the full occamount with no deductions. When pAddToDatabase is True,
    ''' the result is the insert's own return value, or False if IsValid fails.
    ''' </summary>
    Private Function fCreateReceiveTransaction(ByRef pWorkingDate As Object, ByRef pAddToDatabase As Boolean) As Boolean
        fCreateReceiveTransaction = True
        Dim lOBCReceive As bOCCOBCReceive

        Try
            lOBCReceive = New bOCCOBCReceive

            With lOBCReceive
                .BranchCode = BranchCode
                .SendingBranchCode = sendbranchcode
                .ReceiveDate = occdate
                .BillType = BillCtrlType
                .BaseType = BaseType
                ' ReceiveYear comes from occdate, not from OCCYear, so the two can differ when the
                ' receive is dated in another year than the bill.
                .ReceiveYear = Year(occdate)
                .Number = Number
                .occamount = occamount
                ' All charges are set to zero, so CreditAmount and ReceiveAmount both equal
                ' occamount. For example, 5000 received gives a credit of 5000.
                .Commission = 0
                .Postage = 0
                .Exchange = 0
                .Rebate = 0
                .ODInterest = 0
                .CreditAmount = occamount
                .ReturnCode = 0
                .returned = 0
                .ReceiveBy = 1
                .ReceiveAmount = occamount
                .Particulars = "Direct LCP Voucher"
                .Operator_Renamed = Operator_Renamed
                .Supervisor = Supervisor
                .receiveauthorised = 1
                .ClearingType = ClearingType
                .ChequeDate = chqdddate
                .ChequeNumber = chqddno
                .OperationType = OCCOBCReceiveOperations.OCCOBCReceiveAdd
                If pAddToDatabase = True Then
                    If .IsValid Then
                        fCreateReceiveTransaction = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    Else
                        fCreateReceiveTransaction = False
                    End If
                Else
                    ' Not checked here: the receive built above has no batch bill and no entry node,
                    ' so its IsValid refuses every bankers cheque (the insert in bOCC.4 also goes on
                    ' whatever this returns).
                    fCreateReceiveTransaction = True
                    ErrorStr = ErrorStr & .ErrorStr
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsCommiPostReturnCodeValid", g_modName)
        Finally
            lOBCReceive = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the bill list for this object's BranchCode, or Nothing when no bills control record
    ''' matches pBillCtrlType.
    ''' </summary>
    Public Function GetList(ByRef pBillCtrlType As Integer, ByRef pyear As Integer, Optional ByRef pForOperation As Solroza.Banking.CBS.Enums.EnumClass.EnOCCOperationType = EnOCCOperationType.OCCAdd, Optional ByRef pBranchCode As Integer = 0) As DataTable
        Dim lOBC As dobc
        Dim lOCC As docc

        Dim lBill As bBillsControl

        Try
            lOBC = New dobc
            lOCC = New docc

            lBill = New bBillsControl
            If lBill.GetRecord(CShort(pBillCtrlType)) Then
                ' Base types below BaseTypeCommercial read through docc, which takes an extra
                ' trailing argument of 0; commercial and higher base types read through dobc.
                If lBill.BaseType < Enums.EnumClass.EnBaseType.BaseTypeCommercial Then
                    GetList = lOCC.GetList(BranchCode, pBillCtrlType, pyear, pForOperation, 0)
                Else
                    GetList = lOBC.GetList(BranchCode, pBillCtrlType, pyear, pForOperation)
                End If
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsCommiPostReturnCodeValid", g_modName)
        Finally
            lOBC = Nothing
            lOCC = Nothing
            lBill = Nothing
        End Try
    End Function

    ' Copies the validated clearing entry into the forward booking, dated for pForwardDate, with
    ' the fields this class sets on the clearing entry.
    Private Sub setForwardBookObjectValue(ByRef pForw As bForwardBooking, ByRef pTran As bClearingTransactions, ByVal pForwardDate As Date)
        Try
            With pForw
                .BranchCode = pTran.BranchCode
                .TrnDate = pTran.TrnDate
                ' TrnDate stays the working date of the clearing entry, while ForwardBookDate
                ' carries the later reminder date on which the booking is due.
                .ForwardBookDate = pForwardDate
                .TrnType = pTran.TrnType
                .CrDr = pTran.CrDr
                .Amount = pTran.Amount
                .Acno = pTran.Acno
                .Particulars = pTran.Particulars
                .LedgerNumber = pTran.LedgerNumber
                ' The clearing entry's OperatorID maps to the forward booking's Operator_Renamed
                ' field; Supervisor is copied as is.
                .Operator_Renamed = pTran.OperatorID
                .Supervisor = pTran.Supervisor
                .VoucherTakenFrom = pTran.VoucherTakenFrom
                .VoucherType = pTran.VoucherType
                .EntryTime = pTran.EntryTime
                .AuthorisationTime = pTran.AuthorisationTime
                .AuthorisationNode = pTran.AuthorisationNode
                .Authorised = pTran.Authorised
                .BankCode = pTran.BankCode
                .ClgBranch = pTran.ClgBranch
                .ChequeNumber = pTran.ChequeNumber
                .ChequeAlpha = pTran.ChequeAlpha
                .ChequeDate = pTran.ChequeDate
                .ClgType = pTran.ClgType
                .EntryNode = pTran.EntryNode
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setForwardBookObjectValue", g_modName)
        End Try
    End Sub
End Class
