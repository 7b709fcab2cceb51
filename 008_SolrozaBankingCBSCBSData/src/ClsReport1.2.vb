' Builds four account registers as Crystal reports: account opening or closing, guardians,
' introducers and nominees. Each method loads a numbered template through clsCallReport.GetReport
' and builds a SQL string for the active DBType. It fills a DataTable with OpenDataTable, logs the
' SQL with AddToLog, binds the table to the template's first database table and writes header and
' footer text objects. The ByRef blnData flag tells the caller whether rows were found, and
' Nothing is returned when no report is produced. Failures while setting text objects are
' swallowed, while any other exception is rethrown through LANVOVEXError tagged with the method
' name.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType


Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Serves two registers from template 5, chosen by mOptRegister. With 2 it lists accounts
    ''' opened between mSDate and mEDate whose status is not 9. With 3 it lists accounts closed in
    ''' that period whose status is 9. Any other value returns Nothing without assigning blnData, so
    ''' the caller's flag keeps whatever it held before.
    ''' </summary>
    Public Function getAcOpReg(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mSDate As Date, ByVal mEDate As Date, ByVal mOptRegister As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String = ""
        Dim oReport As New clsCallReport
        Dim odt As New DataTable
        Try
            ' If the template fails to load, Nothing is returned with blnData False.
            If oReport.GetReport(5, RptFileTypeEnum.Crystal, True) Then

                ' The opening register filters and orders on openingdate and aliases it as ocdate,
                ' so the template's date column carries the opening date.
                If mOptRegister = 2 Then

                    ' Account numbers go into the text as numbers, so 1001 to 1050 gives "a.acno
                    ' between 1001 and 1050". GetIsNullForSQL supplies the null-substitution
                    ' function, so a null status counts as 0 and passes the "<>9" test. The
                    ' introducer subquery returns at most one name per account, using Rownum < 2
                    ' on Oracle and Top 1 otherwise.
                    SQL = "select a.openingdate as ocdate," _
                    & "c.alphacode as alpha, a.acno, " _
                    & " a.name, a.customernumber," _
                    & "b.resaddress1, b.resaddress2, b.resaddress3,  " _
                    & "b.rescity, b.respin, b.resphone1, b.resphone2, " _
                    & "u1.alphacode as supervisor, u.alphacode as operator,  c.basetype, " _
                    & IIf(DBType = DatabaseTypeEnum.Oracle, "(Select Name From Introducer where Acno = a.acno and Rownum < 2) ", "(Select Top 1 Name From Introducer where Acno = a.acno) ") _
                    & " as introducername ,c.Code,c.CurrencyCode, a.acno as acn," _
                    & "b.Pan, b.birthdate, b.emailid as email" _
                    & " from accounts a, customer b, accounttype c, users u, users u1 " _
                    & " Where a.CustomerNumber = b.Code And c.Code = a.AcType And a.CurrencyCode=c.CurrencyCode " _
                    & " and u1.code = a.supervisor and u.code = a.operator " _
                    & " and a.acno between " & mStartAcNo & " and " & mEndAcNo _
                    & " and a.openingdate between '" & GetDateStringForSQL(mSDate, False) & "'" _
                    & " and '" & GetDateStringForSQL(mEDate, False) & "' and " & GetIsNullForSQL() & "(a.status,0)<>9 " _
                    & " and (" & GetIsNullForSQL() & "(b.status,0)<>9 or b.status is null) "

                    ' Only the head-office code sees every branch; any other code limits rows to
                    ' accounts of that branch.
                    If mBranchCode <> HOBRANCHCODE Then
                        SQL = SQL & " and a.branchcode =" & mBranchCode & ""
                    End If

                    ' Rows come out by opening date, and by account number within the same date.
                    SQL = SQL & " order by a.openingdate,a.acno"

                    ' The statement is logged only after the query succeeds, so a failing query
                    ' reaches LANVOVEXError without a log entry.
                    odt = OpenDataTable(SQL, "", True)
                    AddToLog("getAcOpReg", SQL)

                    ' An empty result yields no report, and blnData tells the caller that nothing
                    ' matched, as opposed to an exception.
                    If odt.Rows.Count = 0 Then

                        blnData = False
                        Return Nothing
                    End If

                    ' The table is bound to the template's first database table, so the selected
                    ' column names and aliases must match that table's fields.
                    oReport.m_Report.Database.Tables(0).SetDataSource(odt)
                    ' Any failure while finding or casting a text object is ignored, and the
                    ' report is still returned with its data bound.
                    Try

                        ' With UserID "OP1" and TerminalId 3 this writes "User Id : OP1\3".
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & "\" & TerminalId
                        CType(oReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The period dates use dd/MMM/yyyy, while the working date uses
                        ' dd/MM/yyyy.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Opening Register For Account no " & mStartAcNo & "  to  " & mEndAcNo & " For The Period Between " & mSDate.ToString("dd/MMM/yyyy") & " And " & mEDate.ToString("dd/MMM/yyyy") & " As On " & mWorkingDate.ToString("dd/MM/yyyy")

                        ' The same template serves both registers, so this caption tells the
                        ' reader which date the ocdate column holds.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Opening Date"

                    Catch ex As Exception

                    End Try

                    blnData = True

                ElseIf mOptRegister = 3 Then


                    ' Uses the same column list and aliases as the opening query, with closingdate
                    ' as ocdate, so template 5 fits both. Unlike the opening query, a customer
                    ' with a null status fails "<>9" here only if the null-substitution leaves it
                    ' equal to 9, which a 0 default does not.
                    SQL = "select a.closingdate as ocdate," _
                     & " c.alphacode as alpha," _
                     & " a.acno, a.name,a.customernumber," _
                     & " b.resaddress1, b.resaddress2, " _
                     & " b.resaddress3, b.rescity, b.respin," _
                     & " b.resphone1, b.resphone2, u1.alphacode as supervisor ," _
                     & " u.alphacode as operator,  c.basetype ," _
                     & IIf(DBType = DatabaseTypeEnum.Oracle, "(Select Name From Introducer where Acno = a.acno and Rownum < 2) ", "(Select Top 1 Name From Introducer where Acno = a.acno) ") _
                     & "  as introducername  ,c.Code,c.CurrencyCode, a.acno as acn," _
                     & "b.Pan , b.BirthDate, b.Emailid as email " _
                     & " from accounts a, customer b, accounttype c, users u, users u1 " _
                     & " Where a.customernumber = b.Code And c.Code = a.AcType And a.CurrencyCode=c.CurrencyCode " _
                     & " and u.code = a.operator and u1.code = a.supervisor and a.acno between " & mStartAcNo & " and " & mEndAcNo _
                     & " and a.closingdate between '" & GetDateStringForSQL(mSDate, False) & "' and '" & GetDateStringForSQL(mEDate, False) & "' and " & " " & GetIsNullForSQL() & "(a.status,0)=9 and " & GetIsNullForSQL() & "(b.status,0)<>9"


                    ' Same branch restriction as the opening register.
                    If mBranchCode <> HOBRANCHCODE Then
                        SQL = SQL & " and a.branchcode =" & mBranchCode & ""
                    End If

                    ' Rows come out by closing date, then by account number.
                    SQL = SQL & " order by a.closingdate,a.acno"

                    ' Runs the query and logs it, in the same order as the opening branch.
                    odt = OpenDataTable(SQL, "", True)
                    AddToLog("getAcOpReg", SQL)

                    ' An empty closing register is reported through blnData = False and a Nothing
                    ' return.
                    If odt.Rows.Count = 0 Then

                        blnData = False
                        Return Nothing
                    End If

                    ' Binds the closing rows to the same first database table of template 5.
                    oReport.m_Report.Database.Tables(0).SetDataSource(odt)
                    Try

                        ' This writes "User Id : OP1 / 3" for the same inputs.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                        ' The footer object is looked up as "txtSysdate" here.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                        ' mSDate and mEDate are concatenated without a format string, so their
                        ' text follows the current culture's default date conversion.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Closing Register For Account no " & mStartAcNo & "  to  " & mEndAcNo & " For The Period Between " & mSDate & " And " & mEDate & " As On " & mWorkingDate.ToString("dd/MM/yyyy")

                        ' Labels the shared ocdate column as the closing date.
                        CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Closing Date"

                    Catch ex As Exception

                    End Try

                    blnData = True

                Else
                    ' Covers any mOptRegister other than 2 or 3.
                    Return Nothing

                End If
            Else
                ' Reached when template 5 cannot be loaded.
                blnData = False
                Return Nothing
            End If

            ' Returns the loaded ReportDocument held by clsCallReport, with its data bound.
            Return oReport.m_Report


        Catch ex As Exception
            ' Covers failures from OpenDataTable, AddToLog and SetDataSource, but not failures
            ' from the text-object block.
            Throw LANVOVEXError(ex, "getAcOpReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists guardians from template 6 for accounts in the given number range. It has no date
    ''' filter, and it joins each guardian to its account and to the account type matched on both
    ''' code and currency.
    ''' </summary>
    Public Function getGuardian(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQL As String = ""
        Dim mHeader As String = ""

        Dim oReport As New clsCallReport
        Dim odt As New DataTable


        Try
            If oReport.GetReport(6, RptFileTypeEnum.Crystal, True) Then


                ' The account holder's name is aliased aname so that it stays apart from the
                ' guardian's own name column.
                SQL = "Select a.auto,a.branchcode,a.name, a.acno as acn, b.alphacode, c.name as aname,b.AlphaCode,b.CurrencyCode from guardian a, accounttype b, accounts c " _
                     & " where a.acno between " & mStartAcNo & " and " & mEndAcNo _
                     & " and a.acno = c.acno and c.actype = b.code and c.CurrencyCode=b.CurrencyCode "

                ' Filters on the guardian row's branchcode, not the account's.
                If mBranchCode <> HOBRANCHCODE Then
                    SQL = SQL & " and a.branchcode =" & mBranchCode & ""
                End If

                ' Ordering by basetype and type code groups guardians by account type before
                ' account number.
                SQL = SQL & " order by b.basetype, b.code, a.acno "

                odt = OpenDataTable(SQL, "", True)
                AddToLog("getGuardian", SQL)

                ' Zero rows return Nothing with blnData False.
                If odt.Rows.Count <= 0 Then

                    blnData = False
                    Return Nothing
                End If

                ' The template's first table must expose the selected columns under these names.
                oReport.m_Report.Database.Tables(0).SetDataSource(odt)
                Try
                    ' This template's header object is txtBr, not txtBk.
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Guardian Register Report For The A/c Between " & mStartAcNo & " And " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The system date shown is the working date, not the machine date, paired with
                    ' the machine time. For example, a working date of 5 March gives
                    ' "05/Mar/yyyy", followed by the current HH:mm.
                    CType(oReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception

                End Try

                blnData = True

            Else
                blnData = False
                Return Nothing
            End If
            Return oReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getGuardian", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists accounts that have an introducer, from template 7. Each row carries the introducer's
    ''' account number and name, plus the account's closing balance on its opening date.
    ''' </summary>
    Public Function getIntroducer(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal fromDate As Object = Nothing, Optional ByVal toDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim oReport As New clsCallReport
        Dim odt As New DataTable
        Dim SQL As String
        Try
            If oReport.GetReport(7, RptFileTypeEnum.Crystal, True) Then

                ' iacno and intrname come from a second join to accounts on the introducer's
                ' account number.
                SQL = " select a.acno,a.name,am.introduceracno as iacno,b.name as intrname,c.Alphacode,c.CurrencyCode, "
                ' Adds the clearbalance column for SQL Server and Oracle. Each form yields 0 for a
                ' null balance and at most one row per account.
                Select Case DBType
                    Case DatabaseTypeEnum.SQLSERVER
                        SQL = SQL & " ( select top 1 isnull(closingbalance,0) from balances where acno = a.acno and trndate = a.openingdate) clearbalance "
                    Case DatabaseTypeEnum.Oracle
                        SQL = SQL & " ( select nvl(closingbalance,0) from balances where acno = a.acno and trndate = a.openingdate and rownum < 2) clearbalance "
                End Select

                ' Accounts without an introducer account number are dropped by the not-null test
                ' and by the inner join to accounts b.
                SQL = SQL & " from accounts a,accountmaster am,accounts b,Accounttype c " _
                 & " where a.acno=am.acno and am.introduceracno is not null " _
                 & " and am.introduceracno=b.acno and c.code=a.actype and C.CurrencyCode=a.CurrencyCode " _
                 & " and a.acno between " & mStartAcNo & " and " & mEndAcNo
                ' The opening-date filter is added only when both dates are later than New Date.
                ' The default toDate equals New Date, so leaving it out keeps the filter off.
                If fromDate > New Date AndAlso toDate > New Date Then
                    SQL = SQL & " and a.openingdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"
                End If

                ' Head office sees every branch; any other code filters on the account's branch.
                If mBranchCode <> HOBRANCHCODE Then
                    SQL = SQL & " and a.branchcode =" & mBranchCode & ""
                End If

                SQL = SQL & " order by a.acno "


                ' Runs the query and then logs the statement under getIntroducer.
                odt = OpenDataTable(SQL, "", True)
                AddToLog("getIntroducer", SQL)


                ' Zero rows return Nothing with blnData False.
                If odt.Rows.Count <= 0 Then

                    blnData = False
                    Return Nothing
                End If

                oReport.m_Report.Database.Tables(0).SetDataSource(odt)
                Try
                    ' These are the same object names and wording as the guardian report, apart
                    ' from the title text.
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Introducer Report For The A/c Between " & mStartAcNo & " And " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The footer pairs the working date with the machine's time of day.
                    CType(oReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception

                End Try

                blnData = True

            Else
                blnData = False
                Return Nothing
            End If
            Return oReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getIntroducer", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists nominees from template 8 for accounts in the range. When mShowSecondDate is set, it
    ''' can add a region-calendar birth date and a region-calendar working date in the title. If
    ''' template 8 cannot be loaded, no branch assigns blnData or returns, so the function ends and
    ''' yields Nothing.
    ''' </summary>
    Public Function getNominees(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQL As String = ""
        Dim oReport As New clsCallReport
        Dim odt As New DataTable
        Dim nDate As String = ""
        Try

            If oReport.GetReport(8, RptFileTypeEnum.Crystal, True) Then


                SQL = "select a.auto, a.branchcode, a.name, a.relation, a.birthdate, " _
                & " a.nomineeno as nomineenumber, a.createdon, a.modifiedon," _
                & " a.flag, a.acno as acn, " _
                & " b.alphacode, c.name as aname,b.CurrencyCode "
                ' When mByteReportType is 2, no obirthdate column is selected at all. Otherwise
                ' the column is either looked up in RegionDateMst by birth date or set to an empty
                ' string, so the template always receives the same column.
                If mShowSecondDate = True Then
                    If oReport.mByteReportType <> 2 Then
                        SQL = SQL + " , (Select RegionDate from RegionDateMst where Englishdate = a.birthdate) as obirthdate "
                    End If
                Else
                    If oReport.mByteReportType <> 2 Then
                        SQL = SQL + " , '' as obirthdate "
                    End If
                End If
                ' The account type is matched on code and currency, as in the other registers.
                SQL = SQL + " from nominees a, accounttype b, accounts c " _
                     & " where a.acno=c.acno and c.actype = b.code and c.CurrencyCode=b.CurrencyCode" _
                     & " and a.acno between " & mStartAcNo & " and " & mEndAcNo

                If mBranchCode <> HOBRANCHCODE Then
                    SQL = SQL & " and a.branchcode =" & mBranchCode & ""
                End If

                'Nominees Detailed Register per Account not Per location
                SQL = SQL & " order by b.basetype, b.code, a.acno"

                ' Runs the query and logs it under getNominees.
                odt = OpenDataTable(SQL, "", True)
                AddToLog("getNominees", SQL)
                ' nDate stays empty unless both conditions hold. In that case the title gains the
                ' region-calendar working date in parentheses.
                If mShowSecondDate = True And oReport.mByteReportType <> 2 Then
                    nDate = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                End If

                ' The empty check comes after nDate is built, so GetRegionDateString runs even
                ' when no rows follow.
                If odt.Rows.Count <= 0 Then

                    blnData = False
                    Return Nothing
                End If
                ' Here text objects are found through ReportDefinition.ReportObjects rather than
                ' by area and section. They are also set before the data source is bound, the
                ' reverse of the other three methods.
                Try
                    CType(oReport.m_Report.ReportDefinition.ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(oReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    CType(oReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Nominees Register Report For The A/c Between " & mStartAcNo & " And " & mEndAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy") & nDate
                    CType(oReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception

                End Try
                ' Binding happens only after the text block, so a text failure still leaves the
                ' data bound.
                oReport.m_Report.Database.Tables(0).SetDataSource(odt)
                blnData = True
                Return oReport.m_Report

            End If
        Catch ex As Exception
            ' The error is tagged "GetNominees", with a capital G.
            Throw LANVOVEXError(ex, "GetNominees", g_modName, True)
        End Try
    End Function

End Class
