' Builds three Crystal Reports documents: a period-wise deposit summary, a list of frozen or
' unfrozen accounts, and a list of frozen customers. Each method runs the same sequence. It loads
' the report definition through clsCallReport.GetReport, composes database-specific SQL and fills
' a DataTable through OpenDataTable. It then logs the last query and returns Nothing when there is
' no data; otherwise it writes the bank name and title into page-header text objects and binds the
' table as the report's data source. The deposit summary also fills a temporary table of later
' transactions and rearranges grouped query results into slab rows in memory. Failures are
' rethrown wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.DAL
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Functions
Imports System.Math

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Period Wise Deposit"
    ''' <summary>
    ''' Returns a deposit report that groups deposits into caller-defined month and day slabs per
    ''' scheme, or Nothing when the report cannot be loaded or both groups are empty. strScheme is a
    ''' comma list of scheme codes. Each slab string is a comma list of from|to|description triples,
    ''' e.g. "0|12|Up to 1 year,13|36|1 to 3 years". With isForOverDue, deposits whose overdue date
    ''' is on or before the report date are left out.
    ''' </summary>
    Public Function GetPeriodWise(ByVal strScheme As String, ByVal strMonthSlab As String, ByVal strDaysSlab As String, ByVal strDate As Object, ByVal strTitle As String, Optional ByVal isForOverDue As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim month As String()
        Dim day As String()
        Dim aScheme As String()
        Dim MonthData As DataTable = Nothing
        Dim DaysData As DataTable = Nothing
        Dim objCallReport As New clsCallReport
        Dim objDayWiseRepData As DataTable = Nothing
        Dim dtsRows As DataRow()
        Dim dtdRows As DataRow()
        Dim Row As DataRow = Nothing
        Dim ihmScheme As Hashtable
        Dim objHeader As General.NewHeader
        Dim strQuery As String
        Dim tmpTableName As String = String.Empty
        ' Each array is filled only for a non-empty string, and the slab loops below read month
        ' and day only under the same non-empty test.
        If strMonthSlab <> "" Then
            month = strMonthSlab.Split(",")
        End If

        If strDaysSlab <> "" Then
            day = strDaysSlab.Split(",")
        End If

        If strScheme <> "" Then
            aScheme = strScheme.Split(",")
        End If
        Dim intSrNo As Integer
        Dim scheme As String
        Dim criteriaCounter As Short
        Dim criteria As String
        Try

            ' All query work runs only when the report definition loads. Otherwise MonthData and
            ' DaysData stay Nothing and the empty check below returns Nothing.
            If objCallReport.GetReport(CInt(CommonReportCode.PeriodWiseDeposit), CType(4, EnumClass.RptFileTypeEnum), True) Then

                ihmScheme = New Hashtable

                ' The report date as dd-MMM-yyyy with English month names, for the scheme
                ' balances below and the SQL Server period queries.
                Dim strRepDate As String = CDate(strDate).ToString("dd-MMM-yyyy", usCulture)

                ' Opening balance per scheme, keyed by Val of the code, which is a Double. The
                ' slab loops also look up with Val, so the keys compare equal; an Integer key
                ' would not match a Double key in a Hashtable. A scheme code listed twice makes
                ' Hashtable.Add throw, which reaches the Catch.
                For Each scheme In aScheme
                    ihmScheme.Add(Val(scheme), getTablePeriodWiseDeposit(CInt(Val(scheme)), strRepDate))
                Next
                ' Rewrites the scheme list as plain integers for the IN clauses, e.g. " 12, 7"
                ' becomes "12,7".
                strScheme = String.Join(",", aScheme.Select(Function(schemeCode) CInt(Val(schemeCode)).ToString()))



                ' Starting as empty tables means a slab type that was not requested counts as
                ' having no rows in the final check, rather than as Nothing.
                MonthData = New DataTable
                DaysData = New DataTable

                ' Oracle gets an ordinary table, dropped first in case one of the same name
                ' exists. SQL Server gets a # local temporary table tied to the connection. The
                ' name appends the time and a random number from 0 to 999 to lower the chance of
                ' two runs clashing.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tmpTableName = "TmpGetRecordList" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                    DropTableExist(tmpTableName, True)
                Else
                    tmpTableName = "#TmpGetRecordList" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Gathers every transaction with crdr below 4, status 0 and type below 21 in
                    ' the chosen schemes, dated after the report date, from both the monthly and
                    ' daily transaction tables. The period queries subtract these amounts from
                    ' deposit amounts to back out movements after the report date.
                    strQuery = " create Table " & tmpTableName & " As " & _
                    " Select Acno,Amount,Depositnumber from monthlytransactions where crdr <4 and status = 0 and type <21 and actype IN (" & strScheme & ") " & _
                    " and trndate > '" & GetDateStringForSQL(CDate(strDate), False) & "' union all " & _
                    " select Acno,Amount,Depositnumber " & _
                    " from dailytransactions where crdr <4 and status = 0 and type <21 and actype IN (" & strScheme & ") " & _
                    " and trndate > '" & GetDateStringForSQL(CDate(strDate), False) & "' "
                Else
                    strQuery = " select Acno,Amount,Depositnumber into " & tmpTableName & " " & _
                        " from monthlytransactions where crdr <4 and status = 0 and type <21 and actype IN (" & strScheme & ") " & _
                        " and trndate > '" & GetDateStringForSQL(CDate(strDate), False) & "' union all " & _
                        " select Acno,Amount,Depositnumber " & _
                        " from dailytransactions where crdr <4 and status = 0 and type <21 and actype IN (" & strScheme & ") " & _
                        " and trndate > '" & GetDateStringForSQL(CDate(strDate), False) & "' "
                End If
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(strQuery, True, 180)
                Else
                    ExecuteQuery(strQuery, False, 180)
                End If

                strQuery = String.Empty

                ' Month-term deposits are summed per scheme and period in months, less the
                ' later-transaction total of each deposit. The derived table has one row per
                ' account and deposit number, so the left join adds at most one row per deposit
                ' and never multiplies its amount. A deposit counts when it is dated on or before
                ' the report date and is either not status 9 or was closed after the report date.
                If (strMonthSlab <> "") Then
                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                        strQuery = " select AT.CODE SCHEMECODE, AT.ACCOUNTNAME SCHEME,ISNULL(DM.periodmonth,0) PERIODMONTH," & _
                                      "(sum(DM.depositamount) - sum(isnull(n.revamt,0)))  amount " & _
                                      " from ACCOUNTTYPE AT , depositmaster DM  left outer join " & _
                                      "(select acno,Depositnumber,sum(Amount) revamt from " & tmpTableName & " group " & _
                                      " by acno,DepositNumber ) n on dm.acno = n.acno and dm.depositnumber = n.depositnumber " & _
                                      " where (DM.status <> 9 or (DM.status = 9 and DM.closingdate > '" & _
                                      strRepDate & "'))" & _
                                      " and DM.DepositDate <=' " & strRepDate & "'" & _
                                      " and DM.SCHEME = AT.Code" & _
                                      " and isnull(DM.periodmonth,0) <> 0 " & _
                                      " And DM.scheme IN (" & strScheme & ")" & IIf(isForOverDue, " and (dm.overduedate is null or dm.overduedate > '" & strRepDate & "') ", " ") & _
                                      " group by AT.CODE,AT.ACCOUNTNAME,DM.periodmonth" & _
                                      " ORDER BY AT.CODE,AT.ACCOUNTNAME,DM.periodmonth "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Same query in Oracle syntax, with nvl in place of ISNULL and the dates
                        ' formatted by GetDateStringForSQL.
                        strQuery = " select AT.CODE SCHEMECODE, AT.ACCOUNTNAME SCHEME,nvl(DM.periodmonth,0) PERIODMONTH," & _
                                   "(sum(DM.depositamount) - sum(nvl(n.revamt,0)))  amount " & _
                                   " from ACCOUNTTYPE AT , depositmaster DM  left outer join " & _
                                   "(select acno,Depositnumber,sum(Amount) revamt from " & tmpTableName & " group " & _
                                   " by acno,DepositNumber ) n on dm.acno = n.acno and dm.depositnumber = n.depositnumber " & _
                                   " where (DM.status <> 9 or (DM.status = 9 and DM.closingdate > '" & _
                                   GetDateStringForSQL(CDate(strDate), False) & "')) and DM.DepositDate <=' " & GetDateStringForSQL(CDate(strDate), False) & "'" & _
                                   " and DM.SCHEME = AT.Code" & _
                                   " and nvl(DM.periodmonth,0) <> 0 " & _
                                   " And DM.scheme IN (" & strScheme & ")" & _
                                   IIf(isForOverDue, " and (dm.overduedate is null or dm.overduedate > '" & GetDateStringForSQL(CDate(strDate), False) & "') ", " ") & _
                                   " group by AT.CODE,AT.ACCOUNTNAME,DM.periodmonth" & _
                                   " ORDER BY AT.CODE,AT.ACCOUNTNAME,DM.periodmonth "
                    End If

                    ' Runs only when month slabs were requested; otherwise MonthData stays the
                    ' empty table created above.
                    MonthData = OpenDataTable(strQuery, "PeriodWiseDepositMONTHS", False)
                End If


                If strDaysSlab <> "" Then

                    If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                        ' Same aggregation for deposits whose month period is zero or null and
                        ' whose day period is set. Because of this split, no deposit appears in
                        ' both the month and day results.
                        strQuery = " select AT.CODE SCHEMECODE, AT.ACCOUNTNAME SCHEME,ISNULL(DM.perioddays,0) PERIODDAYS," & _
                                      "(sum(DM.depositamount) - sum(isnull(n.revamt,0)))  amount  " & _
                                      " from ACCOUNTTYPE AT , depositmaster DM  left outer join " & _
                                      "(select acno,Depositnumber,sum(Amount) revamt from " & tmpTableName & " group " & _
                                      " by acno,Depositnumber ) n on dm.acno = n.acno and dm.depositnumber = n.depositnumber " & _
                                      " where (DM.status <> 9 or (DM.status = 9 and DM.closingdate > '" & strRepDate & "'))" & _
                                      " and DM.scheme IN (" & strScheme & ")" & _
                                      " and DM.SCHEME = AT.Code" & _
                                      " and DM.DepositDate <='" & strRepDate & _
                                      "' and isnull(DM.periodmonth,0) = 0 " & _
                                      "and isnull(DM.PeriodDays,0) <> 0   " & _
                                      IIf(isForOverDue, " and (dm.overduedate is null or dm.overduedate > '" & strRepDate & "') ", " ") & _
                                      " group by AT.CODE,AT.ACCOUNTNAME,DM.perioddays " & _
                                      " order by AT.CODE,AT.ACCOUNTNAME,DM.perioddays "


                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = " select AT.CODE SCHEMECODE, AT.ACCOUNTNAME SCHEME,nvl(DM.perioddays,0) PERIODDAYS," & _
                                      "(sum(DM.depositamount) - sum(nvl(n.revamt,0)))  amount  " & _
                                      " from ACCOUNTTYPE AT , depositmaster DM  left outer join " & _
                                      "(select acno,Depositnumber,sum(Amount) revamt from " & tmpTableName & " group " & _
                                      " by acno,Depositnumber ) n on dm.acno = n.acno and dm.depositnumber = n.depositnumber " & _
                                      " where (DM.status <> 9 or (DM.status = 9 and DM.closingdate > '" & GetDateStringForSQL(CDate(strDate), False) & "')) and DM.scheme IN (" & strScheme & ") " & _
                                      "and DM.SCHEME = AT.Code " & _
                                      "and DM.DepositDate <='" & GetDateStringForSQL(CDate(strDate), False) & _
                                      "' and nvl(DM.periodmonth,0) = 0 " & _
                                      "and nvl(DM.PeriodDays,0) <> 0    " & _
                                      IIf(isForOverDue, " and (dm.overduedate is null or dm.overduedate > '" & GetDateStringForSQL(CDate(strDate), False) & "') ", " ") & _
                                      "group by AT.CODE,AT.ACCOUNTNAME,DM.perioddays " & _
                                      " order by AT.CODE,AT.ACCOUNTNAME,DM.perioddays "


                    End If
                    DaysData = OpenDataTable(strQuery, "PeriodWiseDepositDAYS", True)
                End If
                ' The parameterless overload supplies the table that receives the slab rows and
                ' that the report binds to.
                objDayWiseRepData = getTablePeriodWiseDeposit()

                If strMonthSlab.Length > 0 Then
                    criteriaCounter = 0
                    criteriaCounter = 1
                    ' For each slab, DataTable.Select picks grouped rows whose month period lies
                    ' in the inclusive range; "0|12|Up to 1 year" selects PERIODMONTH 0 through
                    ' 12. Overlapping slabs put a row in every slab it matches. Each criterion
                    ' needs three |-separated parts; fewer raises an index error that reaches the
                    ' Catch.
                    For Each criteria In month
                        dtsRows = MonthData.Select("PERIODMONTH >= " & criteria.Split("|")(0) & " AND PERIODMONTH <=" & criteria.Split("|")(1))
                        For Each rows As DataRow In dtsRows
                            Row = objDayWiseRepData.NewRow
                            ' TYPE 1 marks month-slab rows and TYPE 2 day-slab rows, so the report
                            ' can separate the two groups.
                            Row("TYPE") = 1
                            ' SrNo counts output rows from 1 across all month slabs, not slab
                            ' positions. Two slabs matching three and two rows give SrNo 1 to 5.
                            Row("SrNo") = criteriaCounter
                            Row("FromCriteria") = Val(criteria.Split("|")(0))
                            Row("ToCriteria") = Val(criteria.Split("|")(1))
                            Row("CRITERIADESCRIPTION") = criteria.Split("|")(2)
                            Row("SCHEME") = rows("Scheme").ToString()
                            ' The scheme's opening balance is repeated on every row of that
                            ' scheme, whichever slab the row falls in.
                            Row("OPENINGBALANCE") = ihmScheme.Item(Val(rows("SchemeCODE").ToString()))
                            Row("AMOUNT") = Val(rows("Amount").ToString())
                            objDayWiseRepData.Rows.Add(Row)

                            criteriaCounter = criteriaCounter + 1
                        Next
                    Next
                End If

                ' Day rows are numbered from 1 again, independently of the month counter.
                intSrNo = 0
                intSrNo = 1
                If strDaysSlab.Length > 0 Then
                    For Each criteria In day
                        ' Same inclusive range selection on the day period, e.g. "1|90|Up to 90
                        ' days" picks PERIODDAYS 1 through 90.
                        dtdRows = DaysData.Select("perioddays >= " & criteria.Split("|")(0) & " AND perioddays <=" & criteria.Split("|")(1))
                        For Each rows As DataRow In dtdRows
                            Row = objDayWiseRepData.NewRow
                            Row("TYPE") = 2
                            Row("SrNo") = intSrNo
                            Row("FromCriteria") = Val(criteria.Split("|")(0))
                            Row("ToCriteria") = Val(criteria.Split("|")(1))
                            Row("CRITERIADESCRIPTION") = criteria.Split("|")(2)
                            Row("SCHEME") = rows("Scheme").ToString()
                            Row("OPENINGBALANCE") = ihmScheme.Item(Val(rows("SchemeCODE").ToString()))
                            Row("AMOUNT") = Val(rows("Amount").ToString())
                            objDayWiseRepData.Rows.Add(Row)
                            intSrNo = intSrNo + 1
                        Next
                    Next
                End If
            End If
            ' Logs only the last query built. That is the days query when day slabs were given,
            ' and an empty string when neither slab was given.
            AddToLog("PeriodWiseDeposit", strQuery)

            ' Nothing is returned when the report failed to load (the tables are still Nothing) or
            ' when neither query returned rows.
            If MonthData Is Nothing OrElse DaysData Is Nothing OrElse (MonthData.Rows.Count = 0 AndAlso DaysData.Rows.Count = 0) Then
                Return Nothing
            End If

            ' The bank name comes from the header object's ClientName1, and the caller's title
            ' fills the subtitle text object.
            objHeader = New General.NewHeader(CType(1, General.NewHeader.Products), System.AppDomain.CurrentDomain.BaseDirectory)
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("RepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle

            ' The report reads its single table from the in-memory slab rows rather than from a
            ' database connection.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(objDayWiseRepData)
            GetPeriodWise = objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDayWiseBal", g_modName, True)
        Finally
            MonthData = Nothing
            DaysData = Nothing
            If ihmScheme IsNot Nothing Then ihmScheme.Clear()
            ihmScheme = Nothing
            objHeader = Nothing
            ' Runs on both success and failure, so the Oracle table does not outlive the call. The
            ' name stays empty if the report never loaded, which skips the drop.
            If tmpTableName.Trim.Length <> 0 Then
                DropTableExist(tmpTableName, True)
            End If
        End Try
    End Function

#End Region

#Region "Scheme And A/c Freez Status"
    ''' <summary>
    ''' Returns a report of authorised account freezes within inclusive account-type, account-number
    ''' and date ranges. With freez_Unfreez 1, it lists freezes not yet unfrozen, filtered by freeze
    ''' date. With 2, it lists authorised unfreezes, filtered by unfreeze date. blnData is set to
    ''' False only when nothing is found and is otherwise left as the caller passed it.
    ''' </summary>
    Public Function GetFreezeAccounts(ByRef blnData As Boolean, ByVal ActypeFrom As Short, ByVal ActypeTo As Short, ByVal accountFrom As Double, ByVal accountTo As Double, ByVal dateFrom As Date, ByVal dateTo As Date, ByVal strTitle As String, ByVal strLanguage As String, Optional ByVal freez_Unfreez As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCallReport As New clsCallReport
        Dim objHeader As General.NewHeader
        Dim strQuery As New StringBuilder
        Dim dtbFreezeAccounts As DataTable = Nothing
        Try
            ' String.Concat turns a Nothing language into an empty string, so the Trim and ToUpper
            ' calls have a value to work on before GetSubQueryForLang uses it.
            strLanguage = String.Concat(strLanguage, "").Trim.ToUpper
            If objCallReport.GetReport(CInt(CommonReportCode.GetFreezeAccounts), CType(2, EnumClass.RptFileTypeEnum), True) Then
                strQuery.Append(" SELECT AT.CODE ACTYPE, AC.CUSTOMERNUMBER CUSTNO, AT.ACCOUNTNAME ACTYPEDESCR, AF.ACNO, AC.NAME, ")
                strQuery.Append(" AM.CLEARBALANCE, AF.FREEZINGAMOUNT,AF.FREEZDATE, AF.FREEZREASON, ")
                strQuery.Append(" U.ALPHACODE USERNAME, AF.FREEZENTRYNODE NODE, FREEZINGIND.DESCR FREEZINDICATOR ")
                ' Both modes produce the same column names, with mode 1 filling the unfreeze
                ' columns with blanks and zero, so one report layout serves both. The explicit
                ' joins come first and end with a comma. The tables appended next are therefore
                ' joined in comma style through the WHERE clause.
                Select Case freez_Unfreez
                    Case 1
                        strQuery.Append(" , '' UF_USERNAME, 0 UnFreezEntryNode,'' UNFREEZDATE,'' UNFREEZREASON ")
                        strQuery.Append(" FROM ACCOUNTFREEZ AF LEFT OUTER JOIN " & GetSubQueryForLang("FREEZINGIND", strLanguage) & " on AF.FREEZINGIND = FREEZINGIND.CODE , ")
                    Case 2
                        strQuery.Append(" , UU.ALPHACODE UF_USERNAME, AF.UnFreezEntryNode,AF.UNFREEZDATE, AF.UNFREEZREASON ")
                        ' The unfreeze operator is left-joined, so a missing user record leaves
                        ' UF_USERNAME empty instead of dropping the row.
                        strQuery.Append(" FROM ACCOUNTFREEZ AF left outer join USERS UU on AF.UNFREEZOPERATOR = UU.CODE LEFT OUTER JOIN " & GetSubQueryForLang("FREEZINGIND", strLanguage) & " on AF.FREEZINGIND = FREEZINGIND.CODE , ")
                End Select
                strQuery.Append(" ACCOUNTS AC, ACCOUNTMASTER AM,ACCOUNTTYPE AT, USERS U ")
                strQuery.Append(" WHERE AF.ACNO = AC.ACNO ")
                strQuery.Append(" AND AF.ACNO = AM.ACNO ")
                strQuery.Append(" AND AF.FREEZOPERATOR = U.CODE ")
                strQuery.Append(" AND AC.ACTYPE = AT.CODE ")
                strQuery.Append(" AND AC.BASETYPE = AT.BASETYPE ")
                ' Accounts with status 9 are excluded, and only freezes whose entry was authorised
                ' appear.
                strQuery.Append(" AND AC.STATUS <> 9 ")
                strQuery.Append(" AND AF.FREEZAUTHORISED = 1 AND ")
                Select Case freez_Unfreez
                    Case 1 ' Freeze Accounts
                        strQuery.Append(GetIsNullForSQL() & "(AF.UNFREEZAUTHORISED,0) = 0  ")
                        ' Dates are formatted dd-MMM-yyyy with an English culture, so the month
                        ' abbreviation does not depend on the thread's culture.
                        strQuery.Append(" AND AF.FREEZDATE BETWEEN '" & dateFrom.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("EN-US")) & "'")
                        strQuery.Append(" AND '" & dateTo.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("EN-US")) & "'")
                    Case 2
                        strQuery.Append(GetIsNullForSQL() & "(AF.UNFREEZAUTHORISED,0) = 1  ")
                        strQuery.Append(" AND AF.UNFREEZDATE BETWEEN '" & dateFrom.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("EN-US")) & "'")
                        strQuery.Append(" AND '" & dateTo.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("EN-US")) & "'")
                End Select
                ' Both bounds of each BETWEEN are inclusive, so passing the same value twice
                ' selects exactly one account type or account.
                strQuery.Append(" AND AT.CODE BETWEEN " & ActypeFrom & " AND " & ActypeTo)
                strQuery.Append(" AND AF.ACNO BETWEEN " & accountFrom & " AND " & accountTo)
                dtbFreezeAccounts = OpenDataTable(strQuery.ToString, "GetFreezeAccounts", True)
            End If

            AddToLog("PeriodWiseDeposit", strQuery.ToString)
            If dtbFreezeAccounts Is Nothing OrElse dtbFreezeAccounts.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objHeader = New General.NewHeader(CType(1, General.NewHeader.Products), System.AppDomain.CurrentDomain.BaseDirectory)
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
            ' Tells the report layout which mode it shows: 1 for freezes, 0 for unfreezes. Any
            ' error while setting the formula is ignored, so the report is still bound to its
            ' data.
            Try
                Select Case freez_Unfreez
                    Case 1
                        objCallReport.m_Report.DataDefinition.FormulaFields.Item("Freez_UnFreez").Text = 1
                    Case 2
                        objCallReport.m_Report.DataDefinition.FormulaFields.Item("Freez_UnFreez").Text = 0
                End Select
            Catch ex As Exception
            End Try

            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtbFreezeAccounts)
            GetFreezeAccounts = objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFreezeAccounts", g_modName, True)
        Finally
            dtbFreezeAccounts = Nothing
            objHeader = Nothing
            strQuery = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a report of customers under a freeze of type iFreezType. It has one row per account
    ''' of each such customer, showing that account's type and clear balance. blnData is set to
    ''' False only when no rows are found.
    ''' </summary>
    Public Function GetFreezeCustomerList(ByRef blnData As Boolean, ByVal iCustomerCodeFrom As Long, ByVal iCustomerCodeTo As Long, _
                        ByVal iFreezType As Short, ByVal strTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCallReport As New clsCallReport
        Dim objHeader As General.NewHeader
        Dim strSQL As String
        Dim dtbCustFreeze As DataTable = Nothing
        Try
            If objCallReport.GetReport(CInt(CommonReportCode.GetFreezeCustomerList), CType(1, EnumClass.RptFileTypeEnum), True) Then
                ' The freeze type prints as Credit, Debit or Credit/Debit for 1, 2 or 3. Users is
                ' joined twice, as U for the operator and U1 for the supervisor. Because these are
                ' inner joins, a freeze whose operator or supervisor has no user record drops out.
                strSQL = " Select C.Code As CustomerNo, C.Name As CustomerName, AT.AccountName As AccountType, A.AcNo, AM.ClearBalance, " & _
                        " CF.Reason As FreezReason, CF.EntryTime As FreezDate, Case " & GetIsNullForSQL() & "(CF.FreezType,0) When 1 Then 'Credit' When 2 Then 'Debit' When 3 Then 'Credit/Debit' End FreezType, " & _
                        " U.AlphaCode As Operator, U1.AlphaCode As Superwiser " & _
                        " From Customer C, Accounts A, AccountMaster AM, AccountType AT, Users U, Users U1, CustomerFreez CF " & _
                        " Where C.Code = A.CustomerNumber " & _
                        " And A.AcNo = AM.AcNo " & _
                        " And A.AcType = AT.Code " & _
                        " And C.Code = CF.CustNo " & _
                        " And CF.Operator = U.Code " & _
                        " And CF.Supervisor = U1.Code " & _
                        " And CF.FreezType = " & iFreezType
                ' The customer range applies only when both bounds are non-zero; a range of 100 to
                ' 0 lists every customer with that freeze type.
                If iCustomerCodeFrom <> 0 And iCustomerCodeTo <> 0 Then
                    strSQL = strSQL & " And C.Code Between " & iCustomerCodeFrom & " And " & iCustomerCodeTo
                End If
                dtbCustFreeze = OpenDataTable(strSQL, "GetFreezeCustomerList", True)
            End If

            AddToLog("PeriodWiseDeposit", strSQL)

            ' An empty result returns Nothing before any report object is touched, and the caller
            ' learns of it through blnData.
            If dtbCustFreeze Is Nothing OrElse dtbCustFreeze.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objHeader = New General.NewHeader(CType(1, General.NewHeader.Products), System.AppDomain.CurrentDomain.BaseDirectory)
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle

            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtbCustFreeze)
            GetFreezeCustomerList = objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFreezeCustomerList", g_modName, True)
        Finally
            dtbCustFreeze = Nothing
            objHeader = Nothing
        End Try
    End Function
#End Region


End Class
