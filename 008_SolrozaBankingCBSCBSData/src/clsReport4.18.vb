' Builds four Crystal Reports documents (a DP client register, a clientwise share balance, a
' currency exchange register and a cross-currency transaction register) plus three lookups that
' return DPID values and ClientID bounds. Each report method follows the same order:
' clsCallReport.GetReport loads a template by numeric id, a SQL string is built by concatenating
' the filter values, the text is logged with AddToLog, and OpenDataTable runs it. An empty result
' sets the ByRef blnData to False and returns Nothing. Otherwise the DataTable becomes the
' report's first table source, the page-header text objects are filled, and the loaded report is
' returned. Option Strict Off lets Object results such as IIf be concatenated into the SQL text.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Partial Public Class clsReport4
	Inherits clsCommon
#Region "Variables"
#End Region

    ''' <summary>
    ''' Callers must test blnData, or the returned value for Nothing, before showing the report,
    ''' because an empty selection yields no document. The name arguments are printed in the header
    ''' as given and are never looked up or checked against the codes.
    ''' </summary>
    Public Function GetDPClientRegister(ByRef blnData As Boolean, ByVal ClientType As Integer, ByVal ClientTypeName As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromCatcode As Integer, ByVal ToCatcode As Integer, ByVal FrmCateNm As String, ByVal ToCatNm As String, ByVal Staus As Integer, ByVal StatusName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim c As New clsCallReport
        Dim ds As New DataTable
        Try
            ' Template 9099 is the client register layout, and the query is built only after it
            ' has loaded.
            If c.GetReport(9099, EnumClass.RptFileTypeEnum.RPTData, True) Then
                ' Both BETWEEN filters include their ends, so FromCatcode 3 and ToCatcode 5 select
                ' categories 3, 4 and 5, while From greater than To selects nothing. Null status
                ' is read as 0, so Staus 0 returns clients with no status set. The LangId tests
                ' sit in the WHERE clause, so a client whose subtype or category has no matching
                ' row gets a null LangId and is dropped despite the outer joins. Non-Oracle
                ' databases get IsJoint cast to TinyInt, and Oracle gets it unchanged.
                strsql = "SELECT DPCM.Auto, DPCM.DPID, DPCM.ClientID, DPCM.ClientType, DPCM.ClientSubType, DPCM.ClientName, DPCM.ActivationDate," _
                & " DPCM.Category, " _
                & " DPCM.FatherName, DPCM.ShortName, DPCM.Add1, DPCM.Add2, DPCM.Add3, DPCM.City, DPCM.Pin, DPCM.Gender, DPCM.Phone1, DPCM.Phone2, " _
                & " DPCM.CellPhone, DPCM.FaxNo, DPCM.EmailID, DPCM.PAN, DPCM.BirthDate, DPCM.SMSAlert, DPCM.OAdd1, DPCM.OAdd2, DPCM.OAdd3, " _
                & " DPCM.OCity, DPCM.OPin, DPCM.Ophone, DPCM.OFax, DPCM.Occupation, " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "DPCM.IsJoint", "Cast(DPCM.IsJoint As TinyInt) As IsJoint") & ", DPCM.JointName1, DPCM.JointBirthDate1, " _
                & " DPCM.JointName2, DPCM.JointBirthDate2, DPCM.IsNominee, DPCM.NomName, DPCM.NomBirthDate, DPCM.NomRelation, DPCM.NAdd1, " _
                & " DPCM.NAdd2, DPCM.NAdd3, DPCM.NCity, DPCM.NPin, DPCM.POAGiven, DPCM.Password, DPCM.BankActype, DPCM.BankAcNo, DPCM.BankName,  " _
                & " DPCM.BAdd1, DPCM.BAdd2, DPCM.BAdd3, DPCM.BCity, DPCM.BPin, DPCM.MICRCode, DPCM.RBIRefNo, DPCM.RBIApprovalDate, DPCM.SEBIRegNo, " _
                & " DPCM.Document1, DPCM.Document2, DPCM.Document3, DPCM.Status, DPCM.Authorised, DPCM.EntryOpr, DPCM.EntrySpr, DPCM.EntryNode,  " _
                & " DPCM.EntryDate, DPCM.EntryAuthoNode, DPCM.EntryAuthoDate, DPCM.CorrOpr, DPCM.CorrSpr, DPCM.CorrNode, DPCM.CorrDate, " _
                & " DPCM.CorrAuthoNode, DPCM.CorrAuthoDate, DPCM.StatusReason, DPCM.ClosingOpr, DPCM.Closingspr, DPCM.ClosingNode, DPCM.ClosingDate,  " _
                & " DPCM.ClosingAuthoNode, DPCM.ClosingAuthoDate, DPCM.StatusChangeDate, CT.Descr AS CategoryType, CST.Descr AS ClientSubTypeName,  " _
                & " OPRUsers.AlphaCode AS Operator, OPRUsers.Name AS OperatorName, SPRUsers.AlphaCode AS Supervisorcode, " _
                & " SPRUsers.Name AS SupervisorName " _
                & " FROM         DPClientMaster DPCM LEFT OUTER JOIN " _
                & " Users SPRUsers ON DPCM.EntrySpr = SPRUsers.Code LEFT OUTER JOIN " _
                & " Users OPRUsers ON DPCM.EntryOpr = OPRUsers.Code LEFT OUTER JOIN " _
                & " clientsubType CST ON DPCM.ClientSubType = CST.Code AND DPCM.ClientType = CST.ClientType LEFT OUTER JOIN " _
                & " CategoryType CT ON DPCM.Category = CT.Code " _
                & " where DPCM.ActivationDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'" _
                & " and DPCM.ClientType=" & ClientType _
                & " and UPPER(cst.LangId)='EN-US'" _
                & " and DPCM.Category between " & FromCatcode & " and " & ToCatcode & " and " & GetIsNullForSQL() & "(DPCM.status,0)= " & Staus _
                & " and UPPER(CT.LangId)='EN-US' order by DPCM.ActivationDate"
            End If
            ' The full SQL text is logged before execution, so a query that fails can still be
            ' found in the log.
            AddToLog("GetDPClientRegister", strsql)
            ds = OpenDataTable(strsql, "", True)
            ' Only the row count decides between returning Nothing and returning the report.
            If ds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' Binding goes to table 0 only, so the DataTable's column names must match the
                ' fields in the template.
                c.m_Report.Database.Tables(0).SetDataSource(ds)
                ' The dates go in with their default string form, so the header follows the
                ' machine culture, unlike the currency reports, which force en-US formatting. An
                ' object name missing from the template throws and is caught below.
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DP Client Register Report For " & _
                                            ClientTypeName & " Starting From Activation Date " & _
                                            FromDate.Date & " To " & _
                                             ToDate.Date & " For Starting Category " & _
                                             FrmCateNm & " To " & _
                                             ToCatNm & " As on " & mworkingdate
                ' text13 gets gStrRepHeader, text16 gets user and terminal joined by a slash, for
                ' example "ADMIN / 4".
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return c.m_Report
            End If
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with the method and module name.
            ' This includes a header object name that the report file does not contain.
            Throw LANVOVEXError(ex, "GetDPClientRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' The TerminalType argument is matched against ClientType, the same pairing
    ''' GetClientwiseShareBalance uses when it joins CSM.TerminalType to DPCM.ClientType.
    ''' </summary>
    Public Function FillDPID(ByVal TerminalType As Integer) As DataTable
        Try
            ' DISTINCT returns each DPID once for the given client type. The table name passed to
            ' OpenDataTable becomes the name of the returned DataTable.
            Dim strSql As String = "select distinct DPID from DPClientMaster where ClientType=" & TerminalType
            Dim strDataTable As DataTable
            strDataTable = OpenDataTable(strSql, "DPClientMaster", True)
            Return strDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillDPID", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest ClientID for a DPID, one end of the BETWEEN range that
    ''' GetClientwiseShareBalance takes.
    ''' </summary>
    Public Function GetFromClientID(ByVal DPID As String, ByVal TerminalType As Integer) As Double
        Try
            ' The DPID is upper-cased and each single quote is doubled, so the literal stays
            ' closed. UPPER on the column makes the match ignore case.
            Dim strSql As String = "select min(ClientID) from DPClientMaster where UPPER(DPID)='" & DPID.ToUpper.Replace("'", "''") & "' and ClientType=" & TerminalType
            Dim dbltmp As Double
            ' The scalar is converted with CDbl, and any value it cannot convert raises an
            ' exception that the Catch rethrows.
            dbltmp = CDbl(ExecuteScalar(strSql, True))
            Return dbltmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFromClientID", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetFromClientID but takes MAX, giving the upper end of the ClientID range for the
    ''' same DPID and type.
    ''' </summary>
    Public Function GetToClientID(ByVal DPID As String, ByVal TerminalType As Integer) As Double
        Try
            ' Same quoting and case handling as the lower bound, so both ends are computed over
            ' the same rows.
            Dim strSql As String = "select max(ClientID) from DPClientMaster where UPPER(DPID)='" & DPID.ToUpper.Replace("'", "''") & "' and ClientType=" & TerminalType
            Dim dbltmp As Double
            dbltmp = CDbl(ExecuteScalar(strSql, True))
            Return dbltmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetToClientID", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' FromClientCode and ToClientCode are compared to ClientID with BETWEEN, so both ends are
    ''' included. The header shows only the working date, not the DPID or the range.
    ''' </summary>
    Public Function GetClientwiseShareBalance(ByRef blnData As Boolean, ByVal ClientType As Integer, ByVal ClientTypeName As String, ByVal DPID As String, ByVal FromClientCode As Double, ByVal ToClientCode As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim c As New clsCallReport
        Dim ds As New DataTable
        Try
            ' Template 9100 is the share balance layout.
            If c.GetReport(9100, EnumClass.RptFileTypeEnum.RPTData, True) Then
                ' The RIGHT OUTER JOIN chain keeps every matching client row, but the NoOFShares
                ' IS NOT NULL test removes clients with no stock row, so only holdings appear.
                ' Share script columns come back null where ShareScriptMaster has no matching
                ' ScriptCode. CSM.ScriptCode is renamed SSMScriptCode because SSM.* already
                ' supplies a ScriptCode column. Stock rows with status 9 are excluded, and a null
                ' status counts as 0 and is kept.
                strsql = " SELECT     DPCM.Auto AS DPCMAuto, DPCM.DPID, DPCM.ClientID, DPCM.ClientType, DPCM.ClientSubType, DPCM.ClientName, DPCM.ActivationDate, " _
                                & " DPCM.EntrySpr, DPCM.EntryOpr, CSM.NoOFShares, CSM.ISINNo, CSM.ScriptCode AS SSMScriptCode, SSM.* " _
                                & " FROM         ShareScriptMaster SSM RIGHT OUTER JOIN " _
                                & " ClientStockMaster CSM ON SSM.ScriptCode = CSM.ScriptCode RIGHT OUTER JOIN " _
                                & " DPClientMaster DPCM ON CSM.ClientId = DPCM.ClientID AND UPPER(CSM.DPID) = UPPER(DPCM.DPID) AND CSM.TerminalType = DPCM.ClientType " _
                                & " where DPCM.ClientType=" & ClientType _
                                & " and UPPER(DPCM.DPID)='" & DPID.ToUpper.Replace("'", "''") & "'" _
                                & " and DPCM.ClientID between " & FromClientCode & " and " & ToClientCode _
                                & "  and CSM.NoOFShares is not null and " & GetIsNullForSQL() & "(CSM.Status,0)<>9 "

            End If

            AddToLog("GetClientwiseShareBalance", strsql)
            ' An empty table name is passed here, unlike FillDPID.
            ds = OpenDataTable(strsql, "", True)
            If ds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                c.m_Report.Database.Tables(0).SetDataSource(ds)
                ' Only the title differs from the other reports. text13 and text16 are filled the
                ' same way.
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                    "Clientwise Share Balance View as on " & mworkingdate
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return c.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientwiseShareBalance", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' status does two jobs: the value 1 selects the From/To branch range, and any other value
    ''' selects the single Branchcode. It is also selected as a constant LoginUser column, so the
    ''' report can read it from every row.
    ''' </summary>
    Public Function GetCurrencyExchange(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBrnName As String, ByVal ToBrnName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim c As New clsCallReport
        Dim ds As New DataTable
        Try
            ' Template 9101 is the currency exchange layout. The header title is written inside
            ' this block, before the query runs.
            If c.GetReport(9101, EnumClass.RptFileTypeEnum.RPTData, True) Then
                ' TrnCashierExchange is the preserved side of the RIGHT OUTER JOIN, but the
                ' Authorised = 1 test on CT drops any exchange row without a cashier transaction.
                ' The join matches on branch, transaction date and CashierAuto together. The
                ' unqualified status column must be null or 0.
                strsql = " SELECT  CT.Auto, CT.TrnDate, CT.BranchCode, CT.Acno, CT.DepositNumber, CT.CashierNumber, CT.CashierID, CT.ScrollId, CT.TokenID, CT.Amount, CT.C10000, " _
                        & " CT.C5000, CT.C2000, CT.C1000, CT.C500, CT.C200, CT.C100, CT.C50, CT.C25, CT.C20, CT.C10, CT.C5, CT.C2, CT.C1, CT.Coins, CT.OptionId, " _
                        & " CT.DailyAuto, CT.Status, CT.Authorised, CT.EntryNode, CT.ToCashierNo, CT.RecdByCashier, CT.CurrencyCode, CT.CurrencyRate, CT.CurrencyAmount, " _
                        & " CT.C99, CT.IsReversed, TCE.TrnDate AS TCETranDate, BM.Name AS BranchName, TCE.BranchCode AS TBranchCode, " _
                        & " TCE.CurrencyCode AS TCurrencyCode, TCE.Amount AS TAmount, TCE.Name, TCE.IdentityNo, TCE.Add1, TCE.Add2, TCE.PinCode, TCE.City,TCE.Country," & status & " as LoginUser  " _
                        & " FROM         CashierTransactions CT INNER JOIN " _
                        & " BranchMaster BM ON CT.BranchCode = BM.Code RIGHT OUTER JOIN " _
                        & " TrnCashierExchange TCE ON CT.BranchCode = TCE.BranchCode and CT.TrnDate = TCE.TrnDate AND CT.Auto = TCE.CashierAuto " _
                        & " where CT.Authorised = 1 And " & GetIsNullForSQL() & "(status, 0) = 0 " _
                        & " and CT.TrnDate between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

                ' The two status tests cannot both hold, so exactly one of them appends the branch
                ' filter and the ORDER BY, which must stay the last clause.
                If status = 1 Then
                    strsql = strsql & " and CT.BranchCode between " & FromBranchCode & " and " & ToBranchCode _
                             & " order by CT.TrnDate"
                    ' Dates are formatted dd-MMM-yyyy with an en-US culture, so the month is
                    ' always a three-letter English abbreviation whatever the machine culture.
                    CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                           "Currency Exchange Register Report  From Branch: " & FromBranchCode & " " & FromBrnName & _
                           " To " & ToBranchCode & " " & ToBrnName & _
                                            " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", _
                                            New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", _
                                            New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", _
                                             New System.Globalization.CultureInfo("EN-US"))
                End If
                ' For a single branch the header uses the global gBranchName, not a name passed
                ' in, so it describes the current branch even when Branchcode names another.
                If status <> 1 Then
                    strsql = strsql & " and CT.BranchCode=" & Branchcode & " order by CT.TrnDate"
                    CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                            "Currency Exchange Register Report For Branch Code: " & Branchcode & " " & gBranchName & _
                                 " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", _
                                            New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", _
                                                New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", _
                                                New System.Globalization.CultureInfo("EN-US"))
                End If
            End If
            AddToLog("GetCurrencyExchange", strsql)
            ' The query runs after both header branches, so the title is already set if rows come
            ' back.
            ds = OpenDataTable(strsql, "", True)
            If ds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' Unlike the register reports, Text14 was set earlier, and only text13 and text16
                ' are filled here.
                c.m_Report.Database.Tables(0).SetDataSource(ds)
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return c.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyExchange", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Takes the same branch and status arguments as GetCurrencyExchange, plus iCurrency: 1 keeps
    ''' rows whose CurrencyCode is AFN, 2 keeps rows whose AcNoCurrencyCode is AFN, and any other
    ''' value applies no currency filter.
    ''' </summary>
    Public Function GetCrossCurrencyVoucherReg(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBrnName As String, ByVal ToBrnName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal iCurrency As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim c As New clsCallReport
        Dim ds As New DataTable
        Try
            ' Template 9102 is the cross-currency layout. Only TrnCrossCurrency is queried, so no
            ' joins limit the rows.
            If c.GetReport(9102, EnumClass.RptFileTypeEnum.RPTData, True) Then
                ' Rows with status 9 are excluded, and a null status counts as 0 and is kept. The
                ' currency filter is appended right after this and before the branch clause,
                ' because anything added after ORDER BY would break the statement.
                strsql = "SELECT DailyAuto, TrnDate, BranchCode, TransactionCode, TDBatchNumber, ScrollID, CrDr, " _
                        & " Amount, BuyingRate, SellingRate, CurrencyAmount, CurrencyCode, AcNo, AcNoCurrencyCode, AdjRate, " _
                        & " AdjInd, AdjAmount, AdjSelPurInd, status,Particulars " _
                        & " FROM TrnCrossCurrency " _
                        & " where " & GetIsNullForSQL() & "(Status,0)<>9 and TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                'CurrencyCode 'AFN' for AFN to ALL FX and AcNoCurrencyCode 'AFN' for ALL FX to AFN
                If iCurrency = 1 Then
                    'AFN to ALL FX
                    strsql = strsql & " And CurrencyCode = 'AFN' "
                ElseIf iCurrency = 2 Then
                    'ALL FX to AFN
                    strsql = strsql & " And AcNoCurrencyCode = 'AFN' "
                End If
                ' As in the exchange report, status 1 means a branch range. The table-qualified
                ' column names refer to the same single table the SELECT reads.
                If status = 1 Then
                    strsql = strsql & " and TrnCrossCurrency.BranchCode between " & FromBranchCode & " and " & ToBranchCode _
                           & "  order by TrnCrossCurrency.TrnDate "

                    ' The nested IIf maps iCurrency to a header suffix: 1 gives AFN TO ALL FX, 2
                    ' gives ALL FX TO AFN, and any other value gives ALL, matching the SQL filter
                    ' chosen above.
                    CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                          "Cross Currency Transaction Report  From Branch: " & FromBranchCode & " " & FromBrnName & " To " & ToBranchCode & " " & ToBrnName & _
                           " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", _
                            New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", _
                            New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", _
                             New System.Globalization.CultureInfo("EN-US")) & " For Currency " & IIf(iCurrency = 1, " AFN TO ALL FX", IIf(iCurrency = 2, " ALL FX TO AFN", " ALL"))

                End If
                ' Any status other than 1, including 0 or negative values, falls through to the
                ' single-branch filter.
                If status <> 1 Then
                    strsql = strsql & " and TrnCrossCurrency.BranchCode=" & Branchcode & " order by TrnCrossCurrency.TrnDate"
                    CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                           "Cross Currency Transaction Report  For Branch Code: " & Branchcode & " " & gBranchName & _
                                " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", _
                                            New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", _
                                            New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", _
                                             New System.Globalization.CultureInfo("EN-US")) & " For Currency " & IIf(iCurrency = 1, " AFN TO ALL FX", IIf(iCurrency = 2, " ALL FX TO AFN", " ALL"))

                End If
            End If
            ' Logging comes before execution, so a failing statement is still recorded with its
            ' filters.
            AddToLog("GetCrossCurrencyVoucherReg", strsql)
            ds = OpenDataTable(strsql, "", True)
            If ds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The DataTable columns come straight from TrnCrossCurrency, so the template's
                ' fields must use those names.
                c.m_Report.Database.Tables(0).SetDataSource(ds)
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return c.m_Report
            End If
        Catch ex As Exception
            ' Errors from report loading, SQL execution or a missing header object all end here.
            Throw LANVOVEXError(ex, "GetCrossCurrencyVoucherReg", g_modName, True)
        End Try
    End Function

End Class
