' Builds and fills a Crystal Reports document that lists authorised transactions by batch for a
' date and branch range. It has three modes: a plain transaction list (option 1), or inter-branch
' batches (options 2 and 4, where 4 drops the head-office account rows). GetTranIDWiseRep
' assembles SQL against the monthly transaction table and, when the range reaches the working
' date, swaps in or unions on DailyTransactions. It runs the query through OpenDataTable and binds
' the rows to report 9010, loaded via clsCallReport. Page-header text objects are then set from
' the options, and blndata tells the caller whether rows were found.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.CBSFunctions
Imports System.Data.OracleClient
Imports System.Web

Imports Solroza.Banking.CBS.Common.BLL_M
Imports System.Text

Imports System.Transactions

Partial Public Class ClsReport2
    Inherits clsCommon
    ''' <summary>
    ''' Returns Nothing with blndata False when the query yields no rows. It returns Nothing without
    ''' touching blndata when report 9010 cannot be loaded. intTranOpt values other than 1, 2 and 4
    ''' add no select clause.
    ''' </summary>
    Public Function GetTranIDWiseRep(ByRef blndata As Boolean, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pFromDate As Date, ByVal intTranOpt As Short, ByVal mWorkingDate As Date, ByVal pFromBranchId As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal pToBranchId As Integer, ByVal pToDate As Date, ByVal shCrDr As Short, ByVal shByFromInd As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As New StringBuilder
        Dim dtB As New DataTable
        Dim tb As String
        Dim strCurrency As String = ""
        Dim strToBranch As String = ""
        Dim strCurrency1 As String = ""
        Dim StrTitle As New StringBuilder
        Dim clsRpt As clsCallReport
        Try
            Dim rptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
            rptDoc = Nothing
            ' "ALL" in any letter case means no currency filter; otherwise quotes are doubled
            ' before embedding. strCurrency tests the account's currency in the outer query, and
            ' strCurrency1 tests the unqualified column inside the subqueries.
            If UCase(pFromCurrency) <> "ALL" Then
                strCurrency = " and UPPER(b.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
                strCurrency1 = " and UPPER(currencycode)='" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            End If
            strToBranch = " and  transactioncode between  " & pFromBranchId & " and " & pToBranchId


            If intTranOpt = 1 Then
                ' The table name is "Trn", then the month name GetMonthName returns for the
                ' from-date, then its four-digit year. Only the from-date's month table is named,
                ' whatever the to-date.
                tb = "Trn" & GetMonthName(pFromDate.Month, True) & pFromDate.Year
                ' Operator and supervisor come back as empty strings, so the report columns exist
                ' without joining user names.
                strSQL.Append(" select a.TrnDate,a.Auto as recno,a.TDBatchNumber,a.scrollid, a.acno,b.name,a.Particulars,a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency,  b.currencycode as aCurrency,a.currencyamount,a.crdr ,a.TransactionCode as  branchcode  ")
          
                ' The department columns are always selected so the report sees the same columns
                ' either way. Without department grouping they are the constants 0 and a blank.
                If DeptStatus = 1 Then
                    strSQL.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    strSQL.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If
                strSQL.Append(" from  " & tb & " a, Accounts b")
                If DeptStatus = 1 Then
                    strSQL.Append(",users opr ,branchdepartments BrnDept")
                End If
                ' Besides authorised rows with status null or 0 in the date range, option 1 drops
                ' rows with a nonzero fritransindicator, rows whose vouchertakenfrom is 191, 192,
                ' 195 or 201, and rows of type 26 and above.
                strSQL.Append(" Where a.acno = b.acno and  " & GetIsNullForSQL() & "(a.status,0) = 0 And a.Authorised = 1  and a.TrnDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and a.actype= b.actype  and (a.fritransindicator is null or a.fritransindicator = 0)  and a.vouchertakenfrom not in (191,192,195,201)  and a.type<26 ")
                If DeptStatus = 1 Then
                    ' Each row is linked through its operator's user record to a department;
                    ' DeptSelection 1 narrows the result to the single department DeptVal.
                    strSQL.Append(" and a.Operator=opr.Code and opr.userdeptcode=BrnDept.Code ")
                    If DeptSelection = 1 Then
                        strSQL.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If
                strSQL.Append(strCurrency)
            End If
            If intTranOpt = 2 Or intTranOpt = 4 Then
                tb = "Trn" & GetMonthName(pFromDate.Month, True) & pFromDate.Year
                strSQL.Append("select a.TrnDate ,a.Auto as recno,a.TDBatchNumber,a.scrollid, a.acno,b.name,a.Particulars,a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency,  b.currencycode as aCurrency,a.currencyamount,a.crdr, a.TransactionCode as branchcode ")
             
                If DeptStatus = 1 Then
                    strSQL.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    strSQL.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If

                strSQL.Append(" from " + tb + " a ,  Accounts b ")
                If DeptStatus = 1 Then
                    strSQL.Append(",users opr ,branchdepartments BrnDept")
                End If
                ' shByFromInd picks the branch test used inside subquery c. 0 accepts
                ' transactioncode or branchcode in range, 1 only transactioncode, and 2 only
                ' branchcode. Any other value keeps the transactioncode test built earlier.
                If shByFromInd = 0 Then
                    strToBranch = " and  (transactioncode between  " & pFromBranchId & " and " & pToBranchId & " OR BranchCode between  " & pFromBranchId & " and " & pToBranchId & ") "
                ElseIf shByFromInd = 1 Then
                    strToBranch = " and  transactioncode between  " & pFromBranchId & " and " & pToBranchId
                ElseIf shByFromInd = 2 Then
                    strToBranch = " and  BranchCode between  " & pFromBranchId & " and " & pToBranchId
                End If

                ' Subquery c collects distinct batch and date pairs holding a posting to an
                ' account in BranchHoAccounts where transactioncode differs from branchcode.
                ' Joining on it keeps every row of those batches, not only the head-office
                ' entries.
                strSQL.Append(" , (select distinct tdbatchnumber,trndate from " & tb & " where   transactioncode<>branchcode and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0  " & strToBranch & "   and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & strCurrency1 & " and acno in (select Hoaccountnumber from BranchHoAccounts ))c  where a.tdbatchnumber=c.tdbatchnumber and a.trndate=c.trndate and  a.acno=b.acno and a.actype=b.actype  and a.Authorised = 1 and " & GetIsNullForSQL() & "(a.status,0)=0  and a.TrnDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and a.actype= b.actype  ")
                If DeptStatus = 1 Then
                    strSQL.Append(" and a.Operator=opr.Code and opr.userdeptcode=BrnDept.Code ")
                    If DeptSelection = 1 Then
                        strSQL.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If
                strSQL.Append(strCurrency)
                ' Option 4 keeps the same batches but removes the rows posted to the head-office
                ' accounts themselves.
                If intTranOpt = 4 Then
                    strSQL.Append(" and a.acno not in (select Hoaccountnumber from BranchHoAccounts)")
                End If
                ' shCrDr 1 keeps only batches that have, on the same date, a head-office account
                ' entry with crdr 4 or 1. shCrDr 2 keeps only batches without one, and other
                ' values add no filter.
                If shCrDr = 1 Then
                    strSQL.Append(" and a.TDBatchNumber in (select tdbatchnumber from " & tb & " where   authorised=1 and " & GetIsNullForSQL() & "(status,0)=0  and trndate=a.trndate " & strCurrency1 & " and (crdr=4 or crdr=1) and acno in (select Hoaccountnumber from BranchHoAccounts )) ")
                ElseIf shCrDr = 2 Then
                    strSQL.Append(" and a.TDBatchNumber Not in (select tdbatchnumber from " & tb & " where   authorised=1 and " & GetIsNullForSQL() & "(status,0)=0  and trndate=a.trndate " & strCurrency1 & " and (crdr=4 or crdr=1) and acno in (select Hoaccountnumber from BranchHoAccounts )) ")
                End If
            End If
            ' Only option 1 filters detail rows by branchcode; options 2 and 4 get their branch
            ' range through subquery c.
            If intTranOpt = 1 Then
                strSQL.Append(" and a.branchcode between  " & pFromBranchId & " and " & pToBranchId)
            Else

            End If
            ' Replace swaps every occurrence of the monthly table name, subqueries included. When
            ' both dates equal the working date, the whole query reads DailyTransactions. When
            ' only the to-date does, a copy reading DailyTransactions is joined by UNION, so rows
            ' come from both tables with exact duplicates removed.
            If pFromDate = mWorkingDate And pToDate = mWorkingDate Then
                strSQL.Replace(tb, "DailyTransactions")
            ElseIf pFromDate < mWorkingDate And pToDate = mWorkingDate Then
                strSQL.Append(" Union " & strSQL.ToString.Replace(tb, "DailyTransactions"))
            End If
            ' The ORDER BY is appended after any UNION, so it sorts the combined result. Oracle
            ' gets bare column names and other databases alias-qualified ones.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSQL.Append(" order by  trndate,tdbatchnumber,TransactionCode,crdr desc,auto ")
            Else
                strSQL.Append(" order by  a.trndate,a.tdbatchnumber,a.TransactionCode,a.crdr desc,a.auto ")
            End If
            ' The final SQL text is logged before it runs, under the method name.
            AddToLog("GetTranIDWiseRep", strSQL.ToString)
            dtB = OpenDataTable(strSQL.ToString, "", True)

            ' A count of zero or less means no data: blndata is set False and Nothing is returned.
            If dtB.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            clsRpt = New clsCallReport
            If (clsRpt.GetReport(9010, Enums.EnumClass.RptFileTypeEnum.Rpt, True)) Then
                ' The rows are bound to the report's first table, so the column aliases selected
                ' above must match that table's fields.
                clsRpt.m_Report.Database.Tables(0).SetDataSource(dtB)
                ' Errors while setting header text are swallowed, so a report that has data is
                ' still returned even if a text object is missing from the layout.
                Try
                    ' Example: branches 3 to 7 give " For Branch 3 to 7", and equal ids 3 and 3
                    ' give " For Branch 3".
                    If pFromBranchId <> pToBranchId Then
                        StrTitle.Append(" For Branch " & pFromBranchId & " to " & pToBranchId)
                    Else
                        StrTitle.Append(" For Branch " & pFromBranchId)
                    End If
                    ' A suffix names the branch test only for shByFromInd 1 and 2; mode 0 adds
                    ' nothing.
                    If intTranOpt = 2 Or intTranOpt = 4 Then
                        If shByFromInd = 1 Then
                            StrTitle.Append(" (Transaction By Other Branch)")
                        ElseIf shByFromInd = 2 Then
                            StrTitle.Append(" (Transaction From Other Branch)")
                        End If
                    End If
                    ' The title wording depends on intTranOpt, and both dates are formatted
                    ' dd/MM/yyyy.
                    If intTranOpt = 1 Then
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = " Tran ID Wise Report For Date " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy") & StrTitle.ToString
                    ElseIf intTranOpt = 2 Then
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = " InterBranch Transaction wise report For Date " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy") & StrTitle.ToString
                    ElseIf intTranOpt = 4 Then
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = " InterBranch Transaction wise (Without Interbranch A/c) report For Date " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy") & StrTitle.ToString
                    End If
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), TextObject).Text = Me.gStrRepHeader
                    ' Example: userid "u1" on terminal 5 gives "User ID : u1/5".
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                Catch ex As Exception

                End Try
            Else
                Return Nothing
            End If
            blndata = True
            Return clsRpt.m_Report
        Catch ex As Exception
            ' Any failure in the query or report setup is rethrown, wrapped by LANVOVEXError with
            ' the method and module name.
            Throw LANVOVEXError(ex, "GetTranIDWiseRep", Me.g_modName, True)
        Finally
            ' The locals and builders are released whether or not an exception occurred. Clearing
            ' clsRpt does not affect the report already returned, since the caller holds its own
            ' reference.
            dtB = Nothing
            clsRpt = Nothing
            If strSQL IsNot Nothing Then
                strSQL.Length = 0 : strSQL = Nothing
            End If
            If StrTitle IsNot Nothing Then
                StrTitle.Length = 0 : StrTitle = Nothing
            End If
        End Try
    End Function

End Class
