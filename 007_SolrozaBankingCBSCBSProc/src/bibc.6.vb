' Posts an inward bill's commission and postage as daily-transaction vouchers, moves a clearing
' cheque through its realise or return stages, and ties the inward bill to a matching outward
' bill. Most methods read shared fields of the partial class, such as reccommission, recpostage,
' rebateamount, ibcnumber, BranchCode and Operator_Renamed, rather than taking them as parameters.
' Those fields must therefore already hold the current bill before any of these methods is called.
' The realise and return methods rely on GetRecord reloading those fields before each
' InsertUpdateRecord. Every method wraps an exception with LANVOVEXError, passing its own name and
' g_modName, and throws it again.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bibc
    Inherits BusinessCommon

    ''' <summary>
    ''' Fills one bDailyTransactions object and inserts it twice, first as a debit to the customer
    ''' and then, after changing only AcNo, CrDr and ServiceTaxVoucherInfo, as a credit to the
    ''' income account. Both legs therefore share amount, date, scroll and batch. For example,
    ''' reccommission 50 with pCommPLAc 3001 gives a debit of 50 on pDebitAcNo and a credit of 50 on
    ''' 3001.
    ''' </summary>
    Private Sub GenerateChargesVouchers(ByVal pDebitAcNo As Long, ByVal pCommPLAc As Long, ByVal pPostagePLAc As Long, ByVal pWorkingDate As Date, ByVal pScrollId As Integer, ByVal pTDBatchId As Integer)
        Try
            ' No commission entries are written when the commission is zero or negative, or when
            ' no commission income account is given, even if a commission is due.
            If reccommission > 0 And pCommPLAc > 0 Then
                Dim objDailyTransactions As New bDailyTransactions
                With objDailyTransactions
                    .AcNo = pDebitAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnDate = pWorkingDate
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BillsClearing
                    .VoucherType = EnumClass.VoucherTypesEnum.BankVoucher
                    .TrnType = EnumClass.TransactionTypeEnum.Transfer
                    .Amount = reccommission
                    .Particulars = "Inward Bills Commission " & ibcnumber
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = 0
                    .ChequeDate = pWorkingDate
                    .Authorised = 1
                    .TrnProcessType = EnumClass.TransProcessEnum.SystemGeneratedTransaction
                    .DenominationFlag = 1
                    .SystemGenerated = 1
                    .BranchCode = BranchCode
                    .ScrollID = pScrollId
                    .TDBatchNumber = pTDBatchId

                    ' With pDebitAcNo of zero or less, this method inserts only the income credit.
                    If pDebitAcNo > 0 Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If

                    ' The credit leg reuses every field set for the debit. Only CommSerTaxInfo, a
                    ' class field prepared elsewhere, is added, so tax info sits only on the
                    ' income credit.
                    .AcNo = pCommPLAc
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .ServiceTaxVoucherInfo = CommSerTaxInfo
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                End With
            End If
            ' Postage uses a new object, so nothing from the commission legs, such as its tax
            ' info, carries into the postage vouchers.
            If recpostage > 0 And pPostagePLAc > 0 Then
                Dim objDailyTransactions As New bDailyTransactions
                With objDailyTransactions
                    .AcNo = pDebitAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnDate = pWorkingDate
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BillsClearing
                    .VoucherType = EnumClass.VoucherTypesEnum.BankVoucher
                    .TrnType = EnumClass.TransactionTypeEnum.Transfer
                    .Amount = recpostage
                    .Particulars = "Inward Bills Postage " & ibcnumber
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = 0
                    .ChequeDate = pWorkingDate
                    .Authorised = 1
                    .TrnProcessType = EnumClass.TransProcessEnum.SystemGeneratedTransaction
                    .DenominationFlag = 1
                    .SystemGenerated = 1
                    .BranchCode = BranchCode
                    .ScrollID = pScrollId
                    .TDBatchNumber = pTDBatchId
                    If pDebitAcNo > 0 Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If

                    .AcNo = pPostagePLAc
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .ServiceTaxVoucherInfo = PostSerTaxInfo
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            End If
        Catch ex As Exception
            ' Legs already inserted before a failure are not reversed here; the wrapped exception
            ' is rethrown to the caller.
            Throw LANVOVEXError(ex, "GenerateChargesVouchers", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Variant of GenerateChargesVouchers that nets the rebate off the commission, posts cash
    ''' clearing as cash credits, and works out the commission tax info at run time. Only the
    ''' income credits are posted: the receipt entries already carry the amount net of these charges.
    ''' </summary>
    Private Sub GenerateChargesVouchersAUCB(ByVal pDebitAcNo As Long, ByVal pCommPLAc As Long, ByVal pPostagePLAc As Long, ByVal pWorkingDate As Date, ByVal pScrollId As Integer, ByVal pTDBatchId As Integer)
        ' The charge calculator receives this string and the code reads it afterwards as the tax
        ' info for each credit voucher.
        Dim lSerTaxInfoStr As String = String.Empty
        Try
            ' The test uses the commission net of rebate. For example, commission 100 with rebate
            ' 30 posts 70, and a rebate of 100 or more posts no commission at all.
            If (reccommission - rebateamount) > 0 And pCommPLAc > 0 Then
                Dim objDailyTransactions As New bDailyTransactions
                With objDailyTransactions
                    .AcNo = pDebitAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnDate = pWorkingDate
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BillsClearing
                    .VoucherType = EnumClass.VoucherTypesEnum.BankVoucher
                    .TrnType = EnumClass.TransactionTypeEnum.Transfer
                    If rebateamount <> 0 Then
                        .Amount = reccommission - rebateamount
                    Else
                        .Amount = reccommission
                    End If
                    .Particulars = "Inward Bills Commission " & ibcnumber
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = 0
                    .ChequeDate = pWorkingDate
                    .Authorised = 1
                    .TrnProcessType = EnumClass.TransProcessEnum.SystemGeneratedTransaction
                    .DenominationFlag = 1
                    .SystemGenerated = 1
                    .BranchCode = BranchCode
                    .ScrollID = pScrollId
                    .TDBatchNumber = pTDBatchId

                    ' No insert has happened yet, so the debit fields above only seed the single
                    ' record written here, with its account switched to income.
                    .AcNo = pCommPLAc
                    ' For cash clearing, the income leg becomes a cash credit and TrnType is
                    ' overridden from Transfer to Cash. Every other cheque-by value keeps a
                    ' transfer credit.
                    If recchequeby = EnumClass.IBcChequeBy.CashClearing Then
                        .CrDr = EnumClass.TransactionNatureEnum.CashCredit
                        .TrnType = EnumClass.TransactionTypeEnum.Cash
                    Else
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                    End If
                    Dim objChargecalc As New bChargeCalc
                    ' The calculator is given the net commission as the charge and the bill amount
                    ' as the base, under the commission pattern and sub-pattern.
                    Call objChargecalc.GetRunTimeChgForPatternSubPattern(pDebitAcNo, EnumClass.ChargesTypeEnum.IBCCommission, Me.reccommissionpattern, Me.CommSubPattern, 0, Me.billamount, 0, 0, False, False, Me.reccommission - Me.rebateamount, 0, "", lSerTaxInfoStr, 0, False, 0, 0)
                    .ServiceTaxVoucherInfo = lSerTaxInfoStr
                    ' Clearing the string stops the postage credit from inheriting commission tax
                    ' info if the calculator leaves the value untouched.
                    lSerTaxInfoStr = ""
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            End If
            If recpostage > 0 And pPostagePLAc > 0 Then
                Dim objDailyTransactions As New bDailyTransactions
                With objDailyTransactions
                    .AcNo = pDebitAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnDate = pWorkingDate
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BillsClearing
                    .VoucherType = EnumClass.VoucherTypesEnum.BankVoucher
                    .TrnType = EnumClass.TransactionTypeEnum.Transfer
                    .Amount = recpostage
                    .Particulars = "Inward Bills Postage " & ibcnumber
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = 0
                    .ChequeDate = pWorkingDate
                    .Authorised = 1
                    .TrnProcessType = EnumClass.TransProcessEnum.SystemGeneratedTransaction
                    .DenominationFlag = 1
                    .SystemGenerated = 1
                    .BranchCode = BranchCode
                    .ScrollID = pScrollId
                    .TDBatchNumber = pTDBatchId

                    .AcNo = pPostagePLAc
                    If recchequeby = EnumClass.IBcChequeBy.CashClearing Then
                        .CrDr = EnumClass.TransactionNatureEnum.CashCredit
                        .TrnType = EnumClass.TransactionTypeEnum.Cash
                    Else
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                    End If

                    Dim objChargecalc As New bChargeCalc
                    ' Postage has no rebate netting: the full recpostage goes to the calculator
                    ' under the postage pattern and sub-pattern.
                    Call objChargecalc.GetRunTimeChgForPatternSubPattern(pDebitAcNo, EnumClass.ChargesTypeEnum.IBCPostage, Me.recpostagepattern, Me.PostageSubPattern, 0, Me.billamount, 0, 0, False, False, Me.recpostage, 0, "", lSerTaxInfoStr, 0, False, 0, 0)

                    .ServiceTaxVoucherInfo = lSerTaxInfoStr
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChargesVouchersAUCB", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the cheque is found for this branch, account and number, MarkPaid
    ''' succeeds and the update is saved. Otherwise it keeps the default False.
    ''' </summary>
    Public Function MarkChqPaid(ByVal pAcNo As Double, ByVal pChqNo As Integer) As Boolean
        Try
            Dim objCBook As New bChequeBook
            objCBook = New bChequeBook
            With objCBook
                If .GetRecordForTransaction((BranchCode), pAcNo, pChqNo, "") Then
                    If .MarkPaid(pChqNo) Then
                        MarkChqPaid = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If
                End If
            End With

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChqPaid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer, always limited to the current BranchCode, and returns that
    ''' DataTable unchanged.
    ''' </summary>
    Public Function fGetList(ByRef pList As EnumClass.EnIBcOperationType) As DataTable
        Try
            Dim objIBC As New dIBC
            objIBC = New dIBC
            fGetList = objIBC.fGetList(pList, BranchCode, 0)
            objIBC = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works in two stages. The bill is saved as IBcReal with the realising node and operator, then
    ''' reloaded and saved again as IBcRealPost, so the post stage works on what the first save
    ''' stored. The result is False when the first lookup or the final save fails. If the reload
    ''' finds nothing, the True set at the top is returned.
    ''' </summary>
    Public Function ChqRealisedFromClearing(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pibcnumber As Integer, ByVal pyear As Integer, ByVal pOperatorID As Integer, ByVal pNodeId As Integer, Optional ByVal pIsChqReturned As Boolean = False) As Boolean
        Try
            ChqRealisedFromClearing = True
            If GetRecord(pBranchCode, pBillCtrlCode, pibcnumber, pyear, Nothing) Then
                OperationType = EnumClass.EnIBcOperationType.IBcReal
                RealiseNode = pNodeId
                RealiseOperator = pOperatorID
                InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0)
                ' Reloading refreshes the class fields from the stored record before the post
                ' stage.
                If GetRecord(pBranchCode, pBillCtrlCode, pibcnumber, pyear, Nothing) Then

                    OperationType = EnumClass.EnIBcOperationType.IBcRealPost

                    ' A returned cheque is flagged both as returned and as return-authorised on
                    ' the same post update.
                    If pIsChqReturned = True Then
                        isChqReturnAuthorised = 1
                        isChqReturned = 1
                    End If

                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqRealisedFromClearing", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same two-stage pattern as ChqRealisedFromClearing. The bill is saved as
    ''' IBcReturn with the return operator and node, then reloaded and saved as Post. If the reload
    ''' finds nothing, the function still returns True.
    ''' </summary>
    Public Function ChqReturnedFromClearing(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pibcnumber As Integer, ByVal pyear As Integer, ByVal pOperatorID As Integer, ByVal pNodeId As Integer) As Boolean
        Try
            ChqReturnedFromClearing = True
            If GetRecord(pBranchCode, pBillCtrlCode, pibcnumber, pyear, Nothing) Then

                OperationType = EnumClass.EnIBcOperationType.IBcReturn
                returnoperator = pOperatorID
                returnnode = pNodeId
                InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0)
                If GetRecord(pBranchCode, pBillCtrlCode, pibcnumber, pyear, Nothing) Then

                    OperationType = EnumClass.EnIBcOperationType.Post
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, 0, 0) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqReturnedFromClearing", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Charges come from the default postage and commission patterns of the branch bills-control
    ''' record for ibctype, applied to remtamount. For example, if remtamount 10000 yields
    ''' commission 25 and postage 10, the outward bill receives recamount 10000, reccommission 25,
    ''' recadjustment 25 and recpostage 10.
    ''' </summary>
    Private Function MarkOBCAsRemitted(ByVal pBranchCode As Integer, ByVal pOBCBillType As Integer, ByVal pOBCNo As Integer, ByVal pOBCYear As Short) As Boolean
        Try
            Dim objobc As New bobc
            Dim objBillsControl As New bBillsControlBranch
            Dim objCharges As New bCommission
            objobc = New bobc
            objBillsControl = New bBillsControlBranch
            objCharges = New bCommission
            MarkOBCAsRemitted = True

            With objBillsControl
                ' The lookup uses the BranchCode field, not pBranchCode, and its result is not
                ' checked before the patterns are read.
                .GetRecord(BranchCode, ibctype)
            End With

            Dim commCharges As Decimal
            Dim postageCharges As Decimal
            Dim lBillAmount As Decimal

            lBillAmount = remtamount
            With objCharges
                postageCharges = .GetChargesAmount(EnumClass.ChargesPatternIdEnum.OBCPostage, objBillsControl.defpostagepattern, lBillAmount)

                commCharges = .GetChargesAmount(EnumClass.ChargesPatternIdEnum.OBCCommission, objBillsControl.defchargespattern, lBillAmount)
            End With


            With objobc
                .recbranch = BranchCode
                .RecDate = Me.FetchWorkingDate(BranchCode)
                .reccommission = commCharges
                .recpostage = postageCharges
                .recadjustment = commCharges
                .recamount = remtamount

                .recsupervisor = Supervisor
                .recoperator = Operator_Renamed
                .recnode = nodenumber
                .receiveauthorised = EnumClass.YesNoEnum.Yes

                ' This object's recbranch field is passed as the outward bill's branch. The
                ' method's result becomes the return value.
                If .fMarkOBCAsRecOnIBCRealise(recbranch, pOBCBillType, pOBCNo, pOBCYear) Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkOBCAsRemitted", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the data layer returns at least one row for this outward bill key, and
    ''' False for a null or empty table. With no As clause, the result is typed Object.
    ''' </summary>
    Private Function fIsOBCInIBC(ByVal pBranchCode As Integer, ByVal pOBCNo As Integer, ByVal pOBCYear As Integer, ByVal pObcType As Integer)
        Try
            Dim objIBC As New dIBC
            Dim objTable As New DataTable
            objIBC = New dIBC
            objTable = objIBC.fIsOBCInIBC(pBranchCode, pOBCNo, pOBCYear, pObcType)
            If objTable Is Nothing OrElse objTable.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsOBCInIBC", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes pCode straight to the data layer and returns its value.
    ''' </summary>
    Public Function GetBaseTypeFromBillscontrol(ByVal pCode As Integer) As Integer
        Try
            Dim objIBC As New dIBC
            GetBaseTypeFromBillscontrol = objIBC.GetBaseTypeFromBillscontrol(pCode)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeFromBillscontrol", g_modName)
        End Try
    End Function
    Public Function GetLcDetails(ByVal pLcNo As Double) As DataTable
        Try
            Dim objIBC As New dIBC
            GetLcDetails = objIBC.GetLcDetails(pLcNo)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLcDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Validates the outward bill against this inward bill. The bill must exist, its sending branch
    ''' must be the current BranchCode, and its bill date, amount and number must match. The first
    ''' mismatch sets a resource message in ErrorStr and returns False. A null or empty table
    ''' replaces ErrorStr, while the other failures append to it.
    ''' </summary>
    Private Function fIsOBCInOBC(ByVal pBranchCode As Integer, ByVal pOBCNo As Integer, ByVal pOBCYear As Integer, ByVal pObcType As Integer)
        Try
            Dim objobc As New dobc
            Dim objTable As New DataTable
            objobc = New dobc
            objTable = objobc.GetRecord(pBranchCode, pObcType, pOBCNo, pOBCYear, Nothing)
            If objTable Is Nothing Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0820")
                Return False
            ElseIf objTable.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0821")
                Return False
            Else
                ' A null sending branch and a different sending branch produce the same message,
                ' Msg0822.
                If IsDBNull(objTable.Rows(0)("sendbranchcode")) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0822")
                    Return False
                ElseIf objTable.Rows(0)("sendbranchcode") = BranchCode Then
                    ' Both sides are converted with CDate, so Date values with the same day but a
                    ' different time part still count as a mismatch.
                    If CDate(objTable.Rows(0)("BillDate")) <> CDate(BillDate) Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0823"), objTable.Rows(0)("BillDate"))
                        Return False
                    End If

                    ' Amounts must match exactly. A stored 1000.50 against an inward 1000.00
                    ' fails, and the message shows the stored amount.
                    If objTable.Rows(0)("billamount") <> billamount Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0824"), CStr(objTable.Rows(0)("billamount")))
                        Return False
                    End If

                    If objTable.Rows(0)("billnumber") <> billnumber Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0825")
                        Return False
                    End If
                    Return True
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0822")
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsOBCInOBC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Marks the outward bill held in recbranch, OBCType, OBCNumber and OBCYear as received through
    ''' an inward bill, using the branch's working date.
    ''' </summary>
    Private Function fMarkAsIBCRecInOBC() As Boolean
        Try
            Dim objobc As New bobc
            objobc = New bobc
            fMarkAsIBCRecInOBC = objobc.fMarkAsIBCRecInOBC(recbranch, OBCType, OBCNumber, OBCYear, Me.FetchWorkingDate(BranchCode))
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkAsIBCRecInOBC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds one outward-bill receive record from this inward bill's charges. The result starts as
    ''' True, so when the outward bill is not found, no record is written and True is still
    ''' returned.
    ''' </summary>
    Private Function fAddInOBCRecTable() As Boolean
        Try
            Dim objrec As New bOCCOBCReceive
            Dim objobc As New bobc
            Dim objCharges As New bCommission
            Dim obbd As New bBillsControlBranch
            Dim objbbank As New bBranchMaster
            Dim objbparam As New bBankParameters
            fAddInOBCRecTable = True
            objrec = New bOCCOBCReceive
            objobc = New bobc
            obbd = New bBillsControlBranch
            objbbank = New bBranchMaster
            objCharges = New bCommission

            objbparam = New bBankParameters
            If obbd.GetRecord(BranchCode, ibctype) Then
            End If

            ' The branch master is loaded so its Name can fill SendingBranchName. A failed lookup
            ' is not checked.
            If objbbank.GetRecord(BranchCode) Then
            End If

            With objCharges
            End With


            ' insert recs
            If objobc.GetRecord(recbranch, OBCType, OBCNumber, OBCYear) Then
                With objrec
                    .ReceiveBy = EnumClass.OccOBCRecBy.ClearingSettlement
                    .ReceiveDate = Me.FetchWorkingDate(BranchCode)
                    .BaseType = objobc.BaseType
                    .BranchCode = recbranch
                    .BillType = OBCType
                    .Number = OBCNumber
                    ' Bank parameters supply the year-end date and the bills-receivable GL account
                    ' used below.
                    objbparam.GetRecord()
                    ' ReceiveYear is the calendar year of the year-end date, so a year end falling
                    ' in year N gives N.
                    .ReceiveYear = Year(objbparam.YearEndDate)
                    .occamount = objobc.billamount
                    .Commission = reccommission
                    .Postage = recpostage
                    .Exchange = recadjustment
                    .Rebate = rebateamount
                    ' The credit is the outward bill amount minus every charge. For example, 10000
                    ' − 10 postage − 0 exchange − 25 commission − 5 rebate gives 9960, and
                    ' ReceiveAmount copies that figure.
                    .CreditAmount = objobc.billamount - recpostage - recadjustment - reccommission - rebateamount
                    .ReceiveAmount = .CreditAmount
                    .Operator_Renamed = Operator_Renamed
                    .realised = EnumClass.RealStatusEnum.IBRealised
                    .EntryNode = nodenumber
                    .GLAccount = objbparam.billsrecvglac
                    .AdviceDate = Me.FetchWorkingDate(BranchCode)
                    ' Val turns the schedule number from the bills-control branch record into a
                    ' number.
                    .schedulenumber = Val(GetSchFromCtrl(recbranch, OBCType, OBCNumber))
                    .SendingBranchCode = BranchCode
                    .SendingBranchName = objbbank.Name
                    .Operator_Renamed = Operator_Renamed
                    ' A returned cheque or a removal zeroes the charges and both amounts and flags
                    ' the record as returned. Rebate and occamount keep their values.
                    If isChqReturned = 1 Or OperationType = EnumClass.EnIBcOperationType.IBCRemove Then
                        .Postage = 0
                        .Exchange = 0
                        .Commission = 0
                        .CreditAmount = 0
                        .ReceiveAmount = 0
                        .returned = 1
                    End If
                    .OperationType = EnumClass.OCCOBCReceiveOperations.IBCClerance
                    ' SaveAll runs only after the insert succeeds.
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        .SaveAll()
                        Return True
                    Else
                        Return False
                    End If
                End With
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAddInOBCRecTable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the bills-control record by code, then the branch record for that code and branch,
    ''' and returns its obcadvSchNo. The result is Nothing when either lookup fails. With no As
    ''' clause, the result is typed Object.
    ''' </summary>
    Private Function GetSchFromCtrl(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pOCCNumber As Integer)
        Try
            Dim objcont As New bBillsControl
            Dim objcontbranch As New bBillsControlBranch
            Dim billtype As Short
            objcont = New bBillsControl
            objcontbranch = New bBillsControlBranch
            GetSchFromCtrl = Nothing
            With objcont
                If .GetRecord(pBillCtrlCode) Then
                    billtype = .Code
                    With objcontbranch
                        If .GetRecord(pBranchCode, billtype) Then
                            GetSchFromCtrl = .obcadvSchNo
                        End If
                    End With
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchFromCtrl", g_modName)
        End Try
    End Function
End Class
