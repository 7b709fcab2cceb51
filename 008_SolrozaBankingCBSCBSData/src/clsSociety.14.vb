' Builds a Crystal Reports document that shows, for each deposit group mapping, how many accounts
' are open and what their general-ledger balance is at two points in time. getDcbWeeklyDeposit
' first turns the caller's comma-separated group codes into a checked numeric list with
' BuildGroupCodeList. It then reads the GL account codes mapped to those groups and runs per-code
' count and balance queries against the shared database helpers (OpenDataTable, DBType). It fills
' one result row per mapping and binds the table to report 11123 through clsCallReport. It returns
' Nothing and clears blndata when no mapping rows are found.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Data.OleDb
Imports System.Transactions
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Returns the populated report and sets blndata to True, or returns Nothing with blndata False
    ''' when no mapping matched. The opening figures use the day before mtargetdate and the closing
    ''' figures use the day before mAsondate. mWorkingDate and mBranchId are not read here.
    ''' </summary>
    Public Function getDcbWeeklyDeposit(ByRef blndata As Boolean, ByVal mtargetdate As Date, ByVal mAsondate As Date, ByVal mgrpocde As String, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim resDT As DataTable, dtData As DataTable, dtdeposit As New DataTable, dt_clgacno As DataTable, dtOp As DataTable
        Dim dtcloseun As DataTable, dtClos As DataTable, dtClosun As DataTable
        Dim objAR As New clsCallReport
        resDT = New DataTable
        dt_clgacno = New DataTable
        dtClos = New DataTable
        dtData = New DataTable
        dtOp = New DataTable
        dtClosun = New DataTable
        dtcloseun = New DataTable
        Dim mQueryG As String
        Dim mTempArray() As String
        Dim dr As DataRow
        Dim C As Long
        Dim g_SQLString As String = " "
        Dim strDepCon As String
        strDepCon = ""
        Dim strPaymentQuery As String
        Dim strreceiptQuery As String = ""
        strPaymentQuery = ""
        mQueryG = ""
        Try
            ' The column names here are what report 11123 binds to. Later code sets the same
            ' columns by name, and those lookups do not depend on letter case.
            resDT.Columns.Add(New DataColumn("AcCode", GetType(Long)))
            resDT.Columns.Add(New DataColumn("AcName", GetType(String)))
            resDT.Columns.Add(New DataColumn("GrpCOde", GetType(Integer)))
            resDT.Columns.Add(New DataColumn("OpeningAcno", GetType(Long)))
            resDT.Columns.Add(New DataColumn("OpeningAcBalance", GetType(Double)))
            resDT.Columns.Add(New DataColumn("ClosingAcno", GetType(Long)))
            resDT.Columns.Add(New DataColumn("ClosingAcBalance", GetType(Double)))
            ' The group codes are checked and normalised before being put inside the IN clause, so
            ' a malformed list throws before any query runs.
            g_SQLString = "Select glplacno,grpcode from depositsubmap where grpcode in (" & BuildGroupCodeList(mgrpocde) & ") order by glplacno"
            dtdeposit = OpenDataTable(g_SQLString, "", True)
            If dtdeposit.Rows.Count > 0 Then
                For K As Integer = 0 To dtdeposit.Rows.Count - 1
                    dr = resDT.NewRow
                    strDepCon = CStr(dtdeposit.Rows(K).Item("glplacno"))
                    ' Each glplacno value can hold several GL account codes separated by commas.
                    ' The inner loop adds up their figures into one row.
                    mTempArray = Split(strDepCon, ",")
                    ' The four totals start at zero so that the additions in the inner loop
                    ' accumulate across every code in the list.
                    dr("openingacno") = 0
                    dr("openingacbalance") = 0
                    dr("closingacbalance") = 0
                    dr("closingacno") = 0


                    ' AcCode, AcName and GrpCOde are overwritten on each pass, so the row ends up
                    ' holding the last code's values. The counts and balances are summed over all
                    ' codes. For example, "101,102" with counts 5 and 3 gives openingacno 8 and
                    ' AcCode 102.
                    For C = 0 To mTempArray.GetUpperBound(0)
                        dr("AcCode") = mTempArray(C)
                        ' AcName is left unset when the code has no row in Accounts.
                        g_SQLString = "select acno,name from Accounts where acno = " & dr("AcCode")
                        dtData = OpenDataTable(g_SQLString, "", True)
                        If dtData.Rows.Count > 0 Then
                            dr("AcName") = dtData.Rows(0).Item("name")
                        End If
                        dr("GrpCOde") = dtdeposit.Rows(K).Item("grpcode")
                        ' This counts accounts whose type is mapped to this GL code, skipping
                        ' account types with status 9. The scalar subquery expects a single
                        ' matching type code.
                        g_SQLString = " select count(*) from Accounts where actype = (select code from accounttype where glaccountnumber = " & dr("AcCode") & " and status <> 9 )"
                        ' The cut-off is the day before the target date. Only accounts opened on
                        ' or before that day count as open at the start.
                        g_SQLString = g_SQLString & " and OpeningDate <='" & GetDateStringForSQL(mtargetdate.AddDays(-1), False) & "' "
                        dtOp = OpenDataTable(g_SQLString, "", True)
                        If dtOp.Rows.Count > 0 Then
                            If Not (IsDBNull(dtOp.Rows(0).Item(0))) Then
                                dr("openingacno") = dr("openingacno") + dtOp.Rows(0).Item(0)
                            End If
                        End If
                        ' The balance query has the same logic in both database branches, only the
                        ' syntax differs. The opening balance of the earliest authorised monthly
                        ' transaction dated after the day before the cut-off is taken first. If
                        ' there is none, the balance stored in accounts is used, and failing that,
                        ' clearbalance plus pendingclg from glpl.
                        If DBType = DataBaseTypeEnum.SQLServer Then
                            g_SQLString = " Select Sum(openingbalance)as opbalance  From (Select " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance   " _
                             & " FROM monthlytransactions m2  WHERE m2.Acno=am.Acno " _
                            & " AND m2.trndate>'" & DateAdd("d", -1, mtargetdate).ToString(SQLDATEFORMAT(False)) & "'   " _
                            & " And m2.Authorised = 1 order by m2.trndate), " & " " & GetIsNullForSQL() & "((SELECT openingbalance from accounts d " _
                            & " WHERE d.acno=am.acno ),clearbalance+pendingclg)) as openingbalance   " _
                            & " From glpl am where acno =  " & dr("AcCode") & " )tmp"
                        ElseIf DBType = DataBaseTypeEnum.Oracle Then
                            g_SQLString = "  Select Sum(openingbalance)as opbalance  "
                            g_SQLString = g_SQLString & " From (Select  NVL ( "
                            ' Oracle has no TOP, so the ordered inner select is wrapped and
                            ' limited with rownum = 1 to pick the earliest matching row.
                            g_SQLString = g_SQLString & " (select * from ( "
                            g_SQLString = g_SQLString & " SELECT openingbalance    "
                            g_SQLString = g_SQLString & " FROM monthlytransactions m2   "
                            g_SQLString = g_SQLString & " WHERE m2.Acno=am.Acno  "
                            g_SQLString = g_SQLString & " AND m2.trndate > '" & GetDateStringForSQL(mtargetdate.AddDays(-1), False) & "'    "
                            g_SQLString = g_SQLString & " And  m2.Authorised = 1   "
                            g_SQLString = g_SQLString & " order by m2.trndate ) "
                            g_SQLString = g_SQLString & " where rownum = 1 "
                            g_SQLString = g_SQLString & "), " & " "
                            g_SQLString = g_SQLString & "  NVL (( "
                            g_SQLString = g_SQLString & "  SELECT openingbalance from accounts d  "
                            g_SQLString = g_SQLString & " WHERE d.acno=am.acno  "
                            g_SQLString = g_SQLString & " ),clearbalance+pendingclg)) as openingbalance    "
                            g_SQLString = g_SQLString & " From glpl am  "
                            g_SQLString = g_SQLString & " where acno =  " & dr("AcCode") & "  "
                            g_SQLString = g_SQLString & " )tmp "
                        End If
                        ' The outer Sum runs over a single glpl row, so a NULL result is possible
                        ' and is skipped rather than added.
                        dtClos = OpenDataTable(g_SQLString, "", True)
                        If dtClos.Rows.Count > 0 Then
                            If Not (IsDBNull(dtClos.Rows(0).Item(0))) Then
                                dr("openingacbalance") = dr("openingacbalance") + dtClos.Rows(0).Item(0)
                            End If
                        End If
                        ' This is the same open-account count as above, but with the day before
                        ' mAsondate as the cut-off, giving the closing count.
                        g_SQLString = " select count(*) from accounts where actype = (select code from accounttype where glaccountnumber = " & dr("AcCode") & " and status <> 9) " _
                                & " and OpeningDate <='" & GetDateStringForSQL(mAsondate.AddDays(-1), False) & "' "

                        dtClosun = OpenDataTable(g_SQLString, "", True)
                        If dtClosun.Rows.Count > 0 Then
                            If Not (IsDBNull(dtClosun.Rows(0).Item(0))) Then
                                dr("closingacno") = dr("closingacno") + dtClosun.Rows(0).Item(0)
                            End If
                        End If
                        ' This repeats the opening-balance lookup with mAsondate as the reference
                        ' date, so it yields the balance in effect at the close of the period.
                        If DBType = DataBaseTypeEnum.SQLServer Then
                            g_SQLString = " Select Sum(openingbalance)as opbalance  From (Select " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance   " _
                            & " FROM monthlytransactions m2  WHERE m2.Acno=am.Acno " _
                            & " AND m2.trndate>'" & DateAdd("d", -1, mAsondate).ToString(SQLDATEFORMAT(False)) & "'   " _
                            & " And m2.Authorised = 1 order by m2.trndate), " & " " & GetIsNullForSQL() & "((SELECT openingbalance from accounts d " _
                            & " WHERE d.acno=am.acno ),clearbalance+pendingclg)) as openingbalance   " _
                            & " From glpl am where acno =  " & dr("AcCode") & " )tmp"
                        ElseIf DBType = DataBaseTypeEnum.Oracle Then
                            g_SQLString = "  Select Sum(openingbalance)as opbalance  "
                            g_SQLString = g_SQLString & " From (Select  NVL ((select * from (SELECT openingbalance    "
                            g_SQLString = g_SQLString & " FROM monthlytransactions m2  WHERE m2.Acno=am.Acno  "
                            g_SQLString = g_SQLString & " AND m2.trndate>'" & GetDateStringForSQL(mAsondate.AddDays(-1), False) & "'"
                            g_SQLString = g_SQLString & " And m2.Authorised = 1 order by m2.trndate) where rownum = 1),  "
                            g_SQLString = g_SQLString & "  NVL ((SELECT openingbalance from accounts d  "
                            g_SQLString = g_SQLString & " WHERE d.acno=am.acno ),clearbalance+pendingclg)) as openingbalance    "
                            g_SQLString = g_SQLString & " From glpl am  "
                            g_SQLString = g_SQLString & " where acno =  " & dr("AcCode") & "  "
                            g_SQLString = g_SQLString & " )tmp "
                        End If
                        dtcloseun = OpenDataTable(g_SQLString, "", True)
                        If dtcloseun.Rows.Count > 0 Then
                            If Not (IsDBNull(dtcloseun.Rows(0).Item(0))) Then
                                dr("closingacbalance") = dr("closingacbalance") + dtcloseun.Rows(0).Item(0)
                            End If
                        End If
                    Next
                    ' The row is added only after every code in its list has been processed, so
                    ' each depositsubmap row gives exactly one result row.
                    resDT.Rows.Add(dr)
                Next
            End If
            ' An empty result means no mapping matched the group codes. Callers get Nothing and
            ' must check blndata.
            If resDT.Rows.Count <= 0 Then
                blndata = False
                getDcbWeeklyDeposit = Nothing
                Exit Function
            Else
                ' The text objects are looked up by their names in the report layout. A renamed
                ' object in the .rpt file would make these casts fail and go to the Catch block.
                If objAR.GetReport(11123, RptFileTypeEnum.CrystalReport, True) Then
                    objAR.m_Report.Database.Tables(0).SetDataSource(resDT)

                    CType(objAR.m_Report.ReportDefinition.ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DEPOSIT AND RESERVE FUND STATUS FROM : " & mtargetdate & " TO: " & mAsondate & ""
                    ' The target-date label always shows 31-Mar of the target date's year,
                    ' whatever day mtargetdate falls on.
                    CType(objAR.m_Report.ReportDefinition.ReportObjects("Text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Trg. Dt As On : 31-Mar-" & Year(mtargetdate)
                    DirectCast(objAR.m_Report.ReportDefinition.ReportObjects("text14"), TextObject).Text = "Up To : " & mtargetdate
                    DirectCast(objAR.m_Report.ReportDefinition.ReportObjects("txtBankname"), TextObject).Text = gStrRepHeader
                    DirectCast(objAR.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)

                End If
                blndata = True
                ' The caller takes over the ReportDocument. Setting objAR to Nothing only drops
                ' this method's reference to the wrapper.
                getDcbWeeklyDeposit = objAR.m_Report
                objAR = Nothing
                Exit Function
            End If

        Catch ex As Exception
            ' Any failure, including a bad group code list, is wrapped by LANVOVEXError together
            ' with the module name and rethrown.
            Throw LANVOVEXError(ex, "getCheqStockOsReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each comma-separated part is parsed as a whole number using invariant culture and written
    ''' back in canonical form. For example, " 12, 007" becomes "12,7". A blank list or any part
    ''' that is not an integer, such as "12,a", throws ArgumentException.
    ''' </summary>
    Private Shared Function BuildGroupCodeList(ByVal codes As String) As String
        Dim parts() As String = Split(codes, ",")
        For i As Integer = 0 To parts.GetUpperBound(0)
            Dim value As Long
            ' NumberStyles.Integer allows surrounding white space and a leading sign but no
            ' thousands separators or decimals, so "1,000" is read as two codes.
            If Not Long.TryParse(Trim(parts(i)), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid group code list.", "codes")
            End If
            ' Writing back the parsed value, rather than the original text, means only digits and
            ' an optional minus sign reach the SQL string.
            parts(i) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

End Class
