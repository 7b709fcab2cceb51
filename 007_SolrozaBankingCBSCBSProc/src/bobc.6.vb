' Business routines for bills held in partial class bobc. They cover reading and adjusting
' purchase/discount limits through bBillsLimit, building a query status text, and computing
' interest with a branch minimum, margin and discount interest. Query fetch and despatch marking
' are passed to the dobc data layer, due date changes are checked and their interest difference is
' posted through bBillsCommon, interest dates are set, and a bill is marked received. Instance
' fields such as Acno, BranchCode, BaseType and the loaded record's flags act as defaults and
' inputs, and ErrorStr carries "|"-separated messages. Every caught exception is rethrown through
' LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Resources
Imports System.Transactions
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class bobc
    Inherits BusinessCommon

#Region "Frequently used fields"

#End Region

#Region "This function returns available limit"

    ''' <summary>
    ''' Returns the remaining limit, sanctionlimit minus usedlimit, for one account, limit type and
    ''' branch, or 0 when no limit record exists. For example, a sanction of 500000 with 320000 used
    ''' gives 180000.
    ''' </summary>
    Private Function fGetBPBDLimit(Optional ByVal pAcNo As Double = 0, Optional ByVal pBaseType As EnumClass.EnOCCOBCBaseType = 0, Optional ByVal pIsReceived As Boolean = True, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pViewCombinedValue As Boolean = False) As Double

        Dim lBaseType As EnumClass.BillLimitType
        Dim objbLimit As bBillsLimit

        Try
            ' A zero account number or branch code falls back to the instance's Acno and
            ' BranchCode, so callers may omit them.
            If IsNothing(pAcNo) Or pAcNo = 0 Then
                pAcNo = Acno
            End If

            If IsNothing(pBranchCode) Or pBranchCode = 0 Then
                pBranchCode = BranchCode
            End If

            ' BP maps to the Purchase limit and BD to Discount. Any other base type leaves
            ' lBaseType at its default value.
            Select Case pBaseType
                Case EnumClass.EnOCCOBCBaseType.BP
                    lBaseType = EnumClass.BillLimitType.Purchase
                Case EnumClass.EnOCCOBCBaseType.BD
                    lBaseType = EnumClass.BillLimitType.Discount
            End Select
            ' The combined request overrides whatever the base type mapping chose.
            If pViewCombinedValue Then
                lBaseType = EnumClass.BillLimitType.Combined
            End If
            objbLimit = New bBillsLimit
            With objbLimit
                If .GetRecord(pAcNo, lBaseType, pBranchCode) Then
                    fGetBPBDLimit = CDbl(.sanctionlimit - .usedlimit)
                Else
                    fGetBPBDLimit = 0
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBPBDLimit", g_modName)
        Finally
            objbLimit = Nothing
            lBaseType = Nothing
        End Try

    End Function
#End Region

#Region "Update limit ON PURCHASE"

    ''' <summary>
    ''' Moves the used part of a bill limit by the purchase amount and saves it, returning the save
    ''' result. Account, base type and branch default to instance fields when passed as zero.
    ''' </summary>
    Private Function fUpdateBPBDLimit(ByVal pPurchaseAmt As Double, Optional ByVal pAcNo As Double = 0, Optional ByVal pBaseType As EnumClass.EnOCCOBCBaseType = 0, Optional ByVal pIsReceived As Boolean = True, Optional ByVal pBranchCode As Integer = 0) As Boolean

        Dim lBaseType As EnumClass.BillLimitType
        Dim objbLimit As bBillsLimit

        Try
            fUpdateBPBDLimit = True

            ' A received bill releases limit: the amount is negated so usedlimit drops. For
            ' example, 40000 used less a received 10000 gives 30000, while an unreceived purchase
            ' adds instead.
            If pIsReceived Then
                pPurchaseAmt *= -1
            End If

            If IsNothing(pAcNo) Or pAcNo = 0 Then
                pAcNo = Acno
            End If

            If IsNothing(pBaseType) Or pBaseType = 0 Then
                pBaseType = BaseType
            End If

            If IsNothing(pBranchCode) Or pBranchCode = 0 Then
                pBranchCode = BranchCode
            End If

            Select Case pBaseType
                Case EnumClass.EnOCCOBCBaseType.BP
                    lBaseType = EnumClass.BillLimitType.Purchase
                Case EnumClass.EnOCCOBCBaseType.BD
                    lBaseType = EnumClass.BillLimitType.Discount
            End Select

            objbLimit = New bBillsLimit
            With objbLimit
                ' With no limit record the method still returns True, so bills without limits pass
                ' without any update.
                If .GetRecord(pAcNo, lBaseType, pBranchCode) Then
                    .usedlimit += pPurchaseAmt
                    fUpdateBPBDLimit = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                Else
                    '*** To handle BILLS NOT using Limits
                    fUpdateBPBDLimit = True
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fUpdateBPBDLimit", g_modName)
        Finally
            objbLimit = Nothing
            lBaseType = Nothing
        End Try

    End Function
#End Region

#Region "Query Cheque no. status"

    ''' <summary>
    ''' Builds a "|"-separated status text for one bill from the record's authorisation, purchase,
    ''' receipt and cancellation flags, each part taken from the common business messages.
    ''' </summary>
    Public Function fGetQueryStatus(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Byte, ByVal pOBCNo As String, ByVal pOBCYear As Integer) As String
        Dim obc As dobc
        Dim dt As DataTable
        Dim ErrStr As String = ""

        Try
            obc = New dobc

            ' This GetRecord belongs to the instance; on success the flag fields read below are
            ' those of the found bill.
            If GetRecord(pBranchCode, pBillCtrlCode, pOBCNo, pOBCYear) Then
                If EntryAuthorised = 1 Then
                    ErrStr = ErrStr & "Entry authorised !!" & "|"
                    ErrStr = ErrStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0896") & "|"
                Else
                    ErrStr = ErrStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0897") & "|"
                End If

                If ispurchased = 1 Then
                    ErrStr = ErrStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1133"), purchasedate) & "|"
                Else
                    ErrStr = ErrStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1134") & "|"
                End If

                If isreceived = 1 Then
                    ErrStr = ErrStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1135"), RecDate) & "|"
                Else
                    ErrStr = ErrStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1136") & "|"
                End If

                ' On cancellation ErrStr is assigned, not appended, so the earlier authorised,
                ' purchased and received parts are dropped and only the cancel messages remain.
                If CancelOperator Then
                    ErrStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0903")
                    If CancelAuthorised = 1 Then
                        ErrStr = ErrStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0904")
                    End If
                    ErrStr = ErrStr & "|"
                End If

            Else
                '*** Cheque not found
                ErrStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0905") & "|"
            End If

            fGetQueryStatus = ErrStr

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetQueryStatus ", g_modName)
        Finally
            obc = Nothing
            dt = Nothing
        End Try
    End Function

#End Region

#Region "Fetch Query Details : Used Query Processing"

    Public Function fFetchQueryDetails(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim obc As dobc

        Try
            obc = New dobc
            ' The query rows for the account and date range come straight from the data layer; the
            ' dates are passed on as Object values.
            fFetchQueryDetails = obc.fFetchQueryDetails(pAcNo, pStartDate, pEndDate)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFetchQueryDetails", g_modName)
        Finally
            obc = Nothing
        End Try

    End Function

#End Region

#Region " Calculate int. amt "

    ''' <summary>
    ''' Simple interest at a yearly percentage over a 365-day year, rounded to a whole amount and
    ''' never below the branch's minimum cheque purchase interest.
    ''' </summary>
    Public Function fGetIntAmt(ByVal pPurchaseDiscAmt As Double, ByVal pIntRate As Double, ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Integer, ByVal pDays As Short) As Double
        Dim obcbr As bBillsControlBranch
        Dim CalcInt As Double, MinInt As Double


        Try
            obcbr = New bBillsControlBranch
            ' The 36500 divisor is 365 days times 100 for the percentage, and adding 0.5 before
            ' Int rounds half up. For example, 100000 at 12 for 30 days gives 986.30, plus 0.5 is
            ' 986.80, and Int gives 986.
            CalcInt = Int(pPurchaseDiscAmt * pIntRate * pDays / 36500 + 0.5)

            ' A missing branch control record or a DBNull minimum counts as a minimum of 0.
            If obcbr.GetRecord(pBranchCode, pBillCtrlCode) Then
                MinInt = IIf(IsDBNull(obcbr.minintchqpur), 0, obcbr.minintchqpur)
            Else
                MinInt = 0
            End If

            ' The larger of computed and minimum interest is returned, so a zero-day or zero-rate
            ' call still yields the minimum.
            If CalcInt > MinInt Then
                fGetIntAmt = CalcInt
            Else
                fGetIntAmt = MinInt
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAmt ", g_modName)
        Finally
            obcbr = Nothing
        End Try


    End Function
#End Region

#Region "CalculateMarginAndInt"

    ''' <summary>
    ''' Results come back through the ByRef parameters: margin, discount interest and the new
    ''' discount amount.
    ''' </summary>
    Public Function CalculateMarginAndInt(ByVal pSanctionAmt As Double, ByRef pDiscountAmt As Double, ByVal pMarginIntRate As Double, ByVal pDiscountIntRate As Double, ByVal pDiscDays As Short, ByRef pMarginAmt As Double, ByRef pDiscountIntAmt As Double) As Double

        Dim nMarginAmt As Double
        Dim nDiscountIntAmt As Double

        Try
            ' Margin is rate percent of the sanction, rounded to a whole number with Math.Round,
            ' which rounds halves to even. The formatted string converts back to Double under
            ' Option Strict Off.
            nMarginAmt = VB6.Format(System.Math.Round((Val(CStr(pMarginIntRate)) * Val(CStr(pSanctionAmt))) / 100), "")
            ' Interest uses the incoming pDiscountAmt, because it is overwritten only afterwards.
            ' For example, 90000 at 12 for 90 days is 10800 times 90/365, or 2663.01, which rounds
            ' to 2663.
            nDiscountIntAmt = VB6.Format(System.Math.Round(Val(CStr(pDiscountIntRate)) * Val(CStr(pDiscountAmt)) / 100 * (Val(CStr(pDiscDays)) / 365)), "#####0.00")
            pMarginAmt = nMarginAmt
            pDiscountIntAmt = nDiscountIntAmt
            ' The discount amount becomes sanction less margin. For example, 100000 with a margin
            ' rate of 10 gives a margin of 10000 and a discount amount of 90000.
            pDiscountAmt = pSanctionAmt - nMarginAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateMarginAndInt", g_modName)
        End Try

    End Function
#End Region

#Region " Mark Despatch "

    Public Function MarkDespatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, ByVal pBillDateFrom As Date, ByVal pBillDateTo As Date, ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pForPreview As Boolean, ByRef pRecCnt As Integer, ByVal pOwnBr As Boolean, Optional ByVal pIsOrderbyNum As Boolean = True, Optional ByVal pFromOtherBankName As String = "", Optional ByVal pToOtherBankName As String = "") As DataTable
        Dim obcData As dobc
        'Try code Added only for develloper easiness
        Try
            obcData = New dobc
            ' All filters are passed to the data layer unchanged, and pRecCnt is handed on by
            ' reference.
            MarkDespatch = obcData.MarkDespatch(pBranchCode, pOperator, pDespatchSchDate, pReDespatch, pSchTypeFrom, pSchTypeTo, PFromYear, pToYear, pFromNo, pToNo, pBillDateFrom, pBillDateTo, pPurchase, pNonPurchase, pFromSendBranch, pToSendBranch, pFromAmt, pToAmt, pForPreview, pRecCnt, pOwnBr, pIsOrderbyNum, pFromOtherBankName, pToOtherBankName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDespatch", g_modName)
        Finally
            obcData = Nothing
        End Try
    End Function

#End Region


#Region " OBC Due Date Change "

#Region "Public Methods"
    '' ******
    ''BOUser = Supervisor Authentication user used for the Operation
    '' *******

    Public Function IsOBCDueDtEditable(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal OCCNumber As Integer, ByVal pyear As Integer) As Boolean
        Dim objdobc As dobc
        Dim obcdt As DataTable
        Try
            ' A due date may be edited only while the bill is not yet received. A missing bill
            ' sets ErrorStr to Msg1137, replacing any earlier text.
            IsOBCDueDtEditable = True
            objdobc = New dobc
            obcdt = objdobc.GetRecord(pBranchCode, pBillCtrlCode, OCCNumber, pyear, Nothing)
            If obcdt.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1137")
                Return False
            End If
            ' OrElse stops the comparison with 0 from running on a DBNull value, and a null
            ' receipt flag counts as not received.
            If IsDBNull(obcdt.Rows(0).Item("isreceived")) OrElse obcdt.Rows(0).Item("isreceived") = 0 Then
                Return True
            ElseIf obcdt.Rows(0).Item("isreceived") = 1 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1138") & "|"
            End If
            ' A received flag of 1 adds Msg1138. Any other non-zero value also returns False, but
            ' with no message.
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOBCDueDtEditable", g_modName)
        Finally
            objdobc = Nothing
            obcdt = Nothing
        End Try

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Checks the extension in ExtendedDays against the bill control's MaxExtDays and appends any
    ''' failure message to ErrorStr.
    ''' </summary>
    Private Function IsValidDueDtChange() As Boolean
        Dim objbBillsControl As bBillsControl
        Dim MaxExtDays As Short
        Dim resultdt As DataTable
        Try
            objbBillsControl = New bBillsControl
            ' If no bill control record is found, MaxExtDays stays 0 and every positive extension
            ' then fails the limit check.
            If objbBillsControl.GetRecord(BillCtrlType) Then
                MaxExtDays = objbBillsControl.MaxExtDays
            End If
            If ExtendedDays <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1139") & "|"
                Return False
            ElseIf duedays + ExtendedDays > MaxExtDays Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1140"), MaxExtDays) & "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDueDtChange", g_modName)
        Finally
            objbBillsControl = Nothing
            resultdt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts the interest for a change in days as two balancing daily transactions: one on the
    ''' bill's account Acno and one on the interest holder from the bill control.
    ''' </summary>
    Private Function fPostDiffVoucher(ByVal pDiffDays As Short) As Boolean
        Dim objBillsCommon As bBillsCommon
        Dim objbBillsControl As bBillsControl

        Try
            fPostDiffVoucher = True   'Will be reset in PostDailyTrans, if something wrong
            objBillsCommon = New bBillsCommon
            objbBillsControl = New bBillsControl

            'Debit is DD + Int or Cheque + Int - Chrgs
            'Debit second holder in tbl_Bills_control
            'Credit int hol
            Dim intAmt As Double
            Dim nDiffDays As Short = pDiffDays
            Dim drtype As Byte, crtype As Byte

            ' Interest is computed on the absolute day count, so fGetIntAmt's branch minimum
            ' applies here as well.
            intAmt = fGetIntAmt(purchaseamount, InterestRate, BranchCode, BillCtrlType, Math.Abs(nDiffDays))
            ' A positive difference debits with DE and credits with CI. Zero or a negative
            ' difference swaps the two types, so an extension and a reduction post in opposite
            ' directions.
            If nDiffDays > 0 Then
                drtype = EnumClass.EnOBCDrCr.DE
                crtype = EnumClass.EnOBCDrCr.CI
            Else
                drtype = EnumClass.EnOBCDrCr.CI
                crtype = EnumClass.EnOBCDrCr.DE
            End If

            '** Particulars for being entered here
            Dim OBCparticulars As String
            ' The particulars text combines the extended days and the bill number through message
            ' Msg1141.
            OBCparticulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1141"), ExtendedDays, Number)
            Dim intHol As Double

            'Get Second Holder and Interest Revenue Holder
            If objbBillsControl.GetRecord(BillCtrlType) Then
                ' intHol stays 0 when the bill control record is absent.
                intHol = objbBillsControl.interestrecplac
            End If

            'Post Transactions Int. Revenue DB
            With objBillsCommon
                ' First leg: the interest against the bill account, dated the branch working date,
                ' under the supervisor, operator and node recorded for the due date change.
                fPostDiffVoucher = .PostDailyTrans(DueDtAuthoNode, intAmt, drtype, _
                                   OBCparticulars, _
                                   Acno, Number, _
                                   FetchWorkingDate(BranchCode), _
                                   EnumClass.SpaceEnum.OBC, EnumClass.SpaceEnum.CHN, _
                                   EnumClass.ChannelEnum.Normal, _
                                   EnumClass.VouEnum.OBC_VCH_CLEAR, _
                                   0, BranchCode, _
                                   DueDtSupervisor, DueDtOperator, EnumClass.InstrumentType.SystemGenerated, "", 0, FetchWorkingDate(BranchCode), _
                                   True, False, False, True, True, "", 0, Nothing, 0, False)
            End With

            'Post Transs Int Holder 
            With objBillsCommon
                ' Second leg: the same amount with the opposite type on the interest holder.
                ' fPostDiffVoucher ends up holding this call's result.
                fPostDiffVoucher = .PostDailyTrans(DueDtAuthoNode, intAmt, crtype, _
                                   OBCparticulars, intHol, _
                                   Number, FetchWorkingDate(BranchCode), _
                                   EnumClass.SpaceEnum.OBC, EnumClass.SpaceEnum.CHN, _
                                   EnumClass.ChannelEnum.Normal, _
                                   EnumClass.VouEnum.OBC_VCH_CLEAR, _
                                   0, BranchCode, _
                                   DueDtSupervisor, DueDtOperator, EnumClass.InstrumentType.SystemGenerated, "", 0, FetchWorkingDate(BranchCode), _
                                   True, False, False, True, True, "", 0, Nothing, 0, False)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostDiffVoucher", g_modName)
        Finally
            objBillsCommon = Nothing
            objbBillsControl = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the interest application dates and applied interest for a bill, but only during entry,
    ''' purchase or due date change with BaseType 2. Other cases leave the fields unchanged.
    ''' </summary>
    Private Sub setIntApplDates()
        Try
            Select Case OperationType
                Case EnumClass.EnOBCOperationType.Entry, EnumClass.EnOBCOperationType.Purchase, EnumClass.EnOBCOperationType.DueDateChange
                    If BaseType = 2 Then
                        ' Interest taken at purchase or maturity starts and ends on the purchase
                        ' date, and the full InterestAmount counts as applied.
                        If InterestPrd = EnumClass.OCCOBCIntPrd.OnPurchaseMaturity Then
                            LastIntDate = purchasedate
                            NextIntDate = purchasedate
                            AppliedInterest = InterestAmount
                        ElseIf InterestPrd = EnumClass.OCCOBCIntPrd.Monthly_Hal4monthly Then
                            AppliedInterest = InterestAmount
                            LastIntDate = purchasedate
                            ' Next date is the first of the month after purchase: add one month,
                            ' subtract that date's day of month, then add one. For example, 15 Mar
                            ' gives 15 Apr, minus 15 plus 1 is 1 Apr.
                            NextIntDate = Date.FromOADate(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)).ToOADate() - CDbl(VB6.Format(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)), "dd")) + 1)
                            ' The next interest date is capped at purchasedate plus duedays. For
                            ' example, a 10-day bill bought on 15 Mar gets 25 Mar, not 1 Apr.
                            If NextIntDate > (purchasedate + duedays) Then
                                NextIntDate = purchasedate + duedays
                            End If
                        ElseIf InterestPrd = EnumClass.OCCOBCIntPrd.Monthly_Qrt4monthly Then
                            AppliedInterest = InterestAmount
                            LastIntDate = purchasedate
                            ' Adds three months but subtracts the day of month of the one-month
                            ' date. For example, 15 Mar gives 15 Jun minus 15 plus 1, or 1 Jun,
                            ' again capped at maturity.
                            NextIntDate = Date.FromOADate(DateAdd(DateInterval.Month, 3, CDate(LastIntDate)).ToOADate() - CDbl(VB6.Format(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)), "dd")) + 1)
                            If NextIntDate > (purchasedate + duedays) Then
                                NextIntDate = purchasedate + duedays
                            End If

                        ElseIf InterestPrd = EnumClass.OCCOBCIntPrd.OnAlreadyAdded Then

                        End If
                    End If

            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "setIntApplDates", g_modName)
        End Try


    End Sub

#End Region

#End Region

#Region "Mark the OBC as recieved on IBC realisation"

    ''' <summary>
    ''' Loads the bill and, if it is found, marks it received using this instance's receipt fields,
    ''' then saves the row through dobc. When the bill is not found it returns False.
    ''' </summary>
    Public Function fMarkOBCAsRecOnIBCRealise(ByVal pObcBranchCode As Integer, ByVal pOBCBillType As Short, ByVal pOBCNo As Integer, ByVal pOBCYear As Short) As Boolean
        Dim objbOBC As dobc
        Try
            objbOBC = New dobc
            If GetRecord(pObcBranchCode, pOBCBillType, pOBCNo, pOBCYear) Then
                With rsMain
                    If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                        .Rows(0).Item("isreceived") = EnumClass.OCCOBCReceipt.Received
                        ' Zero or empty receipt values are stored as DBNull rather than 0 or "".
                        ' IIf evaluates both branches, so each field must be readable even when it
                        ' ends up null.
                        .Rows(0).Item("recbank") = IIf(recbank = 0, DBNull.Value, recbank)
                        .Rows(0).Item("recbranch") = IIf(recbranch = "", DBNull.Value, recbranch)
                        .Rows(0).Item("chqddno") = IIf(chqddno = "", DBNull.Value, chqddno)
                        .Rows(0).Item("chqdddate") = IIf(IsDateNull(chqdddate), DBNull.Value, chqdddate)
                        .Rows(0).Item("reccommission") = IIf(reccommission = 0, DBNull.Value, reccommission)
                        .Rows(0).Item("recpostage") = IIf(recpostage = 0, DBNull.Value, recpostage)
                        .Rows(0).Item("recadjustment") = IIf(recadjustment = 0, DBNull.Value, recadjustment)
                        .Rows(0).Item("recamount") = IIf(recamount = 0, DBNull.Value, recamount)
                        ' The receipt date is always the branch's current working date, not the
                        ' instance's RecDate.
                        .Rows(0).Item("recdate") = FetchWorkingDate(pObcBranchCode)
                        .Rows(0).Item("recsupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
                        .Rows(0).Item("recoperator") = IIf(recoperator = 0, DBNull.Value, recoperator)
                        .Rows(0).Item("recremark") = IIf(recremark = "", DBNull.Value, recremark)
                        .Rows(0).Item("recnode") = IIf(recnode = 0, DBNull.Value, recnode)
                        .Rows(0).Item("schedulealpha") = IIf(schedulealpha = "", DBNull.Value, schedulealpha)
                        .Rows(0).Item("schedulenumber") = IIf(schedulenumber = 0, DBNull.Value, schedulenumber)
                    End If
                End With
                ' The whole loaded row set rsMain is saved, so its other columns are written back
                ' as they were loaded.
                If objbOBC.InsertUpdateRecord(rsMain) Then
                    fMarkOBCAsRecOnIBCRealise = True
                Else
                    fMarkOBCAsRecOnIBCRealise = False
                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkOBCAsRecOnIBCRealise", g_modName)
        Finally
            objbOBC = Nothing
        End Try
    End Function

#End Region

End Class
