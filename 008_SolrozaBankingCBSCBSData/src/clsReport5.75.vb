' Builds report documents for portfolio registrations, registrations with their executed
' transactions, portfolio transactions, cash reserve accounts, ATM profiles and a GL balance
' tally. Each method loads its template through clsCallReport.GetReport, builds a query or calls a
' stored procedure, fills the txtBankName and txtRepTitle text objects, and binds the resulting
' DataTable to the report's first table. If the template cannot be loaded or no rows come back,
' the method returns Nothing. Optional filters are added to the SQL only when their arguments are
' supplied, and errors are rethrown through LANVOVEXError with g_modName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Runtime.InteropServices
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the portfolio registration report for authorised PMMASTER rows, joined to the
    ''' customer, the assigned user and the account's clear balance. blnData tells the caller
    ''' whether any rows were found. UserId and TerminalId are not read in the body.
    ''' </summary>
    Public Function GetPMMaster(ByRef blnData As Boolean, ByVal pFromClientId As Long, ByVal pToClientId As Long, _
                                 ByVal StDate As Object, ByVal EnDate As Object, ByVal pFromUser As Integer, ByVal pToUser As Integer, _
                                 ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strSQL As String = ""
        Dim dtResult As DataTable = New DataTable
        Dim objReport As clsCallReport = New clsCallReport
        Try
            ' When the template cannot be loaded the function exits without touching blnData and
            ' returns Nothing, so callers must check the result for Nothing as well as checking
            ' blnData.
            If objReport.GetReport(ReportId.rptRegPMMaster, RptFileTypeEnum.CrystalReports, True) = False Then _
                Exit Function
            ' GetIsNullForSQL supplies the null-replacement function name that is placed in the
            ' text, so a null AUTHORISED counts as 0 and only rows flagged 1 are listed. The
            ' customer range is inclusive at both ends: 100 to 105 keeps six customer numbers.
            strSQL = "SELECT A.CUSTNO, B.NAME, C.ALPHACODE, A.REGISTRATIONDATE, A.AMOUNT, A.UTILISED, A.ACNO, B.EMAILID, " &
                " B.CELLPHONE, C.NAME AS USERNAME, AM.CLEARBALANCE " &
                " FROM PMMASTER A, CUSTOMER B, USERS  C, ACCOUNTMASTER AM " &
                " WHERE A.CUSTNO = B.CODE AND A.ASSIGNTO = C.CODE AND " & GetIsNullForSQL() & "(A.AUTHORISED,0) = 1 AND " &
                " A.ACNO = AM.ACNO AND A.CUSTNO BETWEEN " &
                pFromClientId & " AND " & pToClientId

            ' The date filter is added only when StDate is given, and EnDate then serves as the
            ' inclusive upper bound. Both dates are formatted with SQLDATEFORMAT(False) and
            ' embedded as quoted literals.
            If Not IsNothing(StDate) Then
                strSQL = strSQL & " AND A.REGISTRATIONDATE BETWEEN '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(EnDate).ToString(SQLDATEFORMAT(False)) & "'"
            End If

            ' A pFromUser of 0 means no user filter. Otherwise only assigned users with codes from
            ' pFromUser through pToUser are kept, so pToUser must be at least pFromUser for any
            ' row to match.
            If pFromUser <> 0 Then
                strSQL = strSQL & " AND C.CODE BETWEEN " & pFromUser & " AND " & pToUser
            End If

            ' The template must contain text objects named txtBankName and txtRepTitle. The title
            ' includes the date range only when StDate is given and always ends with "As On" and
            ' the working date.
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Portfolio Registration List" & If(IsNothing(StDate), "", " From " & CDate(StDate).ToShortDateString & _
                "  To  " & CDate(EnDate).ToShortDateString) & " As On " & WorkingDate.ToShortDateString.ToString
            ' The titles are written before the query runs, so they are set even when no rows come
            ' back and Nothing is returned.
            dtResult = OpenDataTable(strSQL, "", True)
            If dtResult.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' Binding only to Tables(0) relies on the template having a single table whose field
            ' names match the selected column names.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with the method name and
            ' g_modName.
            Throw LANVOVEXError(ex, "GetPMMaster", g_modName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Uses the same registration filters as GetPMMaster, but left-joins each registration to its
    ''' executed transactions. A customer with several such transactions appears once per
    ''' transaction, and a customer with none appears once with null transaction fields.
    ''' </summary>
    Public Function GetPMMasterStatus(ByRef blnData As Boolean, ByVal pFromClientId As Long, ByVal pToClientId As Long, _
                                 ByVal StDate As Object, ByVal EnDate As Object, ByVal pFromUser As Integer, ByVal pToUser As Integer, _
                                 ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strSQL As String = ""
        Dim dtResult As DataTable = New DataTable
        Dim objReport As clsCallReport = New clsCallReport
        Try
            If objReport.GetReport(ReportId.rptPMListWithTransactins, RptFileTypeEnum.CrystalReports, True) = False Then _
                Exit Function
            ' Derived table T keeps only PMTRANSACTION rows that are authorised, executed and not
            ' sold, with a null EXECUTED or SELL read as 0. It maps TYPE 1 to 4 to FD, SHARES, MF
            ' and BULLION, and resolves SUBTYPE by comparing it as text with the matching lookup
            ' table's code. Any other TYPE gives a null type and subtype. When no transaction
            ' matches, the outer null replacement shows 'No Transaction Found.' as the subtype.
            strSQL = "SELECT A.CUSTNO, B.NAME, C.ALPHACODE, A.REGISTRATIONDATE, A.AMOUNT, A.UTILISED, A.ACNO, B.EMAILID, " &
                " B.CELLPHONE, C.NAME AS USERNAME, AM.CLEARBALANCE , t.TrnDate, t.Type, " & GetIsNullForSQL() & "(t.subtype,'No Transaction Found.') as Subtype, t.APPROVED, t.EXECUTIONAMOUNT, t.NOOFUNITS " &
                " FROM PMMASTER A LEFT OUTER JOIN" &
                " (SELECT PMID, TRNDATE, CASE WHEN TYPE = 1 THEN 'FD' WHEN TYPE = 2 THEN 'SHARES' WHEN TYPE = 3 THEN" _
                & "'MF' WHEN TYPE = 4 THEN 'BULLION' END AS TYPE , " & _
                 " CASE WHEN D.TYPE = 1 THEN A.ALPHACODE WHEN D.TYPE = 2 THEN A1.COMPANYNAME WHEN D.TYPE = 3 THEN A2.DESCRIPTIOIN WHEN D.TYPE = 4 THEN  a3.descr END " _
                 & " SUBTYPE, " & GetIsNullForSQL() & _
                "(APPROVED,0) AS APPROVED, EXECUTIONAMOUNT, NOOFUNITS FROM PMTRANSACTION D  " & _
                " LEFT OUTER JOIN ACCOUNTTYPE A ON D.TYPE = 1 AND D.SUBTYPE = CAST(A.CODE AS VARCHAR(20)) " & _
                " LEFT OUTER JOIN SHARESCRIPTMASTER A1 ON D.TYPE = 2 AND CAST(D.SUBTYPE AS VARCHAR(20))" & _
                " = CAST(A1.SCRIPTCODE AS VARCHAR(20)) " & _
                " LEFT OUTER JOIN MFSCHEME A2 ON D.TYPE = 3 AND D.SUBTYPE = CAST(A2.CODE AS VARCHAR(20)) left outer join" & _
                " MFBullionTypes a3 on d.type = 4 and d.subtype = cast(a3.Code as varchar(20))  WHERE D.AUTHORISED = 1 AND " & GetIsNullForSQL() & "(D.EXECUTED,0) = 1 AND " & GetIsNullForSQL() & "(D.SELL,0) = 0) T" & _
                " ON T.PMID = A.CUSTNO, CUSTOMER B, USERS  C, ACCOUNTMASTER AM " & _
                " WHERE A.CUSTNO = B.CODE AND A.ASSIGNTO = C.CODE AND " & GetIsNullForSQL() & "(A.AUTHORISED,0) = 1 AND " &
                " A.ACNO = AM.ACNO AND A.CUSTNO BETWEEN " &
                pFromClientId & " AND " & pToClientId

            If Not IsNothing(StDate) Then
                strSQL = strSQL & " AND A.REGISTRATIONDATE BETWEEN '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(EnDate).ToString(SQLDATEFORMAT(False)) & "'"
            End If

            If pFromUser <> 0 Then
                strSQL = strSQL & " AND C.CODE BETWEEN " & pFromUser & " AND " & pToUser
            End If

            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            ' The title is the same registration heading used by GetPMMaster, so both reports
            ' print identical titles for the same arguments.
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Portfolio Registration List" & If(IsNothing(StDate), "", " From " & CDate(StDate).ToShortDateString & _
                "  To  " & CDate(EnDate).ToShortDateString) & " As On " & WorkingDate.ToShortDateString.ToString
            dtResult = OpenDataTable(strSQL, "", True)
            If dtResult.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPMMasterStatus", g_modName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists portfolio transactions with their registration and assigned user. Unlike the two
    ''' registration reports it has no customer-number range, and its date filter applies to the
    ''' execution date rather than the registration date.
    ''' </summary>
    Public Function GetPMTransactions(ByRef blnData As Boolean, _
                                 ByVal StDate As Object, ByVal EnDate As Object, ByVal pFromUser As Integer, ByVal pToUser As Integer, _
                                 ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strSQL As String = ""
        Dim dtResult As DataTable = New DataTable
        Dim objReport As clsCallReport = New clsCallReport
        Try
            If objReport.GetReport(ReportId.rptPMTransactionList, RptFileTypeEnum.CrystalReports, True) = False Then _
                Exit Function
            ' A transaction is kept when its authorised flag, with null read as 0, is 1 or 3, and
            ' its parent registration must be authorised with 1. For TYPE 1 the subtype is the
            ' account type's alpha code, a hyphen and the account name. Sell is returned with null
            ' read as 0.
            strSQL = "select d.pmid, a.assignto, c.alphacode, c.name as username, d.executiondate, d.executionamount, d.noofunits, " & _
            GetIsNullForSQL() & "(d.sell,0) as Sell, CASE WHEN TYPE = 1 THEN 'FD' WHEN TYPE = 2 THEN 'SHARES' WHEN TYPE = 3 " & _
            " THEN 'MF' WHEN TYPE = 4 THEN 'BULLION' END AS TYPE ,  " & _
            " CASE WHEN D.TYPE = 1 THEN A1.ALPHACODE + '-' + a1.accountname " & _
            " WHEN D.TYPE = 2 THEN A2.COMPANYNAME WHEN D.TYPE = 3 THEN A3.DESCRIPTIOIN WHEN D.TYPE = 4 THEN  a4.descr END " & _
            " SUBTYPE  from PMMASTER a, pmtransaction d " & _
            " LEFT OUTER JOIN ACCOUNTTYPE A1 ON D.TYPE = 1 AND " & _
            " D.SUBTYPE = CAST(A1.CODE AS VARCHAR(20))" & _
            " LEFT OUTER JOIN SHARESCRIPTMASTER A2 ON D.TYPE = 2 AND " & _
            " CAST(D.SUBTYPE AS VARCHAR(20)) = CAST(A2.SCRIPTCODE AS VARCHAR(20))" & _
            " LEFT OUTER JOIN MFSCHEME A3 ON D.TYPE = 3 AND " & _
            " D.SUBTYPE = CAST(A3.CODE AS VARCHAR(20))" & _
            " LEFT OUTER JOIN MFBULLIONTYPES A4 ON D.TYPE = 4 AND D.SUBTYPE = CAST(A4.CODE AS VARCHAR(20))  " & _
            " , Users c where a.pmid = d.pmid and a.ASSIGNTO = c.code and " & GetIsNullForSQL() & "(a.authorised,0) = 1 and " & _
            GetIsNullForSQL() & "(d.authorised,0) in (1,3) "

            ' Both dates are needed once StDate is present. For example, StDate and EnDate set to
            ' the same day keep only that day's executions, matched against the formatted date
            ' literals.
            If Not IsNothing(StDate) Then
                strSQL = strSQL & " AND d.executiondate BETWEEN '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(EnDate).ToString(SQLDATEFORMAT(False)) & "'"
            End If

            If pFromUser <> 0 Then
                strSQL = strSQL & " AND C.CODE BETWEEN " & pFromUser & " AND " & pToUser
            End If

            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            ' The title reads "Portfolio Transaction List", followed by the optional date range
            ' and the working date.
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Portfolio Transaction List" & If(IsNothing(StDate), "", " From " & CDate(StDate).ToShortDateString & _
                "  To  " & CDate(EnDate).ToShortDateString) & " As On " & WorkingDate.ToShortDateString.ToString
            dtResult = OpenDataTable(strSQL, "", True)
            If dtResult.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPMMasterStatus", g_modName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the cash reserve accounts listed in CRRAcno with their balances. pNDTLAmount, pCRR
    ''' and the three dates do not filter any rows; they are echoed as constant columns on every row
    ''' so the template can print them.
    ''' </summary>
    Public Function GetCRRReport(ByRef blnData As Boolean, ByVal pNDTLAmount As Double, ByVal pCRR As Double, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pBaseDate As Object, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strSQL As String = ""
        Dim dtResult As DataTable = New DataTable
        Dim objReport As clsCallReport = New clsCallReport
        ' The null-replacement function name is fetched once here because the query text uses it
        ' many times.
        Dim pFunc As String = GetIsNullForSQL()
        Try
            If objReport.GetReport(ReportId.rptCRRAccounts, RptFileTypeEnum.CrystalReports, True) = False Then _
                Exit Function
            ' The first branch takes each CRRAcno account whose status is not 9, with null read as
            ' 0, and its clear balance from glpl, excluding the GL account of account type code 1.
            ' The second branch gives that GL account a balance equal to its opening balance minus
            ' the net of authorised, status 0, typed daily transactions, where crdr 1 counts as
            ' credits and crdr 4 as debits. For example, an opening balance of 10,000 with 3,000
            ' in credits and 1,000 in debits gives a bal of 2,000 and a clearbalance of 8,000.
            ' That row appears only if the GL account is itself in CRRAcno.
            strSQL = " select cast('" & CDate(pBaseDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as BaseDate, cast('" & CDate(pFromDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as FromDate , cast('" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as ToDate, " & pNDTLAmount & " as NDTLAmount, " & pCRR & " as CRR, b.acno, a.name, c.clearbalance " & _
                " from Accounts a, CRRAcno b, glpl c" & _
                " where a.acno = b.acno and b.acno = c.acno and " & pFunc & "(a.status,0) <> 9 " & _
                " and c.acno not in(select glaccountnumber " & _
                " From accounttype where code = 1) " & _
                " Union all " & _
                " select cast('" & CDate(pBaseDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as BaseDate, " & _
                "cast('" & CDate(pFromDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as FromDate " & _
                " , cast('" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "' as datetime) as ToDate, " & pNDTLAmount & " as NDTLAmount, " & pCRR & " as CRR, " & "b.acno, a.name," & _
                pFunc & "(a.OpeningBalance,0)-" & pFunc & "(c.bal,0) clearbalance " & _
                " from Accounts a, CRRAcno b, " & _
                " (Select (Select glaccountnumber from accounttype where code = 1) as acno," & _
                "sum(Credits - Debits) as bal from " & _
                " (Select   " & _
                pFunc & "(sum(amount),0) as credits, cast(0 as money) as debits " & _
                "from dailytransactions where crdr =1 and Type is not null " & _
                "and Status = 0 and Authorised = 1 " & _
            " Union all " & _
                "Select " & _
                " cast(0 as money) as credits, " & _
                pFunc & "(sum(amount),0) as debits from dailytransactions where" & _
                " crdr =4 and Status = 0 and Authorised = 1  and Type is not null" & _
                " ) D1) c where a.acno = b.acno and b.acno = c.acno" & _
                " and " & pFunc & "(a.status,0) <> 9 "
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            ' Only WorkingDate appears in the title; the base, from and to dates reach the report
            ' only through the data columns.
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Cash Reserve Ration Report As On " & WorkingDate.ToShortDateString.ToString
            dtResult = OpenDataTable(strSQL, "", True)
            If dtResult.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' UNION ALL keeps duplicates, and both branches return the same columns in the same
            ' order, so the single bound table receives one uniform row set.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCRRReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists every ATM with its branch address and grade. It takes no filters, and WorkingDate is
    ''' used only in the title.
    ''' </summary>
    Public Function GetATMProfile(ByRef blnData As Boolean, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim lsSQL As String
        Dim dtResult As DataTable = New DataTable
        Dim objReport As clsCallReport = New clsCallReport
        Try
            If objReport.GetReport(ReportId.rptATMProfile, RptFileTypeEnum.CrystalReports, True) = False Then _
                Exit Function
            ' A null haveonsiteatm flag, or any value other than 1, shows as OFFSITE. The left
            ' join to branchgrade keeps branches that have no matching grade, with a null
            ' GradeDesc.
            lsSQL = "select a.atmid, b.address1, b.address2, b.address3, b.city, b.state, b.pin " & _
                    " , case when " & GetIsNullForSQL() & "(b.haveonsiteatm,0) = 1 " & _
                    "then 'ONSITE' ELSE 'OFFSITE' END haveonsiteatm, c.GradeDesc from ATMDetails a, BranchMaster b" & _
                    " left outer join branchgrade c on b.branchgrade = c.gradeid where a.branchcode = b.code"
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "ATM Profile Report As On " & WorkingDate.ToShortDateString.ToString
            dtResult = OpenDataTable(lsSQL, "", True)
            If dtResult.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The result is bound only when at least one ATM row exists; otherwise the caller
            ' receives Nothing and blnData is False.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetATMProfile", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the stored procedure MBBalTellyWithGLBranchWise for one transaction date and branch. A
    ''' pReport of 1 selects the template with the transfer branch and passes "A"; any other value
    ''' selects the template without it and passes "S". mWorkingDate, mBranchCode, userid and
    ''' terminalid are not read.
    ''' </summary>
    Public Function GetGlBalanceTallySP(ByRef blndata As Boolean, ByVal mTrnDate As Date, ByVal pBranchCode As Integer, ByVal pReport As Integer, ByVal pBranchName As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objcommand As OracleCommand
        Dim Params() As SqlParameter
        Dim dtTable As New DataTable
        Dim objReport As New clsCallReport
        objcommand = Nothing

        Try

            ' The result is set to Nothing first, so every early Exit Function returns Nothing.
            GetGlBalanceTallySP = Nothing
            If objReport.GetReport(IIf(pReport = 1, ReportId.rptGLCBSCBSBalTallyTsfBranch, ReportId.rptGLCBSCBSBalTallyWithoutTsfBranch), RptFileTypeEnum.CrystalReports, True) = False Then _
                 Exit Function
            ' DBType picks the provider. Oracle gets an OracleCommand with p_ parameter names, and
            ' any other database gets SqlParameters with @ names built through
            ' GetDBParameterWithoutCMD. Both paths pass the same three values in the same order.
            If DBType = DataBaseTypeEnum.ORACLE Then
                objcommand = New OracleCommand
                objcommand.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mTrnDate
                objcommand.Parameters.Add("p_Parm", OracleType.VarChar).Value = IIf(pReport = 1, "A", "S")
                objcommand.Parameters.Add("p_branchcode", OracleType.Number).Value = pBranchCode
                dtTable = OpenDataTableWithSP_Oracle("MBBalTellyWithGLBranchWise", objcommand, 0)
            Else
                ReDim Params(2)
                Params(0) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mTrnDate, ParameterDirection.Input)
                Params(1) = GetDBParameterWithoutCMD("@Parm ", System.Data.DbType.String, IIf(pReport = 1, "A", "S"), ParameterDirection.Input)
                Params(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, pBranchCode, ParameterDirection.Input)
                dtTable = OpenDataTableWithStoredProc("MBBalTellyWithGLBranchWise", Params, False, 0, True)
                ' Clearing Params after the call leaves nothing for the later steps to read; the
                ' DataTable is the only result carried forward.
                Params = Nothing
            End If


            ' Unlike the query-based methods, this one sets the titles only after rows are found.
            If dtTable.Rows.Count <= 0 Then
                GetGlBalanceTallySP = Nothing
                Exit Function
            End If
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            ' The title uses pBranchName exactly as passed and the transaction date, not the
            ' working date.
            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Balance Tally With GL For Branch " & pBranchName & " For Date " & mTrnDate.ToShortDateString.ToString
            objReport.m_Report.Database.Tables(0).SetDataSource(dtTable)
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGlBalanceTallySP", g_modName, True)
        End Try
    End Function
End Class
