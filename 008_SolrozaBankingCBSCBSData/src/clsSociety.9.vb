' Builds several printable register reports for loans and their securities: lien-backed deposit
' loans, insurance renewals, vehicle tax renewals and vehicle keys. Every method follows the same
' sequence. It builds a SQL string from an account-number range and optional dates, then loads it
' through OpenDataTable and returns Nothing when no rows come back. It then asks a clsCallReport
' for a numbered layout, binds the table to the report and any subreport, and fills the title,
' branch, user and RepType fields. Only after all of that does it set blnData and return the
' ReportDocument. The methods share DBType, gStrRepHeader and g_modName, and rethrow any failure
' through LANVOVEXError, tagged with the method's name.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsSociety
    Inherits clsCommon

#Region " DCB Security Deposit Loan Report "

    ''' <summary>
    ''' Lists each lien noted against a loan account in the range mFromNo to mToNo whose noting date
    ''' falls between mFromDate and mToDate, inclusive on both ends. Each row carries the pledged
    ''' deposit and the loan's disbursement data. mBranchId and mWorkingDate take no part in the
    ''' query or the report text.
    ''' </summary>
    Public Function DCBSecurityDepositLoanReport(ByRef blnData As Boolean, ByVal mFromNo As Double,
                                            ByVal mToNo As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer,
                                            ByVal mWorkingDate As Date) As ReportDocument
        Dim myReport As New clsCallReport
        Dim SQLStr As String
        Dim myDataTable As New DataTable

        Try

            ' The SQL Server and Oracle branches yield the same column list. They differ only in
            ' how subquery columns are aliased: SQL Server uses "Alias=(Select …)" and Oracle uses
            ' "(Select …) as Alias".
            If DBType = DataBaseTypeEnum.SqlServer Then
                ' Joins Lien to DepositMaster on account and deposit number, to Accounts for the
                ' depositor's name, and to LoanDetails on the lien-for account. Lien rows whose
                ' Indicator is 9 are dropped. The loan's name, alpha code and account-type name
                ' come from correlated subqueries on AccountMaster and AccountType. LienForAccount
                ' is returned twice, as LoanAc1 and as LoanAc.
                SQLStr = "Select  N.AcNo As DepAcno, N.LienForAccount As LoanAc1,N.DepositNumber,  " & _
                    " DepositAlpha=(Select AlphaCode From AccountType Where Code = D.Scheme)," & _
                    " A.Name As DepName,D.DepositAmount,D.DepositDate,D.ReceiptNumber, D.MaturityDate, " & _
                    " N.LienForAccount As LoanAc, LoanName=(Select Name From AccountMaster where Acno=N.LienForAccount)," & _
                    " LoanAlpha=(Select AlphaCode From AccountType Where " & _
                    " Code in(Select AcType From AccountMaster where Acno=N.LienForAccount))," & _
                    " LoanAlphaDescr=(Select AccountName From AccountType Where Code in(Select AcType " & _
                    " From AccountMaster where Acno=N.LienForAccount))," & _
                    " l.LastDisbDate , l.Principle, l.FirstInstDate From Lien N,LoanDetails L,DepositMaster D  , Accounts A " & _
                    " Where(A.Acno = d.Acno And n.AcNo = D.AcNo And n.DepositNumber = D.DepositNumber And N.LienForAccount = L.Acno) And N.Indicator <> 9 " & _
                    " And N.LienForAccount  Between " & mFromNo & " and " & mToNo & "" & _
                    " And N.NotingDate Between '" & GetDateStringForSQL(mFromDate, False) &
                    "' And '" & GetDateStringForSQL(mToDate, False) & "'  Order by  N.Acno "

            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Same query as the SQL Server branch, built up piece by piece. A change to either
                ' branch must be mirrored in the other, or the report will see different columns
                ' depending on DBType.
                SQLStr = " Select  N.AcNo As DepAcno, N.LienForAccount As LoanAc1,N.DepositNumber,  "
                SQLStr = SQLStr & " (Select AlphaCode From AccountType Where Code = D.Scheme) as DepositAlpha,  "
                SQLStr = SQLStr & " A.Name As DepName,D.DepositAmount,D.DepositDate,D.ReceiptNumber, D.MaturityDate,  "
                SQLStr = SQLStr & " N.LienForAccount As LoanAc, (Select Name From AccountMaster where Acno=N.LienForAccount) as LoanName,  "
                SQLStr = SQLStr & " (Select AlphaCode From AccountType Where  "
                SQLStr = SQLStr & " Code in(Select AcType From AccountMaster where Acno=N.LienForAccount)) as LoanAlpha,  "
                SQLStr = SQLStr & " (Select AccountName From AccountType Where Code in(Select AcType  "
                SQLStr = SQLStr & " From AccountMaster where Acno=N.LienForAccount)) as LoanAlphaDescr,  "
                SQLStr = SQLStr & " l.LastDisbDate , l.Principle, l.FirstInstDate From Lien N,LoanDetails L,DepositMaster D  , Accounts A  "
                SQLStr = SQLStr & " Where(A.Acno = d.Acno And n.AcNo = D.AcNo And n.DepositNumber = D.DepositNumber And N.LienForAccount = L.Acno) And N.Indicator <> 9   "
                SQLStr = SQLStr & " And N.LienForAccount  Between " & mFromNo & " and " & mToNo & "  "
                SQLStr = SQLStr & " And N.NotingDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "'   "
                SQLStr = SQLStr & " Order by  N.Acno "
            End If

            myDataTable = OpenDataTable(SQLStr, "", True)

            ' When no rows come back, the method returns Nothing before blnData is touched, so
            ' callers must check for Nothing as well as the flag.
            If myDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' Report layout 11029 is requested for Excel output. If GetReport returns False,
            ' execution leaves the If and the function ends with its default value of Nothing, and
            ' blnData stays unchanged.
            If myReport.GetReport(11029, RptFileTypeEnum.Excel, True) = True Then
                ' Only the first table of the report is bound, so the layout's field names must
                ' match the SQL aliases above, such as DepAcno, LoanAlpha and Principle.
                myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)

                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Security Deposit Loan Register "
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                ' Shows the operator and terminal together; for example, user "teller1" on
                ' terminal 4 prints as "teller1 / 4".
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                ' Records the filters used. Both dates use the dd/MM/yyyy pattern, whatever the
                ' database's own date format is.
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtSelection"),
                            TextObject).Text = "Acno Between " & mFromNo & " - " & mToNo & "  " & _
                "And Date Between " & mFromDate.ToString("dd/MM/yyyy") & " And " & mToDate.ToString("dd/MM/yyyy")
                ' The ByRef flag is raised only on this path, after the report has been fully
                ' populated.
                blnData = True
                Return myReport.m_Report

            End If
        Catch ex As Exception
            ' Every failure, from the query or from a missing report object name, is rethrown as
            ' the exception built by LANVOVEXError, tagged with this method's name.
            Throw LANVOVEXError(ex, "DCBSecurityDepositLoanReport", g_modName, True)
        End Try

    End Function

