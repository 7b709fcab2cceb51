' Builds Crystal report documents for a single-branch cash book, a multi-branch cash book and an
' overdrawn listing. Each method asks clsCallReport.GetReport for a fixed report id, binds the
' caller's DataTable to the report's first table, then overwrites named text objects with balance
' figures, titles, the report header, user and terminal, and the current timestamp. The finished
' ReportDocument is returned, or Nothing when GetReport reports failure. The two cash-book methods
' derive a closing balance from the opening, credit and debit amounts. A branch code equal to
' HOBRANCHCODE takes a separate path without the regional date lookup, and errors outside the
' field-filling blocks are rethrown through LANVOVEXError with g_modName.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Configuration
Imports System.Transactions
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.General
Imports Solroza.General.clsFunctions
Imports CrystalDecisions.CrystalReports.Engine

#End Region

Partial Public Class ClsReportBr1
    Inherits clsCommon

#Region "Property Variables"
#End Region

#Region " GetCashBookRs ( DT as DataTable)"

    ''' <summary>
    ''' Returns the cash book report with totals, amount in words and titles filled in. DT supplies
    ''' the detail rows. WorkDate is the book's date and mWorkingDate is the date it is printed on.
    ''' The three Decimal amounts drive every computed figure.
    ''' </summary>
    Public Function GetCashBookRs(ByVal DT As DataTable, ByVal WorkDate As DateTime, ByVal cOpBal As Decimal, ByVal cCrCash As Decimal, ByVal cDrCash As Decimal, ByVal strCurrency As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal showsecondDate As Boolean = False, Optional ByVal mDebitCredit As Boolean = False, Optional ByVal sSubAcNature As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Created outside the Try, so a failure constructing it is not wrapped by
        ' LANVOVEXError.
        Dim objCall As New clsCallReport
        ' Everything from report selection to return runs in this Try, so a failure in GetReport
        ' or SetDataSource surfaces as the wrapped exception thrown below.
        Try

            Dim nRepID As Integer
            Dim CurrOpenBal As Double
            Dim strQuery As String
            Dim objRegionDate As Object
            ' Left unassigned unless the regional-date lookup runs; a String that is Nothing joins
            ' as an empty string with &, so titles then show no regional part.
            Dim strRegDayOfWeek As String

            ' mDebitCredit selects between two report layouts; the rest of the method fills the
            ' same object names in either one.
            If mDebitCredit Then
                nRepID = 10013
            Else
                nRepID = 10005
            End If

            ' GetReport loads the definition into objCall.m_Report and returns whether that
            ' succeeded; m_Report is touched only after a True result.
            If objCall.GetReport(nRepID, RptFileTypeEnum.Crystal, True) Then
                ' The caller's table becomes the data source of table 0 only, so any further
                ' tables in the definition keep their design-time source.
                objCall.m_Report.Database.Tables(0).SetDataSource(DT)
                ' Any branch code other than HOBRANCHCODE takes this path, which adds the
                ' configurable amount-in-words format, the regional date and the account-nature
                ' field.
                If mBranchCode <> HOBRANCHCODE Then
                    With objCall.m_Report
                        ' An exception in any assignment below is caught here, so the objects
                        ' after it keep their design-time text and the report is still returned.
                        Try
                            ' The format "##########0.00" keeps at least one integer digit and
                            ' exactly two decimals without group separators, e.g. 0.5 gives "0.50"
                            ' and 1234.567 gives "1234.57". Only the opening balance has its sign
                            ' removed; credit and debit print as passed.
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Abs(cOpBal).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cCrCash.ToString("##########0.00"))
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cDrCash.ToString("##########0.00"))

                            ' Closing balance = opening - credit + debit, stored signed. Example:
                            ' opening 1000, credit 300, debit 200 gives 900; opening -500, credit
                            ' 100, debit 50 gives -550.
                            CurrOpenBal = cOpBal - cCrCash + cDrCash
                            ' The sign is dropped before display, so -550 prints as "550.00"; the
                            ' Decimal conversion formats the Double through the same pattern.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDec(Abs(CurrOpenBal)).ToString("##########0.00")

                            ' Text24 = |opening| + credit; with opening 1000 and credit 300 it
                            ' shows "1300.00", and with opening -500 and credit 100 it shows
                            ' "600.00".
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = (Abs(cOpBal) + cCrCash).ToString("##########0.00")
                            ' Text28 = |closing| + debit; with the first example (closing 900,
                            ' debit 200) it shows "1100.00", and with the second (closing -550,
                            ' debit 50) it shows "600.00".
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDbl(Abs(cOpBal - cCrCash + cDrCash) + cDrCash).ToString("##########0.00")

                            ' The app setting is compared with 1; any other value, including a
                            ' missing setting that does not equal 1, takes the International
                            ' branch below. The words are always built from the absolute closing
                            ' balance.
                            If ConfigurationManager.AppSettings("IndianAmountFormat") = 1 Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Rupees"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                        New clsFunctions().AmountToWords(Abs(CurrOpenBal), 0, 0, clsFunctions.AmountToWordFormatTypeEnum.Indian, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Rupees"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                        New clsFunctions().AmountToWords(Abs(CurrOpenBal), 0, 0, clsFunctions.AmountToWordFormatTypeEnum.International, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")
                            End If

                            'Regional Date
                            If showsecondDate And objCall.mByteReportType <> 2 Then
                                ' When the book date equals the printing date both branches query
                                ' the same date, so the choice only matters in form; the lookup
                                ' always uses the book's own date.
                                If WorkDate = mWorkingDate Then
                                    strQuery = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                                Else
                                    strQuery = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(WorkDate, False) & "'"
                                End If
                                AddToLog("GetCashBookRs", strQuery)
                                ' The lookup runs only when showsecondDate is set and
                                ' mByteReportType is not 2; otherwise the regional text stays
                                ' empty.
                                objRegionDate = ExecuteScalar(strQuery, True)
                                ' A missing row (Nothing) or a NULL column (DBNull) both yield no
                                ' regional text, so the title falls back to the plain date.
                                If IsNothing(objRegionDate) OrElse IsDBNull(objRegionDate) Then
                                    strRegDayOfWeek = ""
                                Else
                                    strRegDayOfWeek = " Region Date ( " & objRegionDate & " ) "
                                End If
                            End If

                            ' The title shows one date when the book is for the working day and
                            ' adds "printed on" with the working date when it is not.
                            ' "dd/MMM/yyyy" gives a two-digit day, the culture's abbreviated month
                            ' name and a four-digit year.
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegDayOfWeek & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & strRegDayOfWeek & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            ' gStrRepHeader is read from shared state at fill time, so it must
                            ' already be set before this method is called.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' TerminalId is joined after a slash, e.g. user "U1" on terminal 3
                            ' prints "User ID : U1/3".
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            ' The timestamp is the machine clock when the report is built, not
                            ' WorkDate or mWorkingDate; time uses the 24-hour "HH:mm" form.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            ' sSubAcNature defaults to an empty string, which blanks this object
                            ' when the caller omits it.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtAcNature"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sSubAcNature
                        Catch ex As Exception

                        End Try
                    End With
                Else
                    With objCall.m_Report
                        ' The head-office path fills the same objects but has no regional date
                        ' lookup and no account-nature field, and the amount in words is always in
                        ' International format.
                        Try
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Abs(cOpBal).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cCrCash.ToString("##########0.00"))
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cDrCash.ToString("##########0.00"))
                            ' Here the absolute value is stored directly, so CurrOpenBal is never
                            ' negative: opening -500, credit 100, debit 50 gives 550.
                            CurrOpenBal = Abs(cOpBal - cCrCash + cDrCash)
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CurrOpenBal.ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = (Abs(cOpBal) + cCrCash).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDbl(Abs(cOpBal - cCrCash + cDrCash) + cDrCash).ToString("##########0.00")

                            ' CurrOpenBal is already non-negative on this path, so no Abs is
                            ' needed before converting to words.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Rupees"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                    New clsFunctions().AmountToWords(CurrOpenBal, 0, 0, clsFunctions.AmountToWordFormatTypeEnum.International, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")

                            ' The title logic matches the branch path but never includes a
                            ' regional date.
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtAcNature"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sSubAcNature
                        Catch ex As Exception

                        End Try
                    End With
                End If

                ' The caller receives the loaded ReportDocument, with any text objects that were
                ' filled before a swallowed exception.
                Return objCall.m_Report
            Else
                ' Nothing means GetReport returned False; callers must check for it before viewing
                ' or exporting.
                Return Nothing
            End If
        Catch ex As Exception
            ' Any exception raised outside the inner blocks is wrapped by LANVOVEXError, tagged
            ' with this method's name and g_modName, and then rethrown.
            Throw LANVOVEXError(ex, "GetCashBookRs", g_modName, True)
        Finally

        End Try
    End Function
#End Region

#Region " GetCashBookRsMultBr ( DT as DataTable)"

    ''' <summary>
    ''' Returns the multi-branch cash book (report 9064) with the same totals and titles as
    ''' GetCashBookRs. It has no debit/credit layout switch and no account-nature field, and it
    ''' always writes the amount in words in International format.
    ''' </summary>
    Public Function GetCashBookRsMultBr(ByVal DT As DataTable, ByVal WorkDate As DateTime, ByVal cOpBal As Decimal, ByVal cCrCash As Decimal, ByVal cDrCash As Decimal, ByVal strCurrency As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal showsecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try

            ' Constructed inside the Try, so a failure creating clsCallReport is wrapped by
            ' LANVOVEXError here.
            Dim objCall As New clsCallReport
            Dim CurrOpenBal As Double
            Dim strQuery As String
            Dim objRegionDate As Object
            Dim strRegDayOfWeek As String

            ' A single fixed report id is used; False from GetReport leads straight to returning
            ' Nothing.
            If objCall.GetReport(9064, RptFileTypeEnum.Crystal, True) Then
                objCall.m_Report.Database.Tables(0).SetDataSource(DT)

                ' Branch codes other than HOBRANCHCODE get the regional date option; head office
                ' does not.
                If mBranchCode <> HOBRANCHCODE Then
                    With objCall.m_Report
                        Try

                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Abs(cOpBal).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cCrCash.ToString("##########0.00"))
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cDrCash.ToString("##########0.00"))

                            ' The same signed closing balance as in GetCashBookRs: opening 1000,
                            ' credit 300, debit 200 gives 900, shown below as "900.00".
                            CurrOpenBal = cOpBal - cCrCash + cDrCash

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDec(Abs(CurrOpenBal)).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = (Abs(cOpBal) + cCrCash).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDbl(Abs(cOpBal - cCrCash + cDrCash) + cDrCash).ToString("##########0.00")

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Rupees"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                    New clsFunctions().AmountToWords(CurrOpenBal, 0, 0, clsFunctions.AmountToWordFormatTypeEnum.International, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")

                            'Regional Date
                            If showsecondDate And objCall.mByteReportType <> 2 Then
                                ' The lookup uses the book date either way, since the two dates
                                ' are equal when the first branch is taken.
                                If WorkDate = mWorkingDate Then
                                    strQuery = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                                Else
                                    strQuery = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(WorkDate, False) & "'"
                                End If
                                ' Log entries from this method carry the label "GetCashBookRs", so
                                ' they appear under the same name as the single-branch method's
                                ' entries.
                                AddToLog("GetCashBookRs", strQuery)
                                objRegionDate = ExecuteScalar(strQuery, True)
                                If IsNothing(objRegionDate) OrElse IsDBNull(objRegionDate) Then
                                    strRegDayOfWeek = ""
                                Else
                                    strRegDayOfWeek = " Region Date ( " & objRegionDate & " ) "
                                End If
                            End If

                            ' The title text carries "Multi Branch" so the two cash books can be
                            ' told apart; otherwise the date logic matches GetCashBookRs.
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Multi Branch Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegDayOfWeek & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean Multi Branch Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & strRegDayOfWeek & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        Catch ex As Exception

                        End Try
                    End With
                Else
                    With objCall.m_Report
                        ' The head-office path mirrors the branch path without the regional date
                        ' lookup.
                        Try

                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Abs(cOpBal).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cCrCash.ToString("##########0.00"))
                            CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(cDrCash.ToString("##########0.00"))

                            ' The absolute value keeps CurrOpenBal non-negative on this path, e.g.
                            ' opening -500, credit 100, debit 50 gives 550.
                            CurrOpenBal = Abs(cOpBal - cCrCash + cDrCash)

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CurrOpenBal.ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = (Abs(cOpBal) + cCrCash).ToString("##########0.00")
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDbl(Abs(cOpBal - cCrCash + cDrCash) + cDrCash).ToString("##########0.00")

                            ' The words are built from the non-negative CurrOpenBal computed just
                            ' above.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Rupees"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                New clsFunctions().AmountToWords(CurrOpenBal, 0, 0, clsFunctions.AmountToWordFormatTypeEnum.International, "", "", clsFunctions.CurrCodePosEnum.Before, True, "en")

                            ' These titles contain a double space after "Clean", so they differ in
                            ' spacing from the branch-path titles.
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean  Multi Branch Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clean  Multi Branch Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        Catch ex As Exception

                        End Try
                    End With
                End If

                ' The filled report is returned even if the inner block caught an exception
                ' partway through.
                Return objCall.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Wraps and rethrows with this method's name so failures can be told apart from those
            ' in GetCashBookRs.
            Throw LANVOVEXError(ex, "GetCashBookRsMultBr", g_modName, True)
        Finally

        End Try
    End Function
