' Builds Crystal Reports documents for two banking listings, a per-customer product balance
' summary and an NRE account statement, and provides helpers for cheque barcodes. Each report
' method composes SQL text and fills a DataTable through inherited query helpers. It then loads a
' numbered report template through clsCallReport, binds the table and sets the header text
' objects. The NRE report stages its data in session temp tables, and later queries read the
' earlier ones, so the steps must run in order. The barcode helpers either scramble a cheque
' string by substitution and reversal, or render a string as a Code 128 JPEG byte array.
Imports LanvovexCKBarcode128
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports System.Text
Imports LanvovexCKBarcode128.BarcodeLib
Imports System.Drawing.Imaging

Imports System.Transactions

Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport2
    Inherits clsCommon

#Region " To generate Create Multiple Product List Module"

    ''' <summary>
    ''' Returns the filled template 13552, or Nothing when the template cannot be loaded or no
    ''' customer matches; blnData is set True or False only on the paths that reach the row check.
    ''' </summary>
    Public Function GetMultipleProductReport(ByRef blnData As Boolean, _
                                             ByVal fromcustno As Integer, _
                                             ByVal TocustnoNo As Integer, _
                                             ByVal pCustBaseType As Short, _
                                             ByVal FromDate As DateTime, _
                                             ByVal ToDate As DateTime, _
                                             ByVal mworkingdate As DateTime, _
                                             ByVal mbranchcode As Short, _
                                             ByVal userid As String, _
                                              ByVal terminalid As Integer, _
                                             ByVal RepSubTitle As String) As ReportDocument

        Dim objReport As New clsCallReport
        Dim dt As DataTable

        Dim sbQryMultipleProductReport_Part1 As New System.Text.StringBuilder
        Dim sbQryMultipleProductReport_Part2 As New System.Text.StringBuilder
        Dim sbQryMultipleProductReport_Part3 As New System.Text.StringBuilder
        Dim sbQryMultipleProductReport_Part4 As New System.Text.StringBuilder

        Dim sbCenterFacility As New System.Text.StringBuilder


        Dim strMultipleProductReport As String


        Try


            ' Each product type is summed per customer in its own grouped subquery, so a customer
            ' holding several accounts of one kind gets one total. Base type 2 goes to sbbalance
            ' and types 3 and 4 go to currentbalance. Left joins keep customers that lack a
            ' product, with NULL for it. Life insurance counts only policies renewed on or after
            ' FromDate. PropertyIns and LoanOverDueProfit are fixed zero columns.
            strMultipleProductReport = " select c.code,c.name,sb.sbbalance,ct.currentbalance,loan.loanbalance,td.depositbalance," & _
                                    "c.location areacode,li.lifeins LifeIns,0 PropertyIns,0 LoanOverDueProfit  from customer C  " & _
                                     "left outer join (select sum(abs(clearbalance)) sbbalance,customernumber  from groupbalancesaccountmaster where basetype=2 and customernumber between " & fromcustno & " and " & TocustnoNo & " group by customernumber) " & _
                                     "sb on c.code =sb.customernumber  left outer join (select sum(abs(clearbalance)) currentbalance,customernumber " & _
                                     " from groupbalancesaccountmaster where basetype in (3,4) and customernumber  between " & fromcustno & " and " & TocustnoNo & " group by customernumber) ct on c.code =ct.customernumber  " & _
                                     " left outer join (select sum(abs(clearbalance)) loanbalance,customernumber " & _
                                     " from groupbalancesloan where customernumber  between " & fromcustno & " and " & TocustnoNo & " group by customernumber) loan on c.code =loan.customernumber " & _
                                     " left outer join (select sum(depositamount) depositbalance,customernumber from groupbalancesTD where customernumber  between " & fromcustno & " and " & TocustnoNo & " group by customernumber) TD on c.code =TD.customernumber " & _
                                     " left outer join (select sum(insuranceamount) lifeins,custno from loaninsurance " & _
                                     " where custno between " & fromcustno & " and " & TocustnoNo & " and renewaldate >= '" & GetDateStringForSQL(FromDate, False) & "' group by custno) " & _
                                     " LI on c.code =LI.custno  where c.branchcode=" & mbranchcode & " and c.status <> 9 and c.authorised=0 and c.basetype=" & pCustBaseType & " and c.code between " & _
                                     fromcustno & " and " & TocustnoNo & " and c.opendate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"

            dt = OpenDataTable(strMultipleProductReport, "", True)

            ' The template is loaded after the query runs; if loading fails, Exit Function returns
            ' Nothing and leaves blnData as the caller passed it.
            If Not objReport.GetReport(13552, RptFileTypeEnum.rpt, True) Then Exit Function


            AddToLog("GetMultipleProductReport", strMultipleProductReport)

            ' An empty result is signalled through blnData = False rather than an exception, so
            ' callers must check for Nothing.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            With objReport

                ' text13 gets the global report header and text16 shows "user / terminal", for
                ' example "admin / 4".
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            End With

            ' The subtitle object is optional: if the template has no "RepSubTitle" object, the
            ' exception is ignored and the report is still returned.
            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = "Multiple Product List For Customer No : " & fromcustno & " and " & TocustnoNo

            Catch ex As Exception
            End Try

            ' The whole result set is bound to the template's first table, so the column names in
            ' the query must match the template's field definitions.
            objReport.m_Report.Database.Tables(0).SetDataSource(dt)

            blnData = True

            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultipleProductReport", g_modName, True)
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Each character of the trimmed input is mapped through a fixed digit/hyphen table, and then
    ''' the whole result is reversed. For example, "12" maps to "56", which is returned as "65".
    ''' Characters outside the table are copied through unchanged. Empty or blank input returns
    ''' Nothing rather than an empty string.
    ''' </summary>
    Public Function gf_cheque_encription(ByVal SBarcode As String) As String


        Dim i As Integer
        Dim count As Integer
        Dim StrBarcode As String
        Dim tmpBarcode As String
        Dim tmp As String
        StrBarcode = Trim(SBarcode)
        count = StrBarcode.Length

        ' Mid is 1-based, so the loop runs from 1 to the length inclusive.
        For i = 1 To count
            tmp = ""
            tmp = Mid(StrBarcode, i, 1)

            Select Case tmp
                Case "1"
                    tmp = "5"
                Case "2"
                    tmp = "6"
                Case "3"
                    tmp = "7"
                Case "4"
                    tmp = "/"
                Case "5"
                    tmp = "9"
                Case "6"
                    tmp = "$"
                Case "7"
                    tmp = "+"
                Case "8"
                    tmp = "4"
                Case "9"
                    tmp = "3"
                Case "0"
                    tmp = "."
                Case "-"
                    tmp = "2"
            End Select

            tmpBarcode = tmpBarcode & tmp
        Next

        ' Reversal is applied after substitution, so the first input character ends up last.
        tmpBarcode = ReverseString(tmpBarcode)

        Return tmpBarcode
    End Function

    ''' <summary>
    ''' Walks the string from its last character to its first, appending each one. For example,
    ''' "abc" gives "cba". A zero-length input skips the loop and returns Nothing.
    ''' </summary>
    Public Function ReverseString(ByVal InputString As String) As String
        'revrses the input string
        Dim i As Long
        Dim Count As Long
        Dim Tmp As String

        Count = Len(InputString)

        For i = Count To 1 Step -1
            Dim RetVal = Mid(InputString, i, 1)
            Tmp = Tmp & RetVal
        Next

        Return Tmp
    End Function


    ''' <summary>
    ''' Renders the data as a Code 128 image of the given pixel width and a fixed height. The label
    ''' text is printed at the bottom left. The result is returned as JPEG-encoded bytes; encoding
    ''' errors propagate to the caller.
    ''' </summary>
    Public Function GetBarCode128Byte(ByVal data As String, ByVal width As Short) As Byte()

        Dim pEncodedData() As Byte

        Dim bar As New Barcode


        Dim barcodeType As TYPE
        Dim w As Integer = Convert.ToInt32(width) ' width
        ' Height is fixed at 110 pixels whatever width is passed.
        Dim h As Integer = Convert.ToInt32(110)

        Dim align = AlignmentPositions.CENTER

        Try


            barcodeType = 0


            barcodeType = TYPE.CODE128

            'This procedure encodes the data in "data".  w and h represent the width and height of the image to be produced (in pixels).
            bar.IncludeLabel = True
            ' Parsing "0" yields the enum member with value zero, which is no rotation and no
            ' flip.
            bar.RotateFlipType = CType([Enum].Parse(GetType(RotateFlipType), "0", True), RotateFlipType) ' RotateFlipType.RotateNoneFlipNone
            ' The image is left-aligned.
            bar.Alignment = AlignmentPositions.LEFT
            bar.LabelPosition = LabelPositions.BOTTOMLEFT

            bar.Encode(barcodeType, data.ToString(), w, h)


            ' The image produced by Encode is read back as a JPEG byte array, so Encode must
            ' succeed first.
            pEncodedData = bar.GetImageData(SaveTypes.JPG)

            Return pEncodedData

        Catch ex As Exception
            Throw ex
        Finally
            bar = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the NRE statement through four temp tables: selected accounts, their transactions in
    ''' the date range, closing balances, and balances on transaction days only. The final query
    ''' joins these to produce one row per transaction. Returns Nothing with blnData False when
    ''' template 13610 is missing or no rows result.
    ''' </summary>
    Public Function GetNREReport(ByRef blnData As Boolean, _
                                   ByVal baseType As String, _
                                   ByVal pFromBrCode As Integer, _
                                   ByVal pToBrCode As Integer, _
                                   ByVal pFAcType As Integer, _
                                   ByVal pTAcType As Integer, _
                                   ByVal pFAcno As Double, _
                                   ByVal pTAcno As Double, _
                                   ByVal fromDate As Date, _
                                   ByVal toDate As Date, _
                                   ByVal nriType As Short, _
                                   ByVal mworkingdate As Date, _
                                   ByVal userid As String, _
                                   ByVal terminalid As Integer) As ReportDocument


        Dim accTbl As String
        Dim balanceTbl As String
        Dim balanceTblNew As String
        Dim nriTypeStr As String
        Dim dt As New DataTable
        Dim brCode As String
        Dim trnDtlStr As String = ""
        accTbl = ""
        balanceTbl = ""
        balanceTblNew = ""
        Dim objReport As New clsCallReport
        Dim sQry As String
        Dim trnMonthTbl As String

        Try

            ' An nriType of 0 means both type 1 and type 2.
            If nriType <> 0 Then
                nriTypeStr = " and c.nritype = " & nriType & ""

            Else
                nriTypeStr = " and c.nritype in (1,2) "
            End If


            ' A single-branch range uses equality; otherwise an inclusive BETWEEN is used.
            If pFromBrCode = pToBrCode Then
                brCode = " and a.BranchCOde = " & pFromBrCode & " "

            Else
                brCode = " and a.BranchCOde between " & pFromBrCode & " and " & pToBrCode
            End If

            If objReport.GetReport(13610, RptFileTypeEnum.rpt, True) Then

                ' Temp table names combine the time of day, a random number below 1000 and the
                ' terminal id, so repeated calls within one session get distinct names.
                accTbl = "#NREAcs" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                ' baseType is a comma-separated list normalised by ToIntegerList before it goes
                ' into the IN clause. Closed accounts (status 9) are excluded.
                sQry = " select a.acno,a.name,a.branchcode,a.actype,a.customernumber,a.basetype into " & _
                    accTbl & " from accounts a inner join customer c on a.baseType in (" & ToIntegerList(baseType) & ") " & _
                    "and a.customernumber = c.code and a.status <> 9 " & nriTypeStr & brCode

                ExecuteQuery(sQry, False, 180)
                sQry = ""
                trnDtlStr = " and d.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "

                trnMonthTbl = "#tmpTrnMonth" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

                ' The transaction source depends on the range. When both dates equal the working
                ' date, only dailytransactions is read. Within one month, that month's table is
                ' used, plus dailytransactions when toDate is the working date. Across months,
                ' monthlytrnview is used, plus dailytransactions when toDate is the working date.
                ' For example, 1 Mar to 15 Mar with working date 15 Mar takes the third path.
                If fromDate = mworkingdate AndAlso toDate = mworkingdate Then

                    sQry = " select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars into " & trnMonthTbl & " from dailytransactions d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr

                ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate <> mworkingdate Then

                    ' GetTrnMonthTableName supplies the month table name for fromDate; it is valid
                    ' because both dates fall in the same month on this path.
                    sQry = GetTrnMonthTableName(fromDate, False)

                    sQry = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars into " & trnMonthTbl & " from " & sQry & " d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr


                ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = mworkingdate Then
                    sQry = GetTrnMonthTableName(fromDate, False)
                    sQry = " select acno,amount,Type,status,authorised,trndate,crdr,particulars into " & trnMonthTbl & " from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars from " & sQry & " d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr & " union all " & _
                                                        "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars from dailytransactions d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr & ") a"

                ElseIf (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = mworkingdate Then

                    ' UNION ALL keeps duplicate rows, so a transaction that appears in both
                    ' sources would be counted twice.
                    sQry = " select acno,amount,Type,status,authorised,trndate,crdr,particulars into " & trnMonthTbl & " from (select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars from monthlytrnview d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr & " union all " & _
                                                        "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars from dailytransactions d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr & ") a"

                Else
                    ' This path covers any remaining case, including a single-month range whose
                    ' toDate equals the working date after an earlier branch did not match.
                    sQry = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,d.particulars into " & trnMonthTbl & " " & _
                                                                                "from monthlytrnview d inner join " & accTbl & " a on d.acno = a.acno " & trnDtlStr & " "
                End If

                ExecuteQuery(sQry, False, 180)

                ' All closing balances of the staged accounts within the range are collected,
                ' whether or not a transaction occurred that day.
                balanceTbl = "#BalancesTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                sQry = " select closingbalance,b.trndate,b.acno into " & balanceTbl & " from   balances b inner join " & _
                        accTbl & " a on a.acno = b.acno and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "

                ExecuteQuery(sQry, False, 180)

                ' Balances are narrowed to the days on which the account has a transaction.
                ' DISTINCT collapses the duplicates that arise when several transactions share a
                ' day.
                balanceTblNew = "#BalancesTblNew" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                sQry = " select distinct closingbalance,b.trndate,b.acno into " & balanceTblNew & " from  " & balanceTbl & " b inner join " & trnMonthTbl & " a" & _
                        " on a.acno = b.acno and a.trndate = b.trndate  and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "
                ExecuteQuery(sQry, False, 180)


                ' crdr values below 4 are reported as credits and values above 3 as debits. When
                ' no balance row matches, base type 6 falls back to the deposit amount and other
                ' types to the account master clear balance.
                sQry = " select a.acno,a.branchcode,c.name,c.country,co.descr countryname,c.opendate,dm.interestrate," & _
                         "dm.maturitydate, " & _
                       " d.trndate,d.particulars,case  when d.crdr < 4 then d.amount end cramount," & _
                       "case  when d.crdr> 3 then d.amount end dramount,d.crdr  " & _
                       ",case a.basetype when 6 then isnull(b.closingbalance,dm.depositamount) else isnull(b.closingbalance,am.clearbalance) end closingbalance  from "

                ' Transactions are left-joined, so an account with no activity in the range still
                ' yields one row with empty transaction columns. The account type and account
                ' number ranges are applied only here, not when staging the accounts.
                sQry = sQry & accTbl & " a inner join customer c on a.customernumber = c.code " & nriTypeStr & brCode & _
                        " and a.Actype between " & pFAcType & " and " & pTAcType & "  and a.acno between  " & pFAcno & " and " & pTAcno & " " & _
                            " left outer join country co on c.VisaCountry = co.code " & _
                            " left outer join accountmaster am on a.acno =am.acno " & _
                            " left outer join depositmaster dm on a.acno =dm.acno " & _
                            " left outer join " & trnMonthTbl & " d on a.acno = d.acno and d.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
                            " left outer join " & balanceTblNew & " b on d.acno = b.acno and d.trndate = b.trndate " & _
                              "and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
              " order by a.customernumber,a.acno,d.trndate "




                AddToLog("GetNREReport", sQry)
                dt = OpenDataTable(sQry, "", True)

                ' The data source is bound only when rows exist; otherwise the method returns
                ' early with blnData False.
                If dt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                objReport.m_Report.Database.Tables(0).SetDataSource(dt)

                ' Header text is best effort: a missing text object is ignored, and the data-bound
                ' report is still returned.
                Try
                    Dim LTtag As TextObject

                    LTtag = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")

                    LTtag.Text = "NRE Report For A/c No From " & pFAcno & " to " & pTAcno & ",Trn Date From " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy") & " As on Date " & mworkingdate.ToString("dd/MM/yyyy")

                    With objReport

                        CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                        CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                    End With

                Catch ex As Exception
                End Try

            Else
                ' This branch runs when template 13610 could not be loaded; no temp tables have
                ' been created at this point.
                blnData = False
                Return Nothing
            End If


            blnData = True

            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNREReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated item as an invariant-culture integer and rejoins the items, so "
    ''' 2, 3" becomes "2,3". An empty item or a non-numeric item makes Integer.Parse throw, which
    ''' GetNREReport wraps through LANVOVEXError.
    ''' </summary>
    Private Function ToIntegerList(ByVal value As String) As String
        Dim parts() As String = value.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Integer.Parse(parts(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

End Class
