' Builds Crystal Reports documents for interest-application checks, loan repayment schedules,
' portfolio views and portfolio charges. Each method follows the same order: load a numbered
' report template through clsCallReport.GetReport, get rows, write header text objects, bind a
' DataTable to the report's first table, and return m_Report. The interest method and GetPMView
' build their SQL by string concatenation, and the interest method picks its query shape from the
' account base type and the database type. Methods that take a blnData ByRef flag set it False and
' return Nothing when there are no rows, so callers must check the flag before using the result.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Lists accounts of one base type whose interest was (reportFor 1) or was not (reportFor 2)
    ''' applied on intAppliedDate, limited by account-type range, currency and, outside the head
    ''' office, by branch and account-number range.
    ''' </summary>
    Public Function GetSBAcInterestNotAppliedRep(ByRef blnData As Boolean, ByVal currencyCode As String, ByVal baseType As Short, ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal intAppliedDate As Date, ByVal reportFor As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String
        Dim strSQL1 As String = ""
        Dim strSQL2 As String
        Dim strSQL3 As String = ""
        Dim rs As New DataTable
        Dim rsRep As clsCallReport = New clsCallReport
        Dim strFilter As String = String.Empty
        ' Every query below embeds this one formatted string as a quoted literal, so all date
        ' comparisons use the same textual form of intAppliedDate.
        Dim strIntApplyDate As String = GetDateStringForSQL(intAppliedDate, False)
        Dim fileName As String = ""
        Dim tblName, tblTrnName As String
        Try
            ' Queries are built and run only after template 13580 loads; the report object filled
            ' in later comes from this same rsRep.
            If rsRep.GetReport(13580, RptFileTypeEnum.TextFile, True) Then
                Select Case baseType
                    ' For these three base types, applied interest is found through rows in
                    ' intapplieddetails for the apply date, not through transactions.
                    Case BaseTypeEnum.SavingAccounts, BaseTypeEnum.FixedDeposit, BaseTypeEnum.Recurring
                        strSQL1 = " select a.branchcode,a.acno,a.name,'" & strIntApplyDate & "' intapplydate,0 depositnumber," & baseType & " baseType,"
                        ' On SQL Server the balance falls back in three steps: the closing balance
                        ' on the apply date, else the opening balance of the first later balances
                        ' row, else the account's own openingbalance. For example, with no row on
                        ' 31/03 but a row on 02/04 opening at 5000, Balance is 5000.
                        If DBType = DataBaseTypeEnum.SqlServer Then
                            strSQL1 = strSQL1 & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & strIntApplyDate & "'), " _
                                & " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & strIntApplyDate & "' order by trndate),a.openingbalance)) as Balance "
                        Else
                            ' Other database types still return a Balance column, fixed at 0, so
                            ' the result has the same shape for the report.
                            strSQL1 = strSQL1 & " 0 as Balance "
                        End If
                        ' Accounts with status 9 are excluded from every branch of this method.
                        strSQL1 = strSQL1 & " from accounts a where basetype= " & baseType & " and status <> 9 and "
                        ' reportFor decides only whether the following subquery is used with IN or
                        ' NOT IN; the rest of the filter is the same for both reports.
                        Select Case reportFor
                            Case 1
                                strSQL1 = strSQL1 & "  a.acno in "
                            Case 2
                                strSQL1 = strSQL1 & "  a.acno not in"
                        End Select

                        ' The opening date must be strictly before the apply date, so an account
                        ' opened on the apply date itself is never listed.
                        strSQL1 = strSQL1 & " (select acno from intapplieddetails  where intapplydate = '" & strIntApplyDate & "')  " _
                                                          & " and a.openingdate < '" & strIntApplyDate & "' "
                        strSQL1 = strSQL1 & " and a.actype between " & fromAcType & " and " & toAcType

                        ' The branch and account-number limits apply only to a non-head-office
                        ' branch; for HOBRANCHCODE, pFAcno and pTAcno are ignored and all branches
                        ' are covered.
                        If mbranchcode <> HOBRANCHCODE Then
                            strSQL1 = strSQL1 & " and a.branchcode = " & mbranchcode
                            strSQL1 = strSQL1 & " and a.acno between " & pFAcno & " and " & pTAcno
                        End If

                        ' "ALL" switches the currency filter off; any other code is matched
                        ' literally, with single quotes doubled to stay inside the SQL literal.
                        If currencyCode <> "ALL" Then
                            strSQL1 = strSQL1 & " and a.currencycode = '" & Replace(currencyCode, "'", "''") & "'"
                        End If
                        strSQL = strSQL1
                    ' Deposit loans take their candidate accounts from depositmaster rows due on
                    ' the apply date, and treat interest as applied when a matching transaction
                    ' exists rather than an intapplieddetails row.
                    Case BaseTypeEnum.DepositLoan
                        tblName = ""
                        tblTrnName = ""
                        ' Transactions of the current working date come from Dailytransactions;
                        ' any other date uses the monthly table name returned by
                        ' GetTrnMonthTableName.
                        If intAppliedDate = mworkingdate Then
                            tblTrnName = "Dailytransactions"
                        Else
                            tblTrnName = GetTrnMonthTableName(intAppliedDate, True)
                        End If
                        Select Case DBType
                            Case DataBaseTypeEnum.Oracle
                                ' The scratch-table name joins the 12-hour time, a random number
                                ' from 0 to 999 and the terminal id. For example, at 2:05:09 PM
                                ' with Rnd 0.4567 on terminal 12, the name is
                                ' intAppliedAc02050945612.
                                fileName = "intAppliedAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                                ' Oracle gets an ordinary table built by CREATE TABLE AS SELECT,
                                ' holding deposits whose provision falls due on the apply date and
                                ' which mature after it.
                                strSQL2 = " create table " & fileName & " as select acno,depositdate,depositnumber from depositmaster where provisionduedate='" & strIntApplyDate & "' and maturitydate > '" & strIntApplyDate & "' "
                                strSQL2 = strSQL2 & " and scheme between " & fromAcType & " and " & toAcType
                                If mbranchcode <> HOBRANCHCODE Then
                                    strSQL2 = strSQL2 & " and branchcode = " & mbranchcode
                                    strSQL2 = strSQL2 & " and acno between " & pFAcno & " and " & pTAcno
                                End If
                                ExecuteQuery(strSQL2, True, 180)
                            Case DataBaseTypeEnum.SqlServer
                                ' The # prefix makes this a SQL Server local temporary table,
                                ' visible only to the session that created it, so the later select
                                ' can read it only if it runs on that same session.
                                fileName = "#IntAppliedAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                                strSQL2 = " select acno,depositdate,depositnumber into " & fileName & " from depositmaster where provisionduedate='" & strIntApplyDate & "' and maturitydate > '" & strIntApplyDate & "' "

                                strSQL2 = strSQL2 & " and scheme between " & fromAcType & " and " & toAcType
                                If mbranchcode <> HOBRANCHCODE Then
                                    strSQL2 = strSQL2 & " and branchcode = " & mbranchcode
                                    strSQL2 = strSQL2 & " and acno between " & pFAcno & " and " & pTAcno
                                End If
                                ExecuteQuery(strSQL2, False, 180)
                        End Select

                        ' Base type 6 and the baseType output column are written as the literal 6
                        ' rather than taken from the parameter, and each deposit of an account
                        ' gives its own row, with depositnumber taken from the scratch table.
                        strSQL3 = " select a.branchcode,a.acno,a.name,'" & strIntApplyDate & "' intapplydate,d.depositnumber,6 baseType  from accounts a inner join " & fileName & " d on a.acno =d.acno and a.basetype= 6 and a.status <> 9 and "
                        Select Case reportFor
                            Case 1
                                strSQL3 = strSQL3 & "  a.acno in "
                            Case 2
                                strSQL3 = strSQL3 & "  a.acno not in"
                        End Select

                        ' A deposit counts as applied when its account has a transaction of type
                        ' 21 that is authorised, has status 0 and is dated on the apply date in
                        ' the chosen transaction table.
                        strSQL3 = strSQL3 & " (select dm.acno from " & fileName & " dm inner join " & tblTrnName & " trn on dm.acno = trn.acno and trn.type=21 and trn.authorised=1 and trn.status=0 and trn.trndate= '" & strIntApplyDate & "')  " _
                                                         & " and d.depositdate < '" & strIntApplyDate & "' "

                        strSQL3 = strSQL3 & " and a.actype between " & fromAcType & " and " & toAcType
                        If mbranchcode <> HOBRANCHCODE Then
                            strSQL3 = strSQL3 & " and a.branchcode = " & mbranchcode
                            strSQL3 = strSQL3 & " and a.acno between " & pFAcno & " and " & pTAcno
                        End If

                        If currencyCode <> "ALL" Then
                            strSQL3 = strSQL3 & " and a.currencycode = '" & Replace(currencyCode, "'", "''") & "'"
                        End If
                        strSQL = strSQL3
                    Case Else
                        ' For any other base type, the account-level query and the deposit-level
                        ' query are both built and combined. This account query leaves out the
                        ' Balance column so that its six columns line up with the six of the
                        ' deposit query for the UNION.
                        strSQL1 = " select a.branchcode,a.acno,a.name,'" & strIntApplyDate & "' intapplydate,0 depositnumber," & baseType & " baseType  from accounts a where basetype= " & baseType & " and status <> 9 and "
                        Select Case reportFor
                            Case 1
                                strSQL1 = strSQL1 & "  a.acno in "
                            Case 2
                                strSQL1 = strSQL1 & "  a.acno not in"
                        End Select

                        strSQL1 = strSQL1 & " (select acno from intapplieddetails  where intapplydate = '" & strIntApplyDate & "')  " _
                                                         & " and a.openingdate < '" & strIntApplyDate & "' "

                        strSQL1 = strSQL1 & " and a.actype between " & fromAcType & " and " & toAcType
                        If mbranchcode <> HOBRANCHCODE Then
                            strSQL1 = strSQL1 & " and a.branchcode = " & mbranchcode
                            strSQL1 = strSQL1 & " and a.acno between " & pFAcno & " and " & pTAcno
                        End If

                        If currencyCode <> "ALL" Then
                            strSQL1 = strSQL1 & " and a.currencycode = '" & Replace(currencyCode, "'", "''") & "'"
                        End If
                        ' From here on, the scratch-table build and the deposit query repeat the
                        ' DepositLoan branch unchanged.
                        tblName = ""
                        tblTrnName = ""
                        If intAppliedDate = mworkingdate Then
                            tblTrnName = "Dailytransactions"
                        Else
                            tblTrnName = GetTrnMonthTableName(intAppliedDate, True)
                        End If
                        Select Case DBType
                            Case DataBaseTypeEnum.Oracle
                                fileName = "intAppliedAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                                strSQL2 = " create table " & fileName & " as select acno,depositdate,depositnumber from depositmaster where provisionduedate='" & strIntApplyDate & "' and maturitydate > '" & strIntApplyDate & "' "
                                strSQL2 = strSQL2 & " and scheme between " & fromAcType & " and " & toAcType
                                If mbranchcode <> HOBRANCHCODE Then
                                    strSQL2 = strSQL2 & " and branchcode = " & mbranchcode
                                    strSQL2 = strSQL2 & " and acno between " & pFAcno & " and " & pTAcno
                                End If
                                ExecuteQuery(strSQL2, True, 180)
                            Case DataBaseTypeEnum.SqlServer
                                fileName = "#IntAppliedAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                                strSQL2 = " select acno,depositdate,depositnumber into " & fileName & " from depositmaster where provisionduedate='" & strIntApplyDate & "' and maturitydate > '" & strIntApplyDate & "' "

                                strSQL2 = strSQL2 & " and scheme between " & fromAcType & " and " & toAcType
                                If mbranchcode <> HOBRANCHCODE Then
                                    strSQL2 = strSQL2 & " and branchcode = " & mbranchcode
                                    strSQL2 = strSQL2 & " and acno between " & pFAcno & " and " & pTAcno
                                End If
                                ExecuteQuery(strSQL2, False, 180)
                        End Select

                        strSQL3 = " select a.branchcode,a.acno,a.name,'" & strIntApplyDate & "' intapplydate,d.depositnumber,6 baseType  from accounts a inner join " & fileName & " d on a.acno =d.acno and a.basetype= 6 and a.status <> 9 and "
                        Select Case reportFor
                            Case 1
                                strSQL3 = strSQL3 & "  a.acno in "
                            Case 2
                                strSQL3 = strSQL3 & "  a.acno not in"
                        End Select

                        strSQL3 = strSQL3 & " (select dm.acno from " & fileName & " dm inner join " & tblTrnName & " trn on dm.acno = trn.acno and trn.type=21 and trn.authorised=1 and trn.status=0 and trn.trndate= '" & strIntApplyDate & "')  " _
                                                         & " and d.depositdate < '" & strIntApplyDate & "' "

                        strSQL3 = strSQL3 & " and a.actype between " & fromAcType & " and " & toAcType
                        If mbranchcode <> HOBRANCHCODE Then
                            strSQL3 = strSQL3 & " and a.branchcode = " & mbranchcode
                            strSQL3 = strSQL3 & " and a.acno between " & pFAcno & " and " & pTAcno
                        End If

                        If currencyCode <> "ALL" Then
                            strSQL3 = strSQL3 & " and a.currencycode = '" & Replace(currencyCode, "'", "''") & "'"
                        End If

                        ' UNION drops duplicate rows. The two halves differ in the baseType and
                        ' depositnumber columns, so an account can appear once from each half.
                        strSQL = strSQL1 & " union " & strSQL3

                End Select
                ' rs stays the empty table created at declaration if the template did not load,
                ' and then the row check below returns Nothing.
                rs = OpenDataTable(strSQL, "", True)
            End If

            ' The SQL is logged before the row check, so queries that return no rows are logged as
            ' well.
            AddToLog("GetSBAcInterestNotAppliedRep", strSQL)
            If rs.Rows.Count = 0 Then
                blnData = False
                GetSBAcInterestNotAppliedRep = Nothing
                Exit Function
            End If

            ' The title inserts " not " only for reportFor other than 1. A branch user sees the
            ' account range, for example "For AcNo 100 and 200", while head office sees "For All
            ' Branchs".
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "SB Accounts Interest " & IIf(reportFor = 1, "", " not ") & "Applied Report " & _
                              IIf(mbranchcode = HOBRANCHCODE, "For All Branchs ", "For AcNo " & pFAcno & " and " & pTAcno) & " and Interest Applied Date " & intAppliedDate.ToString("dd/MM/yyyy")
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' The result is bound to the template's first table, so its column names must match
            ' the fields that template 13580 expects.
            rsRep.m_Report.Database.Tables(0).SetDataSource(rs)
            blnData = True
            GetSBAcInterestNotAppliedRep = rsRep.m_Report

        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with the method name, so callers see one
            ' exception path.
            Throw LANVOVEXError(ex, "GetSBAcInterestNotAppliedRep", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Shows the repayment schedule rows in rs, which the caller has already filled, using template
    ''' 13590; no query runs here.
    ''' </summary>
    Public Function GetLoanRepaymentQuery(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim strSQL As String
        Dim rsRep As clsCallReport = New clsCallReport
        Dim strFilter As String = String.Empty

        Try

            ' If the template fails to load, the function returns Nothing without setting blnData,
            ' so the caller's flag keeps its earlier value.
            If rsRep.GetReport(13590, RptFileTypeEnum.TextFile, True) = False Then Exit Function

            AddToLog("GetLoanRepaymentQuery", strSQL)
            ' An empty table sets blnData False and returns Nothing, the same rule as in the
            ' interest report.
            If rs.Rows.Count = 0 Then
                blnData = False
                GetLoanRepaymentQuery = Nothing
                Exit Function
            End If

            ' The title date is always the working date, in fixed dd/MM/yyyy form.
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Repayment Schedule Query As On Date " & mworkingdate.ToString("dd/MM/yyyy")
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
            CType(rsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = userid & " / " & terminalid
            rsRep.m_Report.Database.Tables(0).SetDataSource(rs)
            blnData = True
            GetLoanRepaymentQuery = rsRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepaymentQuery", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a portfolio statement for PMID values between pFromClientId and pToClientId, with a
    ''' detail of transactions from Stdate to EnDate and a per-type investment summary in the
    ''' rptPmsummary subreport, using template 13591.
    ''' </summary>
    Public Function GetPMView(ByRef blndata As Boolean, ByVal pFromClientId As Long, ByVal pToClientId As Long, ByVal Stdate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String = ""
        Dim strsqlSub As String
        Dim rs As DataTable
        rs = New DataTable
        Dim rsService As clsCallReport
        rsService = New clsCallReport
        Dim rsServer As clsSqlServer
        rsServer = New clsSqlServer
        Dim rsSub As DataTable
        rsSub = New DataTable

        Try
            If rsService.GetReport(13591, RptFileTypeEnum.TextFile, True) Then

                ' Each portfolio row is joined to its customer, account and account master for the
                ' clear balance. It is then left-joined to transactions in the period that are
                ' authorised as 1 or 3 and either executed or sold. Type codes 1 to 4 become FD,
                ' SHARES, MF and BULLION, and SUBTYPE is resolved from the master that matches the
                ' type. A portfolio with no transaction in the period keeps one row with SUBTYPE
                ' "NO TRANSACTIONS DURING THE PERIOD".
                strSQL = "SELECT A.PMID, A.CUSTNO, A.REGISTRATIONDATE, A.NAME, A.PMAMOUNT, A.FROMACNO, A.DPID, A.CLIENTID, " _
                              & " A.RESADDRESS1, A.RESADDRESS2, A.RESADDRESS3, A.RESCITY, A.RESPIN, A.BIRTHDATE, A.EMAILID, A.CELLPHONE, " _
                              & " A.UTILISED, " _
                              & " A.CLEARBALANCE , C.TRNDATE, C.TYPE, " & GetIsNullForSQL() & "(CAST(C.SUBTYPE AS VARCHAR(200)),'NO TRANSACTIONS DURING THE PERIOD') AS SUBTYPE, " _
                              & " C.SELL, C.EXECUTIONAMOUNT, C.NOOFUNITS " _
                              & "FROM (SELECT A.PMID, A.CUSTNO, A.REGISTRATIONDATE, C.NAME, A.AMOUNT AS PMAMOUNT, " _
                              & " A.ACNO AS FROMACNO, A.DPID, A.CLIENTID, C.RESADDRESS1, C.RESADDRESS2, C.RESADDRESS3, C.RESCITY, C.RESPIN, " _
                              & " C.BIRTHDATE, C.EMAILID, C.CELLPHONE,A.UTILISED, " _
                              & " AM.CLEARBALANCE " _
                              & "  FROM PMMASTER A, CUSTOMER C, ACCOUNTS AC, ACCOUNTMASTER AM " _
                              & " WHERE A.CUSTNO = C.CODE AND A.ACNO = AC.ACNO AND AC.ACNO = AM.ACNO) A " _
                              & " LEFT OUTER JOIN ( SELECT PMID, TRNDATE, CASE WHEN TYPE = 1 THEN'FD' WHEN TYPE = 2 THEN 'SHARES'" _
                              & " WHEN TYPE = 3 THEN'MF' WHEN TYPE = 4 THEN 'BULLION' END AS TYPE , " _
                              & " CASE WHEN D.TYPE = 1 THEN A.ALPHACODE WHEN D.TYPE = 2 THEN A1.COMPANYNAME WHEN D.TYPE = 3 THEN A2.DESCRIPTIOIN WHEN D.TYPE = 4 THEN a3.descr END " _
                              & " SUBTYPE, " & GetIsNullForSQL() & "(SELL,0) AS SELL, EXECUTIONAMOUNT, NOOFUNITS " _
                              & "FROM PMTRANSACTION D " _
                              & " LEFT OUTER JOIN ACCOUNTTYPE A ON d.type = 1 and D.SUBTYPE = CAST(A.CODE AS VARCHAR(20)) " _
                              & " LEFT OUTER JOIN SHARESCRIPTMASTER A1 ON d.type = 2 and CAST(D.SUBTYPE AS VARCHAR(20)) = CAST(A1.SCRIPTCODE AS VARCHAR(20)) " _
                              & " LEFT OUTER JOIN MFSCHEME A2 ON d.type = 3 and D.SUBTYPE = CAST(A2.CODE AS VARCHAR(20))" _
                              & " left outer join MFBullionTypes a3 on d.type = 4 and d.subtype = cast(a3.Code as varchar(20)) " _
                              & " WHERE D.AUTHORISED IN (1,3) AND (" & GetIsNullForSQL() & "(D.EXECUTED,0) = 1 OR " & GetIsNullForSQL() & "(D.SELL,0) = 1)" _
                              & " AND D.TRNDATE BETWEEN '" & Stdate.ToString(SQLDATEFORMAT(False)) & "' AND '" & EnDate.ToString(SQLDATEFORMAT(False)) & "' " _
                              & ") C ON A.PMID = C.PMID " _
                              & "WHERE A.PMID between " & pFromClientId & " and " & pToClientId

                ' The summary sums EXECUTIONAMOUNT per PMID and type, counting only transactions
                ' that are authorised as 1, executed and not sold, and it has no date limit. A
                ' portfolio without such rows gets TYPE "NO INVESTMENT FOUND" and a null amount.
                strsqlSub = "SELECT A.PMID, " & GetIsNullForSQL() & "(CAST(B.TYPE AS VARCHAR(200)), 'NO INVESTMENT FOUND') AS TYPE, B.EXECAMT " _
                    & "FROM PMMASTER A LEFT OUTER JOIN (SELECT PMID, CASE WHEN TYPE = 1 THEN 'FD' WHEN TYPE = 2 THEN 'SHARES'" _
                           & " WHEN TYPE = 3 THEN 'MF' WHEN TYPE = 4 THEN 'BULLION' END AS TYPE, SUM(EXECUTIONAMOUNT) AS EXECAMT " _
                           & "FROM PMTRANSACTION WHERE AUTHORISED = 1 AND " & GetIsNullForSQL() & "(SELL,0) = 0" _
                           & " AND " & GetIsNullForSQL() & "(EXECUTED,0) = 1 GROUP BY PMID, TYPE) B ON A.PMID = B.PMID " _
                           & "WHERE A.PMID between " & pFromClientId & " And " & pToClientId

                ' The header text objects are found directly under ReportDefinition.ReportObjects,
                ' not through a page-header section as in the methods above.
                CType(rsService.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader

                ' These dates follow the current culture's short date format, unlike the fixed
                ' dd/MM/yyyy used in the other titles.
                CType(rsService.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Portfolio From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
            Else
                Exit Function
            End If
            ' Only the main query decides whether there is data; the summary query runs only after
            ' at least one portfolio row has been found.
            rs = OpenDataTable(strSQL, "", True)
            If rs.Rows.Count <= 0 Then
                blndata = False
                GetPMView = Nothing
                Exit Function
            End If

            rsSub = OpenDataTable(strsqlSub, "", True)

            rsService.m_Report.Database.Tables(0).SetDataSource(rs)
            ' The subreport named rptPmsummary must exist in template 13591, and its first table
            ' receives the summary rows.
            rsService.m_Report.Subreports("rptPmsummary").Database.Tables(0).SetDataSource(rsSub)

            blndata = True
            GetPMView = rsService.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPMView", g_modName, True)
        Finally
            ' GetPMView has already been set before the references are cleared, so clearing them
            ' does not change the returned report.
            rs = Nothing
            rsService = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Binds a caller-supplied charges table to template 13592 under the same "Portfolio From … To
    ''' … As On" title. There is no row-count check and no data flag, so an empty table still
    ''' produces a report.
    ''' </summary>
    Public Function GetPMCharges(ByVal dt As DataTable, ByVal pFromClientId As Long, ByVal pToClientId As Long, ByVal Stdate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returning Nothing up front covers the path where the template fails to load and the
        ' function exits early.
        GetPMCharges = Nothing

        Dim rsService As clsCallReport
        rsService = New clsCallReport

        Try
            If rsService.GetReport(13592, RptFileTypeEnum.TextFile, True) Then


                CType(rsService.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader

                CType(rsService.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Portfolio From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
            Else
                Exit Function
            End If

            ' dt goes in unchanged, so its columns must already match the fields that template
            ' 13592 expects.
            rsService.m_Report.Database.Tables(0).SetDataSource(dt)

            GetPMCharges = rsService.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPMCharges", g_modName, True)
        Finally

            rsService = Nothing
        End Try
    End Function
End Class
