' Builds two Crystal remittance registers for draft (DD), mail transfer (MT) and telegraphic
' transfer (TT) instruments: one lists cancelled or revalidated instruments, the other lists
' duplicates issued. Each method follows the same steps. It assembles a WHERE filter and a report
' caption from the options, loads the report template through clsCallReport.GetReport, and builds
' and logs the SQL. It then fills a DataTable with OpenDataTable, binds that table to the report's
' first table, and overwrites header text objects. The caller gets the filled ReportDocument, and
' the ByRef blnData flag tells it whether a report was produced.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Utility
Partial Public Class ClsReport2
    Inherits clsCommon


#Region "Remittance Registers"
    ''' <summary>
    ''' Returns the cancel register when mregistertype is 3 and the revalidate register when it is
    ''' 5, both using the Rpt_RemDDCanReg template. intbrsel picks the master that supplies the
    ''' remitting branch name. When nothing is built, the function returns Nothing and blnData keeps
    ''' the value the caller passed in.
    ''' </summary>
    Public Function GetDDCancelRegister(ByRef blnData As Boolean, _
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
                                 Optional ByVal Tacno As Double = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mRptMsg As String
        ' These strings start as Nothing and grow by concatenation. VB treats Nothing as empty
        ' text, so the first "&" needs no initial value.
        Dim mFltr, msql, mvoucher, mTable, mcolqry As String
        Dim mGroupBy1 As String

        Try
            Dim creportobject As New clsCallReport

            Dim dtData As New DataTable

            Dim dtParamData As New DataTable

            ' The ALL_Register choice produces no report here: the whole body is skipped and
            ' Nothing is returned.
            If mregistertype <> RemitRegister.ALL_Register Then

                ' Outside the head office, rows are limited to the issuing branch. At the head
                ' office mFltr stays empty, so every branch is included.
                If mbranchcode <> HOBRANCHCODE Then
                    mFltr = " and g.branchcode = " & mbranchcode
                End If

                ' mopttype selects the instrument kind by its subtrcode (1 = DD, 2 = MT, 3 = TT)
                ' and starts the caption text.
                If mopttype = 1 Then
                    mFltr = mFltr & " and f.subtrcode ='DD' "
                    mRptMsg = "Draft "
                End If
                If mopttype = 2 Then
                    mFltr = mFltr & " and f.subtrcode ='MT' "
                    mRptMsg = "Mail Transfer "
                End If
                If mopttype = 3 Then
                    mFltr = mFltr & " and f.subtrcode ='TT' "
                    mRptMsg = "Telegrafic Transfer "
                End If


                ' The caption suffix here matches the status filter chosen later at 118, so both
                ' must use the same register-type codes.
                If mregistertype = 3 Then
                    mRptMsg = mRptMsg & " Cancel Register "
                ElseIf mregistertype = 5 Then

                    mRptMsg = mRptMsg & " ReValidate Register "
                End If


                If Trim(vrddissuestdate) <> "" And Trim(vrddissueendate) <> "" Then

                    ' Dates are written as quoted literals in the SQLDATEFORMAT(False) pattern
                    ' under usCulture, so the query text does not depend on the machine's regional
                    ' settings.
                    mFltr = mFltr & " and g.instrumentdate between '" & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                    mRptMsg = mRptMsg & " Issue Date : " & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & " And " & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture)
                End If


                ' With intbrsel = 1 the remitting branch must fall in the inclusive range, for
                ' example 10 to 25. Otherwise no range is applied and the name comes from
                ' constituentbank.
                If intbrsel = 1 Then
                    mFltr = mFltr & " and f.rembranchcode between " & lngddstbranch & " and " & lngddenbranch
                End If


                ' The template is loaded before the SQL is built. If GetReport returns False,
                ' nothing is queried and the function falls through with no report.
                If (creportobject.GetReport((ReportId.Rpt_RemDDCanReg), Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal_Report_Active, True)) Then

                    If mopttype = 1 Or mopttype = 2 Or mopttype = 3 Then


                        ' GetIsNullForSQL supplies the database's null-replacing function name, so
                        ' a missing commission comes back as 0 rather than null.
                        mcolqry = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission ,"
                        mcolqry = mcolqry & " f.instrumentalpha as instrumentalpha,"
                        mcolqry = mcolqry & "f.instrumentnumber as instrumentnumber, "
                        mcolqry = mcolqry & " f.protectionNumber as ProtNo,"
                        mcolqry = mcolqry & "g.instrumentdate as IssueDt,"
                        mcolqry = mcolqry & "g.trndate as CancelDt, "
                        mcolqry = mcolqry & " rembranchcode as RemBrCode,"
                        mcolqry = mcolqry & "c.name as RemBrName,"
                        mcolqry = mcolqry & "g.Amount,"
                        mcolqry = mcolqry & "g.Particulars,"
                        mcolqry = mcolqry & "f.favouring, "
                        mcolqry = mcolqry & " g.chargeamount as cancelCharge,"
                        mcolqry = mcolqry & "u1.alphacode as oprName, "
                        mcolqry = mcolqry & "u2.alphacode as supname, "
                        mcolqry = mcolqry & " g.particulars as CancelRemark "

                        ' IIf selects both the joined master table and its key column. Branch mode
                        ' joins branchmaster.code, and any other mode joins
                        ' constituentbank.Bankcode.
                        mvoucher = " trnremitdetails f," & (IIf(intbrsel = 1, "branchmaster c", "constituentbank c")) & ",users u1, users u2,remittransaction g "
                        mvoucher = mvoucher & " Where " & " f.rembranchcode = " & IIf(intbrsel = 1, "c.code", "c.Bankcode")
                        mvoucher = mvoucher & " and f.branchcode = g.branchcode and f.instrumentalpha = g.instrumentalpha "
                        ' Each remittance detail is matched to its transaction on branch, alpha,
                        ' number and instrument kind. f.trndate is compared with g.instrumentdate,
                        ' which ties the detail to the original issue date.
                        mvoucher = mvoucher & " and f.instrumentnumber = g.instrumentnumber and f.trndate = g.instrumentdate and f.subtrcode = g.ddbc "
                        mvoucher = mvoucher & " And g.Operator = u1.Code  And g.Supervisor = u2.Code "

                        ' The register period (mstregdate to menregdate) filters the cancel or
                        ' revalidate transaction date. The issue-date range in mFltr filters the
                        ' instrument date separately.
                        mvoucher = mvoucher & " and g.TrnDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                        mvoucher = mvoucher & " and f.Instrumentstatus= "
                        ' Type 3 needs the DD_CANCEL status with cancellation authorised. Type 5
                        ' needs DD_REVALIDATE with revalidation authorised. Unauthorised actions
                        ' never appear.
                        If mregistertype = 3 Then
                            mvoucher = mvoucher & RemitTrntype.DD_CANCEL & " and g.iscancelauthorised =1 "
                            mRptMsg = mRptMsg & " Cancel "
                        ElseIf mregistertype = 5 Then
                            mvoucher = mvoucher & RemitTrntype.DD_REVALIDATE & " and g.isrevalidationauthorised =1 "
                            mRptMsg = mRptMsg & " Revalidate "
                        End If

                        ' The option filter is appended last because the WHERE clause above
                        ' already ends with a complete condition, and every mFltr piece begins
                        ' with " and".
                        mvoucher = mvoucher & mFltr


                        ' The sort uses the output aliases (rembrcode, canceldt), so it depends on
                        ' the column names given in mcolqry.
                        mGroupBy1 = " order by rembrcode,instrumentalpha,instrumentnumber,canceldt "

                    End If

                    ' msql is Nothing at this point, so the statement is simply columns, FROM list
                    ' and sort.
                    msql = msql & mcolqry & " from " & mvoucher

                    msql = msql & mGroupBy1


                    ' The log key carries the option type, for example "GetDDCancelRegister2" for
                    ' mail transfers, so each kind's SQL can be told apart.
                    AddToLog("GetDDCancelRegister" & mopttype, msql)
                    dtData = OpenDataTable(msql, "", True)
                    ' Only MT and TT leave early on an empty result. For drafts the report is
                    ' still bound and returned with no rows.
                    If mopttype <> 1 Then
                        If dtData.Rows.Count <= 0 Then
                            GoTo BLNNODATA
                        End If
                    End If
                    ' The DataTable's column names must match the fields defined in the template's
                    ' first table.
                    creportobject.m_Report.Database.Tables(0).SetDataSource(dtData)

                    ' The remittance account's description is looked up by macno and inserted into
                    ' the title after the account number.
                    mTable = " select description as RemitAcNm from remitparameters where accountcode = " & macno
                    dtParamData = OpenDataTable(mTable, "", True)

                    If mopttype = 1 Then
                        ' text3 heads the instrument-number column, so one template serves all
                        ' three kinds. The title combines caption, register period, account,
                        ' remit-branch range and working date.
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "DD No."
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRptMsg & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & dtParamData.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 2 Then
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "MT No"
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRptMsg & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & dtParamData.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    ElseIf mopttype = 3 Then
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text3"), TextObject).Text = "TT No"
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRptMsg & " Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & dtParamData.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)
                    End If

                    ' These header fields come from the shared branch globals and the current
                    ' clock, not from the query.
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), TextObject).Text = gBankName & " " & gBranchName & "  " & gBranchCity & " " & gBranchState
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString(SQLDATEFORMAT(False), usCulture)
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), TextObject).Text = "User ID     : " & UserId & " / " & TerminalId
                    ' The same template serves both register types, and these three labels are
                    ' renamed to match cancellation or revalidation.
                    If mregistertype = 3 Then
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text18"), TextObject).Text = "Cancel Remark "
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text5"), TextObject).Text = "Cancel Dt"
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), TextObject).Text = "Cancel Chrg"
                    ElseIf mregistertype = 5 Then
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text18"), TextObject).Text = "ReValidate Remark "
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text5"), TextObject).Text = "Revl Dt"
                        CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), TextObject).Text = "Revl Chrg"
                    End If


                    ' This is the only place the return value is set, so every path that skips it
                    ' returns Nothing.
                    GetDDCancelRegister = creportobject.m_Report
                    blnData = True

                End If


            End If