#End Region

#Region " DCB Loan Insurance Outstanding Report "

    ''' <summary>
    ''' Lists insurance policies for accounts in the range. mReportId selects the date filter and
    ''' mDetail selects whether a summary subreport is attached, giving four possible layouts.
    ''' mFromDate and mToDate are Objects and are used only when mReportId is 2.
    ''' </summary>
    Public Function DCBLoanInsuranceReport(ByRef blnData As Boolean, ByVal mFromNo As Double,
                                            ByVal mToNo As Double, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer,
                                            ByVal mWorkingDate As Date, ByVal mReportId As Integer, ByVal mDetail As Boolean) As ReportDocument
        Dim myReport As New clsCallReport
        Dim SQLStr As String
        Dim myDataTable As New DataTable

        Try
            ' The base query joins insuranceMaster to accounts and accounttype. It drops accounts
            ' whose status is 9, with a null status passed through the function named by
            ' GetIsNullForSQL with 0 as the fallback. Remark is returned as an empty string so the
            ' layout has a column for it.
            SQLStr = " select a.renewaldate as duedate,c.alphacode as AcType,c.accountname,b.acno as Acno, " & _
                        "b.name, a.policyno,  a.insuranceamount,'' as Remark,insurancedate " & _
                        " from insuranceMaster a, accounts b,accounttype c  " & _
                        "Where a.acno = b.acno And b.AcType = c.code  and " & GetIsNullForSQL() & "(b.status,0) <>9  and a.acno between " & mFromNo & " and " & mToNo & ""

            ' Mode 2 keeps policies whose renewal date lies between the two given dates and orders
            ' them by renewal date.
            If mReportId = 2 Then
                SQLStr = SQLStr & " and a.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by a.Renewaldate  "

            End If
            ' Mode 1 keeps only renewals strictly after the working date and orders them by
            ' account, then by renewal date. Any other mReportId adds no date filter and no
            ' ordering, yet it still takes the non-1 layout branch below.
            If mReportId = 1 Then
                SQLStr = SQLStr & " and a.renewaldate > '" & GetDateStringForSQL(mWorkingDate, False) & "' "
                SQLStr = SQLStr & " order by a.acno,a.renewaldate "

            End If

            myDataTable = OpenDataTable(SQLStr, "", True)

            If myDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' Layout choice: mode 1 with detail gives 11030 with the rptInsuOStandRegSumm
            ' subreport, and mode 1 without detail gives 11031. Any other mode with detail gives
            ' 11032 with rptInsuOStandRegDateSumm, and without detail gives 11033.
            If mReportId = 1 Then
                If mDetail = True Then
                    If myReport.GetReport(11030, RptFileTypeEnum.Excel, True) = True Then
                        myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)
                        ' The subreport is bound to the same DataTable as the main report, so it
                        ' summarises exactly the rows shown in the detail section.
                        myReport.m_Report.Subreports("rptInsuOStandRegSumm").Database.Tables(0).SetDataSource(myDataTable)
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        ' Under Option Strict Off, the integer mode is converted implicitly to
                        ' formula text, so the layout's RepType formula receives "1" or "2".
                        myReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mReportId
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                        ' A subreport has its own text objects and formula fields. The header and
                        ' RepType values must be set here again, because setting them on the main
                        ' report does not reach them.
                        With myReport.m_Report.Subreports("rptInsuOStandRegSumm")
                            .DataDefinition.FormulaFields("RepType").Text = mReportId
                            CType(.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        End With
                    Else
                        ' When the layout cannot be obtained, Exit Function returns Nothing, and
                        ' blnData is left as the caller passed it.
                        Exit Function
                    End If
                Else
                    If myReport.GetReport(11031, RptFileTypeEnum.Excel, True) = True Then
                        myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        myReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mReportId
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                    Else
                        Exit Function
                    End If
                End If
            Else
                If mDetail = True Then
                    If myReport.GetReport(11032, RptFileTypeEnum.Excel, True) = True Then
                        myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)
                        myReport.m_Report.Subreports("rptInsuOStandRegDateSumm").Database.Tables(0).SetDataSource(myDataTable)
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        myReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mReportId
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                        With myReport.m_Report.Subreports("rptInsuOStandRegDateSumm")
                            .DataDefinition.FormulaFields("RepType").Text = mReportId
                            CType(.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        End With
                    Else
                        Exit Function
                    End If
                Else
                    If myReport.GetReport(11033, RptFileTypeEnum.Excel, True) = True Then
                        myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Insurance OutStanding Register (A/c Type Wise) For The A/c From " & mFromNo & " To " & mToNo & " As On Dated " & mWorkingDate.ToString("dd/MM/yyyy")
                        myReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mReportId
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                    Else
                        Exit Function
                    End If

                End If
            End If

            ' This point is reached only after one of the four layouts has been loaded and filled.
            blnData = True
            Return myReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBLoanInsuranceReport", g_modName, True)
        End Try
    End Function

#End Region

#Region " DCB Vehicle Tax Renew Report "

    ''' <summary>
    ''' Lists vehicle tax records for accounts in the range, with accounts of status 9 left out.
    ''' When mDateWise is True, only records whose tax-paid-up-to date falls within mFromDate to
    ''' mToDate are kept, sorted by that date. Otherwise every record in the range is returned with
    ''' no ORDER BY.
    ''' </summary>
    Public Function DCBTaxRenewReport(ByRef blnData As Boolean, ByVal mFromNo As Double,
                                            ByVal mToNo As Double, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer,
                                            ByVal mWorkingDate As Date, ByVal mDateWise As Boolean) As ReportDocument

        Dim myReport As New clsCallReport
        Dim SQLStr As String
        Dim myDataTable As New DataTable
        Try
            ' AccNo is acno minus (acno/10000000)*10000000. When the division truncates, as it
            ' does for integer columns, 120000345 gives 120000345 − 12×10000000 = 345. When the
            ' division is exact, the expression gives 0. DueDate and taxpaidupto hold the same
            ' value, as do taxpaiddate and taxpaidfrom.
            SQLStr = "select a.taxpaidupto as DueDate,c.alphacode as AcType,c.accountname,a.acno,  " & _
                    "b.name as PartyName,taxpaiddate,  a.taxpaiddate as taxpaidfrom,a.taxpaidupto,  a.taxamount,a.acno-(a.acno/10000000)*10000000 as AccNo " & _
                    "from vehiclesecurity a, accounts b, accounttype c  " & _
                    "Where a.acno = b.acno And b.AcType = c.code  and a.acno between " & mFromNo & " and " & mToNo & " and " & GetIsNullForSQL() & "(b.status,0)<>9 "
            ' The date clause carries its own ORDER BY, so nothing may be appended to SQLStr after
            ' it.
            If mDateWise = True Then
                SQLStr = SQLStr & " and a.taxpaidupto between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' Order by a.taxpaidupto"
            End If

            myDataTable = OpenDataTable(SQLStr, "", True)

            If myDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If myReport.GetReport(11036, RptFileTypeEnum.Excel, True) = True Then
                myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)

                ' Only the title wording changes between modes; both modes use the same layout,
                ' 11036.
                If mDateWise = True Then
                    CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Tax Renew Register (Date Wise) As On Date : " + mWorkingDate.ToString("dd/MM/yyyy")
                Else
                    CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Tax Renew Register (A/c Type Wise) As On Date : " + mWorkingDate.ToString("dd/MM/yyyy")
                End If
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)

                ' CDate converts the Object date parameters for display. The selection line prints
                ' them in both modes, although the query filters on them only when mDateWise is
                ' True.
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtSelection"),
                      TextObject).Text = "Account No From :" & mFromNo & " To " & mToNo & " And Due Date From " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy")
                ' RepType becomes 2 for date-wise output and 1 otherwise, which matches the
                ' numbering used by the other methods.
                myReport.m_Report.DataDefinition.FormulaFields("RepType").Text =
                        IIf(mDateWise = True, 2, 1)

                blnData = True
                Return myReport.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBTaxRenewReport", g_modName, True)
        End Try

    End Function

#End Region

#Region " DCB Vehicle Key Report "

    ''' <summary>
    ''' Lists vehicle keys held as security. Mode 1 shows keys received between mFromDate and
    ''' mToDate for accounts in the range. Any other mode shows keys not yet released, for all
    ''' accounts. A summary subreport always receives every vehicle security row whose account
    ''' status is not 9.
    ''' </summary>
    Public Function DCBVehicleKeyReport(ByRef blnData As Boolean, ByVal mFromNo As Double,
                                            ByVal mToNo As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer,
                                            ByVal mWorkingDate As Date, ByVal mReportID As Integer) As ReportDocument

        Dim myReport As New clsCallReport
        Dim SQLStr As String
        Dim myDataTable As New DataTable
        Dim myDataTable1 As New DataTable
        Dim SQLStr1 As String

        Try
            ' Mode 1 also requires a non-empty key number: a null key number is passed through the
            ' GetIsNullForSQL function with an empty-string fallback and compared against ''.
            If mReportID = 1 Then
                SQLStr = "select c.alphacode as AcType,c.accountname,b.acno as Acno,b.name as PartyName, " & _
                            " a.permintdetails, a.KeyNo, a.KeyReleaseDate, a.keyrecvdate, a.vehicleType, a.vehicleNumber " & _
                            " from vehiclesecurity a, accounts b, accounttype c " & _
                            "Where a.acno = b.acno And b.AcType = c.code  and " & GetIsNullForSQL() & "(b.status,0)<>9 and a.keyrecvdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and " & GetIsNullForSQL() & "(a.keyno,'')<>'' and a.acno between " & mFromNo & " and " & mToNo & " order by a.acno"
            Else
                ' This query has no account-range or date filter. The range still appears in the
                ' title below, but here it does not limit the rows.
                SQLStr = "select c.alphacode as AcType,c.accountname,b.acno as Acno,b.name as PartyName, " & _
                " a.permintdetails, a.KeyNo, a.KeyReleaseDate,a.keyrecvdate,a.vehicleType,a.VehicleNumber " & _
                " from vehiclesecurity a, accounts b, accounttype c " & _
                "Where a.acno = b.acno And b.AcType =  c.code and " & GetIsNullForSQL() & "(b.status,0)<>9 and a.keyreleasedate is null  order by a.acno"
            End If
            ' The summary query repeats the column list without the mode's filters, so the
            ' subreport covers all vehicle security accounts whatever is selected above.
            SQLStr1 = "select c.alphacode as AcType,c.accountname,b.acno as Acno,b.name as PartyName, " & _
            "a.permintdetails,  a.KeyNo,a.KeyReleaseDate,a.keyrecvdate,a.VehicleType,a.vehicleNumber " & _
            " from vehiclesecurity a,  accounts b, accounttype c " & _
            "Where a.acno = b.acno And b.AcType = c.code and " & GetIsNullForSQL() & "(b.status,0)<>9 order by a.acno"

            ' Both tables are loaded before the empty check, so the summary query runs even when
            ' the main query returns nothing.
            myDataTable = OpenDataTable(SQLStr, "", True)
            myDataTable1 = OpenDataTable(SQLStr1, "", True)


            ' Only the main table's row count decides whether a report is produced; an empty
            ' summary table still yields a report.
            If myDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If myReport.GetReport(11034, RptFileTypeEnum.Excel, True) = True Then
                myReport.m_Report.Database.Tables(0).SetDataSource(myDataTable)
                ' Unlike the insurance report, the subreport here gets its own DataTable instead
                ' of sharing the main one.
                myReport.m_Report.Subreports("rptVehicleKeyRegSumm").Database.Tables(0).SetDataSource(myDataTable1)
                If mReportID = 1 Then
                    CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Key Register For The A/c From " & mFromNo & " To " & mToNo & " As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                Else
                    CType(myReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Key OutStanding Register For The A/c From " & mFromNo & " To " & mToNo & " As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                End If

                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(myReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId + " / " + CStr(mTerminalId)

                ' The mode is passed through to the layout unchanged, so any value other than 1
                ' reaches the RepType formula as it stands.
                myReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mReportID
                blnData = True
                Return myReport.m_Report
            End If

        Catch ex As Exception
            ' As elsewhere, the failure is wrapped by LANVOVEXError with this method's name and
            ' rethrown to the caller.
            Throw LANVOVEXError(ex, "DCBVehicleKeyReport", g_modName, True)
        End Try
    End Function


#End Region

End Class
