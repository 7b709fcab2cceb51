' Builds Crystal Reports documents for several banking reports: charges applied to zero-balance
' accounts, head-office and branch vault balances, inward clearing cheques by status, user disable
' history and transaction approvals. It also returns small code/Name lists of account types and
' users for choosing report ranges. Each report method loads a report definition by number through
' clsCallReport. When that succeeds, it builds a SQL query (or, for vaults, fetches rows from
' dVaultMaster) and sets the title object Text14. It then logs, runs the query with OpenDataTable,
' binds the rows to the report's first table and fills header objects text13 and text16. An empty
' result is reported through the ByRef blnData flag and a Nothing return, and any exception is
' wrapped by LANVOVEXError with the method's name and rethrown.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Partial Public Class clsReport4
	Inherits clsCommon

    ''' <summary>
    ''' Lists charge rows from CHGAPPACWITHZEROBAL inside inclusive ranges of account type, account
    ''' number, apply date and charge number. The code and number parameters drive the SQL, and the
    ''' *Nm parameters only feed the title text.
    ''' </summary>
    Public Function GetChargesWithZeroBal(ByRef blnData As Boolean, _
                                              ByVal FromACType As Integer, _
                                              ByVal ToacType As Integer, _
                                              ByVal FromACTypeNm As String, _
                                              ByVal ToactypeNm As String, _
                                              ByVal FromACNo As Double, _
                                              ByVal ToACNo As Double, _
                                              ByVal FromDate As Date, _
                                              ByVal ToDate As Date, _
                                              ByVal FromCharges As Integer, _
                                              ByVal ToCharges As Integer, _
                                              ByVal fromChargeNm As String, _
                                              ByVal ToChargeNm As String, _
                                              ByVal mworkingdate As Date, _
                                              ByVal mbranchcode As Short, _
                                              ByVal userid As String, _
                                              ByVal terminalid As Integer _
                                            ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Holds the query result. It is replaced by the table OpenDataTable returns, so the New
        ' instance here is only a starting value.
        Dim AcTable As New DataTable
        Dim SqlStr As String
        ' Wraps the report document; its m_Report member is the ReportDocument that is configured
        ' and returned.
        Dim m_Report As New clsCallReport

        Try
            'Set report
            If m_Report.GetReport(9138, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then
                ' Every range uses SQL BETWEEN, so both ends are included; FromACNo 100 and ToACNo
                ' 100 select only account 100. Rows whose account has status 9 are excluded. Users
                ' is inner-joined on OPR, so a charge whose operator code has no Users row is
                ' dropped. chargesmaster is left-joined, so a missing charge master row leaves
                ' Description null but keeps the row. Dates become quoted literals through
                ' GetDateStringForSQL.
                SqlStr = " SELECT CHWZ.Auto, CHWZ.Acno, CHWZ.ChargesAmount, CHWZ.ChargesNo, CHWZ.ChargesPattern, CHWZ.ChargesApplyDate, CHWZ.OPR, CHWZ.EntryNode, " & _
                         " CHWZ.EntryDate, CM.Description, AC.Name, AT.AlphaCode AS AccountType, AC.Actype, Users.AlphaCode " & _
                         " FROM         CHGAPPACWITHZEROBAL CHWZ INNER JOIN " & _
                         " Users ON CHWZ.OPR = Users.Code LEFT OUTER JOIN " & _
                         " AccountType AT INNER JOIN " & _
                         " Accounts AC ON AT.Code = AC.Actype AND AT.BaseType = AC.BaseType ON CHWZ.Acno = AC.Acno LEFT OUTER JOIN " & _
                         " chargesmaster CM ON CHWZ.ChargesNo = CM.ChargesNo " & _
                         " where AC.Actype between " & FromACType & " and " & ToacType & _
                         " and CHWZ.Acno between " & FromACNo & " and " & ToACNo & _
                         " and CHWZ.ChargesApplyDate between '" & Me.GetDateStringForSQL(FromDate, False) & _
                         "' and '" & Me.GetDateStringForSQL(ToDate, False) & _
                         "' and  CHWZ.ChargesNo between " & FromCharges & " and " & ToCharges & " and ac.status<>9  "

                ' The title shows the chosen names rather than the type codes. The account numbers
                ' are printed as their Double values. Every date is formatted dd-MMM-yyyy under
                ' the EN-US culture, so the month abbreviation is English whatever the thread
                ' culture.
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                "Charges With Zero Balance From A/C Type " & FromACTypeNm & " To " & ToactypeNm & _
                " From A/C No " & FromACNo & " To " & ToACNo & _
                " FromDate " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                " From Charges " & fromChargeNm & " To " & ToChargeNm & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            ' Logs the exact SQL text before it runs, so the statement behind a failed or empty
            ' report can be read back from the log.
            AddToLog("GetChargesWithZeroBal", SqlStr)
            AcTable = Me.OpenDataTable(SqlStr, "", True)
            ' No rows gives both blnData = False and a Nothing result; the caller must check
            ' before showing the report, because text13 and text16 are never filled on this path.
            If AcTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The report's first database table takes its rows from this DataTable, so the
                ' query's column names are what the report fields read.
                m_Report.m_Report.Database.Tables(0).SetDataSource(AcTable)
                ' text13 gets the shared gStrRepHeader and text16 a user/terminal stamp; userid
                ' "ABC" with terminal 7 gives "ABC / 7".
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If

        Catch ex As Exception
            ' Any failure, including a missing report object name, is rethrown as the error built
            ' by LANVOVEXError with this method's name as context.
            Throw LANVOVEXError(ex, "GetChargesWithZeroBal", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Head-office vault balances. No SQL is built here: the rows come from
    ''' dVaultMaster.GetHOVaultBalancesView with no branch argument, and mworkingdate only appears
    ''' in the title.
    ''' </summary>
    Public Function GetHOVaultBalanceView(ByRef blnData As Boolean, _
                                            ByVal mworkingdate As Date, _
                                            ByVal mbranchcode As Short, _
                                            ByVal userid As String, _
                                            ByVal terminalid As Integer _
                                        ) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SqlStr As String
        Dim VaultBalTable As New DataTable
        Dim m_Report As New clsCallReport
        Dim VaultM As New dVaultMaster
        Try
            ' The title is set only when the report definition loads; the data fetch below runs
            ' either way.
            If m_Report.GetReport(9140, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault Balance View " & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If
            AddToLog("GetHOVaultBalanceView", SqlStr)
            ' Whatever table the vault master returns is bound as is, so its columns must match
            ' what the report expects.
            VaultBalTable = VaultM.GetHOVaultBalancesView()
            If VaultBalTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                m_Report.m_Report.Database.Tables(0).SetDataSource(VaultBalTable)
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOVaultBalanceView", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the head-office view, but restricted to one branch: mbranchcode goes to
    ''' GetBranchVaultBalancesView. The title's branch name comes from the shared gblBranchName.
    ''' </summary>
    Public Function GetBranchVaultBalanceView(ByRef blnData As Boolean, _
                                           ByVal mworkingdate As Date, _
                                           ByVal mbranchcode As Short, _
                                           ByVal userid As String, _
                                           ByVal terminalid As Integer _
                                       ) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SqlStr As String
        Dim VaultBalTable As New DataTable
        Dim m_Report As New clsCallReport
        Dim VaultM As New dVaultMaster
        Try
            If m_Report.GetReport(9141, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then
                ' The branch name in the title is taken from gblBranchName, not looked up from
                ' mbranchcode.
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                "Branch Vault Balance View For " & gblBranchName & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If
            AddToLog("GetBranchVaultBalanceView", SqlStr)
            ' Passes the caller's branch code down so only that branch's vault rows come back.
            VaultBalTable = VaultM.GetBranchVaultBalancesView(mbranchcode)
            If VaultBalTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                m_Report.m_Report.Database.Tables(0).SetDataSource(VaultBalTable)
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOVaultBalanceView", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists inward clearing cheques for branch mbranchcode whose clearing date lies in the
    ''' inclusive FromDate..ToDate range. chkstatus picks which status codes are included and the
    ''' title wording. acClosed and stopPayment each add an inner join that narrows the rows
    ''' further, and both may be set together.
    ''' </summary>
    Public Function GetInvalidCheques(ByRef blnData As Boolean, _
                                      ByVal FromDate As Date, _
                                      ByVal ToDate As Date, _
                                      ByVal chkstatus As Integer, _
                                      ByVal mworkingdate As Date, _
                                      ByVal mbranchcode As Short, _
                                      ByVal userid As String, _
                                      ByVal terminalid As Integer, _
                                      Optional ByVal acClosed As Boolean = False, _
                                      Optional ByVal stopPayment As Boolean = False _
                                  ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim AcTable As New DataTable
        Dim SqlStr As String
        ' Stays Nothing when chkstatus is not 0 to 3; VB concatenation then treats it as an empty
        ' string in the title.
        Dim statusStr As String
        Dim m_Report As New clsCallReport

        Try
            'Set report
            If m_Report.GetReport(9139, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then
                ' chkstatus is emitted as a constant column so every row carries the selected mode
                ' to the report. This part of the statement ends after the InwardClearingFile join
                ' because the optional joins below refer to the icf alias.
                SqlStr = " SELECT " & chkstatus & " as  ChkStatus, ICF.Auto, ICF.ClgHouseID, ICF.ClgBankCd, ICF.ClgBrCd, ICF.OWNBankCd, ICF.OWNBrCd, ICF.FLDATE, ICF.FLAMT, ICF.FLCHQNO, ICF.FLRBICD, " & _
                                " ICF.FLTRNCD, ICF.FLACNO, ICF.AcNo, ICF.Status, ICF.Remarks, CB.Name, CB.Address1, CB.Address2, CB.Address3, " & _
                                " MTC.Description AS TransactionCode, CLBranch.Name AS ClearingBranch, BRCheques.ClgDate, BRCheques.BranchCode, BRCheques.NoofCheques, " & _
                                " BRCheques.Amount,BRCheques.clgtype, Opr.AlphaCode AS Operator, SendOPR.AlphaCode AS SendingOperator,b.Name as BranchName " & _
                                " FROM         Users Opr INNER JOIN " & _
                                " BranchWiseCheques BRCheques ON Opr.Code = BRCheques.Operator INNER JOIN " & _
                                " Users SendOPR ON BRCheques.SendOpr = SendOPR.Code INNER JOIN " & _
                                " InwardClearingFile ICF ON BRCheques.ClgAuto = ICF.ClgHouseID "

                ' As an inner join, this keeps only cheques whose account row has status 9;
                ' cheques with no matching account are dropped too.
                If acClosed = True Then
                    SqlStr = SqlStr & " inner join accounts a on a.acno = icf.acno and a.status=9 "
                End If

                ' Keeps only cheques matched by account and cheque number to a stoppayment row
                ' with authorised = 1. An account with several such rows for one cheque would
                ' repeat that cheque.
                If stopPayment = True Then
                    SqlStr = SqlStr & " inner join stoppayment sp on icf.acno = sp.acno and icf.flchqno = sp.chequenumber and sp.authorised=1 "
                End If

                ' The branch must match both on code and on its SelfBranchClg value against
                ' ICF.OWNBrCd. Clearing branch, transaction code and clearing bank names are
                ' left-joined, so missing lookups leave nulls instead of dropping cheques.
                SqlStr = SqlStr & " INNER JOIN BranchMaster B ON BRCheques.BranchCode = B.Code AND ICF.OWNBrCd = B.SelfBranchClg" & _
                                  " LEFT OUTER JOIN  ClearingBranches CLBranch ON ICF.ClgBrCd = CLBranch.Code AND ICF.ClgBankCd = CLBranch.BankCode" & _
                                  " LEFT OUTER JOIN  MICRTransactionCode MTC ON ICF.FLTRNCD = MTC.TrnCode LEFT OUTER JOIN  ClearingBanks CB ON ICF.ClgBankCd = CB.Code " & _
                                  " where B.code=" & mbranchcode & " and BRCheques.ClgDate between '" & Me.GetDateStringForSQL(FromDate, False) & _
                                  "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' "
                ' The chkstatus values 1, 2, 3 and 0 each append a different filter and title: 1
                ' keeps statuses 1,2,3,4,6,8 and 2 keeps 5,7,9. 3 keeps rows with no account
                ' number (null or 0) regardless of status, and 0 keeps statuses 1 to 9. Any other
                ' value adds no status filter at all.
                If chkstatus = 1 Then
                    SqlStr = SqlStr & " and icf.status in (1,2,3,4,6,8)"
                    statusStr = "Inward Clg. valid Cheques In ASCII file "
                End If

                If chkstatus = 2 Then
                    SqlStr = SqlStr & " and icf.status in (5,7,9)"
                    statusStr = "Inward Clg. Invalid Cheques In ASCII file "
                End If

                ' Unlike the other modes, this one tests the mapped account number, not the status
                ' column. It therefore also catches rows that modes 1 and 2 would include.
                If chkstatus = 3 Then
                    SqlStr = SqlStr & " and (icf.AcNo is null or icf.AcNo = 0) "
                    statusStr = "Inward Clg. UnMapped Cheques In ASCII file "
                End If

                If chkstatus = 0 Then
                    SqlStr = SqlStr & " and icf.status in (1,2,3,4,5,6,7,8,9)"
                    statusStr = "Inward Clg. Valid and Invalid Cheques In ASCII file "
                End If

                ' The title joins the mode wording, the date range and the working date. With
                ' chkstatus 2 it reads "Inward Clg. Invalid Cheques In ASCII file  For The Period
                ' Of ...".
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                statusStr & " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            AddToLog("GetInvalidCheques", SqlStr)
            AcTable = Me.OpenDataTable(SqlStr, "", True)
            If AcTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                m_Report.m_Report.Database.Tables(0).SetDataSource(AcTable)
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidCheques", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Supplies the "from" list of account types: code plus AlphaCode as Name, for base types 2 to
    ''' 5, in code order.
    ''' </summary>
    Public Function GetFAcType() As DataTable
        Try
            Dim str As String
            str = "select code,AlphaCode as Name from accounttype where basetype in(2,3,4,5) order by code"
            Return Me.OpenDataTable(str, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcType", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Supplies the matching "to" list: the same account types but only codes at or above id, so
    ''' the upper bound cannot be picked below the lower one. For example, id 12 returns 12 and
    ''' every higher code.
    ''' </summary>
    Public Function GetTAcType(ByVal id As Integer) As DataTable
        Try
            Dim str As String
            str = "select code,AlphaCode as Name from accounttype where basetype in(2,3,4,5) and code>=" & id & " order by code "
            Return Me.OpenDataTable(str, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcType", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Supplies the "from" list of all users as code and AlphaCode-as-Name, in code order. The
    ''' result table is named OrganizationMaster.
    ''' </summary>
    Public Function GetFromUser() As DataTable
        Try
            Dim str As String
            str = "select code,alphacode as Name from users order by code"
            Return Me.OpenDataTable(str, "OrganizationMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Supplies the "to" list of users with code at or above id, pairing with GetFromUser the same
    ''' way the account-type lists pair.
    ''' </summary>
    Public Function GetToUser(ByVal id As Integer) As DataTable
        Try
            Dim str As String
            str = "select code,alphacode as Name from users where code >=" & id & " order by code"
            Return Me.OpenDataTable(str, "OrganizationMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists UsersDisableHistory entries in the date window whose AlphaCode matches a user with a
    ''' code in the inclusive Fromuser..ToUser range. Each row carries the user's branch name.
    ''' </summary>
    Public Function GetUSerHistory(ByRef blnData As Boolean, _
                                     ByVal FromDate As Date, _
                                     ByVal ToDate As Date, _
                                     ByVal Fromuser As Integer, _
                                     ByVal ToUser As Integer, _
                                     ByVal FromUSerNm As String, _
                                     ByVal ToUserNm As String, _
                                     ByVal mworkingdate As Date, _
                                     ByVal mbranchcode As Short, _
                                     ByVal userid As String, _
                                     ByVal terminalid As Integer _
                                  ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim m_TranTable As New DataTable
        Dim SqlStr As String
        Dim m_Report As New clsCallReport
        Dim sFromDate As Date
        Dim sToDate As Date
        ' The query takes entries from the From date up to, not including, the day after the
        ' To date. A From date of the 10th and a To date of the 12th search the 10th to the 12th.
        sFromDate = FromDate
        sToDate = DateAdd(DateInterval.Day, +1, ToDate)
        Try
            'Set report
            If m_Report.GetReport(9142, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then
                ' EntryDate is compared with >= and <, not BETWEEN, so entries at any time of day
                ' on ToDate are included. The user filter compares Users.code with BETWEEN, so
                ' both user bounds are included.
                SqlStr = " SELECT UDH.AutoNo, UDH.AlphaCode, UDH.NodeAddress, UDH.NodeID, UDH.EntryDate," & _
                    "Users.code, Users.BranchCode, BM.Name " & _
                   " FROM         BranchMaster BM INNER JOIN " & _
                   " Users ON BM.Code = Users.BranchCode RIGHT OUTER JOIN " & _
                   " UsersDisableHistory UDH ON Users.AlphaCode = UDH.AlphaCode " & _
                   " where UDH.EntryDate >= '" & Me.GetDateStringForSQL(sFromDate, False) & _
                          "' and UDH.EntryDate < '" & Me.GetDateStringForSQL(sToDate, False) & _
                          "' and Users.code between " & Fromuser & " and " & ToUser & "  "

                ' The title shows the caller's ToDate, not the extended sToDate used in the query.
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                "User Disabled History  For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                " From User " & FromUSerNm & " To " & ToUserNm & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            AddToLog("GetUSerHistory", SqlStr)
            m_TranTable = Me.OpenDataTable(SqlStr, "", True)
            If m_TranTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_TranTable)
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUSerHistory", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists approvals recorded in TrnApproval for approving users in the Fromuser..ToUser range
    ''' and the chosen branch range and currency. Each approval is joined to the transaction it
    ''' approves to get account, operator and supervisor. Today's rows are read from
    ''' DailyTransactions. When the period starts before the working date, earlier rows are also
    ''' read from a monthly table and the two result sets are combined with UNION ALL.
    ''' </summary>
    Public Function GetTrnApproval(ByRef blnData As Boolean, _
                                     ByVal FromDate As Date, _
                                     ByVal ToDate As Date, _
                                     ByVal Fromuser As Integer, _
                                     ByVal ToUser As Integer, _
                                     ByVal FromUSerNm As String, _
                                     ByVal ToUserNm As String, _
                                     ByVal mworkingdate As Date, _
                                     ByVal mbranchcode As Short, _
                                     ByVal userid As String, _
                                     ByVal terminalid As Integer, _
                                     ByVal pFromBr As Integer, _
                                     ByVal pToBr As Integer, _
                                     ByVal pCurrency As String _
                                  ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim m_TranTable As New DataTable
        ' The SQL is built with a StringBuilder because it is appended piece by piece: an optional
        ' historical SELECT, the daily SELECT and the ORDER BY.
        Dim SqlStr As New System.Text.StringBuilder
        Dim strHead As New System.Text.StringBuilder
        Dim m_Report As New clsCallReport
        Dim TrnTable As String

        Try
            'Set report
            If m_Report.GetReport(13506, Enums.EnumClass.RptFileTypeEnum.CR, True) = True Then

                ' A historical SELECT is added only when FromDate is before the working date; a
                ' period that starts on the working date reads only DailyTransactions.
                If (FromDate < mworkingdate) Then
                    TrnTable = "MonthlyTransactions"
                    ' A period within one calendar month uses the single month table from
                    ' GetTrnMonthTableName, otherwise MonthlyTransactions. For example, the 3rd to
                    ' the 20th of one month uses the month table, while the 28th of one month to
                    ' the 3rd of the next uses MonthlyTransactions.
                    If FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year Then
                        TrnTable = Me.GetTrnMonthTableName(FromDate, True)
                    End If
                    ' TrnApproval is joined to the transaction on DailyAuto = Auto, equal TrnDate
                    ' and BranchCode = TransactionCode. Account, branch and approving user are
                    ' inner joins, so a missing one drops the row. Operator and supervisor names
                    ' are left joins and may come back null.
                    SqlStr.Append(" select t.dailyauto,t.BranchCode,t.TrnDate,t.ScrollId,t.tdbatchnumber, " & _
                              " t.TrnAmount,t.Currencycode,t.ApprovedOpr,t.ApprovedNode,t.ApprovedDateTime, " & _
                              " uOpr.AlphaCode as OprAlpha,uSpr.AlphaCode as SprAlpha,uAprv.AlphaCode as AprvAlpha," & _
                              " m.acno,a.Name as AcName,b.Name as BrName " & _
                              " from TrnApproval t " & _
                              " inner join " & TrnTable & " m on t.DailyAuto=m.Auto and t.TrnDate=m.TrnDate and t.Branchcode=m.TransactionCode " & _
                              " inner join Accounts a on m.acno=a.acno inner join Branchmaster b on t.BranchCode=b.Code " & _
                              " Left outer join Users uOpr on m.Operator=uOpr.Code " & _
                              " Left outer join Users uSpr on m.Supervisor=uSpr.Code " & _
                              " inner join Users uAprv on t.ApprovedOpr=uAprv.Code " & _
                              " where m.TrnDate between '" & Me.GetDateStringForSQL(FromDate, False) & "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' " & _
                              " and t.ApprovedOpr between " & Fromuser & " and " & ToUser & "  ")
                    ' Equal branch bounds produce an equality test; otherwise an inclusive BETWEEN
                    ' is used.
                    If (pFromBr <> pToBr) Then
                        SqlStr.Append(" and t.BranchCode between " & pFromBr & " and " & pToBr)
                    Else
                        SqlStr.Append(" and t.BranchCode = " & pToBr)
                    End If
                    ' String.Concat with "" turns a Nothing currency into "", so Nothing, "" and
                    ' any casing of "ALL" all skip the currency filter. Otherwise the code is
                    ' upper-cased and single quotes are doubled before it is quoted.
                    If (Not String.Concat(pCurrency, "") = "" And Not String.Concat(pCurrency, "").ToUpper = "ALL") Then
                        SqlStr.Append(" and t.CurrencyCode = '" & String.Concat(pCurrency, "").ToUpper.Replace("'", "''") & "' ")
                    End If
                    ' UNION ALL keeps every row from both halves without removing duplicates. Both
                    ' SELECT lists must stay identical in column order and types for the union to
                    ' run.
                    SqlStr.Append(" UNION ALL ")
                End If

                ' The daily half is always queried, with the same date, approver, branch and
                ' currency filters as the historical half.
                SqlStr.Append(" select t.dailyauto,t.BranchCode,t.TrnDate,t.ScrollId,t.tdbatchnumber, " & _
                              " t.TrnAmount,t.Currencycode,t.ApprovedOpr,t.ApprovedNode,t.ApprovedDateTime, " & _
                              " uOpr.AlphaCode as OprAlpha,uSpr.AlphaCode as SprAlpha,uAprv.AlphaCode as AprvAlpha," & _
                              " m.acno,a.Name as AcName,b.Name as BrName " & _
                              " from TrnApproval t " & _
                              " inner join  DailyTransactions m on t.DailyAuto=m.Auto and t.TrnDate=m.TrnDate and t.Branchcode=m.TransactionCode " & _
                              " inner join Accounts a on m.acno=a.acno inner join Branchmaster b on t.BranchCode=b.Code " & _
                              " Left outer join Users uOpr on m.Operator=uOpr.Code " & _
                              " Left outer join Users uSpr on m.Supervisor=uSpr.Code " & _
                              " inner join Users uAprv on t.ApprovedOpr=uAprv.Code " & _
                              " where m.TrnDate between '" & Me.GetDateStringForSQL(FromDate, False) & "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' " & _
                              " and t.ApprovedOpr between " & Fromuser & " and " & ToUser & "  ")
                If (pFromBr <> pToBr) Then
                    SqlStr.Append(" and t.BranchCode between " & pFromBr & " and " & pToBr)
                Else
                    SqlStr.Append(" and t.BranchCode = " & pToBr)
                End If
                If (Not String.Concat(pCurrency, "") = "" And Not String.Concat(pCurrency, "").ToUpper = "ALL") Then
                    SqlStr.Append(" and t.CurrencyCode = '" & String.Concat(pCurrency, "").ToUpper.Replace("'", "''") & "' ")
                End If

                ' With a union, this ORDER BY applies to the combined result, sorting by branch,
                ' transaction date and daily auto number.
                SqlStr.Append(" order by  t.BranchCode,t.TrnDate,t.DailyAuto")

                strHead.Append("Transaction Approval Report")

                ' The title repeats the currency test used for the SQL, so the wording matches the
                ' filter that was applied.
                If (Not String.Concat(pCurrency, "") = "" And Not String.Concat(pCurrency, "").ToUpper = "ALL") Then
                    strHead.Append(" For Currency " & pCurrency)
                Else
                    strHead.Append(" For All Currency")
                End If

                ' Equal bounds name the single branch. A range is described as "All Branch" only
                ' when the start is at most 1001 and the end equals HOBRANCHCODE; any other range
                ' prints both bounds.
                If (pFromBr = pToBr) Then
                    strHead.Append(" For Branch " & pFromBr)
                Else
                    If (pFromBr <= 1001 And pToBr = HOBRANCHCODE) Then
                        strHead.Append(" For All Branch")
                    Else
                        strHead.Append(" From Branch " & pFromBr & " to " & pToBr)
                    End If
                End If

                strHead.Append(" For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                                 " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                                 " From Approved User " & FromUSerNm & " To " & ToUserNm & " As on " & _
                                 mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")))
                ' The finished title goes into Text14 only when the report definition loaded.
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHead.ToString


            End If

            AddToLog("GetTrnApproval", SqlStr.ToString)
            ' The query text is rendered once for the log and again for execution; both calls
            ' yield the same string.
            m_TranTable = Me.OpenDataTable(SqlStr.ToString, "", True)
            If m_TranTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_TranTable)
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return m_Report.m_Report
            End If

        Catch ex As Exception
            ' Errors from building, running or binding the query are rethrown through
            ' LANVOVEXError with this method's name as context.
            Throw LANVOVEXError(ex, "GetTrnApproval", g_modName, True)
        End Try
    End Function


End Class
