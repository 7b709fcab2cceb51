' Builds the demand draft scroll reports for a date range: issued, cancelled, paid and duplicate
' drafts. GetDDScroll loads a Crystal Reports template through clsCallReport and builds a SQL
' query over the monthly and daily transaction tables joined to the remittance detail tables. It
' fills a DataTable through the inherited OpenDataTable and binds that table to the template.
' Where the requested range sits relative to the working date decides which transaction tables are
' read and whether their parts are joined with UNION ALL. Optional branch, instrument-range and
' amount filters are added as SQL fragments to every part of the query.
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
    Inherits clsCommon
#Region "Public Function and Sub"
    ''' <summary>
    ''' mintScrollRep picks the report: 37 issued, 38 cancelled, 39 paid, 40 duplicate. On success
    ''' blndata is set True and the loaded report is returned. If the template fails to load or the
    ''' query returns no rows, blndata is False and Nothing is returned, so callers must check the
    ''' flag before using the result. mvarStDate and mvarEnDate are passed through CDate at each
    ''' use, so a value that is not a date raises an error, which is rethrown wrapped.
    ''' </summary>
    Public Function GetDDScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Int16, ByVal StlngBranchCode As Int32, _
                             ByVal EnlngBranchCode As Int32, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, _
                             ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, _
                            ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Int32, ByVal Userid As String, ByVal TerminalId As Int32) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Query results are bound to the report's first table. A fresh clsCallReport per call
        ' holds the template that GetReport loads.
        Dim mTable As New DataTable
        Dim ClsReport As New clsCallReport
        Dim QueryStr As New Text.StringBuilder
        ' TrnHead is the shared select list for scrolls 37 and 38. Their UNION ALL parts must have
        ' matching column shapes, so both scrolls reuse it.
        Dim TrnHead As String = "", RepTitle As String, AcSPL As String, Amtspl As String, ViewName As String
        Dim AcTitle As String, AmtTitle As String
        Dim BrSpl As String
        ' The titles start empty so that the final concatenation adds nothing when no account or
        ' amount filter was given.
        RepTitle = ""
        AcTitle = ""
        AmtTitle = ""
        Try
            ' The view name is read only inside blocks guarded by a start date earlier than the
            ' working date, so in those blocks it always resolves to monthlytransactions.
            If CDate(mvarStDate) <> mWorkingDate Then
                ViewName = "monthlytransactions"
            Else
                ViewName = "dailytransactionS"
            End If
            ' A non-head-office branch is limited to its own rows. For example, branch 12 gives "
            ' and f.branchcode = 12", and the branch range arguments are ignored. Head office uses
            ' the requested range instead, e.g. 1 to 50 gives "between 1 and 50".
            If mBranchCode <> HOBRANCHCODE Then
                BrSpl = " and f.branchcode = " & mBranchCode
            Else
                BrSpl = " and f.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
            End If
            ' The filter applies if either bound is positive, so a start of 0 and an end of 500
            ' still filters "between 0 and 500". Rows whose instrumentfrom is null are kept
            ' whatever the range.
            If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                AcSPL = " and (f.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or f.instrumentfrom  is null) "
                AcTitle = "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
            Else
                AcSPL = ""
            End If

            ' Same either-bound rule as the account filter, tested on a.amount. RepTitle is still
            ' empty here, so AmtTitle holds only the " Amount Between x To y" text.
            If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                Amtspl = " and a.amount between " & mcurStAmt & " and " & mcurEnAmt
                AmtTitle = RepTitle & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
            Else
                Amtspl = ""
            End If
            ' Any value other than 37 to 40 matches no case and leaves the query builder empty.
            Select Case mintScrollRep
                Case 37, 38
                    ' Scrolls 37 and 38 share template 147 and differ only in columns and layout
                    ' tweaks. If loading fails, the function leaves at once with blndata False.
                    If Not ClsReport.GetReport(147, 1, True) Then
                        blndata = False
                        Exit Function
                    End If
                    If mintScrollRep = 37 Then
                        RepTitle = "Demand Draft Issue Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    ElseIf mintScrollRep = 38 Then
                        RepTitle = "Demand Draft Cancelled Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    End If
                    ' For 37, Canceldt repeats the transaction date, and commission and exchange
                    ' come from trnremitdetails. For 38, Canceldt is the cancellation entry's
                    ' date, commission is its charge amount and exchange is the literal 0.
                    TrnHead = "select a.trndate," & IIf(mintScrollRep = 37, "a", "h") & ".trndate as Canceldt,f.branchcode as branchcode,a.auto,f.instrumentalpha," & " f.instrumentnumber as instrumentnumber,(a.Currencyamount) as Amount, " & " f.favouring, " & IIf(mintScrollRep = 37, "f.commission", "h.chargeamount") & " as commission, " & IIf(mintScrollRep = 37, "f.exchange", "0") & " as exchange,f.printstatus, a.status, " & " u.alphacode opr, u1.alphacode spr,f.rembranchcode,a.CurrencyCode,AC.NAME as DDBankName,BM.name as rmBranchname  "
                    If mintScrollRep = 37 Then
                        'DD issue 
                        If CDate(mvarStDate) < mWorkingDate Then
                            ' Monthly part of the issue scroll. It keeps non-cancelled rows (a
                            ' null status counts as 0), excludes instruments marked as duplicated,
                            ' and requires crdr at most 3, sub-type DD and printstatus 1.
                            QueryStr.Length = 0
                            QueryStr.Append(TrnHead & " from " & ViewName & " a, " & " trnremitdetails f, users u, users u1,accounts ac,BRANCHMASTER BM " & _
                             " Where a.Operator = u.Code and a.acno = ac.ACNO and f.remBranchCode = bm.code " & _
                             "  And A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                             " and a.auto = f.auto and a.acno = f.acno and a.vouchertype = " & VoucherTypesEnum.Remittance & " and  " & _
                             GetIsNullForSQL() & "(a.status,0)=0 and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & _
                             "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                             " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and a.crdr<=3 and f.subtrcode ='DD' and a.vouchertype =" & _
                             VoucherTypesEnum.Remittance & " and f.printstatus =1 " & BrSpl & AcSPL & Amtspl)

                        End If
                        ' The join is needed only when both the monthly part above and the daily
                        ' part below are emitted. For example, a range from W-14 to the working
                        ' date W yields monthly UNION ALL daily. A range ending before W yields
                        ' only the monthly part, and a range starting on W yields only the daily
                        ' part.
                        If CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate Then
                            QueryStr.Append(" Union All ")
                        End If
                        ' The daily part has the same filters as the monthly part but reads
                        ' dailytransactions directly.
                        If CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate Then
                            QueryStr.Append(TrnHead & " from dailytransactions a, " & " trnremitdetails f, users u, users u1,accounts ac,BRANCHMASTER BM " & _
                            " Where a.Operator = u.Code and a.acno = ac.ACNO and f.remBranchCode = bm.code " & _
                             "  And A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                             " and a.auto = f.auto and a.acno = f.acno and a.vouchertype = " & VoucherTypesEnum.Remittance & " and  " & _
                             GetIsNullForSQL() & "(a.status,0)=0 and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & _
                             "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                             " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and a.crdr<=3 and f.subtrcode ='DD' and a.vouchertype =" & _
                             VoucherTypesEnum.Remittance & " and f.printstatus =1 " & BrSpl & AcSPL & Amtspl)
                        End If
                        ' Relabels the date column as issue date and hides the cancel-date header
                        ' and detail field. The empty catch means a template lacking these objects
                        ' still produces a report.
                        Try
                            CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Issue Dt"
                            ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text8").ObjectFormat.EnableSuppress = True
                            ClsReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects.Item("canceldt1").ObjectFormat.EnableSuppress = True
                        Catch ex As Exception

                        End Try
                    End If
                    ' The cancelled scroll joins remittransaction h on branch, instrument number,
                    ' instrument date and DD/BC code. It filters on h.TrnDate, the cancellation
                    ' date, and needs instrumentstatus 2.
                    If mintScrollRep = 38 Then
                        If CDate(mvarStDate) < mWorkingDate Then
                            QueryStr.Length = 0
                            ' First half of the monthly part. It names the remitting branch from
                            ' BRANCHMASTER.
                            QueryStr.Append(TrnHead & " from " & ViewName & " a, " & " trnremitdetails f, users u, users u1, remittransaction h,accounts ac,BRANCHMASTER BM " & _
                                " Where a.Operator = u.Code and a.acno = ac.ACNO and f.remBranchCode = bm.code " & _
                                    " And A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                                    " and a.auto = f.auto and a.acno = f.acno and f.branchcode = h.branchcode " & _
                                    " and f.instrumentnumber = h.instrumentnumber and f.trndate = h.instrumentdate and f.subtrcode = h.ddbc " & _
                                    " and  " & GetIsNullForSQL() & "(a.status,0)=0 and h.TrnDate Between '" & _
                                    GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "'  and f.instrumentstatus =2 and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                            ' Both halves of each part are always emitted together, so a separator
                            ' is always required between them.
                            QueryStr.Append(" Union All ")
                            ' Second half of the monthly part. It is identical except that the
                            ' remitting bank name comes from constituentBank through
                            ' constituentbranch, matched on RemConstituentBankCode. The IIf calls
                            ' inline the TrnHead choices and always resolve to the scroll 38
                            ' branch here.
                            QueryStr.Append("select a.trndate," & IIf(mintScrollRep = 37, "a", "h") & ".trndate as Canceldt,f.branchcode as branchcode,a.auto,f.instrumentalpha,f.instrumentnumber as instrumentnumber,(a.Currencyamount) as Amount, " & " f.favouring, " & IIf(mintScrollRep = 37, "f.commission", "h.chargeamount") & " as commission, " & IIf(mintScrollRep = 37, "f.exchange", "0") & " as exchange,f.printstatus, a.status, " & " u.alphacode opr, u1.alphacode spr,f.rembranchcode,a.CurrencyCode,AC.NAME as DDBankName,ca.name as rmBranchname  " & _
                                " from " & ViewName & " a, " & " trnremitdetails f, users u, users u1, remittransaction h,accounts ac,constituentbranch co,constituentBank ca   " & _
                                " Where a.Operator = u.Code and a.acno = ac.ACNO and co.cbrcode = f.remBranchCode  and co.cbCode =  ca.bankcode  and f.RemConstituentBankCode = ca.Bankcode " & _
                                    " And A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                                    " and a.auto = f.auto and a.acno = f.acno and f.branchcode = h.branchcode " & _
                                    " and f.instrumentnumber = h.instrumentnumber and f.trndate = h.instrumentdate and f.subtrcode = h.ddbc " & _
                                    " and  " & GetIsNullForSQL() & "(a.status,0)=0 and h.TrnDate Between '" & _
                                    GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                    " and f.instrumentstatus =2 and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                        End If
                        ' Joins the monthly pair above to the daily pair below, under the same
                        ' date rule as the issue scroll.
                        If CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate Then
                            QueryStr.Append(" Union All ")
                        End If
                        ' Daily pair for the cancelled scroll, built from the same two halves but
                        ' reading dailytransactions.
                        If CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate Then
                            QueryStr.Append(TrnHead & " from dailytransactions a, " & " trnremitdetails f, users u, users u1, remittransaction h,accounts ac,BRANCHMASTER BM   " & _
                                " Where a.Operator = u.Code and a.acno = ac.ACNO and f.remBranchCode = bm.code and " & _
                                    " A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                                    " and a.auto = f.auto and a.acno = f.acno and f.branchcode = h.branchcode " & _
                                    " and f.instrumentnumber = h.instrumentnumber and f.trndate = h.instrumentdate and f.subtrcode = h.ddbc " & _
                                    " and  " & GetIsNullForSQL() & "(a.status,0)=0 and h.TrnDate Between '" & _
                                    GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                    " and f.instrumentstatus =2 and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                            ' Separator between the branch-master half and the constituent-bank
                            ' half of the daily part.
                            QueryStr.Append(" Union All ")
                            QueryStr.Append("select a.trndate," & IIf(mintScrollRep = 37, "a", "h") & ".trndate as Canceldt,f.branchcode as branchcode,a.auto,f.instrumentalpha,f.instrumentnumber as instrumentnumber,(a.Currencyamount) as Amount, " & " f.favouring, " & IIf(mintScrollRep = 37, "f.commission", "h.chargeamount") & " as commission, " & IIf(mintScrollRep = 37, "f.exchange", "0") & " as exchange,f.printstatus, a.status, " & " u.alphacode opr, u1.alphacode spr,f.rembranchcode,a.CurrencyCode,AC.NAME as DDBankName,ca.name as rmBranchname  " & _
                                " from dailytransactions a, " & " trnremitdetails f, users u, users u1, remittransaction h,accounts ac,constituentbranch co,constituentBank ca   " & _
                                " Where a.Operator = u.Code and a.acno = ac.ACNO and co.cbrcode = f.remBranchCode  and co.cbCode =  ca.bankcode  and f.RemConstituentBankCode = ca.Bankcode " & _
                                    " and A.Supervisor = u1.Code and a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                                    " and a.auto = f.auto and a.acno = f.acno and f.branchcode = h.branchcode " & _
                                    " and f.instrumentnumber = h.instrumentnumber and f.trndate = h.instrumentdate and f.subtrcode = h.ddbc " & _
                                    " and  " & GetIsNullForSQL() & "(a.status,0)=0 and h.TrnDate Between '" & _
                                    GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                    " and f.instrumentstatus =2 and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                        End If
                        ' Shows the cancel-date column. Both flags are set False explicitly, so
                        ' the column shows whatever the template had stored.
                        Try
                            CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cancel Dt"
                            ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text8").ObjectFormat.EnableSuppress = False
                            ClsReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects.Item("canceldt1").ObjectFormat.EnableSuppress = False
                        Catch ex As Exception

                        End Try
                    End If
                    ' Sorts by output column names, so the ordering applies to the combined UNION
                    ' ALL result rather than to one part.
                    QueryStr.Append(" order by branchcode,instrumentnumber")
                    AddToLog("GetDDScroll-" & mintScrollRep, QueryStr.ToString)

                Case 39  'paid dd scroll
                    ' The paid scroll uses its own template, 148. The same early-exit rule applies
                    ' if it fails to load.
                    If Not ClsReport.GetReport(148, 1, True) Then
                        blndata = False
                        Exit Function
                    End If
                    ' Unlike scrolls 37 and 38, the period in this title is formatted with
                    ' GetDateStringForSQL rather than dd/MM/yyyy.
                    RepTitle = "Demand Draft Paid Scroll between period : " & GetDateStringForSQL(CDate(mvarStDate), False) & " To " & GetDateStringForSQL(CDate(mvarEnDate), False)
                    ' The monthly part runs whenever the start is on or before the working date,
                    ' unlike the strictly-earlier test in 37 and 38. Paid drafts are matched to
                    ' ddpaid by branch, account, alpha code and instrument number and filtered on
                    ' the paid date. For example, a range of W to W emits monthly UNION ALL daily,
                    ' while a range ending at W-3 emits only the monthly part.
                    If CDate(mvarStDate) <= mWorkingDate Then
                        QueryStr.Length = 0
                        QueryStr.Append("select a.auto,f.instrumentalpha,f.instrumentnumber as instrumentnumber, " & " a.chequedate as IssueDt,g.paiddate as PDt,f.rembranchcode as BrCode," & "f.branchcode,  f.protectionnumber as ProtNo,(a.CurrencyAmount)as Amount,a.crdr, A.Particulars,f.favouring, " & " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode  from monthlytransactions a, trnremitdetails f,ddpaid g, users u1,users u2 " & _
                         " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode " & _
                         " and g.branchcode = f.branchcode and f.acno= g.acno " & _
                         " and f.instrumentalpha = g.alphacode and f.instrumentnumber =g.instrumentnumber " & _
                         " And a.Operator = u1.Code " & _
                         " And a.Supervisor = u2.Code and  " & _
                         GetIsNullForSQL() & "(a.status,0) =0  and g.paidDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & _
                         "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                    End If
                    ' The join is added when both the monthly part and the daily part below are
                    ' emitted.
                    If CDate(mvarStDate) <= mWorkingDate And (CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate) Then
                        QueryStr.Append(" Union All ")
                    End If
                    ' The daily part is added when either end of the range is the working date.
                    ' The test above guarantees the separator is already in place when the monthly
                    ' part exists.
                    If CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate Then
                        QueryStr.Append("select a.auto,f.instrumentalpha,f.instrumentnumber as instrumentnumber, " & " a.chequedate as IssueDt,g.paiddate as PDt,f.rembranchcode as BrCode," & "f.branchcode,  f.protectionnumber as ProtNo,(a.currencyAmount) as amount,a.crdr, A.Particulars,f.favouring, " & " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode  from dailytransactions a, trnremitdetails f,ddpaid g, users u1,users u2 " & _
                          " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode " & _
                          " and g.branchcode = f.branchcode and f.acno= g.acno " & _
                          " and f.instrumentalpha = g.alphacode and f.instrumentnumber =g.instrumentnumber " & _
                          " And a.Operator = u1.Code " & _
                          " And a.Supervisor = u2.Code and  " & _
                          GetIsNullForSQL() & "(a.status,0) =0  and g.paidDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & _
                          "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Remittance & BrSpl & AcSPL & Amtspl)
                    End If
                    ' The paid scroll is ordered only by instrument number, across all branches in
                    ' the result.
                    QueryStr.Append(" order by instrumentnumber ")
                    AddToLog("GetDDScroll-" & mintScrollRep, QueryStr.ToString)

                Case 40
                    ' The duplicate scroll uses template 153 and, unlike the others, always emits
                    ' both the monthly and daily parts regardless of dates.
                    If Not ClsReport.GetReport(153, 1, True) Then
                        blndata = False
                        Exit Function
                    End If
                    RepTitle = "Demand Draft Duplicate Scroll between period : " & GetDateStringForSQL(CDate(mvarStDate), False) & " To " & GetDateStringForSQL(CDate(mvarEnDate), False)
                    ' Joins the new draft in trnremitdetails to the remittransaction entry of the
                    ' replaced draft through dupinstrumentalpha and dupinstrumentnumber. Rows must
                    ' be marked duplicate (dupinstrumentstatus 1), authorised and printed. The
                    ' monthly part filters on g.TrnDate.
                    QueryStr.Length = 0

                    QueryStr.Append("select f.branchcode,f.dupinstrumentalpha OldInstAlpha,f.dupinstrumentnumber as OldInstNo," & _
                     "f.trndate as OldDDDate, " & _
                     " f.instrumentalpha newInstAlpha,f.instrumentnumber as newInstNo,g.trndate as NewDDDate,g.amount,g.chargeamount,g.particulars, " & _
                    " f.rembranchcode as rembrcode," & _
                     "u.alphacode as oprName, u1.alphacode as supname,a.CurrencyCode  from monthlytransactions a, trnremitdetails f," & _
                     " users u, users u1, remittransaction g  Where a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                     " and a.auto = f.auto and a.acno = f.acno " & _
                     " and f.branchcode = g.branchcode " & _
                     " and f.dupinstrumentalpha = g.instrumentalpha " & _
                     " and f.dupinstrumentnumber = g.instrumentnumber " & _
                     " and f.trndate = g.instrumentdate and f.subtrcode = g.ddbc " & _
                     " And g.Operator =u.Code " & _
                     " And g.Supervisor =u1.Code and f.dupinstrumentstatus=1 and g.isduplicateauthorised =1 " & _
                     " and f.subtrcode ='DD' and f.printstatus =1 and a.vouchertype =" & VoucherTypesEnum.Remittance & _
                     " and g.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & BrSpl & AcSPL & Amtspl)
                    QueryStr.Append(" Union All ")
                    ' The daily part filters on a.TrnDate instead of g.TrnDate, so its date window
                    ' is tested against the transaction row rather than the remittance entry.
                    QueryStr.Append("select f.branchcode,f.dupinstrumentalpha OldInstAlpha,f.dupinstrumentnumber as OldInstNo," & _
                     "f.trndate as OldDDDate, " & _
                     " f.instrumentalpha newInstAlpha,f.instrumentnumber as newInstNo,g.trndate as NewDDDate,g.amount,g.chargeamount,g.particulars, " & _
                    " f.rembranchcode as rembrcode," & _
                     "u.alphacode as oprName, u1.alphacode as supname,a.CurrencyCode  from dailytransactions a, trnremitdetails f," & _
                     " users u, users u1, remittransaction g  Where a.branchcode = f.branchcode and a.trndate = f.trndate " & _
                     " and a.auto = f.auto and a.acno = f.acno " & _
                     " and f.branchcode = g.branchcode " & _
                     " and f.dupinstrumentalpha = g.instrumentalpha " & _
                     " and f.dupinstrumentnumber = g.instrumentnumber " & _
                     " and f.trndate = g.instrumentdate and f.subtrcode = g.ddbc " & _
                     " And g.Operator =u.Code " & _
                     " And g.Supervisor =u1.Code and f.dupinstrumentstatus=1 and g.isduplicateauthorised =1 " & _
                     " and f.subtrcode ='DD' and f.printstatus =1 and a.vouchertype =" & VoucherTypesEnum.Remittance & _
                     " and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & BrSpl & AcSPL & Amtspl)
                    ' Oracle requires a compound query's ORDER BY to name select-list columns or
                    ' aliases, so the aliases are used there. Other databases get the qualified
                    ' source columns.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        QueryStr.Append(" order by branchcode,newInstNo")
                    Else
                        QueryStr.Append(" order by f.branchcode,f.instrumentnumber")
                    End If
                    AddToLog("GetDDScroll-" & mintScrollRep, QueryStr.ToString)
            End Select
            ' Runs the assembled query. Every branch that gets here has written the query log
            ' entry first.
            mTable = Me.OpenDataTable(QueryStr.ToString, "", True)
            ' An empty result returns no report, and the caller sees only blndata False.
            If mTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' Filter descriptions are appended with no separator, for example "...Scroll between
            ' period : d1 To d2A/c No Between 100 To 200 Amount Between 1000 To 5000".
            RepTitle = RepTitle & AcTitle & AmtTitle
            ' Binds the rows to the template's first table. The result columns must match that
            ' table's fields by name.
            ClsReport.m_Report.Database.Tables(0).SetDataSource(mTable)
            ' Fills the header and footer text objects: branch header, title with working date,
            ' user and terminal as "User Id :id\terminal", and the local system date and time.
            ' Missing objects are ignored, and the report is still returned.
            Try
                CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle & " As on Date " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :" & Userid & "\" & TerminalId
                CType(ClsReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try
            blndata = True
            Return ClsReport.m_Report
        Catch ex As Exception
            ' Every failure, including bad date conversions and query errors, is rethrown wrapped
            ' with the method and module name rather than returned through blndata.
            Throw LANVOVEXError(ex, "GetDDScroll", g_modName, True)
        End Try
    End Function
#End Region

End Class
