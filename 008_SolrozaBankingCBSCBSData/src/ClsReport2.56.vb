' Builds report and lookup queries for society resolutions, branch cash-in transit, cashier
' denominations and cheque vouchers. Each method concatenates its SQL text and runs it through
' OpenDataTable, which is inherited from clsCommon. Where a query differs by database, the code
' branches on DBType and uses either Oracle syntax or TOP-style syntax. The report methods load a
' Crystal report through clsCallReport, fill its page-header text objects, bind the result table,
' and use the ByRef blnData flag to tell the caller whether any rows were found. Every method
' passes its exceptions through LANVOVEXError and rethrows the result.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VstlCKBarcode128

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Society Designate"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
#Disable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
    Public Function GetResolutionWiseOutStadingReport(ByRef blnData As Boolean, ByVal mFAcType As Short, ByVal mTAcType As Short, ByVal mFAcno As Double,
                                      ByVal mTAcNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String,
                                      ByVal terminalid As Integer, ByVal TillDate As Date, Optional ByVal RepSubTitle As String = "", Optional ByVal mSummary As Short = 0, Optional ByVal DirectDistrictBank As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim ssql As New System.Text.StringBuilder
        Dim dt As New DataTable
        Dim objResRpt As New clsCallReport
        Dim StrSqlLedger As String = String.Empty
        Try
            ' DirectDistrictBank picks the join. With 0, member accounts b are joined to the
            ' selected accounts a through b.societyAcno. With any other value, b is joined on
            ' b.acno = a.acno, so each selected account is matched with itself.
            If DirectDistrictBank = 0 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' In the Oracle branch, each single-row lookup keeps the first row through a
                    ' nested subquery filtered on rownum<2. The other branch uses top 1, and its
                    ' outer sum uses isnull where this one uses nvl.
                    ssql.Append(" SElect " & mSummary & " as Summary, tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate ,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" ,sum(nvl(tab.ClearBalance,0)) as ClearBalance ")
                    ssql.Append(" from( ")
                    ' mSummary is placed in the SQL as a literal. Every row therefore carries the
                    ' same Summary value, and grouping on it adds no split.
                    ssql.Append(" Select " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName,b.Acno as MemAcno,b.Name as MemName, ")
                    ssql.Append(" am.ClearBalance, ")
                    ' The member's ResolutionNo is read from its own LimitAccount rows that have a
                    ' status other than 9. If no such row exists, the helper-supplied null
                    ' fallback yields 0. There is no ORDER BY, so when several rows qualify, the
                    ' database chooses which one comes first.
                    ssql.Append(" " & GetIsNullForSQL() & "((select * from (select ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode) where rownum<2),0)  as ResolutionNo, ")
                    ' ResolutionDate has no fallback, so a member without a qualifying
                    ' LimitAccount row gets a null date next to ResolutionNo 0.
                    ssql.Append(" (select * from (select ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode) where rownum<2)  as ResolutionDate ")
                    ssql.Append(" from LimitAccount la,SocietyResolutionMst sr, ")
                    ssql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    ssql.Append(" from accounts a ,accounttype at,customer c ")
                    ssql.Append(" where ")
                    ' The derived table a applies the from–to account number range, which is
                    ' inclusive through between. It also joins each account to its customer so the
                    ' customer code can be exposed as CustCode.
                    ssql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    ' The account type range is inclusive on accounttype.code. Both the branch
                    ' filter and status <> 9 apply to the selected accounts before any member is
                    ' matched.
                    ssql.Append(" and a.status <> 9 and a.branchcode = " & mbranchcode & " and at.code between " & mFAcType & " and " & mTAcType & ")a ,accounts b,Accountmaster am ")
                    ' Member accounts with status 9 are excluded, and a null status counts as 0,
                    ' so those members are kept. Balances are taken from Accountmaster on the same
                    ' branch.
                    ssql.Append(" where " & GetIsNullForSQL() & "(b.status,0) <> 9 and a.acno = b.societyAcno And b.acno = am.Acno ")
                    ssql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode)
                    ' The selected account must have a LimitAccount row whose resolution master
                    ' entry is dated on or before TillDate. The date text is produced by
                    ' GetDateStringForSQL and wrapped in single quotes.
                    ssql.Append(" and a.acno = la.acno and la.ResolutionNo = sr.Code  and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' ) tab group by  ")
                    ' Every non-aggregated column is grouped, so ClearBalance is summed only
                    ' across rows that share all of these values.
                    ssql.Append(" tab.Summary ,tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ' Rows are sorted by resolution first, so the report receives each
                    ' resolution's members together.
                    ssql.Append(" order by tab.ResolutionNo,tab.MemAcno,tab.MemName ")
                Else
                    ssql.Append(" SElect " & mSummary & " as Summary, tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate ,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" ,sum(isnull(tab.ClearBalance,0)) as ClearBalance ")
                    ssql.Append(" from( ")
                    ssql.Append(" Select " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName,b.Acno as MemAcno,b.Name as MemName, ")
                    ssql.Append(" am.ClearBalance, ")
                    ' Same member resolution lookup as the Oracle form, using top 1 instead of a
                    ' rownum subquery.
                    ssql.Append(" " & GetIsNullForSQL() & "((select top 1 ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode),0)  as ResolutionNo, ")
                    ssql.Append(" (select top 1 ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode)  as ResolutionDate ")
                    ssql.Append(" from LimitAccount la,SocietyResolutionMst sr, ")
                    ssql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    ssql.Append(" from accounts a ,accounttype at,customer c ")
                    ssql.Append(" where ")
                    ssql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    ssql.Append(" and a.status <> 9 and a.branchcode = " & mbranchcode & " and at.code between " & mFAcType & " and " & mTAcType & ")a ,accounts b,Accountmaster am ")
                    ssql.Append(" where " & GetIsNullForSQL() & "(b.status,0) <> 9 and a.acno = b.societyAcno And b.acno = am.Acno ")
                    ssql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode)
                    ssql.Append(" and a.acno = la.acno and la.ResolutionNo = sr.Code  and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' ) tab group by  ")
                    ssql.Append(" tab.Summary ,tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" order by tab.ResolutionNo,tab.MemAcno,tab.MemName ")
                End If
            Else
                If DBType = DataBaseTypeEnum.Oracle Then
                    ssql.Append(" SElect " & mSummary & " as Summary, tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate ,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" ,sum(nvl(tab.ClearBalance,0)) as ClearBalance ")
                    ssql.Append(" from( ")
                    ssql.Append(" Select " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName,b.Acno as MemAcno,b.Name as MemName, ")
                    ssql.Append(" am.ClearBalance, ")
                    ssql.Append(" " & GetIsNullForSQL() & "((select * from (select  ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode) where rownum < 2),0)  as ResolutionNo, ")
                    ssql.Append(" (select * from (select ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode) where rownum<2) as ResolutionDate ")
                    ssql.Append("            from LimitAccount la,SocietyResolutionMst sr, ")
                    ssql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    ssql.Append(" from accounts a ,accounttype at,customer c ")
                    ssql.Append("             where ")
                    ssql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    ssql.Append(" and a.status <> 9 and a.branchcode = " & mbranchcode & " and at.code between " & mFAcType & " and " & mTAcType & ")a ,accounts b,Accountmaster am ")
                    ' Here b matches a on the account number itself, not on societyAcno. Each
                    ' selected account's own balance is therefore reported under its own
                    ' resolution.
                    ssql.Append("            where " & GetIsNullForSQL() & "(b.status,0) <> 9 and a.acno = b.acno And b.acno = am.Acno ")
                    ssql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode)
                    ssql.Append(" and a.acno = la.acno and la.ResolutionNo = sr.Code  and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' ) tab group by ")
                    ssql.Append(" tab.Summary ,tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" order by tab.ResolutionNo,tab.MemAcno,tab.MemName ")
                Else
                    ssql.Append(" SElect " & mSummary & " as Summary, tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate ,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" ,sum(isnull(tab.ClearBalance,0)) as ClearBalance ")
                    ssql.Append(" from( ")
                    ssql.Append(" Select " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName,b.Acno as MemAcno,b.Name as MemName, ")
                    ssql.Append(" am.ClearBalance, ")
                    ssql.Append(" " & GetIsNullForSQL() & "((select top 1 ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode),0)  as ResolutionNo, ")
                    ssql.Append(" (select top 1 ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode)  as ResolutionDate ")
                    ssql.Append(" from LimitAccount la,SocietyResolutionMst sr, ")
                    ssql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    ssql.Append(" from accounts a ,accounttype at,customer c ")
                    ssql.Append(" where ")
                    ssql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    ssql.Append(" and a.status <> 9 and a.branchcode = " & mbranchcode & " and at.code between " & mFAcType & " and " & mTAcType & ")a ,accounts b,Accountmaster am ")
                    ssql.Append(" where " & GetIsNullForSQL() & "(b.status,0) <> 9 and a.acno = b.acno And b.acno = am.Acno ")
                    ssql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode)
                    ssql.Append("  and a.acno = la.acno and la.ResolutionNo = sr.Code  and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' ) tab group by ")
                    ssql.Append(" tab.Summary ,tab.ResolutionNo ")
                    ssql.Append(" ,tab.ResolutionDate,tab.MemAcno,tab.MemName,tab.DistAcNo,tab.DistName ")
                    ssql.Append(" order by tab.ResolutionNo,tab.MemAcno,tab.MemName ")
                End If
            End If

            ' The query runs before anything is logged, so SQL that fails to execute never reaches
            ' AddToLog.
            dt = OpenDataTable(ssql.ToString, "", True)

            AddToLog("GetSocietyWiseOverDueReport", ssql.ToString)

            ' An empty result sets blnData to False and ends before any report is loaded.
            If dt.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' A failed GetReport also ends the function, but blnData is left with whatever value
            ' the caller passed in.
            If objResRpt.GetReport(10250, RptFileTypeEnum.RPT, True) = False Then Exit Function
            ' The header text object names must exist in PageHeaderArea1 of the loaded report
            ' definition. Otherwise the lookup throws and the error is wrapped below.
            DirectCast(objResRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            DirectCast(objResRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            DirectCast(objResRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle

            ' The result table is bound to the report's first table, so the query's column names
            ' must match that table's field definitions.
            objResRpt.m_Report.Database.Tables(0).SetDataSource(CType(dt, DataTable))
            blnData = True
            Return objResRpt.m_Report
        Catch ex As Exception
            ' This error carries a different method label from the function it is raised in.
            Throw LANVOVEXError(ex, "GetSocietyWiseOverDueReport", g_modName, True)
        Finally
            ssql = Nothing
        End Try
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
#Enable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
#End Region

#Region "View Cash In Transaction (Type = 0 for Pending , = 1 for Recived, Type = 2 Both"
    ''' <summary>
    ''' Type 0 selects pending transit entries, Type 1 selects received entries, and Type 2 selects
    ''' both, labelled in TransitStatus. Any other Type leaves strsql empty before OpenDataTable
    ''' runs. If backDate is omitted it stays at Date's default value, and that value is still
    ''' passed to the TrnDate filter.
    ''' </summary>
    Public Function GetViewCashInTransaction(ByVal ReBranchCode As Int64, ByVal Type As Int64, Optional ByVal backDate As Date = Nothing) As DataTable
        Dim strsql As String = ""
        Dim dt As New DataTable
        Try
            Select Case Type
                Case 0
                    ' An entry counts as pending when RecdByBranch, status and SendToGateway are
                    ' all 0 (null counts as 0) and the VoucherType is 1041. The cashier row must
                    ' share the transit row's date and belong to the remitting branch
                    ' ReBranchCode. An empty TransitStatus column is returned so the result has
                    ' the same columns as the other cases.
                    strsql = " select  a.BranchCode as BranchCode,CT.Branchcode CashierBranchCode , b.Name as BranchName, a.TrnDate as TransactionDate ,   a.Amount ,  a.CurrencyCode as Currency,'' TransitStatus,CT.DailyAuto,CT.Auto CashierAuto " _
                        & " From TrnCashINTransit a,BranchMaster b,BranchMaster c,CashierTransactions CT where     A.refcashierauto = CT.Auto and CT.Trndate = a.trndate and a.SendToBranch = 1 and " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 0 and " & _
                        Me.GetIsNullForSQL & "(a.status,0) = 0 and " & Me.GetIsNullForSQL & "(SendToGateway,0) = 0   and a.VoucherType = 1041    and a.RemBrCode = " & ReBranchCode & " and a.RemBrCode = CT.Branchcode and a.BranchCode = b.code and a.RemBrCode = c.code  and a.TrnDate='" & GetDateStringForSQL(backDate, False) & "'"

                Case 1
                    ' Received means RecdByBranch and status are both 1. Unlike the pending case,
                    ' SendToGateway is not checked here.
                    strsql = " select  a.BranchCode as BranchCode,CT.Branchcode CashierBranchCode  , b.Name as BranchName, a.TrnDate as TransactionDate ,   a.Amount ,  a.CurrencyCode as Currency,'' TransitStatus,CT.DailyAuto,CT.Auto CashierAuto " _
                       & " From TrnCashINTransit a,BranchMaster b,BranchMaster c,CashierTransactions CT where     A.refcashierauto = CT.Auto and CT.Trndate = a.trndate and a.SendToBranch = 1 and " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 1 and " & _
                       Me.GetIsNullForSQL & "(a.status,0) = 1  and a.VoucherType = 1041    and a.RemBrCode = " & ReBranchCode & " and a.RemBrCode = CT.Branchcode and a.BranchCode = b.code and a.RemBrCode = c.code  and a.TrnDate='" & GetDateStringForSQL(backDate, False) & "'"

                Case 2
                    ' This case applies no status filter and labels each row through CASE.
                    ' TransitStatus comes last in this column list, not in the position used by
                    ' the other two cases. Example: RecdByBranch 0, status 0, SendToGateway 1
                    ' gives a row that Type 0 would drop; here it appears with a null
                    ' TransitStatus, because the CASE has no ELSE.
                    strsql = " select  a.BranchCode as BranchCode,CT.Branchcode CashierBranchCode  , b.Name as BranchName, a.TrnDate as TransactionDate ,   a.Amount , a.CurrencyCode as Currency,CT.DailyAuto,CT.Auto CashierAuto,  case when " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 0 and " & _
                        Me.GetIsNullForSQL & "(a.status,0) = 0 and " & Me.GetIsNullForSQL & "(SendToGateway,0) = 0 then 'Pending' " & _
                        " when " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 1 and " & Me.GetIsNullForSQL & "(a.status,0) = 1   then 'Receive' end TransitStatus " & _
                        " From TrnCashINTransit a,BranchMaster b,BranchMaster c,CashierTransactions CT where    A.refcashierauto = CT.Auto and CT.Trndate = a.trndate and a.SendToBranch = 1 and a.VoucherType = 1041    and a.RemBrCode = " & ReBranchCode & " and a.RemBrCode = CT.Branchcode and a.BranchCode = b.code and a.RemBrCode = c.code  and a.TrnDate='" & GetDateStringForSQL(backDate, False) & "'"
            End Select

            ' This OpenDataTable overload receives the local table as well as the SQL, and its
            ' return value replaces dt.
            dt = Me.OpenDataTable(strsql, dt, "", True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetViewCashInTransaction", g_modName, True)
        End Try
    End Function
#End Region

#Region "Denomination"
    ''' <summary>
    ''' Returns the denomination columns, plus Coins and identifying keys, for one cashier
    ''' transaction matched by auto, branch and date. Only rows with status 0 (null counts as 0) and
    ''' Authorised = 1 qualify. A transaction that is not yet authorised therefore gives an empty
    ''' table, not an error.
    ''' </summary>
    Public Function getDenomination(ByVal cashierAuto As Int64, ByVal trnDate As Date, ByVal branchCode As Integer) As DataTable

        Dim strSql As String = ""
        Try
            strSql = " select C10000,C5000,C2000,C1000,C500,C200,C100,C50,C25,C20,C10,C5,C2,C1,Coins,Auto,DailyAuto,branchcode,trnDate " & _
                       " from cashiertransactions  where auto =" & cashierAuto & " and branchcode=" & branchCode & " and trnDate='" & GetDateStringForSQL(trnDate, False) & "'  and " & Me.GetIsNullForSQL & "(Status,0)=0 and Authorised=1 "

            ' trnDate is compared as text from GetDateStringForSQL, wrapped in quotes, in the same
            ' way as the other date filters in this class.
            Return OpenDataTable(strSql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDenomination", g_modName, True)
        End Try


    End Function
#End Region

#Region "Get BranchName and Branch Code"
    ''' <summary>
    ''' Lists each remitting branch code and name found in transit entries whose RemBrCode falls
    ''' within the inclusive from–to range. Type 0 applies the pending flags, and any other Type
    ''' applies the received flags. Unlike GetViewCashInTransaction, there is no date filter and no
    ''' join to cashier transactions.
    ''' </summary>
    Public Function GetBranchNameAndCode(ByVal FromBranchCode As Int64, ByVal ToBranchCode As Int64, ByVal Type As Int64) As DataTable
        Dim strsql As String = ""
        Dim dt As New DataTable
        Try
            If Type = 0 Then
                ' distinct collapses the many transit rows per remitting branch into one row.
                ' Joining BranchMaster b also requires the sending branch to exist there, even
                ' though none of its columns are selected.
                strsql = " select distinct  a.RemBrCode as RemBranchCode ,c.Name as RemBranchName " _
                       & " From TrnCashINTransit a,BranchMaster b,BranchMaster c where      a.SendToBranch = 1 and " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 0 and " & _
                       Me.GetIsNullForSQL & "(status,0) = 0 and " & Me.GetIsNullForSQL & "(SendToGateway,0) = 0   and a.VoucherType = 1041    and a.RemBrCode >= " & FromBranchCode & " and a.RemBrCode <= " & ToBranchCode & " and a.BranchCode = b.code and a.RemBrCode = c.code  "
            Else
                strsql = " select distinct  a.RemBrCode as RemBranchCode ,c.Name as RemBranchName " _
                     & " From TrnCashINTransit a,BranchMaster b,BranchMaster c where      a.SendToBranch = 1 and " & Me.GetIsNullForSQL & "(RecdByBranch,0) = 1 and " & _
                     Me.GetIsNullForSQL & "(status,0) = 1   and a.VoucherType = 1041    and a.RemBrCode >= " & FromBranchCode & " and a.RemBrCode <= " & ToBranchCode & " and a.BranchCode = b.code and a.RemBrCode = c.code  "
            End If
            dt = Me.OpenDataTable(strsql, dt, "", True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchNameAndCode", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Loads the transaction for one account and cheque number, together with the customer's
    ''' residential address, and binds it to report 10268. No rows, or a failed GetReport, ends the
    ''' function without a Return, so the caller receives Nothing. Only the no-rows path sets
    ''' blnData to False.
    ''' </summary>
    Public Function GetVoucherFromAcNoandChequeNo(ByRef blnData As Boolean, ByVal mAcNo As Double, ByVal mChequeNo As Double, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim ssql As String
        Dim dt As New DataTable
        Dim objResRpt As New clsCallReport
        Dim StrSqlLedger As String = String.Empty
        Try
            ' The Subject text depends on whether a dividend detail row matches. Example: a
            ' transaction with no TrnDividendDtl row for its account, batch number and scroll ID
            ' leaves trnd.AutoId null and gets the refund wording; a matching row gives the
            ' dividend wording.
            ssql = " SElect distinct a.Acno as AccountNo,a.Name as AccountName, " & _
                   " m.ChequeNumber as ChequeNo,m.ChequeDate as ChequeDate,m.Amount as Amount " & _
                   " ,case  when trnd.AutoId is null " & _
                   " then 'Refund on Govt. Share Capital Control' " & _
                   " else " & _
                   " 'Divident on Govt.Share Capital Control' " & _
                   " end as Subject,m.particulars,C.Resaddress1,C.Resaddress2,C.Resaddress1,C.ResCity,C.ResPin " & _
                   "  from Dailytransactions m " & _
                   " left Outer Join TrnDividendDtl trnd  " & _
                   " on(m.AcNo = trnd.dracno and m.tdbatchnumber =  trnd.TDBatchNumber and M.ScrollID = trnd.ScrollId), " & _
                   " Accounts a ,customer c " & _
                   " where(m.ChequeNumber = " & mChequeNo & " And m.AcNo = " & mAcNo & ")  and  m.Acno = a.Acno and c.code = a.customernumber "

            ' The SQL is logged only after it has run successfully, in the same way as the
            ' resolution report.
            dt = OpenDataTable(ssql, "", True)

            AddToLog("GetVoucherFromAcNoandChequeNo", ssql)

            ' An empty result sets blnData to False before any report is loaded.
            If dt.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' This report is requested with the CR file type, while the resolution report uses
            ' RPT. Only the bank name and user/terminal header fields are filled here, with no
            ' title.
            If objResRpt.GetReport(10268, RptFileTypeEnum.CR, True) = False Then Exit Function
            DirectCast(objResRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            DirectCast(objResRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid

            ' The result is bound to the first report table, so the column aliases above must
            ' match that table's fields.
            objResRpt.m_Report.Database.Tables(0).SetDataSource(CType(dt, DataTable))
            blnData = True
            Return objResRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyWiseOverDueReport", g_modName, True)
        End Try
    End Function

End Class
