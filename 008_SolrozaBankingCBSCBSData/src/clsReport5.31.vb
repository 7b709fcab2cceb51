' Three report builders share one pattern: load a Crystal Reports template through
' clsCallReport.GetReport, build SQL text, fill a DataTable with OpenDataTable, log the SQL, bind
' the table as the report's first table and set the header text objects. The ByRef blndata flag
' tells the caller whether rows came back. It is set False and Nothing is returned when the query
' yields no rows. When the template cannot be loaded the method returns Nothing and leaves blndata
' as the caller passed it. Any other failure is rethrown through LANVOVEXError.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Solroza.Banking.CBS.DBUtils
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Builds a one-row summary of depositmaster counts in five amount bands: below 25000, 25000 to
    ''' below 50000, 50000 to below 100000, 100000 to below 500000, and 500000 and above. Columns
    ''' a–e count deposits standing at the start of the period, f–j count deposits opened in it, and
    ''' k–o count deposits closed in it. For example, a 75000 deposit opened before stDate and still
    ''' open lands in column c.
    ''' </summary>
    Public Function GetForm26QAA(ByRef blndata As Boolean, ByVal stDate As Date, ByVal EnDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim stbQuery As New System.Text.StringBuilder
        Dim tblReport As New DataTable
        Dim strOperator As String
        Dim objCRReport As New clsCallReport

        Try
            ' Branch code 9999 turns the filter into an exclusion. Code 12 gives "Branchcode =
            ' 12", while 9999 gives "Branchcode <> 9999", so every other branch is counted.
            If mBranchCode <> 9999 Then
                strOperator = "="
            Else
                strOperator = "<>"
            End If
            ' Template 1024 must load before any SQL runs. On failure, Exit Function returns
            ' Nothing without touching blndata.
            If objCRReport.GetReport(1024, 1, True) = False Then
                Exit Function
            End If

            ' A deposit counts as standing at stDate when it was opened before stDate and either
            ' is not closed (status not 9, with a null status treated as 0) or was closed between
            ' stDate and EnDate. Deposits opened before the period and closed inside it are
            ' therefore still counted here.
            stbQuery.Append(" select  (select count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and ((" & GetIsNullForSQL & "(status,0)<>9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "')  or (" & GetIsNullForSQL & "(status,0)=9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "' and closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'))  and depositamount<25000) a,")
            stbQuery.Append(" (select count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and ((" & GetIsNullForSQL & "(status,0)<>9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "')  or (" & GetIsNullForSQL & "(status,0)=9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "' and closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'))  and depositamount >= 25000 and depositamount<50000) as b, ")
            stbQuery.Append(" (select count(*) as Total from depositmaster where  Branchcode " & strOperator & " " & mBranchCode & " and ((" & GetIsNullForSQL & "(status,0)<>9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "')  or (" & GetIsNullForSQL & "(status,0)=9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "' and closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'))  and depositamount >= 50000 and depositamount<100000) as c, ")
            stbQuery.Append(" (select  count(*)as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and ((" & GetIsNullForSQL & "(status,0)<>9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "')  or (" & GetIsNullForSQL & "(status,0)=9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "' and closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'))  and depositamount >= 100000 and depositamount<500000) as d, ")
            stbQuery.Append(" (select count(*)as Total from depositmaster where  Branchcode " & strOperator & " " & mBranchCode & " and ((" & GetIsNullForSQL & "(status,0)<>9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "')  or (" & GetIsNullForSQL & "(status,0)=9 and depositdate<'" & GetDateStringForSQL(stDate, False) & "' and closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'))  and depositamount >= 500000) as e, ")
            ' Columns f–j use BETWEEN, so deposits dated exactly on stDate or EnDate count as
            ' opened in the period.
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (depositdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount < 25000) as f,")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (depositdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=25000 and depositamount<50000) as g, ")
            stbQuery.Append(" (select count(*)as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (depositdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=50000 and depositamount<100000) as h, ")
            stbQuery.Append(" (select  count(*) as Total from depositmaster  where Branchcode " & strOperator & " " & mBranchCode & " and (depositdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=100000 and depositamount<500000) as i,")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (depositdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=500000) as j, ")
            ' Columns k–o count by closing date and status 9 alone, so a deposit both opened and
            ' closed inside the period appears in f–j and also in k–o.
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (" & GetIsNullForSQL & "(status,0)=9 and Closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount < 25000) as k,")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where  Branchcode " & strOperator & " " & mBranchCode & " and (" & GetIsNullForSQL & "(status,0)=9 and Closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=25000 and depositamount<50000) as l, ")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (" & GetIsNullForSQL & "(status,0)=9 and Closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=50000 and depositamount<100000) as m, ")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where Branchcode " & strOperator & " " & mBranchCode & " and (" & GetIsNullForSQL & "(status,0)=9 and Closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "')  and depositamount >=100000 and depositamount<500000) as n, ")
            stbQuery.Append(" (select  count(*) as Total from depositmaster where  Branchcode " & strOperator & " " & mBranchCode & " and (" & GetIsNullForSQL & "(status,0)=9 and Closingdate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "') and depositamount >=500000) as o")
            ' Oracle needs FROM dual to select expressions with no table. Other database types
            ' take the bare select of subqueries.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                stbQuery.Append(" from dual")
            End If

            tblReport = OpenDataTable(stbQuery.ToString, "", True)
            ' The SQL is logged only after OpenDataTable succeeds, so a query that throws is not
            ' recorded here.
            AddToLog("GetForm26QAA", stbQuery.ToString)

            ' A select made only of scalar count subqueries yields one row even when every count
            ' is zero, so this branch normally passes and blndata becomes True.
            If tblReport.Rows.Count <= 0 Then blndata = False : Return Nothing


            objCRReport.m_Report.Database.Tables(0).SetDataSource(tblReport)
            ' The inner Try swallows any failure in setting header text, such as a template
            ' lacking one of the named objects. The report is still returned, but the header
            ' assignments after the failing one are skipped.
            Try
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                ' The title shows mWorkingDate, converted by string concatenation, not the
                ' stDate–EnDate range the counts use.
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Particulars Required to be maintained for furnishing Quarterly return under section 206A As On " & mWorkingDate & ""
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            Catch ex As Exception
            End Try

            blndata = True
            Return objCRReport.m_Report

        Catch ex As Exception
            ' Every failure reaches the caller wrapped by LANVOVEXError, tagged with the method name
            ' and module.
            Throw LANVOVEXError(ex, "GetForm26QAA", g_modName, True)
        Finally
            ' Clearing the locals does not affect the caller, because the returned ReportDocument
            ' reference was taken before Finally runs.
            tblReport = Nothing
            objCRReport = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists unauthorised (authorised = 0), non-closed accounts in the inclusive acno range whose
    ''' acno is absent from authorised, status-0 DailyTransactions rows. Each row is joined twice to
    ''' users for the operator and supervisor AlphaCodes. Type chooses the branch scope: 2 is
    ''' mBranchCode only, 1 is all branches, and 0 is the branches in BranchAry. pNotTodayBal = 1
    ''' further limits the list to accounts opened on mWorkingDate.
    ''' </summary>
    Public Function GetAccountWithZero(ByRef blndata As Boolean, ByVal stAcno As Double, ByVal EnAcno As Double, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal Type As Integer, ByVal BranchAry() As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrenctCode As String = "", Optional pNotTodayBal As Integer = 0) As ReportDocument
        Dim stbQuery As New System.Text.StringBuilder
        Dim tblReport As New DataTable
        Dim objCRReport As New clsCallReport
        Dim intCtr As Integer
        Dim intBranch As Integer
        Try

            ' Template 9039 must load before any SQL runs, or Nothing is returned with blndata
            ' untouched.
            If objCRReport.GetReport(9039, 1, True) = False Then
                Exit Function
            End If

            ' Type 2 pins the query to the single branch mBranchCode.
            If Type = 2 Then
                If pNotTodayBal = 1 Then
                    stbQuery.Length = 0
                    ' Accounts whose Operator or Supervisor code has no users row drop out,
                    ' because both joins are inner joins written in the WHERE clause.
                    stbQuery.Append(" select a.branchCode BranchId , a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where a.branchCode = " & mBranchCode & " and openingdate  = '" & GetDateStringForSQL(mWorkingDate, False) & "' and  " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno   not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")
                Else
                    stbQuery.Length = 0
                    stbQuery.Append(" select  a.branchCode BranchId, a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where a.branchCode = " & mBranchCode & " and   " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno   not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")
                End If

            ElseIf Type = 1 Then
                ' Type 1 adds no branch condition, so matching accounts from every branch are
                ' listed.
                If pNotTodayBal = 1 Then

                    stbQuery.Length = 0
                    stbQuery.Append(" select a.branchCode BranchId, a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where  openingdate  = '" & GetDateStringForSQL(mWorkingDate, False) & "' and  " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno   not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")

                Else
                    stbQuery.Length = 0
                    stbQuery.Append(" select a.branchCode BranchId, a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where   " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno   not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")

                End If
            ElseIf Type = 0 Then
                ' Type 0 starts from the same all-branch query as Type 1 and is narrowed
                ' afterwards by the BranchAry list.
                If pNotTodayBal = 1 Then
                    stbQuery.Length = 0
                    stbQuery.Append(" select a.branchCode BranchId ,a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where  openingdate  = '" & GetDateStringForSQL(mWorkingDate, False) & "' and  " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")

                Else
                    stbQuery.Length = 0
                    stbQuery.Append(" select a.branchCode BranchId, a.Acno ,a.Name ,a.openingdate ,a.CurrencyCode ,b.AlphaCode  as Opr  ,u.AlphaCode as Spr  from Accounts  a , users u ,users b  where   " & GetIsNullForSQL & "(a.status,0) <> 9 and a.authorised   = 0  and a.acno   not in ( select acno  from DailyTransactions  where status = 0 and authorised = 1 )  and a.acno between  " & Val(stAcno) & " and " & Val(EnAcno) & "  and b.code =  a.Operator and u.code =  a.Supervisor ")

                End If
                ' Only non-zero entries of BranchAry enter the IN list. {3, 0, 7} gives " and
                ' a.branchCode in (3,7)". An array of all zeros, or an empty one, adds no clause,
                ' and a Nothing array throws on Length.
                intBranch = 0
                For intCtr = 0 To BranchAry.Length - 1
                    If BranchAry(intCtr) <> 0 Then
                        If intBranch = 0 Then
                            stbQuery.Append(" and a.branchCode in (" & BranchAry(intCtr))
                        Else
                            stbQuery.Append("," & BranchAry(intCtr))
                        End If
                        intBranch += 1
                    End If
                Next
                ' The closing parenthesis is added only when the IN list was opened, which keeps
                ' the SQL balanced.
                If intBranch <> 0 Then
                    stbQuery.Append(")")
                End If
            End If
            ' This clause sits outside the Type branches, so it narrows every scope. The code is
            ' upper-cased and trimmed, and single quotes are doubled before quoting, so "usd "
            ' becomes 'USD'. The column is upper-cased too, which makes the match
            ' case-insensitive.
            If mCurrenctCode <> "" Then
                stbQuery.Append(" and UPPER(a.currencycode) ='" & mCurrenctCode.ToUpper.Trim.Replace("'", "''") & "' ")
            End If

            tblReport = OpenDataTable(stbQuery.ToString, "", True)
            AddToLog("GetAccountWithZero", stbQuery.ToString)

            ' No matching accounts sets blndata False and returns Nothing, and the template is
            ' left unbound.
            If tblReport.Rows.Count <= 0 Then blndata = False : Return Nothing

            objCRReport.m_Report.Database.Tables(0).SetDataSource(tblReport)
            ' Header failures are swallowed here as in the other builders, so a template missing a
            ' text object still returns the bound report.
            Try
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Account Open With Zero Balance  As On " & mWorkingDate & ""
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            Catch ex As Exception
            End Try

            blndata = True
            Return objCRReport.m_Report

        Catch ex As Exception
            ' The failure is wrapped with this method's name and g_modName before it reaches the
            ' caller.
            Throw LANVOVEXError(ex, "GetAccountWithZero", g_modName, True)
        Finally
            tblReport = Nothing
            objCRReport = Nothing
        End Try
    End Function


    ''' <summary>
    ''' intReport selects the template and query. Reports 1 (template 9017) and 2 (template 9019)
    ''' share one detail query over BCTTTransactions, joined to Accounts and Customer and ordered by
    ''' TrnDate. Report 3 (template 9020) returns a single branch row with the summed Amount and
    ''' TaxAmount for the period.
    ''' </summary>
    Public Function GetBCTTTrans(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal intReport As Integer, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strReport As String = ""
        Dim strTransTable As String = ""
        Dim tblReport As New DataTable
        Dim objCRReport As New clsCallReport
        Try

            If Stdate = WorkingDate Then
                strTransTable = "DailyTransactions"
            Else
                strTransTable = "MonthlyTransactions"
            End If

            ' An intReport other than 1, 2 or 3 matches no Case, which leaves strReport empty.
            Select Case intReport
                Case 1
                    If objCRReport.GetReport(9017, 1, True) = False Then Exit Function
                    ' Only transactions whose acno matches an account, and whose account's
                    ' CustomerNumber matches a customer, appear. The TrnDate range includes both
                    ' ends.
                    strReport = " select  C.Name , C.ResAddress1 ,C.ResAddress2 ,C.ResAddress3 ,B.Acno ,b.depositnumber,  b.TrnDate , C.PAN, b.Amount, b.TaxAmount, b.TaxPercent  from BCTTTransactions B,Customer C , Accounts A " & _
                              " where A.CustomerNumber = C.Code  " & _
                              " and  a.acno = b.acno And b.BranchCode = " & mBranchCode & "  and B.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  Order By B.Trndate"


                Case 2
                    If objCRReport.GetReport(9019, 1, True) = False Then Exit Function
                    strReport = " select  C.Name , C.ResAddress1 ,C.ResAddress2 ,C.ResAddress3 ,B.Acno ,b.depositnumber,  b.TrnDate , C.PAN, b.Amount, b.TaxAmount, b.TaxPercent  from BCTTTransactions B,Customer C , Accounts A " & _
                                    " where A.CustomerNumber = C.Code  " & _
                                    " and  a.acno = b.acno And b.BranchCode = " & mBranchCode & "  and B.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  Order By B.Trndate"
                Case 3

                    If objCRReport.GetReport(9020, 1, True) = False Then Exit Function

                    ' The row comes from branchMaster for mBranchCode, so an unknown branch code
                    ' yields no rows and blndata False. A known branch with no transactions still
                    ' yields one row, with null sums from SUM over no rows.
                    strReport = " select br.Code,br.Name ,br.Phone1 , (select  sum(b.Amount) from BCTTTransactions B,Customer C , Accounts A " & _
                                      " Where a.CustomerNumber = C.Code" & _
                                      " And a.acno = b.acno And b.BranchCode = " & mBranchCode & "  and B.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "') as Amount , " & _
                                      " (select  sum( b.TaxAmount)  from BCTTTransactions B,Customer C ,  Accounts A  where A.CustomerNumber = C.Code  and  a.acno = b.acno  And b.BranchCode = " & mBranchCode & "  and B.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "') as TaxAmount " & _
                                      " from branchMaster br Where br.Code = " & mBranchCode & " "
            End Select

            ' An unmatched intReport returns Nothing here without running a query or setting
            ' blndata.
            If strReport = "" Then Return Nothing

            tblReport = OpenDataTable(strReport, "", True)
            ' The log tag carries the report number, such as "GetBCTTTrans-3", so the three
            ' variants can be told apart.
            AddToLog("GetBCTTTrans-" & intReport, strReport)

            If tblReport.Rows.Count <= 0 Then blndata = False : Return Nothing

            objCRReport.m_Report.Database.Tables(0).SetDataSource(tblReport)

            Try
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                ' The title date uses the fixed pattern dd/MMM/yyyy from WorkingDate, not the
                ' Stdate–EnDate range of the data.
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Bc TT Transaction Report As On " & WorkingDate.ToString("dd/MMM/yyyy")
                CType(objCRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
            Catch ex As Exception

            End Try

            blndata = True
            Return objCRReport.m_Report

        Catch ex As Exception
            ' Any failure, including a bad query, is wrapped with this method's name and module
            ' before it is rethrown.
            Throw LANVOVEXError(ex, "GetBCTTTrans", g_modName, True)
        Finally
            ' The locals are cleared after the return value has been taken, so the caller's report
            ' reference stays valid.
            tblReport = Nothing
            objCRReport = Nothing
        End Try
    End Function

End Class
