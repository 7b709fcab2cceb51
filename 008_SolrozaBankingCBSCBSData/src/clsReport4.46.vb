' Builds Crystal Reports documents for several banking reports: maximum debit balances, a party's
' daily balance statement, a transaction checklist, backup history, clearing totals and listings
' by bank, and controlling branches, plus a location lookup table. Each report method asks
' clsCallReport to load its template and, only if that succeeds, builds SQL from its parameters
' and runs it through OpenDataTable. The SQL is then logged. An empty result sets blnData to False
' and returns Nothing. Otherwise the header text objects get a title, gStrRepHeader and the
' user/terminal pair, the table is bound as the report's data source, and errors are wrapped by
' LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon



    '''''' Maximum Debit Balance Statement

    Public Function GetMaxDebitBal(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, _
                             ByVal mSTDate As Date, ByVal mENDDate As Date, _
                             ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        ' Starts as an empty table, so if the template fails to load and no query runs, the row
        ' check below sees zero rows and the method returns Nothing with blnData False.
        Dim g_DataTable As New DataTable
        Dim objcallReport As New clsCallReport

        Try

            ' The query is built and run only when GetReport returns True for this report code
            ' with the PageWise file type; the loaded document is then reached through
            ' objcallReport.m_Report.
            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetMaxDebitBal, Enums.EnumClass.RptFileTypeEnum.PageWise, True) = True Then

                ' Oracle and the other database type get separate SQL because they differ in null
                ' handling (nvl versus isnull) and in how the limit amount is attached.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' For each account, the first subquery finds its lowest negative closing
                    ' balance and the second finds the latest date on which that balance occurred,
                    ' giving one candidate row per account. Example: closing balances of -500 on
                    ' the 3rd, -800 on the 5th and -800 on the 9th give -800 dated the 9th. The
                    ' subqueries are not limited to mSTDate..mENDDate, so the account appears only
                    ' if that latest date lies inside the range. Accounts that never went negative
                    ' get a null minimum, match nothing and drop out.
                    SQL = "select distinct B.Acno,a.name,B.TrnDate,b.OpeningBalance,B.ClosingBalance,at.Alphacode,a.Actype,at.AccountName, " & _
                    " lmt.amount as Amount from Balances B,Accounts a left outer join (Select Acno, Sum(Amount) as Amount From LimitAccount " & _
                    " where Acno Between " & pFAcno & " and " & pTAcno & " and nvl(status,0) <> 9 and nvl(TodatInt,0) = 0 Group By Acno) " & _
                    " lmt on lmt.acno = a.acno ,AccountType at where " & _
                    " B.ClosingBalance = (select min(ClosingBalance) from Balances where " & _
                    " Acno = b.Acno and nvl(ClosingBalance,0) < 0) and TrnDate= " & _
                    "(select max(TrnDate) from Balances where " & _
                    " Acno = b.Acno  and ClosingBalance= B.ClosingBalance ) " & _
                    "and B.Acno between " & pFAcno & " and " & pTAcno & _
                    " and TrnDate between '" & GetDateStringForSQL(mSTDate, False) & "' and  '" & GetDateStringForSQL(mENDDate, False) & _
                    "' and B.Acno=a.Acno   and  at.code = a.actype and a.actype between " & pFAcType & " and " & pTAcType & " order by Acno "

                Else

                    ' Here the limit amount is a correlated subquery that sums the matching
                    ' LimitAccount rows with isnull, so an account without limits shows 0. The
                    ' Oracle query joins a grouped sum instead, which leaves Amount null for such
                    ' accounts. Both exclude limit rows with status 9 or a nonzero TodatInt.
                    SQL = " select distinct B.Acno,a.name,B.TrnDate,b.OpeningBalance,B.ClosingBalance,at.Alphacode,a.Actype,at.AccountName, " & _
                        " Amount = (select isnull(sum(l.Amount),0) from LimitAccount l where l.acno between " & pFAcno & " and " & pTAcno & " and l.acno = b.acno and isnull(l.status,0) <> 9 and Isnull(l.TodatInt,0) = 0 ) " & _
                    " from Balances B,Accounts a,AccountType at " & _
                    " where " & _
                    " B.ClosingBalance = (select min(ClosingBalance) from Balances where " & _
                    " Acno = b.Acno and isnull(ClosingBalance,0) < 0) " & _
                    " and TrnDate= " & _
                    "(select max(TrnDate) from Balances where " & _
                    " Acno = b.Acno and ClosingBalance= B.ClosingBalance ) " & _
                    " and B.Acno between " & pFAcno & " and " & pTAcno & _
                    "  and TrnDate between '" & GetDateStringForSQL(mSTDate, False) & " ' and  '" & GetDateStringForSQL(mENDDate, False) & _
                    "' " & _
                    " and B.Acno=a.Acno " & _
                    " and  at.code = a.actype and a.actype between  " & pFAcType & " and " & pTAcType & "  order by b.Acno "

                End If

                ' Dates reach the SQL as strings from GetDateStringForSQL, and between compares
                ' them inclusively at both ends.
                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            ' The log call sits outside the If, so it runs whether or not the query was executed.
            AddToLog("GetMaxDebitBal", SQL)

            ' Callers must test blnData before using the result, because the returned document is
            ' Nothing whenever no rows came back or no query was run.
            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetMaxDebitBal = Nothing
                Exit Function
            Else
                ' Header objects are looked up by name in the first section of PageHeaderArea1, so
                ' renaming them in the template raises an exception that the Catch rethrows; dates
                ' are printed as dd/MM/yyyy.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Maximum Debit Balance Statement From  : " & mSTDate.ToString("dd/MM/yyyy") & "  To  " & mENDDate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                ' The text is userid and terminalid joined by " / ", so user u1 on terminal 3
                ' shows "u1 / 3".
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                ' Binding the filled DataTable to the template's first table makes the report
                ' print these rows; the SQL column names are what the template's fields read.
                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                ' The document held by objcallReport is handed back to the caller for display or
                ' export.
                GetMaxDebitBal = objcallReport.m_Report
            End If

        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with the method name and module name.
            Throw (LANVOVEXError(ex, "GetMaxDebitBal", g_modName, True))
        End Try
    End Function


    '''''' Get Party Statement Date Wise

    Public Function GetPartyStatementDatewise(ByRef blnData As Boolean, ByVal AcNo As Double, _
                             ByVal Stdate As Date, ByVal EndDate As Date, _
                             ByVal BranchId As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim g_DataTable As New DataTable
        Dim SQL As String
        Dim objcallReport As New clsCallReport

        Try

            ' Uses the Summary file type for this report code, unlike the PageWise reports in this
            ' class.
            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetPartyStatementDatewise, Enums.EnumClass.RptFileTypeEnum.Summary, True) = True Then

                ' Lists every Balances row of one account at one branch between the two dates,
                ' both inclusive, with the account name taken from Accounts. There is no order by
                ' clause, so the database decides the row order.
                SQL = "Select " & _
                      "b.name As AccountName,b.Acno ,a.Trndate ,a.OpeningBalance,a.ClosingBalance from balances a,Accounts b where a.Acno= b.AcNo" & _
                      " and TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and Trndate <='" & GetDateStringForSQL(EndDate, False) & "' and a.BranchCode = " & BranchId & " and a.acno= " & AcNo & ""

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("GetPartyStatementDatewise", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetPartyStatementDatewise = Nothing
                Exit Function
            Else
                ' This template is addressed by area position 1 rather than the name
                ' PageHeaderArea1 used by the other reports; both dates are shown as dd/MM/yyyy.
                CType(objcallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Party Statement Datewise Summary Report From Date :" & Stdate.ToString("dd/MM/yyyy") & " To Date : " & EndDate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtBk"), TextObject).Text = gStrRepHeader

                CType(objcallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                GetPartyStatementDatewise = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetPartyStatementDatewise", g_modName, True))
        End Try
    End Function

    ''' <summary>
    ''' Returns every distinct Code/Descr pair in Location, or Nothing when the table has none. The
    ''' dt argument is overwritten by the query result, so whatever it held on entry is not read.
    ''' </summary>
    Public Function FillLocationDropDownList(ByVal dt As DataTable) As DataTable
        Dim SQL As String
        Try
            SQL = "Select Distinct Code,Descr From Location"
            dt = OpenDataTable(SQL, "", True)
            If dt.Rows.Count = 0 Then
                FillLocationDropDownList = Nothing
                Exit Function
            End If
            FillLocationDropDownList = dt
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillLocationDropDownList", g_modName, True))
        End Try
    End Function

    ' Transaction CheckList Report

    Public Function TransactionCheckList(ByRef blnData As Boolean, ByVal pStartAcNo As Double, ByVal pEndAcNo As Double, _
                             ByVal mworkingdate As Date, ByVal TransactionView As Integer, ByVal TerminalNo As Integer, _
                             ByVal BranchId As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim g_DataTable As New DataTable
        Dim SQL As String
        Dim objcallReport As New clsCallReport

        Try

            If objcallReport.GetReport(Enums.EnumClass.ReportCode.TransactionCheckList, Enums.EnumClass.RptFileTypeEnum.Summary, True) = True Then

                ' crdr 1 to 3 counts as credit and anything above 3 as debit; 1/4 are labelled
                ' CASH, 2/5 CLG and 3/6 TRF, and other values get a null label. Example: crdr 5
                ' with Amount 1000 yields CLG, CreditAmount 0 and DebitAmount 1000. The label
                ' column is aliased C/G/T, quoted as an identifier for Oracle and as a string
                ' literal otherwise. The WHERE clause keeps status 0 or null, type below 26,
                ' accounts not at status 9, the inclusive account range and the branch.
                SQL = "SElect b.AlphaCode,a.AcNo,c.Name,a.Particulars,a.ChequeNumber, " & _
                    "(Case when a.crdr = 1  then 'CASH' when a.crdr = 2  then 'CLG' when a.crdr = 3  then 'TRF' when a.crdr = 4  then 'CASH' when a.crdr = 5  then 'CLG' when a.crdr = 6  then 'TRF' end) as " & If(DBType = EnumClass.DataBaseTypeEnum.Oracle, """C/G/T""", "'C/G/T'") & " ," & _
                    "(Case when a.crdr <=3 and " & GetIsNullForSQL() & "(a.status,0) = 0 and a.type< 26 then a.Amount Else 0 end) as CreditAmount," & _
                    "(Case when a.crdr > 3 and " & GetIsNullForSQL() & "(a.status,0) = 0 and a.type< 26 then a.Amount Else 0 end) as DebitAmount , " & _
                    "a.Auto from Dailytransactions a,accounttype b,Accounts c where a.AcNo=c.AcNo " & _
                    "and " & GetIsNullForSQL() & "(a.status,0) = 0 and a.type< 26 " & _
                    " and c.AcType = b.Code and c.status <> 9 and a.AcNo >= " & pStartAcNo & " and a.AcNo <= " & pEndAcNo & " and " & _
                    " a.branchcode = " & BranchId

                ' Unless the terminal number equals HOBRANCHCODE, only entries made at that
                ' EntryNode are listed; passing HOBRANCHCODE lists entries from every node.
                If TerminalNo <> HOBRANCHCODE Then
                    SQL = SQL & " and a.EntryNode = " & TerminalNo
                End If

                ' TransactionView 1 lists authorised entries, 2 unauthorised ones and 3
                ' system-generated ones, each ordered by Auto. View 4 lists everything ordered by
                ' account. Any other value adds neither a filter nor an ordering.
                If TransactionView = 1 Then
                    SQL = SQL & " and a.Authorised = 1 order by a.Auto"
                ElseIf TransactionView = 2 Then
                    SQL = SQL & " and a.Authorised = 0 order by a.Auto"
                ElseIf TransactionView = 3 Then
                    SQL = SQL & " and a.SystemGenerated = 1 order by a.Auto"
                ElseIf TransactionView = 4 Then
                    SQL = SQL & " order by a.AcNo"
                End If

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("TransactionCheckList", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                TransactionCheckList = Nothing
                Exit Function
            Else
                ' The title carries only the working date; the query itself applies no date
                ' condition to Dailytransactions.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Transaction CheckList Report As Date : " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                TransactionCheckList = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GeneralSummary", g_modName, True))
        End Try
    End Function

    Public Function GetBackUpDetails(ByRef blnData As Boolean, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, _
                             ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim g_DataTable As New DataTable
        Dim objcallReport As New clsCallReport

        Try

            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetBackUpDetails, Enums.EnumClass.RptFileTypeEnum.PageWise, True) = True Then

                ' BackupType 0 is labelled Intermediate BackUp and every other value, including
                ' null, Day End BackUp. Both user lookups are left joins, so a backup whose
                ' BackupTakenBy or EnterBy code has no users row still appears with a null code.
                ' BackupDate is compared inclusively with between.
                SQL = " select B.BackupDate, " & _
                    " case when B.BackupType = 0 then 'Intermediate BackUp' else 'Day End BackUp' end " & _
                    " as BackUpType ,B.BackupLabel,B.FullPath,u1.AlphaCode as BackupBy ,u2.AlphaCode as EnterBy,B.EntryNode from backupdetails B " & _
                    " LEFT OUTER JOIN users u1 ON B.BackupTakenBy= u1.code " & _
                    " LEFT OUTER JOIN users u2 ON B.EnterBy = u2.code " & _
                    " Where B.BackupDate between '" & GetDateStringForSQL(mvarStDate, False) & " ' and  '" & GetDateStringForSQL(mvarEnDate, False) & "'   "

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("GetBackUpDetails", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetBackUpDetails = Nothing
                Exit Function
            Else
                ' The title shows the requested range, not the dates of the backups actually
                ' found.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "BackUp Detail Report  From Date :" & mvarStDate.ToString("dd/MM/yyyy") & " To Date : " & mvarEnDate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                GetBackUpDetails = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetBackUpDetails", g_modName, True))
        End Try
    End Function

    Public Function GetClgBankwiseTotalData(ByRef blnData As Boolean, ByVal pFBankCode As Integer, ByVal pTBankCode As Integer, ByVal pFLotNo As Integer, ByVal pTLotNo As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim g_DataTable As New DataTable
        Dim objcallReport As New clsCallReport

        Try

            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetClgBankwiseTotalData, Enums.EnumClass.RptFileTypeEnum.PageWise, True) = True Then

                ' Groups the working date's clearing entries by bank, giving a cheque count and a
                ' summed amount per bank. Only rows with crdr 2, status 0 or null, type below 26
                ' or equal to 30, and ClgType other than 6 count, within the inclusive lot and
                ' bank-code ranges. Example: qualifying cheques of 100, 250 and 650 for bank 12
                ' give one row with count 3 and amount 1000. Banks without qualifying rows produce
                ' no row.
                SQL = " select c.bankcode,cb.name,count(*) as cheques,sum(c.amount) as amount from clearingtransactions c," & _
                   " clearingbanks cb where c.bankcode=cb.code " & _
                   " and " & GetIsNullForSQL() & "(c.status,0)=0 and c.crdr=2 " & _
                   " and (c.type<26 or c.type=30) and c.ClgType<>6 " & _
                   "  and C.LotNo between " & pFLotNo & " and " & pTLotNo & " and C.BankCode between " & pFBankCode & " and " & pTBankCode & _
                   "  and c.TrnDate= '" & GetDateStringForSQL(mworkingdate, False) & " '  group by C.BankCode,cb.Name order by c.BankCode "

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("GetClgBankwiseTotalData", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetClgBankwiseTotalData = Nothing
                Exit Function
            Else
                ' The working date is the single TrnDate the query matched, so it is the only date
                ' shown.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Bankwise Total Report As On Date  : " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                GetClgBankwiseTotalData = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetClgBankwiseTotalData", g_modName, True))
        End Try
    End Function

    Public Function GetClgBankwiseListingData(ByRef blnData As Boolean, ByVal pFBankCode As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim g_DataTable As New DataTable
        Dim objcallReport As New clsCallReport

        Try

            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetClgBankwiseListingData, Enums.EnumClass.RptFileTypeEnum.PageWise, True) = True Then

                ' Lists individual cheques for a single bank code on the working date in entry
                ' order by Auto. It applies the same crdr, status, type and ClgType conditions as
                ' the totals query but has no lot-number range. The account type name comes
                ' through the transaction's own AcType rather than through the account.
                SQL = " select at.AlphaCode, c.Acno,a.Name, c.Amount,c.ChequeNumber,c.ClgType,c.ScrollID " & _
                        " from ClearingTransactions c ,accounts a , accounttype at where " & _
                        " a.acno=c.Acno and at.Code=c.AcType and c.BankCode = " & pFBankCode & _
                        "  and " & GetIsNullForSQL() & "(c.status,0)=0 and c.crdr=2 " & _
                        " and (c.type<26 or c.type=30" & _
                        ") and c.ClgType<>6 " & _
                        " and c.TrnDate= '" & GetDateStringForSQL(mworkingdate, False) & " ' order by C.Auto"

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("GetClgBankwiseListingData", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetClgBankwiseListingData = Nothing
                Exit Function
            Else
                ' The bank code is not shown in the title; it appears only through the rows
                ' returned.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Bankwise Listing Report As On Date  : " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                GetClgBankwiseListingData = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetClgBankwiseListingData", g_modName, True))
        End Try
    End Function

    Public Function GetControllingBranchData(ByRef blnData As Boolean, ByVal FromBranchCode As Integer,
                                             ByVal ToBranchCode As Integer, ByVal userid As String,
                                             ByVal terminalid As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim g_DataTable As New DataTable
        Dim objcallReport As New clsCallReport

        Try

            If objcallReport.GetReport(Enums.EnumClass.ReportCode.GetControllingBranchData, Enums.EnumClass.RptFileTypeEnum.Summary, True) = True Then

                ' The self join on controllingbranchmaster fetches the controlling branch's name.
                ' Being an outer join, it leaves ControllingBranchName null when the controlling
                ' code has no master row, while the inner join on accounts drops branches whose
                ' AcNo is absent from Accounts.
                SQL = "select c.BranchCode,c.ControllingBranchCode,c.BranchName,c.AcNo,a.name, " &
                    " cc.BranchName as ControllingBranchName" &
                    " from controllingbranchmaster c " &
                    " left outer join controllingbranchmaster cc " &
                    " on c.ControllingBranchCode = cc.BranchCode " &
                    " inner join accounts a on c.acno = a.acno "

                ' A FromBranchCode of 0 or less lists every branch, and ToBranchCode is applied
                ' only when FromBranchCode is positive. Example: From 2 and To 5 keep controlling
                ' codes 2 to 5; From 0 and To 5 keep all; From 2 and To 0 keep codes 2 and above.
                If FromBranchCode > 0 Then
                    SQL = SQL & " where c.ControllingBranchCode >= " & FromBranchCode & ""
                    If ToBranchCode > 0 Then
                        SQL = SQL & " and c.ControllingBranchCode <= " & ToBranchCode & ""
                    End If
                End If

                g_DataTable = OpenDataTable(SQL, "", True)

            End If

            AddToLog("GetControllingBranchData", SQL)

            If g_DataTable.Rows.Count = 0 Then
                blnData = False
                GetControllingBranchData = Nothing
                Exit Function
            Else
                ' The title is fixed because this report takes no dates, and here the
                ' user/terminal text goes into txtUser rather than txtuid_terminal.
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Controlling Branch Report"
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(objcallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid

                objcallReport.m_Report.Database.Tables(0).SetDataSource(g_DataTable)
                blnData = True
                GetControllingBranchData = objcallReport.m_Report
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetClgBankwiseListingData", g_modName, True))
        End Try
    End Function

End Class
