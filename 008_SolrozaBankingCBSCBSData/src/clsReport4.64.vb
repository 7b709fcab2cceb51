' Builds two loan-related Crystal Reports ReportDocument objects by running SQL assembled from
' database-neutral helper fragments and binding the result to the report's first table. Both
' functions follow the same order: load a report template through clsCallReport, fill a DataTable,
' and stop with blnData False and Nothing when there are no rows. Otherwise they write the bank
' header, user/terminal and optional subtitle into PageHeaderArea1 before binding.
' GetBorroRepaymentSheet sums unpaid schedule instalments per account type, while
' GetTransactionList lists one day's transactions and, in borrower mode, expands each row into a
' pair. Failures are rethrown through LANVOVEXError tagged with the method name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums   ' <--Do not change or remove this line.
Imports System.Data.OracleClient    ' <--Do not change or remove this line.

Partial Public Class clsReport4
    Inherits clsCommon

    '---- GetBorroRepaymentSheet
    Public Function GetBorroRepaymentSheet(ByRef blnData As Boolean, ByVal mStDate As Date, ByVal mEndDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "", Optional ByVal mAdvance As Boolean = False, Optional ByVal mActypeStr As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String
        Dim dt As New DataTable
        Dim objRepFil As clsCallReport
        ' RepSno holds the template number passed to GetReport, chosen from mAdvance below.
        Dim RepSno As Integer

        objRepFil = New clsCallReport

        Try
            ' mAdvance switches both the template and the second grouping column: True groups by
            ' instalmentdate, False by the rate1 of the rate row with ratetype 2, so totals come
            ' out per date or per rate within each account type.
            If mAdvance = True Then
                RepSno = 10233
            Else
                RepSno = 10225
            End If

            ' When GetReport returns False no query runs, dt stays the empty table created above,
            ' and the row check below returns Nothing with blnData False.
            If objRepFil.GetReport(RepSno, EnumClass.RptFileTypeEnum.CrystalReports, True) = True Then

                ' Only digits, commas and whitespace survive, and a Nothing argument becomes empty
                ' first; for example "12, 15a;" becomes "12, 15". The result is spliced directly
                ' into the IN clause.
                mActypeStr = System.Text.RegularExpressions.Regex.Replace(If(mActypeStr, ""), "[^0-9,\s]", "")
                ' An empty list becomes NULL so the IN clause is still valid SQL; IN (NULL)
                ' matches no row, giving an empty table and a Nothing result.
                If mActypeStr.Trim() = "" Then mActypeStr = "NULL"

                ' NoofAutomaticRenewal defaults to 999 when null. Only schedule rows with no
                ' PaymentDate and an instalment date inside the inclusive BETWEEN range are
                ' summed, so InstAmt is the outstanding scheduled amount per group. The IIf column
                ' in the select list must equal the one in GROUP BY, which is why both use the
                ' same mAdvance test.
                strQuery = "Select " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,at.alphacode, " & _
                            IIf(mAdvance = False, "i.rate1", "instalmentdate") & _
                            " ,sum(lr.amount) as InstAmt " & _
                            " from Accounts A, Accounttype at, LoanDetails LD, LoanRepaymentsschedule LR,intratemaster i where A.Actype = at.Code and a.acno = LD. Acno and A.Acno = LR.Acno " & _
                            " and i.acno = a.acno and i.ratetype = 2 " & _
                            " and instalmentdate between  '" & GetDateStringForSQL(mStDate, False) & "'  and  '" & GetDateStringForSQL(mEndDate, False) & "' and at.code in ( " & mActypeStr & ")  and lr.PaymentDate is null " & _
                            " group by at.alphacode," & IIf(mAdvance = False, "i.rate1", "instalmentdate") & _
                            ",at.NoofAutomaticRenewal " & _
                            " Order by at.Alphacode "


                dt = OpenDataTable(strQuery, "", True)
                ' The query is logged only after OpenDataTable returns; a failing query goes
                ' straight to the Catch without a log entry.
                AddToLog("GetBorroRepaymentSheet", strQuery)

            End If

            ' Callers must check blnData: with no rows the loaded template is dropped and Nothing
            ' is returned rather than an empty report.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' These casts expect the first section of PageHeaderArea1 to hold TextObjects named
            ' txtBnkName and txtUseID; if one is missing the error surfaces through the outer
            ' Catch.
            CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' RepTitle is optional: any error while setting it is swallowed so templates without
            ' that object still render.
            Try
                CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            ' Binding comes after the header texts are set, and only the report's first table
            ' receives data.
            objRepFil.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRepFil.m_Report
        Catch ex As Exception
            ' The exception is wrapped with the method name and g_modName before being thrown to
            ' the caller.
            Throw LANVOVEXError(ex, "GetBorroRepaymentSheet", g_modName, True)
        End Try
    End Function
    '---- GetTransactionList
    Public Function GetTransactionList(ByRef blnData As Boolean, ByVal SelType As Integer, ByVal mFromActype As Short, ByVal mToActype As Short, ByVal mDtpFor As System.DateTime, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim drrow As DataRow
        Dim objRepFil As clsCallReport
        Dim i As Short

        objRepFil = New clsCallReport
        i = 0
        Try


            ' This template is requested with the DataReport file type and the fixed number 10231,
            ' unlike the Crystal Reports type used by the repayment sheet.
            If objRepFil.GetReport(10231, EnumClass.RptFileTypeEnum.DataReport, True) = True Then

                ' SelType 0 matches each transaction to its CFA record through AcNo and keeps
                ' account types whose borroweractype is not 0. Any other value matches through
                ' BorrowerAcNo, restricts to mbranchcode and trnauto > 0, and keeps isborrowertype
                ' = 1.
                If SelType = 0 Then
                    ' OldAcno is cut at its first hyphen, and appending '-' guarantees the search
                    ' finds one: "1234-5" gives position 5 and keeps 4 characters, "1234", while
                    ' "1234" with no hyphen also gives "1234". Oracle uses Instr with ||, other
                    ' databases charindex with +.
                    strQuery = " select " & GetSubStringForSQL() & "(acm.OldAcno,1," & _
                               IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "Instr(acm.OldAcno || '-','-')", "charindex('-',acm.OldAcno + '-')") & _
                               " - 1) as OldAcno ," & _
                               "" & GetIsNullForSQL() & "(t.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,d.auto,t.code,t.AlphaCode,t.AccountName,a.acno,a.Name, d.crdr,d.Amount,d.Particulars, " & _
                               " " & GetIsNullForSQL() & "(c.DrawalNo,0) as DrawalNo,d.ValueDate , d.TrnDate,  " & _
                               " " & GetIsNullForSQL() & "((select alphacode from users u where c.opr =u.code ),'') opr, " & _
                               " " & GetIsNullForSQL() & "((select alphacode from users u1 where c.spr=u1.code),'') sup, " & _
                               " " & GetIsNullForSQL() & "(a.Eefcacurr,0) as  Rate1  " & _
                               " from CFATransactions c," & IIf(mDtpFor = mworkingdate, "DailyTransactions ", " " & GetTrnMonthTableName(mDtpFor, True) & "  ") & " d,accounts a ,accounttype t,accountmapping acm where  " & _
                               " c.TDBatchNumber= d.tdbatchnumber and d.actype =t.code and a.Acno = d.AcNo and d.Acno = c.AcNo and " & _
                               " c.BranchCode = d.branchcode " & _
                               " and d.trndate = '" & GetDateStringForSQL(mDtpFor, False) & "' " & _
                               " and d.TrnDate = c.TrnDate " & _
                               " and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                               " and " & GetIsNullForSQL() & "(d.Status,0) = 0 " & _
                               " and t.borroweractype <> 0 and acm.Acno = a.acno order by d.auto "

                    ' In this mode the query result is used as is, one row per transaction ordered
                    ' by d.auto.
                    dt = OpenDataTable(strQuery, "", True)
                Else
                    ' The transaction table is DailyTransactions when the requested date equals
                    ' the working date, otherwise the month table named by GetTrnMonthTableName.
                    ' CFA rows with status 9 and detail rows with a non-zero status are excluded,
                    ' with nulls counted as 0.
                    strQuery = "select " & GetSubStringForSQL() & "(acm.OldAcno,1," & _
                      IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "Instr(acm.OldAcno || '-','-')", "charindex('-',acm.OldAcno + '-')") & _
                      " - 1) as OldAcno," & _
                      "" & GetIsNullForSQL() & "(t.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,d.auto,t.code,t.AlphaCode,t.AccountName,a.acno,a.Name, d.crdr,d.Amount,d.Particulars, " & _
                      " " & GetIsNullForSQL() & "(c.DrawalNo,0) as DrawalNo,d.ValueDate ,d.trndate, " & _
                      " " & GetIsNullForSQL() & "((select alphacode from users u where c.opr =u.code ),'') opr, " & _
                      " " & GetIsNullForSQL() & "((select alphacode from users u1 where c.spr=u1.code),'') sup, " & _
                      " " & GetIsNullForSQL() & "(a.Eefcacurr,0) as  Rate1  " & _
                      " from CFATransactions c," & IIf(mDtpFor = mworkingdate, "DailyTransactions ", " " & GetTrnMonthTableName(mDtpFor, True) & "  ") & " d,accounts a ,accounttype t,accountmapping acm where  " & _
                      " c.TDBatchNumber= d.tdbatchnumber and d.actype =t.code and a.Acno = d.AcNo and d.acno = c.BorrowerAcNo and  " & _
                      " c.BranchCode = d.branchcode And c.branchcode = " & mbranchcode & " And c.trnauto > 0   " & _
                      " and d.trndate = '" & GetDateStringForSQL(mDtpFor, False) & "' " & _
                      " and d.TrnDate = c.TrnDate " & _
                      " and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                      " and " & GetIsNullForSQL() & "(d.Status,0) = 0 " & _
                      " and t.isborrowertype = 1 and acm.Acno = a.acno order by d.auto "

                    ' Borrower-mode rows are read into dt1 and reshaped into dt below; if none
                    ' come back, dt stays empty.
                    dt1 = OpenDataTable(strQuery, "", True)

                    If dt1.Rows.Count > 0 Then
                        ' Copy then Clear gives dt the same columns as dt1 but no rows, so the
                        ' column names assigned below exist.
                        dt = dt1.Copy()
                        dt.Rows.Clear()
                        For Each row As DataRow In dt1.Rows
                            ' Each source row becomes two rows with the same Auto and Amount: the
                            ' first (i = 0) keeps ACNO and Particulars, and the second carries
                            ' ACNO 0 and empty Particulars. For example, three transactions yield
                            ' six rows, with each adjacent pair sharing one d.auto value.
                            For i = 0 To 1
                                drrow = dt.NewRow
                                ' Every field swaps DBNull for 0 or an empty string according to
                                ' its kind, so the report receives no nulls; Option Strict Off
                                ' lets the Object from IIf be assigned without casts.
                                drrow("Auto") = IIf(IsDBNull(row("Auto")), 0, row("Auto"))
                                drrow("ACNO") = IIf(i = 0, IIf(IsDBNull(row("ACNO")), 0, row("ACNO")), 0)
                                drrow("Code") = IIf(IsDBNull(row("code")), "", row("Code"))
                                drrow("Alphacode") = IIf(IsDBNull(row("Alphacode")), "", row("Alphacode"))
                                drrow("AccountName") = IIf(IsDBNull(row("AccountName")), "", row("AccountName"))
                                drrow("Name") = IIf(IsDBNull(row("Name")), "", row("Name"))
                                drrow("CRDR") = IIf(IsDBNull(row("CRDR")), "", row("CRDR"))
                                drrow("Amount") = IIf(IsDBNull(row("Amount")), 0, row("Amount"))
                                drrow("Particulars") = IIf(i = 0, IIf(IsDBNull(row("Particulars")), "", row("Particulars")), "")
                                drrow("DrawalNo") = IIf(IsDBNull(row("DrawalNo")), 0, row("DrawalNo"))
                                drrow("ValueDate") = IIf(IsDBNull(row("ValueDate")), "", row("ValueDate"))
                                drrow("trndate") = IIf(IsDBNull(row("trndate")), "", row("trndate"))
                                drrow("Rate1") = IIf(IsDBNull(row("Rate1")), 0, row("Rate1"))
                                drrow("OldAcno") = IIf(IsDBNull(row("OldAcno")), 0, row("OldAcno"))
                                drrow("opr") = IIf(IsDBNull(row("opr")), "", row("opr"))
                                drrow("sup") = IIf(IsDBNull(row("sup")), "", row("sup"))
                                drrow("NoofAutomaticRenewal") = IIf(IsDBNull(row("NoofAutomaticRenewal")), 0, row("NoofAutomaticRenewal"))
                                ' NoofAutomaticRenewal is copied into every paired row.
                                dt.Rows.Add(drrow)
                            Next

                        Next


                    End If

                End If
                ' This call sits inside the GetReport check, so nothing is logged when the
                ' template fails to load; for SelType 0 it logs the single query, otherwise the
                ' borrower query.
                AddToLog("GetTransactionList", strQuery)

            End If

            ' This is reached with an empty dt both when no rows matched and when GetReport
            ' failed.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The header texts and binding repeat the repayment sheet's steps and need the same
            ' named text objects in this template.
            CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            Try
                CType(objRepFil.m_Report.ReportDefinition.Areas(CStr("PageHeaderArea1")).Sections(CInt(0)).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try
            objRepFil.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRepFil.m_Report
        Catch ex As Exception
            ' The exception is wrapped with this method's name and g_modName before being thrown
            ' to the caller.
            Throw LANVOVEXError(ex, "GetTransactionList", g_modName, True)
        End Try
    End Function


End Class
