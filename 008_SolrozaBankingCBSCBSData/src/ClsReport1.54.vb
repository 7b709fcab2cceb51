' Builds three Crystal Reports for the banking system: an account register filtered by politically
' exposed status or risk category, a customer register filtered by PEP, staff and VIP flags, and a
' list of transactions whose converted amount exceeds the customer's annual income. Each public
' method assembles SQL text from its filter arguments, runs it with OpenDataTable, logs it with
' AddToLog, binds the resulting DataTable to a template loaded by clsCallReport.GetReport and
' fills the header text objects. The ByRef Boolean tells the caller whether rows were found; with
' no rows the method returns Nothing. Errors are wrapped by LANVOVEXError and rethrown.
#Region "Imports..."
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports System.Math
Imports iCBSFactory.Enums
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.String
Imports System.Threading
Imports System.Globalization
#End Region

Partial Public Class ClsReport1
    Inherits clsCommon



    Public Function GetPEPRegister(ByRef blnData As Boolean, ByVal customerBaseType As Int16, ByVal customerType As Int16, ByVal currencyCode As String, ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal pSelection As String, Optional ByVal sCustomerId As Double = 0, Optional ByVal eCustomerId As Double = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As New StringBuilder
        Dim daTable As New DataTable
        Dim cReport As New clsCallReport
        Dim strQry As String = ""
        Dim blnCheck As Boolean
        Try
            ' getBankNature picks the table that holds the risk category: 19 and 20 read it from
            ' the customer, any other value from AccountMaster. 15 also applies the risk filter
            ' when a selection is given.
            Dim intRiskColName As Integer = getBankNature()
            ' Done inside the Try, so a non-numeric code in pSelection raises from Integer.Parse
            ' and leaves through the LANVOVEXError wrapper.
            Dim strSelection As String = GetCodeList(pSelection)

            ' If the template fails to load, daTable stays the empty table created above, so the
            ' row check below returns Nothing with blnData False.
            If cReport.GetReport(enumRep.enumPEPRegister, RptFileTypeEnum.CrystalReport, True) = True Then
                ' A null or zero risk category matches no WHEN, so the label comes out null. Base
                ' type 6 shows the account's opening balance, and every other type shows
                ' AccountMaster's clear balance, which is null when the left join finds no row.
                sSql.Append("select a.Acno,a.Name,case " & GetIsNullForSQL() & "(" & IIf(intRiskColName = 19 Or intRiskColName = 20, "C.RiskCategory", "am.RiskCategory") & ",0) when 1 then 'Low Level Risk' when 2 then 'Medium Level Risk' when 3 then 'High Level Risk' end RiskCategory,case a.basetype when 6 then a.openingbalance else am.clearbalance end clearbalance,a.openingdate, C.Code As CustomerId ")
                sSql.Append(" from accounts a ")
                ' The account-type range is inclusive at both ends, and accounts with status 9 are
                ' left out. The filters appended next extend this ON clause of the inner join.
                sSql.Append(" inner join customer c on a.CustomerNumber = c.Code and a.Status <> 9 and a.Actype between " & fromAcType & " and " & toAcType)
                If customerBaseType > 0 Then
                    sSql.Append(" and c.BaseType=" & customerBaseType)
                End If
                If customerType > 0 Then
                    sSql.Append(" and c.customertype=" & customerType)
                End If
                If currencyCode <> "ALL" Then
                    ' Single quotes are doubled so the code stays a literal: O'X becomes 'O''X'.
                    sSql.Append(" and a.CurrencyCode='" & (currencyCode & "").Replace("'", "''") & "' ")
                End If
                ' The head-office branch code means all branches, so no branch filter is added.
                If mbranchcode <> HOBRANCHCODE Then
                    sSql.Append(" and a.branchcode=" & mbranchcode)
                End If
                ' A customer range is applied only when both bounds are non-zero; a zero in either
                ' bound turns the range off.
                If sCustomerId <> 0 And eCustomerId <> 0 Then
                    sSql.Append(" and C.Code Between " & sCustomerId & " And " & eCustomerId)
                End If

                If pSelection <> "" Then
                    If intRiskColName = 19 Or intRiskColName = 20 Then
                        ' For bank natures 19 and 20 the risk filter becomes part of the inner
                        ' join's ON clause, before AccountMaster is joined, so it tests the
                        ' customer's category.
                        sSql.Append(" and " & GetIsNullForSQL() & "(C.RiskCategory,0) in (" & strSelection & ") ")
                    End If
                End If

                ' A left join keeps accounts that have no AccountMaster row; their risk category
                ' reads as 0 through the ISNULL wrapper.
                sSql.Append(" left outer join AccountMaster am on a.Acno = am.Acno ")
                If pSelection <> "" Then
                    If intRiskColName <> 19 AndAlso intRiskColName <> 20 AndAlso intRiskColName <> 15 Then
                        ' For the other natures the filter goes into WHERE on AccountMaster. An
                        ' account without a master row passes only when 0 is in the selection.
                        sSql.Append(" where " & GetIsNullForSQL() & "(am.RiskCategory,0) in (" & strSelection & ") ")
                    End If
                End If
                ' This test uses the normalised list, not the raw text, so a selection made only
                ' of commas and blanks adds no filter for nature 15.
                If intRiskColName = 15 AndAlso strSelection <> "" Then
                    sSql.Append(" where " & GetIsNullForSQL() & "(am.RiskCategory,0) in (" & strSelection & ") ")
                End If
                ' Nature 20 groups rows by customer first, then by account.
                If intRiskColName = 20 Then
                    sSql.Append(" order by  a.customernumber, a.acno ")
                Else
                    sSql.Append(" order by  a.acno ")
                End If

                daTable = OpenDataTable(sSql.ToString(), "", True)
            End If
            AddToLog("GetPEPRegister", sSql.ToString)
            If daTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' A non-empty selection means a risk-category run, so the title changes while the
            ' template stays the same.
            If pSelection <> "" Then
                DirectCast(cReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Account Risk Category Register For Date " & mworkingdate.ToString("dd/MM/yyyy")
            Else
                DirectCast(cReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "PEP Register For Date " & mworkingdate.ToString("dd/MM/yyyy")
            End If
            DirectCast(cReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(cReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid

            cReport.m_Report.Database.Tables(0).SetDataSource(daTable)

            blnData = True
            Return cReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPEPRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Normalises a comma-separated list of integer codes for an SQL IN clause. Parts are trimmed,
    ''' empty parts are skipped, and each code is re-formatted with the invariant culture, so " 1, 3
    ''' ,,2" becomes "1,3,2". A null or empty input returns an empty string.
    ''' </summary>
    Private Shared Function GetCodeList(ByVal pList As String) As String
        Dim sbCodes As New StringBuilder
        For Each strPart As String In (pList & "").Split(","c)
            If strPart.Trim <> "" Then
                If sbCodes.Length > 0 Then sbCodes.Append(",")
                ' Parsing and then re-formatting allows only integers into the SQL text; anything
                ' else throws a FormatException.
                sbCodes.Append(Integer.Parse(strPart.Trim, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            End If
        Next
        Return sbCodes.ToString
    End Function

    Public Function GetPEPRegisterBMA(ByRef blnData As Boolean, ByVal customerBaseType As Int16, ByVal currencyCode As String, ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal blnPEP As Boolean, ByVal blnStaff As Boolean, ByVal blnVIP As Boolean, ByVal intCustsubtype As Integer, Optional ByVal mIsdateCheckReq As Boolean = False, Optional ByVal mFromDate As Object = Nothing, Optional ByVal mToDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQry As New Text.StringBuilder
        Dim header As New System.Text.StringBuilder
        Dim daTable As New DataTable
        Dim cReport As New clsCallReport
        Dim strLanguage As String = ""
        Try
            ' The UI culture name, upper-cased (fr-FR becomes FR-FR), picks localised descriptions
            ' in the subqueries below.
            Dim mymodule As System.Globalization.CultureInfo = Thread.CurrentThread.CurrentUICulture
            strLanguage = (mymodule.TextInfo.CultureName & "").Trim.ToUpper
            mymodule = Nothing
            If cReport.GetReport(enumRep.enumPEPRegisterBMA, RptFileTypeEnum.CrystalReport, True) = True Then
                strQry.Append(" select a.customernumber, a.acno, c.Name,c.ShortName,c.FatherName,c.PassportNumber,oc.descr as occup ,c.Designation, ")
                strQry.Append(" c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.respin, ")
                strQry.Append(" c.ResPhone1,c.ResPhone2,c.CellNo1,c.CellNo2,c.CellPhone,c.BaseType,c.CustomerType,c.EmailID,c.PEP,c.Staff,c.VIP,at.code as actype,at.alphacode,at.currencycode,c.AnnualIncome,c.AnnualIncomeCurrency,acs.descr as acstatus  ")
                ' Each description comes from the row in the current language and falls back to
                ' the EN-US row through the ISNULL function. The comma joins to accounttype and
                ' customer take their join conditions from the WHERE clause below.
                strQry.Append(" from accounts a left outer join (select c1.code," & GetIsNullForSQL() & "(c2.descr,c1.descr) as descr from AccountStatus c1 left outer join AccountStatus c2 on c1.code=c2.code and UPPER(c2.LangId)='" & (strLanguage & "").Trim.ToUpper & "' where UPPER(c1.LangId)='EN-US') acs on a.status = acs.code, accounttype at, customer c left outer join  ")
                strQry.Append(" (select oc1.code," & GetIsNullForSQL() & "(oc2.descr,oc1.descr) as descr from Occupation oc1 left outer join Occupation oc2  ")
                strQry.Append("    on oc1.code=oc2.code and UPPER(oc2.langid)='" & strLanguage & "' where UPPER(oc1.langid)='EN-US') oc on c.occupation=oc.code ")
                strQry.Append(" where a.CustomerNumber=c.Code and a.actype=at.code and a.currencycode=at.currencycode ")
                ' The opening-date range applies only when requested. mFromDate and mToDate are
                ' Objects passed to GetDateStringForSQL.
                If mIsdateCheckReq = True Then
                    strQry.Append(" and a.openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' ")
                End If

                ' Each chosen flag adds an AND condition and a word to the title, so PEP plus VIP
                ' gives only customers marked as both and a header of "PEP VIP ".
                If blnPEP = True Then
                    strQry.Append(" and c.PEP=1 ")
                    header.Append("PEP ")
                End If
                If blnStaff = True Then
                    strQry.Append(" and c.Staff=1 ")
                    header.Append("Staff ")
                End If
                If blnVIP = True Then
                    strQry.Append(" and c.VIP=1 ")
                    header.Append("VIP ")
                End If
                ' Here an empty currency code is treated like "ALL", so no currency filter is
                ' added.
                If currencyCode <> "ALL" AndAlso currencyCode <> "" Then
                    strQry.Append(" and a.CurrencyCode='" & (currencyCode & "").Replace("'", "''") & "' ")
                End If
                If mbranchcode <> HOBRANCHCODE Then
                    strQry.Append(" and a.branchcode=" & mbranchcode)
                End If

                If customerBaseType > 0 Then
                    strQry.Append(" and c.BaseType=" & customerBaseType)
                End If

                If intCustsubtype > 0 Then
                    strQry.Append(" and c.CustomerType=" & intCustsubtype)
                End If

                ' The account-type range is always applied and inclusive. The sort groups rows by
                ' customer, then currency, base type and account.
                strQry.Append(" and a.Actype between " & fromAcType & " and " & toAcType)
                strQry.Append(" order by a.customernumber,at.currencycode,at.basetype,a.acno ")
                daTable = OpenDataTable(strQry.ToString(), "", True)
            End If
            AddToLog("GetPEPRegister", strQry.ToString)
            If daTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' If the customer-type description cannot be fetched, the error is swallowed and the
            ' title simply lacks the customer-type part.
            Try
                Dim StrCustomerType As dCustomerTypeControl = New dCustomerTypeControl
                header = header.Append("Cutomer Type :" & StrCustomerType.getDesc(intCustsubtype, customerBaseType).ToString & " and ")
                StrCustomerType = Nothing
            Catch ex As Exception
            End Try
            ' These text objects are looked up across the whole report definition rather than a
            ' named header area.
            DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = header.ToString & "Register As On Date " & mworkingdate.ToString("dd/MM/yyyy")
            DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid

            ' The system date and time come from the machine clock, not from the banking working
            ' date shown in the title.
            DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")


            cReport.m_Report.Database.Tables(0).SetDataSource(daTable)

            blnData = True
            Return cReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPEPRegisterBMA", g_modName, True)
        Finally
            ' The builders are cleared in the Finally block, which also runs after a Return. The
            ' title string has already been copied into the report by then.
            If strQry IsNot Nothing Then
                strQry.Length = 0
                strQry = Nothing
            End If
            If header IsNot Nothing Then
                header.Length = 0
                header = Nothing
            End If
        End Try
    End Function

    Public Function GetAboveMonthlyIncome(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal stAcno As Double, ByVal EnAcno As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal mCurrencyCode As String, ByVal stAcType As Integer, ByVal enAcType As Integer, ByVal pBaseType As Int16) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mlstrQry As New Text.StringBuilder
        Dim mDT As New DataTable
        Dim cReport As New clsCallReport
        Dim strBranch As String = ""
        Dim strCurr As String = ""
        Dim strBaseAcType As String = ""
        Try
            ' The branch filter is kept as a fragment because it is appended to both halves of the
            ' union below.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and m.BranchCode = " & mBranchCode & " "
            End If
            ' Account types named as ProvisionAcType in NPAPROVISIONACCTL are always excluded; the
            ' NOT NULL guard keeps nulls out of the NOT IN subquery.
            strBaseAcType = " and a.basetype=" & pBaseType & " and a.actype between " & stAcType & " and " & enAcType & "  and a.actype not in (select ProvisionAcType from NPAPROVISIONACCTL where ProvisionAcType is not null)"
            ' The currency is compared in upper case on both sides, and a blank or ALL code adds
            ' no filter.
            If (mCurrencyCode & "").Trim <> "" AndAlso (mCurrencyCode & "").Trim.ToUpper <> "ALL" Then
                strBaseAcType = strBaseAcType & " and UPPER(m.currencycode) = '" & (mCurrencyCode & "").Trim.ToUpper.Replace("'", "''") & "' "
            End If
            mlstrQry.Length = 0

            ' Monthly transactions are read only when the start date falls before the working
            ' date. Otherwise only the daily table is queried.
            If Stdate < mWorkingDate Then
                mlstrQry.Append(" select  m.currencycode, m.TrnDate,m.auto, m.branchcode , m.acno , m.crdr, c.Pan,  a.customernumber,a.Name,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin, ")
                mlstrQry.Append(" c.AnnualIncome,m.amount,m.currencyamount, cu.NotRate,(m.currencyamount * " & GetIsNullForSQL() & "(cu.NotRate,1))  As WithDrawn")
                ' A debit row is kept when its currency amount times the note rate (1 if the rate
                ' is null) exceeds the customer's annual income. For example, 500 at rate 80 gives
                ' 40000, which passes against an income of 30000. Customers with no income or an
                ' income of 0 are skipped, and only authorised rows with status 0 and crdr above 3
                ' count.
                mlstrQry.Append(" from MonthlyTransactions m, Accounts a, customer c, Currency cu  where a.customernumber=c.code and m.currencycode=cu.code  and c.AnnualIncome is not null and c.AnnualIncome <> 0  and (m.currencyamount * " & GetIsNullForSQL() & "(cu.NotRate,1)) > c.AnnualIncome  and m.acno between " & stAcno & " and " & EnAcno & "  and (a.status is null or a.status <> 9) and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  and m.crdr > 3  and m.acno = a.acno " & strBranch & strBaseAcType)
                mlstrQry.Append(" Union All ")
            End If
            ' Both halves select the same columns in the same order, which UNION ALL needs.
            mlstrQry.Append(" select  m.currencycode, m.TrnDate,m.auto, m.branchcode , m.acno , m.crdr, c.Pan,  a.customernumber,a.Name,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin, ")
            mlstrQry.Append(" c.AnnualIncome,m.amount,m.currencyamount, cu.NotRate,(m.currencyamount * " & GetIsNullForSQL() & "(cu.NotRate,1))  As WithDrawn")
            mlstrQry.Append(" from DailyTransactions m, Accounts a, customer c, Currency cu  where a.customernumber=c.code and m.currencycode=cu.code  and c.AnnualIncome is not null and c.AnnualIncome <> 0  and (m.currencyamount * " & GetIsNullForSQL() & "(cu.NotRate,1)) > c.AnnualIncome  and m.acno between " & stAcno & " and " & EnAcno & "  and (a.status is null or a.status <> 9) and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  and m.crdr > 3  and m.acno = a.acno " & strBranch & strBaseAcType)
            ' The ORDER BY follows the last SELECT but sorts the whole union, by customer,
            ' account, date and Auto.
            mlstrQry.Append(" order by CustomerNumber,Acno,trndate,Auto ")
            AddToLog("GetAboveMonthlyIncome", mlstrQry.ToString)
            ' Unlike the other two reports, the data is read before the template is loaded, so an
            ' empty result returns before any template work.
            mDT = OpenDataTable(mlstrQry.ToString, "", True)
            If mDT.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            End If
            If cReport.GetReport(enumRep.enumAboveMonthlyIncome, RptFileTypeEnum.CrystalReport, True) = True Then
                cReport.m_Report.Database.Tables(0).SetDataSource(mDT)
                ' Failures while setting header text are ignored, so the report is still returned
                ' with its default captions.
                Try
                    DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Transaction Above Montly Income For  and Account Number between " & stAcno & " and " & EnAcno & " between date " & Stdate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & " Printed on " & mWorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId.Trim & " / " & TerminalId.ToString.Trim
                    DirectCast(cReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception

                End Try
            Else
                ' A template that cannot be loaded is reported to the caller the same way as an
                ' empty result.
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return cReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAboveMonthlyIncome", g_modName, True)
        Finally
            ' Clearing the locals does not affect the caller, which already holds the returned
            ' report object.
            mDT = Nothing
            cReport = Nothing
        End Try
    End Function

End Class