' The label is the early exit for an empty MT or TT result. blnData was not set to True on that
' path.
BLNNODATA:
            If Not blnData Then
                blnData = False
            End If
        Catch ex As Exception
            ' Any failure leaves through LANVOVEXError, tagged with this method name and g_modName.
            Throw LANVOVEXError(ex, "GetDDCancelRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the duplicate-instrument register from the Rpt_RemDDDUpReg template. It reads both
    ''' dailytransactions and monthlytransactions so duplicates are found whichever table holds
    ''' their voucher. Unlike the cancel register, it always joins branchmaster and always applies
    ''' the remit-branch range.
    ''' </summary>
    Public Function GetDDDuplicateRegister(ByRef blnData As Boolean, _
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
                                Optional ByVal Tacno As Double = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mRptMsg As String
        Dim creportobject As New clsCallReport

        Dim dtData As New DataTable

        Dim dtParamData As New DataTable

        Dim mFltr, msql, mvoucher, mTable, mcolqry As String
        Dim moutqry, isqry, mGroupBy1 As String

        Try
            ' As in the cancel register, the ALL_Register choice skips everything and returns
            ' Nothing.
            If mregistertype <> RemitRegister.ALL_Register Then

                If mbranchcode <> HOBRANCHCODE Then
                    mFltr = " and g.branchcode = " & mbranchcode
                End If

                ' Each kind is also tied to a voucher type of the joined transaction row A. Drafts
                ' must additionally have printstatus 1.
                If mopttype = 1 Then
                    mFltr = mFltr & " and f.subtrcode ='DD' and a.vouchertype =" & VoucherTypesEnum.Voucher & " and f.printstatus =1 "
                    mRptMsg = "Draft Duplicate Register "
                End If
                If mopttype = 2 Then

                    ' MT duplicates are matched on journal vouchers, while drafts use ordinary
                    ' vouchers.
                    mFltr = mFltr & " and f.subtrcode ='MT' and a.vouchertype =" & VoucherTypesEnum.JournalVoucher


                    mRptMsg = "Mail Transfer Duplicate Register "

                End If
                If mopttype = 3 Then

                    ' TT takes GVoucher from VoucherTypeEnum, a different enum from the one used
                    ' for DD and MT.
                    mFltr = mFltr & " and f.subtrcode ='TT' and a.vouchertype =" & VoucherTypeEnum.GVoucher


                    mRptMsg = "Telegrafic Transfer Duplicate Register "

                End If

                ' The remit-branch range is applied in every mode here. For example, 1 to 999
                ' keeps remitting branches 1 through 999 inclusive.
                mFltr = mFltr & " and f.rembranchcode between " & lngddstbranch & " and " & lngddenbranch


                If Trim(vrddissuestdate) <> "" And Trim(vrddissueendate) <> "" Then

                    mFltr = mFltr & " and g.instrumentdate between '" & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                    mRptMsg = mRptMsg & " Issue Date : " & vrddissuestdate.ToString(SQLDATEFORMAT(False), usCulture) & " And " & vrddissueendate.ToString(SQLDATEFORMAT(False), usCulture)
                End If


                ' When the template fails to load, blnData is set to False and the function exits
                ' through BLNNODATA with no report.
                If (creportobject.GetReport((ReportId.Rpt_RemDDDUpReg), Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal_Report_Active, True)) Then

                    If mopttype = 1 Or mopttype = 2 Or mopttype = 3 Then


                        mcolqry = " select " & GetIsNullForSQL() & "(f.Commission,0) as Commission ,"
                        ' The old instrument (dupinstrumentalpha and dupinstrumentnumber) and its
                        ' replacement are both listed, so each line shows what was duplicated and
                        ' the new number.
                        mcolqry = mcolqry & " a.acno,a.auto,A.VoucherNumber,f.dupinstrumentalpha OldInstAlpha,f.dupinstrumentnumber as OldInstNo, "
                        mcolqry = mcolqry & " f.instrumentalpha newInstAlpha,f.instrumentnumber as newInstNo, "
                        mcolqry = mcolqry & " f.protectionNumber as ProtNo,g.instrumentdate as IssueDt,g.trndate as DuplicateDt, "
                        mcolqry = mcolqry & " rembranchcode as RemBrCode,c.name as RemBrName,"
                        mcolqry = mcolqry & "a.Amount,a.crdr,"
                        mcolqry = mcolqry & "A.Particulars,"
                        mcolqry = mcolqry & "f.favouring, "
                        mcolqry = mcolqry & " g.chargeamount as DupCharge,"
                        mcolqry = mcolqry & "u1.alphacode as oprName, "
                        mcolqry = mcolqry & "u2.alphacode as supname, "
                        mcolqry = mcolqry & " g.particulars as DupRemark "

                        ' The list begins with the alias " A," so it can follow either transaction
                        ' table name and both halves of the union can reuse it unchanged.
                        mvoucher = " A, trnremitdetails f,branchmaster c,remittransaction g, "
                        mvoucher = mvoucher & " users u1, users u2 "
                        mvoucher = mvoucher & " Where a.Auto = f.Auto And a.branchcode = f.branchcode And a.acno = f.acno "
                        mvoucher = mvoucher & " and f.rembranchcode = c.code "
                        mvoucher = mvoucher & " and f.branchcode = g.branchcode and f.dupinstrumentalpha = g.instrumentalpha "
                        ' The remittance transaction is matched through the old instrument's alpha
                        ' and number on the same transaction date. This links each duplicate
                        ' record to the instrument it replaced.
                        mvoucher = mvoucher & " and f.dupinstrumentnumber = g.instrumentnumber and f.trndate = g.trndate and f.subtrcode = g.ddbc "
                        mvoucher = mvoucher & " And g.Operator = u1.Code  And g.Supervisor = u2.Code "
                        ' Only authorised duplicates on active vouchers (status 0) are kept.
                        mvoucher = mvoucher & " and f.dupinstrumentstatus=1 and g.isduplicateauthorised =1 "
                        mvoucher = mvoucher & " and a.status=0"
                        mvoucher = mvoucher & " and g.TrnDate Between '" & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and "
                        ' With Tacno = 0 a single account is used. For example, macno 5 gives
                        ' "a.acno = 5", while Tacno 9 gives "a.acno between 5 and 9".
                        mvoucher = mvoucher & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & " "

                        mvoucher = mvoucher & mFltr


                        mGroupBy1 = " order by rembrcode,oldinstalpha,OldInstNo,DuplicateDt "


                    End If

                    ' Both halves share identical columns and conditions. UNION ALL keeps every
                    ' row from both tables without removing duplicates.
                    isqry = mcolqry & " from dailytransactions" & mvoucher

                    moutqry = mcolqry & " from monthlytransactions " & mvoucher

                    msql = msql & isqry

                    msql = msql & " union all "

                    msql = msql & moutqry

                    ' The ORDER BY follows the last SELECT, so it sorts the combined result by the
                    ' aliases rembrcode, oldinstalpha, OldInstNo and DuplicateDt.
                    msql = msql & mGroupBy1


                    AddToLog("GetDDDuplicateRegister" & mopttype, msql)
                    dtData = OpenDataTable(msql, "", True)
                    ' As in the cancel register, an empty result ends early only for MT and TT.
                    ' Drafts still return a report with no rows.
                    If mopttype <> 1 Then
                        If dtData.Rows.Count <= 0 Then
                            GoTo BLNNODATA
                        End If
                    End If
                    ' The unioned columns must match the field names in the template's first
                    ' table.
                    creportobject.m_Report.Database.Tables(0).SetDataSource(dtData)

                    ' The description is looked up with macno only, so for an account range the
                    ' title names just the first account.
                    mTable = " select description as RemitAcNm from remitparameters where accountcode = " & macno
                    dtParamData = OpenDataTable(mTable, "", True)


                    ' The title uses "Duplicate Date" for the register period. The caption already
                    ' carries the issue-date range added at 256.
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRptMsg & " Duplicate Date " & mstregdate.ToString(SQLDATEFORMAT(False), usCulture) & " to " & menregdate.ToString(SQLDATEFORMAT(False), usCulture) & " A/c No " & macno & " " & dtParamData.Rows(0).Item("RemitAcNm") & ", Remit Branch " & lngddstbranch & " To " & lngddenbranch & " Taken As On " & mworkingdate.ToString(SQLDATEFORMAT(False), usCulture)

                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), TextObject).Text = gBankName & " " & gBranchName & "  " & gBranchCity & " " & gBranchState
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString(SQLDATEFORMAT(False), usCulture)
                    CType(creportobject.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), TextObject).Text = "User ID     : " & UserId & " / " & TerminalId

                    ' blnData becomes True once the report is bound and its header fields are set.
                    blnData = True
                Else
                    blnData = False
                    GoTo BLNNODATA
                End If


                ' The report is returned even when the DataTable is empty, which only happens for
                ' drafts.
                GetDDDuplicateRegister = creportobject.m_Report

            End If

BLNNODATA:
            If Not blnData Then
                blnData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDDuplicateRegister", g_modName, True)
        End Try
    End Function

#End Region

End Class
