' Builds two Crystal Reports documents for branch transaction scrolls: an interest scroll and a
' cashier denomination scroll. Each method loads a numbered report template through
' clsCallReport.GetReport and builds a SQL string from branch, account, amount and date filters.
' It runs that string with OpenDataTable and records it with AddToLog. When rows come back, they
' are bound to the template's first table and the header and footer text objects are filled in. An
' empty result closes and disposes the template, sets blndata to False and returns Nothing; other
' errors are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class clsReport5
    Inherits clsCommon


#Region "GetIntReport"
    ''' <summary>
    ''' mintScrollRep picks the scroll: 31 reads credit-side rows (crdr up to 3) and 97 reads rows
    ''' with crdr from 4 to 6. Rows dated before the working date come from the table in mTableName,
    ''' and working-date rows come from dailytransactions. A range that covers both is joined with
    ''' Union All.
    ''' </summary>
    Function GetIntReport(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument


        Dim mSrcStr As String = ""
        Dim mstrRepTitle As String
        Dim mstrAmt As String
        Dim mstrAmtTitle As String
        Dim mStrDate As String
        Dim mstrAcno As String
        Dim mstrBranch As String
        Dim objReportSql As StringBuilder
        Dim mTableName As String
        Dim mTableSql As String
        Dim Cn As clsSqlServer
        Dim dtResult As New DataTable

        Dim creptSql As New clsCallReport

        objReportSql = New StringBuilder
        mTableSql = ""
        mstrRepTitle = ""
        mStrDate = ""
        mstrAmtTitle = ""

        Cn = New clsSqlServer

        Try
            ' The source table depends only on the start date. For example, a start date earlier
            ' than the working date selects monthlytransactions, while a start date equal to the
            ' working date selects dailytransactions.
            If CDate(mvarStDate) <> mWorkingDate Then
                mTableName = "monthlytransactions"
            Else
                mTableName = "dailytransactionS"
            End If

            ' A login branch other than head office is limited to its own branch and ignores the
            ' passed branch range. Head office uses the StlngBranchCode to EnlngBranchCode range.
            If mBranchCode <> HOBRANCHCODE Then
                mstrBranch = " and a.branchcode = " & mBranchCode
            Else
                mstrBranch = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
            End If

            ' The filter applies when either bound is positive, so a start of 0 and an end of 500
            ' gives "between 0 and 500". The account text is kept in mStrDate and later added to
            ' the title.
            If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                mstrAcno = " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                mStrDate = " A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo

            Else
                mstrAcno = ""
            End If

            If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                mstrAmt = " and a.amount between " & mcurStAmt & " and " & mcurEnAmt
                ' mstrRepTitle is still empty at this point, so mstrAmtTitle holds only the amount
                ' range text.
                mstrAmtTitle = mstrRepTitle & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
            Else
                mstrAmt = ""
            End If


            ' Template 261 is loaded before any SQL runs. If loading fails, the method returns
            ' Nothing and leaves blndata unchanged.
            If Not creptSql.GetReport(261, RptFileTypeEnum.Crystal, True) Then Return Nothing


            Select Case mintScrollRep

                Case 31
                    objReportSql.Length = 0
                    ' The date bounds are formatted by GetDateStringForSQL and quoted. Only the
                    ' six listed voucher types are kept.
                    mTableSql = " and a.crdr <=3 and a.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and a.vouchertype in (" & 22 & "," & 21 & "," & 1015 & "," & 1016 & "," & 1017 & "," & 1010 & ")"
                    ' The balance adds clear balance, pending clearing and accumulated interest
                    ' from accountmaster, with each null treated as 0. The operator and supervisor
                    ' codes are mapped to alphacodes by subqueries on users.
                    mSrcStr = " select a.branchcode as branchcode, a.acno as acno, a.depositnumber,b.name,a.trndate,(a.Currencyamount) as Amount,  " & _
                                "(" & GetIsNullForSQL() & "(c.clearbalance, 0) +  " & _
                                GetIsNullForSQL() & "(c.pendingclg, 0) +  " & _
                                GetIsNullForSQL() & "(c.accumulatedint, 0)" & _
                                ") as balance,  a.particulars,(select alphacode from users where code = a.operator) as opr,  " & _
                                "(select alphacode from users where code = a.supervisor) as spr,at.Code,at.AlphaCode,a.CurrencyCode "
                    ' The history part is added only when the start date is before the working
                    ' date. In the join, account types above 2 match on code alone, while types 2
                    ' and below must also match currency code, compared without regard to case.
                    If CDate(mvarStDate) < mWorkingDate Then
                        Dim objsql As StringBuilder = objReportSql
                        objsql.Append(mSrcStr.ToString & " from " & mTableName & " a, accounts b, accountmaster c,Accounttype at where a.acno = b.acno and ((a.actype=at.code and a.actype>2) or (a.actype=at.code and a.actype<=2 and  Upper(a.currencycode)=Upper(at.currencycode))) and at.code = b.Actype and  Upper(at.currencycode) = Upper(b.currencycode) and a.acno = c.acno " & mTableSql & mstrAcno & mstrAmt & mstrBranch)
                    End If
                    ' Union All is added only when a history part exists and a daily part will
                    ' follow. For example, a start before the working date with an end on the
                    ' working date gives the monthly select, then Union All, then the daily
                    ' select.
                    If (CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate) Then objReportSql.Append(" Union All ")

                    ' A start date equal to the working date reaches only this block, because the
                    ' history condition above is false. That prevents the daily table from being
                    ' read twice.
                    If CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate Then
                        Dim objsql As StringBuilder = objReportSql
                        objsql.Append(mSrcStr.ToString & " from dailytransactions a, accounts b, accountmaster c,AccountType at  where a.acno = b.acno  and ((a.actype=at.code and a.actype>2) or (a.actype=at.code and a.actype<=2 and Upper(a.currencycode)=Upper(at.currencycode)))and at.code = b.actype and  Upper(at.currencycode) = Upper(b.currencycode) and a.acno = c.acno " & mTableSql & mstrAcno & mstrAmt & mstrBranch)
                    End If

                    objReportSql.Append(" order by branchcode,acno")

                    mstrRepTitle = "Interest Paid Scroll "


                Case 97
                    objReportSql.Length = 0
                    mTableSql = " and a.crdr >=4 and a.crdr <=6 and a.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and a.vouchertype in (" & 21 & "," & 38 & "," & 34 & "," & 36 & "," & 1011 & "," & 1014 & "," & 1012 & "," & 1013 & "," & 1017 & "," & 1010 & ")"
                    ' The balance here is the closingbalance from balances on the latest trndate
                    ' on or before the transaction date, for the same account and branch. This
                    ' select uses a.amount, and accountmaster is not joined.
                    mSrcStr = " select a.branchcode, a.acno, a.depositnumber,b.name,a.trndate,a.amount,  " & _
                                "(select closingbalance from balances where acno = a.acno and branchcode = a.branchcode and " & _
                                " (select max(trndate) from balances where acno = a.acno and branchcode = a.branchcode and trndate <=a.trndate ) = trndate)" & _
                                " as balance,  a.particulars,(select alphacode from users where code = a.operator) as opr, " & _
                                "(select alphacode from users where code = a.supervisor) as spr,at.AlphaCode,a.currencyCode "
                    If CDate(mvarStDate) < mWorkingDate Then

                        Dim objsql As StringBuilder = objReportSql
                        objsql.Append(mSrcStr & " from " & mTableName & " a, accounts b,AccountType at  Where a.acno = b.acno and ((a.actype=at.code and a.actype>2) or (a.actype=at.code and a.actype<=2 and  Upper(a.currencycode)=Upper(at.currencycode)))and at.code = b.Actype and  Upper(at.currencycode) = Upper(b.currencycode) " & mTableSql & mstrAcno & mstrAmt & mstrBranch)
                    End If
                    If (CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate) Then objReportSql.Append(" Union All ")
                    If CDate(mvarStDate) = mWorkingDate Or CDate(mvarEnDate) = mWorkingDate Then
                        Dim objsql As StringBuilder = objReportSql
                        objsql.Append(mSrcStr & " from dailytransactions a, accounts b,AccountType at  Where a.acno = b.acno and ((a.actype=at.code and a.actype>2) or (a.actype=at.code and a.actype<=2 and  Upper(a.currencycode)=Upper(at.currencycode)))and at.code = b.Actype and  Upper(at.currencycode) = Upper(b.currencycode) " & mTableSql & mstrAcno & mstrAmt & mstrBranch)
                    End If

                    ' On Oracle the sort uses the column names alone, while other database types
                    ' qualify them with the "a." alias.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        objReportSql.Append(" order by branchcode,acno")
                    Else
                        objReportSql.Append(" order by a.branchcode,a.acno")
                    End If
                    mstrRepTitle = "Interest Earned Scroll "

            End Select

            ' The title combines the scroll name, both dates as dd/MM/yyyy, and any account and
            ' amount range text.
            mstrRepTitle = mstrRepTitle & " Date " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy") & mStrDate & mstrAmtTitle
            ' The log entry key includes the scroll number, for example "GetIntReport-31".
            dtResult = OpenDataTable(objReportSql.ToString, "", True)
            AddToLog("GetIntReport" & "-" & mintScrollRep, objReportSql.ToString)

            ' With no rows, the template loaded at the start is closed and disposed here, so
            ' nothing is left open for the caller.
            If dtResult.Rows.Count <= 0 Then
                blndata = False
                creptSql.m_Report.Close()
                creptSql.m_Report.Dispose()
                Return Nothing
            Else
                ' The whole result table is bound to the template's first database table.
                creptSql.m_Report.Database.Tables(0).SetDataSource(dtResult)


                ' The empty catch lets a template that lacks one of these named text objects still
                ' be returned. Any assignments after the failing one are skipped.
                Try
                    CType(creptSql.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(creptSql.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mstrRepTitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(creptSql.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id :" & Userid & "\" & TerminalId
                    CType(creptSql.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception
                End Try


                blndata = True
                ' On success the open ReportDocument is passed to the caller, who then owns it.
                GetIntReport = creptSql.m_Report


            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntReport", g_modName, True)
        End Try

    End Function
#End Region

#Region "Cash Denomination Scroll"
    ''' <summary>
    ''' Uses template 224. Cashier transactions are joined only to dailytransactions, so rows come
    ''' from that table alone, whatever the date range.
    ''' </summary>
    Public Function GetCashDenomScroll(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument

        Dim objCallReport As New clsCallReport
        Dim dtList As New DataTable
        Dim strSortOrder, strTable, strSQLstring, strRptTitle, strSelectCriteria, strRepCriteria, strSrcStr As String
        strSQLstring = ""
        strRepCriteria = ""

        Try
            strRptTitle = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")

            ' The branch rule matches the interest scroll: a non-head-office login sees only its
            ' own branch, and head office uses the passed range.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strRepCriteria &= " and ct.branchcode = " & lngLoginBranchCode
            Else
                strRepCriteria &= " and ct.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strRepCriteria &= " and ct.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strRptTitle &= " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            ' The filter is on ct.amount, and the title labels it as a maturity amount.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strRepCriteria &= " and ct.amount between " & curStrAmt & " and " & curEndAmt
                strRptTitle &= " Maturity Amount Between " & curStrAmt & " To " & curEndAmt
            End If

            ' The date range filter is always applied, unlike the optional account and amount
            ' filters.
            strRepCriteria &= " and ct.trndate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

            strRptTitle = "Cashier Denomination Scroll " & strRptTitle


            If Not objCallReport.GetReport(224, RptFileTypeEnum.Crystal, True) Then Return Nothing



            strSrcStr = " select dt.auto, ct.branchcode, ct.amount, ct.cashiernumber,  ct.acno, ct.depositnumber, ac.name, " & _
                        "ct.c1000,ct.c500, ct.c100,ct.c50,ct.c20,ct.c10,ct.c5,  " & _
                        "ct.c2 , ct.c1, ct.coins, dt.crdr,dt.currencyCode,ct.C10000,ct.C5000,ct.C1000,ct.C2000,ct.C200,ct.C25"


            strTable = " from cashiertransactions ct,  dailytransactions dt,  accounts ac "

            ' A cashier row is matched to its daily transaction by auto number, branch and date.
            ' It is kept only when its status is null, 0 or 5 and its authorised flag is null or
            ' 0. Voucher type 1038 and rows with type 30 or above are left out.
            strSQLstring = " where ct.auto = dt.cashierauto  and   ct.branchcode = dt.branchcode  and   ct.trndate = dt.trndate  " & _
                    "and   dt.acno = ac.acno  and   ( " & GetIsNullForSQL() & "(ct.status,0) = 0 or ct.status = 5)  and   " & _
                    GetIsNullForSQL() & "(ct.authorised,0) = 0  and dt.vouchertype <> " & 1038 & _
                    "  and   dt.type < 30 "

            strSortOrder = " order by ct.auto "

            ' The criteria string starts with " and", so it continues the fixed where clause
            ' before the sort order is appended.
            strSQLstring = strSrcStr & strTable & strSQLstring & strRepCriteria & strSortOrder


            dtList = OpenDataTable(strSQLstring, "", True)
            AddToLog("GetCashDenomScroll", strSQLstring)

            ' An empty result closes and disposes the loaded template and returns Nothing with
            ' blndata set to False.
            If dtList.Rows.Count <= 0 Then
                blndata = False
                objCallReport.m_Report.Close()
                objCallReport.m_Report.Dispose()
                Return Nothing

            Else
                objCallReport.m_Report.Database.Tables(0).SetDataSource(dtList)

                ' This template's user text object is named txtuser, not txtuserid. A missing
                ' object is ignored by the empty catch.
                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRptTitle & ", As On Date " & VarWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = Userid & "\" & TerminalId
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date :" & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception
                End Try

                ' blndata is set to True only when rows were bound and the report is returned.
                blndata = True
                GetCashDenomScroll = objCallReport.m_Report

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDenomScroll", g_modName, True)
        End Try

    End Function
#End Region

End Class
