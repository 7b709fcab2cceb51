' Builds the data behind the post-dated cheque and courier register reports and supplies branch
' and user lookup lists. Each report method loads a numbered Crystal report template through
' clsCallReport and composes a SQL string from its filter arguments. Helper calls supply the
' database's null-substitute function and date literal text. The method logs the SQL, fills a
' DataTable with OpenDataTable and binds it to the report's first table, then fills the
' page-header text objects with the title, gStrRepHeader and the user/terminal pair. When the main
' query returns no rows, blnData becomes False and Nothing is returned; otherwise blnData is True
' and the loaded report document is returned.
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utilities
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Produces the outstanding post-dated cheque register, with one row per pending cheque detail.
    ''' It can also produce a per-account summary of total, paid, returned and pending cheques for
    ''' an optional subreport. Frequency sets a cheque-date cut-off counted forward from the working
    ''' date, and AllRec removes that cut-off. mOnlyClose picks between active and closed accounts.
    ''' nPDCRequired drops accounts that already hold enough pending cheques.
    ''' </summary>
    Public Function GetPDCOutstandingReg(ByRef blnData As Boolean, ByVal FromCode As Double, ByVal ToCode As Double, ByVal Frequency As Integer, ByVal FreqName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mOnlyClose As Short = 0, Optional ByVal nPDCRequired As Short = 0, Optional ByVal mDetSumm As Short = 0, Optional ByVal AllRec As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSQLText As String
        Dim StrSQLText1 As String
        Dim mmDate
        Dim dtSearch As New DataTable
        Dim objReport As New clsCallReport
        Dim dtFromSrc As DataTable
        Dim mDate
        Try
            ' Template 9107 is loaded first, because the header text objects set below live in the
            ' report it loads.
            If objReport.GetReport(9107, EnumClass.RptFileTypeEnum.Crystal, True) Then
                ' Only detail rows with pending status (a null status counts as 1) under headers
                ' whose status is not 9 survive this inner join. Any date condition appended next
                ' is added to this ON clause.
                StrSQLText = "SELECT PDCT.Auto, PDCT.AcNo, PDCT.TrnDate, PDCT.TotalAmount, PDCT.NoOfCheques, Accounts.Name, PDCTD.ChequeNo, PDCTD.ChequeDate, " & " PDCTD.Amount, PDCTD.Particulars " & " FROM         PDCTransaction PDCT Inner JOIN " & " PDCTransactionDet PDCTD ON PDCT.Auto = PDCTD.PDCAuto and " & _
                             GetIsNullForSQL() & "(PDCTD.status,1)=1 and " & GetIsNullForSQL() & "(PDCT.status,0)<> 9 "
                If AllRec = False Then

                    ' The cut-off is the working date moved forward by one week, month, quarter or
                    ' year. For example, a working date of 10-Jan with Frequency 2 keeps cheques
                    ' dated up to and including 10-Feb. Any other Frequency value leaves mmDate as
                    ' Nothing and applies no date limit.
                    If (Frequency = 1) Then
                        mDate = DateAdd(DateInterval.Day, 7, mworkingdate)
                        mmDate = GetDateStringForSQL(mDate, False)
                        StrSQLText = StrSQLText & " and  PDCTD.ChequeDate < = '" & mmDate & "'"
                    ElseIf (Frequency = 2) Then
                        mDate = DateAdd(DateInterval.Month, 1, mworkingdate)
                        mmDate = GetDateStringForSQL(mDate, False)
                        StrSQLText = StrSQLText & " and  PDCTD.ChequeDate < = '" & mmDate & "'"
                    ElseIf (Frequency = 3) Then
                        mDate = DateAdd(DateInterval.Quarter, 1, mworkingdate)
                        mmDate = GetDateStringForSQL(mDate, False)
                        StrSQLText = StrSQLText & " and  PDCTD.ChequeDate < = '" & mmDate & "'"
                    ElseIf (Frequency = 4) Then
                        mDate = DateAdd(DateInterval.Year, 1, mworkingdate)
                        mmDate = GetDateStringForSQL(mDate, False)
                        StrSQLText = StrSQLText & " and PDCTD.ChequeDate < = '" & mmDate & "'"
                    End If


                    ' The Accounts join is a left join, so a header without an Accounts row has a
                    ' null status, which counts as 0 and passes the active test. When mOnlyClose
                    ' is 0, only accounts whose status is not 9 are listed. Any other value lists
                    ' only accounts with status 9.
                    StrSQLText = StrSQLText & " LEFT OUTER JOIN Accounts ON PDCT.AcNo = Accounts.Acno where PDCT.AcNo between " & FromCode & " and " & ToCode & "" & " " & IIf(mOnlyClose = 0, " and " & GetIsNullForSQL() & "(accounts.status,0) <>9 ", " and " & GetIsNullForSQL() & "(accounts.status,0) = 9 ") & " "


                    ' This drops accounts that already hold at least nPDCRequired pending cheques
                    ' dated up to the cut-off, or of any date when there is no cut-off. Each detail row counts once. With nPDCRequired = 3,
                    ' an account with 4 such cheques is dropped and one with 2 stays.
                    If nPDCRequired > 0 Then
                        StrSQLText = StrSQLText & " and PDCT.AcNo not in " & " (select PDCT1.AcNo from PDCTransaction PDCT1, PDCTransactionDet PDCTD1 where PDCT1.Auto=PDCTD1.PDCAuto and " & IIf(IsNothing(mmDate), "", "PDCTD1.ChequeDate < = '" & mmDate & "' and ") & _
                         GetIsNullForSQL() & "(PDCTD1.status,1)=1 " & _
                         " group by PDCT1.AcNo having count(PDCT1.AcNo) >= " & nPDCRequired & ") "
                    End If

                Else


                    ' When AllRec is set, the query uses the same account-range and open/closed
                    ' filters but applies no cheque-date limit at all.
                    StrSQLText = StrSQLText & " LEFT OUTER JOIN Accounts ON PDCT.AcNo = Accounts.Acno where PDCT.AcNo between " & FromCode & " and " & ToCode & "" & " " & IIf(mOnlyClose = 0, " and " & GetIsNullForSQL() & "(accounts.status,0) <>9 ", " and " & GetIsNullForSQL() & "(accounts.status,0) = 9 ") & " "


                    ' Without a cut-off, the exclusion counts every pending detail row of the
                    ' account, whatever its cheque date.
                    If nPDCRequired > 0 Then
                        StrSQLText = StrSQLText & " and PDCT.AcNo not in " & _
                        " (select PDCT1.AcNo from PDCTransaction PDCT1, PDCTransactionDet PDCTD1 where PDCT1.Auto=PDCTD1.PDCAuto and " & _
                        GetIsNullForSQL() & "(PDCTD1.status,1)=1 " & _
                         " group by PDCT1.AcNo having count(PDCT1.AcNo) >= " & nPDCRequired & ") "
                    End If
                End If
                ' The report groups rows by account, so this ordering keeps each account's cheques
                ' together.
                StrSQLText = StrSQLText & " Order By PDCT.AcNo"

                ' The summary query ignores Frequency, AllRec and mOnlyClose, and always lists
                ' non-closed accounts in the code range. The inner query makes one row per header.
                ' count(*) counts the joined rows, so a header with no matching detail still
                ' counts 1. Paid, returned and pending come from correlated counts of detail
                ' statuses 3, 5 and 1, with null taken as 1.
                StrSQLText1 = "select ab.acno,ab.name,SUM(ab.TotalCheque) as TotalCheque,SUM(ab.PaidCheque) as PaidCheque, " & _
                              " Sum(ab.ReturnCheque) as ReturnCheque,SUM(ab.PendingCheque) as PendingCheque " & _
                              " from " & _
                              " (SELECT pdct.Auto,PDCT.AcNo,Accounts.Name, count(*) as TotalCheque, " & _
                              " (select count(*) from PDCTransactionDet d where d.PDCAuto = PDCT.Auto and " & GetIsNullForSQL() & "(d.status,1) = 3 ) as PaidCheque,  " & _
                              " (select count(*) from PDCTransactionDet d where d.PDCAuto = PDCT.Auto and " & GetIsNullForSQL() & "(d.status,1) = 5 ) as ReturnCheque, " & _
                              " (select count(*) from PDCTransactionDet d where d.PDCAuto = PDCT.Auto and " & GetIsNullForSQL() & "(d.status,1) = 1 ) as PendingCheque  " & _
                              " FROM  PDCTransaction PDCT Left Outer JOIN" & "    PDCTransactionDet PDCTD" & _
                              " ON PDCT.Auto = PDCTD.PDCAuto and " & GetIsNullForSQL() & "(PDCTD.status, 1) <> 9 and " & GetIsNullForSQL() & "(PDCT.status,0)<> 9 " & _
                              " LEFT OUTER JOIN Accounts ON PDCT.AcNo = Accounts.Acno " & _
                              "   where PDCT.AcNo between  " & FromCode & " and " & ToCode & " and " & GetIsNullForSQL() & "(accounts.status,0) <>9 "
                ' This applies the same pending-cheque exclusion as the detail query, but here
                ' without a date cut-off. The summary therefore covers the account set of the
                ' AllRec path.
                If nPDCRequired > 0 Then
                    StrSQLText1 = StrSQLText1 & " and PDCT.AcNo not in " & _
                    "  (select  PDCT1.AcNo from PDCTransaction PDCT1, PDCTransactionDet PDCTD1" & _
                     " where PDCT1.Auto=PDCTD1.PDCAuto and " & GetIsNullForSQL() & "(PDCTD1.status,1)=1 " & _
                     "  group by PDCT1.AcNo having count(PDCT1.AcNo) >= " & nPDCRequired & ")  "
                End If
                ' The inner grouping gives per-header counts. The outer grouping sums them per
                ' account, so an account with two headers of 3 and 2 pending cheques shows 5.
                StrSQLText1 = StrSQLText1 & _
                             " group by PDCT.AcNo,Accounts.Name, pdct.Auto) ab " & _
                              "  group by ab.acno,ab.name "

                StrSQLText1 = StrSQLText1 + "" & " Order by ab.acno"

                ' The title reads Close Account only when mOnlyClose is 1. The working date is
                ' formatted with en-US month names, so it prints as 10-Jan-2000 style text
                ' whatever the machine culture.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "PDC Outstanding Register " & IIf(mOnlyClose = 1, " ( Close Account ) ", " ( Active Account ) ") & " " & " From A/C No: " & FromCode & " To " & ToCode & " " & " For " & FreqName & "  " & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            AddToLog("GetPDCOutstandingReg", StrSQLText)

            ' The detail query decides whether the report has data. When it returns no rows, the
            ' summary query is never run.
            dtSearch = OpenDataTable(StrSQLText, "", True)

            If dtSearch.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The summary rows are fetched here but bound only when mDetSumm is 1.
            dtFromSrc = OpenDataTable(StrSQLText1, "", True)

            ' The detail rows feed the main report's first table. The report header text comes
            ' from the shared gStrRepHeader value.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtSearch)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' A failure while setting the Summary formula or the rptPDCSummary subreport is
            ' swallowed. The main report is still returned with blnData True.
            Try
                If (mDetSumm = 1) Then
                    objReport.m_Report.DataDefinition.FormulaFields("Summary").Text = 1
                    objReport.m_Report.Subreports("rptPDCSummary").Database.Tables(0).SetDataSource(dtFromSrc)
                End If
            Catch ex As Exception

            End Try
            blnData = True
            Return objReport.m_Report
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the per-account post-dated cheque statistics report from template 9108. It counts
    ''' detail rows by status for every header of each account in the code range, then sums those
    ''' counts per account.
    ''' </summary>
    Public Function GetPDCStatistics(ByRef blnData As Boolean, ByVal FromCode As Double, ByVal ToCode As Double, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal mworkingdate As System.DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSQLText As String

        Dim dtSearch As New DataTable
        Dim objReport As New clsCallReport

        Try
            If objReport.GetReport(9108, EnumClass.RptFileTypeEnum.Crystal, True) Then
                ' New counts status 1, Cancelled counts 9 and Matured counts 3, each with the
                ' cheque date inside the inclusive range. Total counts status 1 at any date. Null
                ' status counts as 0 here, so it falls in none of the columns. The comma join
                ' keeps only headers that have an Accounts row. The dates here use the SQL date
                ' string of the database type.
                StrSQLText = " select ab.AcNo,ab.Name,sum(New) New,sum(Cancelled) Cancelled,sum(Matured) Matured,sum(total) as Total from " & _
                            " (select T.AcNo, Ac.Name " & _
                            " ,(select count(*) from PDCTransactionDet A1 where A1.PDCAuto = T.Auto and " & GetIsNullForSQL() & "(A1.status,0)=1 and A1.ChequeDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & " ' ) New " & _
                            ",(select count(*) from PDCTransactionDet A1 where A1.PDCAuto = T.Auto and " & GetIsNullForSQL() & "(A1.status,0)=9 and A1.ChequeDate between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' ) Cancelled " & _
                            ",(select count(*) from PDCTransactionDet A1 where A1.PDCAuto = T.Auto and " & GetIsNullForSQL() & "(A1.status,0)=3 and A1.ChequeDate between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' ) Matured " & _
                            ",(select count(*) from PDCTransactionDet A1 where A1.PDCAuto = T.Auto and " & GetIsNullForSQL() & "(A1.status,0)=1 )  Total" & _
                            " from PDCTransaction T, Accounts Ac " & _
                            " where T.acno=ac.acno and T.Acno between " & FromCode & " and " & ToCode & ") ab " & _
                            " group by  ab.acno,ab.Name "

                ' The From and To dates use en-US dd-MMM-yyyy text. The working date is joined
                ' with its default string conversion, so its format follows the current culture.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "PDC Statistics  From A/C No: " & FromCode & " To " & ToCode & "  From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate
            End If

            AddToLog("GetPDCStatistics", StrSQLText)

            dtSearch = OpenDataTable(StrSQLText, "", True)

            ' When no account in the range has an Accounts row, the query returns nothing and no
            ' report is produced.
            If dtSearch.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtSearch)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the courier outward register from template 9110. It lists outward consignments booked
    ''' inside the inclusive date range for courier codes between FromCode and ToCode, optionally
    ''' narrowed by status.
    ''' </summary>
    Public Function GetCourierReg(ByRef blnData As Boolean, ByVal FromCode As Integer, ByVal ToCode As Integer, ByVal FromCourierNm As String, ByVal ToCourierNm As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal status As Integer, ByVal StatusNm As String, ByVal mworkingdate As System.DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSQLText As String

        Dim dtSearch As New DataTable
        Dim objReport As New clsCallReport

        Try
            If objReport.GetReport(9110, EnumClass.RptFileTypeEnum.Crystal, True) Then
                ' Every CourierOutward row is kept by the courier master and branch joins, and
                ' missing matches leave those columns null. Because the UPPER(CT.langid) test sits
                ' in WHERE, rows with no matching CourierType drop out despite the left join.
                ' StatusDesc1 is the constant 1 on every row.
                StrSQLText = " SELECT     CM.Code, CM.CompanyName, CM.WebAddress, CM.Status AS CMStatus, CBM.Code AS CBMBranchCode, CBM.BranchName, " & _
                                         " CBM.BrCode AS CBMCourierCode, CO.CourierCode, CO.PODNo, CO.BrCode, CO.BranchCode, CO.BookingDate, CO.Origin," & _
                                                 " CO.Destination, " & " CO.ConsigneeName, CO.ConsigneeAdd1, CO.ConsigneeAdd2, CO.ConsigneeCity," & _
                                                 " CO.ConsigneePin, CO.BookedBy, CO.NoOfPcs, CO.KGS, CO.Gms, " & _
                                                 " CO.Insurance, CO.CourierChrges, CO.EntryOpr, CO.EntryNode, CO.EntryDate, " & GetIsNullForSQL() & "(CO.Status, 0) AS Status, CO.ReceivedDate, CO.ReturnDate, " & _
                                                 " CO.CorrDate, CO.CorrOpr, CO.CorrNode, 1 AS StatusDesc1, CO.Couriertype, CT.Descr AS CourierTypeName " & _
                                " FROM         CourierBranchMaster CBM RIGHT OUTER JOIN " & _
                                                 " CourierOutward CO LEFT OUTER JOIN " & _
                                                " CourierMaster CM ON CO.CourierCode = CM.Code ON CBM.Code = CO.CourierCode AND CBM.BrCode = CO.BrCode LEFT OUTER JOIN " & _
                                                " CourierType CT ON CO.Couriertype = CT.Code " & _
                                " where CO.BookingDate between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' " & " and CO.CourierCode between " & FromCode & " and " & ToCode & " and UPPER(CT.langid)='EN-US'"

                ' The selector maps onto stored status codes: 2 keeps status 0 (null counts as 0),
                ' 3 keeps 1, 4 keeps 2 and 5 keeps 9. Any other value, such as 1, adds no status
                ' filter. For example, status 3 lists only rows whose stored status is 1.
                If status = 2 Then
                    StrSQLText = StrSQLText & " and " & GetIsNullForSQL() & "(CO.Status,0)=0"
                End If
                If status = 3 Then
                    StrSQLText = StrSQLText & " and " & GetIsNullForSQL() & "(CO.Status,0)=1"
                End If
                If status = 4 Then
                    StrSQLText = StrSQLText & " and " & GetIsNullForSQL() & "(CO.Status,0)=2"
                End If
                If status = 5 Then
                    StrSQLText = StrSQLText & " and " & GetIsNullForSQL() & "(CO.Status,0)=9"
                End If


                ' StatusNm is only shown in the title. The filter itself depends solely on the
                ' numeric status.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Courier Outward Register   From Courier Code: " & FromCode & " " & FromCourierNm & " To " & ToCode & " " & ToCourierNm & " From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & "  For " & StatusNm & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            AddToLog("GetCourierReg", StrSQLText)

            dtSearch = OpenDataTable(StrSQLText, "", True)

            If dtSearch.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtSearch)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetCourierReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the courier inward register from template 9111. It lists inward entries for courier
    ''' codes in the inclusive range and inward dates inside FromDate to ToDate, with no status
    ''' filter.
    ''' </summary>
    Public Function GetCourierINReg(ByRef blnData As Boolean, ByVal FromCode As Integer, ByVal ToCode As Integer, ByVal FromCourierNm As String, ByVal TocourierNm As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal mworkingdate As System.DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSQLText As String

        Dim dtSearch As New DataTable
        Dim objReport As New clsCallReport

        Try
            If objReport.GetReport(9111, EnumClass.RptFileTypeEnum.Crystal, True) Then

                ' The right join keeps every inward row even when its courier code has no
                ' CourierMaster row. In that case the master columns come back null.
                StrSQLText = " SELECT     CourierMaster.Code, CourierMaster.CompanyName, CourierMaster.WebAddress, CourierInward.Auto, CourierInward.BranchCode, " & _
                                         " CourierInward.InwDate, CourierInward.PODNumber, CourierInward.CourierCode, CourierInward.Consignor, CourierInward.Consignee, " & _
                                         " CourierInward.NoOfPcs, CourierInward.Remarks, CourierInward.ChargesPaid, CourierInward.EntryOpr, CourierInward.EntryNode, " & _
                                         " CourierInward.EntryDate, CourierInward.Status, CourierInward.CorrDate, CourierInward.CorrOpr, CourierInward.CorrNode " & _
                                         " FROM         CourierMaster RIGHT OUTER JOIN " & _
                                         " CourierInward ON CourierMaster.Code = CourierInward.CourierCode " & _
                                         " where CourierInward.CourierCode  between " & FromCode & " and " & ToCode & " " & _
                                         " and CourierInward.INWDate between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' "


                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Courier Inward Register   From Courier Code: " & FromCode & " " & FromCourierNm & " To " & ToCode & " " & TocourierNm & " From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To" & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & "  As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            AddToLog("GetCourierINReg", StrSQLText)

            dtSearch = OpenDataTable(StrSQLText, "", True)

            If dtSearch.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtSearch)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns branch codes with a display text of the form [code] name, ordered by code. For
    ''' example, code 12 named Main shows as [12] Main.
    ''' </summary>
    Public Function GetBranch() As DataTable
        Try
            Dim StrSQLText As String

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle joins strings with ||, and code is turned into text by the database
                ' during the concatenation.
                StrSQLText = "select distinct code,'['" & " || rtrim(ltrim(code)) || " & "']'" & " || ' '" & " || name as name" & " from BranchMaster" & " order by code"
            Else
                ' Other databases join with +, so str() first turns the numeric code into text,
                ' and the trims strip the padding that str() adds.
                StrSQLText = "select distinct code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ name as name" & " from BranchMaster" & " order by code"
            End If

            Return OpenDataTable(StrSQLText, "BranchMaster", True)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetBranch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the users of one branch, with a display text built the same way as the branch list
    ''' but from code and alphacode. Branchid is placed into the SQL as a number.
    ''' </summary>
    Public Function GetUser(ByVal Branchid As Integer) As DataTable
        Try
            Dim StrSQLText As String

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                StrSQLText = "select code,alphacode,'['" & " || rtrim(ltrim(code)) || " & "']'" & " || ' '" & " || alphacode as name" & " from Users where Branchcode=" & Branchid
            Else
                StrSQLText = "select code,alphacode,'['+rtrim(ltrim(str(code)))+']'+ ' '+ alphacode as name" & " from Users where Branchcode=" & Branchid
            End If

            Return OpenDataTable(StrSQLText, "Users", True)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetUser", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns code and alphacode for every user in every branch, with no display column and no
    ''' ordering.
    ''' </summary>
    Public Function GetAllUser() As DataTable
        Try
            Dim StrSQLText As String

            StrSQLText = "select code,alphacode from Users"

            Return OpenDataTable(StrSQLText, "Users", True)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetUser", g_modName, True)
        End Try
    End Function

End Class
