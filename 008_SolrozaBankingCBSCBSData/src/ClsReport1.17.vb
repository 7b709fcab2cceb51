' Builds one SQL statement that summarises each account's activity over a date range, runs it, and
' appends one row per account to the caller's DataTable for a monthly turnover report. Opening
' balance, debit and credit voucher counts and totals, overdraft limit, localized status text and
' daily closing-balance statistics are each computed in a separate subquery joined on acno. The
' parts of the statement that read transactions depend on whether the range touches the working
' date, and the opening-balance part depends on the database type. Rows are filtered in memory so
' that, when requested, accounts with no vouchers are left out.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.BLLData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.UtilData

Partial Public Class ClsReport1
	Inherits clsCommon
	
	''' <summary>
	''' Returns True once every qualifying account has been added to rs, and False is never returned
	''' because any error is wrapped and rethrown. rs must already hold the columns assigned below,
	''' such as acno, CrTurnOver and ClosingBal. mchknull nonzero keeps every account and zero keeps
	''' only accounts with at least one voucher.
	''' </summary>
	Private Function ShowMonthlyTurnover(ByRef rs As DataTable, ByRef rsMinMaxBal As DataTable, ByVal mStartAcNo As Double, ByRef mEndAcNo As Double, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal strTable As String, ByVal mchknull As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date) As Boolean
		Dim rsTmp As New DataTable
		Dim CrTotalvch As Decimal
		Dim CrTotalTurnOver As Decimal
		Dim crmaxTrnOver As Decimal
		Dim CrMinTrnOver As Decimal
		Dim TotalNoCrBal As Decimal
		Dim DrTotalvch As Decimal
		Dim DrTotalTurnOver As Decimal
		Dim drmaxTrnOver As Decimal
		Dim DrMinTrnOver As Decimal
		Dim TotalNoDrBal As Decimal
		Dim yno As Decimal
		Dim totvch As Decimal
		Dim tday As Short
		Dim iCount As Short

		Dim strSQL As New System.Text.StringBuilder
		
		Dim mStart As String
		Dim mEnd As String
		Dim nullstr As String
		Dim TrnTable As String
		Dim mMonthName As String
		Dim culture As System.Globalization.CultureInfo
		Dim strCultureName As String
		mStart = ""
		mEnd = ""
		nullstr = ""
		TrnTable = ""
		mMonthName = ""
		strCultureName = ""
		
		Try
			' The UI culture name is used to pick translated account status text, for example a
			' culture name of fr-FR is matched against the LangId column as FR-FR.
			culture = System.Threading.Thread.CurrentThread.CurrentUICulture
			strCultureName = culture.TextInfo.CultureName
			culture = Nothing

			ShowMonthlyTurnover = False
            ' Both dates are formatted as SQL literals and placed inside quotes in every trndate
            ' filter below.
            mStart = GetDateStringForSQL(mStartDate, False)
            mEnd = GetDateStringForSQL(mEndDate, False)

            ' The returned text is always followed by "(expr,0)", so it must be the database's
            ' null-replacement function name, which keeps null aggregates as zero.
            nullstr = GetIsNullForSQL()
			
			' A past range inside a single calendar month reads that month's own transaction
			' table, and any other range reads MonthlyTransactions.
			If (mStartDate <> mWorkingDate) And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year Then
                TrnTable = GetTrnMonthTableName(mStartDate, True)
            Else
                TrnTable = "MonthlyTransactions"
            End If

            ' TrnTable only feeds the past-days subqueries, which are added only when the start
            ' date differs from the working date.
            If mStartDate = mEndDate And mStartDate = mWorkingDate Then _
                TrnTable = "DailyTransactions"

            ' On Oracle the balances rows in the range (inline1) and after it (inline2) are named
            ' once, ordered by trndate, so the opening-balance subquery can take the first row per
            ' account with ROWNUM.
            If (DBType = EnumClass.DataBaseTypeEnum.ORACLE) Then
                strSQL.Append(" with inline1 as (SELECT acno,openingbalance FROM balances Where trndate BETWEEN '" & mStart & "' AND '" & mEnd & "' order by trndate),   ")
                strSQL.Append(" inline2 as (SELECT acno,openingbalance FROM balances Where trndate > '" & mEnd & "' order by trndate)  ")
            End If

            strSQL.Append(" select a.acno,b.alphacode,a.name,a.openingdate,a1.limit,c.descr as acstatus, ")

            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    ' Opening balance is the first balances row inside the range, else the first
                    ' one after it, else the live clear balance plus pending clearing plus
                    ' accumulated interest from accountmaster.
                    strSQL.Append(" (SELECT NVL ((SELECT openingbalance FROM inline1 WHERE inline1.acno = am.acno AND ROWNUM < 2),")
                    strSQL.Append(" NVL ((SELECT openingbalance  FROM inline2 WHERE inline2.acno = am.acno AND ROWNUM < 2),NVL (am.clearbalance, 0) ")
                    strSQL.Append(" + NVL (am.pendingclg, 0) + NVL (am.accumulatedint, 0))) FROM accountmaster am WHERE am.acno = a.acno) opBAL, ")
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    ' SQL Server form of the same three-step fallback, using TOP 1 ordered by
                    ' trndate instead of the inline views.
                    strSQL.Append(" (select isnull((select top 1 b.openingbalance from balances b where b.acno=am.acno and b.trndate between '" & mStart & "' AND '" & mEnd & "' order by b.trndate),  ")
                    strSQL.Append("  isnull((select top 1 b.openingbalance from balances b where b.acno=am.acno  and b.trndate > '" & mEnd & "' order by b.trndate), ")
                    strSQL.Append(" isnull(am.clearbalance,0)+isnull(am.pendingclg,0)+isnull(am.accumulatedint,0)))  from accountmaster am where am.acno=a.acno) opBAL, ")
            End Select

            ' Every aggregate from the outer-joined subqueries is wrapped in the null function, so
            ' accounts without transactions or balances get zeros rather than nulls.
            strSQL.Append(" " & nullstr & "(totDR.drcount,0) drcount," & nullstr & "(totDR.totdr,0) totdr," & nullstr & "(totDR.maxdr,0) maxdr," & nullstr & "(totDR.mindr,0) mindr," & nullstr & "(totCR.crcount,0) crcount," & nullstr & "(totCR.totcr,0) totcr," & nullstr & "(totCR.maxcr,0) maxcr," & nullstr & "(totCR.mincr,0) mincr, ")
            strSQL.Append(" " & nullstr & "(bal.maxClBal,0) maxClBal," & nullstr & "(bal.minClBal,0) minClBal," & nullstr & "(bal.avgClBal,0) avgClBal," & nullstr & "(bal.CrBalCnt,0) CrBalCnt," & nullstr & "(bal.DrBalCnt,0) DrBalCnt ")

            ' Status text takes the row for the current UI language and falls back to the EN-US
            ' description when no translation exists.
            strSQL.Append(" from accounttype b,accounts a left outer join (select c1.code," & nullstr & "(c2.descr,c1.descr) as descr from AccountStatus c1 left outer join AccountStatus c2 on c1.code=c2.code and UPPER(c2.LangId)='" & String.Concat(strCultureName, "").Trim.ToUpper & "' where UPPER(c1.LangId)='EN-US') c on a.status = c.code left outer join ")
            ' The limit is the sum of limitaccount amounts for the account where status is not 9
            ' and authorised is 0, restricted to the same account range.
            strSQL.Append("(select l.acno," & nullstr & "(sum(l.amount),0) as limit from limitaccount l where " & GetIsNullForSQL() & "(l.status,0)<>9 and l.authorised=0 ")
			strSQL.Append(" and l.acno between " & mStartAcNo & " and " & mEndAcNo & " group by l.acno) a1 on a.acno=a1.acno ")
			

			'DR Transaction
			strSQL.Append(" left outer join (select acno,sum(rcount) drcount,sum(totdr) totdr,max(maxdr) maxdr,min(mindr) mindr from ( ")
			'Today
			If mEndDate = mWorkingDate Then
                ' Debits are crdr codes 4 to 6. Today's part reads DailyTransactions only when the
                ' range ends on the working date.
                strSQL.Append(" select acno,count(*) rcount, " & nullstr & "(sum(amount),0) as totdr," & nullstr & "(max(amount),0) as maxdr," & nullstr & "(min(amount),0) as mindr ")
                strSQL.Append(" from Dailytransactions ")
                strSQL.Append(" where acno between " & mStartAcNo & " and " & mEndAcNo)
                strSQL.Append(" and trndate between '" & mStart & "' AND '" & mEnd & "'")
                strSQL.Append(" and " & nullstr & "(status,0) =0 and authorised =1 and crdr >=4 and crdr <=6 and type < 26 group by acno ")
            End If
            ' UNION ALL is needed only when both the today part and the past-days part are
            ' present, that is, when the range spans past days up to the working date.
            If (mStartDate <> mWorkingDate) And mEndDate = mWorkingDate Then _
                strSQL.Append(" union all ")
            'Past Days
            If mStartDate <> mWorkingDate Then
                ' Past-days debits come from TrnTable whenever the range starts before or after
                ' the working date.
                strSQL.Append(" select acno,count(*)  rcount, " & nullstr & "(sum(amount),0) as totdr," & nullstr & "(max(amount),0) as maxdr," & nullstr & "(min(amount),0) as mindr   ")
                strSQL.Append(" from " & TrnTable)
                strSQL.Append(" where acno between " & mStartAcNo & " and " & mEndAcNo)
                strSQL.Append(" and trndate between '" & mStart & "' AND '" & mEnd & "'")
                strSQL.Append(" and " & nullstr & "(status,0) =0 and authorised =1 and crdr >=4 and crdr <=6 and type < 26  ")
                strSQL.Append(" group by acno ")
            End If
            ' Counts are summed and max and min are taken again, so the today part and the past
            ' part merge into one row per account.
            strSQL.Append(" ) aDR group by acno) totDR on a.acno = totDR.acno  ")

			'Cr Transaction
			strSQL.Append(" left outer join (select acno,sum(rcount) crcount,sum(totdr) totcr,max(maxdr) maxcr,min(mindr) mincr from ( ")
			'Today
			If mEndDate = mWorkingDate Then
                ' Credits are crdr codes 1 to 3. Both credit subqueries keep the debit column
                ' aliases, and the outer select renames them to crcount, totcr, maxcr and mincr.
                strSQL.Append(" select acno,count(*) rcount, " & nullstr & "(sum(amount),0) as totdr," & nullstr & "(max(amount),0) as maxdr," & nullstr & "(min(amount),0) as mindr ")
                strSQL.Append(" from Dailytransactions ")
                strSQL.Append(" where acno between " & mStartAcNo & " and " & mEndAcNo)
                strSQL.Append(" and trndate between '" & mStart & "' AND '" & mEnd & "'")
                strSQL.Append(" and " & nullstr & "(status,0) =0 and authorised =1 and crdr >=1 and crdr <=3 and type < 26 group by acno ")
            End If
            If (mStartDate <> mWorkingDate) And mEndDate = mWorkingDate Then _
                strSQL.Append(" union all ")
            'Past Days
            If mStartDate <> mWorkingDate Then
                strSQL.Append(" select acno,count(*)  rcount, " & nullstr & "(sum(amount),0) as totdr," & nullstr & "(max(amount),0) as maxdr," & nullstr & "(min(amount),0) as mindr   ")
                strSQL.Append(" from " & TrnTable)
                strSQL.Append(" where acno between " & mStartAcNo & " and " & mEndAcNo)
                strSQL.Append(" and trndate between '" & mStart & "' AND '" & mEnd & "'")
                strSQL.Append(" and " & nullstr & "(status,0) =0 and authorised =1 and crdr >=1 and crdr <=3 and type < 26  ")
                strSQL.Append(" group by acno ")
            End If
			strSQL.Append(" ) aCR group by acno ) totCR on a.acno = totCR.acno ")

            'CLosing Balance
            strSQL.Append(" left outer join (select a.acno,max(b.closingbalance) maxClBal,min(b.closingbalance) minClBal,round(avg(b.closingbalance),0) avgClBal ")
            ' CrBalCnt counts days in the range whose closing balance is zero or positive, and
            ' DrBalCnt counts days whose closing balance is negative. For example, closing
            ' balances of 100, 0 and -50 give 2 and 1.
            strSQL.Append(" ,(select Count(closingbalance) from balances where acno=a.acno and trndate between '" & mStart & "' AND '" & mEnd & "' and closingbalance>=0) CrBalCnt ")
            strSQL.Append(" ,(select Count(closingbalance) from balances where acno=a.acno and trndate between '" & mStart & "' AND '" & mEnd & "' and closingbalance<0) DrBalCnt ")
            strSQL.Append(" from accounts a,balances b where b.acno between " & mStartAcNo & " and " & mEndAcNo & " and  ")
            ' Branches other than head office see only their own balances rows, while head office
            ' sees all branches.
            If mBranchCode <> HOBRANCHCODE Then strSQL.Append(" b.branchcode=" & mBranchCode & " and ")
            strSQL.Append(" a.acno=b.acno and trndate between '" & mStart & "' AND '" & mEnd & "' ")
            strSQL.Append(" group by a.acno) bal on a.acno = bal.acno ")

			strSQL.Append(" where a.acno between " & mStartAcNo & " and " & mEndAcNo & " ")
            strSQL.Append(" and a.actype = b.code And a.CurrencyCode = b.CurrencyCode ")
            ' Closed accounts (status 9) still appear if they closed on or after the range start.
            strSQL.Append(" and (" & nullstr & "(a.status,0)<>9 OR " & nullstr & "(a.status,0)=9 and a.ClosingDate>='" & mStart & "') ")

			If mBranchCode <> HOBRANCHCODE Then
				strSQL.Append(" and a.branchcode = " & mBranchCode)
			End If

			strSQL.Append(" order by a.acno")
            ' Each aggregate column is read by name in the loop below, so the aliases in the
            ' statement must match.
            rsTmp = OpenDataTable(strSQL.ToString, "", True)
            ' Month name and year of the start date are joined by a hyphen, for example the
            ' month-3 name, a hyphen and the four-digit year.
            mMonthName = GetMonthName(Month(mStartDate), True) + "-" + CStr(Year(mStartDate))

            AddToLog("ShowMonthlyTurnover", strSQL.ToString)
            For Each dr As DataRow In rsTmp.Rows

                With rs
                    Dim rwNew As DataRow = rs.NewRow
                    rwNew.Item("acno") = IIf(IsDBNull(dr("acno")), 0, dr("acno"))
                    rwNew.Item("AlphaCode") = IIf(IsDBNull(dr("AlphaCode")), "", dr("AlphaCode"))
                    ' The name is cut to its first 50 characters.
                    rwNew.Item("Name") = Left(CStr(IIf(IsDBNull(dr("Name")), "", dr("Name"))), 50)

                    Try
                        ' Errors are swallowed, so a failing assignment leaves that field unset
                        ' instead of stopping the report.
                        rwNew.Item("AcOpDate") = dr("OpeningDate")
                    Catch excp As Exception
                    End Try

                    rwNew.Item("status") = IIf(IsDBNull(dr("AcStatus")), 0, dr("AcStatus"))

                    If IsDBNull(dr("Limit")) Then
                        rwNew.Item("Limit") = 0
                    Else
                        rwNew.Item("Limit") = dr("Limit")
                    End If


                    Try
                        rwNew.Item("FromTrnDate") = mStartDate
                    Catch excp As Exception
                    End Try

                    Try
                        rwNew.Item("ToTrnDate") = mEndDate
                    Catch excp As Exception
                    End Try
            
					yno = 0

                    ' Opening balance falls back to 0 when the query returns null.
                    rwNew.Item("OpeningBal") = IIf(IsDBNull(dr("opBal")), 0, dr("opBal"))

                    ' The same value is copied to FixedOpBal.
                    rwNew.Item("FixedOpBal") = IIf(IsDBNull(rwNew.Item("OpeningBal")), 0, rwNew.Item("OpeningBal"))
                    CrTotalTurnOver = 0
                    crmaxTrnOver = 0
                    CrMinTrnOver = 0
                    TotalNoCrBal = 0
                    DrTotalTurnOver = 0
                    drmaxTrnOver = 0
                    DrMinTrnOver = 0
                    TotalNoDrBal = 0
                    DrTotalvch = 0
                    CrTotalvch = 0
                    ' These counts are never null because the query wraps them in the null
                    ' function, so they convert directly to Decimal.
                    CrTotalvch = dr("crcount")
                    rwNew.Item("crvch") = dr("crcount")
                    rwNew.Item("CrTurnOver") = dr("totcr")
                    rwNew.Item("MinCr") = dr("mincr")
                    rwNew.Item("MaxCr") = dr("maxcr")

                    DrTotalvch = dr("drcount")
                    rwNew.Item("drvch") = dr("drcount")
                    rwNew.Item("DrTurnOver") = dr("totdr")
                    rwNew.Item("MaxDr") = dr("maxdr")
                    rwNew.Item("MinDr") = dr("mindr")

                    rwNew.Item("maxbal") = dr("maxClBal")
                    rwNew.Item("minbal") = dr("minClBal")
                    rwNew.Item("avgbal") = dr("avgClBal")
                    rwNew.Item("CrBal") = dr("CrBalCnt")
                    rwNew.Item("DrBal") = dr("DrBalCnt")

                    ' With Option Strict Off, the Short mchknull converts to Boolean, and And
                    ' binds tighter than Or. The test passes when mchknull is nonzero, or when it
                    ' is 0 and the account has any debit or credit voucher.
                    If mchknull = 0 And (DrTotalvch <> 0 Or CrTotalvch <> 0) Or mchknull Then
                        totvch = 0
                        iCount = 0
                        tday = 0
                        rwNew.Item("MonthName") = mMonthName
                        ' Closing balance is opening balance plus credits minus debits. For
                        ' example, 1000 + 500 - 200 gives 1300.
                        rwNew.Item("ClosingBal") = IIf(IsDBNull(rwNew.Item("OpeningBal")), 0, rwNew.Item("OpeningBal")) + IIf(IsDBNull(rwNew.Item("CrTurnOver")), 0, rwNew.Item("CrTurnOver")) - IIf(IsDBNull(rwNew.Item("DrTurnOver")), 0, rwNew.Item("DrTurnOver"))
                        If mchknull = 0 Then
                            If DrTotalvch <> 0 Or CrTotalvch <> 0 Then
                                rs.Rows.Add(rwNew)
                            End If
                        Else
                            rs.Rows.Add(rwNew)
                        End If
                    End If

                End With
            Next


            ' True is set only after every fetched account has been processed.
            ShowMonthlyTurnover = True
			
		Catch excp As Exception
			' Any failure, including a bad SQL statement or a missing column in rs, is wrapped
			' with the module name and rethrown to the caller.
			Throw basGen.LANVOVEXError(excp, "ShowMonthlyTurnOVer", g_modName, True)
		Finally
            strSQL = Nothing
        End Try
	End Function
	
End Class
