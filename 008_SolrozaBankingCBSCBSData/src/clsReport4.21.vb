' Builds Crystal Reports documents for a statement print log, a currency auction list and
' collection-agent and customer collection listings, and returns code/name tables for filling pick
' lists. Each report method loads a report definition by numeric id through clsCallReport and,
' when that succeeds, builds a SQL query from its filter arguments while composing a caption for
' the page header. It then logs and runs the query through OpenDataTable, binds the rows to the
' report's first table, and fills the shared header and the user/terminal text objects. An empty
' result sets the ByRef blnData to False and returns Nothing, so callers must test the flag before
' using the report. The lookup methods build a "[code] name" label in Oracle or non-Oracle SQL
' syntax, chosen by DBType, and every method rethrows errors wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports System.Transactions
Imports Solroza.Banking.CBS.BusinessLayer.Master
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns report 9112, listing StatementPrintLog rows in a date window, an inclusive account
    ''' range and an inclusive node range, optionally narrowed to one branch and one operator. A
    ''' sub-report receives the StatementPrintLogDetail rows. blnData is an output flag that tells
    ''' the caller whether any rows were found.
    ''' </summary>
    Public Function GetPartyStatement(ByRef blnData As Boolean, ByVal Status As Integer, _
            ByVal LogBranch As Integer, ByVal Branchid As Integer, ByVal BranchNm As String, _
            ByVal Usersele As Integer, ByVal Userval As Integer, ByVal UserNm As String, _
            ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromNode As Integer, ByVal ToNode As Integer, _
            ByVal FromDate As Date, ByVal ToDate As Date, _
            ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr, Str1 As String
        Dim selBrCode As Int32
        Dim strSQL As String

        Dim DataTable As DataTable = New DataTable
        Dim SubDataTable As DataTable = New DataTable
        ' GetReport loads the report file into objCallRpt.m_Report, and every later step that sets
        ' text objects or binds data works on that document.
        Dim objCallRpt As New clsCallReport
        Try
            ' The query and the caption are only built inside this branch, after the report
            ' definition for id 9112 has loaded as a Crystal Reports file.
            If objCallRpt.GetReport(9112, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' Str1 collects the page-header caption piece by piece, in step with the filters
                ' added to SQLStr.
                Str1 = ""
                ' The log is searched over the requested dates. StatementDate holds the time of
                ' printing, so a FromDate of day 10 and a ToDate of day 12 query from the start of
                ' day 10 up to, not including, the start of day 13. The header below shows the
                ' dates as passed.
                Dim lFromDate = FromDate
                Dim lToDate = DateAdd(DateInterval.Day, 1, ToDate)
                ' A branch login always reports on its own branch, whatever Branchid says. Only
                ' the head office may choose one. For example, LogBranch 5 gives selBrCode 5, and
                ' a head-office login with Branchid 7 gives 7.
                If LogBranch <> HOBRANCHCODE Then
                    selBrCode = LogBranch
                Else
                    selBrCode = Branchid
                End If

                ' selBrCode is written as a literal column, so every row carries the selected
                ' branch. The inner join to BranchMaster drops log rows whose branch has no master
                ' row. The outer joins keep rows that have no matching account or user. Users is
                ' matched on both branch and operator code.
                SQLStr = " SELECT   " & selBrCode & "  AS SelBranch, SPL.CustNo, SPL.Acno, SPL.DepositNo, SPL.StatementDate, SPL.TotalRecords, SPL.ChargesApplied, " _
                        & "SPL.Operator, SPL.Auto,  SPL.StartDate, SPL.EndDate, SPL.NodeId, SPL.ClientIP, SPL.BranchCode, " _
                        & "Users.AlphaCode AS OperatorUser, Accounts.Acno AS AccAcNo,  " _
                        & "Accounts.BranchCode AS AccBranchcode, Accounts.CustomerNumber, Accounts.Name AS AcName, BM.Name AS BranchName " _
                        & " FROM         StatementPrintLog SPL INNER JOIN  BranchMaster BM ON SPL.BranchCode = BM.Code LEFT OUTER JOIN " _
                        & " Accounts ON SPL.Acno = Accounts.Acno LEFT OUTER JOIN " _
                        & " Users ON SPL.BranchCode = Users.BranchCode AND SPL.Operator = Users.Code " _
                        & " where SPL.StatementDate >= '" & GetDateStringForSQL(lFromDate, False) & " ' and SPL.StatementDate < '" & GetDateStringForSQL(lToDate, False) & " '  " _
                        & " and SPL.Acno between " & FromACNo & " and " & ToACNo _
                        & " and  SPL.NodeId between " & FromNode & " and " & ToNode & ""

                ' A head-office login with Branchid equal to the head-office code adds no branch
                ' filter and so covers all branches. Any other Branchid adds one, for example
                ' SPL.BranchCode=7.
                If LogBranch = HOBRANCHCODE Then
                    If Branchid <> HOBRANCHCODE Then
                        SQLStr = SQLStr & " and SPL.BranchCode=" & Branchid & ""
                    End If
                    ' Branch code and name are joined with no separator. The head-office path uses
                    ' the passed BranchNm, and the branch path uses the global gBranchName.
                    Str1 = Str1 & "Party Statement PrintLog For Branch " & Branchid & BranchNm
                Else
                    SQLStr = SQLStr & " and SPL.BranchCode=" & LogBranch & ""
                    Str1 = Str1 & "Party Statement PrintLog For Branch " & LogBranch & gBranchName
                End If

                ' Only Usersele = 1 restricts the rows to operator Userval. Any other value
                ' reports on all users.
                If Usersele = 1 Then
                    SQLStr = SQLStr & " and SPL.Operator=" & Userval & ""
                    Str1 = Str1 & " For User " & UserNm
                Else
                    Str1 = Str1 & " For All Users "
                End If
                SQLStr = SQLStr & " Order By SPL.Acno"
                ' The caption shows ToDate as passed, not the extended lToDate used in the query.
                ' FromDate is formatted with the True flag and the other dates with False.
                Str1 = Str1 & " From A/C No " & FromACNo & " To " & ToACNo & " From Node " & FromNode _
                        & " To " & ToNode & " From Date " & GetDateStringForSQL(FromDate, True) & " To " & GetDateStringForSQL(ToDate, False) _
                        & " As On " & GetDateStringForSQL(mworkingdate, False)

                ' The report objects are looked up by name, "Text14" in the first section of
                ' "PageHeaderArea1". These names must exist in report 9112 or the call throws.
                CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Str1
            End If
            ' The final SQL text is logged under the method name before it is run.
            AddToLog("GetPartyStatement", SQLStr)
            DataTable = OpenDataTable(SQLStr, "", True)

            ' With no matching log rows, the detail query never runs and no document is returned.
            If DataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' This query has no WHERE clause, so every StatementPrintLogDetail row is loaded for
            ' the sub-report.
            strSQL = "SELECT     Auto, LogAuto, StartPage, EndPage, PrintTime, PrintType, PrintFormat" _
                            & " FROM StatementPrintLogDetail"
            SubDataTable = OpenDataTable(strSQL, "", True)
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(DataTable)
            ' The sub-report is found by its name "PartyStatementSub.rpt" inside the main report,
            ' and it gets its own data source.
            objCallRpt.m_Report.Subreports("PartyStatementSub.rpt").Database.Tables(0).SetDataSource(SubDataTable)

            ' text13 receives gStrRepHeader, the header text shared by all reports in this class.
            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

            ' text16 shows the user and terminal as "userid / terminalid", for example "ABC / 12".
            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), _
                                        CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            ' The flag is set only after both data sources and all header texts have been
            ' assigned.
            blnData = True
            Return objCallRpt.m_Report

        Catch ex As Exception
            ' blnData is not assigned on this path, so it keeps whatever value the caller passed
            ' in.
            Throw LANVOVEXError(ex, "GetPartyStatement", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the code and Name of every currency row, for use as a currency pick list.
    ''' </summary>
    Public Function GetCurrency() As DataTable
        Try
            Dim SQLStr As String
            SQLStr = "select code,Name  from currency "
            Return OpenDataTable(SQLStr, "Auctionmaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrency", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists each distinct CurrencyTo value that appears in Auctionmaster, so only target
    ''' currencies used by at least one auction are offered.
    ''' </summary>
    Public Function GetToCurrency() As DataTable
        Try
            Dim SQLStr As String
            SQLStr = "select distinct CurrencyTo from Auctionmaster "
            Return OpenDataTable(SQLStr, "Auctionmaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetToCurrency", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 9113, listing authorised auctions in an inclusive date range for one source
    ''' and one target currency, with optional buy/sell and settled/unsettled filters.
    ''' </summary>
    Public Function GetAuctionDtl(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal BuySell As Integer, _
              ByVal FromCurr As String, ByVal Tocurr As String, ByVal AuctionType As Integer, ByVal AuctionTypeNm As String, _
                ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr, GetBuySell As String
        Dim DataTable As DataTable = New DataTable
        Dim objCallRpt As New clsCallReport
        Try
            If objCallRpt.GetReport(9113, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' A null Status is treated as 0 through GetIsNullForSQL, so auctions with no
                ' status are kept and only status 9 is excluded. Users is joined three times,
                ' under separate aliases, to turn the supervisor, operator and bid-selection codes
                ' into AlphaCode. Both currencies are compared in upper case, and single quotes
                ' are doubled.
                SQLStr = "SELECT AM.AuctionNumber, AM.AuctionDate, AM.EntryDate, AM.AuctionAmount, AM.CurrencyFrom, AM.CurrencyTo," _
                        & " AM.AuctionType, AM.SettlementDate, " _
                        & " AM.CutOffRate, AM.Remarks, AM.Operator, AM.Supervisor, AM.Authorised, AM.Status, AM.BranchCode," _
                        & " AM.BidSelectionOpr, AM.BidSelectionSpr, " _
                        & " U.AlphaCode AS BidOperator, OPRUser.AlphaCode AS OperatorUser," _
                        & " SPRUser.AlphaCode AS SupervisorUser " _
                        & " FROM         AuctionMaster AM LEFT OUTER JOIN " _
                        & " Users SPRUser ON AM.Supervisor = SPRUser.Code LEFT OUTER JOIN " _
                        & " Users OPRUser ON AM.Operator = OPRUser.Code LEFT OUTER JOIN " _
                        & " Users U ON AM.BidSelectionOpr = U.Code " _
                        & " where " & GetIsNullForSQL() & "(AM.status,0)<>9 and AM.Authorised=1 " _
                        & " and AM.AuctionDate between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' " _
                        & " and UPPER(AM.CurrencyFrom)='" & Replace(FromCurr.ToUpper, "'", "''") & "' and UPPER(AM.CurrencyTo)='" & Replace(Tocurr.ToUpper, "'", "''") & "' "

                ' BuySell maps onto the stored AuctionType column: 0 becomes 1 (Buying) and 1
                ' becomes 2 (Selling). Any other value adds no filter and leaves GetBuySell
                ' unassigned.
                If BuySell = 0 Then
                    SQLStr = SQLStr & " and AM.AuctionType=1 "
                    GetBuySell = "Buying"
                ElseIf BuySell = 1 Then
                    SQLStr = SQLStr & " and AM.AuctionType=2 "
                    GetBuySell = "Selling"
                End If
                ' The AuctionType parameter is not the AuctionType column; it filters on
                ' settlement. 1 keeps auctions that have a SettlementDate, 2 keeps those without
                ' one, and any other value keeps both.
                If AuctionType = 1 Then
                    SQLStr = SQLStr & " and AM.SettlementDate is not null "
                ElseIf AuctionType = 2 Then
                    SQLStr = SQLStr & " and AM.SettlementDate is null "
                End If

                ' Unlike the party statement, this caption is set directly on Text14, and the
                ' dates are formatted with the False flag throughout.
                CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Auction Master Report " _
                            & " From Date " & GetDateStringForSQL(FromDate, False) & " To" & GetDateStringForSQL(ToDate, False) _
                            & "  For " & GetBuySell & " From Currency " & FromCurr & " To Currency " & Tocurr _
                            & " For " & AuctionTypeNm & " Auctions " _
                            & " As on " & GetDateStringForSQL(mworkingdate, False)
            End If
            AddToLog("GetAuctionDtl", SQLStr)
            DataTable = OpenDataTable(SQLStr, "", True)

            ' No matching auctions means no report document and blnData False.
            If DataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The rows are bound to the report's first table. There is no sub-report here.
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(DataTable)

            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objCallRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' The label joins the code in brackets with the company name, so code 7 becomes "[7] "
    ''' followed by the name. Oracle concatenates with ||. The other syntax converts the numeric
    ''' code with str(), which pads it on the left, so ltrim is needed.
    ''' </summary>
    Public Function GetCourier() As DataTable
        Try
            Dim SQLStr As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SQLStr = "select distinct code,'[' || rtrim(ltrim(code)) || ']' || ' ' || CompanyName as CompanyName from CourierMaster order by code"
            Else
                SQLStr = "select distinct code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ CompanyName as CompanyName from CourierMaster order by code"
            End If

            Return OpenDataTable(SQLStr, "CourierMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUser", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists only customers that also appear in cmscollagentmst, through an implicit join on
    ''' customer number. The label is built the same way as the courier list, and the rows are
    ''' ordered by customer number.
    ''' </summary>
    Public Function GetAgent() As DataTable
        Try
            Dim SQLStr As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SQLStr = "select distinct CA.CustomerNumber,'[' || rtrim(ltrim(CA.CustomerNumber)) || ']' || ' ' || CU.Name as Name " _
                       & "from customer CU,cmscollagentmst CA where CA.CustomerNumber=CU.Code order by CA.CustomerNumber"
            Else
                SQLStr = "select distinct CA.CustomerNumber,'['+rtrim(ltrim(str(CA.CustomerNumber)))+']'+ ' '+ CU.Name as Name" _
                             & " from customer CU,cmscollagentmst CA where CA.CustomerNumber=CU.Code order by CA.CustomerNumber"
            End If

            Return OpenDataTable(SQLStr, "cmscollagentmst", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 9114, listing collection transactions whose agent's customer number,
    ''' transaction date and branch fall in inclusive ranges, optionally for one transaction type.
    ''' </summary>
    Public Function GetAgentCollection(ByRef blnData As Boolean, ByVal FromAgentcode As Integer, ByVal ToAgentcode As Integer, _
            ByVal FromAgentNm As String, ByVal ToAgentNm As String, _
              ByVal FromDate As Date, ByVal ToDate As Date, _
              ByVal FromBranchCode As Integer, ByVal ToBranchcode As Integer, _
              ByVal FromBranchNm As String, ByVal ToBranchNm As String, ByVal TrnType As Integer, ByVal TrnTypeNm As String, _
               ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr As String

        Dim DataTable As DataTable = New DataTable

        Dim objCallRpt As New clsCallReport
        Try
            If objCallRpt.GetReport(9114, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' The right outer join keeps every transaction in the join. The WHERE test on
                ' CCA.CustomerNumber then drops transactions without an agent master row, because
                ' a null fails BETWEEN. The agent range compares customer numbers, not
                ' CollAgentCode. CDC supplies the batch currency and Acc supplies the account
                ' name.
                SQLStr = " SELECT CCT.Auto, CCT.TrnDate, CCT.BranchCode, CCT.BatchId, CCT.CollAgentCode, " _
                        & "CCT.TrnType, CCT.CrDR, CCT.AcNo, CCT.Amount, CCT.ChequeNo, " _
                        & " CCT.ChequeDate, CCT.ClgType, CCT.BankCode, CCT.ClgBranch, CCT.Particulars, CCT.DrawerName, CCT.RefNo, CCT.DealerNo, CCT.ReceiptPrint, " _
                        & " CCT.SMSAlert, CCT.EMail, CCT.TrfAcNo, CCT.OPR, CCT.SPR, CCT.Authorised, CCT.EntryTime, CCT.EntryNode," _
                        & " CCT.Status, CCT.AuthoNode, " _
                        & " CCT.AuthoTime, CCT.DailyAuto, BM.Name AS BranchName, CUST.Name AS AgentName ,CDC.CurrencyCode,Acc.Name as AccountName " _
                        & " FROM         Customer CUST INNER JOIN " _
                        & " CMSCollAgentMst CCA ON CUST.Code = CCA.CustomerNumber RIGHT OUTER JOIN " _
                        & " CMSCollectionTrans CCT ON CCA.CollectionAgentCode = CCT.CollAgentCode LEFT OUTER JOIN " _
                        & " BranchMaster BM ON CCT.BranchCode = BM.Code " _
                        & " left outer join cmsdailycollection CDC on CCT.BatchID=CDC.BatchID " _
                        & " left outer join Accounts Acc on CCT.AcNo=Acc.Acno " _
                        & " where " _
                        & " CCA.CustomerNumber between " & FromAgentcode & " and " & ToAgentcode & " and CCT.TrnDate between  '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & " ' " _
                        & " and CCT.BranchCode between " & FromBranchCode & " and " & ToBranchcode & ""

                ' The selector values 1 to 3 pass straight through, while 4 selects the stored
                ' type 9. For example, TrnType 4 adds CCT.TrnType=9. Any other value adds no
                ' filter.
                If TrnType = 1 Then
                    SQLStr = SQLStr & " and CCT.TrnType=1 "
                ElseIf TrnType = 2 Then
                    SQLStr = SQLStr & " and CCT.TrnType=2 "
                ElseIf TrnType = 3 Then
                    SQLStr = SQLStr & " and CCT.TrnType=3 "
                ElseIf TrnType = 4 Then
                    SQLStr = SQLStr & " and CCT.TrnType=9 "
                End If
                ' The rows are sorted by date and then by account within each date.
                SQLStr = SQLStr & " order by CCT.TrnDate, CCT.AcNo "

                ' The dates use the pattern dd-MMM-yyyy in the current thread culture.
                ' mworkingdate is appended with VB's default date-to-string conversion.
                CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Agentwise Collection Report " _
                           & " From Agent " & FromAgentcode & " " & FromAgentNm & " To Agent Code " & ToAgentNm & " From Date " & FromDate.ToString("dd-MMM-yyyy") & " To" _
                            & ToDate.ToString("dd-MMM-yyyy") _
                            & "  From Branch " & FromBranchCode & " " & FromBranchNm & " To " & ToBranchcode & ToBranchNm _
                            & " For " & TrnTypeNm & " Transactions " _
                             & " As on " & mworkingdate
            End If
            ' The query is logged before it is run, as in the other report methods.
            AddToLog("GetAgentCollection", SQLStr)
            DataTable = OpenDataTable(SQLStr, "", True)

            ' No matching transactions means no report document and blnData False.
            If DataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objCallRpt.m_Report.Database.Tables(0).SetDataSource(DataTable)

            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objCallRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every customer as code and "[code] Name", with the label built in the same
    ''' database-specific way as the courier and agent lists.
    ''' </summary>
    Public Function GetCustomer() As DataTable
        Try
            Dim SQLStr As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SQLStr = "select distinct code,'[' || rtrim(ltrim(code)) || ']' || ' ' || Name as Name from customer order by code "
            Else
                SQLStr = "select distinct code,'['+rtrim(ltrim(str(code)))+']'+ ' '+ Name as Name from customer order by code "
            End If
            Return OpenDataTable(SQLStr, "customer", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomer", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 9115, filtering collection transactions on the same customer number, date,
    ''' branch and type ranges as the agentwise report, but with a customerwise caption and its own
    ''' report layout.
    ''' </summary>
    Public Function GetCustomerCollection(ByRef blnData As Boolean, ByVal FromCustcode As Integer, ByVal ToCustcode As Integer, ByVal FromCustNm As String, ByVal ToCusttNm As String, _
              ByVal FromDate As Date, ByVal ToDate As Date, _
              ByVal FromBranchCode As Integer, ByVal ToBranchcode As Integer, _
              ByVal FromBranchNm As String, ByVal ToBranchNm As String, ByVal TrnType As Integer, ByVal TrnTypeNm As String,
              ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr As String

        Dim DataTable As DataTable = New DataTable

        Dim objCallRpt As New clsCallReport
        Try
            If objCallRpt.GetReport(9115, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' Customer and CMSCollAgentMst are inner-joined as one nested unit, which is then
                ' left-joined to the transactions. The WHERE test on CCA.CustomerNumber still
                ' removes transactions without an agent customer. Unlike the agentwise query, the
                ' date literals carry no trailing space.
                SQLStr = " SELECT     CCT.Auto, CCT.TrnDate, CCT.BranchCode, CCT.BatchId, CCT.CollAgentCode, CCT.TrnType, CCT.CrDR, CCT.AcNo, CCT.Amount, CCT.ChequeNo, " _
                         & " CCT.ChequeDate, CCT.ClgType, CCT.BankCode, CCT.ClgBranch, CCT.Particulars, CCT.DrawerName, CCT.RefNo, CCT.DealerNo, CCT.ReceiptPrint, " _
                         & " CCT.SMSAlert, CCT.EMail, CCT.TrfAcNo, CCT.OPR, CCT.SPR, CCT.Authorised, CCT.EntryTime, CCT.EntryNode, CCT.Status, CCT.AuthoNode, " _
                         & " CCT.AuthoTime, CCT.DailyAuto, BM.Name AS BranchName, CUST.Name AS AgentName, Acc.Name AS AccountName, CCA.CustomerNumber, " _
                         & " CDC.CurrencyCode " _
                         & " FROM         CMSDailyCollection CDC RIGHT OUTER JOIN " _
                         & " CMSCollectionTrans CCT ON CDC.BatchID = CCT.BatchId LEFT OUTER JOIN " _
                         & " Customer CUST INNER JOIN " _
                         & " CMSCollAgentMst CCA ON CUST.Code = CCA.CustomerNumber ON CCT.CollAgentCode = CCA.CollectionAgentCode LEFT OUTER JOIN " _
                         & " BranchMaster BM ON CCT.BranchCode = BM.Code LEFT OUTER JOIN " _
                         & " Accounts Acc ON CCT.AcNo = Acc.Acno " _
                       & " where " _
                       & " CCA.CustomerNumber between " & FromCustcode & " and " & ToCustcode & " and CCT.TrnDate between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " _
                       & " and CCT.BranchCode between " & FromBranchCode & " and " & ToBranchcode & ""
                ' The selector mapping is the same as in the agentwise report: 1 to 3 pass
                ' through, 4 selects stored type 9, and any other value adds no filter.
                If TrnType = 1 Then
                    SQLStr = SQLStr & " and CCT.TrnType=1 "
                ElseIf TrnType = 2 Then
                    SQLStr = SQLStr & " and CCT.TrnType=2 "
                ElseIf TrnType = 3 Then
                    SQLStr = SQLStr & " and CCT.TrnType=3 "
                ElseIf TrnType = 4 Then
                    SQLStr = SQLStr & " and CCT.TrnType=9 "
                End If
                SQLStr = SQLStr & " order by CCT.TrnDate, CCT.AcNo "

                ' Every date in this caption, including the working date, is formatted with the
                ' EN-US culture, so month abbreviations appear in English whatever the thread
                ' culture is.
                CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customerwise Collection Report " _
                         & " From Customer " & FromCustcode & " " & FromCustNm & " To " & ToCusttNm & " From Date " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) &
                          " To" _
                            & ToDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) _
                            & "  From Branch " & FromBranchCode & " " & FromBranchNm & " To " & ToBranchcode & ToBranchNm _
                             & " For " & TrnTypeNm & " Transactions " _
                             & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))
            End If

            AddToLog("GetCustomerCollection", SQLStr)
            DataTable = OpenDataTable(SQLStr, "", True)

            ' No matching transactions means no report document and blnData False.
            If DataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Only the main table is bound here; this report has no sub-report.
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(DataTable)

            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            ' The flag is set only after the data source and the header texts have been assigned.
            blnData = True
            Return objCallRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCReg", g_modName, True)
        End Try
    End Function
End Class
