' Builds two Crystal Reports documents for gold-backed loans from SQL run against the core banking
' tables. Each public report method first asks clsCallReport to load its report layout, then
' assembles the query as text, logs it, runs it through OpenDataTable and binds the result to the
' report's first database table. A missing layout or an empty result sets blnData to False and
' returns Nothing. The loan schedule method flattens one account's pledged ornament rows into a
' single wide row and calls Y_M_D_Diff for the borrower's age. Errors are wrapped by LANVOVEXError
' and rethrown with the method name.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Windows.Forms
Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.CBSData.basGen



#End Region

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Shared Data"
#End Region

#Region "Methods"

#Region "Reports"

#Region "Functions"

#Region "Create Functions"

    ''' <summary>
    ''' Returns the loan schedule report for one gold loan account, with blnData telling the caller
    ''' whether anything was found. shortAcOpen True drops the authorised=0 filter so other limit
    ''' accounts also qualify. dtGoldSch, when given, receives a merged copy of the built row.
    ''' workingDate picks the interest rate period and must be convertible by CDate.
    ''' </summary>
    Public Function GetGoldLoanSchedule(ByRef blnData As Boolean, ByVal acNo As Long, Optional ByVal shortAcOpen As Boolean = False, Optional ByVal dtGoldSch As DataTable = Nothing, Optional ByVal workingDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As New StringBuilder
        Dim dtData As New DataTable
        Dim dtGoldSchedule As New DataTable
        Dim rptD As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport
        Dim obj As New Solroza.General.clsFunctions
        Dim drNew As DataRow
        Dim sngAge As Short
        Dim strNomName As String = ""
        Dim strLangId As String = ""
        Try
            ' The UI culture name, upper-cased (for example EN-US), selects the localized
            ' descriptions for purpose and ornament type.
            Dim lang As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            strLangId = String.Concat(lang.TextInfo.CultureName, "").Trim.ToUpper

            ' The report layout is loaded first; if that fails, the Else branch returns Nothing
            ' before any SQL is run.
            If objCall.GetReport(ReportsIC.LoanDisbursed, RptFileTypeEnum.Report, True) Then
                strSQL.Append(" select LA.ACno,LA.SanctionDate,LA.Amount,A.Name ,BR.Name BranchName, ")
                ' Each correlated subquery reads one numbered field of the same gold security
                ' record, matched on account and serial number: field 2 feeds PerGramRate, 6
                ' GrossWeight, 7 NetWeight and 91 SecurityValue.
                strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno  and serialnumber = g.securityno and fieldnumber=2) PerGramRate, ")
                strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno  and serialnumber = g.securityno and fieldnumber=6) GrossWeight,")
                strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno  and serialnumber = g.securityno and fieldnumber=7) NetWeight, ")
                strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno  and serialnumber = g.securityno and fieldnumber=91) SecurityValue, ")
                strSQL.Append(" g.SrNo,G.ItemCode,g.Qty,g.Weight,B.Descr OrnamentDescr,NumberOfInst, c.resphone1,c.cellphone, ")
                strSQL.Append(" C.BirthDate,C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPin,LD.LoanMaturityDate StockRenewalDate ")
                strSQL.Append(" ,LD.InstalmentAmount,im.rate1 intRate,P.Descr PurposeDescr ")
                strSQL.Append(" from LimitAccount LA inner join accounts A on LA.ACno = A.acno ")
                strSQL.Append("  inner join Branchmaster BR on A.branchcode =BR.Code inner join LoanDetails LD on A.acno = LD.AcNo ")
                strSQL.Append("  inner join customer C on A.customernumber = C.Code ")
                ' Only the ratetype 2 rate whose starting and ending dates bracket the working
                ' date is joined. An account with no such period yields no rows, so the report
                ' comes back empty.
                strSQL.Append(" inner join intratemaster im on LA.acno = im.acno and ratetype=2 and '" & GetDateStringForSQL(CDate(workingDate), False) & "' between startingdate and endingdate ")
                strSQL.Append(" left outer join accountcodes ac on A.acno = AC.Acno ")
                ' Descriptions use the EN-US row as the base and left-join the row for the current
                ' culture. The null-fallback function from GetIsNullForSQL keeps the localized
                ' text when present and the English text otherwise.
                strSQL.Append(" left outer join (SELECT b1.Code," & GetIsNullForSQL() & "(b2.descr,b1.descr) as descr FROM purpose b1 left outer join purpose b2 on b1.Code = b2.Code and UPPER(b2.LangId)='" & strLangId & "' where UPPER(b1.LangId)='EN-US') P on AC.purpose = p.Code")
                ' securitydata and goldbagmaster are joined by comma here and tied together only
                ' in the WHERE clause; each result row is one ornament entry in the pledged gold
                ' bag.
                strSQL.Append("  ,securitydata s,goldbagmaster g inner join (SELECT b1.Code," & GetIsNullForSQL() & "(b2.descr,b1.descr) as descr,b1.BullionType FROM BullionTypeMst b1 left outer join BullionTypeMst b2 on b1.Code = b2.Code and UPPER(b2.LangId)='" & strLangId & "' where UPPER(b1.LangId)='EN-US') B on g.itemCode=B.Code  ")
                strSQL.Append(" where la.acno=" & acNo & "  and LA.Status = 0 and LA.Acno = S.acno and s.acno = g.acno ")
                ' Restricting securitydata to field 9 keeps one row per security serial, so
                ' ornaments are not repeated once per stored field. Bag entries with status 9 are
                ' excluded, and a null status counts as 0.
                strSQL.Append(" and s.securitybasecode=2 and s.fieldnumber=9  and s.serialnumber = g.securityno and " & GetIsNullForSQL() & "(g.status,0) <> 9 ")
                ' With shortAcOpen True no authorisation filter is added; otherwise only limit
                ' accounts still marked authorised=0 are read.
                If shortAcOpen = True Then
                Else
                    strSQL.Append(" and La.authorised=0 ")
                End If
                AddToLog("GetGoldLoanSchedule", strSQL.ToString)
                dtData = OpenDataTable(strSQL.ToString, "", True)
                ' Zero rows ends here with blnData False; the Finally block still releases the
                ' locals.
                If dtData.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                ' The report expects one flat row: account-level fields followed by ten numbered
                ' slots each for serial number, description, quantity and weight, one slot per
                ' ornament row.
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("AcNo", GetType(Long)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("LoanDate", GetType(Date)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("LimitAmount", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("NetWeight", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("GrossWeight", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SecurityValue", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("PerGramRate", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Name", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("ResAddress1", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("ResAddress2", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("ResAddress3", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("ResCity", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("ResPin", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Age", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("NomineeName", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("BranchName", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("AmountIntoWords", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("NumberOfInst", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("StockRenewalDate", GetType(Date)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("resphone1", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("cellphone", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("InstalmentAmount", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("intRate", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("PurposeDescr", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo1", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo2", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo3", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo4", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo5", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo6", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo7", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo8", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo9", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("SrNo10", GetType(Short)))

                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr1", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr2", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr3", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr4", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr5", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr6", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr7", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr8", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr9", GetType(String)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("OrnaDescr10", GetType(String)))

                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty1", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty2", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty3", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty4", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty5", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty6", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty7", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty8", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty9", GetType(Short)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Qty10", GetType(Short)))

                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight1", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight2", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight3", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight4", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight5", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight6", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight7", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight8", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight9", GetType(Decimal)))
                dtGoldSchedule.Columns.Add(New System.Data.DataColumn("Weight10", GetType(Decimal)))

                ' Age is counted in whole years from the birth date to today's system date, not
                ' the working date. A null birth date leaves it at 0.
                sngAge = 0
                If IsDateNull(dtData.Rows(0)("BirthDate")) = False Then
                    Y_M_D_Diff(CDate(dtData.Rows(0)("BirthDate")), Now.Date, sngAge)
                Else
                    sngAge = 0
                End If

                Dim tblNominee As New DataTable
                Dim drNom As DataRow
                Dim nomList As New dNominees
                ' Nominee lookup failures are swallowed by the empty Catch, so the schedule is
                ' still produced with whatever names were gathered before the error.
                Try
                    tblNominee = nomList.GetListOfAllFieldsForAccount(dtData.Rows(0)("AcNo"))
                    If IsNothing(tblNominee) = False AndAlso tblNominee.Rows.Count > 0 Then
                        For Each drNom In tblNominee.Rows
                            ' Each name gets a trailing CRLF, so two nominees give two lines plus
                            ' an empty end line in the report field.
                            strNomName = strNomName & drNom("Name") & vbCrLf
                        Next
                    End If

                Catch ex As Exception
                Finally
                    If IsNothing(tblNominee) = False Then
                        tblNominee.Rows.Clear()
                        tblNominee = Nothing
                    End If
                    nomList = Nothing
                End Try

                drNew = dtGoldSchedule.NewRow
                ' Account-level values, including the weight and value fields from the subqueries,
                ' are taken from the first result row only.
                drNew("AcNo") = dtData.Rows(0)("ACno")
                drNew("LoanDate") = dtData.Rows(0)("SanctionDate")
                drNew("LimitAmount") = dtData.Rows(0)("Amount")
                drNew("NetWeight") = dtData.Rows(0)("NetWeight")
                drNew("GrossWeight") = dtData.Rows(0)("GrossWeight")
                drNew("SecurityValue") = dtData.Rows(0)("SecurityValue")
                drNew("PerGramRate") = dtData.Rows(0)("PerGramRate")
                drNew("Name") = dtData.Rows(0)("Name")
                drNew("BranchName") = dtData.Rows(0)("BranchName")
                drNew("NumberOfInst") = dtData.Rows(0)("NumberOfInst")
                drNew("ResAddress1") = dtData.Rows(0)("ResAddress1")
                drNew("ResAddress2") = dtData.Rows(0)("ResAddress2")
                drNew("ResAddress3") = dtData.Rows(0)("ResAddress3")
                drNew("ResCity") = dtData.Rows(0)("ResCity")
                drNew("ResPin") = dtData.Rows(0)("ResPin")
                drNew("Age") = sngAge
                drNew("NomineeName") = strNomName & ""
                drNew("StockRenewalDate") = dtData.Rows(0)("StockRenewalDate")
                drNew("resphone1") = dtData.Rows(0)("resphone1")
                drNew("cellphone") = dtData.Rows(0)("cellphone")
                drNew("InstalmentAmount") = dtData.Rows(0)("InstalmentAmount")
                drNew("intRate") = dtData.Rows(0)("intRate")
                drNew("PurposeDescr") = dtData.Rows(0)("PurposeDescr")
                ' Concatenating the amount with an empty string before Val turns a DBNull amount
                ' into 0 rather than failing the conversion to words.
                drNew("AmountIntoWords") = obj.AmountToWords(Val(dtData.Rows(0)("Amount") & ""), 0, 0, Solroza.General.clsFunctions.AmountToWordFormatTypeEnum.IntegerOnly, "", "", CType(1, Solroza.General.clsFunctions.CurrCodePosEnum), True, "en")
                ' Row i fills slot i+1 because + binds tighter than &, so i=0 writes SrNo1 and i=9
                ' writes SrNo10. Only ten slots exist, so an eleventh ornament row names a column
                ' that is not in the table. The DataRow indexer then throws, and the outer Catch
                ' rethrows it.
                For i As Short = 0 To dtData.Rows.Count - 1
                    drNew("SrNo" & i + 1) = dtData.Rows(i)("SrNo")
                    drNew("OrnaDescr" & i + 1) = dtData.Rows(i)("OrnamentDescr")
                    drNew("Qty" & i + 1) = dtData.Rows(i)("Qty")
                    drNew("Weight" & i + 1) = dtData.Rows(i)("Weight")
                Next
                dtGoldSchedule.Rows.Add(drNew)
            Else
                blnData = False
                Return Nothing
            End If
            ' Merge copies the row into the caller's table and adds any columns that table lacks,
            ' so a caller can collect schedules for several accounts.
            If IsNothing(dtGoldSch) = False Then
                dtGoldSch.Merge(dtGoldSchedule)
            End If
            ' The schedule table becomes the source of the report's first database table; blnData
            ' is set to True only after binding succeeds.
            objCall.m_Report.Database.Tables(0).SetDataSource(dtGoldSchedule)
            blnData = True
            rptD = objCall.m_Report
        Catch ex As Exception
            ' All failures, including SQL, binding and slot errors, are rethrown through
            ' LANVOVEXError tagged with this method name.
            Throw LANVOVEXError(ex, "GetGoldLoanSchedule", g_modName, True)
        Finally
            dtData = Nothing
            strSQL = Nothing
            dtGoldSchedule = Nothing
            obj = Nothing
        End Try
        Return rptD
    End Function
    ''' <summary>
    ''' Splits the span between two dates into years, months and days by subtracting each component
    ''' with the Date add methods. Example: DateOne on day 5 of May and DateTwo on day 10 of March,
    ''' 34 calendar years later. year starts at 34, Month at 10 and year drops to 33. Day is 5 and
    ''' Month stays 10, so Month finally becomes 10 + 33*12 = 406.
    ''' </summary>
    Function Y_M_D_Diff(ByVal DateOne As Date, ByVal DateTwo As Date, ByRef year As Integer, Optional ByRef Month As Integer = 0, Optional ByRef Day As Integer = 0) As Object


        If DateOne <> DateTwo Then

            If DateTwo.Year > DateOne.Year Then

                ' Subtracting DateOne's year number from DateTwo gives the raw year difference.
                ' When DateTwo's year is not later, year keeps whatever value the caller passed
                ' in.
                year = DateTwo.AddYears(-DateOne.Year).Year()

            End If

            ' Month is DateTwo's month stepped back by DateOne's month number, wrapping into the
            ' previous year, so March minus May gives 10. If DateTwo's month is not past
            ' DateOne's, the current year is incomplete and year drops by one.
            Month = DateTwo.AddMonths(-DateOne.Month).Month()

            If DateTwo.Month <= DateOne.Month Then

                If year > 0 Then
                    year = year - 1
                End If

            End If

            ' Day is the day of month after stepping back DateOne's day count. When DateTwo's day
            ' is not past DateOne's, the current month is incomplete and Month drops by one.
            Day = DateTwo.AddDays(-DateOne.Day).Day()

            If DateTwo.Day <= DateOne.Day Then

                If Month > 0 Then
                    Month = Month - 1
                End If

            End If

            ' On the same day of month the span is a whole number of months, so Day becomes 0 and
            ' Month regains the one taken off above.
            If DateOne.Day() = DateTwo.Day() Then

                Day = 0
                Month = Month + 1

            End If

            ' Twelve months roll over into one year. For two dates on 10 March a year apart, Month
            ' reaches 12 here and becomes 0 with year 1.
            If Month = 12 Then
                Month = 0
                year = year + 1
            End If

            ' When both dates fall in the same calendar year, year is reset to 0.
            If DateOne.Year = DateTwo.Year Then

                If DateOne.Month = DateOne.Month Then

                    year = 0

                End If

            End If

            ' Month ends as the total month count including whole years, while year stays in
            ' years; the age caller reads only year.
            Month = Month + year * 12

        End If


    End Function
    ''' <summary>
    ''' Returns the gold purchase intimation report. It lists loan accounts of base type 5 opened
    ''' between fromDate and toDate that carry a lien against another account, shown with that
    ''' account's number and holder name.
    ''' </summary>
    Public Function GetIntimationToHOForPurchaseOfGold(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal PTAcType As Integer, ByVal fromDate As Date, ByVal toDate As Date, _
                                               ByVal fromBrCode As Integer, ByVal toBrCode As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As New StringBuilder
        Dim rptD As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport
        Dim dtData As DataTable
        Dim strAcClass As String = ""
        Dim strLangId As String = ""
        Try
            If objCall.GetReport(ReportsIC.GoldPurchase, RptFileTypeEnum.Report, True) Then
                ' Each row pairs the loan account named in the lien (LienForAccount) with the
                ' account the lien is recorded on (L.Acno); that holder's name comes from a second
                ' join to accounts.
                strSQL.Append(" select LienForAccount AcNo,A.Name ,LA.Amount,LA.SanctionDate,LoanMaturityDate, ")
                strSQL.Append(" L.Acno RdAcno,b.Name RDName ")
                strSQL.Append(" from Lien L inner join accounts a on L.LienForAccount = a.acno ")
                strSQL.Append(" inner join LimitAccount LA on L.LienForAccount = La.acno ")
                strSQL.Append(" inner join LoanDetails LD on L.LienForAccount = LD.acno ")
                strSQL.Append(" inner join accounts b on L.Acno = b.acno ")
                ' Only loan accounts with base type 5, status other than 9 and authorised=0 are
                ' listed, and their account type must fall in the inclusive pFAcType to PTAcType
                ' range.
                strSQL.Append(" where a.basetype=5 and a.status <> 9 and a.authorised=0 and a.actype between " & pFAcType & " and " & PTAcType)
                strSQL.Append(" and a.openingdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                ' A branch other than the head office sees only its own accounts; the head office
                ' uses the inclusive fromBrCode to toBrCode range.
                If mbranchcode <> HOBRANCHCODE Then
                    strSQL.Append(" and a.branchcode= " & CStr(mbranchcode))
                Else
                    strSQL.Append(" and a.branchcode between " & fromBrCode & " and  " & toBrCode)
                End If
                AddToLog("GetIntimationToHOForPurchaseOfGold", strSQL.ToString)
                dtData = OpenDataTable(strSQL.ToString, "", True)
                ' An empty result returns Nothing with blnData False, before any header text is
                ' set.
                If dtData.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                objCall.m_Report.Database.Tables(0).SetDataSource(dtData)
                ' Page header text objects are looked up by name in the first section of
                ' PageHeaderArea1, so the layout must contain Text14, text13 and text16. The title
                ' shows both period ends as dd/MM/yyyy, and text16 shows the user id and terminal
                ' id separated by a slash.
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "  Intimation To HO For Purchase of Gold For Period Of " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy")
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            rptD = objCall.m_Report
        Catch ex As Exception
            ' Query, binding and header lookup failures are all rethrown through LANVOVEXError
            ' tagged with this method name.
            Throw LANVOVEXError(ex, "GetIntimationToHOForPurchaseOfGold", g_modName, True)
        End Try
        Return rptD
    End Function
#End Region

#End Region

#End Region

#End Region

End Class
