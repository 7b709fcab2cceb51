' Builds Crystal Reports documents for balance reports and supplies lookups such as account-number
' bounds and a customer's society accounts. Each report method loads its template through
' clsCallReport and fills a DataTable, either from SQL it runs itself or from tables the caller
' passes in. It binds that table to the report, sets header and footer text objects, and reports
' through the ByRef blnData flag whether anything was produced. SQL text branches on DBType:
' Oracle builds scratch tables with CREATE TABLE AS SELECT, while the other path uses SELECT INTO
' a # temporary table, and scratch tables are dropped in Finally. AddToLog writes query text to a
' log file only while MQuery equals "Query".
#Region "Imports"
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the account number and customer number of each account held by one customer whose
    ''' account type has SocOrMemType equal to 1 (null counted as 0), skipping status 9. Because the
    ''' Catch block is empty, a failing query makes the function return Nothing. The ByRef parameter
    ''' is only read.
    ''' </summary>
    Public Function GetSocietyAccountList(ByRef CustomerNumber As Long) As DataTable
        Try
            Dim strQuery As String
            Dim rsSocietyAccountList As DataTable
            Const RepName As String = "SocietyAccountList"
            ' GetIsNullForSQL is placed directly before "(t.SocOrMemType,0)", so it must yield a
            ' null-replacement function name that suits the current database.
            strQuery = "Select m.acno,M.customernumber from Accounts M, AccountType T where M.AcType = T.Code and M.customernumber = " & CustomerNumber & " and " & GetIsNullForSQL() & "(t.SocOrMemType,0) = 1  and m.status <> 9 "
            AddToLog("GetSocietyAccountList", strQuery)
            rsSocietyAccountList = OpenDataTable(strQuery, RepName, True)
            Return rsSocietyAccountList
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to ClsReport5.log: a dashed separator, the current time, the function name
    ''' and the query. It runs only when MQuery is "Query". The folder comes from the QueryType app
    ''' setting mapped through HttpContext.Current, so it depends on running inside an ASP.NET
    ''' request.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        If MQuery = "Query" Then
            Dim sFlnum As Short
            Dim DirPath As String
            ' FreeFile hands out an unused file number for the legacy VB file calls below, and
            ' FileClose releases it again.
            sFlnum = FreeFile()
            DirPath = System.Web.HttpContext.Current.Server.MapPath(System.Configuration.ConfigurationManager.AppSettings("QueryType"))
            'Check if Directory Exist or not
            If (IO.Directory.Exists(DirPath)) Then

            Else
                'If not exist we create the directory
                IO.Directory.CreateDirectory(DirPath)
            End If
            ' Append mode creates the file if it is absent and otherwise writes after existing
            ' content, so entries accumulate across calls.
            FileOpen(sFlnum, DirPath & "\ClsReport5.log", OpenMode.Append)
            PrintLine(sFlnum, "--------" & vbNewLine & Now & vbNewLine & pFunctionName & vbNewLine & pQuery)
            FileClose(sFlnum)
        End If
    End Sub
    ''' <summary>
    ''' Turns a comma-separated base-type list into digits-only text for an SQL IN clause. For
    ''' example, "'2', 3" becomes "2,3". An item that does not parse throws ArgumentException, and
    ''' this includes an empty input or an empty item as in "2,,3".
    ''' </summary>
    Private Function GetBaseTypeList(ByVal Basetype As String) As String
        Dim parts As New System.Collections.Generic.List(Of String)
        For Each item As String In Basetype.Split(","c)
            Dim value As Long
            ' Trimming spaces, then single quotes, then spaces again accepts both " '2' " and "' 2
            ' '". NumberStyles.Integer also allows a leading sign, so "-1" is accepted.
            If Not Long.TryParse(item.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid base type list.", "Basetype")
            End If
            ' Re-formatting the parsed Long with the invariant culture means only digits and an
            ' optional minus sign reach the query.
            parts.Add(value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts.ToArray())
    End Function
    ''' <summary>
    ''' Returns the lowest account number among accounts whose basetype is in the list. When no
    ''' account matches, MIN is null, the If is skipped and the Double default of 0 is returned.
    ''' </summary>
    Public Function GetFromAcNo(ByVal Basetype As String) As Double
        Dim strQuery As String
        Dim rsFmAcNo As DataTable
        strQuery = "select min(acno) as minacno from accounts where basetype in (" & GetBaseTypeList(Basetype) & ")"
        rsFmAcNo = OpenDataTable(strQuery, "", True)
        If rsFmAcNo.Rows.Count > 0 AndAlso Not IsDBNull(rsFmAcNo.Rows(0).Item(0)) Then
            Return rsFmAcNo.Rows(0).Item(0)
        End If
    End Function
    ''' <summary>
    ''' Mirrors GetFromAcNo but uses MAX, and also returns 0 when nothing matches. The column is
    ''' read by position, so its alias has no effect.
    ''' </summary>
    Public Function GetToAcNo(ByVal Basetype As String) As Double
        Dim strQuery As String
        Dim rsTmAcNo As DataTable
        strQuery = "select max(acno) as minacno from accounts where basetype in(" & GetBaseTypeList(Basetype) & ")"
        rsTmAcNo = OpenDataTable(strQuery, "", True)
        If rsTmAcNo.Rows.Count > 0 AndAlso Not IsDBNull(rsTmAcNo.Rows(0).Item(0)) Then
            Return rsTmAcNo.Rows(0).Item(0)
        End If
    End Function
    ''' <summary>
    ''' Builds the balance book grouped by balance-sheet group and subgroup. It first builds
    ''' optional filter fragments, then fills a scratch table from either live or dated balances,
    ''' and finally joins that table to the group master and binds the result. blnData is False and
    ''' the result is Nothing when the template does not load or no rows qualify.
    ''' </summary>
    Public Function GetBalBookGrpSubGrp(ByRef blnData As Boolean, ByVal PDate As Object,
                                        ByVal pCur As String, ByVal pBalType As Integer,
                                        ByVal pBalHead As Integer, ByVal pSubhead As Integer,
                                        ByVal StrTitle As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short,
                                        ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strQuery As String
        Dim rsFr As DataTable = New DataTable
        Dim ObjReport As New clsCallReport
        Dim StrCon, StrBr, StrAcno, StrTable, StrCur, StrBalHead, StrSubHead, strCon1, StrSbr As String
        Try
            ' "ALL" in any letter case skips the currency filter. Both sides are upper-cased, so
            ' "usd" matches "USD", and doubled quotes keep the value a literal.
            If pCur.ToUpper <> "ALL" Then StrCur = " and UPPER(at.CurrencyCode) = '" & Replace(pCur.ToUpper.Trim, "'", "''") & "'  "
            ' A zero head or subhead code means no filter. Unset fragments stay Nothing and
            ' concatenate as empty text.
            If pBalHead <> 0 Then
                StrBalHead = " and bm.Code = " & pBalHead & " "
            End If
            If pSubhead <> 0 Then
                StrSubHead = " and G.SubGroupAuto = " & pSubhead & " "
            End If
            ' Balance types 1 and 2 select accounts 9999001000001 to 9999001999999. Every other
            ' value, including 0, selects the 9999002000001 to 9999002999999 range.
            If pBalType = 1 Or pBalType = 2 Then
                StrAcno = " and am.acno between 9999001000001 and 9999001999999  "
            Else
                StrAcno = " and am.acno between 9999002000001 and 9999002999999  "
            End If
            ' Outside the head-office branch, three fragments restrict the query to mbranchcode.
            ' StrSbr filters the joined rows, StrBr filters the masterbal subquery, and strCon1
            ' filters the dated Balances snapshot. At head office all three stay empty, so every
            ' branch is included.
            If mbranchcode <> HOBRANCHCODE Then
                StrSbr = " and am.branchcode = " & mbranchcode & "  "
                StrBr = " and x.branchcode=" & mbranchcode & "  "
                strCon1 = " and BranchCode = " & mbranchcode & "  " '-----For CA acno 2
            End If
            If ObjReport.GetReport(iCBSReportEnum.BalBookGrpSubGrp, RptFileTypeEnum.CrystalReport, True) Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The name joins the 12-hour time, a random 0 to 999 value and the terminal
                    ' ID. For example, 03:15:42 with 731 on terminal 5 gives
                    ' BalBookGrpSubGrp0315427315. Any table already holding that name is dropped
                    ' before it is created.
                    StrTable = "BalBookGrpSubGrp" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    DropTableExist(StrTable, True)
                Else
                    StrTable = "#BalBookGrpSubGrp" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                End If
                ' When PDate is the working date, current closing balances come from branchglpl.
                ' Otherwise they come from Balances for that trndate. Both subqueries expose the
                ' same columns, with pendingclg and accumulatedint fixed at 0, so the outer query
                ' is shared.
                If mworkingdate = CDate(PDate) Then
                    StrCon = "from ( select Acno,closingBalance as clearbalance,0 as pendingclg,0 as accumulatedint,branchcode from  branchglpl)  am , "
                Else
                    StrCon = " from ( select Acno,closingBalance as clearbalance,0 as pendingclg,0 as accumulatedint,branchcode from " &
                                " Balances where trndate='" & GetDateStringForSQL(CDate(PDate), False) & "' " & strCon1 & " )  am , "
                End If
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Keeps accounts with status other than 9, type basetype 1, matching currency,
                    ' an acno in the chosen range and BalanceSheetType equal to pBalType. It also
                    ' requires a nonzero balance sum, which with the two zero columns means a
                    ' nonzero clearbalance. masterbal is the branchglpl closing balance of the
                    ' account type's GL account.
                    strQuery = " Create table " & StrTable & " as select  am.acno as acn,am.acno,a.name,ast.descr,am.clearbalance,   am.pendingclg,am.accumulatedint,at.accountname,at.alphacode,a.ledger,   at.basetype, a.actype, g.SubGroupAuto,bs.Descr as BalSubName,Bs.GroupId,  (select x.closingbalance as clearbalance from branchglpl x where x.acno =  at.glaccountnumber " & StrBr & ") as masterbal,  at.CurrencyCode  " & StrCon & "  accounts a,  accounttype at ,accountstatus ast ,GLPL G ,BalanceSheetSubGroupMst bs  Where am.Acno = a.Acno And at.Code =  a.AcType And a.Status = ast.Code  and " & GetIsNullForSQL() & "(a.status,0)<>9  and at.CurrencyCode =  a.CurrencyCode   " & StrAcno & "  " & StrCur & " and at.basetype = 1  " & StrSbr & " and BalanceSheetType  = " & pBalType & "  and (" & GetIsNullForSQL() & "(am.clearbalance, 0) + " & GetIsNullForSQL() & "(am.pendingclg, 0) + " & GetIsNullForSQL() & "(am.accumulatedint, 0)) <> 0    and G.SubGroupAuto = bs.Auto and G.Acno = am.acno " & StrSubHead & "  order by a.acno "
                    ExecuteQuery(strQuery, True, 180)
                Else
                    strQuery = " select  am.acno as acn,am.acno,a.name,ast.descr,am.clearbalance,   am.pendingclg,am.accumulatedint,at.accountname,at.alphacode,a.ledger,   at.basetype, a.actype, g.SubGroupAuto,bs.Descr as BalSubName,Bs.GroupId,  (select x.closingbalance as clearbalance from branchglpl x where x.acno =  at.glaccountnumber " & StrBr & ") as masterbal,  at.CurrencyCode into " & StrTable & "  " & StrCon & "  accounts a,  accounttype at ,accountstatus ast ,GLPL G ,BalanceSheetSubGroupMst bs  Where am.Acno = a.Acno And at.Code =  a.AcType And a.Status = ast.Code  and " & GetIsNullForSQL() & "(a.status,0)<>9  and at.CurrencyCode =  a.CurrencyCode   " & StrAcno & "  " & StrCur & " and at.basetype = 1  " & StrSbr & " and BalanceSheetType  = " & pBalType & "  and (" & GetIsNullForSQL() & "(am.clearbalance, 0) + " & GetIsNullForSQL() & "(am.pendingclg, 0) + " & GetIsNullForSQL() & "(am.accumulatedint, 0)) <> 0    and G.SubGroupAuto = bs.Auto and G.Acno = am.acno " & StrSubHead & "  order by a.acno "
                    ExecuteQuery(strQuery, False, 180)
                End If
                ' The head filter is applied here rather than in the scratch table, and GroupId
                ' links each row to its BalanceSheetGroupMst heading. Rows come out ordered by
                ' currency.
                strQuery = " select Bm.Code, bm.Descr as HeadName ,t.* from BalanceSheetGroupMst Bm," & StrTable & " t  where Bm.Code = t.GroupId " & StrBalHead & " Order by t.CurrencyCode "
                rsFr = OpenDataTable(strQuery, "", True)
                ' This early exit still passes through Finally, so the scratch table is dropped.
                If rsFr.Rows.Count = 0 Then
                    blnData = False
                    GetBalBookGrpSubGrp = Nothing
                    Exit Function
                End If
                ObjReport.m_Report.Database.Tables(0).SetDataSource(rsFr)
                CType(ObjReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' Matching dates give "Balance Book As On <working date>". Otherwise the heading
                ' shows the requested date followed by "printed on" and the working date.
                If CDate(PDate) = mworkingdate Then
                    CType(ObjReport.m_Report.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance Book As On " & mworkingdate
                Else
                    CType(ObjReport.m_Report.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance Book As On " & PDate & " printed on " & mworkingdate
                End If

                CType(ObjReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = StrTitle
                ' Str puts a leading space before a positive number, and Trim removes it. A userid
                ' of " ab " on terminal 5 therefore gives "User Id : ab/5".
                CType(ObjReport.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))

                blnData = True
                GetBalBookGrpSubGrp = ObjReport.m_Report
            Else
                blnData = False
            End If
        Catch ex As Exception
            ' The exception built by LANVOVEXError is thrown instead of a result, and blnData is
            ' left as the caller set it.
            Throw LANVOVEXError(ex, "GetBalBookGrpSubGrp", g_modName, True)
        Finally
            ' Runs on every exit, including early exits and errors. StrTable is still Nothing when
            ' the template failed to load, so in that case nothing is dropped.
            If StrTable IsNot Nothing AndAlso StrTable.Trim <> "" Then DropTableExist(StrTable, True)
            ObjReport = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs no queries itself. It binds caller-built tables, with rs as the main report and rsCust,
    ''' rslmt, rsint and rsjoint feeding the four subreports, then sets the title, bank and branch
    ''' text. Only an empty or missing rs produces blnData False. If the template fails to load,
    ''' blnData is untouched and Nothing is returned.
    ''' </summary>
    Public Function GetStatementListForMultiBalGroup(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal rsCust As DataTable,
                                                     ByVal rslmt As DataTable, ByVal rsint As DataTable, ByVal rsjoint As DataTable,
                                                     ByVal mworkingdate As Date, ByVal pStrTitle As String, ByVal pBankName As String, ByVal pBranchName As String,
                                                     ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim ObjReport As clsCallReport
        ObjReport = New clsCallReport()
        Try
            If ObjReport.GetReport(iCBSReportEnum.StatmentListMultiBalGroupNPA, RptFileTypeEnum.CrystalReport, True) Then
                If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                    blnData = False
                    GetStatementListForMultiBalGroup = Nothing
                    Exit Function
                End If
                'Sub Report Link with Parent Report'---
                'Add Address and Party Name in Statement as per NPA
                ObjReport.m_Report.Subreports.Item("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsCust)
                ' Subreport keys must match the subreport file names embedded in the template
                ' exactly.
                ObjReport.m_Report.Subreports.Item("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                ObjReport.m_Report.Subreports.Item("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                ObjReport.m_Report.Subreports.Item("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsjoint)
                ObjReport.m_Report.Database.Tables(0).SetDataSource(rs)

                '---------for report paramaters
                CType(ObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), TextObject).Text = gStrRepHeader
                ' Text objects are found by area name, section 0 and object name. Renaming any of
                ' these in the template makes the lookup or CType throw, and the error is then
                ' rethrown through LANVOVEXError.
                CType(ObjReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), TextObject).Text = pStrTitle

                CType(ObjReport.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), TextObject).Text = pBankName
                CType(ObjReport.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), TextObject).Text = pBranchName
                blnData = True
                GetStatementListForMultiBalGroup = ObjReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultiBalGroup", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' This Function is used for Generating Report of Saving Account Balance Short List.
    ''' </summary>
    Public Function GetSBCABalanceShort(ByRef blnData As Boolean, ByVal dtFDate As Object, ByVal dtTDate As Object,
                                        ByVal pFAcno As Double, ByVal PTAcno As Double, ByVal mworkingdate As Date,
                                        ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        ' Picks one of three query shapes, logs the chosen query, binds the result and sets the
        ' header text. The temporary table is created only when getBankNature returns 20.
        Dim strQuery As String
        Dim rsFr As DataTable = New DataTable
        Dim ObjReport As New clsCallReport
        Dim StrTable As String = String.Empty
        Try
            If ObjReport.GetReport(iCBSReportEnum.saccountbalshort, RptFileTypeEnum.CrystalReport, True) Then
                ' Collects each branch day between the two dates on which an account of basetype 2
                ' or 3 closed below its WITHBALLIMIT. TillDate is the first later date whose
                ' closing balance reached the limit, or the working date if there is none.
                If getBankNature() = 20 Then
                    ' Adding the time down to hundredths of a second keeps names apart between
                    ' calls.
                    StrTable = "#tmpSBCAMin" & Now.ToString("ddMMyyHHmmssff")
                    strQuery = " select b.acno,b.TrnDate,cast(b.OpeningBalance as Money) OpeningBalance,cast(b.ClosingBalance as Money) ClosingBalance,cast(a.Name as nvarchar(1000)) as Name,cast(am.WITHBALLIMIT as Money) WITHBALLIMIT,cast(am.ClearBalance as Money) ClearBalance,isnull((select min(trndate) from balances b4 where b4.Acno=b.acno and b4.Branchcode=b.Branchcode and b4.TrnDate>b.TrnDate and b4.ClosingBalance >=  am.WITHBALLIMIT),'" & GetDateStringForSQL(mworkingdate, False) & "') as TillDate  into " & StrTable & " from accounts a, balances b, ACCOUNTMASTER AM where AM.ACNO =A.ACNO and am.BranchCode=a.BranchCode  and a.acno =b.acno and a.Branchcode=b.BranchCode and a.acno between " & pFAcno & " and " & PTAcno & "  and B.CLOSINGBALANCE < am.WITHBALLIMIT  and b.trndate between '" & GetDateStringForSQL(CDate(dtFDate), False) & "' and '" & GetDateStringForSQL(CDate(dtTDate), False) & "'  and a.branchcode=" & mbranchcode & " and isnull(a.status,0)<>9 AND a.basetype in (2,3) "
                    ExecuteQuery(strQuery, False, 180)
                    ' For accounts with no shortfall inside the range, this adds their last
                    ' below-limit day before the from date. For example, with a from date of the
                    ' 10th and an account last short on the 5th, the row for the 5th is added.
                    strQuery = " insert into " & StrTable & " select b.acno,b.TrnDate,cast(b.OpeningBalance as Money) OpeningBalance,cast(b.ClosingBalance as Money) ClosingBalance,cast(a.Name as nvarchar(1000)) as Name,cast(am.WITHBALLIMIT as Money) WITHBALLIMIT,cast(am.ClearBalance as Money) ClearBalance,isnull((select min(trndate) from balances b4 where b4.Acno=b.acno and b4.Branchcode=b.Branchcode and b4.TrnDate>b.TrnDate and b4.ClosingBalance >=  am.WITHBALLIMIT),'" & GetDateStringForSQL(mworkingdate, False) & "') as TillDate  from accounts a, balances b, ACCOUNTMASTER AM where AM.ACNO =A.ACNO and am.BranchCode=a.BranchCode  and a.acno =b.acno and a.Branchcode=b.BranchCode and a.acno between " & pFAcno & " and " & PTAcno & "  and B.CLOSINGBALANCE < am.WITHBALLIMIT  and B.trndate = (select max(trndate) from balances b3 where b3.acno=b.acno and b3.Branchcode=b.Branchcode and b3.TrnDate < '" & GetDateStringForSQL(CDate(dtFDate), False) & "'                        AND b3.CLOSINGBALANCE < am.WITHBALLIMIT )  and a.branchcode=" & mbranchcode & " and isnull(a.status,0)<>9 AND a.basetype in (2,3)  and a.acno not in (select acno from " & StrTable & " group by acno)"
                    ExecuteQuery(strQuery, False, 180)
                    ' The final read returns both passes together, ordered by account number.
                    strQuery = "select * from " & StrTable & " order by acno"
                ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                    ' Lists each day in the range on which an account of basetype 2 or 3, outside
                    ' the excluded actype codes, closed below zero. crdate and crbalance come from
                    ' the first later day closing at zero or above and are null if none exists.
                    ' netbalance is the current clear balance.
                    strQuery = " select b1.acno, a.name, b1.drdate, b1.drbalance,   (select min(b2.trndate) from balances b2   where b2.acno = b1.acno and b2.trndate > b1.drdate and b2.closingbalance >=0)   as crdate,  (select b2.closingbalance from balances b2   where b2.acno = b1.acno and b2.trndate = (Select Min(TrnDate) From Balances b3 where b3.acno = b1.acno and b3.trndate > b1.drdate and b3.closingbalance >=0 )  )   as crbalance, am.clearbalance as netbalance  from ( select acno, trndate as drdate, closingbalance as drbalance   from balances   where trndate between '" & GetDateStringForSQL(CDate(dtFDate), False) & "' and '" & GetDateStringForSQL(CDate(dtTDate), False) & "'  and acno in (select acno from accounts where (basetype = 2 or basetype=3)   and actype <> 24 and actype <> 26 and actype <> 305 and actype<> 306   and actype <> 451 and actype <> 452 and actype <> 453   and actype <> 614 and actype <> 615 and actype <> 618 and actype <> 621)  and closingbalance < 0  ) b1 inner join accounts a on b1.acno = a.acno inner join accountmaster am on a.acno = am.acno  where b1.acno between " & pFAcno & " and " & PTAcno & "  order by b1.acno "
                Else
                    ' Same result as the Oracle branch, using TOP 1 with ORDER BY trndate in place
                    ' of a MIN subquery.
                    strQuery = " select b1.acno, a.name, b1.drdate, b1.drbalance,   (select top 1 b2.trndate from balances b2   where b2.acno = b1.acno and b2.trndate > b1.drdate and b2.closingbalance >=0 order by b2.trndate)   as crdate,  (select top 1 b2.closingbalance from balances b2   where b2.acno = b1.acno and b2.trndate > b1.drdate and b2.closingbalance >=0 order by b2.trndate)   as crbalance, am.clearbalance as netbalance  from ( select acno, trndate as drdate, closingbalance as drbalance   from balances   where trndate between '" & GetDateStringForSQL(CDate(dtFDate), False) & "' and '" & GetDateStringForSQL(CDate(dtTDate), False) & "'  and acno in (select acno from accounts where (basetype = 2 or basetype=3)   and actype <> 24 and actype <> 26 and actype <> 305 and actype<> 306   and actype <> 451 and actype <> 452 and actype <> 453   and actype <> 614 and actype <> 615 and actype <> 618 and actype <> 621)  and closingbalance < 0  ) b1 inner join accounts a on b1.acno = a.acno inner join accountmaster am on a.acno = am.acno  where b1.acno between " & pFAcno & " and " & PTAcno & "  order by b1.acno "
                End If

                ' Logs only the final select. On the basetype-20 path that is the read of the
                ' temporary table.
                AddToLog("GetSBCABalanceShort", strQuery)
                rsFr = OpenDataTable(strQuery, "", True)
                If rsFr.Rows.Count = 0 Then
                    blnData = False
                    GetSBCABalanceShort = Nothing
                    Exit Function
                End If
                ObjReport.m_Report.Database.Tables(0).SetDataSource(rsFr)
                '-------------------------------------for report paramaters-------------------------------------
                CType(ObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Saving/Current Balance Short From Date : " & dtFDate & " To Date : " & dtTDate & "  As on date " & mworkingdate
                CType(ObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(ObjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                blnData = True
                GetSBCABalanceShort = ObjReport.m_Report
            Else
                blnData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSBCABalanceShort", g_modName, True)
        Finally
            ' StrTable is set only on the getBankNature 20 path, so a drop happens only there, and
            ' cnClose runs on every exit.
            If StrTable <> String.Empty Then DropTableExist(StrTable, True)
            cnClose()
        End Try
    End Function

End Class
