' Builds a Crystal Reports document that sorts accounts into balance-size slabs, using up to
' fourteen slab amounts. GetSizeWise loads report 80 through clsCallReport and builds one SQL
' query. For pBaseType 7–10 and 16 the query sums depositmaster rows per account; for other values
' it reads account balances from accountmaster. The query runs through OpenDataTable, and the same
' DataTable is bound to the main report and to both subreports. The method then writes header
' texts, the slab amounts as formula fields p1–p14, and section suppression flags chosen by
' mDetail and category. blnData reports whether rows were found, and Nothing is returned when none
' were or when GetReport returns False.
Imports CrystalDecisions.ReportSource
Imports System.Data.OleDb
Imports System.Threading
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Size Wise Register with slab and Condition"
    ''' <summary>
    ''' mSacno and mEacno form an inclusive account range through SQL BETWEEN. The largest of
    ''' Amt1–Amt14 becomes the upper balance cap unless pAlowedSlab is nonzero. intDepRep picks
    ''' which deposit amount is summed. mOpenDate, when it holds a date, limits opening or deposit
    ''' dates. pConst filters by constitution when nonzero. category = 1 enables the
    ''' fromcategory–tocategory range, and pBaseType picks the account family. blnData is left
    ''' untouched when GetReport returns False.
    ''' </summary>
    Public Function GetSizeWise(ByRef blnData As Boolean, ByVal mSacno As Long, ByVal mEacno As Long, _
                                ByVal mDetail As Boolean, ByVal intDepRep As Short, ByVal Amt1 As Double, ByVal Amt2 As Double, _
                              ByVal Amt3 As Double, ByVal Amt4 As Double, ByVal Amt5 As Double, ByVal Amt6 As Double, _
                               ByVal Amt7 As Double, ByVal Amt8 As Double, ByVal Amt9 As Double, ByVal Amt10 As Double, _
                             ByVal Amt11 As Double, ByVal Amt12 As Double, ByVal Amt13 As Double, ByVal Amt14 As Double, _
                             ByVal strFromCurrency As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, _
                             ByVal userid As String, ByVal terminalid As Integer, Optional ByRef mOpenDate As Object = "", _
                             Optional ByVal pConst As Integer = 0, Optional ByVal pAlowedSlab As Integer = 0, _
                             Optional ByVal category As Short = 0, Optional ByVal fromcategory As Short = 0, _
                             Optional ByVal tocategory As Short = 0, Optional ByVal pBaseType As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsTmp As New DataTable
        Dim mReportClass As New clsCallReport
        Dim strSql As String = ""
        Dim mCurrencyCode As String = ""
        Dim strSlab As String = ""
        ' With no initializer this stays Nothing when pConst is 0, and VB concatenation treats
        ' Nothing as an empty string, so the query then gets no constitution clause.
        Dim strConst As String
        ' Starts at 0 and becomes the largest slab amount. With slabs 10000, 50000 and the rest 0
        ' it ends as 50000, and if every amount is 0 or negative it stays 0.
        Dim mSlabVal As Decimal
        Dim mSlabStr As String = ""
        Dim strlang As String = ""

        Try
            ' Set up front so that every path leaving without a built report returns Nothing.
            GetSizeWise = Nothing

            Dim info As System.Globalization.CultureInfo = Thread.CurrentThread.CurrentUICulture
            ' The UI culture name is passed to GetSubQueryForLang so the category description join
            ' follows the user's language.
            strlang = info.TextInfo.CultureName

            ' "ALL" in any letter case skips the currency filter. Otherwise any single quote is
            ' doubled and the code is wrapped in quotes for use as a SQL literal, so "inr" becomes
            ' 'INR'.
            If strFromCurrency.ToUpper <> "ALL" Then mCurrencyCode = "'" & strFromCurrency.ToUpper.Replace("'", "''") & "'"
            If pConst <> 0 Then strConst = " and cu.Constitution = " & pConst & ""

            ' When GetReport returns False the whole body is skipped and the method returns
            ' Nothing.
            If mReportClass.GetReport(80, RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' The fourteen comparisons keep a running maximum, so the slabs need not be passed
                ' in ascending order.
                If mSlabVal < Amt1 Then mSlabVal = Amt1
                If mSlabVal < Amt2 Then mSlabVal = Amt2
                If mSlabVal < Amt3 Then mSlabVal = Amt3
                If mSlabVal < Amt4 Then mSlabVal = Amt4
                If mSlabVal < Amt5 Then mSlabVal = Amt5
                If mSlabVal < Amt6 Then mSlabVal = Amt6
                If mSlabVal < Amt7 Then mSlabVal = Amt7
                If mSlabVal < Amt8 Then mSlabVal = Amt8
                If mSlabVal < Amt9 Then mSlabVal = Amt9
                If mSlabVal < Amt10 Then mSlabVal = Amt10
                If mSlabVal < Amt11 Then mSlabVal = Amt11
                If mSlabVal < Amt12 Then mSlabVal = Amt12
                If mSlabVal < Amt13 Then mSlabVal = Amt13
                If mSlabVal < Amt14 Then mSlabVal = Amt14
                ' The balance cap is added to the WHERE clause only when no slab override is set,
                ' intDepRep is 0, and pBaseType is not 7, 8, 9, 10, 14 or 16. For a largest slab
                ' of 100000 the text is " and clearbalance < 100000". Type 14 uses this balance
                ' query but gets no cap.
                If pAlowedSlab = 0 And intDepRep = 0 And pBaseType <> 7 And pBaseType <> 8 And pBaseType <> 9 And pBaseType <> 10 And pBaseType <> 14 And pBaseType <> 16 Then mSlabStr = " and clearbalance < " & mSlabVal & ""
                ' Deposit types 7–10 and 16 go to the Else branch, which aggregates depositmaster;
                ' every other pBaseType reads one balance row per account.
                If pBaseType <> 7 And pBaseType <> 8 And pBaseType <> 9 And pBaseType <> 10 And pBaseType <> 16 Then 'if not fixed back to loop
                    ' The reported balance is clearbalance plus pendingclg, each passed through
                    ' the function named by GetIsNullForSQL so nulls count as 0. Drawing power and
                    ' limit amount are summed from limitaccount rows whose status is not 9.
                    ' c.basetype < 6 keeps only account types below 6. The left outer join keeps
                    ' customers whose category has no description row.
                    strSql = "select s.currencyCode,b.acno as sacno,b.acno,s.name," & GetIsNullForSQL() & "(b.clearbalance,0) + " _
                    & GetIsNullForSQL() _
                    & "(b.pendingclg,0) clearbalance,b.accumulatedint,b.pendingclg,  " _
                    & "c.code,c.alphacode,c.accountname,' ' as crdr,c.code as accode, '' as s1,'' as s2,  " _
                    & "(select  sum(a.drawingpower) from limitaccount a where  acno = s.acno and (" & GetIsNullForSQL() & "(status,0)<>9 or status = null)) as drpower,  " _
                    & "(select sum(a.amount) from limitaccount a where acno = s.acno and (" & GetIsNullForSQL() & "(status,0)<>9 or status = null)) as limitamt ,s.BranchCode,cu.Category,Category.Descr  " _
                    & "from accounts s ,accountmaster b,accounttype c, Customer Cu left outer join " & GetSubQueryForLang("category", strlang) & " on cu.category = Category.Code  " _
                    & "where s.AcType = c.Code And s.Acno = b.Acno and UPPER(s.CurrencyCode) = UPPER(c.CurrencyCode)  and " & GetIsNullForSQL() & "(s.status,0) <> 9 and c.basetype < 6  and s.acno " _
                    & " between " & mSacno & " and " & mEacno & "  and s.CustomerNumber = cu.code  " & strConst & "  " & mSlabStr & ""

                    ' Both category bounds are inclusive through BETWEEN, and they are used only
                    ' when category is exactly 1.
                    If category = 1 Then
                        strSql = strSql & " and cu.Category between " & fromcategory & " and " & tocategory
                    End If

                    ' mOpenDate defaults to an empty string, which IsDate rejects, so no
                    ' opening-date limit applies unless a real date is passed.
                    If IsDate(mOpenDate) Then strSql = strSql & " and s.openingdate<='" & GetDateStringForSQL(mOpenDate, False) & "'"
                    ' Users at the head-office branch code see all branches; any other branch is
                    ' limited to its own accounts.
                    If mBranchCode <> HOBRANCHCODE Then strSql = strSql & " and b.branchcode = " & mBranchCode

                    ' Types 1 and 2 filter on actype, 4–6 and 11–12 map to a single basetype, and
                    ' 15 covers basetypes 4 and 5. For type 3 the scheme nature may not be 'P',
                    ' while 13 keeps only 'P'; 14 joins basetypes 2 and 3 and also excludes 'P'.
                    ' Type 0 or an unlisted value adds no type clause.
                    Select Case pBaseType
                        Case 1
                            strSql = strSql & " and s.actype=1 "
                        Case 2
                            strSql = strSql & " and s.actype=2 "
                        Case 3
                            strSql = strSql & " and s.basetype=2 and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                        Case 4
                            strSql = strSql & " and s.basetype=3 "
                        Case 5
                            strSql = strSql & " and s.basetype=4 "
                        Case 6
                            strSql = strSql & " and s.basetype=5 "
                        Case 7, 8, 9, 10

                        Case 11
                            strSql = strSql & " and s.basetype=11 "
                        Case 12
                            strSql = strSql & " and s.basetype=12 "
                        Case 13
                            strSql = strSql & " and s.basetype=2 and c.SchemeNature='P' "
                        Case 14
                            strSql = strSql & " and s.basetype in (2,3) and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                        Case 15
                            strSql = strSql & " and s.basetype in (4,5) "
                        Case 16

                    End Select
                    ' The quoted literal built earlier is compared with the account type's
                    ' currency; an empty mCurrencyCode means "ALL" was chosen.
                    If mCurrencyCode <> "" Then strSql = strSql & " and c.currencycode = " & mCurrencyCode
                Else
                    ' Each deposit account yields one row that aggregates its depositmaster
                    ' records, with the same output columns as the balance query so the report
                    ' binds either result.
                    strSql = " select s.currencyCode,s.acno as sacno,s.acno,s.name,cu.Category,Category.Descr, "

                    ' For intDepRep 0 or 1 the balance is the sum of depositamount minus
                    ' partwithdrawal, with nulls as 0. For 2 it is the sum of maturityamount, and
                    ' for any other value it is 0. The cap goes into HAVING because it must test
                    ' the aggregate. Receipts of 30000 and 25000 with a 5000 withdrawal give
                    ' 50000, which is kept only if it is below mSlabVal.
                    If intDepRep = 1 Or intDepRep = 0 Then
                        strSql = strSql & " " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(a.depositamount,0)-" & GetIsNullForSQL() & "(partwithdrawal,0)),0)"
                        If pAlowedSlab = 0 Then strSlab = " Having " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(a.depositamount,0)-" & GetIsNullForSQL() & "(partwithdrawal,0)),0) < " & mSlabVal & " "
                    ElseIf intDepRep = 2 Then
                        strSql = strSql & " sum(a.maturityamount) "
                        If pAlowedSlab = 0 Then strSlab = " Having sum(a.maturityamount) < " & mSlabVal & " "
                    Else
                        strSql = strSql & " 0 "
                    End If

                    ' Open deposits always count, while closed ones (status 9) count only if their
                    ' closing date falls between the day after the cut-off date and the working
                    ' date. With mOpenDate 31/03 and a working date of 15/04, deposits closed from
                    ' 01/04 to 15/04 are kept. Without a date in mOpenDate the range runs from the
                    ' day after the working date to the working date itself, so no closed deposit
                    ' matches.
                    strSql = strSql & " as clearbalance, 0 as accumulatedint,  0 as pendingclg, c.code,c.alphacode,c.accountname,' ' as crdr,c.code as accode,  '' as s1,'' as s2,0 as drpower, 0 as limitamt ,s.BranchCode  " _
                    & "from accounts s,depositmaster a,accounttype c,customer cu left outer join " & GetSubQueryForLang("category", strlang) & " on cu.category = Category.Code  " _
                    & "Where s.acno = a.acno And s.AcType = c.Code and UPPER(s.CurrencyCode) = UPPER(c.CurrencyCode)  and " & GetIsNullForSQL() & "(s.status,0) <>9 and (" & GetIsNullForSQL() & _
                    "(a.status,0)<>9 or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.closingdate between '" & GetDateStringForSQL(DateAdd(DateInterval.Day, 1, If(IsDate(mOpenDate), mOpenDate, mWorkingDate)), False) & "' and '" & _
                    GetDateStringForSQL(mWorkingDate, False) & "')) and s.basetype =6  and a.scheme = c.code and s.acno between " & mSacno & " and " & mEacno & _
                    " and s.CustomerNumber = cu.code  " & strConst & " "

                    If category = 1 Then
                        strSql = strSql & " and cu.Category between " & fromcategory & " and " & tocategory
                    End If

                    ' Deposits opened after mOpenDate are left out of the sum, which matches the
                    ' opening-date limit in the balance branch.
                    If IsDate(mOpenDate) Then strSql = strSql & " and a.depositdate<='" & GetDateStringForSQL(mOpenDate, False) & "'"
                    ' This branch filters on the accounts table's branch code, whereas the balance
                    ' branch filters on accountmaster's.
                    If mBranchCode <> HOBRANCHCODE Then strSql = strSql & " and s.branchcode = " & mBranchCode

                    ' Types 7–10 narrow basetype 6 to one scheme nature each: 'F', 'R', 'D' or
                    ' 'C'. Type 16 keeps every basetype 6 scheme.
                    Select Case pBaseType
                        Case 7
                            strSql = strSql & " and s.basetype=6 and c.schemenature='F' "
                        Case 8
                            strSql = strSql & " and s.basetype=6 and c.schemenature='R' "
                        Case 9
                            strSql = strSql & " and s.basetype=6 and c.schemenature='D' "
                        Case 10
                            strSql = strSql & " and s.basetype=6 and c.schemenature='C' "
                        Case 16
                            strSql = strSql & " and s.basetype=6 "
                    End Select

                    ' Every column selected without aggregation has to be listed here for the SUM
                    ' to collapse to one row per account. The HAVING clause is appended after
                    ' GROUP BY, which is the order SQL requires.
                    strSql = strSql & " group by cu.Category,Category.Descr,s.currencyCode,s.acno,s.name,c.code,c.alphacode,c.accountname ,s.BranchCode  " & strSlab & " "

                End If
                ' The final SQL text is logged before execution, so a failing query can be traced
                ' from the log.
                AddToLog("GetSizeWise", strSql)
                rsTmp = OpenDataTable(strSql, "", True)
                ' With no rows the method exits before any report binding, and the caller sees
                ' blnData = False and a Nothing result.
                If rsTmp.Rows.Count = 0 Then
                    blnData = False
                    GetSizeWise = Nothing
                    Exit Function
                End If
                ' The DataTable is bound to the first table of the main report.
                mReportClass.m_Report.Database.Tables(0).SetDataSource(rsTmp)
                ' Header texts are set inside a Try with an empty Catch. If one text object is
                ' missing, the remaining assignments in the block are skipped silently and the
                ' report is still returned.
                Try
                    CType(mReportClass.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' When mOpenDate is not a date, the working date is shown in its place.
                    CType(mReportClass.m_Report.ReportDefinition.Sections(1).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Balance Wise Report For Date : " & If(IsDate(mOpenDate), CDate(mOpenDate).ToString("dd/MM/yyyy"), mWorkingDate.ToString("dd/MM/yyyy")) & " And As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(mReportClass.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mReportClass.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & "Time : " & Now.ToString("HH:mm")
                    CType(mReportClass.m_Report.ReportDefinition.Sections(1).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mSacno & " To " & mEacno
                    ' The report's DepRep formula is given intDepRep, so the formula text is the
                    ' number itself.
                    mReportClass.m_Report.DataDefinition.FormulaFields.Item("DepRep").Text = intDepRep
                Catch ex As Exception

                End Try

                ' p1–p13 receive the raw slab amounts, but p14 receives the largest of all
                ' fourteen. With Amt13 = 500000 and Amt14 = 0, p14 becomes 500000. These
                ' assignments sit outside the inner Try blocks, so a missing formula field reaches
                ' the outer Catch and is rethrown.
                Dim mSlabVal1 As Decimal = 0
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p1").Text = Amt1
                If mSlabVal1 < Amt1 Then mSlabVal1 = Amt1
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p2").Text = Amt2
                If mSlabVal1 < Amt2 Then mSlabVal1 = Amt2
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p3").Text = Amt3
                If mSlabVal1 < Amt3 Then mSlabVal1 = Amt3
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p4").Text = Amt4
                If mSlabVal1 < Amt4 Then mSlabVal1 = Amt4
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p5").Text = Amt5
                If mSlabVal1 < Amt5 Then mSlabVal1 = Amt5
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p6").Text = Amt6
                If mSlabVal1 < Amt6 Then mSlabVal1 = Amt6
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p7").Text = Amt7
                If mSlabVal1 < Amt7 Then mSlabVal1 = Amt7
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p8").Text = Amt8
                If mSlabVal1 < Amt8 Then mSlabVal1 = Amt8
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p9").Text = Amt9
                If mSlabVal1 < Amt9 Then mSlabVal1 = Amt9
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p10").Text = Amt10
                If mSlabVal1 < Amt10 Then mSlabVal1 = Amt10
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p11").Text = Amt11
                If mSlabVal1 < Amt11 Then mSlabVal1 = Amt11
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p12").Text = Amt12
                If mSlabVal1 < Amt12 Then mSlabVal1 = Amt12
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p13").Text = Amt13
                If mSlabVal1 < Amt13 Then mSlabVal1 = Amt13
                ' IIf evaluates both branches and returns Object, which is then turned into the
                ' formula text.
                mReportClass.m_Report.DataDefinition.FormulaFields.Item("p14").Text = IIf(mSlabVal1 < Amt14, Amt14, mSlabVal1)

                ' The summary subreport shares the same DataTable, so its totals come from exactly
                ' the rows of the main report.
                mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").Database.Tables(0).SetDataSource(rsTmp)

                ' One Try covers both subreports. A failure while setting up the first one skips
                ' the whole setup of rptSizeWiseRegisterClubSumm, including its data source.
                Try
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").ReportDefinition.Sections(2).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").ReportDefinition.Sections(2).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Sanction Limit Wise Balance Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").ReportDefinition.Sections(2).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").ReportDefinition.Sections(2).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Date-Time : " & Now.ToString("dd/MM/yyyy HH:mm")
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").ReportDefinition.Sections(2).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between : " & mSacno & " To " & mEacno
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("DepRep").Text = intDepRep


                    ' The running maximum is reset so this subreport's p14 follows the same
                    ' largest-slab rule as the main report.
                    mSlabVal1 = 0
                    ' The formula at index 4 of this subreport also receives Amt1, in addition to
                    ' the one named p1.
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item(4).Text = Amt1
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p1").Text = Amt1
                    If mSlabVal1 < Amt1 Then mSlabVal1 = Amt1
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p2").Text = Amt2
                    If mSlabVal1 < Amt2 Then mSlabVal1 = Amt2
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p3").Text = Amt3
                    If mSlabVal1 < Amt3 Then mSlabVal1 = Amt3
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p4").Text = Amt4
                    If mSlabVal1 < Amt4 Then mSlabVal1 = Amt4
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p5").Text = Amt5
                    If mSlabVal1 < Amt5 Then mSlabVal1 = Amt5
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p6").Text = Amt6
                    If mSlabVal1 < Amt6 Then mSlabVal1 = Amt6
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p7").Text = Amt7
                    If mSlabVal1 < Amt7 Then mSlabVal1 = Amt7
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p8").Text = Amt8
                    If mSlabVal1 < Amt8 Then mSlabVal1 = Amt8
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p9").Text = Amt9
                    If mSlabVal1 < Amt9 Then mSlabVal1 = Amt9
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p10").Text = Amt10
                    If mSlabVal1 < Amt10 Then mSlabVal1 = Amt10
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p11").Text = Amt11
                    If mSlabVal1 < Amt11 Then mSlabVal1 = Amt11
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p12").Text = Amt12
                    If mSlabVal1 < Amt12 Then mSlabVal1 = Amt12
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p13").Text = Amt13
                    If mSlabVal1 < Amt13 Then mSlabVal1 = Amt13
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterSumm").DataDefinition.FormulaFields.Item("p14").Text = IIf(mSlabVal1 < Amt14, Amt14, mSlabVal1)

                    ' The second subreport gets the same rows and the same slab formulas, but no
                    ' account-range text.
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").Database.Tables(0).SetDataSource(rsTmp)
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").ReportDefinition.Sections(2).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").ReportDefinition.Sections(2).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Balance Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").ReportDefinition.Sections(2).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").ReportDefinition.Sections(2).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date-Time : " & Now.ToString("dd/MM/yyyy HH:mm")

                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("DepRep").Text = intDepRep
                    mSlabVal1 = 0
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p1").Text = Amt1
                    If mSlabVal1 < Amt1 Then mSlabVal1 = Amt1
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p2").Text = Amt2
                    If mSlabVal1 < Amt2 Then mSlabVal1 = Amt2
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p3").Text = Amt3
                    If mSlabVal1 < Amt3 Then mSlabVal1 = Amt3
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p4").Text = Amt4
                    If mSlabVal1 < Amt4 Then mSlabVal1 = Amt4
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p5").Text = Amt5
                    If mSlabVal1 < Amt5 Then mSlabVal1 = Amt5
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p6").Text = Amt6
                    If mSlabVal1 < Amt6 Then mSlabVal1 = Amt6
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p7").Text = Amt7
                    If mSlabVal1 < Amt7 Then mSlabVal1 = Amt7
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p8").Text = Amt8
                    If mSlabVal1 < Amt8 Then mSlabVal1 = Amt8
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p9").Text = Amt9
                    If mSlabVal1 < Amt9 Then mSlabVal1 = Amt9
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p10").Text = Amt10
                    If mSlabVal1 < Amt10 Then mSlabVal1 = Amt10
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p11").Text = Amt11
                    If mSlabVal1 < Amt11 Then mSlabVal1 = Amt11
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p12").Text = Amt12
                    If mSlabVal1 < Amt12 Then mSlabVal1 = Amt12
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p13").Text = Amt13
                    If mSlabVal1 < Amt13 Then mSlabVal1 = Amt13
                    mReportClass.m_Report.Subreports("rptSizeWiseRegisterClubSumm").DataDefinition.FormulaFields.Item("p14").Text = IIf(mSlabVal1 < Amt14, Amt14, mSlabVal1)

                Catch ex As Exception
                End Try

                ' When mDetail is False the report header, both page header sections, the detail
                ' section and the third report footer section are shown. When mDetail is True the
                ' report header, the detail section and the first group footer are suppressed. In
                ' both cases the category group sections are shown only when category = 1. With
                ' mDetail True and category not 1, only GroupHeaderArea2 is suppressed, and
                ' GroupFooterArea2 keeps the setting it has in the report file. Any error here is
                ' ignored.
                Try
                    If Not mDetail Then
                        mReportClass.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mReportClass.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mReportClass.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                        mReportClass.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mReportClass.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(2).SectionFormat.EnableSuppress = False
                        If category = 1 Then
                            mReportClass.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                            mReportClass.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                        Else
                            mReportClass.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                            mReportClass.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                        End If
                    Else
                        'mDetail Hide
                        mReportClass.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        mReportClass.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        mReportClass.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                        If category = 1 Then
                            mReportClass.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                            mReportClass.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                        Else
                            mReportClass.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' blnData becomes True only on this path, after data binding and formatting have
                ' been attempted.
                blnData = True
                GetSizeWise = mReportClass.m_Report
            End If

            ' Only the local references are cleared; the returned ReportDocument stays reachable
            ' through the function result.
            rsTmp = Nothing
            mReportClass = Nothing
        Catch ex As Exception
            ' Any failure, including a SQL error from OpenDataTable, is wrapped by LANVOVEXError
            ' with the method name and g_modName and then rethrown. blnData keeps its earlier
            ' value in that case.
            Throw LANVOVEXError(ex, "GetSizeWise", g_modName, True)
        End Try

    End Function
#End Region

End Class
