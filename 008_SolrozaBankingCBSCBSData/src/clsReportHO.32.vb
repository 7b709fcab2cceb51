' Builds Crystal Reports documents for head-office reporting: large cash transaction reports, SMS
' enquiry status lists and e-banking or touchscreen login history. GetLCTRRepGB receives an
' already prepared DataTable, while the enquiry and login reports build their own SQL and run it
' through OpenDataTable. Each report function then loads a numbered template through
' clsCallReport, binds the rows to the template's first table and fills page-header text objects.
' GetTotals merges per-date transaction rows into a totals table for large-amount screening, and
' GetSubQueryForLang builds a language-fallback SQL subquery. Failures are rewrapped through
' LANVOVEXError, while errors in setting header text are swallowed so the report is still
' returned.
Imports System.Data.OracleClient
Imports System.Text
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Screens each account's transactions in dt1 against a USD threshold and writes qualifying
    ''' totals into dtFinal. A row's date is combined with the next later date found in dtDates, and
    ''' amounts are summed per account over both days. For example, with dblAmt 10000, if account 5
    ''' has 6000 USD on 01/Jan and 5000 USD on 02/Jan, and 02/Jan is the next date, the sum is
    ''' 11000. One final row dated 01/Jan is then written, and both source rows are marked used so
    ''' the 02/Jan row is not counted again.
    ''' </summary>
    Private Sub GetTotals(ByRef dtFinal As DataTable, ByRef dtDates As DataTable, ByRef dt1 As DataTable, ByVal dblAmt As Decimal)

        Dim blnAdd As Boolean
        Dim drFinal As DataRow
        Dim drTemp() As DataRow
        ' These are held as Object because Compute returns DBNull when no rows match. Val then
        ' turns that into 0.
        Dim dblAmt1 As Object
        Dim dblAmtAFN1 As Object
        Dim dblAmtUSD1 As Object
        Dim startDate As Object
        Dim j As Integer
        Dim k As Integer
        Try

            For j = 0 To dt1.Rows.Count - 1
                ' This finds the earliest date in dtDates strictly after this row's date. If there
                ' is none, the result is not a date and only the row's own date is summed.
                startDate = dtDates.Compute("Min(TrnDate)", "trndate>'" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "'")
                blnAdd = False

                ' Rows already folded into an earlier total are skipped, so each transaction
                ' counts toward at most one final row.
                If dt1.Rows(j)("isUsed").ToString = "1" Then
                    Continue For
                End If
                ' An existing final row for the same date, account and credit/debit side is
                ' overwritten instead of duplicated.
                drTemp = dtFinal.Select("trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' and AcNo=" & dt1.Rows(j)("AcNo") & " and crdr = " & dt1.Rows(j)("crdr"))
                'If it is not there in the final table then add new row to the final table 
                If drTemp.Length = 0 Then
                    drFinal = dtFinal.NewRow
                    blnAdd = True
                Else
                    drFinal = drTemp(0)
                End If
                ' Unlike the dtFinal lookup, these sums match on date and account only, so credit
                ' and debit amounts are added together.
                If IsDate(startDate) Then
                    dblAmt1 = dt1.Compute("SUM(amount)", "(trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' or trndate='" & CDate(startDate).ToString("dd/MMM/yyyy", usCulture) & "') and AcNo=" & dt1.Rows(j)("AcNo"))
                    dblAmtAFN1 = dt1.Compute("SUM(AFNamt)", "(trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' or trndate='" & CDate(startDate).ToString("dd/MMM/yyyy", usCulture) & "') and AcNo=" & dt1.Rows(j)("AcNo"))
                    dblAmtUSD1 = dt1.Compute("SUM(USDamt)", "(trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' or trndate='" & CDate(startDate).ToString("dd/MMM/yyyy", usCulture) & "') and AcNo=" & dt1.Rows(j)("AcNo"))

                Else
                    dblAmt1 = dt1.Compute("SUM(amount)", "trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' and AcNo=" & dt1.Rows(j)("AcNo"))
                    dblAmtAFN1 = dt1.Compute("SUM(AFNamt)", "trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' and AcNo=" & dt1.Rows(j)("AcNo"))
                    dblAmtUSD1 = dt1.Compute("SUM(USDamt)", "trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' and AcNo=" & dt1.Rows(j)("AcNo"))
                End If

                ' Concatenating with an empty string turns DBNull into "", which Val reads as 0.
                dblAmt1 = Val(dblAmt1 & "")
                dblAmtAFN1 = Val(dblAmtAFN1 & "")
                dblAmtUSD1 = Val(dblAmtUSD1 & "")

                ' The threshold is tested only on the USD total. Below it, a newly created row is
                ' never added, and no source rows are marked.
                If dblAmtUSD1 >= dblAmt Then
                    ' Descriptive fields are copied from the current row, while the three amount
                    ' columns take the combined sums.
                    drFinal.Item("Acno") = dt1.Rows(j)("Acno")
                    drFinal.Item("TrnDate") = dt1.Rows(j)("TrnDate")
                    drFinal.Item("CrDr") = dt1.Rows(j)("CrDr")
                    drFinal.Item("amount") = dblAmt1
                    drFinal.Item("AcCurrency") = dt1.Rows(j)("AcCurrency")
                    drFinal.Item("TrnCurrency") = dt1.Rows(j)("TrnCurrency")
                    drFinal.Item("AFNamt") = dblAmtAFN1
                    drFinal.Item("USDamt") = dblAmtUSD1
                    drFinal.Item("rep") = dt1.Rows(j)("rep")
                    drFinal.Item("Particulars") = dt1.Rows(j)("Particulars")
                    drFinal.Item("operator") = dt1.Rows(j)("operator")
                    drFinal.Item("Supervisor") = dt1.Rows(j)("Supervisor")
                    drFinal.Item("tdbatchnumber") = dt1.Rows(j)("tdbatchnumber")
                    drFinal.Item("auto") = dt1.Rows(j)("auto")
                    drFinal.Item("transactioncode") = dt1.Rows(j)("transactioncode")

                    ' A new row from NewRow is detached until it is added here. A row reused from
                    ' drTemp is already in the table.
                    If blnAdd = True Then
                        dtFinal.Rows.Add(drFinal)

                    End If

                    ' This reselects exactly the rows that fed the sums, so that marking them used
                    ' matches what was totalled.
                    If IsDate(startDate) Then
                        drTemp = dt1.Select("(trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' or trndate='" & CDate(startDate).ToString("dd/MMM/yyyy", usCulture) & "') and AcNo=" & dt1.Rows(j)("AcNo"))
                    Else
                        drTemp = dt1.Select("trndate='" & CDate(dt1.Rows(j)("trndate")).ToString("dd/MMM/yyyy", usCulture) & "' and AcNo=" & dt1.Rows(j)("AcNo"))
                    End If

                    For k = 0 To drTemp.Length - 1
                        drTemp(k).Item("isUsed") = 1
                    Next

                End If

            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotals-GetLCTRRepDataGB", "g_modName", True)
        End Try

    End Sub
    ''' <summary>
    ''' Binds the supplied LCTR rows to report template 9056 when rptsel is 1, and to template 9057
    ''' otherwise. The page header is filled with bank and branch names, title, user/terminal, date
    ''' range and the preparation and transmission dates. If GetReport does not succeed, whatever
    ''' objCall.m_Report holds is returned unchanged.
    ''' </summary>
    Public Function GetLCTRRepGB(ByRef dt As DataTable, ByVal rptsel As Integer, ByVal FDate As Date, ByVal TDate As Date, ByVal dblAmt As Double, ByVal FAcNo As Double, ByVal TAcNo As Double, ByVal CRDR As Integer, ByVal TrnType As Integer, ByVal Curr As String, ByVal mBranchCode As Long, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, ByVal dtpprepdate As Date, ByVal dtptransdate As Date, ByVal pCustType As Integer, ByVal rdbBelow As Boolean) As ReportDocument

        Dim objCall As New clsCallReport
        Try
            Dim strReportTitle As String
            Dim mRepId As String
            ' The title states the threshold with two decimals. For example, 10000 with rdbBelow
            ' False gives "LCTR(Large Cash Transactions Report) Above 10000.00".
            If rdbBelow = True Then
                strReportTitle = "LCTR(Large Cash Transactions Report) below " & dblAmt.ToString("0.00")
            Else
                strReportTitle = "LCTR(Large Cash Transactions Report) Above " & dblAmt.ToString("0.00")
            End If

            ' The report identifier prefix comes from the BankShortName application setting and is
            ' followed by the date range in the RIK field.
            mRepId = "Report Identifer : " + ConfigurationManager.AppSettings("BankShortName") + " : "

            If rptsel = 1 Then
                If objCall.GetReport(9056, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dt)

                    With objCall.m_Report.ReportDefinition
                        ' Header errors are ignored, so a template lacking one of these text
                        ' objects still yields a report. Any fields after the failing one stay
                        ' unset.
                        Try
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strReportTitle & "As On " & workingdate
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RIK"), TextObject).Text = mRepId & " From Date : " & FDate & "  TO Date : " & TDate

                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate


                        Catch ex As Exception
                        End Try
                    End With
                End If
            Else
                If objCall.GetReport(9057, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(dt)

                    Try
                        With objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                            DirectCast(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            ' This template's title reads "...Report As On", whereas template 9056
                            ' uses "...As On".
                            DirectCast(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strReportTitle & "Report As On " & workingdate
                            DirectCast(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            DirectCast(.Sections(0).ReportObjects("RIK"), TextObject).Text = mRepId & " From Date : " & FDate & "  TO Date : " & TDate
                            DirectCast(.Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            DirectCast(.Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate
                        End With
                    Catch ex As Exception
                    End Try
                End If
            End If

            GetLCTRRepGB = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLCTRRepGB", g_modName, True)
        Finally
            objCall = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists SMS enquiry messages entered in a date range, with customer name and processing user,
    ''' in report template 13504. It can filter by processing status and by whether the sender is a
    ''' known customer. blndata reports whether any rows were found, and Nothing is returned when
    ''' none are.
    ''' </summary>
    Public Function GetGeneralEnquriyStatus(ByRef blndata As Boolean, ByVal pRepType As Short, ByVal pCustType As Short, ByVal Stdate As Date, ByVal EnDate As Date, ByVal mBrType As Short, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strsql As New System.Text.StringBuilder
        Dim dtLCTR As New DataTable
        Dim objcall As New clsCallReport
        Dim cr As New System.Text.StringBuilder
        Try
            If objcall.GetReport(13504, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                strsql.Append("select distinct c.name,u.AlphaCode as ProcessedByAlpha,g.* from GeneralEnquriyMessage g ")
                strsql.Append("left outer join customer c on g.CustId=c.code ")
                strsql.Append("left outer join users u on g.ProcessBy=u.code ")

                ' Branch 9999 and branch types 5 and 10 see enquiries from every city. Any other
                ' branch is limited by the join below.
                If mBranchCode = 9999 Or mBrType = 5 Or mBrType = 10 Then
                Else
                    strsql.Append(" inner join BranchMaster b ")
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The join keeps an enquiry when its city appears, case-insensitively, in
                        ' the branch's comma-separated smsreqcodelist. The four tests cover a
                        ' whole-list match and an entry at the end, at the start or in the middle.
                        ' Oracle concatenates with ||, and the other syntax uses +.
                        strsql.Append(" on (UPPER(b.smsreqcodelist) = UPPER(g.CityName) or UPPER(b.smsreqcodelist) like '%,' || UPPER(g.CityName) or UPPER(b.smsreqcodelist) like UPPER(g.CityName) || ',%' or UPPER(b.smsreqcodelist) like '%,' || UPPER(g.CityName) || ',%') " & _
                                      " and b.Code=" & mBranchCode)
                    Else
                        strsql.Append(" on (UPPER(b.smsreqcodelist) = UPPER(g.CityName) or UPPER(b.smsreqcodelist) like '%,' + UPPER(g.CityName) or UPPER(b.smsreqcodelist) like UPPER(g.CityName) + ',%' or UPPER(b.smsreqcodelist) like '%,' + UPPER(g.CityName) + ',%') " & _
                                      " and b.Code=" & mBranchCode)
                    End If
                End If

                ' The upper bound is EnDate plus one day, so entries during the whole end date are
                ' included even when EntryDate carries a time.
                strsql.Append(" where EntryDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate.AddDays(1), False) & "'")

                ' cr collects the title text describing the date range and filters. It is trimmed
                ' and placed in txtRepTitle.
                cr.Append(" between " & Stdate & " and " & EnDate)

                ' Report types 1, 2 and 3 select IsProcessed values 0, 1 and 2, with a null
                ' IsProcessed counted as 0. Any other value applies no status filter.
                If pRepType = 1 Then
                    cr.Append(" (Not Responded)")
                    strsql.Append(" and " & GetIsNullForSQL() & "(g.IsProcessed,0)=0 ")
                ElseIf pRepType = 2 Then
                    cr.Append(" (Responded - Processed)")
                    strsql.Append(" and " & GetIsNullForSQL() & "(g.IsProcessed,0)=1 ")
                ElseIf pRepType = 3 Then
                    cr.Append(" (Responded - Not Processed)")
                    strsql.Append(" and " & GetIsNullForSQL() & "(g.IsProcessed,0)=2 ")
                End If


                ' Own customers are those whose CustId matched a customer row in the left join.
                ' Type 2 keeps unmatched senders, and other values keep both.
                If pCustType = 1 Then
                    'Own Customers
                    cr.Append(" (Own Customers)")
                    strsql.Append(" and c.code is not null ")
                ElseIf pCustType = 2 Then
                    'not Own Customers
                    cr.Append(" (Not Own Customers)")
                    strsql.Append(" and c.code is null ")
                End If

            End If

            strsql.Append(" Order by g.auto")
            AddToLog("GetGeneralEnquriyStatus", strsql.ToString)
            dtLCTR = OpenDataTable(strsql.ToString, "", True)

            ' An empty result returns Nothing with blndata False, and the bound report is not
            ' used.
            If dtLCTR.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else

                objcall.m_Report.Database.Tables(0).SetDataSource(dtLCTR)
                Try
                    DirectCast(objcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(objcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "SMS Enquiry Report " & cr.ToString.Trim & " As On " & WorkingDate.ToString("dd/MMM/yyyy")
                    DirectCast(objcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try
                blndata = True
                Return objcall.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralEnquriyStatus", g_modName, True)
        Finally

            ' The DataTable is cleared and disposed in every path. This happens after
            ' SetDataSource has taken the rows for the returned report.
            If dtLCTR IsNot Nothing Then
                dtLCTR.Clear()
                dtLCTR.Dispose()
                dtLCTR = Nothing
            End If

            If objcall IsNot Nothing Then
                objcall = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns a SQL derived table, aliased with the table's own name, giving each code's
    ''' description in LangCode and falling back to the en-US description. For TableName "Purpose"
    ''' and LangCode "fr-fr", the right side is joined on LangID 'FR-FR'. Codes lacking an en-US row
    ''' are left out, because the base rows are en-US only.
    ''' </summary>
    Private Function GetSubQueryForLang(TableName As String, LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        End If
        TableName = TableName.Trim()
        ' Both null and whitespace-only codes fall back to en-US. The code is then trimmed and
        ' uppercased to match UPPER(LangID).
        If String.IsNullOrEmpty(LangCode) Then LangCode = "en-US"
        If LangCode.Trim() = "" Then LangCode = "en-US"

        LangCode = LangCode.Trim().ToUpper()

        ' The null-coalescing function from GetIsNullForSQL picks the translated description when
        ' the outer join found one. Single quotes in LangCode are doubled to keep the literal
        ' intact, but TableName is inserted as given.
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() &
               "(b.Descr,a.Descr) AS Descr " &
               "FROM " & TableName & " a LEFT OUTER JOIN " & TableName &
               " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.Replace("'", "''") &
               "' WHERE UPPER(a.LangID)='EN-US') " & TableName

    End Function
    ''' <summary>
    ''' Lists login sessions for internet banking users (pRepType 1) or for touchscreen customers
    ''' (any other value) and binds them to report template 13584. Both queries return the same
    ''' column names, so one template serves both. With no rows, blndata is False and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetEBankingTouchScreenLoginReport(ByRef blndata As Boolean, ByVal sTitle As String, ByVal pRepType As Short, ByVal pFromUser As String, ByVal pToUser As String, ByVal FDate As Date, ByVal TDate As Date, ByVal FCustNo As Double, ByVal TCustNo As Double, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objCall As New clsCallReport
        Dim sSql As String
        Dim dtTemp As DataTable = Nothing
        Try
            ' Internet banking logins are restricted to FDate inclusive and TDate exclusive.
            ' Sub-user name and user type come from IBUserMaster.
            If pRepType = 1 Then
                sSql = "Select l.UniqueId as RecNo,l.UserId,l.IpAddress,l.LogIn,l.LogOut" &
                        ",ib.custid,cu.Name,ib.Name as SubName,ib.usrtype " &
                        " From IBLoginDetails l, IBUserMaster ib, Customer cu " &
                        " Where l.UserId=ib.UserId and ib.custid=cu.code " &
                        " and l.LogIn >= '" & GetDateStringForSQL(FDate, False) & "' and l.LogIn < '" & GetDateStringForSQL(TDate, False) & "' " &
                        " and cu.code between " & FCustNo & " and " & TCustNo
            Else
                ' Touchscreen logins widen the window by a day on each side, from FDate-1 up to,
                ' but not including, TDate+1. The customer name fills both Name and SubName, and
                ' the user type is fixed at 'P'.
                sSql = "Select l.AutoNo as RecNo,l.UserId,l.IpAddress,l.LogIn,l.LogOut" &
                        ",l.CustNo custid,cu.Name,cu.Name as SubName,'P' as usrtype " &
                        " From TouchscreenLoginDetails l, Customer cu " &
                        " Where l.CustNo=cu.code " &
                        " and l.LogIn >= '" & GetDateStringForSQL(FDate.AddDays(-1), False) & "' and l.LogIn < '" & GetDateStringForSQL(TDate.AddDays(1), False) & "' " &
                        " and cu.code between " & FCustNo & " and " & TCustNo
            End If

            ' Head office and branch 0 see all customers, while any other branch is limited to its
            ' own customers.
            If mBranchCode <> HOBRANCHCODE And mBranchCode <> 0 Then
                sSql = sSql & " and cu.branchcode=" & mBranchCode
            End If

            ' The user-ID range applies only when both bounds are given, and quotes are doubled
            ' inside the literals.
            If pFromUser <> "" And pToUser <> "" Then
                sSql = sSql & " and l.UserId between '" & pFromUser.Replace("'", "''") & "' and '" & pToUser.Replace("'", "''") & "' "
            End If

            If pRepType = 1 Then
                sSql = sSql & " Order by l.UniqueId"
            Else
                sSql = sSql & " Order by l.AutoNo"
            End If

            dtTemp = OpenDataTable(sSql, "GetEBankingTouchScreenLoginReport", True)

            ' Exit Function leaves the return value unset, so the caller receives Nothing.
            If dtTemp.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            blndata = True

            ' If the template fails to load, blndata stays True and objCall.m_Report is returned
            ' as it stands.
            If objCall.GetReport(13584, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                objCall.m_Report.Database.Tables(0).SetDataSource(dtTemp)

                With objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                    Try
                        DirectCast(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                        DirectCast(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = sTitle
                        DirectCast(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid

                    Catch ex As Exception
                    End Try
                End With
            End If

            blndata = True
            GetEBankingTouchScreenLoginReport = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEBankingTouchScreenLoginReport", g_modName, True)
        Finally
            objCall = Nothing
            If dtTemp IsNot Nothing Then
                dtTemp.Clear()
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End Try

    End Function

End Class
