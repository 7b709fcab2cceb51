' Builds a Crystal Reports document that lists remittance-related transactions for one date or a
' date range, with totals for a single GL account when one is given. GetHoExtract first loads the
' report layout. It then chooses the source transaction tables from the dates and builds four SQL
' selects: remittance details, tendered instruments, OCC realisations and ICC realisations. Each
' select gets the same branch, schedule, amount, date and account filters, and the selects are
' unioned according to the bank nature. When an account is given, an opening balance and credit
' and debit sums are also read and written into report formula fields after the data table is
' bound.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports Solroza.Banking.CBS

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the bound report, or Nothing. blnData is set False only when the query finds no rows
    ''' and True on success; it is left unchanged when the report cannot be loaded. An mHoExtDt
    ''' later than Date.MinValue selects single-date mode; otherwise fromDate to toDate is used. A
    ''' GLAcNo of zero or less skips the account filter, so OpBal, crTotal and drTotal stay 0.
    ''' </summary>
    Public Function GetHoExtract(ByRef blnData As Boolean, ByVal mHoExtDt As DateTime _
   , ByVal GLAcNo As Double _
   , ByVal mBranchCode As Integer _
   , ByVal mWorkingDate As Date _
   , ByVal UserID As String _
   , ByVal TerminalId As Integer _
   , Optional ByVal scheduleTypePrint As Int16 = 0 _
   , Optional ByVal scheduleType As Int16 = 0 _
   , Optional ByVal fromBranchCode As Integer = 0 _
   , Optional ByVal toBranchCode As Integer = 0 _
   , Optional ByVal fromAmount As Decimal = 0 _
   , Optional ByVal toAmount As Decimal = 0 _
   , Optional ByVal toScheduleType As Int16 = 0 _
   , Optional ByVal fromDate As Date = Nothing _
   , Optional ByVal toDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim hoTrn As New DataTable

        Dim rsTemp As DataTable

        ' mReport holds the ReportDocument that is filled here and handed back to the caller.
        Dim mReport As New clsCallReport
        Dim sql As New StringBuilder
        Dim sqlTenderU As New StringBuilder
        Dim sqlIcc As New StringBuilder
        Dim sqlFinal As New StringBuilder
        Dim objsqlServer As New clsSqlServer

        Dim strSql As String
        ' Both totals stay zero unless GLAcNo is positive.
        Dim drTotal As Decimal = 0
        Dim crTotal As Decimal = 0
        Dim nOpCurrentBalance As Decimal
        Dim SQL1 As String
        Dim strdate As Date
        Dim strWhere As String

        Try

            ' The layout must load before any query runs; on failure the function returns Nothing
            ' without touching blnData.
            If Not mReport.GetReport(ReportId.HoExtract, EnumClass.RptFileTypeEnum.None, True) Then
                GetHoExtract = Nothing
                Exit Function
            End If
            ' SQL1 feeds the main remittance select. strSql is limited to vouchertakenfrom = 1010
            ' and also carries chequenumber for the tendered select. In single-date mode the
            ' working date reads Dailytransactions, and any other date reads the month table that
            ' GetTrnMonthTableName gives for it.
            If mHoExtDt > Date.MinValue Then
                If mHoExtDt = mWorkingDate Then
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from Dailytransactions where vouchertakenfrom = 1010 )"
                Else
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(mHoExtDt, True) & " )"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from " & GetTrnMonthTableName(mHoExtDt, True) & " where vouchertakenfrom = 1010 )"
                End If
            Else
                ' Range mode has four cases. From and to both equal to the working date read only
                ' Dailytransactions. The 3rd to the 20th of a past month reads that month's table.
                ' A multi-month range ending before the working date reads monthlytransactions
                ' with a between filter. The last branch is reached only when toDate is the
                ' working date and fromDate is not.
                If fromDate = mWorkingDate And toDate = fromDate Then
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from Dailytransactions where vouchertakenfrom = 1010 )"
                ElseIf fromDate.Month = toDate.Month And fromDate.Year = toDate.Year And (toDate <> mWorkingDate) Then
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(fromDate, True) & " )"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from " & GetTrnMonthTableName(fromDate, True) & " where vouchertakenfrom = 1010 )"
                ElseIf fromDate <> toDate And (toDate <> mWorkingDate) Then
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "')"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' and vouchertakenfrom = 1010 )"
                Else
                    ' UNION rather than UNION ALL drops rows that appear identically in both the
                    ' daily and the monthly source.
                    SQL1 = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions union "
                    SQL1 = SQL1 & "select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "')"
                    strSql = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from Dailytransactions where vouchertakenfrom = 1010  union "
                    strSql = strSql & "select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount,chequenumber from monthlytransactions where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' and vouchertakenfrom = 1010 )"
                End If
            End If

            ' Detail rows are matched to transactions on auto, date and branch. The later
            ' condition a.acno = c.acno keeps only transactions that found a detail row. The
            ' remitting branch name comes from ConstituentBranch when IsForConstituentBank is 1,
            ' and from BranchMaster otherwise.
            sql.Append(" select a.acno,c.name,a.rembranchcode,case when a.IsForConstituentBank=1 then cbr.name else BM.Name end remitBranchNm,a.advicenumber,a.advicedate,a.schedulenumber,a.favouring,b.crdr, b.amount ,a.InstrumentAlpha ,a.InstrumentNumber ")
            sql.Append(" ,a.protectionnumber,b.trndate ")
            ' Without schedule-wise printing, constant placeholders with the same column names are
            ' emitted, so every unioned select keeps one column list and order. ORGRESP is BOTH
            ' when an ORG flag and a RESP flag are set, then ORG or RESP, and null otherwise.
            If scheduleTypePrint = ScheduleTypes.ScheduleTypeWise Then
                sql.Append(" ,STM.Code ScheduleCode,STM.AlphaCode as ScheduleAlhaCode,STM.Description ScheduleDescr ")
                sql.Append(" ,case when ((ORGDR =1 or ORGCR=1) and (RESPDR =1 or RESPCR=1)) then 'BOTH' when (ORGDR =1 or ORGCR=1) then 'ORG' when (RESPDR =1 or RESPCR=1) then 'RESP' end ORGRESP ")
            Else
                sql.Append(" ,0 ScheduleCode,'' ScheduleAlhaCode,'' ScheduleDescr,'' ORGRESP ")
            End If
            sql.Append(" from trnremitdetails a RIGHT OUTER JOIN " & SQL1 & " b ")
            sql.Append(" ON a.Auto=b.Auto AND a.TrnDate=b.TrnDate AND a.branchcode=b.branchcode ")
            sql.Append(" left outer join BranchMaster BM on a.rembranchcode=BM.Code ")
            sql.Append(" left outer join ConstituentBranch CBr on a.RemConstituentBankCode=cbr.CBcode and a.RemConstituentBranchCode=cbr.CBrCode ")
            If scheduleTypePrint = ScheduleTypes.ScheduleTypeWise Then
                sql.Append(" left outer join ScheduleTypeMst STM on a.scheduleType = STM.AlphaCode ")
            End If
            ' Accounts is joined by comma after the ANSI joins, and its join condition sits in the
            ' WHERE clause.
            sql.Append(" , accounts c ")
            ' Only transactions with status 0 and authorised 1 are reported.
            sql.Append(" Where a.acno = c.acno and b.status=0 and b.authorised =1 ")


            ' The tendered select is an inner join on account, payment date against transaction
            ' date, branch, and cheque number against instrument number. It is restricted to
            ' instrumentstatus 2 and is only included in the NBFC union.
            sqlTenderU.Append(" select a.acno,c.name,a.rembranchcode,case when a.IsForConstituentBank=1 then cbr.name else BM.Name end remitBranchNm,a.advicenumber,a.advicedate,a.schedulenumber,a.favouring,b.crdr, b.amount ,a.InstrumentAlpha ,a.InstrumentNumber ")
            sqlTenderU.Append(" ,a.protectionnumber,b.trndate ")
            If scheduleTypePrint = ScheduleTypes.ScheduleTypeWise Then
                sqlTenderU.Append(" ,STM.Code ScheduleCode,STM.AlphaCode as ScheduleAlhaCode,STM.Description ScheduleDescr ")
                sqlTenderU.Append(" ,case when ((ORGDR =1 or ORGCR=1) and (RESPDR =1 or RESPCR=1)) then 'BOTH' when (ORGDR =1 or ORGCR=1) then 'ORG' when (RESPDR =1 or RESPCR=1) then 'RESP' end ORGRESP ")
            Else
                sqlTenderU.Append(" ,0 ScheduleCode,'' ScheduleAlhaCode,'' ScheduleDescr,'' ORGRESP ")
            End If
            ' strSql here is still the derived table built above; it is reused for the balance
            ' query later, so this append must come first.
            sqlTenderU.Append(" from trnremitdetails a inner JOIN " & strSql & " b ")
            sqlTenderU.Append(" ON a.Acno=b.acno AND a.paymentdate=b.TrnDate AND a.branchcode=b.branchcode   and b.chequenumber =a.instrumentnumber  ")
            sqlTenderU.Append(" left outer join BranchMaster BM on a.rembranchcode=BM.Code ")
            sqlTenderU.Append(" left outer join ConstituentBranch CBr on a.RemConstituentBankCode=cbr.CBcode and a.RemConstituentBranchCode=cbr.CBrCode ")
            If scheduleTypePrint = ScheduleTypes.ScheduleTypeWise Then
                sqlTenderU.Append(" left outer join ScheduleTypeMst STM on a.scheduleType = STM.AlphaCode ")
            End If
            sqlTenderU.Append(" , accounts c ")
            sqlTenderU.Append(" Where a.instrumentstatus = 2 and  a.acno = c.acno and b.status=0 and b.authorised =1 ")

            'Changes for OBC & ICC reversal entries
            sqlFinal.Append(" select b.obcadvglac acno,ac.name,o.sendbranchcode rembranchcode, case when o.sendbankcode=999998  then BM.Name else cbr.name end remitBranchNm, 0 advicenumber," & GetIsNullForSQL() & "(f.advicedate,o.occdate) advicedate,o.schedulenumber,o.partyremark favouring,6 crdr,o.sendamount amount,'' InstrumentAlpha ,o.occno InstrumentNumber,0 protectionnumber,o.realisedate trndate,0 ScheduleCode,'' ScheduleAlhaCode,'' ScheduleDescr,'' ORGRESP ")
            ' OCC rows carry constant values: crdr 6, advicenumber 0 and protectionnumber 0.
            ' advicedate falls back to o.occdate when the receive row has none. The branch name
            ' comes from BranchMaster when sendbankcode is 999998, and from the constituent branch
            ' otherwise. Rows are limited to status 7 and realised 1.
            sqlFinal.Append(" from  occ O inner JOIN occobcreceive f ON o.branchcode=f.branchcode AND o.type=f.billtype AND o.year=f.receiveyear AND o.occno=f.occobcno  inner join billscontrol b on o.type = b.code inner join accounts ac on b.obcadvglac = ac.acno ")
            sqlFinal.Append(" left outer join branchmaster bm on o.sendbranchcode = bm.code ")
            sqlFinal.Append(" Left outer join ConstituentBranch cbr On cbr.cbcode = o.sendbankcode and cbr.cbrcode = o.sendbranchcode ")
            sqlFinal.Append(" where O.status = 7 and o.realised=1 ")

            ' ICC rows carry crdr 3 and schedulenumber 0. iccreceive is left-joined, so an ICC
            ' without a receive row still appears, with its own creditamount as the amount.
            sqlIcc.Append(" select b.selfbradvglac acno,ac.name,o.recbranch rembranchcode, case when o.recbank=999998  then BM.Name else cbr.name end remitBranchNm, 0 advicenumber,")
            sqlIcc.Append(" o.iccdate advicedate,0 as schedulenumber,o.pay favouring,3 crdr," & GetIsNullForSQL() & "(ir.creditamount,o.creditamount) amount,'' InstrumentAlpha ,o.iccnumber InstrumentNumber,	0 protectionnumber,o.realisedate trndate,0 ScheduleCode,'' ScheduleAlhaCode,'' ScheduleDescr,'' ORGRESP  ")
            sqlIcc.Append(" from  icc O inner join billscontrol b on o.icctype = b.code inner join accounts ac on b.selfbradvglac = ac.acno  left outer join branchmaster bm on o.recbranch = bm.code ")
            sqlIcc.Append(" left outer join iccreceive ir on ir.iccno =o.iccnumber and ir.billyear =o.iccyear and ir.billtype  =o.icctype and ir.branchcode = o.branchcode ")
            sqlIcc.Append(" Left outer join ConstituentBranch cbr On cbr.cbcode = o.recbank and cbr.cbrcode = o.recbranch  where o.realisationauthorised=1  ")

            ' A non-HO branch limits all four selects to its own rows; the HO branch code sees
            ' every branch.
            If mBranchCode <> HOBRANCHCODE Then
                sql.Append(" and a.branchcode = " & mBranchCode)
                sqlTenderU.Append(" and a.branchcode = " & mBranchCode)
                sqlFinal.Append(" and O.branchcode= " & mBranchCode)
                sqlIcc.Append(" and O.branchcode= " & mBranchCode) 'Changes for OBC & ICC reversal entries
            End If

            ' The schedule code range is applied only to the two remittance selects. The branch
            ' range applies only when both ends are positive, and remittance rows with subtrcode
            ' MT or TT pass whatever their remitting branch. The amount range applies when either
            ' end is positive; for example, 0 and 5000 gives between 0 and 5000. OCC filters on
            ' occamount even though it displays sendamount.
            If scheduleTypePrint = ScheduleTypes.ScheduleTypeWise Then
                sql.Append(" and STM.Code between " & scheduleType & " and " & toScheduleType)
                sqlTenderU.Append(" and STM.Code between " & scheduleType & " and " & toScheduleType)
                If (fromBranchCode > 0 And toBranchCode > 0) Then
                    sql.Append(" and (a.rembranchcode between " & fromBranchCode & " and " & toBranchCode & " or upper(a.subtrcode) in ('MT','TT') ) ")
                    sqlTenderU.Append(" and (a.rembranchcode between " & fromBranchCode & " and " & toBranchCode & " or upper(a.subtrcode) in ('MT','TT') ) ")
                    sqlFinal.Append(" and o.sendbranchcode between " & fromBranchCode & " and " & toBranchCode)
                    sqlIcc.Append(" and o.recbranch  between " & fromBranchCode & " and " & toBranchCode)
                End If
                If (fromAmount > 0 Or toAmount > 0) Then
                    sql.Append(" and b.amount between " & fromAmount & " and " & toAmount)
                    sqlTenderU.Append(" and b.amount between " & fromAmount & " and " & toAmount)
                    sqlFinal.Append(" and o.occamount between " & fromAmount & " and " & toAmount)
                    sqlIcc.Append(" and o.creditamount between " & fromAmount & " and " & toAmount)
                End If
                ' Schedule-wise printing widens the sub-transaction codes to HO, DD, MT and TT.
                sql.Append(" and upper(a.subtrcode) in  ('HO','DD','MT','TT') ")
                sqlTenderU.Append(" and upper(a.subtrcode) in  ('HO','DD','MT','TT') ")
            Else
                ' Otherwise only HO and DD codes are reported.
                sql.Append(" and (upper(a.subtrcode)='HO' or upper(a.subtrcode)='DD') ")
                sqlTenderU.Append(" and (upper(a.subtrcode)='HO' or upper(a.subtrcode)='DD') ")
            End If

            ' The exact-date filter is still needed after the table choice, because a month table
            ' holds the whole month. OCC and ICC rows are dated by realisedate, not by a
            ' transaction date.
            If mHoExtDt > Date.MinValue Then
                sql.Append(" and b.trndate = '" & GetDateStringForSQL(mHoExtDt, False) & "'")
                sqlTenderU.Append(" and b.trndate = '" & GetDateStringForSQL(mHoExtDt, False) & "'")
                sqlFinal.Append(" and o.realisedate = '" & GetDateStringForSQL(mHoExtDt, False) & "'")
                sqlIcc.Append(" and o.realisedate = '" & GetDateStringForSQL(mHoExtDt, False) & "'") 'Changes for OBC & ICC reversal entries
            Else
                sql.Append(" and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                sqlTenderU.Append(" and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                sqlFinal.Append(" and o.realisedate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                sqlIcc.Append(" and o.realisedate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
            End If


            ' Remittance rows are filtered on their own account. OCC and ICC rows are filtered on
            ' the GL account taken from billscontrol.
            If GLAcNo > 0 Then

                sql.Append(" and a.acno = " & GLAcNo)
                sqlTenderU.Append(" and a.acno = " & GLAcNo)
                sqlFinal.Append(" and ac.acno = " & GLAcNo)
                sqlIcc.Append(" and ac.acno = " & GLAcNo)

                ' On the working date the opening balance comes from accounts. For any other date
                ' it is the closingbalance of the latest balances row dated on or before that
                ' date. Oracle gets it with rownum < 2 over an ordered subquery, and other
                ' databases with top 1.
                If mHoExtDt > Date.MinValue Then
                    If mHoExtDt = mWorkingDate Then
                        strSql = " select openingbalance from accounts where acno = " & GLAcNo
                    Else
                        If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                            strSql = " select * from " & _
                                         "(select closingbalance as openingbalance " & _
                                         "from balances where acno = " & GLAcNo & _
                                         " and trndate <= '" & GetDateStringForSQL(mHoExtDt, False) & "' order by trndate desc)" & _
                                         " where rownum < 2 "
                        Else
                            strSql = " select top 1 closingbalance as openingbalance " & _
                                         "from balances where acno = " & GLAcNo & _
                                         " and trndate <= '" & GetDateStringForSQL(mHoExtDt, False) & "' order by trndate desc "
                        End If

                    End If
                Else
                    ' In range mode the balance is taken as of toDate, not fromDate.
                    If fromDate = mWorkingDate And fromDate = toDate Then
                        strSql = " select openingbalance from accounts where acno = " & GLAcNo
                    Else
                        If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                            strSql = " select * from " & _
                                         "(select closingbalance as openingbalance " & _
                                         "from balances where acno = " & GLAcNo & _
                                         " and trndate <= '" & GetDateStringForSQL(toDate, False) & "' order by trndate desc)" & _
                                         " where rownum < 2 "
                        Else
                            strSql = " select top 1 closingbalance as openingbalance " & _
                                         "from balances where acno = " & GLAcNo & _
                                         " and trndate <= '" & GetDateStringForSQL(toDate, False) & "' order by trndate desc "
                        End If

                    End If
                End If

                rsTemp = OpenDataTable(strSql, "", True)
                ' A missing row or a DBNull balance both give 0.
                If rsTemp.Rows.Count > 0 Then
                    nOpCurrentBalance = IIf(IsDBNull(rsTemp.Rows(0).Item("OpeningBalance")), 0, rsTemp.Rows(0).Item("OpeningBalance"))
                Else
                    nOpCurrentBalance = 0
                End If

                ' This sets the cutoff for the totals. Single-date mode uses the extract date
                ' itself. Range mode uses the day before toDate, so a toDate of the 15th sums
                ' postings dated up to the 14th.
                If mHoExtDt > Date.MinValue Then
                    strdate = mHoExtDt
                Else
                    strdate = DateAdd(DateInterval.Day, -1, toDate)  'Changes for OBC & ICC reversal entries
                End If


                ' transactioncode is filtered by the branch range when both ends are positive;
                ' otherwise it must equal mBranchCode, the HO code included.
                strWhere = ""
                If fromBranchCode > 0 And toBranchCode > 0 Then
                    strWhere = " and transactioncode between " & fromBranchCode & " and " & toBranchCode
                Else
                    strWhere = " and transactioncode = " & mBranchCode
                End If
                ' crdr values below 4 are summed into crTotal and values above 3 into drTotal,
                ' from monthlytransactions only. The null check around sum returns 0 when no rows
                ' match.
                crTotal = ExecuteScalar("select " & GetIsNullForSQL() & "(sum(amount),0) from monthlytransactions where acno=" & GLAcNo & " and crdr < 4 and status=0 and authorised=1 " & strWhere & " and trndate <= '" & GetDateStringForSQL(strdate, False) & "'", True)
                drTotal = ExecuteScalar("select " & GetIsNullForSQL() & "(sum(amount),0) from monthlytransactions where acno=" & GLAcNo & " and crdr > 3 and status=0 and authorised=1 " & strWhere & " and trndate <= '" & GetDateStringForSQL(strdate, False) & "'", True)

            End If

            'MODIFIED THE SQL TO AVOID DUPLICATES ENTRIES IN EXTRACT REPORT , ORDER BY CLAUSE IS ADDED ON 11/07/09
            If (getBankNature() = EnumClass.BankNatureEnum.NBFC) Then
                ' NBFC banks get all four selects. Other banks get only the main remittance and
                ' OCC selects. UNION ALL keeps duplicate rows, and the combined result is ordered
                ' by account.
                SQL1 = sql.ToString + " union all " + sqlTenderU.ToString + " union all " + sqlFinal.ToString + " union all " + sqlIcc.ToString + " Order By a.Acno "
            Else
                SQL1 = sql.ToString + " union all " + sqlFinal.ToString + " Order By a.Acno "
            End If

            ' The full query text is logged before it runs.
            AddToLog("GetHoExtract", SQL1)

            hoTrn = OpenDataTable(SQL1, "", True)
            ' With no rows, blnData is set False and Nothing is returned; the Finally block still
            ' runs.
            If Not (hoTrn.Rows.Count > 0) Then

                blnData = False
                GetHoExtract = Nothing
                Exit Function
            End If

            ' The data table is bound before formula fields and text objects are set.
            mReport.m_Report.Database.Tables(0).SetDataSource(hoTrn)
            ' Any exception while setting formula fields or text objects is swallowed, for example
            ' a name not present in the layout. The report is still returned with its data and
            ' blnData set True.
            Try
                ' Under Option Strict Off, the Decimal balance and totals are implicitly converted
                ' to the formula text.
                mReport.m_Report.DataDefinition.FormulaFields("OpBal").Text = nOpCurrentBalance
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                If mHoExtDt > Date.MinValue Then
                    CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "HoExtract For A/c No " & GLAcNo & ", Date " & mHoExtDt.ToString("dd/MM/yyyy")
                Else
                    ' The range title uses the default Date to String conversion, while the other
                    ' dates are written as dd/MM/yyyy.
                    CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "HoExtract For A/c No " & GLAcNo & ", From Date " & fromDate & " To " & toDate
                End If
                ' The footer pairs the working date with the current clock time.
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                mReport.m_Report.DataDefinition.FormulaFields("crTotal").Text = crTotal
                mReport.m_Report.DataDefinition.FormulaFields("drTotal").Text = drTotal

            Catch ex As Exception

            End Try
            blnData = True
            GetHoExtract = mReport.m_Report
            Exit Function

        Catch ex As Exception
            ' Any other failure is wrapped with the method and module name and rethrown, so the
            ' caller gets an exception instead of Nothing.
            Throw LANVOVEXError(ex, "GetHoExtract", g_modName, True)
        Finally

            ' Finally also runs after each Exit Function above, so the DataTables are cleared
            ' after the report has been bound and assigned as the return value.
            sql = Nothing
            sqlFinal = Nothing
            If Not IsNothing(hoTrn) Then
                hoTrn.Rows.Clear()
                hoTrn.Clear()
                hoTrn = Nothing
            End If
            If Not IsNothing(rsTemp) Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp = Nothing
            End If
        End Try
    End Function


End Class
