' Builds three Crystal Reports documents: a government head transaction report, a cash receipt and
' payment register, and a customer list filtered by customer number range. Each method builds its
' SQL by string concatenation, runs it through OpenDataTable and logs it with AddToLog. It then
' loads a report template through clsCallReport.GetReport using a numeric id, binds the result to
' the template's first database table, fills named header and footer text objects, and returns
' objReport.m_Report. A method returns Nothing when the template cannot be loaded or the query
' finds no rows; the ByRef flag is set True on the success path. Unexpected exceptions are
' rethrown through LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Data.OleDb


Partial Public Class clsReport5
    Inherits clsCommon


    'Code shifted from clsReport on 10/11/2010
    Function getGovtReport(ByRef blndata As Boolean, ByVal mVarRepDate As Date, ByVal mintSumType As Short, ByVal mintMainHead As Short, ByVal mintSubHead As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument

        Dim rsreport As New DataTable
        Dim rsHead As New DataTable
        Dim rsSubHead As New DataTable
        Dim mstrGLAccNo As String
        Dim mstrReportDate As String
        Dim mstrSelect As String = ""
        Dim mstrWhere As String = ""
        Dim mstrFields As String
        Dim mstrTable As String
        Dim mstrRepHead As String
        Dim mStrBankName As String
        Dim objReport As New clsCallReport
        ''
        Try

            ' This default title is replaced, not extended, when the main head is found on the
            ' next lookup, so it only shows when the main head code matches no row.
            mstrRepHead = "Government Report "

            ' The numeric head code is concatenated straight into the where clause of the base
            ' select returned by dbHelper.
            rsHead = OpenDataTable(dbHelper.GetSelectQuery("Governmenthead") & " where code =" & mintMainHead, "", True)

            If rsHead.Rows.Count > 0 Then
                mstrRepHead = " Main Head : " & rsHead.Rows(0)("Discription")

            End If

            ' The sub head is matched on both its own code and its parent head code, so a sub head
            ' code that does not belong to the main head finds no row and the title then carries
            ' no sub head part.
            rsSubHead = OpenDataTable(dbHelper.GetSelectQuery("governmentsubhead") & " where code =" & mintSubHead & " and headcode = " & mintMainHead, "", True)

            If rsSubHead.Rows.Count > 0 Then
                mstrRepHead = mstrRepHead & " Sub Head : " & rsSubHead.Rows(0)("Descr")

            End If

            ' With a main head found, the title reads " Main Head : <desc> Sub Head : <descr> For
            ' Date : <dd-MMM-yyyy>", with the sub head part dropped when no sub head matched.
            mstrRepHead = mstrRepHead & " For Date : " & mVarRepDate.ToString("dd-MMM-yyyy")

            ' Only the current working date reads dailytransactions; any other date reads
            ' monthlytransactions. The same comparison later decides whether clearing transactions
            ' are added.
            If mVarRepDate = mWorkingDate Then
                mstrTable = " dailytransactions "
            Else
                mstrTable = " monthlytransactions "
            End If

            ' Sum type 1 keeps rows with crdr 1 to 3, type 2 keeps crdr 4 and above, and any other
            ' value keeps both. Each fragment starts with "and" because mstrWhere is appended
            ' after the last condition of the main where clause.
            If mintSumType = 1 Then
                mstrWhere = mstrWhere & "and e.crdr<4 "
            ElseIf mintSumType = 2 Then
                mstrWhere = mstrWhere & "and e.crdr>3 "

            End If

            ' The head office branch code leaves the report across all branches; any other branch
            ' restricts rows to that branch.
            If mBranchCode <> HOBRANCHCODE Then
                mstrWhere = mstrWhere & " and e.branchcode = " & mBranchCode
            End If

            mstrWhere = mstrWhere & " and c.code = " & mintMainHead

            ' A sub head of 0 means every sub head under the chosen main head.
            If mintSubHead <> 0 Then
                mstrWhere = mstrWhere & "  and b.code = " & mintSubHead
            End If
            ' Template 246 is loaded before the query runs; on failure the method returns Nothing
            ' and leaves blndata unchanged.
            If Not objReport.GetReport(246, RptFileTypeEnum.ENGLISHREPORT, True) Then
                getGovtReport = Nothing : Exit Function
            End If

            ' The same field list is used for both halves of the union below, so the column sets
            ' match.
            mstrFields = " select e.vouchernumber,e.branchcode,b.GLacno,d.PartyName as Partyname,e.Particulars,  e.Amount,e.CrDr,t.name as type, b.code as SubCode,c.code as HeadCode, b.descr as SubHead, " & _
                         " c.discription as Head, d.RefNo,d.refdescr,u1.alphacode as opr,u2.alphacode as spr,e.scrollid,e.TrnDate,e.CurrencyCode,D.PANNo"

            ' Sub head links to head by HeadCode, and the sub head's GL account links to both
            ' trnGovernment and the transaction row, paired by Auto and branch. Only authorised
            ' rows with status null or 0, type below 26 and the report date are taken, plus the
            ' mstrWhere filters.
            mstrSelect = mstrFields & " from  governmentsubhead b,Governmenthead c,trnGovernment d, " & mstrTable & " e, " & _
            " users u1, users u2, transactiontype t " & _
            " Where b.HeadCode = c.Code And b.GLAcNo = d.acno And b.GLAcNo = e.acno And d.Auto = e.Auto " & _
            " and d.branchcode=e.branchcode " & _
            " and u1.code = e.operator and u2.code = e.supervisor " & _
            " and e.type = t.code and " & GetIsNullForSQL() & "(e.status,0)=0 and e.authorised=1 and e.type<26 " & _
            " and e.trndate = '" & GetDateStringForSQL(mVarRepDate, False) & "' " & mstrWhere

            ' On the working date, clearingtransactions rows are added with UNION ALL under
            ' identical joins and filters, so duplicates across the two tables are kept.
            If mVarRepDate = mWorkingDate Then
                mstrSelect = mstrSelect & " Union All "
                mstrSelect = mstrSelect & mstrFields & " from  governmentsubhead b,Governmenthead c,trnGovernment d,  clearingtransactions e, " & _
                " users u1, users u2, transactiontype t " & _
                " Where b.HeadCode = c.Code And b.GLAcNo = d.acno And b.GLAcNo = e.acno And d.Auto = e.Auto " & _
                " and d.branchcode=e.branchcode " & _
                " and u1.code = e.operator and u2.code = e.supervisor " & _
                " and e.type = t.code and " & GetIsNullForSQL() & "(e.status,0)=0 and e.authorised=1 and e.type<26 " & _
                " and e.trndate ='" & GetDateStringForSQL(mVarRepDate, False) & "' " & mstrWhere
            End If

            ' AddToLog runs after the query, so a query that throws is rethrown by the Catch
            ' without being logged here.
            rsreport = OpenDataTable(mstrSelect, "", True)
            AddToLog("getGovtReport", mstrSelect)
            '' No record check
            If rsreport.Rows.Count <= 0 Then getGovtReport = Nothing : Exit Function

            objReport.m_Report.Database.Tables(0).SetDataSource(rsreport)
            ' Group header and footer area 2 are explicitly unsuppressed so those group sections
            ' print.
            objReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
            objReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False

            ' The CType casts throw if the named object is missing or not a TextObject, and that
            ' exception goes to the outer Catch.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrRepHead

            ' The footer pairs the working date with the machine's current clock time, so the two
            ' can come from different days.
            CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                            "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                           "UserID : " & Userid & " / " & TerminalId

            ' blndata becomes True only here, after data is bound and headings are set.
            blndata = True

            getGovtReport = objReport.m_Report

            Exit Function

        Catch ex As Exception

            ' All failures are rethrown through LANVOVEXError with the method and module name
            ' attached.
            Throw LANVOVEXError(ex, "getGovtReport", g_modName, True)

        End Try

    End Function
    '' Code shifted from clsReport module on 10/11/2010
    Function getCashRecPayReport(ByRef blndata As Boolean, ByVal pFromCurrency As String, ByVal Cashdate As Date, ByVal intCashOpt As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal showsecondDate As Boolean = False, Optional ByVal groupByAcType As Short = 0) As ReportDocument
        Dim rsReport As New DataTable
        Dim mstrGLAcnoField As String = ""
        Dim rsGLCd As New DataTable
        Dim mstrGLType As String
        Dim mCashOpBal As Double
        Dim mstrCurrencyCode As String
        Dim objReport As New clsCallReport
        Dim mstrTableName As String
        Dim mstrCashOPRSSQL As String
        Dim mstrLocTrnTable As String
        Dim mstrAccTrnTable As String
        Dim mstrSelect As String
        Dim rsCashOpCr As DataTable
        Dim rsCashOpDr As DataTable
        Try
            Dim rsBalance As DataTable


            ' The option only picks the order by columns. All three start with RPInd, so receipts
            ' (1) sort before payments (2), then by account type, currency and account (1),
            ' currency and Auto (2), or batch and account (3).
            If Val(intCashOpt) = 1 Then
                mstrGLAcnoField = "RPInd,at.AlphaCode,a.CurrencyCode,a.Acno"
            ElseIf Val(intCashOpt) = 2 Then
                mstrGLAcnoField = "RPInd,a.CurrencyCode,a.Auto"
            ElseIf Val(intCashOpt) = 3 Then
                mstrGLAcnoField = "RPInd,a.TDBatchNumber,a.AcNo"
            End If
            ' Any date other than the working date reads the table named by GetTrnMonthTableName
            ' for that date.
            If Cashdate = mWorkingDate Then
                mstrAccTrnTable = "DailyTransactions"
            Else
                mstrAccTrnTable = GetTrnMonthTableName(Cashdate, True)
            End If
            ' The currency code becomes a quoted SQL literal with embedded single quotes doubled,
            ' so AB'C becomes 'AB''C'.
            mstrCurrencyCode = "'" & Replace(pFromCurrency, "'", "''") & "'"
            ' Both branches run the same query; Oracle uses rownum<2 and NVL, and the other
            ' dialect uses TOP 1, IsNull and alias=expression syntax.
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Acno1 and Name1 always hold the row's own account. Acno and Name switch to the
                ' other leg of the same TDBatchNumber for fund transfer rows and for
                ' system-generated rows posted to the currency's NostroGLAcNo; that leg has crdr 3
                ' when this row has crdr 1, otherwise 6. RecAmt is CurrencyAmount, and RPInd is 1
                ' for crdr 1 and 2 for crdr 4. Approval user and cross-currency data come from
                ' left joins, so rows without them still appear.
                mstrSelect = "select a.Auto as TrnNo,a.Acno as Acno1,b.Name as Name1," & _
                    " (case when a.fundstrf=1 then (select dr.acno from " & mstrAccTrnTable & " dr where rownum<2 and dr.TDBatchNumber = a.TDBatchNumber And dr.transactioncode = " & mBranchCode & _
                    " and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "' and dr.authorised=1 and NVL(dr.status,0)=0 and dr.crdr = (case when a.crdr=1 then 3 else 6 end))" & _
                    " else " & _
                    " (case when a.SystemGenerated=1 and a.acno in (select NostroGLAcNo from Currency where code=a.currencycode) then  " & _
                    " (select dr.AcNo from " & mstrAccTrnTable & " dr,accounts a1 where rownum<2 and dr.Acno = a1.Acno and dr.authorised=1 and NVL(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = (case when a.crdr=1 then 3 else 6 end))" & _
                    " else" & _
                    " a.acno end ) end) as Acno ,  " & _
                    " (case when a.fundstrf=1 then (select a1.name from " & mstrAccTrnTable & "  dr,accounts a1 where rownum<2 and dr.Acno = a1.Acno and dr.authorised=1 and NVL(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else  " & _
                    " (case when a.SystemGenerated=1 and a.acno in (select NostroGLAcNo from Currency where code=a.currencycode) then  " & _
                    " (select a1.Name from " & mstrAccTrnTable & " dr,accounts a1 where rownum<2 and dr.Acno = a1.Acno and dr.authorised=1 and NVL(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else" & _
                    " b.name end ) end) as Name, " & _
                    " (case when a.crdr=1 then NVL(a.CurrencyAmount,0) when a.crdr=4 then NVL(a.CurrencyAmount,0) end) RecAmt, " & _
                    " (case when a.crdr=1 then 1 else 2 end) RPInd,a.currencyCode,u1.alphacode as opr,u2.alphacode as spr,a.BranchCode,at.AlphaCode,a.TDBatchNumber,a.scrollid,u3.alphacode as ApprovedBy ,trnc.Amount,trnc.AcNoCurrencyCode  " & _
                    " from " & mstrAccTrnTable & " a left outer join trnapproval on trnapproval.DailyAuto=a.auto and trnapproval.Branchcode=a.branchcode and trnapproval.TrnDate=a.TrnDate " & _
                    " left outer join trncrosscurrency trnc on a.TDBatchNumber =trnc.TDBatchNumber  and a.TrnDate =trnc.TrnDate" & _
                    " left outer join Users u3 on u3.code=trnapproval.ApprovedOpr,Accounts b,users u1, users u2,AccountType at  " & _
                    " where a.Type is Not Null and a.Type < 26 and at.Code = b.Actype and at.CurrencyCode = b.CurrencyCode and  a.acno=b.acno and a.actype=b.actype and a.crdr in (1,4) and a.trndate='" & GetDateStringForSQL(Cashdate, False) & _
                    "'  " & _
                    " and a.authorised=1 and u1.code = a.operator and u2.code = a.supervisor and NVL(a.status,0)=0 and a.CurrencyCode =  " & mstrCurrencyCode & _
                    " and a.vouchertype <> 1038" & " and a.branchcode=" & mBranchCode & _
                    " order by " & mstrGLAcnoField
            Else

                ' Same logic as the Oracle query: one row per authorised, status-0 crdr 1 or 4
                ' transaction of the currency and branch on the date, excluding voucher type 1038.
                mstrSelect = "select a.Auto as TrnNo,a.Acno as Acno1,b.Name as Name1," & _
                    " case when a.fundstrf=1 then (select top 1 dr.acno from " & mstrAccTrnTable & " dr where dr.TDBatchNumber = a.TDBatchNumber And dr.transactioncode = " & mBranchCode & _
                    " and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "' and dr.authorised=1 and IsNull(dr.status,0)=0 and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else " & _
                    " (case when a.SystemGenerated=1 and a.acno in (select NostroGLAcNo from Currency where code=a.currencycode) then  " & _
                    " (select top 1 dr.AcNo from " & mstrAccTrnTable & " dr,accounts a1 where dr.Acno = a1.Acno and dr.authorised=1 and IsNull(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else" & _
                    " a.acno end ) end as Acno ,  " & _
                    " case when a.fundstrf=1 then (select top 1 a1.name from " & mstrAccTrnTable & " dr,accounts a1 where dr.Acno = a1.Acno and dr.authorised=1 and IsNull(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else  " & _
                    " (case when a.SystemGenerated=1 and a.acno in (select NostroGLAcNo from Currency where code=a.currencycode) then  " & _
                    " (select top 1 a1.Name from " & mstrAccTrnTable & " dr,accounts a1 where dr.Acno = a1.Acno and dr.authorised=1 and IsNull(dr.status,0)=0" & _
                    " And dr.transactioncode = " & mBranchCode & " and dr.TDBatchNumber = a.TDBatchNumber and dr.trndate='" & GetDateStringForSQL(Cashdate, False) & "'" & _
                    " and dr.crdr = case when a.crdr=1 then 3 else 6 end)" & _
                    " else" & _
                    " b.name end ) end as Name, " & _
                    "   RecAmt=case when a.crdr=1 then isnull(a.CurrencyAmount,0) when a.crdr=4 then isnull(a.CurrencyAmount,0) end," & _
                    "  RPInd=case when a.crdr=1 then 1 else 2 end,a.currencyCode,u1.alphacode as opr,u2.alphacode as spr,a.BranchCode,at.AlphaCode,a.TDBatchNumber,a.scrollid,u3.alphacode as ApprovedBy ,trnc.Amount,trnc.AcNoCurrencyCode  " & _
                    " from " & mstrAccTrnTable & " a left outer join trnapproval on trnapproval.DailyAuto=a.auto and trnapproval.Branchcode=a.branchcode and trnapproval.TrnDate=a.TrnDate " & _
                    " left outer join trncrosscurrency trnc on a.TDBatchNumber =trnc.TDBatchNumber  and a.TrnDate =trnc.TrnDate " & _
                    " left outer join Users u3 on u3.code=trnapproval.ApprovedOpr,Accounts b,users u1, users u2,AccountType at " & _
                    " where a.Type is Not Null and a.Type < 26 and at.Code = b.Actype and at.CurrencyCode = b.CurrencyCode and  a.acno=b.acno and a.actype=b.actype and a.crdr in (1,4) and a.trndate='" & GetDateStringForSQL(Cashdate, False) & _
                    "' and a.authorised=1 and u1.code = a.operator and u2.code = a.supervisor and IsNull(a.status,0)=0 and a.CurrencyCode =  " & mstrCurrencyCode & _
                    " and a.vouchertype <> 1038" & " and a.branchcode=" & mBranchCode & _
                    " order by " & mstrGLAcnoField
            End If

            rsReport = OpenDataTable(mstrSelect, "", True)
            AddToLog("getCashRecPayReport", mstrSelect)
            '' No record found    
            If rsReport.Rows.Count <= 0 Then getCashRecPayReport = Nothing : Exit Function

            If objReport.GetReport(9001, RptFileTypeEnum.ENGLISHREPORT, True) Then

                ' The opening balance is read for the GL account of account type code 1 in the
                ' same currency.
                rsGLCd = OpenDataTable("select GLAccountNumber from Accounttype where code=1 and CurrencyCode = " & mstrCurrencyCode, "", True)
                If Not IsNothing(rsGLCd) Then
                    If rsGLCd.Rows.Count > 0 Then
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            ' Only the first balances row for that account, date and branch is
                            ' used, with null balances read as 0.
                            rsBalance = OpenDataTable("select NVL(Openingbalance,0) as Openingbalance,NVL(ClosingBalance,0) as ClosingBalance from balances where acno=" & Val(rsGLCd.Rows(0)("GLAccountNumber")) & " and Trndate='" & GetDateStringForSQL(Cashdate, False) & "' and branchcode=" & mBranchCode & " and rownum < 2", "", True)
                        Else
                            rsBalance = OpenDataTable("select top 1 isnull(Openingbalance,0) as Openingbalance,isnull(ClosingBalance,0) as ClosingBalance from balances where acno=" & Val(rsGLCd.Rows(0)("GLAccountNumber")) & " and Trndate='" & GetDateStringForSQL(Cashdate, False) & "' and branchcode=" & mBranchCode, "", True)
                        End If
                    End If

                    ' When balances has no row for the date, the branch's branchglpl row for the
                    ' account is used instead, without a date filter.
                    If (Not rsBalance Is Nothing) Then

                        If rsBalance.Rows.Count = 0 Then
                            rsBalance = OpenDataTable("select " & GetIsNullForSQL() & "(openingbalance,0) as openingbalance," & GetIsNullForSQL() & "(closingbalance,0) as closingbalance from branchglpl where acno=" & Val(rsGLCd.Rows(0)("GLAccountNumber")) & " and branchcode=" & mBranchCode, "", True)

                        End If
                    End If
                End If

                ' rsBalance stays Nothing when no account type row was found, and mCashOpBal then
                ' keeps its default of 0.
                If Not rsBalance Is Nothing Then

                    If rsBalance.Rows.Count > 0 AndAlso Not rsBalance Is Nothing Then
                        mCashOpBal = rsBalance.Rows(0)("OpeningBalance")
                    Else
                        mCashOpBal = 0
                    End If
                End If


            Else
                getCashRecPayReport = Nothing : Exit Function
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(rsReport)

            ' Everything that sets headings and formulas sits in an empty Catch, so any failure
            ' here is ignored and the report is still returned with blndata True.
            Try
                Dim result As String = ""
                Dim result1 As String = ""
                ' The regional date suffix is added only when requested and the report type byte
                ' is not 2. If the working date has no regional string, both suffixes stay empty.
                If showsecondDate And objReport.mByteReportType <> 2 Then
                    If GetRegionDateString(mWorkingDate, True, 1, "", True) <> "" Then
                        result = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                        result1 = " ( " & GetRegionDateString(Cashdate, True, 1, "", True) & " ) "
                    End If
                End If

                Const treport = "PageHeaderArea1"
                Const tsection = 0
                CType(objReport.m_Report.ReportDefinition.Areas(treport).Sections(tsection).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas(treport).Sections(tsection).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Rec-Pay Register For Date " & Cashdate.ToString("dd/MM/yyyy") & result1 & " Printed On " & mWorkingDate.ToString("dd/MM/yyyy") & result
                CType(objReport.m_Report.ReportDefinition.Areas(treport).Sections(tsection).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & " / " & TerminalId
                ' The opening balance is passed with its sign flipped and two decimals, so 1500.5
                ' becomes "-1500.50" and -200 becomes "200.00".
                objReport.m_Report.DataDefinition.FormulaFields("OpenBal").Text = (mCashOpBal * -1).ToString("0.00")
                ' Only a bank nature other than 15 gets the "00.00" CssClass on the RecAmt1
                ' object.
                If getBankNature() <> 15 Then
                    objReport.m_Report.ReportDefinition.ReportObjects("RecAmt1").ObjectFormat.CssClass = "00.00"
                End If

                ' Grouping by account type hides the second group header and footer and passes the
                ' value to the GroupByAcType formula; any other value leaves the template's
                ' grouping as designed.
                If groupByAcType = 1 Then
                    objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection2").SectionFormat.EnableSuppress = True
                    objReport.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                    objReport.m_Report.DataDefinition.FormulaFields("GroupByAcType").Text = groupByAcType
                End If


            Catch
            End Try
            '' Added upto here as per code change on dated 2Nd-Sep-2008
            blndata = True
            getCashRecPayReport = objReport.m_Report

            Exit Function

        Catch ex As Exception
            ' The outer Catch sees only failures outside the inner formatting block.
            Throw LANVOVEXError(ex, "getCashRecPayReport", g_modName, True)
        End Try

    End Function

    ''Modified on 29-Nov-2007
    Public Function GetCustomerHigh(ByRef blnDataChk As Boolean, ByVal lngStartCustNo As Double, ByVal lngEndCustNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        Dim RepDate As String
        Dim objReport As New clsCallReport
        Dim rsCHigh As New DataTable
        Dim struser As String
        Dim strSQL As String
        Dim FieldName As String
        Try

            ' The range is inclusive at both ends, and the Double bounds are written into the SQL
            ' in their default string form.
            FieldName = " and  a.CustomerNumber between " & lngStartCustNo & " and " & lngEndCustNo & ""
            RepDate = " Customer Number between : " & lngStartCustNo & " and " & lngEndCustNo & ""

            ''Changed on 16-Jun-2018 to speed up the processing.
            strSQL = " Select distinct (select count(*) from accounts a  where a.customernumber = c.code) as acno,a.CustomerNumber ,c.Name ,c.ResAddress1,c.ResAddress2,  c.ResAddress3 , c.ResPhone1, c.ResPhone2, c.EmailID  from accounts a,customer c " & _
                    " where a.Authorised = 0 And " & GetIsNullForSQL() & "(a.status,0) <> 9  and a.CustomerNumber = c.code " & FieldName & " and c.basetype = 5" & ""


            ' The acno column counts all of a customer's accounts, with no status or branch
            ' filter, while the outer rows are limited to accounts with Authorised=0, status other
            ' than 9 and customers with basetype 5. DISTINCT then leaves one row per customer. The
            ' branch filter narrows which customers appear, not the count.
            If mBranchCode <> HOBRANCHCODE Then
                strSQL = strSQL & " and a.branchcode =" & mBranchCode
            End If
            ' acno here is the account-count alias, so customers are listed from fewest accounts
            ' upward.
            strSQL = strSQL & " order by  acno "

            rsCHigh = OpenDataTable(strSQL, "", True)
            AddToLog("GetCustomerHigh", strSQL)
            ' Unlike the other two methods, an empty result explicitly sets the flag to False
            ' before returning Nothing.
            If rsCHigh.Rows.Count = 0 Then blnDataChk = False : GetCustomerHigh = Nothing : Exit Function


            ' If template 9012 fails to load, the method returns Nothing and leaves blnDataChk
            ' unchanged.
            If objReport.GetReport(9012, RptFileTypeEnum.ENGLISHREPORT, True) Then
                With objReport.m_Report
                    .Database.Tables(0).SetDataSource(rsCHigh)

                    ' Failures while setting these text objects are ignored, so the report is
                    ' returned even with template headings left as designed.
                    Try

                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer High NetWort Individual Report As On Date " & mWorkingDate.ToString("dd/MMM/yyyy") & " and " & RepDate & ""
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The footer pairs the working date with the current clock time from Now.
                        CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & " / " & TerminalId
                    Catch : End Try

                End With
                ' The flag is set True once data is bound, whether or not the headings were set.
                blnDataChk = True
            Else
                GetCustomerHigh = Nothing
                Exit Function
            End If

            GetCustomerHigh = objReport.m_Report

            Exit Function

        Catch ex As Exception
            ' Any exception outside the heading block, including query failures, is rethrown
            ' through LANVOVEXError.
            Throw LANVOVEXError(ex, "GetCustomerHigh", g_modName, True)
        End Try

    End Function
End Class
