' Builds three Crystal register reports for a range of account numbers, optionally limited to one
' branch: stop payments, joint holders, and signatories or power-of-attorney mandatees. Each
' function loads a fixed report template through clsCallReport.GetReport and builds its SQL by
' joining strings. It then fills a DataTable with OpenDataTable, logs the SQL, writes header text
' into named text objects, and binds the table as the template's first data source. The ByRef flag
' is set True once data is bound, and an empty result returns Nothing with the flag False. When
' the second-date option is on and the loaded report type is not 2, region-calendar dates from
' RegionDateMst are added and the layout parts that show them are unsuppressed.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.Common
Imports Solroza.Banking.CBS.CBSData.DataAccessLayer
Imports System.Data.SqlClient


Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the stop-payment register of authorised entries whose StopPayDate falls between
    ''' FDate and ToDate. mRepOption 0 keeps status 0 rows, 1 keeps status 1 rows and selects the
    ''' reversal title, and any other value adds no status filter beyond excluding status 9.
    ''' </summary>
    Function GetStopPaymentReg(ByRef blndata As Boolean, ByVal mRepOption As Short, ByVal mStAcNo As Double, ByVal mEndAcNo As Double,
                               ByVal FDate As Date, ByVal ToDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                               ByVal UserId As String, ByVal TerminalID As Integer, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument

        Dim dtStopPaymentReg As New DataTable
        Dim ReportName As clsCallReport
        Dim strSql As String = ""
        Dim strOpdb As String
        Dim Obj As clsSqlServer
        Dim mDateString As String = ""

        ReportName = New clsCallReport
        strOpdb = ""

        Obj = New clsSqlServer
        Try

            ' Template 16 must load first because every later step writes into
            ' ReportName.m_Report; if it fails, the caller gets Nothing with blndata False.
            If ReportName.GetReport(16, EnumClass.RptFileTypeEnum.CrystalFile, True) = False Then
                blndata = False
                GetStopPaymentReg = Nothing
                Exit Function
            End If
            ' mDateString is appended to the report title later and stays empty unless the second
            ' date is requested and the report type is not 2.
            If mShowSecondDate AndAlso ReportName.mByteReportType <> 2 Then
                mDateString = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
            End If

            If mRepOption < 0 And mRepOption > 2 Then
                Return Nothing
            End If

            strSql = " select a.acno,a.chequenumber,a.pages,a.instructiondate,a.stoppaydate, " & " a.stoppaytime,a.amount,a.favouring,a.reversaldate,b.name," & "c.alphacode,c.basetype,c.accountname,c.code,   op.alphacode as opt," & "sp.alphacode as spr,rop.alphacode as ropt,rsp.alphacode as rspr," & "a.stoppayremarks,c.CurrencyCode,a.ReversalReason "

            ' Both branches add the same three column names, either looked up in RegionDateMst or
            ' as empty strings, so the row shape does not depend on the option when the report
            ' type is not 2; for type 2 neither set is added.
            If mShowSecondDate Then
                If ReportName.mByteReportType <> 2 Then
                    strSql = strSql & " , (Select RegionDate From RegionDateMst where EnglishDate = a.instructiondate) as oinstructiondate " & " , (Select RegionDate From RegionDateMst where EnglishDate = a.stoppaydate) as ostoppaydate " & " , (Select RegionDate From RegionDateMst where EnglishDate = a.reversaldate) as oreversaldate "

                End If
            Else
                If ReportName.mByteReportType <> 2 Then
                    strSql = strSql & " , '' as oinstructiondate " & " , '' as ostoppaydate" & " , '' as oreversaldate "

                End If
            End If

            ' The left joins to users keep entries with no matching operator or supervisor, and
            ' those rows show null codes. Status is read through the null-replacement function
            ' from GetIsNullForSQL, so a null status counts as 0 and passes the <>9 test.
            strSql = strSql & " from stoppayment a " & " LEFT OUTER JOIN users op ON a.operator=op.code " & " LEFT OUTER JOIN users sp ON a.supervisor=sp.code " & " LEFT OUTER JOIN users rop ON a.reversaloperator=rop.code " & " LEFT OUTER JOIN users rsp ON a.reversalsupervisor=rsp.code " & " ,accounts b,accounttype c " & " Where a.acno = b.acno And b.AcType = c.Code And b.CurrencyCode=c.CurrencyCode " & " and a.acno between " & mStAcNo & " and " & mEndAcNo & " and a.authorised=1 and " & GetIsNullForSQL() & "(a.status,0)<>9 "
            ' Example: mRepOption 0 keeps only status 0 rows and 1 keeps only status 1 rows. With
            ' 2, neither filter is added, so status 0 and 1 rows appear together.
            If mRepOption = 0 Then
                strSql = strSql & "and " & GetIsNullForSQL() & "(a.status,0)=0 "
            ElseIf mRepOption = 1 Then
                strSql = strSql & "and " & GetIsNullForSQL() & "(a.status,0)=1 "
            End If
            ' When the branch equals the head-office code, no branch filter is added and entries
            ' from every branch in the range are listed.
            If mBranchCode <> HOBRANCHCODE Then
                strSql = strSql & " and a.branchcode =" & mBranchCode
            End If
            ' BETWEEN includes both ends, so entries stopped on FDate or on ToDate are included;
            ' the dates are formatted by GetDateStringForSQL without a time part.
            strSql = strSql & " and a.StopPayDate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(ToDate, False) & "' "
            ' The ordering returns rows by account base type and type code, then by account number
            ' and cheque number.
            strSql = strSql & "order by c.basetype,c.code,a.acno,a.chequenumber"

            dtStopPaymentReg = OpenDataTable(strSql, "", True)
            ' The SQL is logged only after the query returns, so a failing query goes straight to
            ' the outer Catch without a log entry here.
            AddToLog("GetStopPaymentReg", strSql)
            If dtStopPaymentReg.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' The layout edits sit in their own Try with an empty Catch, so an object missing from
            ' the template is ignored and the report is still produced.
            Try
                CType(ReportName.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                CType(ReportName.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserId & "\" & TerminalID
                CType(ReportName.m_Report.ReportDefinition.Areas("Area7").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & DateTime.Today.ToString("dd/MM/yyyy") & " Time : " & DateTime.Now.ToString("HH:mm")
                If mShowSecondDate Then
                    If ReportName.mByteReportType <> 2 Then
                        ' DetailSection1 and DetailSection3 are visible only when region dates
                        ' were selected, and are suppressed otherwise; report type 2 leaves them
                        ' as the template has them.
                        ReportName.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        ReportName.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = False
                    End If
                Else
                    If ReportName.mByteReportType <> 2 Then
                        ReportName.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        ReportName.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = True
                    End If
                End If
            Catch _exx As Exception
            End Try


            ' The title depends only on mRepOption: 1 gives the reversal register wording, and
            ' every other value gives the plain register.
            If mRepOption = 1 Then
                CType(ReportName.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Stop-Payment Reversal Register For Account no " & mStAcNo & "  to  " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MMM/yyyy") & mDateString
            Else
                CType(ReportName.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Stop-Payment Register For Account no " & mStAcNo & "  to  " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MMM/yyyy") & mDateString
            End If

            ' Binding comes last, after all text edits, and only the first table of the template
            ' receives the data.
            ReportName.m_Report.Database.Tables(0).SetDataSource(dtStopPaymentReg)
            blndata = True
            GetStopPaymentReg = ReportName.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStopPaymentReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists joint holders from jointnames together with the primary account name for accounts
    ''' between mStartAcNo and mEndAcNo, using template 18; mEndAcNo is ByRef but is only read.
    ''' </summary>
    Function GetJointName(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByRef mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSeconddate As Boolean = False) As ReportDocument

        Dim rptACopeningreg As New DataTable
        Dim ReportName As New clsCallReport
        Dim strSql As String = ""
        Dim strOpdb As String
        Dim mDateString As String = ""

        ReportName = New clsCallReport


        strOpdb = ""
        Try

            If ReportName.GetReport(18, EnumClass.RptFileTypeEnum.CrystalFile, True) = False Then
                GetJointName = Nothing
                Exit Function
            End If

            ' And evaluates both operands here, unlike AndAlso in GetStopPaymentReg, but the
            ' result is the same because both are plain values.
            If mShowSeconddate And ReportName.mByteReportType <> 2 Then
                mDateString = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
            End If

            ' c.alphacode is selected twice, once aliased as alpha and once under its own name.
            strSql = "select a.name as jname,b.name as aname, a.birthdate,a.acno,c.alphacode as alpha,c.basetype,b.branchcode,c.Alphacode,c.CurrencyCode "
            If mShowSeconddate Then
                If ReportName.mByteReportType <> 2 Then
                    strSql = strSql & " , (Select RegionDate from RegionDateMst where Englishdate = a.birthdate) as obirthdate "
                End If
            Else
                If ReportName.mByteReportType <> 2 Then
                    strSql = strSql & " , '' as obirthdate "
                End If
            End If
            ' The range test and the branch filter below use the jointnames row's acno and
            ' branchcode, while the ordering uses the account's branch code.
            strSql = strSql & "from jointnames a,accounts b,accounttype c " & "where a.acno = b.acno and c.code = b.actype and b.CurrencyCode = c.CurrencyCode  and " & "a.acno between " & mStartAcNo & " and " & mEndAcNo
            If mBranchCode <> HOBRANCHCODE Then
                strSql = strSql & " and a.branchcode =" & mBranchCode
            End If
            strSql = strSql & " order by b.branchcode, a.acno"

            rptACopeningreg = OpenDataTable(strSql, "", True)
            AddToLog("GetJointName", strSql)
            If rptACopeningreg.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' As in the stop-payment report, layout errors are swallowed so that a template
            ' lacking one of these objects still returns data.
            Try
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & DateTime.Now.ToString("dd/MM/yyyy") & " Time : " & DateTime.Now.ToString("HH:mm")
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBk"), TextObject).Text = gStrRepHeader
                ' The title date here uses dd/MM/yyyy, whereas the stop-payment title uses
                ' dd/MMM/yyyy.
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Joint Name Register For Account no " & mStartAcNo & " to " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy") & mDateString
                If mShowSeconddate Then
                    If ReportName.mByteReportType <> 2 Then
                        ' Only the obirthdate1 field object is toggled here, not a whole section.
                        CType(ReportName.m_Report.ReportDefinition.Sections("Section3").ReportObjects("obirthdate1"), ReportObject).ObjectFormat.EnableSuppress = False
                    End If
                Else
                    If ReportName.mByteReportType <> 2 Then
                        CType(ReportName.m_Report.ReportDefinition.Sections("Section3").ReportObjects("obirthdate1"), ReportObject).ObjectFormat.EnableSuppress = True
                    End If
                End If
            Catch _exx As Exception
            End Try

            ReportName.m_Report.Database.Tables(0).SetDataSource(rptACopeningreg)
            blnData = True
            GetJointName = ReportName.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointName", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Uses template 19 for signatories or power-of-attorney names. mOptNames picks the source
    ''' table, and both tables are read with the same query shape and column aliases.
    ''' </summary>
    Function GetSignatories(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByRef mEndAcNo As Double, ByVal mOptNames As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument

        Dim rptACopeningreg As New DataTable
        Dim ReportName As New clsCallReport
        Dim strSql As String = ""
        Dim strOpdb As String

        ReportName = New clsCallReport

        strOpdb = ""
        Try

            If ReportName.GetReport(19, EnumClass.RptFileTypeEnum.CrystalFile, True) = False Then
                GetSignatories = Nothing
                Exit Function
            End If


            ' This block runs before the query is built because strOpdb is spliced into the FROM
            ' clause. Only values 3 and 5 set the table name and the matching column heading and
            ' title.
            Try
                If mOptNames = 3 Then
                    strOpdb = "signatories"
                    CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtName"), TextObject).Text = "Signatories"
                    CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Signatories Register For The A/c Between " & mStartAcNo & " And " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                ElseIf mOptNames = 5 Then
                    strOpdb = "powerofattorney"
                    CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtName"), TextObject).Text = "Mandatee Names"
                    CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Power of Attorney Register For The A/c Between " & mStartAcNo & " And " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                End If
            Catch _exx As Exception
            End Try

            ' Both source tables must supply name, acno, designation, limit and branchcode, which
            ' are aliased to spnames, desg and lmt for the template.
            strSql = "select a.name as spnames,a.acno,b.alphacode as alphacode,c.name, a.designation as desg,a.limit as lmt ,c.branchcode,b.CurrencyCode " & " from " & strOpdb & " a,accounttype b ,accounts c " & " where a.acno = c.acno and c.actype = b.code and c.CurrencyCode = b.CurrencyCode and " & "a.acno between " & mStartAcNo & " and " & mEndAcNo
            If mBranchCode <> HOBRANCHCODE Then
                strSql = strSql & " and a.branchcode =" & mBranchCode
            End If
            ' Rows are ordered by the account's branch first, so each branch's accounts come
            ' together, then by account type and account number.
            strSql = strSql & " order by c.branchcode, b.basetype,b.code,a.acno "
            rptACopeningreg = OpenDataTable(strSql, "", True)
            AddToLog("GetSignatories", strSql)
            If rptACopeningreg.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The bank header and the user and terminal text go into the page header, while the
            ' system date and time go into the page footer in this template.
            Try
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                CType(ReportName.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                CType(ReportName.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & DateTime.Now.ToString("dd/MM/yyyy") & " Time : " & DateTime.Now.ToString("HH:mm")
            Catch _exx As Exception
            End Try

            ' The DataTable is bound to the template's first table only after the empty check, so
            ' an empty result never reaches the report.
            ReportName.m_Report.Database.Tables(0).SetDataSource(rptACopeningreg)
            blnData = True
            GetSignatories = ReportName.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSignatories", g_modName, True)

        End Try

    End Function


End Class
