' Builds the priority-wise register as a Crystal report. GetPriorityWiseReport assembles a SQL
' query by string concatenation from the chosen account kind, grouping master, category and
' constitution, runs it, and binds the resulting table to a report definition loaded through
' clsCallReport. Before any value is spliced into the IN lists, the caller's code list passes
' through GetCodeListForSQL, which normalizes it. The caller learns whether rows were found
' through the ByRef blnData flag, and the returned ReportDocument carries the bound data plus
' header and footer texts. getlinebreak turns multi-line text into a quoted SQL string expression.
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' ALB selects advance accounts (1), loan accounts (2) or both joined by UNION ALL (any other
    ''' value). IntStatCode picks the grouping master and its join column. intCatCode 0 means no
    ''' customer category filter, and Constitution 0 means no constitution filter. When the report
    ''' definition cannot be loaded, Nothing is returned and blnData keeps whatever the caller
    ''' passed. When the query returns no rows, blnData is set to False and the result is also
    ''' Nothing.
    ''' </summary>
    Public Function GetPriorityWiseReport(ByRef blnData As Boolean, ByVal strCode As String, ByVal intCatCode As Short, ByVal ALB As Short, ByVal IntStatCode As Short, ByVal TrnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal Constitution As Integer, Optional ByVal pIndSum As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsTrn As New DataTable
        Dim strSelFieldName As String
        Dim rsCategory As New DataTable
        Dim strCatDescr As String

        strCatDescr = " "

        Dim mReportNo As Integer
        Dim lstr As String
        Dim FilterType As String
        Dim Selopt As String
        Dim k As String


        ' clsCallReport holds the loaded report, and its m_Report is only usable after GetReport
        ' has returned True.
        Dim clsReport As New clsCallReport

        Dim strConst As String
        strConst = ""


        Try

            ' The current UI culture name, such as en-US, is kept in strConst and later compared
            ' upper-cased with Constitution.langid, so constitution rows are matched in the user's
            ' language.
            Dim ltmpculture As System.Globalization.CultureInfo
            ltmpculture = Threading.Thread.CurrentThread.CurrentUICulture
            strConst = (ltmpculture.TextInfo.CultureName)
            ltmpculture = Nothing

            ' After this call every later "in (...)" clause receives only quoted text or plain
            ' numbers. A malformed list raises ArgumentException, which the outer Catch wraps.
            strCode = GetCodeListForSQL(strCode)


            ' pIndSum 0 loads report 9000 and any other value loads 9068. Both receive the same
            ' query and columns, so both definitions must accept that column set.
            If pIndSum = 0 Then
                mReportNo = 9000
            Else
                mReportNo = 9068
            End If

            ' Loading must succeed first, because m_Report is the document whose table and text
            ' objects are filled at the end.
            If clsReport.GetReport(mReportNo, RptFileTypeEnum.CrystalReport, True) = True Then
            Else
                Return Nothing
            End If

            ' IntStatCode picks the master table joined as b or s (FilterType), the code column it
            ' is joined on (Selopt), and the Select Option text in the title. Code 2
            ' (SecurityNature) is the only case whose code is read from LimitAccount; sector and
            ' purpose are read from AccountCodes, which is why the joins below test for 2.
            If Val(CStr(IntStatCode)) = 1 Then
                FilterType = "Sector"
                Selopt = "PrioritySector"
                strSelFieldName = "Ac.PrioritySector"
            ElseIf Val(CStr(IntStatCode)) = 2 Then
                FilterType = "SecurityNature"
                Selopt = "SecurityCode"
                strSelFieldName = "La.SecurityCode"
            ElseIf Val(CStr(IntStatCode)) = 3 Then
                FilterType = "Purpose"
                Selopt = "Purpose"
                strSelFieldName = "Ac.Purpose"
            End If


            '-------------------------------------------------------------------------------
            If Val(CStr(ALB)) = 1 Then
                ' Advance rows take the limit amount from LimitAccount, the balance as clear
                ' balance plus pending clearing, and LoanOd from the CASE. The CASE sums every
                ' drawing power on the account and subtracts the absolute debit including
                ' accumulated interest. It yields a value only when that difference is negative
                ' and the balance is a debit; otherwise it is NULL. Example: drawing power 100000,
                ' ClearBalance -120000, AccumulatedInt -3000 and pendingclg 0 give 100000 - 123000
                ' = -23000, so LoanOd is 23000. With ClearBalance -80000 the difference is +17000
                ' and LoanOd is NULL.
                k = "Advance"
                lstr = "select distinct b.Code,b.descr,0 as NoofAc,d.Amount as limitamt, " _
                & " (a.ClearBalance+a.Pendingclg) as Balance,a.acno,cu.name, " _
                & " case WHEN ((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & "))- " _
                & " ABS(a.ClearBalance+a.AccumulatedInt+a.pendingclg)) <0  and (a.ClearBalance+a.AccumulatedInt+a.pendingclg) < 0 " _
                & " THEN Abs(((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & ")) - " _
                & " Abs(a.ClearBalance+a.AccumulatedInt+a.pendingclg))) " _
                & " WHEN ((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & "))-ABS(a.ClearBalance+a.AccumulatedInt+a.pendingclg)) < 0 " _
                & " and (a.ClearBalance+a.AccumulatedInt+a.pendingclg) < 0 " _
                & " THEN Abs(((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & ")) -" _
                & "Abs(a.ClearBalance+a.AccumulatedInt+a.pendingclg))) end  as LoanOd "
                ' Category 0 keeps customers of every category; any other value requires
                ' cu.category to equal intCatCode.
                If intCatCode = 0 Then
                    ' These are comma joins, so every table listed here needs a matching equality
                    ' in the Where text below, or rows multiply. Constitution is added to the From
                    ' list only together with its join condition.
                    lstr = lstr & " from  AccountMaster a," & FilterType & " b,AccountCodes c,LimitAccount d , Customer cu , Accounts ac "
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    lstr = lstr & " Where ac.acno = a.acno and ac.customernumber = cu.code and a.acno = c.acno and " & _
                        " d.acno=a.acno and " & GetIsNullForSQL() & "(d.status,0)<>9 "
                    If Constitution <> 0 Then
                        ' The constitution must match on the customer's code and on the user's
                        ' language in the Constitution row. A code with no row for the current
                        ' culture therefore yields no advance rows.
                        lstr = lstr & " and cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' "
                    End If
                    ' SecurityNature codes are matched against LimitAccount (d), while sector and
                    ' purpose codes are matched against AccountCodes (c).
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " and b.code=d." & Selopt & ""
                    Else
                        lstr = lstr & " and c." & Selopt & " = b.Code"
                    End If
                    lstr = lstr & " and a.BranchCode=" & mBranchCode & "  and b.code in (" & strCode & ") "
                    ' Basetype 4 limits this query to that account type, and status 9 accounts are
                    ' excluded here as well as at the limit level.
                    lstr = lstr & " and " & GetIsNullForSQL() & "(ac.status,0)<>9 and ac.Basetype=4 "
                Else
                    lstr = lstr & " from  AccountMaster a," & FilterType & " b,AccountCodes c,LimitAccount d , Customer cu , Accounts ac  "
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    lstr = lstr & " Where ac.acno = a.acno and ac.customernumber = cu.code and a.acno = c.acno  and  d.acno=a.acno and " & GetIsNullForSQL() & "(d.status,0)<>9  "

                    If Constitution <> 0 Then
                        lstr = lstr & " and cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' "
                    End If

                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " and b.code=d." & Selopt & ""
                    Else
                        lstr = lstr & "and c." & Selopt & " = b.Code"
                    End If
                    lstr = lstr & " And a.BranchCode=" & mBranchCode & "  and b.code in (" & strCode & ") "
                    lstr = lstr & " and " & GetIsNullForSQL() & "(ac.status, 0) <> 9 And ac.Basetype = 4  and cu.category=" & intCatCode
                End If

                ' Only the advance-only query gets an ORDER BY. The Oracle form names the output
                ' column code without the table alias.
                If DBType = DataBaseTypeEnum.Oracle Then
                    lstr = lstr & " order by code,a.acno "
                Else
                    lstr = lstr & " order by b.code,a.acno "
                End If


                '-------------------------------------------------------------------------------
            ElseIf Val(CStr(ALB)) = 2 Then

                k = "Loan"
                ' Loan rows compute LoanOD as recoveries minus dues over principal, interest and
                ' charges, so it is negative when dues exceed recoveries. Example: recovered
                ' 50000+4000+0 against due 60000+5000+200 gives 54000 - 65200 = -11200.
                lstr = "select distinct s.Code,s.descr,0 as NoofAc,l.Amount as limitAmt, " _
                & " (m.ClearBalance+m.Pendingclg) as Balance,m.acno,a.name, " _
                & " ((e.RecPrinciple + e.RecInterest + e.RecCharges) - (e.DuePrinciple + e.DueInterest + e.DueCharges)) as LoanOD "
                If intCatCode = 0 Then
                    lstr = lstr & " from Accounts a,Accountcodes am,AccountMaster m,loandetails e,LimitAccount l ," & _
                        FilterType & " s, Customer cu"
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    ' Each condition appended from here on ends with "and " because the next
                    ' fragment continues the same Where clause.
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " Where l." & Selopt & " = s.code and "
                    Else
                        lstr = lstr & " Where am." & Selopt & " = s.code and "
                    End If
                    If Constitution <> 0 Then
                        lstr = lstr & " cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' and "
                    End If
                    ' Unlike the advance query, the master table is limited to rows whose langid
                    ' is en-US in any letter case, or is null. The repeated acno equalities tie
                    ' Accounts, AccountCodes, AccountMaster, loandetails and LimitAccount to one
                    ' account.
                    lstr = lstr & " a.customernumber = cu.code and a.basetype = 5 and  " _
                    & GetIsNullForSQL() & "(a.status,0) <> 9 and a.BranchCode = " & mBranchCode & _
                    " and ( upper(s.langid) = upper('en-US') or s.langid is null) and a.acno = am.acno and a.acno = m.acno " _
                    & "and am.acno = m.acno and a.acno = e.acno and s.code in (" & strCode & ")" _
                    & " and am.acno =e.acno and m.acno = e.acno   and a.acno = l.acno " _
                    & " and am.acno = l.acno and m.acno =l.acno and e.acno = l.acno "
                    lstr = lstr & " and " & GetIsNullForSQL() & "(a.status, 0) <> 9 And a.Basetype = 5 "
                Else
                    lstr = lstr & " from Accounts a,Accountcodes am,AccountMaster m,loandetails e,LimitAccount l ," & _
                        FilterType & " s, Customer cu"
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " Where l." & Selopt & " = s.code and "
                    Else
                        lstr = lstr & " Where am." & Selopt & " = s.code and "
                    End If
                    If Constitution <> 0 Then
                        lstr = lstr & " cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.Langid) ='" & strConst.ToUpper.Trim & "' and "
                    End If
                    lstr = lstr & " a.customernumber = cu.code and a.basetype = 5 and  " _
                    & GetIsNullForSQL() & "(a.status,0) <> 9 and a.BranchCode = " & mBranchCode & _
                    " and a.acno = am.acno  and ( upper(s.langid) = upper('en-US') or s.langid is null)  and s.code in (" & strCode & ") " _
                    & " and a.acno = m.acno and am.acno = m.acno and a.acno = e.acno and am.acno =e.acno and m.acno = e.acno   and a.acno = l.acno " _
                    & " and am.acno = l.acno and m.acno =l.acno and e.acno = l.acno "
                    ' In the loan query the category is tested directly on the joined customer
                    ' row.
                    lstr = lstr & " and " & GetIsNullForSQL() & "(a.status, 0) <> 9 And a.Basetype = 5  and cu.category=" & intCatCode
                End If


                '-------------------------------------------------------------------------------
            Else
                ' In this mode the advance select and the loan select are joined with UNION ALL.
                ' Both halves must therefore keep the same seven columns in the same order with
                ' compatible types, and no ORDER BY is added.
                k = "Both"

                lstr = "select distinct b.Code,b.descr,0 as NoofAc,d.Amount as limitamt, " _
                & " (a.ClearBalance+a.Pendingclg) as Balance,a.acno,cu.name, " _
                & " case WHEN ((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & "))- " _
                & " ABS(a.ClearBalance+a.AccumulatedInt+a.pendingclg)) <0  and (a.ClearBalance+a.AccumulatedInt+a.pendingclg) < 0 " _
                & " THEN Abs(((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & ")) - " _
                & " Abs(a.ClearBalance+a.AccumulatedInt+a.pendingclg))) " _
                & " WHEN ((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & "))-ABS(a.ClearBalance+a.AccumulatedInt+a.pendingclg)) < 0 " _
                & " and (a.ClearBalance+a.AccumulatedInt+a.pendingclg) < 0 " _
                & " THEN Abs(((SELECT SUM(drawingpower) FROM limitAccount " _
                & " WHERE Acno=A.Acno  and b.code in (" & strCode & ")) -" _
                & "Abs(a.ClearBalance+a.AccumulatedInt+a.pendingclg))) end LoanOd "
                If intCatCode = 0 Then
                    lstr = lstr & " from  AccountMaster a," & FilterType & " b,AccountCodes c,LimitAccount d , Accounts ac, Customer cu "
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    lstr = lstr & " Where ac.acno = a.acno and ac.customernumber = cu.code and a.acno = c.acno and " & _
                        " d.acno=a.acno and " & GetIsNullForSQL() & "(d.status,0)<>9 "
                    If Constitution <> 0 Then
                        lstr = lstr & " and cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' "
                    End If
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " and b.code=d." & Selopt & ""
                    Else
                        lstr = lstr & " and c." & Selopt & " = b.Code"
                    End If
                    lstr = lstr & " and a.BranchCode=" & mBranchCode & "  and b.code in (" & strCode & ") "
                    lstr = lstr & " and " & GetIsNullForSQL() & "(ac.status, 0) <> 9 And ac.Basetype = 4 "
                Else
                    lstr = lstr & " from  AccountMaster a," & FilterType & " b,AccountCodes c,LimitAccount d , Accounts ac, Customer cu  "
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    lstr = lstr & " Where ac.acno = a.acno and ac.customernumber = cu.code and a.acno = c.acno  and  d.acno=a.acno and " & GetIsNullForSQL() & "(d.status,0)<>9  "
                    If Constitution <> 0 Then
                        lstr = lstr & " and cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' "
                    End If
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " and b.code=d." & Selopt & ""
                    Else
                        lstr = lstr & "and c." & Selopt & " = b.Code"
                    End If
                    ' With a category filter, the advance half also limits its accounts through a
                    ' subquery on Accounts and Customer.
                    lstr = lstr & " And a.BranchCode=" & mBranchCode & "  and b.code in (" & strCode & ")  and c.acno in " & _
                        "(select acno from Accounts where " & GetIsNullForSQL() _
                        & "(status,0)<>9 and Basetype=4 " _
                        & " and CustomerNumber in (select code from customer where category=" & intCatCode & ")) "

                End If

                ' The loan half of the union is built the same way as the ALB = 2 query. Result
                ' column names come from the first select.
                lstr = lstr & " union All select distinct s.Code,s.descr,0 as NoofAc,l.Amount as limitAmt, " _
               & " (m.ClearBalance+m.Pendingclg) as Balance,m.acno,a.name, " _
               & " ((e.RecPrinciple + e.RecInterest + e.RecCharges) - (e.DuePrinciple + e.DueInterest + e.DueCharges)) as LoanOD "
                If intCatCode = 0 Then
                    lstr = lstr & " from Accounts a,Accountcodes am,AccountMaster m,loandetails e,LimitAccount l ," & _
                        FilterType & " s, Customer cu"

                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " Where l." & Selopt & " = s.code and "
                    Else
                        lstr = lstr & " Where am." & Selopt & " = s.code and "
                    End If
                    If Constitution <> 0 Then
                        lstr = lstr & " cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' and "
                    End If
                    lstr = lstr & " a.customernumber = cu.code and a.basetype = 5 and  " _
                    & GetIsNullForSQL() & "(a.status,0) <> 9 and a.BranchCode = " & mBranchCode & _
                    " and ( upper(s.langid) = upper('en-US') or s.langid is null) and a.acno = am.acno and a.acno = m.acno " _
                    & "and am.acno = m.acno and a.acno = e.acno and s.code in (" & strCode & ")" _
                    & " and am.acno =e.acno and m.acno = e.acno   and a.acno = l.acno " _
                    & " and am.acno = l.acno and m.acno =l.acno and e.acno = l.acno "
                    lstr = lstr & " and " & GetIsNullForSQL() & "(a.status, 0) <> 9 And a.Basetype = 5 "
                Else
                    lstr = lstr & " from Accounts a,Accountcodes am,AccountMaster m,loandetails e,LimitAccount l ," & _
                        FilterType & " s , Customer cu"
                    If Constitution <> 0 Then
                        lstr = lstr & " , Constitution con "
                    End If
                    If Val(CStr(IntStatCode)) = 2 Then
                        lstr = lstr & " Where l." & Selopt & " = s.code and "
                    Else
                        lstr = lstr & " Where am." & Selopt & " = s.code and "
                    End If
                    If Constitution <> 0 Then
                        lstr = lstr & " cu.Constitution = " & Constitution & " and cu.Constitution = con.code and UPPER(con.langid) ='" & strConst.ToUpper.Trim & "' and "
                    End If

                    lstr = lstr & " a.customernumber = cu.code and a.basetype = 5 and  " _
                    & GetIsNullForSQL() & "(a.status,0) <> 9 and a.BranchCode = " & mBranchCode & _
                    " and a.acno = am.acno  and ( upper(s.langid) = upper('en-US') or s.langid is null)  and s.code in (" & strCode & ") " _
                    & " and a.acno = m.acno and am.acno = m.acno and a.acno = e.acno " _
                    & "and am.acno =e.acno and m.acno = e.acno   and a.acno = l.acno " _
                    & " and am.acno = l.acno and m.acno =l.acno and e.acno = l.acno "
                    lstr = lstr & " and " & GetIsNullForSQL() & "(a.status, 0) <> 9 And a.Basetype = 5  and cu.category=" & intCatCode
                End If

                '------end---------
            End If

            ' The query is logged only after it runs, so a statement that throws inside
            ' OpenDataTable is not logged by this call.
            rsTrn = OpenDataTable(lstr, "", True)
            AddToLog("GetPriorityWiseReport", lstr)
            ' With no rows the function exits without a return value, so the caller gets Nothing
            ' and must check blnData.
            If rsTrn.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If

            ' The category description is used only in the title. When no Category row has the
            ' code, the title shows "None".
            rsCategory = OpenDataTable(dbHelper.GetSelectQuery("Category") & " where Code=" & intCatCode, "", True)
            If rsCategory.Rows.Count > 0 Then
                strCatDescr = Trim(rsCategory.Rows(0)("Descr"))
            Else
                strCatDescr = "None"
            End If
            ' The same table variable is reused for the constitution lookup.
            rsCategory.Clear()
            Dim strConstName As String
            strConstName = ""
            ' A Constitution of 0, or a code with no Constitution row, is shown in the title as
            ' "All".
            If Constitution <> 0 Then
                rsCategory = OpenDataTable(dbHelper.GetSelectQuery("Constitution") & " where Code=" & Constitution, "", True)
                If rsCategory.Rows.Count > 0 Then
                    strConstName = Trim(rsCategory.Rows(0)("Descr"))
                Else
                    strConstName = "All"
                End If
            Else
                strConstName = "All"
            End If

            ' The query result becomes the data source of the report's first table, so that table
            ' must expect the columns selected above.
            clsReport.m_Report.Database.Tables(0).SetDataSource(rsTrn)
            ' Any error while setting the header and footer texts, such as an object name not
            ' found, is ignored, and the report is still returned with its data.
            Try

                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title repeats the chosen type, the Selopt column name, the category, the
                ' constitution and the working date formatted dd/MM/yyyy.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                "PriorityWise Register" + " Select Type : - " + k + " , Select Option : - " + Selopt + " , Catagory : - " + strCatDescr + ", Constitution : - " + strConstName + "  As On " + mWorkingDate.ToString("dd/MM/yyyy")

                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId

                ' The footer date is the working date, while the time is taken from the machine
                ' clock at print time.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blnData = True
            Return clsReport.m_Report
        Catch ex As Exception
            ' All other failures, including the ArgumentException for a bad code list, are
            ' rethrown through LANVOVEXError under this module's name.
            Throw LANVOVEXError(ex, "PriorityWiseReport", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated code list for an SQL IN clause, and returns an empty string for a
    ''' null or blank list. Each item is trimmed; a comma inside quotes splits the item, so such
    ''' codes are rejected. Example: " 1, 'it's' ,-2.5" becomes "1,'it''s',-2.5", while "1,,2" or
    ''' "A1" throws ArgumentException.
    ''' </summary>
    Private Function GetCodeListForSQL(ByVal strList As String) As String
        If strList Is Nothing OrElse strList.Trim = "" Then
            Return ""
        End If
        Dim items As New List(Of String)
        Dim dummy As Decimal
        For Each rawItem As String In strList.Split(","c)
            Dim item As String = rawItem.Trim
            If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                ' Unescaping before re-escaping stops an already-doubled quote from being doubled
                ' again, so 'O''K' and 'O'K' both become 'O''K'.
                Dim inner As String = item.Substring(1, item.Length - 2).Replace("''", "'")
                items.Add("'" & inner.Replace("'", "''") & "'")
            ElseIf Decimal.TryParse(item, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, dummy) Then
                items.Add(item)
            Else
                Throw New ArgumentException("Invalid code list.", "strCode")
            End If
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>
    ''' Wraps the text in single quotes and turns each carriage return into a '+Chr(13)+'
    ''' concatenation. For example, "A" &amp; vbCrLf &amp; "B" gives 'A'+Chr(13)+'B'.
    ''' </summary>
    Private Function getlinebreak(ByVal strString As String) As String
        Dim lstr As String
        lstr = "'" & Replace(strString, vbCr, "'+Chr(13)+'") & "'"
        ' Line feeds are removed after the CR replacement, so a CRLF pair leaves exactly one
        ' Chr(13) and a lone LF leaves none.
        lstr = Replace(lstr, vbLf, "")
        getlinebreak = lstr
        Exit Function
    End Function


End Class
