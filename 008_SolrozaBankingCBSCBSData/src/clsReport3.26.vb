' Builds Crystal report documents from SQL and stages transaction rows into a work table.
' GetCashDraftDtl compares the date range with the working date to choose a transaction source:
' the daily table, one month table, a union of the two, or a time-stamped table copied from
' Monthlytransactions. It then joins that source to remittance details for DD entries and binds
' the rows to report 13507. GetTransPromoSentSMSReport builds an alert query with a per-database
' single-account lookup and a minute-level time window, then fills report 13515. CreateUnionForTrn
' recreates a named table and fills it from the first-month table, each per-month table and the
' daily table.
Option Strict Off
Option Explicit On

Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsReport3
    Inherits clsCommon
    ''' <summary>
    ''' Returns the report with data bound, or Nothing when the template fails to load or no row
    ''' matches. blnData is set only on the empty and success paths.
    ''' </summary>
    Public Function GetCashDraftDtl(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal Fromacname As String, ByVal toacname As String, ByVal Comm As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pFDDNo As Integer = 0, Optional ByVal pTDDNo As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim TrnTableName As String
        Dim RS As New DataTable
        Dim rWhere As String
        Dim clsReport As New clsCallReport
        Dim pDateTime As String = Nothing

        Try

            If clsReport.GetReport(13507, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = False Then Return Nothing

            ' Source choice: a range of only the working date reads Dailytransactions. Say the
            ' working date is 15 Mar. A range of 1 Mar to 10 Mar reads only March's month table. A
            ' range of 1 Mar to 15 Mar unions March's table with the daily table. A range of 20
            ' Feb to 15 Mar goes to the Else branch.
            If FromDate = mworkingdate And ToDate = mworkingdate Then
                TrnTableName = " (select acno,branchcode,trndate,auto,status,crdr,authorised,amount from Dailytransactions) "
            ElseIf FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year And ToDate <> mworkingdate Then
                TrnTableName = " (select acno,branchcode,trndate,auto,status,crdr,authorised,amount from " & GetTrnMonthTableName(FromDate, True) & " ) "
            ElseIf FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year And ToDate = mworkingdate Then
                ' UNION, not UNION ALL, so a row present in both the month table and the daily
                ' table appears once in the source.
                TrnTableName = " (select acno,branchcode,trndate,auto,status,crdr,authorised,amount from " & GetTrnMonthTableName(FromDate, True) & " union "
                TrnTableName &= " select acno,branchcode,trndate,auto,status,crdr,authorised,amount from Dailytransactions) "
            Else
                ' For ranges that cross months, matching rows are copied from Monthlytransactions
                ' into a table named from the current time to hundredths of a second plus the
                ' AM/PM marker. The copy is already filtered on account range, branch, status 0,
                ' crdr 1 and authorised 1.
                Select Case DBType
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        pDateTime = "tmpCashDraftDtl" & Now.ToString("HHmmssfftt")
                        TrnTableName = pDateTime
                        SQL = " create table " & TrnTableName & " as select acno,branchcode,trndate,auto,status,crdr,authorised,amount " & _
                                " from Monthlytransactions where acno between " & FromACNo & " and " & ToACNo & " and branchcode=" & mbranchcode & _
                                " and TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & _
                                "' and status= 0 and crdr=1 and authorised=1 "
                        ExecuteQuery(SQL, True, 180)
                    Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                        ' The # prefix makes a SQL Server local temporary table, which exists only
                        ' for its session, so the later select depends on running on the same
                        ' connection.
                        pDateTime = "#tmpCashDraftDtl" & Now.ToString("HHmmssfftt")
                        TrnTableName = pDateTime
                        SQL = " select acno,branchcode,trndate,auto,status,crdr,authorised,amount into " & TrnTableName & " from Monthlytransactions" & _
                                  " where acno between " & FromACNo & " and " & ToACNo & " and branchcode=" & mbranchcode & _
                                  " and TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & _
                                  "' and status= 0 and crdr=1 and authorised=1 "
                        ExecuteQuery(SQL, False, 180)
                End Select

                ' When the range ends on the working date, Dailytransactions rows are unioned with
                ' the copied table, just as in the same-month case.
                If ToDate = mworkingdate Then
                    TrnTableName = " (select acno,branchcode,trndate,auto,status,crdr,authorised,amount from " & TrnTableName & " union "
                    TrnTableName &= " select acno,branchcode,trndate,auto,status,crdr,authorised,amount from Dailytransactions) "
                End If
            End If

            ' The instrument-number filter applies only when pFDDNo is nonzero. Otherwise rWhere
            ' stays Nothing, and & treats it as an empty string.
            If pFDDNo <> 0 Then
                rWhere = " and t.InstrumentNumber between " & pFDDNo & " and " & pTDDNo & " "
            End If

            ' Source rows are matched to trnremitdetails on account, branch, date and auto. Only
            ' SubTrCode DD, compared in upper case, is kept, within the date and account range.
            ' The issuing bank and branch names come from correlated subqueries, so a missing
            ' constituent match yields a null name rather than dropping the row.
            SQL = " select d.acno,d.amount,t.commission,d.trndate " & _
                  " ,T.Favouring,T.RemmiterName,(Select Name From ConstituentBank Where bankcode = t.RemConstituentBankCode)as IssueBank , (Select Name From ConstituentBranch Where cbrcode = t.RemConstituentBranchCode and cbcode = t.RemConstituentBankCode )as IssueBrach,t.InstrumentNumber  " & _
                  " from " & TrnTableName & " d" & _
                  " inner join trnremitdetails t on d.acno = t.acno" & _
                  " and d.branchcode = t.branchcode" & _
                  " and d.trndate = t.trndate and d.auto = t.auto " & _
                  " and d.status= 0 and d.crdr=1 and d.authorised=1 " & _
                  " WHERE UPPER(t.SubTrCode) = 'DD'" & _
                  " and t.TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & _
                  "' and  t.Acno between " & FromACNo & " and " & ToACNo & " and t.branchcode=" & mbranchcode & rWhere

            With clsReport

                ' The title uses the default Date-to-string conversion, so its date format follows
                ' the current culture.
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = " Cash DD Report  For The Period Of  " & FromDate.Date & " To " & ToDate.Date & "From A/C No " & FromACNo & "( " & Fromacname & " )" & " To " & ToACNo & "( " & toacname & " )" & " As on " & mworkingdate

            End With

            AddToLog("GetCashDraftDtl", SQL)

            RS = OpenDataTable(SQL, "", True)

            If RS.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The whole result table is bound to the report's first database table.
            clsReport.m_Report.Database.Tables(0).SetDataSource(RS)

            'Header section
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), TextObject).Text = gStrRepHeader
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("UserId"), TextObject).Text = userid & " / " & terminalid
            CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

            blnData = True
            GetCashDraftDtl = clsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDraftDtl", g_modName, True)
        Finally
            ' Finally runs on the success, empty and error paths. On Oracle it drops the
            ' time-stamped table. pDateTime is set only in the branch that creates such a table;
            ' otherwise the name falls back to TrnTableName. Other databases close the connection
            ' instead, which also ends any # temporary table.
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    DropTableExist(If(pDateTime, TrnTableName), True)
                Case Else
                    cnClose()
            End Select
        End Try
    End Function

    ''' <summary>
    ''' Lists sent alerts in a date-time window. An alert is labelled Promotional when AP.MSGType is
    ''' 1 or AlertType is 57, and Transactional otherwise. The method returns Nothing when the
    ''' template fails to load or no row matches.
    ''' </summary>
    Public Function GetTransPromoSentSMSReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal mFromAcNo As Long, ByVal mToAcNo As Long, ByVal detSumm As Short, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal mFDate As Date, ByVal mTdate As Date, ByVal mFTime As Object, ByVal mTTime As Object, ByVal mUnMark As Short, ByVal mRepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsReport As New clsCallReport
        Dim RS As DataTable
        Dim SB As New StringBuilder
        Try
            If clsReport.GetReport(13515, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = False Then Return Nothing

            ' The CTE tAC pairs each customer's accounts with the account type's AlphaCode. It is
            ' used only to pick one account per customer for display.
            SB.Append(" with tAC as (select AC.customernumber,AC.Acno,AC.BranchCode,AT.AlphaCode AcDescr  ")
            SB.Append(" from Accounts AC inner join AccountType AT on AC.CurrencyCode = AT.CurrencyCode and AC.BaseType = AT.BaseType and AC.AcType = AT.Code) ")
            SB.Append(" select A.EntryDate,A.SMSSentDate,A.CustomerNumber ")
            ' Picks one account per customer with TOP 1 on SQL Server or rownum < 2 on Oracle.
            ' With no ORDER BY, which account is chosen isn't fixed.
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    SB.Append(" ,(select top 1 acno from tAC where customernumber = A.CustomerNumber) AcNo ")
                    SB.Append(" ,(select top 1 BranchCode from tAC where customernumber = A.CustomerNumber) BranchCode ")
                    SB.Append(" ,(select top 1 AcDescr from tAC where customernumber = A.CustomerNumber) AcDescr ")
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    SB.Append(" ,(select acno from tAC where customernumber = A.CustomerNumber and rownum < 2) AcNo ")
                    SB.Append(" ,(select BranchCode from tAC where customernumber = A.CustomerNumber and rownum < 2) BranchCode ")
                    SB.Append(" ,(select AcDescr from tAC where customernumber = A.CustomerNumber and rownum < 2) AcDescr ")
            End Select
            SB.Append(" ,A.MobileNumber,A.SentStatus,case when (AP.MSGType=1 or AP.AlertType=57) then 'Promotional' else 'Transactional' end SMSType")
            SB.Append(" from alerts A ")
            SB.Append(" inner join AlertParametersNew AP on  A.AlertType= AP.AlertType ")
            ' mUnMark 1 keeps transactional alerts and 0 keeps promotional ones. Each join
            ' condition matches the SMSType CASE, so the filtered rows carry the expected label. A
            ' value of 2, or any other value, adds no filter.
            If mUnMark = 1 Then 'Transactional
                SB.Append(" and (AP.MSGType<>1 and AP.AlertType<>57) ")
            ElseIf mUnMark = 0 Then 'Promotional
                SB.Append(" and (AP.MSGType=1 or AP.AlertType=57) ")
            ElseIf mUnMark = 2 Then 'All

            End If
            ' These are inner joins, so an alert whose account, account type or customer row is
            ' absent is dropped. The account-type range is applied on AT.Code.
            SB.Append(" inner join Accounts AC on A.AcNo = AC.AcNo ")
            SB.Append(" inner join AccountType AT on AC.AcType = AT.Code and AC.Basetype = AT.Basetype and AC.CurrencyCode = AT.CurrencyCode ")
            SB.Append(" and AT.Code between " & sAcType & " and " & eAcType)
            SB.Append(" inner join customer C on A.Customernumber = C.Code ")
            ' The window starts at second :00 of the from-minute and ends at second :59 of the
            ' to-minute. For example, 09:00 to 17:30 covers 09:00:00 through 17:30:59. Oracle
            ' parses the text with to_date using an invariant yyyy-MM-dd date.
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    SB.Append(" and A.SMSSentDate between '" & GetDateStringForSQL(mFDate, False) & " " & GetTimeStringForSQL(mFTime) & ":00' " & " and '" & GetDateStringForSQL(mTdate, False) & " " & GetTimeStringForSQL(mTTime) & ":59' ")
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    SB.Append(" and A.SMSSentDate between to_date('" & mFDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " " & GetTimeStringForSQL(mFTime) & ":00','yyyy-mm-dd hh24:mi:ss') " & " and to_date('" & mTdate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " " & GetTimeStringForSQL(mTTime) & ":59','yyyy-mm-dd hh24:mi:ss') ")
            End Select
            SB.Append(" and A.Customernumber between " & mlngStCustNo & " and " & mlngEnCustNo)
            ' The account range applies only when both bounds are positive. A zero on either side
            ' leaves accounts unfiltered.
            If mFromAcNo > 0 And mToAcNo > 0 Then
                SB.Append(" and A.ACNO between " & mFromAcNo & " and " & mToAcNo)
            End If
            ' The head-office branch code unlocks a range of customer branches, while any other
            ' branch sees only its own. The filter is on the customer's branch, not the account's.
            If mBranchCode = HOBRANCHCODE Then
                SB.Append(" and C.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
            Else
                SB.Append(" and C.branchcode = " & mBranchCode)
            End If
            SB.Append(" order by A.entrydate, A.customernumber ")

            RS = OpenDataTable(SB.ToString, "", True)
            AddToLog("GetTransPromoSentSMSReport", SB.ToString)
            ' On an empty result, Exit Function leaves the return value as Nothing.
            If RS.Rows.Count <= 0 Then blndata = False : Exit Function


            clsReport.m_Report.Database.Tables(0).SetDataSource(RS)

            ' This inner Try swallows errors from a missing text object or formula, so the report
            ' is still returned with data bound. Under Option Strict Off, detSumm is implicitly
            ' converted to the formula text.
            Try
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid

                clsReport.m_Report.DataDefinition.FormulaFields("DetSumm").Text = detSumm
            Catch ex As Exception

            End Try

            blndata = True
            GetTransPromoSentSMSReport = clsReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransPromoSentSMSReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Accepts anything CDate can convert, such as a Date or a time string, and formats it as
    ''' 24-hour HH:mm. For example, 2:05 PM becomes "14:05". A value CDate can't convert throws
    ''' InvalidCastException.
    ''' </summary>
    Private Shared Function GetTimeStringForSQL(ByVal pTime As Object) As String
        Return CDate(pTime).ToString("HH:mm", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Copies rows with status 0 and authorised 1 for one branch, excluding vouchertype 1054, into
    ''' strTmpTableName. It returns True on completion, and errors propagate to the caller. Table
    ''' lookups go through Sysobjects, and the DDL uses SELECT INTO and identity.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mBranchcode As Integer, strTmpTableName As String) As Boolean

        Dim sqlstr As String
        Dim UnionTrnTableName As String
        Dim RS As New DataTable
        Dim FirstTrnTableName As String = ""
        Dim FirstTrntilldate As Date
        Dim WorkingDate As Date
        Dim clsDB As New dLoanDetails

        WorkingDate = GetWorkingDate(mBranchcode)

        ' An existing table with this name is dropped first, because SELECT INTO must create the
        ' table itself.
        RS = clsDB.OpenDataTable("Select * From Sysobjects where Name = '" & strTmpTableName & "'", RS, "", False)
        If RS.Rows.Count > 0 Then ExecuteQuery("Drop TABLE " & strTmpTableName & "", False, 180)

        ' WHERE 1=2 copies the daily table's column layout with no rows. The identity column added
        ' next numbers inserted rows 1, 2, 3… in insert order.
        ExecuteQuery("SELECT trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf into " & strTmpTableName & " From DAILYTRANSACTIONS WHERE 1=2", False, 180)
        ExecuteQuery("alter table " & strTmpTableName & " add auto int identity(1,1)", False, 180)
        If RS IsNot Nothing Then RS.Rows.Clear() : RS.Clear() : RS = Nothing

        ' The first row of BankParameters names the first-month table and its last date. If that
        ' table exists, its rows from that date onward are copied. mFromDate is then moved to the
        ' following day, replacing the caller's start date.
        RS = clsDB.OpenDataTable("Select * From BankParameters ", RS, "", False)
        If RS.Rows.Count > 0 Then
            FirstTrntilldate = RS.Rows(0).Item("FirstMthtrnLastTrndate")
            FirstTrnTableName = RS.Rows(0).Item("FirstMthTrntableName")
            If RS IsNot Nothing Then RS.Rows.Clear() : RS.Clear() : RS = Nothing

            RS = clsDB.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & FirstTrnTableName & "'", RS, "", False)
            If RS.Rows.Count > 0 Then
                sqlstr = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & FirstTrnTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054  and branchcode = " & mBranchcode & " and trndate >='" & GetDateStringForSQL(FirstTrntilldate, False) & "'"
                ExecuteQuery(sqlstr, False, 180)
                mFromDate = DateAdd(DateInterval.Day, 1, FirstTrntilldate)
            End If
        End If

        ' Each pass builds a name such as TrnMar followed by the year, using the culture's
        ' abbreviated month name. Months with no table are skipped. Whole month tables are copied
        ' with no date filter. The next pass starts on the first of the next month. For example, a
        ' range of 15 Mar to 10 May visits March, April and May, then stops because 1 Jun is past
        ' 10 May.
        Do Until mFromDate > mToDate
            UnionTrnTableName = "Trn" & MonthName(Month(mFromDate), True) & Year(mFromDate)
            If RS IsNot Nothing Then RS.Rows.Clear() : RS.Clear() : RS = Nothing
            RS = clsDB.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & UnionTrnTableName & "'", RS, "", False)
            If RS.Rows.Count > 0 Then
                sqlstr = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & UnionTrnTableName & " where status = 0 and authorised = 1 and vouchertype <> 1054 and branchcode = " & mBranchcode
                ExecuteQuery(sqlstr, False, 180)
            End If
            mFromDate = DateAdd(DateInterval.Month, 1, New Date(mFromDate.Year, mFromDate.Month, 1))
        Loop

        ' The daily table is added only when mToDate equals the branch working date from
        ' GetWorkingDate.
        If mToDate = WorkingDate Then
            sqlstr = " INSERT INTO " & strTmpTableName & " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf From " & "dailytransactions" & " where status = 0 and authorised = 1 and vouchertype <> 1054 and branchcode = " & mBranchcode
            ExecuteQuery(sqlstr, False, 180)
        End If

        ' The key is added after all inserts, and its name is derived from the table name. Because
        ' Auto is an identity value, the (Auto, acno, trndate) key cannot collide across the
        ' unioned sources.
        Me.ExecuteQuery("alter table " & strTmpTableName & " add constraint pk_" & strTmpTableName & " primary key (Auto, acno, trndate)", False, 180)

        CreateUnionForTrn = True

    End Function

End Class
