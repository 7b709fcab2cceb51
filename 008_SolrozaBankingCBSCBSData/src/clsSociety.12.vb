' Builds the security register reports for loan accounts as Crystal Reports documents. The single
' method picks one of thirteen branches from the report code. Each branch queries the security
' table it covers, joined to accounts, account types and sanction limits, and binds the rows to a
' layout loaded through clsCallReport. Six branches also run a second query over insurance
' policies and bind it to a subreport named rptInsuranceSecurity. Each branch then fills four
' header text objects and returns the report with the by-reference flag set. An empty result, a
' layout that fails to load or an unmatched code returns Nothing instead.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions

Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Callers pass an account-number range, a sanction-date range and a report code from 1 to 13.
    ''' An mOrder of 1 asks for date order where a branch supports it, and any other value gives
    ''' account-number order. Both ranges go into SQL BETWEEN clauses, so their ends are inclusive:
    ''' a range of 100 to 200 keeps accounts 100 and 200. blnData is only ever written as True, just
    ''' before a report is returned, so its value after a failed call is whatever the caller passed
    ''' in.
    ''' </summary>
    Public Function DCBSecurityWiseDetailReport( _
                             ByRef blnData As Boolean, _
                             ByVal mFromNo As Double, _
                             ByVal mToNo As Double, _
                             ByVal mFromDate As Date, _
                             ByVal mToDate As Date, _
                             ByVal BranchCode As Integer, _
                             ByVal mUserId As String, _
                             ByVal mTerminalId As Integer, _
                             ByVal mBranchId As Integer, _
                             ByVal mWorkingDate As Date, _
                             ByVal mSecurityReport As Integer, _
                             ByVal mOrder As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' A new clsCallReport is made on every call. The document it loads into m_Report is what
        ' the method returns, so the caller receives that object itself.
        Dim clsReport As New clsCallReport
        ' RecordSet receives the main register rows that feed the layout's first table.
        ' S21datatable receives the insurance rows for the subreport. Both start as empty tables
        ' and are replaced by the result of OpenDataTable in whichever branch runs.
        Dim RecordSet As New DataTable
        Dim S21datatable As New DataTable
        Dim strSql As String
        Dim strSql_insurance As String

        ' The branches are tested one after another, and each branch that runs ends in Return or
        ' GoTo, so at most one set of queries runs per call. A code outside 1 to 13 matches no
        ' branch and falls straight through to MenuExit.
        Try

            ' Share register. Each status is passed through GetIsNullForSQL with a default of 0
            ' before being compared with 9, so an account or limit with no status is kept and only
            ' status 9 is dropped. limitAccount is joined on account number alone, so an account
            ' with two limit rows sanctioned inside the date range shows each share row twice. An
            ' mOrder of 1 sorts by Bonddate.
            If mSecurityReport = 1 Then   'SHARE AGAINST SECURITY REGISTER
                strSql = "select b.alphacode,c.Name,a.acno as AccountNo,a.*,b.accountname" & _
                " from " & "ShareSecurity a,accounttype b,accounts c,limitAccount l " & _
                " Where (c.actype = b.code And a.Acno = c.Acno And a.Acno = l.Acno And " & _
                             "" & GetIsNullForSQL() & "(c.status,0) <> 9) and " & _
                             "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                             " and a.acno between " & mFromNo & " and " & mToNo & "" & _
                             " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                IIf(mOrder = 1, "Order by a.Bonddate", "Order By a.Acno")

                ' The main query runs first. The insurance query below runs whether or not this
                ' one returned rows, because the empty check comes only after both.
                RecordSet = OpenDataTable(strSql, "", True)
                ' Insurance policies for the same account and sanction-date range feed the
                ' subreport. This branch keeps the insurance table's own column names, while later
                ' branches rename them (srno, limitno, TotalValue and so on). Each layout's
                ' subreport fields therefore have to match the names selected by its own branch.
                strSql_insurance = "select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber," & _
                "a.Insurancetype, a.limitnumber,l.stockValue,l.operator, l.supervisor,a.SecurityValue, " & _
                " a.policynumber,a.policyAmount,a.Installment, a.Frequency, " & _
                " a.Policydate,a.Maturitydate, "
                ' The address is built in SQL with the server's string operator: + for SQL Server
                ' and || for Oracle. The two treat nulls differently. Under SQL Server's default
                ' settings a null city or pin makes the whole Address null, while Oracle's ||
                ' treats null as an empty string and keeps the other parts.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    strSql_insurance = strSql_insurance & " a.AsOnDateValue,a.CompanyName, a.AreaName + ' ' + a.City + ' ' + a.pin as Address , '' as Phone, c.name as HolderName, "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " a.AsOnDateValue,a.CompanyName, a.AreaName || ' ' || a.City || ' ' || a.pin as Address , '' as Phone, c.name as HolderName, "
                End If
                ' The join to ShareSecurity z on account number keeps only policies of accounts
                ' that have share security, and repeats each policy once per share row. An account
                ' with three share rows and one policy gives three identical subreport rows. An
                ' mOrder of 1 sorts policies by policy date.
                strSql_insurance = strSql_insurance & " '' as AgentName from insurancesecurity" & _
                " a,accounttype b,accounts c,limitAccount l ,ShareSecurity z" & _
                " Where (c.actype =  b.code And a.Acno = c.Acno And a.Acno = l.Acno And " & _
                             "" & GetIsNullForSQL() & "(c.status,0) <> 9 And " & _
                             "" & GetIsNullForSQL() & "(l.status,0) <> 9) and a.acno between " & _
                            mFromNo & " " & " and " & mToNo & " and l.Sanctiondate " & _
                        "between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                        GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                        IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")


                ' The subreport rows are fetched here but are only bound after the layout has
                ' loaded successfully.
                S21datatable = OpenDataTable(strSql_insurance, "", True)
                ' With no main rows the method returns Nothing before touching the layout, and
                ' blnData stays as the caller set it. An empty insurance table on its own does not
                ' stop the report.
                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' GetReport loads the layout for this register as a Crystal file and reports
                ' success as a Boolean. On False the GoTo leaves the branch for MenuExit, and the
                ' method ends by returning Nothing with blnData unchanged.
                If Not clsReport.GetReport(11047, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                ' The main rows go to the layout's first table by index, and the insurance rows go
                ' to the subreport looked up by the name rptInsuranceSecurity. Any layout used in
                ' this branch must therefore contain a subreport of exactly that name.
                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                ' The title carries the sanction-date range in dd/MM/yyyy form. In a .NET custom
                ' format the slash is replaced by the current culture's date separator, so under a
                ' culture that uses dots the dates print with dots.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Share Against Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                ' gStrRepHeader supplies the same header text to every register. The object names
                ' used here must exist in each layout as text objects, or the lookup or the CType
                ' cast fails.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                ' User and terminal are joined with a spaced slash, so user U1 on terminal 3 shows
                ' as "U1 / 3".
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The Double bounds are turned into text by string concatenation, so whole numbers
                ' print without decimals: bounds 100 and 200 give "Account No From 100 To 200".
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                ' blnData is set only on this success path, directly before the report leaves the
                ' method.
                blnData = True
                Return clsReport.m_Report
            End If

            ' Vehicle register. Columns are renamed to the aliases the vehicle layout reads (srno,
            ' VAmount, VNumber and so on), and the account number appears twice, as Acno and as
            ' AccountNo. As in the share branch, limitAccount is joined on account number only, so
            ' several limits in range repeat each vehicle row.
            If mSecurityReport = 2 Then   'VEHICLE AGAINST SECURITY REGISTER
                ' '' as OPR gives an empty OPR column on every row. mOrder 1 sorts by
                ' RegDate.
                strSql = "select SerialNumber as srno,a.acno as Acno,b.alphacode,c.Name as Pname," & _
                         "a.InvoiceAmount as VAmount, a.VehicleNumber as VNumber, " & _
                         " a.VehicleType as type,a.Make,a.mfgyear,'' as OPR,a.chasisNumber, " & _
                         "a.EngineNo as engineNumber,a.Regno as RegistrationNumber, " & _
                         " a.RegDate as RegistrationDate,a.PermintDetails,a.TaxAmount, " & _
                         " a.InvoiceNumber,a.Invoicedate,a.HypothicationDate,a.fitnesscertNo, " & _
                         " a.FitnessCertDate, " & _
                         " a.fitnesscertUpto , a.BodybldginvNo, a.bodybldgdate," & _
                         " a.Bodybldgupto,a.Acno as AccountNo, b.accountname " & _
                         " from VehicleSecurity a,accounttype b,accounts c,limitAccount l" & _
                         " Where (c.actype = b.code And a.Acno = c.Acno And a.acno = l.acno  And " & _
                         "" & GetIsNullForSQL() & "(c.status,0) <> 9 And " & _
                         "" & GetIsNullForSQL() & "(l.status,0) <> 9) And a.acno between " & _
                              mFromNo & " and " & mToNo & _
                              " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                              GetDateStringForSQL(mToDate, False) & "' " & _
                              IIf(mOrder = 1, "Order by a.RegDate", "Order by a.Acno")
                ' The vehicle rows are read before the insurance query is built. As in the share
                ' branch, an empty result is only acted on after both queries have run.
                RecordSet = OpenDataTable(strSql, "", True)

                ' Insurance columns are renamed here to srno, limitno, TotalValue, policyno,
                ' premiumAmount, PremiumFrequency, insureddate, renewdate and marketValue, with
                ' marketValue taken from AsOnDateValue.
                strSql_insurance = "select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber as srno," & _
                                    "a.Insurancetype, a.LimitNumber as limitno,l.stockValue, " & _
                                    " l.operator,l.supervisor,a.SecurityValue as TotalValue, " & _
                                    "a.PolicyNumber as policyno, a.policyAmount, a.Installment as premiumAmount, " & _
                                    " a.Frequency as PremiumFrequency, a.PolicyDate as " & _
                                    " insureddate,a.MaturityDate as renewdate ,a.asondatevalue as marketValue," & _
                                    "a.CompanyName,  "
                ' In this branch the database-specific piece also carries the start of the FROM
                ' clause. The table list appended next continues directly after insuranceSecurity
                ' a.
                If DBType = DataBaseTypeEnum.SqlServer Then
                    strSql_insurance = strSql_insurance & " a.AreaName + ' ' + a.City + ' ' + a.pin as Address , '' as Phone, C.name as HolderName, '' as AgentName from insuranceSecurity a,"
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " a.AreaName || ' ' || a.City || ' ' || a.pin as Address , '' as Phone, C.name as HolderName, '' as AgentName from insuranceSecurity a,"
                End If
                ' Joining vehiclesecurity z on account number limits policies to accounts with
                ' vehicle security. It also repeats a policy once per vehicle row of that account,
                ' so two vehicles and one policy give two subreport rows.
                strSql_insurance = strSql_insurance & " accounttype b,accounts c,limitaccount l ,vehiclesecurity z" & _
                                    " Where c.actype = b.code And a.Acno = c.Acno And a.Acno = l.Acno  and  " & _
                                    "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                                    "" & GetIsNullForSQL() & "(l.status,0)<>9 and a.acno between " & mFromNo & _
                                    " and " & mToNo & " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                                    GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                                    IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")
                S21datatable = OpenDataTable(strSql_insurance, "", True)

                ' This follows the same empty-result rule as the share register: Nothing is
                ' returned and blnData is left alone.
                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' Vehicle layout 11048 is loaded here, and a failed load ends the call through
                ' MenuExit with Nothing.
                If Not clsReport.GetReport(11048, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                ' The title differs from the share register only in its leading words. The three
                ' other header objects are filled exactly as there.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vehicle Against Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Gold register. Rows come from goldsecurityview together with AccountMaster, whose
            ' clearbalance is shown as openingbalance. The join includes limitnumber, so each gold
            ' row meets only its own limit. The order is always account number, whatever mOrder
            ' holds, and there is no insurance subreport.
            If mSecurityReport = 3 Then   'GOLD
                strSql = "select a.acno as Acno,b.alphacode,c.Name,a.LimitNumber as LimitNo,a.booleantype," & _
                        "a.booleanrate, a.booleanCategory, '' as EnteredBy, a.Itemname as description," & _
                        "a.quantity,a.grossweight,a.NetWeight,a.SecurityValue as totalValue, " & _
                        " a.BagNo as TotalBags,a.acno as  AccountNo,b.accountname, am.clearbalance as openingbalance,b.accountname" & _
                        " from goldsecurityview a,accounttype" & _
                        " b,accounts c,  limitaccount l  , AccountMaster am" & _
                        " Where (c.acno = am.acno And c.actype = b.code And a.Acno = c.Acno And a.acno = l.acno  And c.acno = l.acno" & _
                        " And a.limitnumber = l.limitnumber) and " & _
                        "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                        "" & GetIsNullForSQL() & "(l.status,0)<>9 and a.acno between " & mFromNo & _
                        " and " & mToNo & " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & _
                        "' and '" & GetDateStringForSQL(mToDate, False) & "' Order by a.acno"

                RecordSet = OpenDataTable(strSql, "", True)


                ' Without gold rows the method returns Nothing before layout 11049 is loaded.
                If RecordSet.Rows.Count <= 0 Then Return Nothing


                If Not clsReport.GetReport(11049, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                ' Only the main table is bound here, because this layout gets no subreport data
                ' from this method.
                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)

                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Gold Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Government security register over GovtCertSecurity. The main rows are always ordered
            ' by account number, while the insurance subreport below still follows mOrder.
            ' limitAccount is joined on account number only.
            If mSecurityReport = 4 Then   'GOVT SECURITY
                strSql = "select b.alphacode,c.Name, a.acno as AccountNo,a.* ,b.accountname" & _
                          " from GovtCertSecurity a,accounttype b, " & _
                         " accounts c,limitAccount l" & _
                         " Where c.actype = b.code And a.Acno = c.Acno and a.acno=l.acno and " & _
                         "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                         "" & GetIsNullForSQL() & "(l.status,0)<>9  and " & _
                         " a.acno between " & mFromNo & " and " & mToNo & _
                         " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                         GetDateStringForSQL(mToDate, False) & "' Order by a.acno"

                ' The certificate columns are selected with a.*, so every column of
                ' GovtCertSecurity reaches the layout alongside alphacode, Name, AccountNo and
                ' accountname.
                RecordSet = OpenDataTable(strSql, "", True)
                ' The insurance query for this register also returns accountname, which the share
                ' and vehicle subreport queries do not select.
                strSql_insurance = "select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber as srno," & _
                                  "a.Insurancetype,  a.LimitNumber as limitno, l.stockValue,l.operator," & _
                                  "l.supervisor,a.SecurityValue as TotalValue, a.PolicyNumber as policyno, " & _
                                  "a.policyAmount,  a.Installment as premiumAmount, a.Frequency as PremiumFrequency, " & _
                                  "a.PolicyDate as insureddate, "
                ' Apart from the string operator the two SQL texts are identical. Here renewdate,
                ' marketValue and CompanyName sit inside the database-specific piece.
                If DBType = DataBaseTypeEnum.SqlServer Then
                    strSql_insurance = strSql_insurance & " a.MaturityDate as renewdate,a.AsOnDateValue as marketValue,a.CompanyName, a.Areaname + ' ' + a.City + ' ' + a.Pin as Address , "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " a.MaturityDate as renewdate,a.AsOnDateValue as marketValue,a.CompanyName, a.Areaname || ' ' || a.City || ' ' || a.Pin as Address , "
                End If
                ' Joining GovtCertSecurity z restricts policies to accounts holding government
                ' certificates, with one output row per certificate row of the account.
                strSql_insurance = strSql_insurance & " '' as Phone, C.Name as HolderName, '' as AgentName,b.accountname" & _
                                  " from insuranceSecurity a,accounttype b,accounts c,limitAccount" & _
                                  "  l ,GovtCertSecurity z" & _
                                  " Where c.actype = b.code And a.Acno = c.Acno And a.Acno = l.Acno  and " & _
                                  "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                                  "" & GetIsNullForSQL() & "(l.status,0)<>9 and " & _
                                  " a.acno between " & mFromNo & " " & _
                                  "and " & mToNo & " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                                  GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                                  IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")


                S21datatable = OpenDataTable(strSql_insurance, "", True)


                ' No certificate rows means Nothing is returned, even if policies were found.
                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' Layout 11050 serves the government register.
                If Not clsReport.GetReport(11050, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Govt. Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Co-operative bonds register. Its main query reads ShareSecurity with the same joins,
            ' filters and ordering as the share register in branch 1; only layout 11051 and the
            ' title differ. A change to one of the two queries leaves the other as it was.
            If mSecurityReport = 5 Then   'COOP. BONDS
                strSql = "select b.alphacode,c.Name,a.acno as AccountNo,a.*,b.accountname" & _
                         " from ShareSecurity a,accounttype b," & _
                         "accounts c ,limitAccount l " & _
                         " Where c.actype = b.code And a.Acno = c.Acno and a.acno=l.acno and " & _
                         "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                         "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                         " and a.acno between " & mFromNo & " and " & mToNo & "" & _
                         " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                         GetDateStringForSQL(mToDate, False) & "' " & _
                         IIf(mOrder = 1, " Order By a.BondDate", " Order By a.Acno")

                RecordSet = OpenDataTable(strSql, "", True)
                ' The subreport query uses the same aliases as the vehicle branch and adds
                ' accountname.
                strSql_insurance = "select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber as srno," & _
                                  "a.Insurancetype, a.LimitNumber as limitno,l.stockValue, " & _
                                  " l.operator,l.supervisor,a.SecurityValue as TotalValue, " & _
                                  "a.PolicyNumber as policyno,a.policyAmount, a.Installment as premiumAmount, " & _
                                  " a.Frequency as PremiumFrequency, a.PolicyDate as " & _
                                  "insureddate,a.MaturityDate as renewdate, a.AsOnDateValue as marketValue,a.CompanyName, "
                ' Here the database-specific piece ends with the FROM keyword, and the table list
                ' is appended after the If block.
                If DBType = DataBaseTypeEnum.SqlServer Then
                    strSql_insurance = strSql_insurance & " a.Areaname + ' ' + a.City + ' ' + a.pin as Address " & _
                                      ", '' as Phone, c.name as HolderName, '' as AgentName" & _
                                      ",b.accountname from "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " a.Areaname ||' ' || a.City || ' ' || a.pin as Address " & _
                                   ", '' as Phone, c.name as HolderName, '' as AgentName" & _
                                   ",b.accountname from "
                End If

                ' Policies are joined to ShareSecurity z, so the same repetition as in the share
                ' register applies: one policy row per share row of the account.
                strSql_insurance = strSql_insurance & " insuranceSecurity a,accounttype b," & _
                                 "accounts c,limitaccount l ,ShareSecurity z" & _
                                 " Where(c.actype = b.code And a.Acno = c.Acno And " & _
                                 " a.Acno = l.Acno) and " & _
                                 "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                                 "" & GetIsNullForSQL() & "(l.status,0)<>9 and a.acno between " & _
                                 mFromNo & " and " & mToNo & " and l.Sanctiondate" & _
                                 " between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                                            IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")
                S21datatable = OpenDataTable(strSql_insurance, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' Layout 11051 is loaded here.
                If Not clsReport.GetReport(11051, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Coop. Bonds Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If

            ' KVP register. It reads GovtCertSecurity like the government register, but an mOrder
            ' of 1 sorts by DepositDate, and it loads layout 11052 with its own title.
            If mSecurityReport = 6 Then   'KVP
                strSql = "select b.alphacode,c.Name,a.acno as AccountNo,a.*,b.accountname" & _
                 " from GovtCertSecurity a,accounttype b,accounts c,limitaccount l " & _
                 " Where c.actype = b.code And a.Acno = c.Acno and a.acno=l.acno  and " & _
                 "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                 "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                 " and a.acno between " & mFromNo & " and " & mToNo & "" & _
                 " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                IIf(mOrder = 1, " Order By a.DepositDate", "Order by a.acno")

                RecordSet = OpenDataTable(strSql, "", True)
                ' Unlike the share, vehicle, government and bond subreports, marketValue here
                ' repeats SecurityValue rather than AsOnDateValue, so TotalValue and marketValue
                ' print the same figure.
                strSql_insurance = "select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber as srno," & _
                                   "a.Insurancetype, a.LimitNumber as limitno,l.stockValue, " & _
                                   " l.operator,l.supervisor,a.SecurityValue as TotalValue, " & _
                                   " a.PolicyNumber as policyno,a.policyAmount,a.Installment as premiumAmount," & _
                                   " a.Frequency as PremiumFrequency, a.PolicyDate as insureddate," & _
                                   " a.MaturityDate as renewdate,a.SecurityValue as marketValue, "
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    strSql_insurance = strSql_insurance & " a.CompanyName, " & _
                                   " a.AreaName + ' ' + a.City + ' ' + a.pin as Address ,'' as Phone, c.Name as HolderName, '' as AgentName, "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " a.CompanyName, " & _
                                   " a.AreaName || ' ' || a.City || ' ' || a.pin as Address ,'' as Phone, c.Name as HolderName, '' as AgentName, "
                End If
                ' Policies are restricted through GovtCertSecurity z, as in the government
                ' register, with one row per certificate row of the account.
                strSql_insurance = strSql_insurance & " b.accountname from insuranceSecurity a,accounttype b," & _
                                   "accounts c,limitAccount l ,GovtCertSecurity z" & _
                                   " Where c.AcType = " & _
                                   " b.code And a.Acno = c.Acno And a.Acno = l.Acno  and " & _
                                   "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                                   "" & GetIsNullForSQL() & "(l.status,0)<>9 and a.acno between " & _
                                   mFromNo & " and " & mToNo & " and l.Sanctiondate between '" & _
                                   GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                                   IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")

                S21datatable = OpenDataTable(strSql_insurance, "", True)


                ' Without KVP rows the method returns Nothing and no layout is loaded.
                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11052, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "KVP Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If

            ' Premises register. The aliases are swapped compared with the other branches: a is
            ' accounts, b is premisesSecurity and c is Accounttype. Besides the account and limit
            ' status, the premises row's own status must not be 9, and the limit join includes
            ' limitnumber. An mOrder of 1 sorts by the premises row's SanctionDate.
            If mSecurityReport = 7 Then   'PREMISES
                strSql = " select c.Alphacode,a.acno as AccountNo,a.Name," & _
                         " b.*,c.accountname from accounts a, premisesSecurity b,Accounttype c,limitAccount l " & _
                         " Where a.acno = b.acno and A.Actype=c.code  And a.acno = l.acno And " & _
                         "" & GetIsNullForSQL() & "(a.Status,0) <> 9 And " & _
                         "" & GetIsNullForSQL() & "(b.Status,0) <> 9 And " & _
                         "" & GetIsNullForSQL() & "(l.Status,0) <> 9 " & _
                         " and  b.limitnumber=l.limitnumber" & _
                         " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                         GetDateStringForSQL(mToDate, False) & "' and b.acno between " & mFromNo & " and " & mToNo & "" & _
                         IIf(mOrder = 1, "Order by b.SanctionDate", "Order by b.Acno")
                RecordSet = OpenDataTable(strSql, "", True)

                ' The insurance query keeps the usual aliases (a for insuranceSecurity, b for
                ' accounttype, c for accounts) even though the main query above swapped them.
                strSql_insurance = " select a.acno as Acno,b.alphacode,c.Name as PName,a.SerialNumber as srno," & _
                                   "a.Insurancetype,  a.LimitNumber as limitno,  l.stockValue,l.operator," & _
                                   " l.supervisor,a.SecurityValue as TotalValue,  a.PolicyNumber as policyno," & _
                                   "a.policyAmount,  a.Installment as premiumAmount,a.Frequency as PremiumFrequency," & _
                                   " a.PolicyDate as insureddate, a.MaturityDate as "
                ' marketValue again repeats SecurityValue. The Phone column is split so that its
                ' AS keyword is appended after the If block.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    strSql_insurance = strSql_insurance & " renewdate,a.SecurityValue as marketValue,a.CompanyName, " & _
                                       " a.AreaName + '' + a.City + ' ' + A.Pin as Address , '' "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql_insurance = strSql_insurance & " renewdate,a.SecurityValue as marketValue,a.CompanyName, " & _
                                       " a.AreaName || '' || a.City || ' ' || A.Pin as Address , '' "
                End If
                ' Policies are joined to premisesSecurity z on account number only, so an account
                ' with several premises rows repeats each policy that many times.
                strSql_insurance = strSql_insurance & " as Phone, c.name as HolderName, '' as AgentName,b.accountname from insuranceSecurity a,accounttype b,accounts c," & _
                                   " limitAccount l ,premisesSecurity z Where c.actype = b.code And" & _
                                   " a.Acno = c.Acno And a.Acno = l.Acno  and  " & _
                                   "" & GetIsNullForSQL() & "(c.status,0)<>9 and " & _
                                   "" & GetIsNullForSQL() & "(l.status,0)<>9 and a.acno between " & _
                                   mFromNo & " and " & mToNo & " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & _
                                   "' and '" & GetDateStringForSQL(mToDate, False) & "' and z.acno=a.acno " & _
                                   IIf(mOrder = 1, "Order by a.PolicyDate", "Order by a.Acno")

                S21datatable = OpenDataTable(strSql_insurance, "", True)


                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' Layout 11053 serves the premises register.
                If Not clsReport.GetReport(11053, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                clsReport.m_Report.Subreports("rptInsuranceSecurity").Database.Tables(0).SetDataSource(S21datatable)


                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Premises Security Register" & " Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Agricultural crop register. Branches 8 to 13 share one pattern: the security table
            ' is c, accounts is b and account types is a, and each limit is joined on account and
            ' limit number. The limit amount and sanction date are returned as limit and limitdate
            ' next to every security column. These branches also require b.authorised = 0, always
            ' order by account number and bind no subreport.
            If mSecurityReport = 8 Then 'Agr.-Crop Security Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                  "  from AgrCropSecurity c,Accounts b,AccountType a,LimitAccount l Where c.acno = b.acno And b.actype = a.code And  c.acno = l.acno And c.limitnumber = l.limitnumber " & _
                           " and " & GetIsNullForSQL() & "(b.status,0)<>9 and b.authorised=0 and " & _
                           "" & GetIsNullForSQL() & "(l.status,0)<>9  and " & _
                           " c.acno between " & mFromNo & " and " & mToNo & "" & _
                           " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                           "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                ' With no crop rows the method returns Nothing before layout 11054 is loaded.
                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11054, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                ' The title shows mWorkingDate as an as-on date instead of the from/to range,
                ' although the query still filters by sanction date between mFromDate and mToDate.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Crop Security Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Farm machinery register: the crop pattern applied to AgrFarmMachSecurity, with
            ' layout 11055.
            If mSecurityReport = 9 Then 'Agr.-Farm Mach. Security Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                  "  from AgrFarmMachSecurity c,Accounts b,AccountType a,LimitAccount l Where c.acno = b.acno And b.AcType = a.code " & _
                           " And c.acno = l.acno And c.limitnumber = l.limitnumber " & _
                           " and " & GetIsNullForSQL() & "(b.status,0)<>9 and b.authorised=0 and " & _
                           "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                           " and  c.acno between " & mFromNo & " and " & mToNo & "" & _
                           " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                           "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11055, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Farm Mach. Security Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If

            ' Fisheries register on AgrFisheriesSecurity. The brackets group the conditions
            ' differently from the crop query, but every condition is joined by AND, so the
            ' grouping does not change which rows qualify.
            If mSecurityReport = 10 Then 'Agr.-Fisheries Security Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                  "  from AgrFisheriesSecurity c,Accounts b,AccountType a,LimitAccount l Where (c.acno = b.acno And b.actype = a.code " & _
                           "And c.acno = l.acno And c.limitnumber = l.limitnumber " & _
                           "And " & GetIsNullForSQL() & "(b.status,0) <> 9) and b.authorised=0 and " & _
                           "" & GetIsNullForSQL() & "(l.status,0)<>9 and c.acno between " & mFromNo & " and " & mToNo & "" & _
                           " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                           "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                ' Layout 11056 serves the fisheries register.
                If Not clsReport.GetReport(11056, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Fisheries Security Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If

            ' Land register on AgrLandSecurity, using layout 11057 and the same filters as the
            ' crop register.
            If mSecurityReport = 11 Then 'Agr.-Land Security Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                 "  from AgrLandSecurity c,Accounts b,AccountType a,LimitAccount l Where (c.acno = b.acno And b.actype = a.code " & _
                          "And c.acno = l.acno And c.limitnumber = l.limitnumber) and " & _
                          "" & GetIsNullForSQL() & "(b.status,0)<>9 and b.authorised=0 and " & _
                          "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                          "and c.acno between " & mFromNo & " and " & mToNo & "" & _
                          " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                          "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11057, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Land Security Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If


            ' Live-stock security register on AgrLiveStockSecurity, loaded into layout 11058.
            If mSecurityReport = 12 Then 'Agr.-Live Stock Security Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                 "  from AgrLiveStockSecurity c,Accounts b,AccountType a,LimitAccount l Where c.acno = b.acno And b.actype = a.code " & _
                          "And c.acno = l.acno And c.limitnumber = l.limitnumber and " & _
                          "" & GetIsNullForSQL() & "(b.status,0)<>9 and b.authorised=0 and " & _
                          "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                          " and  c.acno between " & mFromNo & " and " & mToNo & "" & _
                          " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                          "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11058, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If

                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Live Stock Security Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If

            ' The live-stock insurance register runs exactly the same query text as branch 12;
            ' only layout 11059 and the title differ. For the same inputs the two registers
            ' therefore receive the same rows, each shown in its own layout.
            If mSecurityReport = 13 Then 'Agr.-Live Stock Insurance Register
                strSql = "select a.Alphacode,b.acno as AccountNo,b.Name, l.Amount as limit,l.SanctionDate as limitdate,c.*,a.accountname " & _
                 "  from AgrLiveStockSecurity c,Accounts b,AccountType a,LimitAccount l Where c.acno = b.acno And b.actype = a.code " & _
                          "And c.acno = l.acno And c.limitnumber = l.limitnumber and " & _
                          "" & GetIsNullForSQL() & "(b.status,0)<>9 and b.authorised=0 and " & _
                          "" & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                          " and  c.acno between " & mFromNo & " and " & mToNo & "" & _
                          " and l.Sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                          "and '" & GetDateStringForSQL(mToDate, False) & "' order by c.acno"

                RecordSet = OpenDataTable(strSql, "", True)

                If RecordSet.Rows.Count <= 0 Then Return Nothing

                If Not clsReport.GetReport(11059, RptFileTypeEnum.Crystal, True) Then
                    GoTo MenuExit
                End If


                ' The title follows the agricultural pattern, using the working date as the as-on
                ' date.
                clsReport.m_Report.Database.Tables(0).SetDataSource(RecordSet)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Agr.-Live Stock Insurance Register As On Date : - " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Account No From " & mFromNo & " To " & mToNo
                blnData = True
                Return clsReport.m_Report
            End If
' MenuExit is reached from a failed GetReport in any branch, or by falling through when no branch
' matched. Nothing follows it inside the Try, so the function ends without an explicit Return and
' yields Nothing, the default for its reference return type, with blnData untouched.
MenuExit:
        Catch excp As Exception
            ' Every exception from the queries, the layout load or the object lookups ends up
            ' here. It is handed to LANVOVEXError with the method name and the module name, and
            ' whatever LANVOVEXError returns is thrown.
            Throw LANVOVEXError(excp, "DCBSecurityWiseDetailReport", g_modName, True)
        End Try

    End Function

End Class
