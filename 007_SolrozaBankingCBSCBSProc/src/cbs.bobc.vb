' Posts the ledger entries for discounting or purchasing an outward bill for collection within the
' bobc business class. fAcEntriesOnBDAndBP first loads the bank parameters and the bill control
' record. It then uses one bBillsCommon instance to post a chain of daily transactions: the
' discount or purchase amount against the customer and its GL, the charges recovered from the
' customer, each charge to its own account, and the interest. Each step runs only if every earlier
' one succeeded, and most failures append a resource message to ErrorStr. When a purchased bill
' matures after the year end, AddDataToProvTable and AddDataToAmortiseTable also record the
' interest that falls beyond it.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class bobc
    Inherits BusinessCommon

#Region "Methods -- Private"
    ''' <summary>
    ''' Returns True only when every posting it attempts succeeds. pEntriesFor 1 posts the discount
    ''' pair and 2 posts the purchase pair. Any other value leaves fbSuccess False, so nothing
    ''' further is posted and False is returned.
    ''' </summary>
    Private Function fAcEntriesOnBDAndBP(ByVal pEntriesFor As Byte) As Boolean
        Dim fbSuccess As Boolean
        Dim iNeedToPassId As Decimal
        Dim filedrate As Double
        ' sDate starts as "" and keeps that value if neither purchasedate nor discountdate is set,
        ' so the interest posting would then receive an empty date.
        Dim sDate As Object
        Dim inputdate As Object
        Dim NoOfDaysPassdOver As Int16
        Dim totalprovamt As Decimal
        Dim Provamt As Double
        Dim cBBC As bBillsCommon
        Dim cBC As bBillsControl
        Dim BP As bBankParameters

        sDate = ""
        Try
            cBBC = New bBillsCommon
            cBC = New bBillsControl
            BP = New bBankParameters
            ' YearEndDate from the bank parameters drives the split of purchase interest across
            ' the year end further down.
            BP.GetRecord()
            With cBC
                ' This record supplies every GL and P&L account number used below. If it is not
                ' found, nothing is posted and False is returned.
                If (.GetRecord(BillCtrlType)) Then
                    If (pEntriesFor = 1) Then 'Disc
                        ' The first discount leg posts DiscountAmount with code 3 to the customer
                        ' account Acno. The matching code 6 leg to the discount GL is posted only
                        ' if this one succeeds.
                        fbSuccess = cBBC.PostDailyTrans(nodenumber, DiscountAmount, 3, "By OBC Disc. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                           Acno, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                           Operator_Renamed, Operator_Renamed, 1, "BP", 0, _
                                           IIf(IsDateNull(chqdddate), "", chqdddate))
                        If Not fbSuccess Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1127"), Acno)
                        Else
                            ' filedrate holds the account number passed to each GL or P&L posting
                            ' and is reassigned before every such leg.
                            filedrate = .discountglac
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, DiscountAmount, 6, "By OBC Purc. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                  filedrate, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                                   Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                                   IIf(IsDateNull(chqdddate), "", chqdddate))
                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1128"), Acno)
                            End If
                        End If

                    ElseIf (pEntriesFor = 2) Then 'purchase
                        ' The purchase path mirrors the discount path, using PurchaseAmount and
                        ' the purchase GL instead.
                        fbSuccess = cBBC.PostDailyTrans(nodenumber, PurchaseAmount, 3, "By OBC Purc. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                         Acno, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                         Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                         IIf(IsDateNull(chqdddate), "", chqdddate))
                        If Not fbSuccess Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1127"), Acno)
                        Else
                            filedrate = .purchaseglac
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, PurchaseAmount, 6, "By OBC Purc. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                  filedrate, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                                   Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                                   IIf(IsDateNull(chqdddate), "", chqdddate))
                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1129"), filedrate)
                            End If
                        End If

                    End If


                    If fbSuccess Then
                        ' The charges recovered from the customer go in one code 6 posting on
                        ' Acno. For example, Commission 50, Postage 10 and Adjustment 0 give 60,
                        ' plus InterestAmount when interest runs to the bill period. A failure
                        ' here sets fbSuccess False without adding a message.
                        Provamt = Commission + Postage + Adjustment
                        'If interest is earned to date then consider interestamount also
                        If InterestPrd = EnumClass.OCCOBCIntPrd.IntPrdToBills Then
                            Provamt = Provamt + InterestAmount
                        End If

                        If Provamt > 0 Then
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, Provamt, 6, "By OBC Purc. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                              Acno, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                               Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                               IIf(IsDateNull(chqdddate), "", chqdddate))
                        End If
                    End If
                    If fbSuccess Then
                        ' Each charge is then posted separately with code 3 to its own account. A
                        ' charge is skipped when it is zero or negative, but every step is still
                        ' gated on fbSuccess.
                        filedrate = .commincomeplac 'commission income ac
                        If Commission > 0 Then
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, Commission, 3, "By OBC Commission " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                    filedrate, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                                    Operator_Renamed, Operator_Renamed, 1, "BP", 0, _
                                                    IIf(IsDateNull(chqdddate), "", chqdddate))
                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1130"), filedrate)
                            End If
                        End If
                    End If

                    If fbSuccess Then
                        filedrate = .postageincomeplac 'postage received ac
                        If Postage > 0 Then
                            ' Unlike the other postings, this one passes chqdddate as is, along
                            ' with an extra True argument.
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, Postage, 3, "By OBC Postage " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                    filedrate, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                                    Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                                    chqdddate, True)
                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1131"), filedrate)
                            End If
                        End If
                    End If

                    If fbSuccess Then
                        filedrate = .negochgplac 'adjustment ac
                        If Adjustment > 0 Then
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, Adjustment, 3, "By OBC Adjust. " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                    filedrate, Number, OBCdate, 3, 3, 1, 102, 0, BranchCode, _
                                                    Operator_Renamed, Operator_Renamed, 1, "CP", 0, _
                                                    IIf(IsDateNull(chqdddate), "", chqdddate))
                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1132"), filedrate)
                            End If
                        End If
                    End If

                    If fbSuccess Then
                        filedrate = .interestrecplac 'interest income ac
                        ' Interest income is posted here only when InterestPrd is 0.
                        If InterestAmount > 0 And InterestPrd = 0 Then

                            If Not IsDateNull(purchasedate) Then
                                ' Maturity is purchasedate plus purchasedays. When maturity falls
                                ' on or after the bank's year end, the interest for the days
                                ' beyond year end is split out.
                                If DateAdd(DateInterval.Day, purchasedays, purchasedate) >= BP.YearEndDate Then
                                    inputdate = DateAdd(DateInterval.Day, purchasedays, purchasedate)
                                    ' Example: with purchasedays 90 and year end 60 days after
                                    ' purchasedate, maturity is 30 days past year end, so this
                                    ' gives 30. With InterestAmount 900 the per-day interest is
                                    ' 10, so totalprovamt is 300. The day difference must fit in
                                    ' Int16.
                                    NoOfDaysPassdOver = CShort(CDate(inputdate).ToOADate - CDate(BP.YearEndDate).ToOADate)
                                    totalprovamt = (InterestAmount / purchasedays) * NoOfDaysPassdOver
                                    ' The excess is stored as next-year interest and as an
                                    ' amortisation entry from maturity to year end. The entry uses
                                    ' the voucher number of cBBC's latest posting.
                                    AddDataToProvTable(NoOfDaysPassdOver, totalprovamt, BP.YearEndDate)
                                    AddDataToAmortiseTable(purchasedate, cBBC.VoucherNo, .IntReceivable, .interestrecplac, iNeedToPassId, inputdate, BP.YearEndDate, totalprovamt)
                                    ' The day counter is reused for the DateDiff from year end to
                                    ' purchasedate. iNeedToPassId becomes the per-day interest
                                    ' times that signed count.
                                    NoOfDaysPassdOver = DateDiff(DateInterval.Day, BP.YearEndDate, purchasedate)
                                    iNeedToPassId = (InterestAmount / purchasedays) * NoOfDaysPassdOver
                                Else
                                    ' When the bill matures before year end, the whole interest
                                    ' amount is posted now.
                                    iNeedToPassId = InterestAmount
                                End If
                            End If

                            filedrate = .interestrecplac 'interest income ac

                            ' The value date is purchasedate if set, else discountdate. In the
                            ' discountdate case the full InterestAmount is posted, because the
                            ' year-end split applies only to purchases.
                            If IsDateNull(purchasedate) Then
                                If Not IsDateNull(discountdate) Then
                                    sDate = CDate(discountdate)
                                    iNeedToPassId = InterestAmount
                                End If
                            Else
                                sDate = CDate(purchasedate)
                            End If

                            ' Posts iNeedToPassId with code 3 to the interest income account. On
                            ' failure, the message comes from cBBC.ErrorStr rather than from a
                            ' resource.
                            fbSuccess = cBBC.PostDailyTrans(nodenumber, iNeedToPassId, 3, "By OBC Purc. Interest " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                            filedrate, Number, sDate, 3, 3, 1, 102, 0, BranchCode, _
                                                            Operator_Renamed, Operator_Renamed, 1, "", 0, _
                                                            chqdddate, True, False, False, True, True)

                            If Not fbSuccess Then
                                ErrorStr = ErrorStr & cBBC.ErrorStr
                            End If

                            If fbSuccess Then
                                ' Only when a year-end excess was computed is that amount posted
                                ' with code 3 to the interest receivable account, using the same
                                ' value date.
                                If totalprovamt <> 0 Then
                                    filedrate = .IntReceivable 'interest receivable ac
                                    If IsDateNull(purchasedate) Then
                                        If Not IsDateNull(discountdate) Then
                                            sDate = CDate(discountdate)
                                        End If
                                    Else
                                        sDate = CDate(purchasedate)
                                    End If

                                    fbSuccess = cBBC.PostDailyTrans(nodenumber, totalprovamt, 3, "By OBC Purc. Forward Interest " & BillCtrlType & " - " & Number & " - " & OBCdate, _
                                                                    filedrate, Number, sDate, 3, 3, 1, 102, 0, BranchCode, _
                                                                    Operator_Renamed, Operator_Renamed, 1, "", 0, _
                                                                    chqdddate, True, False, False, True, True)
                                    If Not fbSuccess Then
                                        ErrorStr = ErrorStr & cBBC.ErrorStr
                                    End If


                                End If

                            End If
                        End If
                    End If
                End If
            End With

            ' Returns False if the control record was missing, since fbSuccess is never set in
            ' that case.
            fAcEntriesOnBDAndBP = fbSuccess
        Catch ex As Exception
            ' Any exception is rethrown wrapped with the method name and the module name.
            Throw LANVOVEXError(ex, "fAcEntriesOnBDAndBP", g_modName)
        Finally
            cBBC = Nothing
            cBC = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills a new row from the table returned by getNxtYrIntData with the bill number, year,
    ''' control type, excess days, excess amount and year-end date. It returns whatever
    ''' InsertUpdateNxtYrInt returns; with no declared return type, that result is an Object.
    ''' </summary>
    Private Function AddDataToProvTable(ByVal pDays As Int16, ByVal pAmt As Decimal, ByVal pYrEndDt As Object)
        Dim dt As DataTable
        Dim dr As DataRow
        Dim dOBC As Solroza.Banking.CBS.CBSData.dobc

        Try
            dOBC = New Solroza.Banking.CBS.CBSData.dobc
            dt = dOBC.getNxtYrIntData

            With dt
                dr = dt.NewRow()
                dr("BillNo") = Number
                dr("BillCtrlType") = OBCYear
                dr("billyear") = BillCtrlType
                dr("NoOfDaysInExcess") = pDays
                dr("ExcessAmount") = pAmt
                ' A null year-end date is stored as DBNull.
                dr("YearEndDate") = IIf(IsDateNull(pYrEndDt), System.DBNull.Value, pYrEndDt)
            End With

            AddDataToProvTable = dOBC.InsertUpdateNxtYrInt(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddDataToProvTable", g_modName)
        Finally
            dt = Nothing
            dOBC = Nothing
            dr = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds an amortisation record with TrnType 21 and CrDr 6, carrying the full InterestAmount
    ''' as the total and pAmount as the current portion. The record moves the amount from the
    ''' receivable account to the income P&amp;L account up to pToDt. It is inserted and the
    ''' InsertUpdateRecord result is returned.
    ''' </summary>
    Private Function AddDataToAmortiseTable(ByVal pWorkingDate As Object, ByVal pVoucherNo As Integer, ByVal pIntReceivableAcNo As Double, ByVal pIntReceivePlAcNo As Double, ByVal pAmortiseDate As Object, ByVal pFromDt As Object, ByVal pToDt As Object, ByVal pAmount As Decimal)
        Dim AmortISE_INT As bAmortiseIntChg
        Dim dt As DataTable

        Try
            AmortISE_INT = New bAmortiseIntChg

            With AmortISE_INT
                .TrnType = 21
                .CrDr = 6
                .TrnDate = pWorkingDate
                .RefAcNo = Acno
                .VoucherNo = pVoucherNo
                .TotalAmount = InterestAmount
                .CurrentAmount = pAmount
                .BaseGlPlAc = pIntReceivableAcNo
                .ToGlPlAc = pIntReceivePlAcNo
                .TillDate = pToDt
                ' The particulars text names the bill and the period, and its day count is the
                ' DateDiff from pFromDt to pToDt.
                .Particulars = "Amortisation of Int. on OCC " & BillCtrlType & "/" & Number & "/" & OBCYear & " Period : " & pFromDt & " - " & pToDt & " Days : " & DateDiff(DateInterval.Day, pFromDt, pToDt)
            End With

            AddDataToAmortiseTable = AmortISE_INT.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

        Catch ex As Exception
            ' Exceptions are rethrown wrapped with the method name and the module name, as in the
            ' other methods.
            Throw LANVOVEXError(ex, "AddDataToAmortiseTable", g_modName)
        Finally
            dt = Nothing
            AmortISE_INT = Nothing
        End Try

    End Function

#End Region

End Class
