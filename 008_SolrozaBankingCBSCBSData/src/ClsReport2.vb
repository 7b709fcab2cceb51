' Builds Crystal Reports documents for four listings: advance cheques, Haj transactions, and two
' bidder listings for one auction. The constructors fill the branch header fields and a SQL parser
' set to the current database type, and compose the header string that every report later
' displays. Each report method follows the same path: load a report definition through
' clsCallReport, build a SQL string from the filter arguments, log it, open a DataTable, bind it
' to the report's first table, then fill the heading text objects. blnData tells the caller
' whether rows were found, and Nothing is returned when the definition fails to load or no rows
' match.
Option Strict Off
Option Explicit On

Imports System.String
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.General

Partial Public Class ClsReport2
    Inherits clsCommon

    Public gOuterJoin As String
    Public SqP As clsSqlParser
    ''' <summary>
    ''' Module name passed to LANVOVEXError when a report method rethrows an exception.
    ''' </summary>
    Public g_modName As String
    Private strError As String = ""
    Private gStrRepHeader As String         'Report Header in Each Report

    Public PartyStmtTrnType As Short

    ''' <summary>
    ''' Reads bank name, branch, city and state from a NewHeader built for the banking product from
    ''' the application base directory, and composes gStrRepHeader from them.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        'added for Sending Reporting Property to Base Class
        MyBase.new(pUseReportingServer)

        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName()

        Dim objHeader As New NewHeader(NewHeader.Products.Banking, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHeader.ClientName1
        gBranchState = objHeader.State
        gBranchCity = objHeader.City
        gBranchName = objHeader.ClientName2
        ' For example, bank "Bank A", branch "Main", city "City C" and state "State S" give "Bank
        ' A, Main, City C, State S".
        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objHeader = Nothing
    End Sub

    ''' <summary>
    ''' Delegates to the main constructor with the reporting-server flag off.
    ''' </summary>
    Public Sub New()
        Me.new(False)
    End Sub

    ''' <summary>
    ''' Only the bank name comes from NewHeader here; the branch name, city and state come from the
    ''' caller and go into the header in that order.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        'added for Sending Reporting Property to Base Class
        MyBase.new(pUseReportingServer)

        SqP = New clsSqlParser
        SqP.RDBMSType = DBaseName()

        Dim objHeader As New NewHeader(NewHeader.Products.Banking, AppDomain.CurrentDomain.BaseDirectory)

        gBankName = objHeader.ClientName1
        gBranchName = strBranchName
        gBranchCity = strBranchCity
        gBranchState = strBranchState

        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objHeader = Nothing
    End Sub

    ''' <summary>
    ''' Same as the constructor above, with the reporting-server flag off.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Me.new(strBranchName, strBranchCity, strBranchState, False)
    End Sub


    ''' <summary>
    ''' Lists advance cheques filtered by inclusive ranges of account number, amount, cheque number
    ''' and cheque date. Non-head-office branches are limited to their own rows. mstrRptWise selects
    ''' the sort order. If the report definition fails to load, blnData is left as the caller passed
    ''' it.
    ''' </summary>
    Public Function GetAdvanceChequeList(ByRef blnData As Boolean, _
     ByVal mstrRptWise As String, ByVal mintchequeType As Short, ByVal intChequeStatus As Short, ByVal mdblStAcNo As Long, _
      ByVal mdblEndStAcNo As Double, ByVal mcurStChequeAmt As Decimal, ByVal mcurEndChequeAmt As Decimal, ByVal mlngStChequeNo As Integer, _
      ByVal mlngEndChequeNo As Integer, _
      ByVal mvrStChequeDate As Date, ByVal mvrEndChequeDate As Date, _
      ByVal mWorkingDaet As Date, ByVal mBranchCode As Integer, _
      ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim oDTAdvanceCheque As New DataTable
        Dim CallReport As New clsCallReport
        Dim strSql As String

        Try

            GetAdvanceChequeList = Nothing
            ' The report definition must load before m_Report is touched; if it fails, execution
            ' falls through to return Nothing.
            If CallReport.GetReport(29, EnumClass.RptFileTypeEnum.Datareport, True) = True Then
                ' The credit account and its type are inner-joined, so a cheque needs a matching
                ' credit account to appear. The debit account is left-outer-joined, so a cheque
                ' without one still appears with null debit columns. Bank and branch names come
                ' from subqueries scoped to the cheque's own branchcode.
                strSql = "select ac1.alphacode as crac, " & _
                  " a.acno, am1.name as crname," & _
                  "a.trndate,a.chequeno,a.amount," & _
                  " ac2.alphacode as drac, a.debitaccount as dracno, am2.name as drname, " & _
                  "(select name from clearingbanks where code=a.clgbankcode and branchcode = a.branchcode) as bkname, " & _
                  " (select name from clearingbranches where code=a.clgbranchcode and bankcode=a.clgbankcode and branchcode = a.branchcode) as brname, " & _
                  " a.Status , a.Remarks,a.TrnType chqType,ac1.AlphaCode,ac1.CurrencyCode,ac2.AlphaCode as AlphaCodeDebit,ac2.CurrencyCode as CurrencyCodeDebit " & _
                  " from advancecheques a left outer join accounts am2 on a.debitaccount = am2.acno " & _
                  " left outer join accounttype ac2 on ac2.Code = am2.actype and UPPER(ac2.CurrencyCode) = UPPER(am2.CurrencyCode), " & _
                  " accounts am1, accounttype ac1 " & _
                  " where a.acno = am1.acno and ac1.code = am1.Actype and UPPER(ac1.CurrencyCode) = UPPER(am1.CurrencyCode) "

                ' BETWEEN is inclusive at both ends; for example, accounts 100 to 200 become
                ' "a.acno between 100 and 200". A start value greater than the end value matches
                ' nothing.
                strSql = strSql & " and  a.acno between " & mdblStAcNo & " and " & mdblEndStAcNo & " And  a.amount  between " & mcurStChequeAmt & " and " & mcurEndChequeAmt
                ' Dates are formatted by GetDateStringForSQL and wrapped in quotes; numeric limits
                ' are concatenated as plain literals.
                strSql = strSql & " and  a.chequeno between " & mlngStChequeNo & " and " & mlngEndChequeNo & " And  a.trndate  between '" & GetDateStringForSQL(mvrStChequeDate, False) & "' and '" & GetDateStringForSQL(mvrEndChequeDate, False) & "'"
                ' A caller on the head office branch code sees all branches, while any other
                ' branch adds a filter on its own code.
                If mBranchCode <> HOBRANCHCODE Then strSql = strSql & " and a.branchcode =" & mBranchCode
                ' The comparison ignores case. "RC" appends no ORDER BY, so row order is left to
                ' the database. "AC" sorts by account number, and any other value sorts by
                ' transaction type.
                If UCase(mstrRptWise) = "RC" Then
                ElseIf UCase(mstrRptWise) = "AC" Then
                    strSql = strSql & " Order By a.Acno"
                Else
                    strSql = strSql & " Order By a.TrnType"
                End If
                AddToLog("GetAdvanceChequeLists", strSql)
                oDTAdvanceCheque = OpenDataTable(strSql, "", True)

                ' An empty result sets blnData to False and returns before anything is bound to
                ' the report.
                If oDTAdvanceCheque.Rows.Count = 0 Then

                    blnData = False
                    GetAdvanceChequeList = Nothing

                    Exit Function
                End If
                ' Only the report's first table is bound, so the report must expect the column
                ' aliases used in the query.
                CallReport.m_Report.Database.Tables(0).SetDataSource(oDTAdvanceCheque)
                ' A failure here, such as a text object missing from the report file, is
                ' swallowed. Texts set before the failure keep their values and the rest are
                ' skipped, but the bound report is still returned.
                Try
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Advance From Ac No " & mdblStAcNo & " To " & mdblEndStAcNo

                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                    ' The date comes from the working-date argument and the time from the machine
                    ' clock, so the two can belong to different days.
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDaet.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception
                End Try
                blnData = True
                GetAdvanceChequeList = CallReport.m_Report
                Exit Function
            End If
            GetAdvanceChequeList = Nothing
            Exit Function
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetAdvanceChequeList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists Haj transactions between two dates, inclusive, for one currency matched without regard
    ''' to case.
    ''' </summary>
    Public Function GetHajTransactionList(ByRef blnData As Boolean, _
                            ByVal mFromDate As Date, _
                            ByVal mToDate As Date, _
                            ByVal mCurrencyCode As String, _
                            ByVal mWorkingDate As Date, _
                            ByVal mBranchCode As Integer, _
                            ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim oDTHaj As New DataTable
        Dim CallReport As New clsCallReport
        Dim strSql As String

        Try

            GetHajTransactionList = Nothing
            If CallReport.GetReport(2000, EnumClass.RptFileTypeEnum.Datareport, True) = True Then
                ' The WHERE clause is appended directly to the base query from
                ' dbHelper.GetSelectQuery. The currency is upper-cased and its quotes doubled, so
                ' "us'd" becomes 'US''D' and is compared with UPPER(CurrencyCode).
                strSql = dbHelper.GetSelectQuery("TrnHajTransactions") & " where TrnDate  between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and UPPER(CurrencyCode)='" & mCurrencyCode.ToUpper.Replace("'", "''") & "'"
                AddToLog("GetHajTransactionList", strSql)
                oDTHaj = OpenDataTable(strSql, "", True)

                If oDTHaj.Rows.Count = 0 Then

                    blnData = False
                    GetHajTransactionList = Nothing

                    Exit Function
                End If
                CallReport.m_Report.Database.Tables(0).SetDataSource(oDTHaj)
                Try
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    ' The dates use the default Date-to-string conversion, so their format follows
                    ' the current culture, unlike the fixed dd/MMM/yyyy of the system date.
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtReportTitle"), TextObject).Text = "Haj Transaction Report Date From : " & mFromDate & " To : " & mToDate
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtCurrency"), TextObject).Text = "Currency : " & mCurrencyCode
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtUserID"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception
                End Try
                blnData = True
                GetHajTransactionList = CallReport.m_Report
                Exit Function
            End If
            GetHajTransactionList = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHajTransactionList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists bids with a positive amount for one auction number, highest rate first, and heads the
    ''' report with auction details taken from the first row.
    ''' </summary>
    Public Function GetBidderSelectionList(ByRef blnData As Boolean, _
                            ByVal mAuctionNum As Integer, _
                            ByVal mWorkingDate As Date, _
                            ByVal mBranchCode As Integer, _
                            ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim oDTBidderView As New DataTable
        Dim CallReport As New clsCallReport
        Dim strSql As String
        Dim strTransactionType As String

        Try

            GetBidderSelectionList = Nothing
            If CallReport.GetReport(2001, EnumClass.RptFileTypeEnum.Datareport, True) = True Then
                ' Every row has the same AuctionNumber, so the auction fields of the first row
                ' stand for the whole auction.
                strSql = dbHelper.GetSelectQuery("BidderView") & " WHERE  AuctionNumber = " & mAuctionNum & " and Amount > 0 Order by Rate desc"
                AddToLog("GetBidderSelectionList", strSql)
                oDTBidderView = OpenDataTable(strSql, "", True)

                If oDTBidderView.Rows.Count = 0 Then
                    blnData = False
                    GetBidderSelectionList = Nothing
                    Exit Function
                End If

                ' An AuctionType of 1 is labelled Selling, and any other value is labelled Buying.
                If oDTBidderView.Rows(0)("AuctionType") = 1 Then
                    strTransactionType = "Selling"
                Else
                    strTransactionType = "Buying"
                End If

                CallReport.m_Report.Database.Tables(0).SetDataSource(oDTBidderView)
                Try
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    ' The title joins the label, the auction amount, the source currency and the
                    ' auction date from the first row, for example "List Of Bidding Entries
                    ' Selling 5000 USD auction dated on ...".
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtReportTitle"), TextObject).Text = "List Of Bidding Entries  " & strTransactionType & " " & oDTBidderView.Rows(0)("AuctionAmount") & " " & oDTBidderView.Rows(0)("CurrencyFrom") & " auction dated on " & oDTBidderView.Rows(0)("AuctionDate")
                    ' The quantity column is headed with CurrencyFrom and the amount column with
                    ' CurrencyTo.
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSelling"), TextObject).Text = strTransactionType & " (" & oDTBidderView.Rows(0)("CurrencyFrom") & ")"
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSellingAmt"), TextObject).Text = strTransactionType & " Amount" & " (" & oDTBidderView.Rows(0)("CurrencyTo") & ")"

                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtUserID"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception
                End Try
                blnData = True
                GetBidderSelectionList = CallReport.m_Report
                Exit Function
            End If
            GetBidderSelectionList = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBidderSelectionList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query and fills the same headings as GetBidderSelectionList, but loads report
    ''' definition 2002 instead of 2001.
    ''' </summary>
    Public Function GetBidderSelectionAfterCuttOfRateList(ByRef blnData As Boolean, _
                          ByVal mAuctionNum As Integer, _
                          ByVal mWorkingDate As Date, _
                          ByVal mBranchCode As Integer, _
                          ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim oDTBidderView As New DataTable
        Dim CallReport As New clsCallReport
        Dim strSql As String
        Dim strTransactionType As String

        Try

            GetBidderSelectionAfterCuttOfRateList = Nothing
            If CallReport.GetReport(2002, EnumClass.RptFileTypeEnum.Datareport, True) = True Then
                ' The filter and sort order match GetBidderSelectionList exactly.
                strSql = dbHelper.GetSelectQuery("BidderView") & " WHERE  AuctionNumber = " & mAuctionNum & " and Amount > 0 Order by Rate desc"
                AddToLog("GetBidderSelectionAfterCuttOfRateList", strSql)
                oDTBidderView = OpenDataTable(strSql, "", True)

                If oDTBidderView.Rows.Count = 0 Then
                    blnData = False
                    GetBidderSelectionAfterCuttOfRateList = Nothing
                    Exit Function
                End If

                ' The table is bound before the transaction label is chosen. Neither step depends
                ' on the other, so the order differs from GetBidderSelectionList without changing
                ' the result.
                CallReport.m_Report.Database.Tables(0).SetDataSource(oDTBidderView)

                If oDTBidderView.Rows(0)("AuctionType") = 1 Then
                    strTransactionType = "Selling"
                Else
                    strTransactionType = "Buying"
                End If

                Try
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtReportTitle"), TextObject).Text = "List Of Bidding Entries  " & strTransactionType & " " & oDTBidderView.Rows(0)("AuctionAmount") & " " & oDTBidderView.Rows(0)("CurrencyFrom") & " auction dated on " & oDTBidderView.Rows(0)("AuctionDate")

                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtUserID"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSelling"), TextObject).Text = strTransactionType & " (" & oDTBidderView.Rows(0)("CurrencyFrom") & ")"
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtSellingAmt"), TextObject).Text = strTransactionType & " Amount" & " (" & oDTBidderView.Rows(0)("CurrencyTo") & ")"

                Catch ex As Exception
                End Try
                blnData = True
                GetBidderSelectionAfterCuttOfRateList = CallReport.m_Report
                Exit Function
            End If
            GetBidderSelectionAfterCuttOfRateList = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBidderSelectionAfterCuttOfRateList", g_modName, True)
        End Try
    End Function
End Class
