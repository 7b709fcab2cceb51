' Builds head-office Crystal Reports documents. Each method either formats lookup rows into a
' two-column text table through StringToRs, or runs an assembled SQL query through OpenDataTable.
' It then loads a numbered layout with clsCallReport.GetReport as PDF and binds the table to the
' first report table. Last, it fills named header and footer text objects. The ByRef blndata flag
' is True only when a report object is returned. It is set False, with Nothing returned, when
' there are no rows or the layout fails to load. Any other exception is rethrown through
' LANVOVEXError, tagged with the method name and g_modName.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.CBSAccount
Imports Solroza.Banking.CBS.CBSEnumsNConstants

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Lists return reasons as plain text lines: a rule, a heading, a rule, then one line per code.
    ''' The source is the "returnreason" select from dbHelper, optionally narrowed to the codes in
    ''' mSelection on column mfldname and ordered by Code. mStTableName is not read here.
    ''' </summary>
    Public Function ShowStRetReason(ByRef blndata As Boolean, ByVal mStTableName As String, _
                             ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                             ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DtCode As DataTable = Nothing
        Dim dbReportLayout As DataTable = Nothing
        Dim mRsObj As dControlPara = New dControlPara()
        Dim rsData As DataTable = New DataTable()
        Dim CallRep As clsCallReport = New clsCallReport()
        Dim mCondition As String
        Dim mHead As String
        Dim rowAdded As Integer
        Dim row As DataRow


        Try

            ' Same two-column shape that ShowZone fills before binding the same layout 10022, so
            ' both lists share one report design.
            rsData.Columns.Add("RecordNo", GetType(Int32))
            rsData.Columns.Add("RecordDetail", GetType(String))

            ' With mSelection "1,2" and mfldname "Code" this gives " Where Code IN (1,2)". When
            ' mSelection is empty, mCondition stays Nothing, which VB concatenates as an empty
            ' string, so every return reason is listed.
            If mSelection <> "" Then
                mCondition = " Where " & mfldname & " IN (" & mSelection & ")"
            End If
            DtCode = mRsObj.GetParaList(dbHelper.GetSelectQuery("returnreason") & "  " & mCondition & " Order By Code")

            With DtCode
                ' The heading ends in 100 trailing spaces (4 * 25), so the rule lines built from
                ' its length are wide enough to span the report line.
                mHead = GetSpace(4) & "Code" & GetSpace(2) & "Description" & GetSpace(4 * 25)
                ' Replacing the spaces of a blank string with "=" gives a rule as long as FindLen
                ' reports for the heading. One rule goes above the heading and one below it.
                StringToRs(rsData, Replace(GetSpace(CInt(FindLen(mHead))), " ", "="))
                StringToRs(rsData, mHead)
                StringToRs(rsData, Replace(GetSpace(CInt(FindLen(mHead))), " ", "="))
                For Each row In .Rows
                    ' Appending "" turns a DBNull code into an empty string before GetNumStr
                    ' formats it. Each reason then follows two spaces later on the same line.
                    mHead = GetNumStr(row("code") & "", 0, 7) & GetSpace(2) & row("reasonhead")
                    StringToRs(rsData, mHead)

                Next
            End With


            ' The three heading lines are added even when the query returns no rows, so an empty
            ' reason list still produces a report containing only the heading.
            If rsData.Rows.Count > 0 Then
                ' Layout 10022 is requested as PDF. If it cannot be loaded, no report is returned
                ' even though rows were built.
                If CallRep.GetReport(10022, RptFileTypeEnum.crptPdf, True) Then
                    CallRep.m_Report.Database.Tables(0).SetDataSource(rsData)
                    ' Failures while setting the text objects are swallowed, so a layout missing
                    ' one of these objects still returns the bound report. Any object after the
                    ' failing one keeps its design-time text.
                    Try
                        ' The title uses the passed working date, while the footer below shows the
                        ' machine's current date.
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date()
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception
                    End Try
                Else
                    blndata = False
                    Return Nothing
                End If
                blndata = True
                Return CallRep.m_Report
            Else
                blndata = False
                Return Nothing

            End If
        Catch ex As Exception
            ' The wrapped exception carries the method name so the caller can tell which report
            ' failed.
            Throw LANVOVEXError(ex, "ShowStRetReason", g_modName, True)
        Finally

            ' Cleanup runs on every path, including after the Return statements above and after
            ' the rethrow.
            If Not DtCode Is Nothing Then
                DtCode.Clear()
                DtCode.Dispose()
                DtCode = Nothing
            End If


            If Not mRsObj Is Nothing Then
                mRsObj = Nothing
            End If
            If Not rsData Is Nothing Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If
            If Not CallRep Is Nothing Then
                CallRep = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reports mobile log entries joined to the accounts of the logged customer. Rows can be
    ''' restricted by message prefix, branch, account type, customer number and account number
    ''' ranges, and start/end dates. The result is bound to layout 10046.
    ''' </summary>
    Public Function GetReportRS(ByRef blndata As Boolean, ByVal strheader As String, ByVal sel As Integer, ByVal StCustno As Double, ByVal endCustNo As Double, ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal sAcType As Integer, _
        ByVal eAcType As Integer, ByVal StAcNo As Double, ByVal endAcNo As Double, ByVal workingdate As Date, ByVal userid As String, _
        ByVal terminalid As Integer, Optional ByVal StDate As Date = #12:00:00 AM#, _
        Optional ByVal EndDate As Date = #12:00:00 AM#, Optional ByVal keyWord As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtCustomer As System.Data.DataTable
        Dim strSQL As String
        Dim CallRep As clsCallReport = New clsCallReport()


        Try
            ' mb.acno is matched against both ma.custno and AC.CustomerNumber, so each log entry
            ' yields one row per account the customer holds. The DISTINCT subquery keeps duplicate
            ' detail rows from multiplying them further. GetIsNullForSQL supplies the database's
            ' null-replacement function, so a missing sentstatus reads as 0.
            strSQL = "select mb.*,AC.BranchCode, Ac.AcNo as AcNo1, AC.Name as AcName, AC.CurrencyCode as AcCurrency, AT.AlphaCode, AC.CustomerNumber," & GetIsNullForSQL() & "(ma.sentstatus,0) sentstatus from mobilelog mb inner join " + _
                        "(select distinct mobilelogauto,custno,acno,mobileno,sentstatus from mobilelogDetails) ma on mb.auto = ma.mobilelogauto and mb.acno = ma.custno  , Accounts AC, AccountType AT   where  AC.CurrencyCode = AT.CurrencyCode and  mb.acno = Ac.CustomerNumber and ac.AcType = AT.Code  "

            ' Each prefix includes its trailing space so short codes do not match longer ones. For
            ' example, a message starting "BR 12" gives "BR" for substring(1,2), which does not
            ' equal "B ". "ALL" ORs every known prefix together. An empty or unrecognised keyWord
            ' adds no message filter at all.
            Select Case keyWord
                Case "B"
                    strSQL = strSQL & " and substring(mb.smsrec,1,2) = 'B '"
                Case "M"
                    strSQL = strSQL & " and substring(mb.smsrec,1,2) = 'M '"
                Case "C"
                    strSQL = strSQL & " and substring(mb.smsrec,1,2) = 'C '"
                Case "ATM"
                    strSQL = strSQL & " and substring(mb.smsrec,1,4) = 'ATM '"
                Case "BR"
                    strSQL = strSQL & " and substring(mb.smsrec,1,3) = 'BR '"
                Case "FD"
                    strSQL = strSQL & " and substring(mb.smsrec,1,3) = 'FD '"
                Case "E"
                    strSQL = strSQL & " and substring(mb.smsrec,1,2) = 'E '"
                Case "ALL"
                    strSQL = strSQL & " and ((substring(mb.smsrec,1,2) = 'B ') or (substring(mb.smsrec,1,2) = 'M ') or (substring(mb.smsrec,1,2) = 'C ') or (substring(mb.smsrec,1,4) = 'ATM ') " & _
                                " or (substring(mb.smsrec,1,3) = 'BR ') " & _
                                " or (substring(mb.smsrec,1,3) = 'FD ') " & _
                                "  or (substring(mb.smsrec,1,2) = 'E ')) "

            End Select


            ' Each range filter is applied only when both bounds are above zero. BETWEEN includes
            ' both ends, so branches 2 and 5 select 2, 3, 4 and 5, while 0 and 5 apply no branch
            ' filter.
            If mlngStBranch > 0 AndAlso mlngEnBranch > 0 Then
                strSQL = strSQL & " And AC.branchcode between " & mlngStBranch & " And " & mlngEnBranch
            End If
            If sAcType > 0 AndAlso eAcType > 0 Then
                strSQL = strSQL & " And AC.actype between " & sAcType & " And " & eAcType
            End If
            If StCustno > 0 AndAlso endCustNo > 0 Then
                strSQL = strSQL & " And AC.CustomerNumber between " & StCustno & " And " & endCustNo
            End If
            If StAcNo > 0 AndAlso endAcNo > 0 Then
                strSQL = strSQL & " And AC.AcNo between " & StAcNo & " And " & endAcNo
            End If
            ' The optional dates default to midnight of Date.MinValue, so an omitted date skips
            ' its filter. A supplied StDate keeps entries starting on or after it, and EndDate
            ' keeps entries ending on or before it.
            If StDate <> Date.MinValue Then
                strSQL = strSQL & " And mb.StartDate >= '" & Me.GetDateStringForSQL(StDate, False) & "' "
            End If
            If EndDate <> Date.MinValue Then
                strSQL = strSQL & " And mb.EndDate <= '" & Me.GetDateStringForSQL(EndDate, False) & "' "
            End If

            ' Sorting by customer, then account, then start date groups each customer's log
            ' entries together in the output.
            strSQL = strSQL & " Order By AC.CustomerNumber, AC.AcNo, mb.StartDate "

            ' The full statement is logged before it runs, so the exact filters used can be
            ' checked later.
            Me.AddToLog("GetReportRS", strSQL)

            ' No rows means no report: the layout is never loaded and the caller sees blndata
            ' False.
            dtCustomer = OpenDataTable(strSQL, "", True)
            If dtCustomer.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            If CallRep.GetReport(10046, RptFileTypeEnum.crptPdf, True) Then
                ' Held once so the three text-object lookups below do not each go back through
                ' m_Report.
                Dim reportDefinition As CrystalDecisions.CrystalReports.Engine.ReportDefinition = CallRep.m_Report.ReportDefinition
                CallRep.m_Report.Database.Tables(0).SetDataSource(dtCustomer)
                Try
                    CType(reportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strheader
                    ' Here the footer shows the passed working date, not the machine date used by
                    ' the text-list reports.
                    CType(reportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date : " & workingdate
                    CType(reportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return CallRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReportRS", g_modName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds an interest statement from type 21 transactions that are not status 1. It reads both
    ''' Monthlytransactions and DailyTransactions, within inclusive date and account-number ranges
    ''' that are always applied. pCrdr 0 selects crdr 6 on base types 3, 4 and 5; any other value
    ''' selects crdr 3 on base types 2 to 5. pDetSum 0 returns individual entries for layout 10059;
    ''' any other value returns per-account sums for layout 9199.
    ''' </summary>
    Public Function GetInterestStmt(ByRef blndata As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date, ByVal pStAcNo As Double, ByVal pEndAcNo As Double, ByVal workingdate As Date, ByVal terminalid As Integer, ByVal userid As String, Optional ByVal pCrdr As Integer = 0, Optional ByVal pDetSum As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim Dt As DataTable = Nothing
        Dim strSQL As String
        Dim repno As Int32
        Dim CallRep As clsCallReport = New clsCallReport()

        Try

            If pDetSum = 0 Then
                If pCrdr = 0 Then
                    strSQL = " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " & _
                                " from Monthlytransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo

                    ' UNION ALL keeps every row from both tables, with no duplicate removal.
                    strSQL = strSQL & " UNION ALL "

                    strSQL = strSQL & " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " & _
                                " from DailyTransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                " "
                Else
                    strSQL = " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " & _
                                " from Monthlytransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (2,3,4,5) and d.type in (21) and d.crdr = 3 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo

                    strSQL = strSQL & " UNION ALL "

                    strSQL = strSQL & " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " & _
                                " from DailyTransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (2,3,4,5) and d.type in (21) and d.crdr = 3 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                " "
                End If
                ' The ORDER BY sorts the combined union result. For Oracle the unqualified result
                ' column name is used, and for other databases the alias-qualified d.TrnDate.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strSQL = strSQL & " Order By TrnDate "
                Else
                    strSQL = strSQL & " Order By d.TrnDate "
                End If
            Else
                If pCrdr = 0 Then
                    strSQL = " select a.CurrencyCode, a.acno, a.name , Sum(d.amount) as amount  " & _
                                " from Monthlytransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                "  Group by a.CurrencyCode, a.acno, a.name "
                    ' Each half is grouped separately, so an account with matching transactions in
                    ' both tables appears as two summed rows, one per table, rather than one
                    ' total.
                    strSQL = strSQL & " UNION ALL "

                    strSQL = strSQL & " select a.CurrencyCode, a.acno, a.name,Sum(d.amount) as amount " & _
                                " from DailyTransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                "   Group by a.CurrencyCode, a.acno, a.name "
                Else
                    strSQL = " select a.CurrencyCode, a.acno, a.name , Sum(d.amount) as amount " & _
                                " from Monthlytransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (2,3,4,5) and d.type in (21) and d.crdr = 3 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                "  Group by a.CurrencyCode, a.acno, a.name "
                    strSQL = strSQL & " UNION ALL "

                    strSQL = strSQL & " select a.CurrencyCode, a.acno, a.name,Sum(d.amount) as amount " & _
                                " from DailyTransactions d, Accounts A" & _
                                " where d.AcNo = A.AcNo " & _
                                " and A.BaseType in (2,3,4,5) and d.type in (21) and d.crdr = 3 " & _
                                " and d.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " & _
                                " and '" & GetDateStringForSQL(pEndDt, False) & "' and d.status <> 1 " & _
                                " and a.acno between " & pStAcNo & " and " & pEndAcNo & _
                                "   Group by a.CurrencyCode, a.acno, a.name "
                End If

                ' Same Oracle rule as the detail branch: the combined summary rows are ordered by
                ' the bare Acno column name.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strSQL = strSQL & " Order By Acno "
                Else
                    strSQL = strSQL & " Order By a.Acno "
                End If
            End If
            Me.AddToLog("GetInterestStmt", strSQL)

            ' An empty result sets blndata False before any layout is loaded.
            Dt = OpenDataTable(strSQL, "", True)
            If Dt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The layout must match the query shape. 10059 receives the date and particulars
            ' columns; 9199 receives only currency, account, name and summed amount.
            If pDetSum = 0 Then
                repno = 10059
            Else
                repno = 9199
            End If

            If CallRep.GetReport(repno, RptFileTypeEnum.crptPdf, True) Then
                CallRep.m_Report.Database.Tables(0).SetDataSource(Dt)
                Try
                    ' The title repeats the requested periods and account range using VB's default
                    ' conversions to text.
                    CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Interest Statement between Period " & pStDt & " to " & pEndDt & " A/c No Between " & pStAcNo & " to " & pEndAcNo
                    ' The branch heading comes from the shared gStrRepHeader value, not from a
                    ' parameter.
                    CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(CallRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & workingdate
                    CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id " & userid & "/" & terminalid
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return CallRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestStmt", g_modName, True)
        Finally
            ' The table is cleared and released on every exit path, including after a return or
            ' rethrow.
            If Not Dt Is Nothing Then
                Dt.Clear()
                Dt.Dispose()
                Dt = Nothing
            End If
            If Not CallRep Is Nothing Then
                CallRep = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same text-list pattern as ShowStRetReason, applied to the "Zones" select. The differences
    ''' are fixed 60-character rules and a check on DtCode. When the query returns Nothing or no
    ''' rows, no heading is written, so the method returns Nothing with blndata False.
    ''' </summary>
    Public Function ShowZone(ByRef blndata As Boolean, ByVal mStTableName As String, _
                             ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                             ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DtCode As DataTable = Nothing
        Dim dbReportLayout As DataTable = Nothing
        Dim mRsObj As dControlPara = New dControlPara()
        Dim rsData As DataTable = New DataTable()
        Dim TxtLen, ctr As Int32
        Dim CallRep As clsCallReport = New clsCallReport()
        Dim mCondition As String = ""
        Dim mHead As String
        Dim rowAdded As Integer
        Dim row As DataRow

        Try

            rsData.Columns.Add("RecordNo", GetType(Int32))
            rsData.Columns.Add("RecordDetail", GetType(String))

            If mSelection <> "" Then
                ' As in ShowStRetReason, mSelection is inserted into an IN list on column
                ' mfldname. Here mCondition starts as an empty string rather than Nothing.
                mCondition = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If
            DtCode = mRsObj.GetParaList(dbHelper.GetSelectQuery("Zones") & "  " & mCondition & " Order By Code")
            If Not IsNothing(DtCode) Then
                If DtCode.Rows.Count > 0 Then
                    ctr = 0
                    ' Fixed width: 60 spaces turned into 60 "=" characters, independent of the
                    ' heading's length.
                    StringToRs(rsData, Replace(GetSpace(60), " ", "="))
                    mHead = " Code       Name"
                    StringToRs(rsData, mHead)
                    StringToRs(rsData, Replace(GetSpace(60), " ", "="))
                    For Each row In DtCode.Rows
                        ' When a row's code is DBNull, mHead is not rebuilt, so the line added
                        ' below repeats the previous line. For the first row that repeated line is
                        ' the " Code       Name" heading.
                        If Not IsDBNull(row("code")) Then
                            ' The zone name starts 10 spaces (4 + 6) after the formatted code.
                            ' Appending "" turns a DBNull name into an empty string.
                            mHead = GetNumStr(row("code") & "", 0, 4) & GetSpace(4 + 6) & row("Name") & ""
                        End If
                        StringToRs(rsData, mHead)
                    Next
                End If
            End If

            ' rsData is empty only when the zone query returned nothing. That case skips layout
            ' loading and reports no data.
            If rsData.Rows.Count > 0 Then
                If CallRep.GetReport(10022, RptFileTypeEnum.crptPdf, True) Then
                    CallRep.m_Report.Database.Tables(0).SetDataSource(rsData)
                    Try
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date()
                        CType(CallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception
                    End Try
                Else
                    blndata = False
                    Return Nothing
                End If
                blndata = True
                Return CallRep.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            ' Wrapped with "ShowZone" so the failing report can be identified by the caller.
            Throw LANVOVEXError(ex, "ShowZone", g_modName, True)
        Finally
            If Not DtCode Is Nothing Then
                DtCode.Clear()
                DtCode.Dispose()
                DtCode = Nothing
            End If
            If Not mRsObj Is Nothing Then
                mRsObj = Nothing
            End If
            If Not rsData Is Nothing Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If
            If Not CallRep Is Nothing Then
                CallRep = Nothing
            End If
        End Try
    End Function
End Class
