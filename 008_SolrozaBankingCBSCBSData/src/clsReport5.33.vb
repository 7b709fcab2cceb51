' Builds Crystal report documents for three registers: cash transactions tagged with purpose
' codes, third-party product receipts, and daily service tax collections. It also exposes four
' properties over the shared branch and bank name globals. Each report method assembles a SQL
' string from its parameters, runs it through OpenDataTable and records the text with AddToLog.
' When rows come back, it loads a numbered layout through clsCallReport.GetReport, binds the table
' to the layout's first table and fills the page-header text objects. Any error outside the header
' step is wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports Solroza.Banking.CBS.CBSData.ExtensionMethods
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Reports"

    ''' <summary>
    ''' Filters transactions by date range, account number range and purpose code range, with
    ''' optional account type, currency and voucher type filters. It returns layout 10109 with
    ''' blndata True, or Nothing with blndata False when the query finds no rows.
    ''' </summary>
    Function GetRDForCashTrnWithPurposeCode(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal intCredit As Integer, ByVal stAcno As Double, ByVal EnAcno As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal FromPurposeCode As Integer, ByVal ToPurposeCode As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal stAcType As Integer = 0, Optional ByVal enAcType As Integer = 0, Optional ByVal pPO_DD_All As Short = 0, Optional ByVal pBaseType As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mDs As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strBranch As String
        Dim strAcType As String
        Dim strttAcType As String
        Dim strPO_Dd_sel As String
        Dim strptype As String
        Dim strpname As String
        Dim sb As New Text.StringBuilder
        Dim strTable As String

        Try
            strBranch = String.Empty
            strAcType = String.Empty
            strttAcType = String.Empty
            strptype = String.Empty
            strpname = String.Empty
            strPO_Dd_sel = String.Empty

            ' The head office code sees every branch; any other branch code limits the rows to
            ' that branch.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and m.BranchCode = " & mBranchCode & " "
            End If

            ' For base types 1 and 2, pPO_DD_All 1 keeps voucher type 3 and pPO_DD_All 2 keeps
            ' voucher type 2. Both take the Name column from the favouring party in
            ' trnremitdetails, matched on auto, branch and date. Any other value keeps all voucher
            ' types and uses the account name.
            If pBaseType = 1 Or pBaseType = 2 Then
                If pPO_DD_All = 1 Then
                    strptype = " and m.vouchertype = " & 3 & " "
                    strpname = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and r.branchcode=m.branchcode and r.trndate=m.trndate), "
                ElseIf pPO_DD_All = 2 Then
                    strptype = " and m.vouchertype = " & 2 & " "
                    strpname = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and r.branchcode=m.branchcode and r.trndate=m.trndate), "
                Else
                    strptype = ""
                    strpname = " a.Name "
                End If

                ' Base types 1 and 2 take the three address columns from the branch master of the
                ' account's branch. The trailing comma is needed because this text is spliced into
                ' the select list just before the Deposit column.
                strPO_Dd_sel = "  ( Select b.Address1 from branchmaster b where b.code = a.branchcode ) as ResAddress1," & _
                " " & _
                " ( Select b.Address2 from branchmaster b where b.code = a.branchcode ) ResAddress2," & _
                " " & _
                " ( Select b.Address3 from branchmaster b where b.code = a.branchcode ) ResAddress3, "
            Else
                ' Every other base type takes the addresses from the customer record linked to the
                ' account.
                strPO_Dd_sel = " ( Select c.ResAddress1 from Customer c  where c.code = a.Customernumber ) as ResAddress1," & _
                " " & _
                " ( Select c.ResAddress2 from Customer c  where c.code = a.Customernumber ) as ResAddress2," & _
                " " & _
                " ( Select c.ResAddress3 from Customer c  where c.code = a.Customernumber ) as ResAddress3, "

                strpname = " a.Name "

            End If

            ' The account type range applies only when both bounds are positive. For example, 0
            ' and 5 adds no filter at all.
            If stAcType > 0 And enAcType > 0 Then

                strttAcType = " and m.actype between " & stAcType & " and " & enAcType & " "
                strAcType = " and a.actype between " & stAcType & " and " & enAcType & " "
            End If

            GetRDForCashTrnWithPurposeCode = Nothing

            'Table Selection
            If Stdate = mWorkingDate AndAlso EnDate = mWorkingDate Then
                strTable = "DailyTransactions"
            Else
                strTable = "MonthlyTransactions"
            End If

            sb.Length = 0
            ' Distinct removes repeated rows produced by the joins. Every amount lands in Deposit
            ' with WithDrawn fixed at 0, whatever crdr holds.
            sb.Append(" select  Distinct m.TrnDate , m.acno ,m.crdr,pc.Descr as PurposeCode, ")
            sb.Append(" ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan , ")
            sb.Append(" " & strpname & " as Name, " & strPO_Dd_sel)
            sb.Append(" m.Amount As Deposit , 0 as WithDrawn, td.BankRefNo    ")
            sb.Append(" from trnpurposedetails td, " & strTable & " m, ")
            sb.Append(" TrnPurpose pc ")
            sb.Append(" ,Accounts a ")
            ' Purpose descriptions are joined only for the English language rows, so each purpose
            ' code yields one description.
            sb.Append(" where td.Dailyauto=m.auto and td.trndate=m.trndate and td.TrnBranch=m.branchcode  and td.Purposecode=pc.code and UPPER(pc.LangID)='EN-US'  and m.acno between " & stAcno & " and " & EnAcno)
            ' Skips accounts with status 9, treating a null status as 0. Keeps only authorised
            ' transactions whose status is 0.
            sb.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")

            ' intCredit 1 keeps crdr values below 4, intCredit 2 keeps values above 3, and any
            ' other value keeps both.
            Select Case intCredit
                Case 1
                    sb.Append(" and m.crdr < 4 ")
                Case 2
                    sb.Append(" and m.crdr > 3 ")
                Case Else
                    sb.Append(" ")
            End Select
            sb.Append(" and td.Purposecode between " & FromPurposeCode & " and " & ToPurposeCode)
            sb.Append(" and m.acno = a.acno  and m.actype = a.actype ")
            sb.Append(strBranch & strAcType & strptype)

            ' An empty code or "ALL" skips the currency filter. Otherwise the code is compared in
            ' upper case with single quotes doubled.
            If Not (mCurrencyCode = "" Or mCurrencyCode = "ALL") Then
                sb.Append(" and UPPER(a.currencycode) = '" & mCurrencyCode.ToUpper().Trim.Replace("'", "''") & "'")
            End If
            ' When a monthly range includes the working date, that day's rows are read from
            ' DailyTransactions as well. The whole query is copied with the table name swapped and
            ' joined by UNION, which also drops rows that appear in both halves. Example: a range
            ' of the 1st to the 10th with working date the 10th gives a monthly half and a daily
            ' half.
            If strTable.Trim.ToUpper = "MONTHLYTRANSACTIONS" AndAlso mWorkingDate >= Stdate AndAlso mWorkingDate <= EnDate Then
                sb.Append(" union " & Replace(sb.ToString(), "MonthlyTransactions", "DailyTransactions"))
            End If

            mDs = OpenDataTable(sb.ToString, "", True)
            AddToLog("GetRDForCashTrnWithPurposeCode", sb.ToString())
            ' An empty result sets blndata False and returns Nothing before any layout is loaded.
            If mDs.Rows.Count <= 0 Then
                blndata = False
                GetRDForCashTrnWithPurposeCode = Nothing
                Exit Function
            End If

            ' If layout 10109 cannot be loaded, the unbound report object is returned and blndata
            ' keeps the caller's value.
            If objCallReport.GetReport(10109, RptFileTypeEnum.Crystal, True) Then
                objCallReport.m_Report.Database.Tables(0).SetDataSource(mDs)
                ' Header objects are set inside their own Try. A layout that lacks one of these
                ' named objects still returns a bound report.
                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cash Transaction Report With Purpose Code As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try
            Else
                GetRDForCashTrnWithPurposeCode = objCallReport.m_Report
                Exit Function
            End If
            blndata = True
            GetRDForCashTrnWithPurposeCode = objCallReport.m_Report
            mDs = Nothing
            objCallReport = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDForCashTrnWithPurposeCode", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists third-party product receipts whose date, product code and form number each fall in an
    ''' inclusive range, joined to the product master for the description. It returns layout 9021.
    ''' </summary>
    Function GetTPPRep(ByRef blndata As Boolean, ByVal dblStCode As Double, ByVal dblEnCode As Double, ByVal Stdate As Date, ByVal EnDate As Date, ByVal dblStNum As Double, ByVal dblEnNum As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim mDs As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strSQL As String

        Try
            GetTPPRep = Nothing
            strSQL = " Select Tr.Trndate , Tr.Auto , Tr.Productcode, T.Descriptioin , tr.FormNumber , Tr.AmountReceive , Tr.ApplicantName " & _
                        " From TrnThirdPartyProduct Tr , ThirdPartyProductMaster T " & _
                        " Where Tr.ProductCode = T.Code " & _
                        " And Tr.Trndate between  '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                        " and Tr.Productcode between  " & dblStCode & " and " & dblEnCode & _
                        "  and tr.FormNumber between " & dblStNum & " and " & dblEnNum & " " & _
                        " "
            mDs = OpenDataTable(strSQL, "", True)
            AddToLog("GetTPPRep", strSQL)
            ' No rows sets blndata False and returns Nothing.
            If mDs.Rows.Count <= 0 Then
                blndata = False
                GetTPPRep = Nothing
                Exit Function
            End If
            ' If layout 9021 cannot be loaded, the function returns the Nothing assigned at its
            ' start and leaves blndata unchanged.
            If objCallReport.GetReport(9021, RptFileTypeEnum.Crystal, True) Then
                objCallReport.m_Report.Database.Tables(0).SetDataSource(mDs)
                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TP Product Report As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId

                Catch ex As Exception
                End Try
            Else
                Exit Function
            End If
            blndata = True
            GetTPPRep = objCallReport.m_Report
            mDs = Nothing
            objCallReport = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTPPRep", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the service tax apply log for a RefDate range, joined to account names and tax master
    ''' rows, and returns layout Rep9022. For Finacle bank nature it first rewrites strTmpTable and
    ''' unions its rows in, so that table name must be supplied in that case.
    ''' </summary>
    Function GetServiceTaxDaily(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal Endate As Date, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, _
Optional ByVal strTmpTable As String = "", Optional ByVal iBankNature As Short = 0) As ReportDocument
        Dim ds As New DataTable
        Dim objCallReport As New clsCallReport
        Dim dt As DataTable = Nothing
        Dim strQuery As String

        'Added for FinaclePurpose

        Try

            GetServiceTaxDaily = Nothing
            ' The update replaces each staxpattern that matches a staxpatterns auto with that
            ' row's patterncode. The insert then appends a copy of every row with a null
            ' staxpattern and the amount repeated in the last column.
            If iBankNature = Enums.EnumClass.BankNatureEnum.Finacle Then
                strQuery = " update " & strTmpTable & " set staxpattern = s.patterncode from staxpatterns s where " & strTmpTable & ".staxpattern=s.auto "

                ' The Oracle branch passes True as the second argument; all other databases pass
                ' False. Both pass 180 as the third argument.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(strQuery, True, 180)
                Else
                    ExecuteQuery(strQuery, False, 180)
                End If

                strQuery = " insert into " & strTmpTable & "  select Branchcode ,acno,trndate,null,amount,refno,rate,amount  from " & strTmpTable

                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(strQuery, True, 180)
                Else
                    ExecuteQuery(strQuery, False, 180)
                End If

                ' Temporary rows are padded with constant columns so they line up with a.* from
                ' staxapplylog. The text ends in "union all" so the log query can be appended, and
                ' duplicate rows from both sources are kept.
                strQuery = " select am.Name,t.Auto,t.BranchCode,t.trndate as RefDate,t.RefNo,0 as Moduleid,t.rate,0.00 as exemptionrate,0 as ledgercode, " & _
                 " 0 as subledgercode,0 as detailtaxflag,t.amount,0 as voucherno,0 as ibitno,0 as chargestype,t.charges,0 as patternno, " & _
                 " 0.00 as billamount,0.00 as exemptionamt,0 as placno,0 as terminalid,0 as authoind,0 as supuserid,t.trndate as suprundate, " & _
                 " 0 as opruserid,t.trndate as oprrundate,0 as taxcode,t.acno as  partyacno,0 as status,0 as reftable,0 as plrefno,b.*  from  Accounts am , " & strTmpTable & " t left outer join staxmaster b on t.staxpattern = b.code   where am.acno = t.acno and trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' union all  "
            Else
                ' Other bank natures read only the apply log.
                strQuery = ""
            End If

            ' The left join needs both ledgercode = glacno and ChargesType = code. Log rows
            ' without such a master row still appear, with null master columns. The ORDER BY
            ' applies to the whole union.
            strQuery = strQuery & "Select " & _
                       " am.name, a.*, b.*  From Accounts am, staxapplylog a left outer join staxmaster b on a.ledgercode = b.glacno AND A.ChargesType=B.Code " & _
                       "where am.acno = partyacno and " & _
                       "RefDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' order by auto "

            ds = OpenDataTable(strQuery, "", True)

            AddToLog("GetServiceTaxDaily", strQuery)
            ' No rows returns Nothing, and blndata keeps whatever value the caller passed in.
            If ds.Rows.Count <= 0 Then
                GetServiceTaxDaily = Nothing
                Exit Function
            End If
            If objCallReport.GetReport(CallingProjectCode.Rep9022, RptFileTypeEnum.Crystal, True) Then
                objCallReport.m_Report.Database.Tables(0).SetDataSource(ds)
                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Service Tax Daily Collection Register For The Date " & WorkingDate.ToString("dd/MM/yyyy")
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId

                Catch ex As Exception
                End Try
            Else
                ' If the layout cannot be loaded, the function returns Nothing and blndata is left
                ' unchanged.
                Exit Function
            End If

            blndata = True
            GetServiceTaxDaily = objCallReport.m_Report
            ds = Nothing
            objCallReport = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServiceTaxDaily", g_modName, True)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' These four properties read and write the shared globals directly, so a value set through one
    ''' instance is what every reader of the global sees.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            gBranchName = gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property

    Public Property gBranchCity() As String
        Get
            gBranchCity = gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property

    Public Property gBankName() As String
        Get
            gBankName = gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property

    Public Property gBranchState() As String
        Get
            gBranchState = gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property

End Class
