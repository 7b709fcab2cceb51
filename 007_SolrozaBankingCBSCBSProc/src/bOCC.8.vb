' This code extends the bocc business class with OCC bill operations: an interest calculation with
' a minimum-charge floor, a status summary, due-date extension checks with a differential interest
' voucher, bills-limit usage updates, amortisation records, and the setup of interest application
' dates. Several thin query methods pass their filters straight to the docc data class and return
' its DataTable. Most other methods read instance fields such as Acno, BranchCode, BillCtrlType,
' interest, purchasedate, Days, ExtendedDays and InterestPrd, so the OCC record must be loaded
' into the object first. fPostDiffVoucher takes its amount from fGetIntAmt. Each method wraps any
' exception through LANVOVEXError with a method name and g_modName and rethrows it.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.docc
Partial Public Class bocc
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
#Region "Implementation"
    ''' <summary>
    ''' Builds one bAmortiseIntChg row for the current bill as a contra credit of type
    ''' AmortiseInterestWithChargeCutting and inserts it at once. The function has no declared
    ''' return type, so it returns Object, and the value is always Nothing. TotalAmount carries the
    ''' bill's whole interest, and CurrentAmount carries only pAmount, the slice for this period.
    ''' </summary>
    Private Function AddDataToAmortiseTable(ByVal pWorkingDate As Object, ByVal pVoucherNo As Integer, ByVal pIntReceivableAcNo As Double, ByVal pIntReceivePlAcNo As Double, ByVal pAmortiseDate As Object, ByVal pFromDt As Object, ByVal pToDt As Object, ByVal pAmount As Decimal)
        Dim bAI As bAmortiseIntChg
        Try
            bAI = New bAmortiseIntChg
            With bAI
                .TrnType = TransactionTypeEnum.AmortiseInterestWithChargeCutting
                .CrDr = TransactionType.ContraCredit
                .TrnDate = pWorkingDate
                .RefAcNo = Acno
                .VoucherNo = pVoucherNo
                .TotalAmount = interest
                .CurrentAmount = pAmount
                ' The slice is recorded against the interest-receivable account as the base and
                ' the interest P&L account as the target; the caller supplies both accounts.
                .BaseGlPlAc = pIntReceivableAcNo
                .ToGlPlAc = pIntReceivePlAcNo
                .TillDate = pAmortiseDate
                ' The day count is DateDiff in days, which counts from the start date up to but
                ' not including the end date. A period that begins on day 1 of a month and ends on
                ' day 31 shows "Days : 30". Both pFromDt and pToDt must convert with CDate.
                .Particulars = "Amortisation of Int. on OCC " & BillCtrlType & "/" & Number & "/" & OCCYear & " Period : " & pFromDt & " - " & pToDt & " Days : " & DateDiff(DateInterval.Day, CDate(pFromDt), CDate(pToDt))
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddDataToAmortiseTable", g_modName)
        Finally
            bAI = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes the used amount on the party's limit record by the bill amount. A purchase raises
    ''' it; when pIsReceived is True the amount is negated, so it lowers it. For example, with 10000
    ''' already used, a purchase of 2500 gives 12500, and a receipt of 2500 gives 7500.
    ''' </summary>
    Private Function fUpdateCPLimit(ByVal pPurchaseAmt As Double, Optional ByVal pIsReceived As Boolean = False) As Boolean
        Dim liPartyLimittype As BillLimitType
        Dim bLorder As bBillsLimit
        Try
            If pIsReceived Then
                pPurchaseAmt = pPurchaseAmt * -1
            Else
                pPurchaseAmt = pPurchaseAmt
            End If
            ' BaseType 1, 2 and 3 use the cash order limit, 6 uses the draft limit and 5 uses the
            ' bills limit. Any other value leaves liPartyLimittype at the enum's default zero
            ' value.
            Select Case BaseType
                Case 1, 2
                    liPartyLimittype = BillLimitType.CashOrderLimit
                Case 3
                    liPartyLimittype = BillLimitType.CashOrderLimit
                Case 6
                    liPartyLimittype = BillLimitType.DraftLimit
                Case 5
                    liPartyLimittype = BillLimitType.BillsLimit
            End Select
            bLorder = New bBillsLimit
            With bLorder
                .OpeartionType = BillLimitOperationType.UpdateLimitList
                'Get usedlimit of Ac No and Limit Type from or_limt table.
                If .GetRecord(Acno, liPartyLimittype, BranchCode) Then
                    .usedlimit = CDec(.usedlimit + pPurchaseAmt)
                    fUpdateCPLimit = .InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    fUpdateCPLimit = True
                End If
                ' SaveAll runs on both branches, after the update and also when no record was
                ' found.
                .SaveAll()
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fUpdateCPLimit", g_modName)
        Finally
            bLorder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the interest reserve can be brought back. A purchased bill whose working
    ''' date falls in or before the OCC year returns True without posting anything. Otherwise, if a
    ''' reserve for next year is set or interest is taken at maturity, the result comes from
    ''' fReverseForPreMatRec. In every other case the result is False.
    ''' </summary>
    Private Function fBringBackReserveEntry(ByVal pWorkDate As Object) As Boolean
        Dim bORESERVE As bOCCOBCIntAppl
        Try
            fBringBackReserveEntry = False
            bORESERVE = New bOCCOBCIntAppl
            ' The condition uses And, so Year(pWorkDate) is evaluated even when ispurchased is not
            ' 1. pWorkDate must therefore always convert to a date.
            If ispurchased = 1 And Year(pWorkDate) <= OCCYear Then
                fBringBackReserveEntry = True
            ElseIf IsReserveForNxtYear = 1 Or InterestPrd = OCCOBCIntPrd.MaturityInt Then
                fBringBackReserveEntry = bORESERVE.fReverseForPreMatRec(BranchCode, Acno, BillCtrlType, BaseType, IntReserveForNxtYear)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fUpdateCPLimit", g_modName)
        Finally
            bORESERVE = Nothing
        End Try
    End Function
#End Region

#Region "Public Function"
    ''' <summary>
    ''' This function is used to fetch the details of occ for a particular account.
    ''' </summary>
    ''' <param name="pAcNo">Account for which the data is to be fetched.</param>
    Public Function fFetchQueryDetails(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim ldoOCC As docc
        Try
            ldoOCC = New docc
            ' The account and the date range are passed through unchanged, and the data layer's
            ' table is returned as it is.
            Return ldoOCC.fFetchQueryDetails(pAcNo, pStartDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFetchQueryDetails ", g_modName)
        Finally
            ldoOCC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function computes the interest on purchase amount.
    ''' </summary>
    ''' <param name="pPurchaseAmt">Purchase amount.</param>
    ''' <param name="pIntRate">Interest rate.</param>
    ''' <param name="pDays">Interest Days.</param>
    ''' <returns>The interest amount, or the minimum interest if that is more.</returns>
    ''' <remarks>
    ''' 				The interest amount is computed taking cent as a base.
    ''' 				ON(INT AMT * INT RATE * DAYS/365)
    ''' 				It is then compared with the Minimum interest on cls for that control type. If minimum specified is more then the same is charged.</remarks>
    Public Function fGetIntAmt(ByVal pPurchaseAmt As Double, ByVal pIntRate As Double, ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Integer, ByVal pDays As Short) As Double
        Dim lpSetIntAmt As Double
        Dim lpSetMinAmt As Double
        Dim bOCC As bBillsControlBranch
        Try


            bOCC = New bBillsControlBranch
            ' Dividing by 36500 turns the percentage rate into a fraction and spreads it over a
            ' 365-day year. Adding 0.5 before Int rounds a positive amount half up to whole units.
            ' For example, 10000 at 12 for 30 days gives 98.63, plus 0.5 gives 99.13, and Int
            ' gives 99.
            lpSetIntAmt = Int(pPurchaseAmt * pIntRate * pDays / 36500.0 + 0.5)
            If bOCC.GetRecord(pBranchCode, pBillCtrlCode) Then
                ' A DBNull minimum, or a missing branch control record, counts as a minimum of 0,
                ' so the computed interest is returned unchanged.
                lpSetMinAmt = IIf(IsDBNull(bOCC.minintchqpur) = True, 0, bOCC.minintchqpur)
            Else
                lpSetMinAmt = 0
            End If

            If lpSetIntAmt > lpSetMinAmt Then
                Return lpSetIntAmt
            Else
                Return lpSetMinAmt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAmt ", g_modName)
        Finally
            bOCC = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Loads the bill by branch, control type, number and year, then builds a string of message
    ''' segments. Each segment ends with a pipe and covers, in order, authorisation, purchase with
    ''' its date, receipt with its date, and return. If no record is found, only the not-found
    ''' message is returned.
    ''' </summary>
    Public Function fGetQueryStatus(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Byte, ByVal pOCCNo As String, ByVal pOCCYear As Integer) As String

        Dim ldoOCC As docc
        Dim ldtTable As DataTable
        Dim lstrOCCStatus As String = ""
        Try
            ' GetRecord fills the instance fields that the checks below read, such as
            ' EntryAuthorised, ispurchased, Received and RecDate.
            If GetRecord(pBranchCode, pBillCtrlCode, pOCCNo, pOCCYear) Then
                If EntryAuthorised = 1 Then
                    lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg0896") & "|"
                Else
                    lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg0897") & "|"
                End If
                If ispurchased = 1 Then
                    lstrOCCStatus = lstrOCCStatus & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1133"), purchasedate) & "|"
                Else
                    lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg1134") & "|"
                End If
                If Received = 1 Then
                    lstrOCCStatus = lstrOCCStatus & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1135"), RecDate) & "|"
                Else
                    lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg1136") & "|"
                End If
                ' The return segment is added only when returned is non-zero and Status equals 10.
                ' The return date is appended after a space only when it is not DBNull.
                If returned <> 0 And Status = 10 Then
                    If Not IsDBNull(ReturnDate) Then
                        lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg1439") & " " & ReturnDate
                    Else
                        lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg1439")
                    End If
                    lstrOCCStatus = lstrOCCStatus & "|"
                End If
                'Check if party cancel bill is entered
                If CancelOperator <> 0 Then
                    ' This is an assignment, not an append, so once a cancellation operator is
                    ' recorded, the cancel message replaces every segment built above. The
                    ' authorised suffix is added only when cancelauthorise is 1.
                    lstrOCCStatus = GetBusinessMessage(BusinessResource.CommonResource, "Msg0903")
                    If cancelauthorise = 1 Then
                        lstrOCCStatus = lstrOCCStatus & GetBusinessMessage(BusinessResource.CommonResource, "Msg0904")
                    End If
                    lstrOCCStatus = lstrOCCStatus & "|"
                End If
            Else
                lstrOCCStatus = GetBusinessMessage(BusinessResource.CommonResource, "Msg0905") & "|"
            End If
            Return lstrOCCStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAmt", g_modName)
        Finally
            ldoOCC = Nothing
            ldtTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Always returns -1 and never assigns pReturnStr.
    ''' </summary>
    Public Function GetBookingUnAuthoList(ByRef pReturnStr As String) As Short
        Try
            Return -1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBookingUnAuthoList", g_modName)
        End Try
    End Function
    'Mark Despatch - Get records for display on mark despatch form
    Public Function MarkDespatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pForPreview As Boolean, ByRef pRecCnt As Integer, ByVal pOwnBr As Short, Optional ByVal pIsOrderbyNum As Boolean = True, Optional ByVal pFromOtherBankName As String = "", Optional ByVal pToOtherBankName As String = "", Optional ByVal pTerminalNumber As Short = 0, Optional ByVal sTypeList As String = "") As DataTable
        ' All the despatch filters are forwarded in the same order. pRecCnt is ByRef, so whatever
        ' the data layer assigns to it reaches the caller.
        Dim ldaAdapter As docc
        Try
            ldaAdapter = New docc
            Return ldaAdapter.MarkDespatch(pBranchCode, pOperator, pDespatchSchDate, pReDespatch, pSchTypeFrom, pSchTypeTo, PFromYear, pToYear, pFromNo, pToNo, pBillDateFrom, pBillDateTo, pPurchase, pNonPurchase, pFromSendBranch, pToSendBranch, pFromAmt, pToAmt, pForPreview, pRecCnt, pOwnBr, pIsOrderbyNum, pFromOtherBankName, pToOtherBankName, pTerminalNumber, sTypeList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDespatch", g_modName)
        Finally
            ldaAdapter = Nothing
        End Try
    End Function
    Public Function GetBatchForBr(ByVal pBranchCode As Integer, ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pOwnBr As Boolean, ByRef pRecCnt As Integer, Optional ByRef pBrCode As Integer = 0, Optional ByRef pBankName As String = "") As DataTable
        Dim ldaAdapter As docc
        Try
            ldaAdapter = New docc
            ' pRecCnt, pBrCode and pBankName are ByRef here, so values the data layer sets on them
            ' flow back through this wrapper to the caller.
            Return ldaAdapter.GetBatchForBr(pBranchCode, pReDespatch, pSchTypeFrom, pSchTypeTo, PFromYear, pToYear, pFromNo, pToNo, pBillDateFrom, pBillDateTo, pPurchase, pNonPurchase, pFromAmt, pToAmt, pOwnBr, pRecCnt, pBrCode, pBankName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBatchForBr", g_modName)
        Finally
            ldaAdapter = Nothing
        End Try
    End Function
    'Mark Despatch - Get records for display on mark despatch form
    Public Function DistinctBrForDispatch(ByVal pBranchCode As Integer, ByVal pOperator As Integer, ByVal pDespatchSchDate As Object, ByVal pReDespatch As Boolean, ByVal pSchTypeFrom As Short, ByVal pSchTypeTo As Short, ByVal PFromYear As Short, ByVal pToYear As Short, ByVal pFromNo As Integer, ByVal pToNo As Integer, ByVal pBillDateFrom As Object, ByVal pBillDateTo As Object, ByVal pPurchase As Boolean, ByVal pNonPurchase As Boolean, ByVal pFromSendBranch As Integer, ByVal pToSendBranch As Integer, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pOwnBr As Boolean, ByRef pRecCnt As Integer) As DataTable
        ' This is a pure pass-through to docc.DistinctBrForDispatch. pRecCnt is returned to the
        ' caller by reference.
        Dim ldaAdapter As docc
        Try
            ldaAdapter = New docc
            Return ldaAdapter.DistinctBrForDispatch(pBranchCode, pOperator, pDespatchSchDate, pReDespatch, pSchTypeFrom, pSchTypeTo, PFromYear, pToYear, pFromNo, pToNo, pBillDateFrom, pBillDateTo, pPurchase, pNonPurchase, pFromSendBranch, pToSendBranch, pFromAmt, pToAmt, pOwnBr, pRecCnt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DistinctBrForDispatch", g_modName)
        Finally
            ldaAdapter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The due date may be edited only while the bill is not yet received, meaning received is
    ''' DBNull or 0. A missing record sets ErrorStr to the not-found message, and received = 1 sets
    ''' ErrorStr to the already-received message with a pipe. Both of those return False.
    ''' </summary>
    Public Function IsOCCDueDtEditable(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal OCCNumber As Integer, ByVal pyear As Integer) As Boolean
        Dim lOCC As docc
        Dim ldtTable As DataTable
        Try
            lOCC = New docc
            ldtTable = lOCC.GetRecord(pBranchCode, pBillCtrlCode, OCCNumber, pyear, Nothing)
            If ldtTable.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1198")
                Return False
            Else
                ' OrElse stops the numeric comparison from running on a DBNull value. Any received
                ' value other than null, 0 or 1 matches neither branch, so the function returns
                ' its default of False and leaves ErrorStr unchanged.
                If IsDBNull(ldtTable.Rows(0).Item("received")) OrElse ldtTable.Rows(0).Item("received") = 0 Then
                    Return True
                ElseIf ldtTable.Rows(0).Item("received") = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1199") & "|"
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOCCCancalable", g_modName)
        Finally
            lOCC = Nothing
            ldtTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' An extension is valid only when ExtendedDays is positive and Days + ExtendedDays does not
    ''' exceed MaxExtDays from the bills control record. With Days 60 and a maximum of 90, an
    ''' extension of 30 passes because 90 is not more than 90, while 31 fails. If the control record
    ''' is missing, the maximum stays 0, so every positive extension fails.
    ''' </summary>
    Private Function IsValidDueDtChange() As Boolean
        Dim llngExtdDays As Short
        Dim bBillsCont As bBillsControl
        Dim ldtTable As DataTable
        Try
            bBillsCont = New bBillsControl
            If bBillsCont.GetRecord(BillCtrlType) Then
                llngExtdDays = bBillsCont.MaxExtDays
            End If
            If ExtendedDays <= 0 Then
                ' This message is appended to any existing ErrorStr. The message for exceeding the
                ' maximum below replaces ErrorStr instead.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1139") & "|"
                Return False
            ElseIf (Days + ExtendedDays) > llngExtdDays Then
                ErrorStr = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1140"), CStr(llngExtdDays)) & "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDueDtChange", g_modName)
        Finally
            bBillsCont = Nothing
            ldtTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts a two-leg differential interest voucher when a due-date change alters the interest
    ''' days. This applies only when interest is taken at maturity or the interest period is DBNull;
    ''' in any other case nothing is posted and the function returns False.
    ''' </summary>
    Private Function fPostDiffVoucher(ByVal pDiffDays As Short) As Boolean
        Dim lDiffDays As Short
        Dim lDrCr As Byte
        Dim lCrDr As Byte
        Dim lDiffAmount As Double
        Dim lNarration As String
        Dim lToGlPlAc As Double
        Dim bOCC As bBillsCommon
        Dim bBC As bBillsControl
        Try
            lDiffDays = pDiffDays
            ' IsDBNull is checked first, and OrElse skips the enum comparison for a null period.
            If IsDBNull(InterestPrd) OrElse InterestPrd = OCCOBCIntPrd.MaturityInt Then
                bOCC = New bBillsCommon
                bBC = New bBillsControl
                ' The amount is the interest on the purchase amount for the absolute day
                ' difference, taken from fGetIntAmt. The branch minimum-interest floor therefore
                ' also applies to this difference.
                lDiffAmount = fGetIntAmt(purchaseamount, interest, BranchCode, BillCtrlType, CType(Abs(lDiffDays), Short))
                ' A positive difference means more days. The party leg is then a contra credit and
                ' the interest P&L leg a contra debit, and a zero or negative difference swaps the
                ' two.
                If lDiffDays > 0 Then
                    'Increasing the days
                    lDrCr = TransactionType.ContraCredit
                    lCrDr = TransactionType.ContraDebit
                Else
                    lDrCr = TransactionType.ContraDebit
                    lCrDr = TransactionType.ContraCredit
                End If
                ' The narration shows ExtendedDays, not pDiffDays.
                lNarration = " Diff Int. voucher for " & ExtendedDays & " days  for Chq. No: " & Number
                ' If the bills control record is missing, lToGlPlAc stays 0 and the second leg is
                ' posted with account 0.
                If bBC.GetRecord(BillCtrlType) Then
                    lToGlPlAc = bBC.interestrecplac
                End If
                ' Both legs use the due-date operator, supervisor and authorising node, with the
                ' branch working date as both transaction and value date.
                fPostDiffVoucher = bOCC.PostDailyTrans(DueDtAuthoNode, lDiffAmount, lDrCr, lNarration, Acno, Number, FetchWorkingDate(BranchCode), TrnTypeGroup.BillsType, TransactionTypeEnum.OCCDiffInterest, 1, PostingModule.OCC, 0, BranchCode, DueDtSupervisor, DueDtOperator, DataUpdateEnum.Insert, "", 0, FetchWorkingDate(BranchCode), True, False, False, True, True, "", 0, Nothing, 0, False)
                ' fPostDiffVoucher is assigned again here, so the function's result reflects only
                ' this second posting.
                fPostDiffVoucher = bOCC.PostDailyTrans(DueDtAuthoNode, lDiffAmount, lCrDr, lNarration, lToGlPlAc, Number, FetchWorkingDate(BranchCode), TrnTypeGroup.BillsType, TransactionTypeEnum.OCCDiffInterest, 1, PostingModule.OCC, 0, BranchCode, DueDtSupervisor, DueDtOperator, DataUpdateEnum.Insert, "", 0, FetchWorkingDate(BranchCode), True, False, False, True, True, "", 0, Nothing, 0, False)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostDiffVoucher", g_modName)
        Finally
            bOCC = Nothing
            bBC = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the interest application dates. Only Payment or AdjustFull on an outstanding-type bill,
    ''' or Purchase, reach the period logic, and every other operation type exits at once. In each
    ''' handled period, AppliedInterest takes the bill's rate and LastIntDate takes the purchase
    ''' date.
    ''' </summary>
    Private Sub setIntApplDates()
        Dim IsInterestShown As Boolean = False
        Try
            Select Case OperationType
                Case EnOCCOperationType.Payment, EnOCCOperationType.AdjustFull
                    If BaseType = BillType.OutStandingType Then
                        IsInterestShown = True
                    End If
                Case EnOCCOperationType.Purchase
                    IsInterestShown = True
                Case Else
                    Exit Sub
            End Select
            If IsInterestShown Then
                'If the interest Specified Then
                If InterestPrd = OCCOBCIntPrd.MaturityInt Then
                    ' With maturity interest the next interest date equals the purchase date.
                    LastIntDate = purchasedate
                    NextIntDate = purchasedate
                    AppliedInterest = interest
                ElseIf InterestPrd = OCCOBCIntPrd.Monthly Then
                    AppliedInterest = interest
                    LastIntDate = purchasedate
                    'Next interestdate 
                    NextIntDate = Date.FromOADate(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)).ToOADate - CDbl(Format(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)), "dd")) + 1)
                    ' The next interest date is capped at maturity, which is the purchase date
                    ' plus Days.
                    If NextIntDate > purchasedate + Days Then
                        NextIntDate = purchasedate + Days
                    End If
                ElseIf InterestPrd = OCCOBCIntPrd.Quarterly Then
                    AppliedInterest = interest
                    LastIntDate = purchasedate
                    ' Adds three months, then subtracts the day of month of the date one month
                    ' ahead and adds 1. For a purchase on the 15th this gives the 1st of the third
                    ' month after the purchase month. The result is then capped at maturity like
                    ' the monthly case.
                    NextIntDate = Date.FromOADate(DateAdd(DateInterval.Month, 3, CDate(LastIntDate)).ToOADate - CDbl(Format(DateAdd(DateInterval.Month, 1, CDate(LastIntDate)), "dd")) + 1)
                    If NextIntDate > purchasedate + Days Then
                        NextIntDate = purchasedate + Days
                    End If
                ElseIf InterestPrd = OCCOBCIntPrd.HalfYearly Then
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "setIntApplDates", g_modName)
        Finally
        End Try
    End Sub
#End Region
End Class
