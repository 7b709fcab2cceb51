' Builds two Crystal Reports documents from SQL run against the banking tables: a gold detail
' register with summed gross and net weights per account, and a daily statement of drafts and
' bills filtered by a reportFor flag. Each public function loads a report template through
' clsCallReport.GetReport and assembles a SQL string using the GetIsNullForSQL and
' GetDateStringForSQL helpers. It then fills a DataTable through OpenDataTable, binds it to the
' report's first table, and writes header and footer text objects by name. Comparing the branch
' code with HOBRANCHCODE decides whether rows are restricted to one branch. In the gold register,
' that comparison also decides whether a per-branch summary subreport is filled.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums

Imports System.Data.SqlClient
Imports System.Text

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the gold register report, or Nothing with blnData set to False when no account
    ''' matches. The detail query and the optional head-office branch summary share the same account
    ''' number, opening date, account type and status filters, so their totals cover the same
    ''' accounts.
    ''' </summary>
    Public Function GetGoldDetailRegisterReport(ByRef blnData As Boolean, ByVal Currencycode As String, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromAcType As Integer, ByVal ToAcType As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, _
                                                 ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim qry As String
        Dim dattab As New DataTable
        Dim clsReport As New clsCallReport
        Dim dattabBranchSumm As DataTable
        Dim oracultr As String = ""

        dattabBranchSumm = New DataTable

        oracultr = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
        Try
            ' The detail query is built only after template 13424 loads into clsReport.m_Report,
            ' which is the document later bound and returned.
            If clsReport.GetReport(13424, Enums.EnumClass.RptFileTypeEnum.FILE_RPT, True) Then

                ' Accounts is left-joined to per-account sums of LimitAccount.Amount, so a row
                ' still appears with a null Amount when it has no limit rows. GW and NW sum
                ' SecurityData.ValueN for field 6 and field 7 respectively. Because they are
                ' comma-joined and matched in the WHERE clause, an account is listed only when it
                ' has both kinds of rows. For example, field-6 rows of 10.5 and 4.5 give
                ' GrossWeight 15. Both BETWEEN ranges are inclusive. The branch filter is appended
                ' through IIf only when the caller is not the head office branch.
                qry = " Select A.AcNo, A.Name As AccountName, LA.Amount, GW.GrossWeight, NW.NetWeight " & _
                      " From Accounts A left outer join (Select AcNo, Sum(Amount) As Amount From LimitAccount where " & GetIsNullForSQL() & "(status,0)<>9" & _
                      " Group BY AcNo) LA on A.AcNo = LA.AcNo, " & _
                      " (Select sd.AcNo,Sum(sd.ValueN) GrossWeight from SecurityData sd inner join limitaccount lm on sd.acno=lm.acno and  sd.limitnumber = lm.limitnumber and sd.securitybasecode = lm.securitybasecode and " & GetIsNullForSQL() & "(lm.status,0) <> 9" & _
                      " Where sd.SecurityBaseCode=2 And sd.FieldNumber=6 And " & GetIsNullForSQL() & "(sd.Status,0) <> 9" & _
                      " Group BY sd.AcNo) GW, " & _
                      " (Select sd.AcNo,Sum(sd.ValueN) NetWeight from SecurityData sd inner join limitaccount lm on sd.acno=lm.acno and  sd.limitnumber = lm.limitnumber and sd.securitybasecode = lm.securitybasecode and " & GetIsNullForSQL() & "(lm.status,0) <> 9" & _
                      " Where sd.SecurityBaseCode=2 And sd.FieldNumber=7 And " & GetIsNullForSQL() & "(sd.Status,0) <> 9" & _
                      " Group BY sd.AcNo) NW " & _
                      " Where A.AcNo=GW.AcNo and A.AcNo=NW.AcNo " & _
                      " And A.AcNo Between " & FromACNo & " And " & ToACNo & _
                      " And A.OpeningDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "'" & _
                      " And A.BaseType=5 And A.AcType Between " & FromAcType & " and " & ToAcType & _
                      " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & IIf(mbranchcode = HOBRANCHCODE, "", " And A.BranchCode = " & mbranchcode) & _
                      " Order By A.AcNo"
            End If

            ' Only the head office branch gets the summary, and it applies no branch filter, so it
            ' covers every branch.
            If mbranchcode = HOBRANCHCODE Then
                Dim qryBranchSumm As String
                ' Totals are grouped by SecurityData.BranchCode rather than the account's branch.
                ' BranchMaster is matched to both derived tables, so a branch missing either the
                ' field-6 or the field-7 total is left out of the summary.
                qryBranchSumm = " Select BM.Code, BM.Name, GW.GrossWeight, NW.NetWeight " & _
                  " From BranchMaster BM, " & _
                  " (Select SD.BranchCode, Sum(SD.ValueN) GrossWeight From SecurityData SD inner join limitaccount lm on sd.acno=lm.acno and  sd.limitnumber = lm.limitnumber and sd.securitybasecode = lm.securitybasecode and " & GetIsNullForSQL() & "(lm.status,0) <> 9 , Accounts A Where SD.AcNo = A.AcNo And SD.SecurityBaseCode=2 And SD.FieldNumber=6" & _
                  " And " & GetIsNullForSQL() & "(SD.Status,0) <> 9 And A.AcNo Between " & FromACNo & " And " & ToACNo & _
                  " And A.OpeningDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "'" & _
                  " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 And A.BaseType=5 And A.AcType Between " & FromAcType & " and " & ToAcType & _
                  " Group By SD.BranchCode) GW, " & _
                  " (Select SD.BranchCode, Sum(SD.ValueN) NetWeight From SecurityData SD inner join limitaccount lm on sd.acno=lm.acno and  sd.limitnumber = lm.limitnumber and sd.securitybasecode = lm.securitybasecode and " & GetIsNullForSQL() & "(lm.status,0) <> 9 , Accounts A Where SD.AcNo = A.AcNo And SD.SecurityBaseCode=2 And SD.FieldNumber=7" & _
                  " And " & GetIsNullForSQL() & "(SD.Status,0) <> 9 And A.AcNo Between " & FromACNo & " And " & ToACNo & _
                  " And A.OpeningDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "'" & _
                  " And " & GetIsNullForSQL() & "(A.Status,0) <> 9  And A.BaseType=5 And A.AcType Between " & FromAcType & " and " & ToAcType & _
                  " Group By SD.BranchCode) NW " & _
                  " Where BM.Code = GW.BranchCode And BM.Code = NW.BranchCode" & _
                  " Order By BM.Code "
                dattabBranchSumm = OpenDataTable(qryBranchSumm, "", True)
            End If

            ' The detail SQL is logged before it runs, so the exact statement is recorded even if
            ' OpenDataTable throws.
            AddToLog("GetGoldDetailRegisterReport", qry)
            dattab = OpenDataTable(qry, "", True)


            ' Only the detail table decides whether data exists. A head-office summary with rows
            ' is discarded when the detail is empty.
            If dattab.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else

                ' The subreport named GoldBranchSummaryA4 receives data only for head office. For
                ' other branches it stays unbound.
                clsReport.m_Report.Database.Tables(0).SetDataSource(dattab)
                If mbranchcode = HOBRANCHCODE Then
                    clsReport.m_Report.Subreports("GoldBranchSummaryA4").Database.Tables(0).SetDataSource(dattabBranchSumm)
                End If
                ' Text objects are found by name in the first section of PageHeaderArea1. A name
                ' absent from the template raises an exception, which reaches the outer Catch.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                ' Both dates are formatted day/month/year with four-digit years, regardless of the
                ' thread culture.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Gold Detail Register" & " For Date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid
                ' Under Option Strict Off, the integer branch code is converted implicitly to the
                ' formula text.
                clsReport.m_Report.DataDefinition.FormulaFields("BranchCode").Text = mbranchcode
                blnData = True
                Return clsReport.m_Report

            End If

        Catch ex As Exception
            ' Any failure, including template, SQL or report-object errors, is wrapped by
            ' LANVOVEXError with the method and module names and rethrown.
            Throw LANVOVEXError(ex, "GetGoldDetailRegisterReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the draft and bill statement. ddIssuedPaid selects the template, the crdr set and
    ''' which extra union blocks are added, and reportFor is matched against the ismas columns.
    ''' Unlike the gold register, blnData is set to True even when the query returns no rows.
    ''' </summary>
    Public Function GetDailyStmOfDDUnderMASK(ByRef blnData As Boolean, ByVal ddIssuedPaid As Int16, ByVal reportFor As Int16, ByVal mFromDt As Date, ByVal mToDt As Date, ByVal fromGLAcNo As Long, ByVal ToGLAcNo As Long, ByVal mBranchCode As Integer, _
                                            ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dattab As New DataTable
        Dim clsReport As New clsCallReport
        Dim rptId As Integer
        Dim sqlQuery As New StringBuilder
        Dim GenTblName As String
        Try
            ' A value of 1 picks template 13431 and anything else picks 13432. Later tests check
            ' for 1 and for 2 separately, so a value such as 3 gets template 13432, crdr values 4
            ' to 6, and the icc block.
            If ddIssuedPaid = 1 Then
                rptId = 13431
            Else
                rptId = 13432
            End If
            ' When the template fails to load, Nothing is returned and blnData keeps whatever
            ' value the caller passed in.
            If clsReport.GetReport(rptId, Enums.EnumClass.RptFileTypeEnum.FILE_RPT, True) = False Then Return Nothing

            ' A single-day range on the working date reads Dailytransactions. Any other range
            ' reads the table that GetTrnMonthTableName picks from the from date.
            If mFromDt = mToDt AndAlso mFromDt = mWorkingDate Then
                GenTblName = "Dailytransactions"
            Else
                GenTblName = GetTrnMonthTableName(mFromDt, True)
            End If
            If mFromDt <> mToDt AndAlso mToDt = mWorkingDate Then
                ' Oracle uses to_char and other databases cast to nvarchar(100), so
                ' InstrumentNumber is text in every union branch. The same choice is repeated in
                ' each later block.
                If Enums.EnumClass.DataBaseTypeEnum.Oracle = DBType Then
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,to_char(tr.InstrumentNumber) InstrumentNumber,d.amount,d.trndate,tr.advicedate ")
                Else
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,cast(tr.InstrumentNumber as nvarchar(100)) InstrumentNumber,d.amount,d.trndate,tr.advicedate ")
                End If

                sqlQuery.Append(" from trnremitdetails tr ")
                ' Transaction rows are matched on branch, date, auto number and account, and only
                ' those with status 0 and authorised 1 are kept.
                sqlQuery.Append(" inner join Dailytransactions d on  tr.ismas= " & reportFor & " and d.branchcode = tr.branchcode and d.trndate = tr.trndate  ")
                sqlQuery.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 ")
                ' Issued statements take crdr 1, 2 or 3, and all others take 4, 5 or 6.
                If ddIssuedPaid = 1 Then
                    sqlQuery.Append(" and d.crdr in (1,2,3) ")
                Else
                    sqlQuery.Append(" and d.crdr in (4,5,6) ")
                End If
                sqlQuery.Append(" inner join ConstituentBranch CBR on tr.remconstituentBranchcode = cbr.CBrCode ")
                ' The constituent bank must match both the branch's CBCode and the bank code
                ' stored on the remittance row.
                sqlQuery.Append(" inner join ConstituentBank CB on CBR.CBCode = CB.BankCode and cb.BankCode = tr.remconstituentBankcode ")
                ' The left join keeps rows whose branch code is missing from branchmaster, with a
                ' null code and name.
                sqlQuery.Append(" left outer join branchmaster bm on bm.code =d.branchcode ")
                sqlQuery.Append(" where tr.acno between " & fromGLAcNo & " and " & ToGLAcNo)
                ' Non-head-office callers are limited to their own branch. The date range is
                ' applied in both cases.
                If mBranchCode <> HOBRANCHCODE Then
                    sqlQuery.Append(" and tr.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and tr.branchcode= " & mBranchCode)
                Else
                    sqlQuery.Append(" and tr.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' ")
                End If
                ' UNION, rather than UNION ALL, drops any row that is identical across blocks.
                sqlQuery.Append(" union ")
            End If


            If Enums.EnumClass.DataBaseTypeEnum.Oracle = DBType Then
                sqlQuery.Append(" select bm.code as BranchCode,bm.name,tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,to_char(tr.InstrumentNumber) InstrumentNumber,d.amount,d.trndate,tr.advicedate ")
            Else
                sqlQuery.Append(" select bm.code as BranchCode,bm.name,tr.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,d.crdr,tr.subtrCode ,cast(tr.InstrumentNumber as nvarchar(100)) InstrumentNumber,d.amount,d.trndate,tr.advicedate ")
            End If
            sqlQuery.Append(" from trnremitdetails tr ")
            ' GenTblName is spliced in as the table name, so this block reads Dailytransactions or
            ' the table chosen from the from date.
            sqlQuery.Append(" inner join " & GenTblName & " d on  tr.ismas= " & reportFor & " and d.branchcode = tr.branchcode and d.trndate = tr.trndate  ")
            sqlQuery.Append(" and d.auto = tr.auto and d.acno = tr.acno and d.status = 0 and d.authorised=1 ")
            If ddIssuedPaid = 1 Then
                sqlQuery.Append(" and d.crdr in (1,2,3) ")
            Else
                sqlQuery.Append(" and d.crdr in (4,5,6) ")
            End If
            sqlQuery.Append(" inner join ConstituentBranch CBR on tr.remconstituentBranchcode = cbr.CBrCode ")
            sqlQuery.Append(" inner join ConstituentBank CB on CBR.CBCode = CB.BankCode and cb.BankCode = tr.remconstituentBankcode ")
            sqlQuery.Append(" left outer join branchmaster bm on bm.code =d.branchcode ")
            sqlQuery.Append(" where tr.acno between " & fromGLAcNo & " and " & ToGLAcNo)
            If mBranchCode <> HOBRANCHCODE Then
                sqlQuery.Append(" and tr.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and tr.branchcode= " & mBranchCode)
            Else
                sqlQuery.Append(" and tr.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' ")
            End If

            ' Issued statements add realised outward bills from occ and cancelled drafts from
            ' remittransaction.
            If ddIssuedPaid = 2 Then
                sqlQuery.Append(" union ")

                If Enums.EnumClass.DataBaseTypeEnum.Oracle = DBType Then
                    ' This block has constant crdr 3 and subtrCode 'BC'. The union takes column
                    ' names from the first SELECT, so OccAmount, realisedate and occdate appear as
                    ' amount, trndate and advicedate.
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,CB.ACNo,CBR.mascode,CB.Name BankName,CBR.Name BranchName,3 crdr,'BC' subtrCode , to_char(o.OccNo)  InstrumentNumber,sendamount as OccAmount,realisedate,occdate ")
                Else
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,CB.ACNo,CBR.mascode,CB.Name BankName,CBR.Name BranchName,3 crdr,'BC' subtrCode , cast(o.OccNo as nvarchar(100)) InstrumentNumber,sendamount as OccAmount,realisedate,occdate ")
                End If
                sqlQuery.Append(" from  occ O ")
                sqlQuery.Append(" inner join ConstituentBank CB on O.Sendbankcode = CB.BankCode and CB.ismas= " & reportFor)
                sqlQuery.Append(" inner join ConstituentBranch CBR on O.Sendbranchcode = CBR.CBRCode and O.Sendbankcode = CBR.CBCode and CBR.ismas= " & reportFor)
                sqlQuery.Append(" left outer join branchmaster bm on bm.code =o.branchcode ")
                ' Only occ rows with status 7 and realised 1 are included, limited by realisedate
                ' below.
                If mBranchCode <> HOBRANCHCODE Then
                    sqlQuery.Append(" where O.status = 7 and realised=1 and O.branchcode= " & mBranchCode)
                Else
                    sqlQuery.Append(" where O.status = 7 and realised=1 ")
                End If
                sqlQuery.Append(" and realisedate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "'")

                sqlQuery.Append(" union ")

                If Enums.EnumClass.DataBaseTypeEnum.Oracle = DBType Then
                    ' Cancelled drafts get crdr 0. subtrCode comes from rt.ddbc, which the join
                    ' condition restricts to 'DD'.
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,trd.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,0 crdr,rt.ddbc subtrCode,to_char(rt.InstrumentNumber) InstrumentNumber,rt.amount,rt.trndate,rt.instrumentdate ")
                Else
                    sqlQuery.Append(" select bm.code as BranchCode,bm.name,trd.acno,CBR.mascode,CB.Name BankName,CBR.Name BranchName,0 crdr,rt.ddbc subtrCode,cast(rt.InstrumentNumber as nvarchar(100)) InstrumentNumber,rt.amount,rt.trndate,rt.instrumentdate ")
                End If
                ' A remittance is matched to its issuing detail by instrument number and alpha, by
                ' instrument date equal to the detail's trndate, by branch, and by draft code
                ' equal to the detail account.
                sqlQuery.Append(" from remittransaction rt inner join trnremitdetails trd on rt.instrumentnumber = trd.instrumentnumber and rt.instrumentdate = trd.trndate and rt.branchcode = trd.branchcode ")
                sqlQuery.Append(" and rt.instrumentalpha = trd.instrumentalpha and rt.draftcode = trd.acno and rt.ddbc = 'DD' ")
                sqlQuery.Append(" and rt.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "'")
                ' There is no WHERE clause here, so the cancellation status and branch filters are
                ' part of the join's ON condition.
                If mBranchCode <> HOBRANCHCODE Then
                    sqlQuery.Append(" and rt.iscancelauthorised=1 and rt.instrumentstatus=2 and rt.branchcode= " & mBranchCode)
                Else
                    sqlQuery.Append(" and rt.iscancelauthorised=1 and rt.instrumentstatus=2 ")
                End If

                sqlQuery.Append(" inner join ConstituentBank CB on cb.BankCode = trd.remconstituentBankcode and CB.ismas= " & reportFor)
                sqlQuery.Append(" inner join ConstituentBranch CBR on trd.remconstituentBranchcode = cbr.CBrCode and CBR.CBCode = CB.BankCode and CBR.ismas= " & reportFor)
                sqlQuery.Append(" left outer join branchmaster bm on bm.code =rt.branchcode ")


            Else
                ' Non-issued statements add inward bills from icc joined to their iccreceive rows.
                sqlQuery.Append(" union ")

                ' A null reference becomes an empty instrument number. iccDate fills both date
                ' columns, and the credit amount fills the amount column.
                sqlQuery.Append(" select bm.code as BranchCode,bm.name,CB.ACNo,CBR.mascode,CB.Name BankName,CBR.Name BranchName,3 crdr,'BC' subtrCode , " & GetIsNullForSQL() & "(o.yourreferance,'') InstrumentNumber,ir.creditamount CreditAmount,iccDate ,iccdate  ")
                ' Each icc row is matched to receipts on branch, year, type and number. A bill
                ' with several receipts yields one row per distinct receipt amount.
                sqlQuery.Append(" from  icc O inner join iccreceive ir on o.branchcode = ir.branchcode and o.iccyear = ir.billyear and o.icctype = ir.billtype and o.iccnumber = ir.iccno  ")
                sqlQuery.Append(" inner join ConstituentBank CB on O.recbank = CB.BankCode  and CB.ismas= " & reportFor)
                sqlQuery.Append(" inner join ConstituentBranch CBR on O.recbranch = CBR.CBRCode and O.recbank = CBR.CBCode  and CBR.ismas= " & reportFor)
                sqlQuery.Append(" left outer join branchmaster bm on bm.code =o.branchcode ")
                ' Only icc rows with iccindicator 7 are included, limited by iccDate below.
                If mBranchCode <> HOBRANCHCODE Then
                    sqlQuery.Append(" where O.iccindicator = 7 and O.branchcode= " & mBranchCode)
                Else
                    sqlQuery.Append(" where O.iccindicator = 7 ")
                End If
                sqlQuery.Append(" and O.iccDate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "'")
            End If
            ' The ORDER BY applies to the whole union and sorts all blocks together by mascode.
            sqlQuery.Append(" Order by mascode ")

            AddToLog("GetDailyStmOfDDUnderMASK", sqlQuery.ToString())
            dattab = OpenDataTable(sqlQuery.ToString(), "", True)
            ' No empty check is made, so a statement with zero rows is still returned as a report.
            clsReport.m_Report.Database.Tables(0).SetDataSource(dattab)

            ' This inner Try ignores any failure while setting text objects. A missing object name
            ' leaves that field as the template has it, and the report is still returned.
            Try

                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                If ddIssuedPaid = 2 Then
                    ' reportFor 1 titles the statement MASK, and any other value titles it i-MASK.
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DAILY STATEMENT of DDs/MTs Issued/Bills reliased under " & IIf(reportFor = 1, "MASK", "i-MASK")
                Else
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DAILY STATEMENT of DDs/MTs Paid/Bills got Collected under " & IIf(reportFor = 1, "MASK", "i-MASK")
                End If
                ' The footer shows the working date and the machine's current time of day in
                ' 24-hour form.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "AS on Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blnData = True
            Return clsReport.m_Report

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module name attached.
            Throw LANVOVEXError(ex, "GetDailyStmOfDDUnderMASK", g_modName, True)
        End Try
    End Function
End Class
