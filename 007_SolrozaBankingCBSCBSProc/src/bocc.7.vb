' Posts the ledger entries for purchasing the cheque on the current bill, identified by
' BillCtrlType and Number, through a chain of bBillsCommon.PostDailyTrans calls. Each call is
' attempted only while every earlier one succeeded. Account heads come from the bBillsControl
' record for BillCtrlType; amounts, dates, branch and operator come from this instance's fields.
' When interest on a non-term-deposit bill runs past the bank's YearEndDate, the interest is
' split: the part beyond year end goes to AddDataToProvTable and a separate receivable head, and
' the first-year part goes to AddDataToAmortiseTable and the interest receivable head. Failures
' append resource messages, each ended with '|', to ErrorStr and make the result False.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Resources

Partial Public Class bocc
   Inherits BusinessCommon

   ''' <summary>
   ''' Returns True only when every posting it attempted succeeded. If the control record cannot be
   ''' read, it returns False without adding anything to ErrorStr, because the result is never
   ''' assigned.
   ''' </summary>
   Private Function fAcEntriesOnChqPurchase() As Boolean
      ' Both stay 0 unless the year-end split below runs. A nonzero IntDisToNxtYr is the only
      ' thing that triggers the forward-interest posting at the end.
      Dim IntDisToNxtYr, IntForPrevYr As Decimal
      Dim bBillsCom As bBillsCommon
      Dim bBillsCtrl As bBillsControl
      Dim bBnkParam As bBankParameters
      Try
         bBillsCom = New bBillsCommon
         bBillsCtrl = New bBillsControl
         bBnkParam = New bBankParameters
         ' Supplies YearEndDate, which is used only by the year-end interest split further down.
         bBnkParam.GetRecord()

         With bBillsCtrl
            ' Every posting needs account heads from this control record, so nothing is posted
            ' when it is not found. The first two postings move purchaseamount with code 3 to the
            ' customer account Acno, carrying the cheque number chqddno, and then with code 6 to
            ' the control record's purchaseglac.
            If .GetRecord(BillCtrlType) Then
               'By OCC Purc. - 7460 - 1225 - 25 - 17.06.2009
               fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                           purchaseamount, _
                                           3, _
                                           "By OCC Purc. " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                           Acno, _
                                           Number, _
                                           purchasedate, _
                                           2, _
                                           3, _
                                           1, _
                                           101, _
                                           0, _
                                           BranchCode,
                                           Operator_Renamed,
                                           Operator_Renamed,
                                           1, "CP",
                                           chqddno,
                                           chqdddate,
                                           False, False, False, True, True, "", 0, Nothing, 0, False)
               ' Each failure appends a resource message, then the bBillsCommon error text, then a
               ' '|' separator. This lets ErrorStr collect several messages that the caller can
               ' split on '|'.
               If Not fAcEntriesOnChqPurchase Then
                  ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1190") & bBillsCom.ErrorStr & "|"
               End If
               ' The second leg runs only if the first succeeded, and every later step repeats
               ' this guard through fAcEntriesOnChqPurchase. The first failure therefore stops all
               ' further postings in the chain.
               If fAcEntriesOnChqPurchase Then
                  fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                  purchaseamount, _
                                                  6, _
                                                  "By OCC Purc. " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                  .purchaseglac, _
                                                  Number, _
                                                  purchasedate, _
                                                  2, _
                                                  3, _
                                                  1, _
                                                  101, _
                                                  0, _
                                                  BranchCode,
                                                  Operator_Renamed,
                                                  Operator_Renamed,
                                                  1, "CP",
                                                  0,
                                                  chqdddate,
                                                  False, False, False, True, True, "", 0, Nothing, 0, False)
                  If Not fAcEntriesOnChqPurchase Then
                     ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1191") & bBillsCom.ErrorStr & "|"
                  End If
               End If
               'Check for base type
               If .BaseType = CInt(EnumClass.enumBaseType.BasePOD) Then
                  ' For BasePOD bills, the charges are recovered from the customer in one combined
                  ' posting to Acno with code 6. It is followed by one code 3 posting to an income
                  ' head for each component that is greater than zero.
                  If fAcEntriesOnChqPurchase Then
                     ' Example: Commission 50, Postage 10 and adjustmentamt 5 give 65. With
                     ' interestfromlastdate and interest 20, the combined amount is 85. The 50, 10
                     ' and 5 go to the three income heads below, and the 20 is credited later by
                     ' the interest-receivable posting, which is why the separate Acno interest
                     ' entry is limited to term deposits and open-deposit purchases.
                     Dim dblTotalCharge As Double = Commission + Postage + adjustmentamt
                     If InterestPrd = EnumClass.OCCOBCIntPrd.interestfromlastdate Then
                        dblTotalCharge += interest
                     End If
                     fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                  dblTotalCharge, _
                                                  6, _
                                                  "by occ totalcharge. " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                  Acno, _
                                                  Number, _
                                                  purchasedate, _
                                                  3, _
                                                  3, _
                                                  1, _
                                                  101, _
                                                  0, _
                                                  BranchCode,
                                                  Operator_Renamed,
                                                  Operator_Renamed,
                                                  1, "cp",
                                                  0,
                                                  chqdddate,
                                                  True, False, False, True, True, "", 0, Nothing, 0, False)
                     If Not fAcEntriesOnChqPurchase Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1192") & bBillsCom.ErrorStr & "|"
                     End If
                  End If

                  'If commission is there 
                  If fAcEntriesOnChqPurchase AndAlso Commission > 0 Then
                     ' Each component posting is skipped when its amount is not positive or when
                     ' an earlier posting failed. A zero commission, postage or adjustment
                     ' therefore leaves the chain's result unchanged.
                     fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                     Commission, _
                                                     3, _
                                                     "by occ purc. commission " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                     .commincomeplac, _
                                                     Number, _
                                                     purchasedate, _
                                                     3, _
                                                     3, _
                                                     1, _
                                                     101, _
                                                     0, _
                                                     BranchCode,
                                                     Operator_Renamed,
                                                     Operator_Renamed,
                                                     1, "cp",
                                                     0,
                                                     chqdddate,
                                                     True, False, False, True, True, "", 0, Nothing, 0, False)
                     If Not fAcEntriesOnChqPurchase Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1193") & bBillsCom.ErrorStr & "|"
                     End If
                  End If
                  'If Postage is there 
                  If fAcEntriesOnChqPurchase AndAlso Postage > 0 Then
                     ' Postage is credited to postageincomeplac, the head the control record keeps
                     ' for it.
                     fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                     Postage, _
                                                     3, _
                                                     "by occ purc. postage " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                     .postageincomeplac, _
                                                     Number, _
                                                     purchasedate, _
                                                     3, _
                                                     3, _
                                                     1, _
                                                     101, _
                                                     0, _
                                                     BranchCode,
                                                     Operator_Renamed,
                                                     Operator_Renamed,
                                                     1, "cp",
                                                     0,
                                                     chqdddate,
                                                     True, False, False, True, True, "", 0, Nothing, 0, False)
                     If Not fAcEntriesOnChqPurchase Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1194") & bBillsCom.ErrorStr & "|"
                     End If
                  End If

                  'if misc. charges is there
                  If fAcEntriesOnChqPurchase AndAlso adjustmentamt > 0 Then
                     ' The adjustment amount is credited to the control record's miscincomeplac
                     ' head.
                     fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                     adjustmentamt, _
                                                     3, _
                                                     "by occ purc. adjust. " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                     .miscincomeplac, _
                                                     Number, _
                                                     purchasedate, _
                                                     3, _
                                                     3, _
                                                     1, _
                                                     101, _
                                                     0, _
                                                     BranchCode,
                                                     Operator_Renamed,
                                                     Operator_Renamed,
                                                     1, "cp",
                                                     0,
                                                     chqdddate,
                                                     True, False, False, True, True, "", 0, Nothing, 0, False)
                     If Not fAcEntriesOnChqPurchase Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1195") & bBillsCom.ErrorStr & "|"
                     End If
                  End If
               End If

               ' This point is reached for every base type, not only BasePOD, once all earlier
               ' postings have succeeded.
               If fAcEntriesOnChqPurchase Then
                  '21.03.2010 - Acc. entry for purchase charge
                  If PurchaseCharge > 0 Then
                     ' PurchaseCharge is posted with code 6 to Acno and then with code 3 to
                     ' commincomeplac. This first leg passes STPurchaseVoucherInfo in the argument
                     ' position where every other posting passes an empty string.
                     fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                     PurchaseCharge, _
                                                     6, _
                                                     "By OCC Purchase Charges " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                     Acno, _
                                                     Number, _
                                                     purchasedate, _
                                                     3, _
                                                     3, _
                                                     1, _
                                                     101, _
                                                     0, _
                                                     BranchCode,
                                                     Operator_Renamed,
                                                     Operator_Renamed,
                                                     1, "CP",
                                                     0,
                                                     chqdddate,
                                                     True, False, False, True, True,
                                                     Me.STPurchaseVoucherInfo,
                                                     0, Nothing, 0, False)
                     If Not fAcEntriesOnChqPurchase Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1192") & bBillsCom.ErrorStr & "|"
                     End If

                     If fAcEntriesOnChqPurchase Then
                        ' lngRowID starts at 0 and is handed to PostDailyTrans in the position
                        ' that other calls fill with a literal 0. AddRecToIncomeLekage runs only
                        ' when the value comes back positive.
                        Dim lngRowID As Long = 0
                        fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                        PurchaseCharge, _
                                                        3, _
                                                        "By OCC Purchase Charges " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                        .commincomeplac, _
                                                        Number, _
                                                        purchasedate, _
                                                        3, _
                                                        3, _
                                                        1, _
                                                        101, _
                                                        0, _
                                                        BranchCode,
                                                        Operator_Renamed,
                                                        Operator_Renamed,
                                                        1, "CP",
                                                        0,
                                                        chqdddate,
                                                        True, False, False, True, True, "",
                                                        lngRowID, Nothing, 0, False)
                        If lngRowID > 0 Then
                           ' This record is added whenever a row id came back, before the failure
                           ' check below. It is dated with FetchWorkingDate for the branch rather
                           ' than purchasedate. It carries both the system-calculated
                           ' SysCalcPurchaseCharge and the PurchaseCharge actually posted, with
                           ' purchaseamount as the base amount.
                           Call AddRecToIncomeLekage(1, _
                                                     BranchCode, _
                                                     FetchWorkingDate(BranchCode), _
                                                     lngRowID, _
                                                     Acno, _
                                                     .commincomeplac, _
                                                     3, _
                                                     "By OCC Purchase Charges " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                     CInt(EnumClass.enumModId.Occ), _
                                                     PurchaseChargePattern, _
                                                     PurchaseChargeSubPattern, _
                                                     SysCalcPurchaseCharge, _
                                                     PurchaseCharge, purchaseamount, 0)
                        End If
                        If Not fAcEntriesOnChqPurchase Then
                           ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1193") & bBillsCom.ErrorStr & "|"
                        End If
                     End If
                  End If

                  ' AndAlso binds tighter than OrElse, so this reads BasePOD OrElse
                  ' ((BaseTermDeposit OrElse PurchaseOpenDeposit) AndAlso the bank nature is
                  ' BankNatureCode). BasePOD bills enter regardless of bank nature. Inside,
                  ' interest is handled only when it is positive and the period is
                  ' interestfromlastdate.
                  If .BaseType = CInt(EnumClass.enumBaseType.BasePOD) OrElse (.BaseType = CInt(EnumClass.enumBaseType.BaseTermDeposit) OrElse OperationType = EnumClass.EnOCCOperationType.PurchaseOpenDeposit) AndAlso GetBankNature() = EnumClass.BankNatureEnum.BankNatureCode Then
                     'Check for base type
                     If interest > 0 And InterestPrd = EnumClass.OCCOBCIntPrd.interestfromlastdate Then
                        ' Here AndAlso binds only to the PurchaseOpenDeposit test, so a
                        ' BaseTermDeposit bill takes this branch without the bank-nature check.
                        ' The branch charges the interest to Acno with code 6, which BasePOD bills
                        ' otherwise received through the combined charge posting.
                        If .BaseType = CInt(EnumClass.enumBaseType.BaseTermDeposit) OrElse OperationType = EnumClass.EnOCCOperationType.PurchaseOpenDeposit AndAlso GetBankNature() = EnumClass.BankNatureEnum.BankNatureCode Then
                           'By OCC Interest. 7460 - 21967 - 11 - 17.06.2009
                           fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                           interest, _
                                                           6, _
                                                           "By OCC Interest. " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                           Acno, _
                                                           Number, _
                                                           purchasedate, _
                                                           3, _
                                                           3, _
                                                           1, _
                                                           101, _
                                                           0, _
                                                           BranchCode,
                                                           Operator_Renamed,
                                                           Operator_Renamed,
                                                           1, "cp",
                                                           0,
                                                           chqdddate,
                                                           True, False, False, True, True, "", 0, Nothing, 0, False)
                           If Not fAcEntriesOnChqPurchase Then
                              ' Unlike the other failures, this one adds literal text instead of a
                              ' resource message before the bBillsCommon error.
                              ErrorStr = ErrorStr & " interest dr - " & bBillsCom.ErrorStr & "|"
                           End If
                        End If

                        ' The split applies only to non-term-deposit bills whose maturity
                        ' (purchasedate plus Days) falls on or after YearEndDate. Otherwise the
                        ' whole interest is credited to interestrecplac, and IntDisToNxtYr stays
                        ' 0.
                        If .BaseType <> CInt(EnumClass.enumBaseType.BaseTermDeposit) AndAlso DateAdd(DateInterval.Day, Days, CDate(purchasedate)) >= bBnkParam.YearEndDate Then
                           '2010.04.29
                           Dim d As Object
                           Dim DaysInaNextYR, DaysIn1stYr As Short
                           ' d is held as Object and converted back with CDate at each use. It is
                           ' the maturity date passed on to the amortisation row.
                           d = DateAdd(DateInterval.Day, Days, CDate(purchasedate))
                           ' Subtracting OLE Automation date values gives the number of days past
                           ' year end. The Double result is converted to Short on assignment.
                           DaysInaNextYR = CDate(d).ToOADate - CDate(bBnkParam.YearEndDate).ToOADate
                           ' Per-day interest multiplied by the days past year end. Example:
                           ' interest 100 over Days 50, maturing 10 days after YearEndDate, gives
                           ' 100 / 50 * 10 = 20 for the next year.
                           IntDisToNxtYr = (interest / Days) * DaysInaNextYR
                           ' The next-year portion is written before any of the receivable
                           ' postings below is attempted.
                           Call AddDataToProvTable(DaysInaNextYR, IntDisToNxtYr, bBnkParam.YearEndDate)
                           ' DateDiff counts from its first date to its second, so this is
                           ' purchasedate minus YearEndDate in days.
                           DaysIn1stYr = DateDiff(DateInterval.Day, CDate(bBnkParam.YearEndDate), CDate(purchasedate))
                           IntForPrevYr = (interest / Days) * DaysIn1stYr
                           ' bBillsCom.VoucherNo is read as the preceding postings left it. The
                           ' amortisation row gets the first-year amount, the interest receivable
                           ' head, the maturity date d and the next-year amount.
                           Call AddDataToAmortiseTable(purchasedate, bBillsCom.VoucherNo, CDbl(IntForPrevYr), .interestrecplac, bBnkParam.YearEndDate, d, bBnkParam.YearEndDate, IntDisToNxtYr)
                        Else
                           ' Term deposits and bills maturing before year end put the full
                           ' interest into this year. The code 3 posting that follows credits
                           ' IntForPrevYr to interestrecplac in both cases.
                           IntForPrevYr = interest
                        End If

                        'Code added on 26.02.2010 to stop increasing of rec if it locked in the financial year
                        'Ref:Docc,Interest locked at end of year should not increase it receivable
                        fAcEntriesOnChqPurchase = bBillsCom.PostDailyTrans(nodenumber, _
                                                        IntForPrevYr, _
                                                        3, _
                                                        "By OCC Purc. Interest " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                        .interestrecplac, _
                                                        Number, _
                                                        purchasedate, _
                                                        3, _
                                                        3, _
                                                        1, _
                                                        101, _
                                                        0, _
                                                        BranchCode,
                                                        Operator_Renamed,
                                                        Operator_Renamed,
                                                        1, "CP",
                                                        0,
                                                        chqdddate,
                                                        True, False, False, True, True, "", 0, Nothing, 0, False)
                        If Not fAcEntriesOnChqPurchase Then
                           ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1196") & bBillsCom.ErrorStr & "|"
                        End If

                        ' The forward posting happens only after a year-end split has produced a
                        ' nonzero next-year amount.
                        If fAcEntriesOnChqPurchase AndAlso IntDisToNxtYr <> 0 Then
                           ' A control record with no IntReceivable head fails the whole function
                           ' with Msg1197, formatted with the record's callingCode. In that case
                           ' no forward posting is attempted.
                           If .IntReceivable = 0 Then
                              fAcEntriesOnChqPurchase = False
                              ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1197"), .callingCode) & "|"
                           Else
                              'Code added on 11.05.2010 to post IntReceivable with the d/w interest for the next year
                              If Not bBillsCom.PostDailyTrans(nodenumber, _
                                                              IntDisToNxtYr, _
                                                              3, _
                                                              "By OCC Purc. Forward Interest " & CStr(BillCtrlType) & " - " & CStr(Number) & " - " & occdate, _
                                                              .IntReceivable, _
                                                              Number, _
                                                              purchasedate, _
                                                              3, _
                                                              3, _
                                                              1, _
                                                              101, _
                                                              0, _
                                                              BranchCode,
                                                              Operator_Renamed,
                                                              Operator_Renamed,
                                                              1, "CP",
                                                              0,
                                                              chqdddate,
                                                              True, False, False, True, True, "", 0, Nothing, 0, False) Then
                                 ' A failure here sets the result to False but adds nothing to
                                 ' ErrorStr.
                                 fAcEntriesOnChqPurchase = False
                              End If
                           End If
                        End If

                     End If
                  End If
               End If
            End If
         End With

         Return fAcEntriesOnChqPurchase
      Catch exc As Exception
         ' Any exception is wrapped by LANVOVEXError with this method name and g_modName and then
         ' rethrown. Callers see an exception rather than a False result.
         Throw LANVOVEXError(exc, "fAcEntriesOnChqPurchase", g_modName)
      Finally
         ' Runs on both success and error, releasing the three helper objects created at the
         ' start.
         bBillsCom = Nothing
         bBillsCtrl = Nothing
         bBnkParam = Nothing
      End Try
   End Function

   Private Function fChkAcNoOnChqPurchase() As Boolean
   End Function

   ''' <summary>
   ''' Declared without an As clause, so it returns Object. It always returns Nothing, and its
   ''' caller ignores the result. It appends one row for the next-year part of this bill's interest
   ''' to the table from docc.getNxtYrIntData and hands that table to InsertUpdateNxtYrInt.
   ''' </summary>
   Private Function AddDataToProvTable(ByVal pDays As Short, ByVal pAmt As Decimal, ByVal pYrEndDt As Object)
      Dim dr As DataRow
      Dim docc As docc
      Try
         docc = New docc
         With docc
            Dim dt1 As DataTable
            dt1 = .getNxtYrIntData()

            ' The table is renamed to NextYearBillInt before the row is added and the table is
            ' passed on.
            dt1.TableName = "NextYearBillInt"
            With dt1
               dr = .NewRow
               ' The key columns are filled from this instance's Number, OCCYear and BillCtrlType.
               ' The method must therefore run on the same object whose interest was just split.
               dr("BillNo") = Number
               dr("BillCtrlType") = OCCYear
               dr("billyear") = BillCtrlType
               ' The day count and amount come from the caller's year-end split, and the year-end
               ' date is stored alongside them.
               dr("NoOfDaysInExcess") = pDays
               dr("ExcessAmount") = pAmt
               dr("YearEndDate") = pYrEndDt

               .Rows.Add(dr)
            End With
            .InsertUpdateNxtYrInt(dt1)

         End With
         Return Nothing
      Catch ex As Exception
         ' Errors are wrapped by LANVOVEXError with this method name and rethrown, which lets them
         ' propagate to fAcEntriesOnChqPurchase.
         Throw LANVOVEXError(ex, "AddDataToProvTable", g_modName)
      Finally
         docc = Nothing
      End Try
   End Function

End Class
