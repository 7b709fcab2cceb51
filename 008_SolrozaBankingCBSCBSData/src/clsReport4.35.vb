' Builds small lookup tables and two Crystal Reports documents from SQL text assembled at run time
' and run through the inherited OpenDataTable helper. The lookups return cashier codes for a
' branch, reference numbers with display labels, and the lowest or highest account type code for a
' base type. Each report function follows the same order. It loads a template through
' clsCallReport.GetReport and composes SQL using GetDateStringForSQL plus engine-specific null and
' language helpers. It then fills header text objects, binds the result tables and returns the
' ReportDocument. When the main query yields no rows, it returns Nothing with blnData set to False
' instead. Every method passes any exception through LANVOVEXError with its own label and
' g_modName, and throws the result.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the Cashier codes for one branch; Brnid is an Integer, so it enters the SQL text as
    ''' plain digits without quoting.
    ''' </summary>
    Public Function GetCashier(ByVal Brnid As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select code from Cashier where Branchcode=" & Brnid & ""

            Return OpenDataTable(strSQL, "Cashier", True)

        Catch ex As Exception
            ' Failures are not swallowed: the wrapped exception is thrown back to the caller.
            Throw LANVOVEXError(ex, "GetCashier", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns code/name pairs where name is the bracketed reference number followed by the
    ''' description, e.g. refno 12 with Descr "Water" gives "[12] Water". Distinct applies to the
    ''' whole pair, so one refno with two descriptions yields two rows.
    ''' </summary>
    Function GetRefNo() As DataTable
        Dim strSQL As String
        Try
            ' Oracle joins strings with ||, while SQL Server uses + and needs str() to turn the
            ' numeric refno into text; str() right-pads to a fixed width with leading spaces,
            ' which ltrim/rtrim strip.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " select distinct Refno as code,'[' || ltrim(rtrim(refno)) || ']' ||  ' ' || Descr as   name from UtilityMaster order by refno"
            Else
                strSQL = " select distinct Refno as code,'['+ltrim(rtrim(str(refno))) +']'+ ' '+ Descr as   name from UtilityMaster order by refno"
            End If
            Return OpenDataTable(strSQL, "BranchMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' An aggregate with no GROUP BY always returns exactly one row with a single mincode column,
    ''' which is null when no account type has BaseType 4.
    ''' </summary>
    Function GetFAdvAcNo() As DataTable
        Dim strSQL As String
        Try
            strSQL = "select min(code) as mincode from accounttype where BaseType=4"
            Return OpenDataTable(strSQL, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFAdvAcNo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetFAdvAcNo but taking the highest code among BaseType 5 in a maxcode column,
    ''' null when none match.
    ''' </summary>
    Function GetTAdvAcNo() As DataTable
        Dim strSQL As String
        Try
            strSQL = "select max(code) as maxcode from accounttype where BaseType=5"
            Return OpenDataTable(strSQL, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTAdvAcNo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces report 9169 for authorised transactions in the given branch, currency, account,
    ''' account type and date ranges. blnData is the caller's signal: True with a document, or False
    ''' with Nothing.
    ''' </summary>
    Function GetBackDatedEntryList(ByRef blnData As Boolean, ByVal frombranch As Integer, ByVal tobranch As Integer, ByVal Fbranchnm As String, ByVal tbranchnm As String, ByVal Currencycode _
                        As String, ByVal factype As Integer, ByVal tactype As Integer, ByVal facno As Double, ByVal tacno As Double, ByVal fdate As Date, ByVal tdate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short _
                        , ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mrowCounter As Integer
        Dim strSQL As String
        Dim strDailyTables As String
        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Try

            ' Chooses the source by comparing the range with mworkingdate. For example, with
            ' working date 15 Mar, a range of 15–15 Mar reads DailyTransactions alone. A range of
            ' 1–10 Mar reads the month table from GetTrnMonthTableName. A range of 20 Feb–15 Mar
            ' reads MonthlyTransactions united with DailyTransactions.
            If fdate = mworkingdate And tdate = mworkingdate Then
                strDailyTables = "DailyTransactions"
                mrowCounter = 1
            ElseIf Month(fdate) = Month(tdate) And Year(fdate) = Year(tdate) And fdate <> mworkingdate And tdate <> mworkingdate Then
                strDailyTables = GetTrnMonthTableName(fdate, True)
                mrowCounter = 1
            Else
                If fdate <> mworkingdate And tdate = mworkingdate Then
                    strDailyTables = "MonthlyTransactions"
                    mrowCounter = 2
                End If

                ' A range that starts on the working date but ends elsewhere is also given the
                ' two-part query.
                If fdate = mworkingdate And tdate <> mworkingdate Then
                    strDailyTables = "MonthlyTransactions"
                    mrowCounter = 2
                End If

                ' When neither end is the working date and the months differ, only
                ' MonthlyTransactions is read, as one query.
                If fdate <> mworkingdate And tdate <> mworkingdate Then
                    strDailyTables = "MonthlyTransactions"
                    mrowCounter = 1
                End If
            End If


            ' The query text and the title line are built only when template 9169 loads.
            If objReport.GetReport(9169, RptFileTypeEnum.Report, True) = True Then
                If mrowCounter = 1 Then
                    ' Rows must be status 0, authorised, type 3 and from voucher source 1058. The
                    ' operator code is joined to users to show its alphacode, and the currency is
                    ' compared in upper case with quotes doubled. All BETWEEN ranges are inclusive
                    ' at both ends.
                    strSQL = " select d.acno,a.name,d.TrnDate,d.Particulars,d.amount,d.currencycode,d.entrytime , u.alphacode as Operator,d.scrollid,d.crdr " & _
                           " from " & strDailyTables & " d,accounts a ,users u" & _
                             " where " & _
                             "  d.operator=u.code and" & _
                             "  d.acno=a.acno and" & _
                             "  vouchertakenFrom = 1058" & _
                           "  and d.status=0" & _
                             "  and type=3" & _
                               " and d.authorised=1" & _
                               "  and d.branchcode between " & frombranch & " and " & tobranch & " and " & _
                             "UPPER(d.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "' and " & _
                              "d.acno between " & facno & " and " & tacno & " and " & _
                            "d.TrnDate between '" & GetDateStringForSQL(fdate, False) & "' and '" & GetDateStringForSQL(tdate, False) & "' "

                    ' The account type range applies only when both ends are nonzero, e.g. factype
                    ' 0 and tactype 20 leaves account types unfiltered.
                    If factype <> 0 And tactype <> 0 Then
                        strSQL = strSQL & " and a.actype between " & factype & " and " & _
                      tactype & ""
                    End If

                End If

                ' The two-part query runs the same select on strDailyTables and on
                ' dailytransactions. Each part takes its own account type filter so both halves
                ' match.
                If mrowCounter = 2 Then
                    strSQL = " select d.acno,a.name,d.TrnDate,d.Particulars,d.amount,d.currencycode,d.entrytime , u.alphacode as Operator,d.scrollid,d.crdr " & _
                           " from " & strDailyTables & " d,accounts a ,users u" & _
                           " where " & _
                           "  d.operator=u.code and" & _
                           "  d.acno=a.acno and" & _
                           "  vouchertakenFrom = 1058" & _
                           "  and d.status=0" & _
                           "  and type=3" & _
                           " and d.authorised=1" & _
                           "  and d.branchcode between " & frombranch & " and " & tobranch & " and " & _
                             "UPPER(d.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "' and " & _
                            "d.acno between " & facno & " and " & tacno & " and " & _
                            "d.TrnDate between '" & GetDateStringForSQL(fdate, False) & "' and '" & GetDateStringForSQL(tdate, False) & "' "

                    If factype <> 0 And tactype <> 0 Then
                        strSQL = strSQL & " and a.actype between " & factype & " and " & _
                      tactype & ""
                    End If

                    ' UNION rather than UNION ALL removes rows that are identical in every
                    ' selected column across the two parts.
                    strSQL = strSQL & " Union" & _
                     " select d.acno,a.name,d.TrnDate,d.Particulars,d.amount,d.currencycode,d.entrytime , u.alphacode as Operator,d.scrollid,d.crdr " & _
                    " from dailytransactions d,accounts a ,users u" & _
                      " where " & _
                      "  d.operator=u.code and" & _
                     "  d.acno=a.acno and" & _
                      "  vouchertakenFrom = 1058" & _
                       "  and d.status=0" & _
                        "  and type=3" & _
                          " and d.authorised=1" & _
                          "  and d.branchcode between " & frombranch & " and " & tobranch & " and " & _
                        "UPPER(d.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "' and " & _
                         "d.acno between " & facno & " and " & tacno & " and " & _
                        "d.TrnDate between '" & GetDateStringForSQL(fdate, False) & "' and '" & GetDateStringForSQL(tdate, False) & "' "

                    If factype <> 0 And tactype <> 0 Then
                        strSQL = strSQL & " and a.actype between " & factype & " and " & _
                      tactype & ""
                    End If

                End If

                Dim myField2 As TextObject
                ' fdate and tdate are formatted as dd/MM/yyyy, but mworkingdate is converted
                ' implicitly, so its format follows the current culture.
                myField2 = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                myField2.Text = " BackDated Entry List From Branch " & Fbranchnm & " To " & tbranchnm & " For Currencycode " & Currencycode & " From Date " & fdate.ToString("dd/MM/yyyy") & " To " & tdate.ToString("dd/MM/yyyy") & " For AC Type " & factype & " To " & tactype & " As on " & mworkingdate
            End If

            ' The SQL is logged before it is executed, so a failing query can still be found in
            ' the log.
            AddToLog("GetBackDatedEntryList", strSQL)
            dt = OpenDataTable(strSQL, "", True)

            ' On no rows the loaded template is closed and disposed here, so callers must test
            ' blnData or Nothing before using the result.
            If dt.Rows.Count = 0 Then
                blnData = False

                objReport.m_Report.Close()
                objReport.m_Report.Dispose()
                GetBackDatedEntryList = Nothing

                Exit Function
            End If


            ' The whole result goes to the report's first table, so its column names must match
            ' the template's fields.
            objReport.m_Report.Database.Tables(0).SetDataSource(dt)


            ' text13 carries the common report header held in gStrRepHeader.
            Dim txtHead As TextObject = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
            txtHead.Text = gStrRepHeader


            ' text16 shows user and terminal as "userid / terminalid", e.g. "ADMIN / 4".
            Dim TextUser As TextObject = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
            TextUser.Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBackDatedEntryList", g_modName, True)
        End Try


    End Function

    ''' <summary>
    ''' Produces report 9174: disbursement detail rows plus a summary subreport that also receives
    ''' the nine amounts Amt1–Amt9 as formula fields. FsecName and TsecName appear only in the title
    ''' line.
    ''' </summary>
    Function GetLoandisbursementReport(ByRef blnData As Boolean, ByVal FSecNature As Integer, ByVal TsecNature As Integer, ByVal FsecName As String, ByVal TsecName As String, ByVal Currencycode As String, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Slabsummary As Integer, ByVal Amt1 As Double, ByVal Amt2 As Double, ByVal Amt3 As Double, ByVal Amt4 As Double, ByVal Amt5 As Double, ByVal Amt6 As Double, ByVal Amt7 As Double, ByVal Amt8 As Double, ByVal Amt9 As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL As String
        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Dim strSQLsummary As String
        Dim dtsummary As New DataTable
        Dim vbLang As String = ""
        Dim objRs As New DataTable

        ' The UI culture name, such as "en-US", is passed to GetSubQueryForLang to supply the
        ' SecurityNature source in both queries.
        vbLang = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
        Try
            If objReport.GetReport(9174, RptFileTypeEnum.Report, True) = True Then
                ' Slabsummary goes out as a constant column so the report can read it on every
                ' row. Status 9 accounts stay in only when closed after ToDate, and a null status
                ' counts as 0. The between on SecurityNature.code drops rows with no security
                ' nature despite the outer joins. Currency "ALL" removes the currency filter.
                strSQL = "  SELECT " & Slabsummary & " as slabsumm,DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount, DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
                     "   DISC.BranchCode,Disc.UsedAmount, AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR,la.SecurityCode,SecurityNature.Descr AS SecNature " & _
             " FROM         DisbursementSchedule DISC INNER JOIN " & _
                      " Accounts AC ON DISC.Acno = AC.Acno INNER JOIN " & _
                     " Users U ON DISC.Operator = U.Code LEFT OUTER JOIN " & _
                     " Users U1 ON DISC.Supervisor = U1.Code " & _
                        " left outer join limitaccount la on la.acno=disc.acno " & _
                        " left outer join " & GetSubQueryForLang("SecurityNature", vbLang) & " on LA.securitycode = SecurityNature.code  " & _
                      "  where DISC.status = 0 And DISC.authorised = 1 and DISC.Acno between " & FromACNo & " and " & ToACNo & IIf(Currencycode.ToUpper = "ALL", "", " And UPPER(AC.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "'") & _
             " and DISC.ActualDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
             " and DISC.BranchCode=" & mbranchcode & "  and SecurityNature.code between " & FSecNature & " and " & TsecNature & " " & _
              " and (" & GetIsNullForSQL() & "(ac.status,0) <> 9 or (" & GetIsNullForSQL() & "(ac.status,0) = 9 and ac.closingdate > '" & GetDateStringForSQL(ToDate, False) & "')) "

                If DBType = DataBaseTypeEnum.Oracle Then

                    ' The balance column uses the closing balance on ToDate. Failing that, it
                    ' takes the opening balance of the earliest later balances row for the same
                    ' account and branch, and finally the account's own opening balance. For
                    ' example, with no row on 31 Mar and rows on 2 and 5 Apr, the 2 Apr opening
                    ' balance is used.
                    strSQLsummary = "" & _
    " SELECT DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount," & _
            " DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
            " DISC.BranchCode, DISC.UsedAmount, AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR, la.SecurityCode, SecurityNature.Descr AS SecNature, " & _
             GetIsNullForSQL() & " ((select closingbalance from balances where " & _
             " trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno), " & GetIsNullForSQL() & " ((Select openingbalance" & _
            " from balances b1 where trndate = (Select min(TrnDate) From balances b2 where b1.acno = b2.acno" & _
            " and b1.branchcode = b2.BranchCode and Trndate >'" & GetDateStringForSQL(ToDate, False) & "') and acno =disc.acno),ac.openingbalance)) as balance,"

                Else

                    ' Same balance fallback as the Oracle branch, but the later row is taken with
                    ' top 1 ordered by date after ToDate, without matching the branch.
                    strSQLsummary = "" & _
    " SELECT DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount," & _
            " DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
            " DISC.BranchCode, DISC.UsedAmount, AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR, la.SecurityCode, SecurityNature.Descr AS SecNature, " & _
             GetIsNullForSQL() & " ((select closingbalance from balances where " & _
             " trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno), " & GetIsNullForSQL() & " ((select top 1 openingbalance from balances where" & _
            " trndate >'" & GetDateStringForSQL(ToDate, False) & "' and acno =disc.acno order by trndate),ac.openingbalance)) as balance,"

                End If

                ' When ToDate is the working date, the overdue amount comes from the current
                ' loandetails row; otherwise it comes from the overduehistory snapshot for ToDate.
                ' Each part counts null as 0, e.g. dues 1000 principal and 50 interest against 800
                ' received give 250. A missing row gives 0.
                If ToDate = mworkingdate Then
                    strSQLsummary = strSQLsummary & GetIsNullForSQL() & " ((select (" & GetIsNullForSQL() & "(DuePrinciple,0) + " & GetIsNullForSQL() & "(DueInterest,0) + " & GetIsNullForSQL() & "(DueCharges,0) + " & GetIsNullForSQL() & "(DuePenal,0) )-(" & GetIsNullForSQL() & "(RecPrinciple,0) + " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(RecCharges,0) + " & GetIsNullForSQL() & "(RecPenal,0)) as overdueamt from loandetails where  " & _
                  " acno = disc.acno),0) as overdueamt"
                Else
                    strSQLsummary = strSQLsummary & GetIsNullForSQL() & " ((select (" & GetIsNullForSQL() & "(DuePrinciple,0) + " & GetIsNullForSQL() & "(DueInterest,0) + " & GetIsNullForSQL() & "(DueCharges,0) + " & GetIsNullForSQL() & "(DuePenal,0) )-(" & GetIsNullForSQL() & "(RecPrinciple,0) + " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(RecCharges,0) + " & GetIsNullForSQL() & "(RecPenal,0)) as overdueamt from overduehistory where " & _
                     " overduehistory.trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno),0) as overdueamt"
                End If

                ' The summary filters mirror the detail query. It also tests la.Status <> 9, and a
                ' row whose limitaccount status is null does not pass that comparison.
                strSQLsummary = strSQLsummary & " FROM  DisbursementSchedule DISC INNER JOIN " & _
                     " Accounts AC ON DISC.Acno = AC.Acno INNER JOIN " & _
                     " Users U ON DISC.Operator = U.Code LEFT OUTER JOIN " & _
                     " Users U1 ON DISC.Supervisor = U1.Code  " & _
                     " left outer join limitaccount la on la.acno=disc.acno " & _
                     " left outer join " & GetSubQueryForLang("SecurityNature", vbLang) & " on LA.securitycode = SecurityNature.code  " & _
                     " WHERE     (DISC.Status = 0) AND (DISC.Authorised = 1)" & _
             " AND (DISC.Acno BETWEEN " & FromACNo & " and " & ToACNo & ")" & IIf(Currencycode.ToUpper = "ALL", "", " And (UPPER(AC.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "')") & " AND (DISC.ActualDate BETWEEN '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')" & " AND (la.Status <> 9) AND (DISC.BranchCode = " & mbranchcode & ") AND " & _
             " (SecurityNature.Code BETWEEN " & FSecNature & " and " & TsecNature & ")" & _
            " and (" & GetIsNullForSQL() & "(ac.status,0) <> 9 or (" & GetIsNullForSQL() & "(ac.status,0) = 9 and ac.closingdate > '" & GetDateStringForSQL(ToDate, False) & "')) "


                ' The title text is set only inside the branch where the template loaded.
                Dim myField2 As TextObject
                myField2 = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                myField2.Text = " Loan Disbursement Report From AC No " & FromACNo & " To " & ToACNo & " For Currencycode " & Currencycode & " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & " From Security Nature " & FsecName & " To " & TsecName & " As on " & mworkingdate
            End If

            ' Only the detail query is logged; the summary text is not.
            AddToLog("GetLoandisbursementReport", strSQL)
            dt = OpenDataTable(strSQL, "", True)

            ' Emptiness is judged on the detail query alone; an empty summary result does not stop
            ' the report.
            If dt.Rows.Count = 0 Then
                blnData = False

                objReport.m_Report.Close()
                objReport.m_Report.Dispose()
                GetLoandisbursementReport = Nothing

                Exit Function
            End If


            ' The detail rows bind to the main report before the summary rows go to the
            ' LoanDisbursementSummaryA4 subreport.
            objReport.m_Report.Database.Tables(0).SetDataSource(dt)

            objRs = OpenDataTable(strSQLsummary, "", True)
            objReport.m_Report.Subreports("LoanDisbursementSummaryA4").Database.Tables(0).SetDataSource(objRs)

            ' g tracks the largest of Amt1–Amt8 and starts at 0, so negative amounts never raise
            ' it. Each amount is written with the invariant culture, so formula text always gets
            ' "." as the decimal separator.
            Dim g As Double = 0

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p1").Text = Amt1.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt1 Then
                g = Amt1
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p2").Text = Amt2.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt2 Then
                g = Amt2
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p3").Text = Amt3.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt3 Then
                g = Amt3
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p4").Text = Amt4.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt4 Then
                g = Amt4
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p5").Text = Amt5.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt5 Then
                g = Amt5
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p6").Text = Amt6.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt6 Then
                g = Amt6
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p7").Text = Amt7.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt7 Then
                g = Amt7
            End If

            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p8").Text = Amt8.ToString(Globalization.CultureInfo.InvariantCulture)
            If g < Amt8 Then
                g = Amt8
            End If

            ' p9 receives the larger of g and Amt9, e.g. amounts 1000, 5000 and 20000 with Amt9 0
            ' give 20000. CDbl is needed because IIf returns Object.
            objReport.m_Report.OpenSubreport("LoanDisbursementSummaryA4").DataDefinition.FormulaFields("p9").Text = CDbl(IIf(g < Amt9, Amt9, g)).ToString(Globalization.CultureInfo.InvariantCulture)


            Dim txtHead As TextObject = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
            txtHead.Text = gStrRepHeader

            ' text22 stamps the machine's current date and 24-hour time when the report is built,
            ' not the working date.
            Dim TextDate As TextObject = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22")
            TextDate.Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")


            ' text23 shows "user id : userid / terminalid" beneath the date line.
            Dim TextUser As TextObject = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23")
            TextUser.Text = "user id     : " & userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report

        Catch ex As Exception
            ' As in the other methods, errors are wrapped with this method's label and thrown to
            ' the caller.
            Throw LANVOVEXError(ex, "GetLoandisbursementReport", g_modName, True)
        End Try
    End Function

End Class