#End Region

#Region " GetOverDrawnRep  "

    ''' <summary>
    ''' Returns the overdrawn-accounts report (id 9067) with DT as its data and a title, header and
    ''' user/terminal line in the page header. mBranchCode does not affect the output.
    ''' </summary>
    Public Function GetOverDrawnRep(ByVal DT As DataTable, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try

            Dim objCall As New clsCallReport

            ' As in the cash books, False from GetReport yields Nothing and leaves DT unbound.
            If objCall.GetReport(9067, RptFileTypeEnum.Crystal, True) Then
                objCall.m_Report.Database.Tables(0).SetDataSource(DT)

                With objCall.m_Report
                    Try
                        ' The date is joined with & without a format string, so its text follows
                        ' Visual Basic's Date-to-String conversion and the current culture, unlike
                        ' the fixed formats used in the cash books.
                        CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Over Drawn Report as on date " & (mWorkingDate)
                        CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Unlike the cash books, the line has no "User ID" label and puts spaces
                        ' around the slash, e.g. "U1 / 3".
                        CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try

                End With

                ' Any failure while setting the three header objects was caught above, so the
                ' report is still returned with its design-time text in those objects.
                Return objCall.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOverDrawnRep", g_modName, True)
        Finally

        End Try
    End Function
#End Region

End Class
