' Builds the Crystal Reports stop-payment or lost register for demand draft, mail transfer or
' telegraphic transfer remittances, as a partial part of ClsReport2. The single method assembles
' an SQL text from its filters and runs it against the daily table, a month table or both. It then
' binds the rows to the report loaded as number 272 and sets the heading text objects in section
' 1. The caller reads the blnData flag with the returned ReportDocument; Nothing comes back when
' no register type is given, the report fails to load or a non-draft query finds no rows.
Imports System.Web.HttpContext
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing; blnData is set True only when the report is fully
    ''' built, False only when the report file fails to load, and is otherwise left as passed in.
    ''' macno is the account number, or the lower bound of an account range when Tacno is nonzero.
    ''' </summary>
    Public Function GetDDLostRegister(ByRef blnData As Boolean, ByVal progid As Integer, ByVal GLACNM As String,
    ByVal intbrsel As Short, ByVal mopttype As Short, ByVal macno As Long, ByVal vrddissuestdate As Date,
    ByVal vrddissueendate As Date, ByVal mstregdate As Date, ByVal menregdate As Date, ByVal lngddstbranch As Integer,
    ByVal lngddenbranch As Integer, ByVal mregistertype As Short, ByVal mbranchcode As Integer, ByVal mworkingdate As Date, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal Tacno As Double = 0) As ReportDocument

        ''''''''''''''''''''''''' THIS HANDLES STOP PAYMENT & LOST PROCESSING
        Try
            ' m_Report on this object is the report that is bound and labelled below, and is used
            ' only after GetReport returns True.
            Dim psetupmst As New clsCallReport
            Dim rsglacinfo, rsDataInfo As New DataTable
            Dim stdatetocheck As String
            Dim SelClause As String
            Dim Ocondition As String, ReportTitle As String, SupColumn As String, trnmonthtable As String
            Dim Grpclause As String, strdetailSql As String
            ' The result stays Nothing on every early exit, because the assignment at the end is
            ' skipped by each GoTo.
            GetDDLostRegister = Nothing
            ' A register type of 0 skips all work and returns Nothing without changing blnData.
            If mregistertype <> 0 Then
                ' Dates are compared through their SQL-formatted text, so an issue range that
                ' starts and ends on the working date reads only the day's table.
                If vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) And vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) Then
                    trnmonthtable = " Dailytransactions "
                Else
                    ' When both ends fall in the same month (GetTrnMonthTableName gives the same
                    ' name), that month's table is used, for example 3rd to 20th of one month; a
                    ' range crossing a month boundary falls back to the monthly table.
                    If GetTrnMonthTableName(vrddissuestdate, True) = GetTrnMonthTableName(vrddissueendate, True) Then
                        trnmonthtable = GetTrnMonthTableName(vrddissuestdate, True)
                    Else
                        trnmonthtable = " monthlytransactions "
                    End If
                End If
                ' Branches other than head office see only their own lost/stop entries; head
                ' office sees all branches.
                If mbranchcode <> HOBRANCHCODE Then
                    Ocondition = " and g.branchcode = " & mbranchcode
                End If
                ' Each option fixes both the remittance sub-type and the matching pay voucher
                ' type, so the two filters always agree.
                Select Case mopttype
                    Case 1
                        Ocondition = Ocondition & " and f.subtrcode ='DD' and a.vouchertype =" & EnumVoucherStatus.DD_PAY_VOUCHER
                        ReportTitle = "Draft "
                    Case 2
                        Ocondition = Ocondition & " and f.subtrcode ='MT' and a.vouchertype =" & EnumVoucherStatus.MT_PAY_VOUCHER
                        ReportTitle = "Mail Transfer "
                    Case 3
                        Ocondition = Ocondition & " and f.subtrcode ='TT' and a.vouchertype =" & EnumVoucherStatus.TT_PAY_VOUCHER
                        ReportTitle = "Telegrafic Transfer "
                End Select
                Select Case mregistertype
                    Case 6
                        ReportTitle = ReportTitle & " Stop Payment Register "
                    Case 7
                        ReportTitle = ReportTitle & " Lost Register "
                End Select
                ' Remitting branch range filter applies only to own-bank branches (selection 1);
                ' selection 2 uses constituent banks and has no range here.
                If intbrsel = 1 Then
                    Ocondition = Ocondition & " and f.rembranchcode between " & lngddstbranch & " and " & lngddenbranch
                End If
                ' Adds the issue date range to both the filter and the title, in the same SQL date
                ' format used elsewhere.
                If Trim(vrddissuestdate) <> "" And Trim(vrddissueendate) <> "" Then
                    Ocondition = Ocondition & " and g.issuedate between '" & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                    ReportTitle = ReportTitle & " Issue Date : " & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & " And " & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture)
                End If
                ' Report 272 must load as a file before any query is built; failure ends with
                ' blnData False.
                If psetupmst.GetReport(272, RptFileTypeEnum.File, True) = True Then
                    ' The select and join text is built for options 1 to 3 (drafts, MT and TT).
                    If mopttype = 1 Or mopttype = 2 Or mopttype = 3 Then
                        ' Commission is passed through the database's null-replacement function so
                        ' missing commission shows as 0; the aliases (CancelDt, cancelCharge,
                        ' CancelRemark) are the field names the report template binds to.
                        SelClause = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission , a.auto,A.VoucherNumber,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber, " & _
                        " f.protectionNumber as ProtNo,g.issuedate as IssueDt,g.transactiondate as CancelDt, " & _
                        " rembranchcode as RemBrCode,c.name as RemBrName,a.Amount,a.crdr,A.Particulars,f.favouring, " & _
                        " g.chargesamount as cancelCharge,u1.alphacode as oprName, u2.alphacode as supname, " & _
                        " g.remark1 as CancelRemark "
                        ' Selection 1 names the remitting branch from branchmaster; selection 2
                        ' names it from the constituent bank and branch tables, joined on both
                        ' bank and branch codes.
                        If intbrsel = 1 Then
                            Grpclause = " A, trnremitdetails f,branchmaster c,users u1, users u2,draftlost g " & _
                            " Where a.Auto = f.Auto And a.branchcode = f.branchcode And a.acno = f.acno  and f.rembranchcode = c.code "
                        ElseIf intbrsel = 2 Then
                            Grpclause = " A, trnremitdetails f,constituentbank c,constituentbranch c1,users u1, users u2,draftlost g " & _
                            " Where a.Auto = f.Auto And a.branchcode = f.branchcode And a.acno = f.acno  and f.remconstituentbankcode = c.bankcode" & _
                            " and f.remconstituentbranchcode = c1.cbrcode and c1.cbcode = C.Bankcode "
                        End If

                        ' Each transaction row is matched to its draftlost entry by branch, alpha
                        ' series, instrument number, issue date and sub-type, and the lost/stop
                        ' date must fall in the register date range. The account filter is a
                        ' single account when Tacno is 0, else macno to Tacno. The text ends open
                        ' at Instrumentstatus so the next step can append the status value.
                        Grpclause = Grpclause & " and f.branchcode = g.branchcode and f.instrumentalpha = g.alphaseries " & _
                        " and f.instrumentnumber = g.instrumentnumber and f.trndate = g.issuedate and f.subtrcode = g.ddmttt " & _
                       " And g.Operator = u1.Code  And g.Supervisor = u2.Code " & _
                       " and a.status=0 " & _
                       " and g.TransactionDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & " " & " and f.Instrumentstatus= "

                        ' Register 6 appends the full stop-payment status; 2 and 7 append the full
                        ' lost status; both also require the entry to be authorised. Any other
                        ' value leaves the status comparison without a value.
                        Select Case mregistertype
                            Case 6
                                Grpclause = Grpclause & EnumVoucherStatus.DD_FULL_STP & " and g.islostddauthorised =1 "
                                ReportTitle = ReportTitle & " StopPayment "
                            Case 2, 7
                                Grpclause = Grpclause & EnumVoucherStatus.DD_FULL_LOST & " and g.islostddauthorised =1 "
                                ReportTitle = ReportTitle & " Lost "
                        End Select
                        ' The branch, sub-type, remit range and issue date conditions are added
                        ' after the joins so they apply to whichever table is queried.
                        Grpclause = Grpclause & Ocondition
                        SupColumn = " order by rembrcode,instrumentalpha,instrumentnumber,CancelDt "
                    End If
                    ' The daily table is read only when the issue range ends on the working date.
                    If vrddissueendate = mworkingdate Then
                        strdetailSql = strdetailSql & SelClause & " from dailytransactions " & Grpclause
                    End If
                    ' The month or monthly table is read whenever the range starts before the
                    ' working date. Example: working date 15th, issue range 1st to 15th gives
                    ' daily UNION ALL month table; 15th to 15th gives daily only; 1st to 10th
                    ' gives the month table only.
                    If vrddissuestdate <> mworkingdate Then
                        ' UNION ALL is needed only when the daily part was already written, so
                        ' both selects share one column list.
                        If vrddissuestdate <> mworkingdate And vrddissueendate = mworkingdate Then
                            strdetailSql = strdetailSql & " union all "
                        End If
                        strdetailSql = strdetailSql & SelClause & " from " & trnmonthtable & Grpclause
                    End If

                    ' The ORDER BY is added once after the union, so it sorts the combined rows by
                    ' remitting branch, series, number and lost/stop date.
                    strdetailSql = strdetailSql & SupColumn
                    ' The final SQL is logged under the method name plus the option number before
                    ' it runs.
                    AddToLog("GetDDLostRegister" & mopttype, strdetailSql)
                    rsglacinfo = OpenDataTable(strdetailSql, "", True)
                    ' Drafts (option 1) go on to print even with no rows; MT and TT with no rows
                    ' leave without a report.
                    If mopttype = 1 Then
                        'Do nothing, let it be as it is
                    ElseIf rsglacinfo.Rows.Count <= 0 Then
                        GoTo ExitData
                    End If
                    ' The report's first table is bound directly to the query result, so the
                    ' column aliases above must match the template fields.
                    psetupmst.m_Report.Database.Tables(0).SetDataSource(rsglacinfo)

                    ' The remittance account description is read for the title; the title lines
                    ' below use its first row, so an account with no remitparameters entry raises
                    ' an error that the Catch rethrows.
                    stdatetocheck = " select description as RemitAcNm from remitparameters where accountcode = " & macno
                    AddToLog("GetDDLostRegister" & mopttype, stdatetocheck)
                    rsDataInfo = OpenDataTable(stdatetocheck, "", True)
                    ' Each option relabels the instrument number column and builds the same title
                    ' text, differing only in the label.
                    If mopttype = 1 Then
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "DD No."
                        ' Example title: "Draft  Stop Payment Register ... StopPayment Date <from>
                        ' to <to> A/c No <acno> <name>, Remit Branch <a> To <b> Taken As On
                        ' <working date>".
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & rsDataInfo.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 2 Then
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "MT No"
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & rsDataInfo.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 3 Then
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "TT No"
                        DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & rsDataInfo.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    End If

                    ' The header uses the current session's bank and branch globals and the
                    ' machine clock for the system date.
                    DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), TextObject).Text = gBankName & " " & gBranchName & "  " & gBranchCity & " " & gBranchState
                    DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString(SQLDATEFORMAT(False), usCulture)
                    DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), TextObject).Text = "User ID     : " & UserId & " / " & TerminalId
                    ' Register 6 and 2/7 label the date and charge columns, which show the
                    ' draftlost transaction date and charges amount.
                    Select Case mregistertype
                        Case 6
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text18"), TextObject).Text = "Stop Payment Remark "
                            ' The remark field and its label are hidden for both register types,
                            ' so setting the label text above does not show.
                            psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("cancelremark1").ObjectFormat.EnableSuppress = True
                            psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text18").ObjectFormat.EnableSuppress = True
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text5"), TextObject).Text = "SP Date"
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), TextObject).Text = "SP Chrg"
                        Case 2, 7
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text18"), TextObject).Text = "Lost Remark "
                            psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("cancelremark1").ObjectFormat.EnableSuppress = True
                            psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text18").ObjectFormat.EnableSuppress = True
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text5"), TextObject).Text = "Lost Dt"
                            DirectCast(psetupmst.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), TextObject).Text = "Lost Chrg"
                    End Select
                    ' Reached only after binding and labelling have all succeeded.
                    blnData = True
                Else
                    blnData = False
                    GoTo ExitData
                End If
                ' Reached also for drafts with no rows, so the caller may get an empty report with
                ' blnData True.
                GetDDLostRegister = psetupmst.m_Report
            End If
ExitData:
            ' This check changes nothing; blnData keeps whatever the paths above left.
            If blnData = False Then
                blnData = False
            End If
            Exit Function
        Catch ex As Exception
            ' Any error, including a missing remit account row, is wrapped by LANVOVEXError with
            ' the module name and rethrown, so the caller never gets a partial report.
            Throw (LANVOVEXError(ex, "GetDDDuplicateRegister", g_modName, True))
        End Try
    End Function


End Class
