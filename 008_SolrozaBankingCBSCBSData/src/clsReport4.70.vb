' Builds the Crystal register of returned cheques, reading rows from the outwardreturn table, the
' inwardreturn table or both, and joining each row to its account, its account type, the operator
' and supervisor users and a reason text in the caller's UI language. GetInWardOutWardReturn first
' picks a layout number from iSummary and loads it through clsCallReport.GetReport. It then
' assembles one SQL string whose form depends on Type and on whether DBType is Oracle. The string
' runs through OpenDataTable and is written to the log, and the rows are bound to the first table
' of the loaded report before three header text objects are filled. The ByRef blndata flag is
' shared with the Finally block, which closes and disposes the loaded report whenever the flag
' ends up False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport4
    Inherits clsCommon

	''' <summary>
	''' Builds the returned-cheque register. Type 0 gives inward and outward, 1 inward only, 2
	''' outward only. blndata reports whether rows were found. It returns Nothing when there is no
	''' data.
	''' </summary>
	Public Function GetInWardOutWardReturn(ByRef blndata As Boolean, ByVal mWorkingDate As Object, ByVal mFromBranchCode As Integer, ByVal mToBranchCode As Integer, ByVal mBranchCode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromAcNo As Long, ByVal ToAcNo As Long, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal Type As Integer = 0, Optional ByVal iSummary As Short = 0, Optional ByVal blnIsClearintThroughServiceBranch As Boolean = False, Optional ByVal baseType As Short = 0, Optional ByVal fromAcType As Short = 0, Optional ByVal toAcType As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument


		'Modified to incorporate  branchwise reporting....

		Dim mCrReport As New clsCallReport
		Dim lReportNo As Integer
		Dim clsDb As New clsSqlServer
		' Created as an empty table rather than left Nothing, because the row-count check further
		' down reads dTab.Rows on every path that reaches it.
		Dim dTab As New DataTable
		Dim strWhere As String
		Dim strTitle As String
		Dim sqlString As String
		strTitle = ""
		lReportNo = 0
		' strWhere stays empty unless iSummary is 0 and the service-branch option is off; only
		' Types 0 and 2 splice it into their queries.
		strWhere = ""
		Try

			Dim myTable As String = "dailytransactions"
			Dim strNameColumn As String = String.Empty
			' The reason text language follows the UI culture of the calling thread, not the
			' server's culture.
			Dim myUICulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			' The culture name is embedded in the reason subquery, where a reasonhead row with
			' that LangID is preferred through NVL or ISNULL. The EN-US row supplies the text when
			' no localized row matches.
			Dim currentCultureName As String = myUICulture.TextInfo.CultureName
			' iSummary = 1 selects layout 13444 and any other value selects 10280. Only iSummary =
			' 0 adds the account range in Types 0 and 2, so a value such as 2 gives the detailed
			' layout with no account filter.
			If iSummary = 1 Then
				lReportNo = 13444
			Else
				lReportNo = 10280
			End If

			' All query building and execution sits inside this check. When it is False, control
			' moves straight to the logging and row-count steps with no query run.
			If mCrReport.GetReport(lReportNo, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
				If iSummary = 0 Then
					' Both bounds are inclusive: FromAcNo 100 and ToAcNo 199 give " and t.acno >=
					' 100 and t.acno <= 199".
					strWhere = " and t.acno >= " & FromAcNo & " and t.acno <= " & ToAcNo
				Else
					strWhere = ""
				End If

				' Clearing through the service branch drops the account range and uses the branch
				' range instead of the single branch.
				If blnIsClearintThroughServiceBranch = True Then
					strWhere = ""
				End If
				' A Type outside 0, 1 and 2 matches none of these branches, so no query text is
				' built for it.
				If Type = 0 Then
					' Every query keeps the same filters: accounts matched on acno, currency and
					' actype, basetype equal to baseType, and actype between fromAcType and
					' toAcType inclusive. Only rows with status 0 or null count, and trndate must
					' lie inside the inclusive date range formatted by GetDateStringForSQL. For
					' example, fromAcType 1 and toAcType 1 restrict the register to one account
					' type.
					If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
						' Each query piece ends with "and", so a branch condition must always be
						' appended next or the SQL is left incomplete.
						sqlString = " SElect tab.* from  (  select 'OutWrad' as Type, t.branchcode,t.status  ,t.auto,t.vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  nvl(cast(t.particulars as varchar2(100)),'') particulars,op.alphacode as opr ,sp.alphacode as spr,   (select z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode     and z.code = t.bankcode and y.code = t.branchcode and RowNum<=1)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (select  z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode and RowNum<=1)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from outwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,NVL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode  and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "'" & strWhere & " and  "
						' mFromBranchCode and mToBranchCode are read only in service-branch mode,
						' and mBranchCode only outside it.
						If blnIsClearintThroughServiceBranch = True Then
							' between is inclusive at both ends. A from-branch greater than the
							' to-branch returns no rows.
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							' mBranchCode 5 appends " t.branchcode = 5", which completes the
							' trailing "and" left by the outward piece.
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If

						' Inward rows show DailyAuto as the voucher number and take particulars
						' from the matching Dailytransactions row. Both halves of the union all
						' must keep the same columns in the same order.
						sqlString = sqlString & " union all  select 'InWrad' as Type, t.branchcode,t.status  ,t.auto,t.DailyAuto as vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  nvl(cast((Select nvl(Particulars,'') from Dailytransactions where Auto = t.DailyAuto and RowNum<=1) as varchar2(100)),'')  as particulars,op.alphacode as opr ,sp.alphacode as spr,   (select z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode    and z.code = t.bankcode and y.code = t.branchcode and RowNum<=1)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (SElect z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode and RowNum<=1 )as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from inwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,NVL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "' " & strWhere & " and  "

						' The inward half repeats the same branch condition as the outward half,
						' so both sides of the union cover the same branches.
						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If
						' The closing bracket wraps the whole union, so the ordering applies to
						' inward and outward rows together. Rows group by branch, then account,
						' with auto breaking ties.
						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "

					Else
						' This is the SQL Server form of the query above, using top 1 where Oracle
						' uses RowNum<=1.
						sqlString = " SElect tab.* from  (  select 'OutWrad' as Type, t.branchcode,t.status  ,t.auto,t.vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  t.particulars,op.alphacode as opr ,sp.alphacode as spr,   (select top 1 z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode     and z.code = t.bankcode and y.code = t.branchcode)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (select top 1 z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from outwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "'" & strWhere & " and  "
						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If
						' Here the inward particulars come from a top 1 subquery with no ISNULL
						' wrapper, so a row with no matching Dailytransactions entry yields NULL,
						' where the Oracle form yields an empty string through nvl.
						sqlString = sqlString & " union all  select 'InWrad' as Type, t.branchcode,t.status  ,t.auto,t.DailyAuto as vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  (Select top 1 Particulars from Dailytransactions where Auto = t.DailyAuto)  as particulars,op.alphacode as opr ,sp.alphacode as spr,   (select top 1 z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode    and z.code = t.bankcode and y.code = t.branchcode)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (select top 1 z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from inwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "' " & strWhere & " and  "

						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If
						' As in the Oracle form, the ordering sits outside the bracket and so
						' sorts the combined inward and outward rows.
						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "
					End If
				ElseIf Type = 2 Then
					' Unlike the outward half of the Type 0 Oracle query, particulars is read
					' directly here without nvl or a cast.
					If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
						' Outward returns only, with the same filters as the outward half of Type
						' 0.
						sqlString = " SElect tab.* from  (  select 'OutWrad' as Type, t.branchcode,t.status  ,t.auto,t.vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  t.particulars,op.alphacode as opr ,sp.alphacode as spr,   (select  z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode     and z.code = t.bankcode and y.code = t.branchcode and RowNum<=1)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (Select z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode and RowNum<=1)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from outwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "' " & strWhere & " and  "
						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If
						' With no union in this query, the outer select over tab only supplies the
						' ordering.
						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "

					Else

						' SQL Server form of the outward-only query, built from the same pieces as
						' the Oracle branch above.
						sqlString = " SElect tab.* from  (  select 'OutWrad' as Type, t.branchcode,t.status  ,t.auto,t.vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  t.particulars,op.alphacode as opr ,sp.alphacode as spr,   (select top 1 z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode     and z.code = t.bankcode and y.code = t.branchcode)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (select top 1 z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from outwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "' " & strWhere & " and  "

						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							sqlString = sqlString + " t.branchcode = " & mBranchCode
						End If
						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "
					End If

				ElseIf Type = 1 Then
					If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
						' Inward only. This query never uses strWhere, so the account range is
						' applied whenever the service-branch option is off, whatever iSummary is.
						sqlString = " SElect tab.* from  (  select 'InWrad' as Type, t.branchcode,t.status  ,t.auto,t.DailyAuto as vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  (Select  Particulars from Dailytransactions where Auto = t.DailyAuto and RowNum<=1)  as particulars,op.alphacode as opr ,sp.alphacode as spr,   (select  z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode    and z.code = t.bankcode and y.code = t.branchcode and RowNum<=1)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (Select z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode and RowNum<=1)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from inwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "'"
						' In Type 1 the base query ends after the date range with no trailing
						' "and", so each condition appended below starts with its own "and".
						If blnIsClearintThroughServiceBranch = True Then
							' Branches 1 and 4 give " and t.branchcode between 1 and 4". No
							' account range is added in this mode.
							sqlString = sqlString + " and t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							' The account range and the single branch are added together here.
							sqlString = sqlString + " and t.acno >= " & FromAcNo & " and t.acno <= " & ToAcNo & "  and   t.branchcode = " & mBranchCode
						End If

						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "
					Else
						' SQL Server form of the inward-only query, with particulars taken by top
						' 1 from Dailytransactions.
						sqlString = " SElect tab.* from  (  select 'InWrad' as Type, t.branchcode,t.status  ,t.auto,t.DailyAuto as vouchernumber,t.acno   as tacno,ac.name,t.amount,t.returncharges   as returncharges, t.chequeno as chequenumber,  (Select top 1 Particulars from Dailytransactions where Auto = t.DailyAuto)  as particulars,op.alphacode as opr ,sp.alphacode as spr,   (select top 1 z.name  from clearingbanks z,  branchmaster y where z.citycode =y.citycode    and z.code = t.bankcode and y.code = t.branchcode)  as bank,  returnreason.reasonhead as rerurndisc,'' as rerurndisc2,''  as rerurndisc3,  '' as rerurndisc4,'' as rerurndisc5  ,t.clgbranchcode,  (select top 1 z.name from clearingbranches z,   branchmaster y where z.code = t.clgbranchcode and z.bankcode   = t.bankcode and z.citycode = y.citycode and y.code =   t.branchcode)as clrbname,at.AlphaCode,at.code,at.CurrencyCode,  t.ChequeDate,t.TrnDate   from inwardreturn t  LEFT OUTER JOIN  (SELECT a.Code as Code,ISNULL(b.reasonhead,a.reasonhead) AS reasonhead FROM returnreason a LEFT OUTER JOIN returnreason b ON a.Code=b.Code AND UPPER(b.LangID)='" & currentCultureName & "' WHERE UPPER(a.LangID)='EN-US') returnreason on t.reason1=returnreason.code  ,accounts ac,Accounttype at,   users op,users sp   where t.acno = ac.acno and ac.CurrencyCode= at.CurrencyCode and ac.basetype=" & baseType & " and ac.actype between " & fromAcType & " and " & toAcType & " and at.code = ac.actype and t.operator=  op.code and t.supervisor=sp.code  and (t.status = 0 or  t.status is null)  and t.trndate >= '" & GetDateStringForSQL(FromDate, False) & "'  and t.trndate <= '" & GetDateStringForSQL(ToDate, False) & "'"
						If blnIsClearintThroughServiceBranch = True Then
							sqlString = sqlString + " and t.branchcode between " & mFromBranchCode & " and " & mToBranchCode
						Else
							' FromAcNo 100, ToAcNo 199 and branch 5 give " and t.acno >= 100 and
							' t.acno <= 199 and t.branchcode = 5".
							sqlString = sqlString + " and t.acno >= " & FromAcNo & " and t.acno <= " & ToAcNo & "  and  t.branchcode = " & mBranchCode
						End If

						sqlString = sqlString + " ) tab  order by tab.branchcode, tab.tacno, tab.auto "
					End If
				End If
				' The table returned here replaces the empty one created at the start, and its
				' column names are the aliases in the select lists above.
				dTab = OpenDataTable(sqlString, "", True)
			End If

			' The query is logged before the empty check, so queries with no rows are logged too.
			AddToLog("GetInwardClearingItemList", sqlString)
			' dTab starts as an empty table, so a report layout that fails to load also ends here
			' with Nothing and blndata False.
			If dTab.Rows.Count = 0 Then
				' Setting the flag False here also makes Finally close and dispose the layout that
				' GetReport loaded, since the caller receives Nothing instead.
				blndata = False
				GetInWardOutWardReturn = Nothing
				' Exit Function inside Try still runs the Finally block before control returns.
				Exit Function
			End If

			' Crystal binds report fields by column name, so the column aliases and the Type
			' literals must stay as they are.
			mCrReport.m_Report.Database.Tables(0).SetDataSource(dTab)

			' Type 0, and any value other than 1 or 2, gets the combined title.
			If Type = 1 Then
				' The same GetDateStringForSQL call that formats the SQL literals formats the
				' title, so the title shows the dates exactly as they were queried.
				strTitle = "Inward Return Register" & " From Date " & GetDateStringForSQL(FromDate, False) & " To " & GetDateStringForSQL(ToDate, False)
			ElseIf Type = 2 Then
				strTitle = "Outward Return Register" & " From Date " & GetDateStringForSQL(FromDate, False) & " To " & GetDateStringForSQL(ToDate, False)
			Else
				strTitle = "Inward and Outward Return Register" & " From Date " & GetDateStringForSQL(FromDate, False) & " To " & GetDateStringForSQL(ToDate, False)
			End If

			' The three text objects are looked up by name in the first section of the first area,
			' so the layout must define txtRepTitle, txtBankName and txtUserID there.
			CType(mCrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strTitle
			' The bank name line takes gStrRepHeader unchanged and does not depend on the report's
			' filters.
			CType(mCrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
			' A userid of "u1" and terminal 3 give "u1 / 3".
			CType(mCrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = userid & " / " & terminalid

			' The flag turns True only after binding and all three header objects have succeeded,
			' which is what keeps Finally from releasing a report that is being returned.
			blndata = True
			' The caller receives the live m_Report of mCrReport. Because blndata is True at this
			' point, Finally leaves it open, and closing it becomes the caller's job.
			GetInWardOutWardReturn = mCrReport.m_Report

		Catch ex As Exception
			' Errors are wrapped by basGen.LANVOVEXError and rethrown. The Finally block still runs
			' first.
			Throw basGen.LANVOVEXError(ex, "GetInWardReturn", g_modName, True)

		Finally
			' The report is released only when blndata is False. On an exception, blndata keeps
			' the value the caller passed in.
			If blndata = False Then
				' The Nothing check covers the case where no report object exists to release.
				If Not mCrReport.m_Report Is Nothing Then
					' A failing Close is ignored so that Dispose and clearing the reference still
					' happen.
					Try
						mCrReport.m_Report.Close()
					Catch ex As Exception
					End Try
					' Dispose runs after the guarded Close, so the report's resources are freed
					' even when Close throws.
					mCrReport.m_Report.Dispose()
					' Clearing the reference leaves mCrReport holding no disposed report object.
					mCrReport.m_Report = Nothing
				End If
			End If
		End Try
	End Function

End Class
