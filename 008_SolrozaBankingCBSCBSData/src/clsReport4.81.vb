' Builds a one-row print table for the gold loan schedule of one account from a single joined
' query over the limit, loan, customer, interest rate and gold security tables. The query returns
' one row per pledged ornament, and the account-level fields repeat on each of those rows. Those
' fields are copied once from the first row. Ornament details are spread into numbered columns for
' up to ten items. The customer's age, the nominee list and the loan amount in words are worked
' out in code and added to the same row.
Imports System.Text
Imports Solroza.General

Partial Public Class clsReport4
    Inherits clsCommon

    Public Function GetGoldLoanSchedulePRT(ByVal acNo As Long,
                                           Optional ByVal shortAcOpen As Boolean = False,
                                           Optional ByVal workingDate As Object = Nothing) As DataTable
        Dim strSQL As New StringBuilder
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim clsFunctions As New clsFunctions
        Dim langId As String = ""
        Try
            Dim cultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The upper-cased UI culture name, such as "EN-US", picks the translated ornament
            ' description in the bullion join.
            langId = Trim(cultureInfo.TextInfo.CultureName & "").ToUpper

            strSQL.Append(" select LA.ACno,LA.SanctionDate,LA.Amount,A.Name ,BR.Name BranchName, ")
            ' Each scalar subquery reads one field of the same security record (same account and
            ' serial number as the gold bag row), chosen by fieldnumber; numeric fields come from
            ' ValueN and the appraiser name from ValueV.
            strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno " _
                          & " and serialnumber = g.securityno and fieldnumber=2) PerGramRate, ")
            strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno " _
                         & " and serialnumber = g.securityno and fieldnumber=6) GrossWeight,")
            strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno " _
                          & " and serialnumber = g.securityno and fieldnumber=7) NetWeight, ")
            strSQL.Append(" (select ValueN from securitydata where securitybasecode=2 and acno=s.acno " _
                         & " and serialnumber = g.securityno and fieldnumber=91) SecurityValue, ")
            strSQL.Append(" (select ValueV from securitydata where securitybasecode=2 and acno=s.acno " _
                         & " and serialnumber = g.securityno and fieldnumber=98) AppraisersName, ")
            strSQL.Append(" g.SrNo,G.ItemCode,g.Qty,g.grossweight gbmgrossweight,g.Weight,B.Descr OrnamentDescr,NumberOfInst, c.resphone1,c.cellphone, ")
            strSQL.Append(" C.BirthDate,C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPin,LD.LoanMaturityDate StockRenewalDate ")
            strSQL.Append(" ,LD.InstalmentAmount,im.rate1 intRate,P.Descr PurposeDescr,A.customernumber,LD.LoanMaturitydate ")
            strSQL.Append(" from LimitAccount LA inner join accounts A on LA.ACno = A.acno ")
            strSQL.Append("  inner join Branchmaster BR on A.branchcode =BR.Code inner join LoanDetails LD on A.acno = LD.AcNo ")
            strSQL.Append("  inner join customer C on A.customernumber = C.Code ")

            strSQL.Append(" inner join intratemaster im on LA.acno = im.acno and ratetype=2 and '" _
                           & GetDateStringForSQL(CDate(workingDate), False) & "' between startingdate and endingdate ")
            strSQL.Append(" left outer join accountcodes ac on A.acno = AC.Acno left outer join purpose P on AC.purpose = p.Code ")

            ' securitydata and goldbagmaster are comma-joined and linked in the WHERE clause;
            ' limiting s to fieldnumber 9 gives each gold bag row once for each matching field-9
            ' row of its security.
            strSQL.Append("  ,securitydata s,goldbagmaster g")
            ' The English rows are the base and the current-language row is left-joined, so isnull
            ' falls back to the English text when no translation exists.
            strSQL.Append(" inner join (SELECT b1.Code,isnull(b2.descr,b1.descr) as descr,b1.BullionType FROM BullionTypeMst b1 left" _
                          & " outer join BullionTypeMst b2 on b1.Code = b2.Code and UPPER(b2.LangId)='" & langId & "' where UPPER(b1.LangId)='EN-US') B on " _
                          & "g.itemCode=B.Code  ")

            ' Only the requested account with LimitAccount status 0 is read; bags with status 9
            ' are left out, and a null bag status counts as 0, so those bags are kept.
            strSQL.Append(" where la.acno=" & acNo & "  and LA.Status = 0 and LA.Acno = S.acno and s.acno = g.acno ")
            strSQL.Append(" and s.securitybasecode=2 and s.fieldnumber=9  and s.serialnumber = g.securityno and " _
                          & GetIsNullForSQL() & "(g.status,0) <> 9 ")
            ' With shortAcOpen False, only accounts with authorised = 0 are returned; with True,
            ' the authorised flag is not checked.
            If shortAcOpen Then
            Else
                strSQL.Append(" and La.authorised=0 ")
            End If

            ' The query text is logged before it runs.
            AddToLog("GetGoldLoanSchedule", strSQL.ToString)
            dt = OpenDataTable(strSQL.ToString, "", True)
            ' No matching rows gives Nothing, not an empty table, so callers must test for
            ' Nothing.
            If dt.Rows.Count = 0 Then Return Nothing
            ' The output is one flat row whose column names and types must match what the print
            ' layout reads.
            dt1.Columns.Add(New DataColumn("AcNo", GetType(Long)))
            dt1.Columns.Add(New DataColumn("LoanDate", GetType(DateTime)))
            dt1.Columns.Add(New DataColumn("LimitAmount", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("NetWeight", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("GrossWeight", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("SecurityValue", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("PerGramRate", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("Name", GetType(String)))
            dt1.Columns.Add(New DataColumn("ResAddress1", GetType(String)))
            dt1.Columns.Add(New DataColumn("ResAddress2", GetType(String)))
            dt1.Columns.Add(New DataColumn("ResAddress3", GetType(String)))
            dt1.Columns.Add(New DataColumn("ResCity", GetType(String)))
            dt1.Columns.Add(New DataColumn("ResPin", GetType(String)))
            dt1.Columns.Add(New DataColumn("Age", GetType(Int16)))
            dt1.Columns.Add(New DataColumn("NomineeName", GetType(String)))
            dt1.Columns.Add(New DataColumn("BranchName", GetType(String)))
            dt1.Columns.Add(New DataColumn("AmountIntoWords", GetType(String)))
            dt1.Columns.Add(New DataColumn("NumberOfInst", GetType(Int16)))
            dt1.Columns.Add(New DataColumn("StockRenewalDate", GetType(DateTime)))
            dt1.Columns.Add(New DataColumn("AppraisersName", GetType(String)))
            dt1.Columns.Add(New DataColumn("resphone1", GetType(String)))
            dt1.Columns.Add(New DataColumn("cellphone", GetType(String)))
            dt1.Columns.Add(New DataColumn("InstalmentAmount", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("intRate", GetType(Decimal)))
            dt1.Columns.Add(New DataColumn("PurposeDescr", GetType(String)))
            dt1.Columns.Add(New DataColumn("LoanMaturitydate", GetType(DateTime)))

            ' Five groups of columns numbered 1 to 10 give slots for at most ten ornaments; for
            ' example, "Qty3" holds the third ornament's quantity.
            For ii As Int16 = 1 To 10
                dt1.Columns.Add(New DataColumn("SrNo" & ii, GetType(Int16)))
            Next
            For ii As Int16 = 1 To 10
                dt1.Columns.Add(New DataColumn("OrnaDescr" & ii, GetType(String)))
            Next
            For ii As Int16 = 1 To 10
                dt1.Columns.Add(New DataColumn("Qty" & ii, GetType(Int16)))
            Next
            For ii As Int16 = 1 To 10
                dt1.Columns.Add(New DataColumn("Weight" & ii, GetType(Decimal)))
            Next
            For ii As Int16 = 1 To 10
                dt1.Columns.Add(New DataColumn("gbmgrossweight" & ii, GetType(Decimal)))
            Next

            ' age receives what Y_M_D_Diff sets for the span from the birth date to today, and
            ' stays 0 when the birth date is null.
            Dim age As Int16 = 0
            If Not IsDateNull(dt.Rows(0)("BirthDate")) Then
                Y_M_D_Diff(CDate(dt.Rows(0)("BirthDate")), Now.Date, age, 0, 0)
            Else
                age = 0
            End If

            Dim tdt As New DataTable
            Dim nomineeNames As String = ""
            Dim dCN As New dCustomerNominee
            Dim nomineeAge As Int16 = 0
            Try
                ' Each nominee adds its name, then " (Age - n) " only when the computed age is
                ' positive, then a line break; for example, two nominees aged 34 and unknown give
                ' "N1 (Age - 34) " + CRLF + "N2" + CRLF.
                tdt = dCN.GetList(dt.Rows(0)("customernumber"), "")
                If Not IsNothing(tdt) AndAlso tdt.Rows.Count > 0 Then
                    For Each r As DataRow In tdt.Rows
                        nomineeNames = nomineeNames & r("Name")
                        If Not IsDateNull(r("BirthDate")) Then
                            Y_M_D_Diff(CDate(r("BirthDate")), Now.Date, nomineeAge, 0, 0)
                        Else
                            nomineeAge = 0
                        End If
                        If nomineeAge > 0 Then
                            nomineeNames = nomineeNames & " (Age - " & nomineeAge & ") "
                        End If
                        nomineeNames = nomineeNames & vbCrLf
                    Next
                End If
            Catch ex As Exception
            Finally
                ' The temporary nominee table is emptied and released whether or not the lookup
                ' succeeded.
                If Not IsNothing(tdt) Then
                    tdt.Rows.Clear()
                    tdt = Nothing
                End If
                dCN = Nothing
            End Try

            Dim row As DataRow
            row = dt1.NewRow

            ' Account, customer and loan fields are the same on every query row, so the first row
            ' supplies them.
            row("AcNo") = dt.Rows(0)("ACno")
            row("LoanDate") = dt.Rows(0)("SanctionDate")
            row("LimitAmount") = dt.Rows(0)("Amount")
            row("NetWeight") = dt.Rows(0)("NetWeight")
            row("GrossWeight") = dt.Rows(0)("GrossWeight")
            row("SecurityValue") = dt.Rows(0)("SecurityValue")
            row("PerGramRate") = dt.Rows(0)("PerGramRate")
            row("Name") = dt.Rows(0)("Name")
            row("BranchName") = dt.Rows(0)("BranchName")
            row("NumberOfInst") = dt.Rows(0)("NumberOfInst")
            row("ResAddress1") = dt.Rows(0)("ResAddress1")
            row("ResAddress2") = dt.Rows(0)("ResAddress2")
            row("ResAddress3") = dt.Rows(0)("ResAddress3")
            row("ResCity") = dt.Rows(0)("ResCity")
            row("ResPin") = dt.Rows(0)("ResPin")
            row("Age") = age
            row("NomineeName") = nomineeNames
            row("StockRenewalDate") = dt.Rows(0)("StockRenewalDate")
            row("resphone1") = dt.Rows(0)("resphone1")
            row("cellphone") = dt.Rows(0)("cellphone")
            row("InstalmentAmount") = dt.Rows(0)("InstalmentAmount")
            row("intRate") = dt.Rows(0)("intRate")
            row("PurposeDescr") = dt.Rows(0)("PurposeDescr")
            ' Appending "" turns a DBNull into an empty string before assignment.
            row("AppraisersName") = dt.Rows(0)("AppraisersName") & ""
            row("LoanMaturitydate") = dt.Rows(0)("LoanMaturitydate") & ""
            ' The sanctioned amount is read through Val, so a null gives 0, and is spelled out in
            ' Indian grouping in English.
            row("AmountIntoWords") = clsFunctions.AmountToWords(CDec(Val(dt.Rows(0)("Amount") & "")), 0, 0,
                                                                Global.Solroza.General.clsFunctions.AmountToWordFormatTypeEnum.Indian,
                                                                "", "",
                                                                Global.Solroza.General.clsFunctions.CurrCodePosEnum.Before,
                                                                True, "en")

            ' The loop runs min(rowCount, 10) times; with 13 ornament rows, indexes 0 to 9 fill
            ' slots 1 to 10 and the last three rows are not printed, while with 3 rows only slots
            ' 1 to 3 are filled and slots 4 to 10 stay DBNull.
            For ii As Int16 = 0 To CShort(Math.Min(dt.Rows.Count, 10) - 1)
                row("SrNo" & ii + 1) = dt.Rows(ii)("SrNo")
                row("OrnaDescr" & ii + 1) = dt.Rows(ii)("OrnamentDescr")
                row("Qty" & ii + 1) = dt.Rows(ii)("Qty")
                row("Weight" & ii + 1) = dt.Rows(ii)("Weight")
                row("gbmgrossweight" & ii + 1) = dt.Rows(ii)("gbmgrossweight")
            Next

            ' The row is added only after every column is set, so the returned table always holds
            ' exactly one row.
            dt1.Rows.Add(row)

            Return dt1
        Catch ex As Exception
            ' Every error is rethrown through LANVOVEXError together with the method and module
            ' name.
            Throw LANVOVEXError(ex, "GetGoldLoanSchedulePRT", g_modName, True)
        Finally

        End Try
    End Function

End Class
