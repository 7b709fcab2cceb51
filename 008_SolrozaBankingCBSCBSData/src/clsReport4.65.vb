' Builds a loan balance register as a Crystal report for one branch, for accounts whose customer
' empid and account type fall in the given ranges. The transaction table to read is picked from
' the date range and the working date. A SQL statement is then assembled in one of three shapes:
' one for Oracle, one for program ids 79413 and 79621, and one for all other cases. Each shape
' yields per-account credit and debit totals and an opening balance. The rows are bound to the
' report's first table and the header texts are filled. blnData tells the caller whether any rows
' were found.
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Q_8_CR_Report
Imports System.Net.Sockets
Imports System.Drawing.Printing

Partial Public Class clsReport4
    Inherits clsCommon

    '---------------------------------------------------------------------------------
    'FunctionName   : GetLoanBalanceRegister()
    'Purpose        : Used to get loan balance 
    'Date           : 28-May-2008    
    'Changes        : Isnull function used because control will go another database function 
    '                 if oracle database so to remove unwanted error message 
    '---------------------------------------------------------------------------------

    Public Function GetLoanBalanceRegister(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double,
                                          ByVal pTAcno As Double, ByVal mvarStDate As Date,
                                          ByVal mvarEnDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String _
                                          , ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "",
                                          Optional ByVal iProgId As Long = 0, Optional ByVal iForInterest As Int16 = 0) As ReportDocument

        Dim mTableName As String
        Dim mSqlStr As String
        Dim objReport As New clsCallReport
        Dim iDt As New DataTable
        Dim dview As DataView
        ' Stays empty except in the 79413/79621 branch, where it holds the opening balance column
        ' that is spliced into the select list.
        Dim strADField As String = ""
        Try
            ' If GetReport returns False, no query runs and iDt stays the empty table created
            ' above, so the row check below returns Nothing with blnData set to False.
            If objReport.GetReport(clsCallReport.REPORT_ID.rptLoanBalanceRegister_10236, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                ' The table is chosen only from the three dates. With working date 10-Mar, a range
                ' of 10-Mar to 10-Mar reads DailyTransactions.
                If mvarStDate = mworkingdate And mvarEnDate = mworkingdate Then
                    mTableName = "DailyTransactions"
                ElseIf Month(mvarStDate) = Month(mvarEnDate) And Year(mvarStDate) = Year(mvarEnDate) And mvarStDate <> mworkingdate And mvarEnDate <> mworkingdate Then 'check month of two dates
                    ' The table name comes from the start date alone, which works because this
                    ' branch already requires both dates to share a month.
                    mTableName = GetTrnMonthTableName(mvarStDate, True)
                Else
                    ' Covers ranges that span months or touch the working date, such as 20-Feb to
                    ' 5-Mar.
                    mTableName = "monthlytrnview"
                End If

                ' On Oracle, the left join gives one row per account, summing its transactions
                ' at the account's branch. An account with no transactions in range still gets
                ' one row, with null Credit and Debit.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The opening balance is the Balances row at the earliest TrnDate on or after
                    ' the start date. With no such row it falls back to the account master's clear
                    ' balance.
                    mSqlStr = "select c.empid,a.acno,a.name,a.customernumber,at.code,at.Alphacode,at.AccountName," & _
                              " t.credit, t.debit, NVL((Select bl.OpeningBalance From Balances bl where bl.BranchCode = " & _
                              mbranchcode & " And bl.Acno = a.acno and bl.trndate = (Select Min(TrnDate) From balances b2 where b2.acno = a.acno " & _
                              " and b2.trndate >= '" & GetDateStringForSQL(mvarStDate, False) & "'))  ,(am.clearbalance)) as OpBAL  " & _
                              "  from  accounts a " & _
                              " inner join accounttype at on a.actype = at.code " & _
                              " inner join accountmaster am on  am.acno = a.acno and a.branchcode = am.branchcode " & _
                              " inner join customer c on a.customernumber = c.code " & _
                              " Left Outer join (Select BranchCode, Acno, sum(case when crdr <=3 then amount else 0 end) as Credit," & _
                              " sum(case  when crdr > 3 then amount else 0 end) as Debit From " & mTableName & _
                              " where Authorised = 1 and NVL(status,0)  = 0 and type < 26 and trndate between " & _
                              "'" & GetDateStringForSQL(mvarStDate, False) & "'" & " and '" & GetDateStringForSQL(mvarEnDate, False) & "'" & _
                              " And Actype between " & pFAcType & " and " & pTAcType & " Group By BranchCode, Acno) t on t.acno = a.acno and t.branchcode = a.branchcode " & _
                              " where a.basetype = 5 and at.borroweractype <> 0  and NVL(a.Status,0) <> 9 and a.branchcode = " & _
                              mbranchcode & " and c.empid between " & pFAcno & " and " & pTAcno & _
                              " and at.code between " & pFAcType & " and  " & pTAcType
                ElseIf iProgId = 79413 Or iProgId = 79621 Then
                    ' With iForInterest = 1, the opening balance is DueSilentInterest minus
                    ' RecSilentInterest from OverDueHistory at the earliest TrnDate on or after
                    ' the start date. If there is no such row, the value is 0 instead of the clear
                    ' balance.
                    If iForInterest = 1 Then
                        strADField = " " & GetIsNullForSQL() & "((select Sum(IsNull(O.DueSilentInterest,0) -  IsNull(O.RecSilentInterest,0)) As OpBAL" & _
                                     " From OverDueHistory O Where O.AcNo = A.AcNo And O.TrnDate = (Select Min(O2.TrnDate) From OverDueHistory O2 Where O2.AcNo = O.AcNo And O2.TrnDate >= '" & GetDateStringForSQL(mvarStDate, False) & "')),0) as OpBAL "
                    Else
                        ' The opening balance is the Balances row with the earliest TrnDate on or
                        ' after the start date, found by Order By TrnDate with Top 1. If there is
                        ' none, am.clearbalance is used.
                        strADField = " " & GetIsNullForSQL() & "((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & _
                                    mbranchcode & " And bl.Acno = a.acno and bl.trndate >=  '" & GetDateStringForSQL(mvarStDate, False) & _
                                    "' Order By TrnDate),(am.clearbalance)) as OpBAL  "
                    End If
                    ' Unlike the other shapes, this one keeps accounts with status 9 whose
                    ' closingDate is on or after the start date, does not test borroweractype, and
                    ' orders rows by empid. Credit and debit both use type = 26 when iForInterest
                    ' is 1 and type < 26 otherwise.
                    mSqlStr = "select c.empid,a.acno,a.name,a.customernumber,at.code,at.Alphacode,at.AccountName, " & _
                                GetIsNullForSQL() & "((select sum(amount) from " & _
                                mTableName & " where acno = a.acno and branchcode = " & mbranchcode & _
                                " and authorised = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and crdr <=3 and " & IIf(iForInterest = 1, "type = 26", "type < 26") & _
                                "  and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ),0) as Credit, " & _
                                " " & GetIsNullForSQL() & "((select sum(amount) from " & mTableName & _
                                " where acno = a.acno and branchcode = " & mbranchcode & " and authorised = 1 and " & _
                                GetIsNullForSQL() & "(status,0) = 0 and crdr > 3 and " & IIf(iForInterest = 1, "type = 26", "type < 26") & _
                                " and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ),0) as Debit,  " & _
                                " " & strADField & _
                                " ,a.branchcode from " & _
                                "  accounts a " & _
                                " inner join accounttype at on a.actype = at.code " & _
                                " inner join accountmaster am on am.acno = a.acno and a.branchcode = am.branchcode " & _
                                " inner join customer c on a.customernumber = c.code " & _
                                " where a.basetype = 5" & _
                                " and (" & GetIsNullForSQL() & "(a.Status,0) <> 9 or (" & GetIsNullForSQL() & "(a.Status,0) = 9 and a.closingDate >= '" & GetDateStringForSQL(mvarStDate, False) & "')) and a.branchcode = " & mbranchcode & _
                                " " & " and c.empid between " & pFAcno & " and " & pTAcno & _
                                " and at.code between " & pFAcType & " and  " & pTAcType & " " & _
                                  " Order By C.empid "
                Else
                    ' Each account gets two correlated subqueries, one for crdr <= 3 (Credit) and
                    ' one for crdr > 3 (Debit). Both count only authorised rows with status 0 or
                    ' null in the date range, and an empty sum becomes 0.
                    mSqlStr = "select c.empid,a.acno,a.name,a.customernumber,at.code,at.Alphacode,at.AccountName, " & GetIsNullForSQL() & _
                            "((select sum(amount) from " & mTableName & " where acno = a.acno and branchcode = " & mbranchcode & _
                            " and authorised = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and crdr <=3 and type < 26 and trndate between '" & _
                            GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & _
                            "' ),0) as Credit,  " & GetIsNullForSQL() & "((select sum(amount) from " & mTableName & _
                            " where acno = a.acno and branchcode = " & mbranchcode & " and authorised = 1 and " & _
                            GetIsNullForSQL() & "(status,0) = 0 and crdr > 3 and type < 26 and trndate between '" & GetDateStringForSQL(mvarStDate, False) & _
                            "' and '" & GetDateStringForSQL(mvarEnDate, False) & _
                            "' ),0) as Debit ,  " & _
                             " " & GetIsNullForSQL() & "((Select Top 1 bl.OpeningBalance From Balances bl " & _
                             "   where bl.BranchCode = " & mbranchcode & _
                             " And bl.Acno = a.acno" & _
                             " and bl.trndate >=  '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                            " Order By TrnDate),(am.clearbalance)) as OpBAL   ,a.branchcode from  " & _
                            " accounts a " & _
                             " inner join accounttype at on a.actype = at.code " & _
                             " inner join accountmaster am on am.acno = a.acno and a.branchcode = am.branchcode " & _
                             " inner join customer c on a.customernumber = c.code " & _
                             " where a.basetype = 5 and at.borroweractype <> 0  and " & GetIsNullForSQL() & "(a.Status,0) <> 9 and a.branchcode = " & mbranchcode & "" & _
                             " " & " and c.empid between " & pFAcno & " and " & pTAcno & _
                             " and at.code between " & pFAcType & " and  " & pTAcType & " "
                End If
                ' The zero-activity filter is applied only for these two program ids. Other shapes
                ' return every matching account, even one whose totals are all zero.
                If iProgId = 79413 Or iProgId = 79621 Then
                    iDt = OpenDataTable(mSqlStr, "", True)
                    dview = iDt.DefaultView
                    ' A row is dropped only when Credit, Debit and OpBal are all zero. For
                    ' example, 0/0/0 is removed, while 0/0/500 is kept.
                    dview.RowFilter = "(Credit<>0 or Debit <> 0 or OpBal <> 0) "
                    ' ToTable copies just the rows that pass the filter into a new table, which
                    ' then replaces iDt before binding.
                    iDt = dview.ToTable
                    iDt.AcceptChanges()
                Else
                    iDt = OpenDataTable(mSqlStr, "", True)
                End If
                ' The SQL is logged only after the query has returned, so a statement that fails
                ' is not logged here.
                AddToLog("GetLoanBalanceRegister", mSqlStr)
            End If
            ' Covers both a query with no rows and the case where the report definition could not
            ' be loaded.
            If iDt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The header objects are looked up by name in PageHeaderArea1, section 0. A missing
            ' bank name or user object throws and reaches the outer handler.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            ' Shows the user id and terminal id joined by " / ", for example "admin / 3".
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' The title object is optional, so a report layout without RepTitle still renders and
            ' the failed lookup is ignored.
            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try

            ' The report reads from its first table only, so the columns in iDt must match the
            ' fields that table expects.
            objReport.m_Report.Database.Tables(0).SetDataSource(iDt)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with this method's name and the
            ' module name.
            Throw LANVOVEXError(ex, "GetLoanBalanceRegister", g_modName, True)
        End Try
    End Function

End Class
