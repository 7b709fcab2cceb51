' Builds and fills a Crystal report listing paid drafts, mail transfers or telegraphic transfers
' for one account or a range of accounts. The caller's options first build a shared filter
' fragment and the report title. A SQL command is then built from one of four query shapes, chosen
' by branch mode and bank nature. For bank nature 10 the command unions dailytransactions with
' per-month Trn tables; for any other nature it unions dailytransactions with monthlytransactions.
' The rows are bound to a preloaded report whose header text objects and grouping formula are then
' set before the report document is returned.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' Returns the loaded report document and sets blnData to True when it is filled. When
    ''' mregistertype is 0, when the report cannot be loaded, or when a draft-type query finds no
    ''' rows, the function returns Nothing.
    ''' </summary>
    Public Function GetDDPaidRegister(ByRef blnData As Boolean, _
                                      ByVal progid As Integer, _
                                      ByVal GLACNM As String, _
                                      ByVal intbrsel As Short, _
                                      ByVal mopttype As Short, _
                                      ByVal macno As Long, _
                                      ByVal vrddissuestdate As Date, _
                                      ByVal vrddissueendate As Date, _
                                      ByVal mstregdate As Date, _
                                      ByVal menregdate As Date, _
                                      ByVal lngddstbranch As Integer, _
                                      ByVal lngddenbranch As Integer, _
                                      ByVal mregistertype As Short, _
                                      ByVal mbranchcode As Integer, _
                                      ByVal mworkingdate As Date, _
                                      ByVal UserId As String, _
                                      ByVal TerminalId As Integer, _
                                      Optional ByVal Tacno As Double = 0, _
                                      Optional ByVal groupBy As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
  
        ' mCallReport loads the report layout; its m_Report gets the data and header text, and it
        ' is the value returned.
        Dim mCallReport As New clsCallReport
        Dim mSelectionString As String
        Dim mHeadSel As String
        Dim rptname As String
        Dim mFROMSource As String
        Dim mcommand As String
        Dim bankNature As Short
        Dim rs As New DataTable
        Dim rsName As New DataTable
        Dim mRmAcName As String
        Dim mOrderBySource As String

        Try


            ' An mregistertype of 0 leaves the function before any query is run, so blnData keeps
            ' whatever the caller passed in.
            If mregistertype = 0 Then
                Exit Function
            End If

            ' mHeadSel starts as Nothing, which VB concatenation treats as an empty string, so
            ' every step below can simply append an " and ..." clause to it. The branch filter is
            ' added only when mbranchcode differs from hobranchcode.
            If mbranchcode <> hobranchcode Then
                mHeadSel = " and a.branchcode = " & mbranchcode
            End If
            ' Each transfer type pairs a subtrcode with a voucher type (DD with 2, MT with 4, TT
            ' with 20). Any other mopttype adds no type filter and leaves rptname empty.
            Select Case mopttype
                Case 1
                    mHeadSel = mHeadSel & " and f.subtrcode ='DD' and a.vouchertype =" & 2
                    rptname = "Draft Paid Register "
                Case 2
                    mHeadSel = mHeadSel & " and f.subtrcode ='MT' and a.vouchertype =" & 4
                    rptname = "Mail Transfer Paid Register "
                Case 3
                    mHeadSel = mHeadSel & " and f.subtrcode ='TT' and a.vouchertype =" & 20
                    rptname = "Telegrafic Transfer Paid Register "
            End Select

            ' Mode 1 takes lngddstbranch..lngddenbranch as a range of issuing branch codes. Mode 2
            ' applies the same range to the remitting constituent bank code. Any other value adds
            ' no range.
            If intbrsel = 1 Then
                mHeadSel = mHeadSel & " and a.branchcode between " & lngddstbranch & " and " & lngddenbranch
            ElseIf intbrsel = 2 Then
                mHeadSel = mHeadSel & " and f.remconstituentbankcode between " & lngddstbranch & " and " & lngddenbranch
            End If

            ' rptname is extended with the issue-date span here, and the result is later used as
            ' the start of the title text.
            If Trim(vrddissuestdate) <> "" And Trim(vrddissueendate) <> "" Then
                rptname = rptname & " Issue Date : " & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & " And " & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture)

            End If
            ' The bank nature picks the query shape below. It also decides whether the report's
            ' grouping formula is set.
            bankNature = getBankNature()
            ' The rest of the work runs only when the print-interest-schedule report layout loads
            ' as a Crystal file.
            If mCallReport.GetReport(ReportId.PRIntSched, RptFileTypeEnum.Crystal, True) = True Then

                If intbrsel = 1 Then
                    ' Nature 10 selects by transaction date and takes the branch name from
                    ' BCRemarks. It leaves the paid date blank, because this shape does not join
                    ' ddpaid.
                    If bankNature = 10 Then


                        mSelectionString = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission , a.acno,b.name, a.auto,a.vouchernumber,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber, " & _
                                    " a.trndate as IssueDt,'' as PDt,f.rembranchcode as BrCode, BCRemarks as BrName, " & _
                                    " f.protectionnumber as ProtNo,a.Amount,a.crdr, A.Particulars,f.favouring, " & _
                                    " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode,f.Commission "
                        ' mFROMSource begins with the alias " a", so each segment is written as
                        ' "from <table>" followed by this text. A zero Tacno filters on the single
                        ' account macno; otherwise macno..Tacno is a range, for example 100 and
                        ' 150 give "a.acno betWeen 100 and 150". crdr is limited to the span from
                        ' Revenue to Expenses.
                        mFROMSource = " a,accounts b, trnremitdetails f, users u1,users u2 " & _
                                    " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode  and a.acno = b.acno" & _
                                    " And a.Operator = u1.Code  And a.Supervisor = u2.Code " & _
                                    " and a.trnDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                                    " and a.status=0 and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & " " & mHeadSel & " and a.crdr >=" & TransactionAccountEnum.Revenue & " and a.crdr <=" & TransactionAccountEnum.Expenses & " and f.isforconstituentbank is null "
                        ' The ORDER BY is appended only once, after all the unioned segments, so
                        ' it sorts the whole union by its column aliases.
                        mOrderBySource = " order by a.CurrencyCode,brcode,instrumentalpha,instrumentnumber"

                        ' Rows from dailytransactions are added only when the requested range ends
                        ' on the working date.
                        If menregdate = mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from dailytransactions" & mFROMSource
                        End If

                        Dim mTrnTable As String
                        mTrnTable = ""
                        ' The loop steps a copy, so mstregdate keeps the requested start for
                        ' the title.
                        Dim mMonthDate As Date = mstregdate
                        Do While mMonthDate <= menregdate
                            ' The table name is "Trn", then the abbreviated month name from
                            ' MonthName, then the four-digit year. Each month in the range
                            ' therefore maps to one table name.
                            mTrnTable = "Trn" & MonthName(Month(mMonthDate), True) & Year(mMonthDate)
                            ' The sysobjects lookup with xtype 'U' confirms that the user table
                            ' exists. Months with no table are skipped with no error.
                            If ExecuteScalar("select count(name) from sysobjects where name='" & mTrnTable & "' and xtype='U'", True) > 0 Then
                                ' " union all " is put in front only when mcommand already holds a
                                ' segment. This keeps the first segment, daily or monthly, free of
                                ' a leading union.
                                mcommand = mcommand & IIf(String.IsNullOrEmpty(mcommand), "", " union all ") & mSelectionString & " from " & mTrnTable & mFROMSource
                            End If
                            ' The next month is entered on its 1st, so the month of menregdate
                            ' is read too.
                            mMonthDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1, New Date(mMonthDate.Year, mMonthDate.Month, 1))
                        Loop

                        mcommand = mcommand & mOrderBySource
                    Else
                        ' For other bank natures, IssueDt comes from chequedate and PDt from
                        ' ddpaid.paiddate. The branch name comes from branchmaster, joined on the
                        ' remitting branch code.
                        mSelectionString = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission , a.acno, a.auto,a.vouchernumber,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber, " & _
                                     " a.chequedate as IssueDt,g.paiddate as PDt,f.rembranchcode as BrCode, c.name as BrName, " & _
                                     " f.protectionnumber as ProtNo,a.Amount,a.crdr, A.Particulars,f.favouring, " & _
                                     " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode "
                        ' ddpaid is matched to the remittance by branch, account, instrument alpha
                        ' and instrument number. The date range filters on paidDate instead of
                        ' trnDate.
                        mFROMSource = " a, trnremitdetails f,branchmaster c, ddpaid g, users u1,users u2 " & _
                                    " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode  and f.rembranchcode = c.code and g.branchcode = f.branchcode and f.acno= g.acno " & _
                                    " and f.instrumentalpha = g.alphacode and f.instrumentnumber =g.instrumentnumber " & _
                                    " And a.Operator = u1.Code  And a.Supervisor = u2.Code " & _
                                    " and g.paidDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                                    " and a.status=0 and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & " " & mHeadSel & " and a.crdr >=" & TransactionAccountEnum.Revenue & " and a.crdr <=" & TransactionAccountEnum.Expenses & " and f.isforconstituentbank is null "
                        ' PDt is added as the last sort key, so instruments with the same number
                        ' come out in paid-date order.
                        mOrderBySource = " order by a.CurrencyCode,brcode,instrumentalpha,instrumentnumber,pdt "

                        ' The daily segment, the union and the monthly segment are combined as
                        ' follows: a range starting before the working date and ending on it gives
                        ' "daily union all monthly"; a range starting and ending before the
                        ' working date gives only monthly; a range that is just the working date
                        ' gives only daily.
                        If menregdate = mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from dailytransactions" & mFROMSource
                        End If

                        If mstregdate <> mworkingdate And menregdate = mworkingdate Then
                            mcommand = mcommand & " union all "
                        End If

                        If mstregdate <> mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from monthlytransactions " & mFROMSource
                        End If

                        mcommand = mcommand & mOrderBySource

                    End If

                ElseIf intbrsel = 2 Then


                    ' In constituent-bank mode, BrCode is the remitting constituent bank code. The
                    ' account filter is always the single account macno; Tacno is not used here.
                    If bankNature = 10 Then


                        mSelectionString = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission , a.acno,a.auto,b.name,a.vouchernumber,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber, " & _
                                    " a.trndate as IssueDt,'' as PDt,f.remconstituentbankcode as BrCode, BCRemarks as BrName, " & _
                                    " f.protectionnumber as ProtNo,a.Amount,a.crdr, A.Particulars,f.favouring, " & _
                                    " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode,f.Commission "
                        mFROMSource = " a,accounts b, trnremitdetails f, users u1,users u2 " & _
                                    " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode  and a.acno = b.acno" & _
                                    " And a.Operator = u1.Code  And a.Supervisor = u2.Code " & _
                                    " and a.trnDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                               " and a.status=0 and a.acno =" & macno & mHeadSel & " and a.crdr >=" & TransactionAccountEnum.Revenue & " and a.crdr <=" & TransactionAccountEnum.Expenses & " and f.isforconstituentbank is null "
                        mOrderBySource = " order by a.CurrencyCode,brcode,instrumentalpha,instrumentnumber "

                        If menregdate = mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from dailytransactions" & mFROMSource
                        End If

                        Dim mTrnTable As String
                        mTrnTable = ""
                        ' This is the same month walk as in branch mode: each existing Trn table
                        ' in the range adds one unioned segment.
                        Dim mMonthDate As Date = mstregdate
                        Do While mMonthDate <= menregdate
                            mTrnTable = "Trn" & MonthName(Month(mMonthDate), True) & Year(mMonthDate)
                            If ExecuteScalar("select count(name) from sysobjects where name='" & mTrnTable & "' and xtype='U'", True) > 0 Then
                                mcommand = mcommand & IIf(String.IsNullOrEmpty(mcommand), "", " union all ") & mSelectionString & " from " & mTrnTable & mFROMSource
                            End If
                            mMonthDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1, New Date(mMonthDate.Year, mMonthDate.Month, 1))
                        Loop

                        mcommand = mcommand & mOrderBySource

                    Else
                        ' IssueDt and PDt come from the same columns as in the branch-mode shape
                        ' for other natures. Only the branch code and name sources differ.
                        mSelectionString = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission , a.acno,a.auto,a.vouchernumber,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber, " & _
                                      " a.chequedate as IssueDt,g.paiddate as PDt,f.remconstituentbankcode as BrCode, c.name as BrName, " & _
                                      " f.protectionnumber as ProtNo,a.Amount,a.crdr, A.Particulars,f.favouring, " & _
                                      " u1.alphacode as oprName, u2.alphacode as supname,a.CurrencyCode "

                        ' The branch name comes from constituentbank, matched on bankcode, instead
                        ' of from branchmaster.
                        mFROMSource = " a, trnremitdetails f,constituentbank c, ddpaid g, users u1,users u2 " & _
                                      " Where a.Auto = f.Auto And a.TrnDate = f.TrnDate And a.branchcode = f.branchcode  and f.remconstituentbankcode = c.bankcode and g.branchcode = f.branchcode and f.acno= g.acno " & _
                                      " and f.instrumentalpha = g.alphacode and f.instrumentnumber =g.instrumentnumber " & _
                                      " And a.Operator = u1.Code  And a.Supervisor = u2.Code " & _
                                      " and g.paidDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                                      " and a.status=0 and a.acno =" & macno & mHeadSel & " and a.crdr >=" & TransactionAccountEnum.Revenue & " and a.crdr <=" & TransactionAccountEnum.Expenses & " and f.isforconstituentbank is null "
                        mOrderBySource = " order by a.CurrencyCode,brcode,instrumentalpha,instrumentnumber,pdt "
                        ' The daily and monthly segments are combined by the same working-date
                        ' rules as in branch mode.
                        If menregdate = mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from dailytransactions" & mFROMSource
                        End If

                        If mstregdate <> mworkingdate And menregdate = mworkingdate Then
                            mcommand = mcommand & " union all "
                        End If

                        If mstregdate <> mworkingdate Then
                            mcommand = mcommand & mSelectionString & " from monthlytransactions " & mFROMSource
                        End If

                        mcommand = mcommand & mOrderBySource

                    End If
                End If
                ' The finished SQL is logged under the method name with the transfer type
                ' appended, so each type's query can be found separately.
                AddToLog("GetDDPaidRegister" & mopttype, mcommand)
                rs = OpenDataTable(mcommand, "", True)

                ' A draft report (type 1) is filled even when the query returns no rows. MT and TT
                ' reports are filled only when rows exist; otherwise the function returns Nothing.
                If mopttype = 1 OrElse rs.Rows.Count > 0 Then

                    ' The whole result table is bound to the report's first database table.
                    mCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
                    'To Get Office Remit A/c
                    mRmAcName = " select description as RemitAcNm from remitparameters where accountcode = " & macno
                    AddToLog("GetDDPaidRegister" & mopttype, mRmAcName)
                    rsName = OpenDataTable(mRmAcName, "", True)

                    ' The first matching row's description is used. With no match, the title shows
                    ' an empty name.
                    If rsName.Rows.Count > 0 Then
                        mRmAcName = rsName.Rows(0).Item("RemitAcNm")
                    Else
                        mRmAcName = ""
                    End If
                    ' text3 is the column heading for the instrument number, and it changes with
                    ' the transfer type. The title combines rptname, the paid-date range, the
                    ' account, its remit name, the branch range and the working date.
                    If mopttype = 1 Then
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DD No."
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rptname & " Paid Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & mRmAcName & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 2 Then
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "MT No"
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rptname & " Paid Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & mRmAcName & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 3 Then
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "TT No"
                        CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rptname & " Paid Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & mRmAcName & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    End If

                    ' The bank, branch, system date and user/terminal lines come from globals and
                    ' arguments. They are the same for every transfer type.
                    CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName & " " & gBranchName & "  " & gBranchCity & " " & gBranchState
                    CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString(SQLDATEFORMAT(False), usCulture)
                    CType(mCallReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID     : " & UserId & " / " & TerminalId

                    If bankNature = 10 Then
                        ' A failure while setting the group formula or the suppress flags is
                        ' caught and dropped here, so the report is still returned.
                        Try
                            ' A groupBy of 1 groups by account and shows acno1. Any other value
                            ' groups by IssueDt and shows IssueDt2. The unused field is suppressed
                            ' in both cases.
                            If groupBy = 1 Then
                                mCallReport.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{Command.acno}"
                                mCallReport.m_Report.ReportDefinition.ReportObjects("acno1").ObjectFormat.EnableSuppress = False
                                mCallReport.m_Report.ReportDefinition.ReportObjects("IssueDt2").ObjectFormat.EnableSuppress = True
                            Else
                                mCallReport.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{Command.IssueDt}"
                                mCallReport.m_Report.ReportDefinition.ReportObjects("IssueDt2").ObjectFormat.EnableSuppress = False
                                mCallReport.m_Report.ReportDefinition.ReportObjects("acno1").ObjectFormat.EnableSuppress = True
                            End If
                        Catch ex As Exception

                        End Try
                    Else
                        ' For other bank natures, the group formula is set to empty text and both
                        ' group fields are suppressed.
                        mCallReport.m_Report.DataDefinition.FormulaFields("mGrpField").Text = ""
                        mCallReport.m_Report.ReportDefinition.ReportObjects("acno1").ObjectFormat.EnableSuppress = True
                        mCallReport.m_Report.ReportDefinition.ReportObjects("IssueDt2").ObjectFormat.EnableSuppress = True
                    End If

                    blnData = True
                    GetDDPaidRegister = mCallReport.m_Report

                End If

            Else
                ' A layout that fails to load gives blnData False and a return value of Nothing.
                blnData = False
            End If

            If blnData = False Then

                blnData = False
            End If

        Catch ex As Exception
            ' Any error is rethrown, wrapped by LANVOVEXError with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetDDPaidRegister", g_modName, True)
        Finally

        End Try
    End Function

    

End Class
