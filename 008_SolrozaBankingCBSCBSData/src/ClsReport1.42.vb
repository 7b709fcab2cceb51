' Produces Crystal Reports documents for a deposit interest register and a loan interest rebate
' register, and also reads a bank parameter flag and builds a language-aware lookup subquery.
' getInterestRegister turns account, deposit and date ranges into SQL. It takes one of two paths
' by database type: an Oracle inline aggregate, or a SQL Server temp table filled first. It runs
' the query through OpenDataTable, then loads report 10104 through clsCallReport and fills its
' header text objects. getLoanRebateReg skips the query step and binds a DataTable the caller has
' already filled. AddToLog records the query only when MQuery is "Query", and failures are
' rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Transactions
Imports System.Web
Imports System.IO
Imports System.Configuration
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums


Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Appends a separator line, the current time, the given label and the SQL text to
    ''' ClsReport1.log, in the folder mapped from the "QueryType" app setting. It needs
    ''' HttpContext.Current, so it only works while a web request is being served.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        If MQuery = "Query" Then
            Dim f As Short
            ' FreeFile returns an unused file number, which the FileOpen, PrintLine and FileClose
            ' calls below require.
            f = VB.FreeFile()
            Dim filePath As String
            filePath = System.Web.HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
            ' The folder is created on first use so that opening the file in append mode does not
            ' fail on a missing directory.
            If Directory.Exists(filePath) = False Then
                Directory.CreateDirectory(filePath)
            End If
            Try
                FileOpen(f, filePath & "\ClsReport1.log", OpenMode.Append)
                PrintLine(f, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
                FileClose(f)
            Catch ex As Exception
                FileClose(f)
            End Try
        End If
    End Sub


#Region "[Reports]"
    ''' <summary>
    ''' blnData becomes True only when rows are found and the layout loads; every other exit returns
    ''' Nothing. With the default interest bounds of 0 and 0, the final filter keeps only deposits
    ''' whose summed InterestAmount is exactly 0.
    ''' </summary>
    Public Function getInterestRegister(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartDepNo As Integer, ByVal mEndDepNo As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalID As Integer, Optional ByVal mStartIntAmt As Decimal = 0, Optional ByVal mEndIntAmt As Decimal = 0, Optional ByVal mStartTrnDt As Date = Nothing, Optional ByVal mEndTrnDt As Date = Nothing, Optional ByVal mStartPayDt As Date = Nothing, Optional ByVal mEndPayDt As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQLStr As String = ""
        Dim cmd As New clsCallReport()
        Dim dt As New DataTable
        Dim whrCls1 As String
        Dim ObjSqlserver As New clsSqlServer()
        Try

            ' An inverted account or deposit range returns Nothing without setting blnData, so the
            ' caller's value is left as it was.
            If mStartAcNo > mEndAcNo Then
                Exit Function
            End If
            If mStartDepNo > mEndDepNo Then
                Exit Function
            End If

            ' The UI culture name, for example "en-US", is later passed to GetSubQueryForLang to
            ' choose the language of the income tax descriptions.
            Dim mLangCode As String = ""
            With System.Threading.Thread.CurrentThread.CurrentUICulture
                mLangCode = .TextInfo.CultureName
            End With

            ' For example, accounts 100 to 200 and deposits 1 to 5 give " d.Acno between 100 and
            ' 200 and d.DepositNumber between 1 and 5".
            whrCls1 = " d.Acno between " & mStartAcNo & " and " & mEndAcNo
            whrCls1 = whrCls1 & " and d.DepositNumber between " & mStartDepNo & " and " & mEndDepNo

            ' An unset Date equals Nothing (DateTime.MinValue), so the deposit date filter is
            ' added only when both pay dates were supplied.
            If (Not mStartPayDt = Nothing) And (Not mEndPayDt = Nothing) Then
                whrCls1 = whrCls1 & " and d.DepositDate between '" & GetDateStringForSQL(mStartPayDt, False) & "' and '" & GetDateStringForSQL(mEndPayDt, False) & "'"
            End If

            ' On Oracle, interest is summed in a left-joined derived table, and nvl turns a
            ' missing sum into 0. The text ends with "where d.acno = a.acno and " so that the
            ' branch filter and whrCls1 can be appended after it.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mSQLStr = "Select * from (Select d.Acno, d.DepositNumber, a.Name, DepositAmount, DepositDate, nvl(t.amount,0) as InterestAmount " _
                                       & " , ProvisionDate, nvl(d.TDS,0) as TDS, CummulativeTax," _
                                       & " case when d.status=9 then 'Closed' else ''  end  remarks,d.fiscalamount,d.itcode,c.pan " _
                                       & " from depositmaster d left outer join (Select Acno, DepositNumber , nvl(sum(Amount),0) as Amount From MonthlyTrnView where " _
                                       & " crdr = 3 and type in (21,26) and trndate between '" & GetDateStringForSQL(mStartTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "'" _
                                       & " And Acno Between " & mStartAcNo & " And " & mEndAcNo _
                                       & " and DepositNumber between " & mStartDepNo & " And " & mEndDepNo _
                                       & " Group By Acno, DepositNumber) t on t.acno = d.acno and t.depositnumber = d.depositNumber" _
                                       & " , Accounts a inner join customer c on a.customernumber = c.code where d.acno = a.acno and "
            Else
                ' The temp table name is made distinct per call from the time (hhmmss) plus a
                ' random 0–999, for example "#tmpDepTrn103015" followed by 427.
                Dim tmpTable As String = "#tmpDepTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                mSQLStr = "Select Acno,Depositnumber,isnull(sum(Amount),0) as Amount into " & tmpTable & " From MonthlyTrnView m where m.Acno between  " & mStartAcNo & " and " & mEndAcNo & "  and crdr = 3 and type in (21,26) and trndate between '" & GetDateStringForSQL(mStartTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "' group by Acno,Depositnumber"
                ' The temp table must be filled, with a 180 second timeout, before the select
                ' below reads from it.
                ExecuteQuery(mSQLStr, False, 180)

                ' A correlated subquery sums each deposit's rows from the temp table, giving 0
                ' through isnull when none exist. The income tax code falls back to the customer's
                ' code, and its description comes from the language subquery.
                mSQLStr = "Select * from (Select d.Acno, DepositNumber, a.Name, DepositAmount, DepositDate, InterestAmount = (select isnull(sum(Amount),0) from " & tmpTable & " m where m.Acno = d.acno and m.depositnumber = d.depositnumber )  , ProvisionDate, isnull(d.TDS,0) as TDS, CummulativeTax, remarks = case when d.status=9 then 'Closed' else ''  end,d.fiscalamount,isnull(d.itcode,c.itcode) itcode,c.pan,incometax.descr itcodedescr from depositmaster d inner join Accounts a on d.acno = a.acno inner join customer c on a.customernumber = c.code left outer join " & GetSubQueryForLang("incometax", mLangCode) & " on  isnull(d.itcode,c.itcode) = incometax.code where "
            End If


            ' The head office branch sees every branch, while any other branch is limited to its
            ' own deposits. The trailing "and" joins this filter to whrCls1.
            If mBranchCode <> HOBRANCHCODE Then
                mSQLStr = mSQLStr & " d.branchcode = " & mBranchCode & " and "
            End If


            ' Wrapping the query as "Select * from (...) x" lets the filter use the computed
            ' InterestAmount alias, which the inner where clause cannot reference.
            mSQLStr = mSQLStr & whrCls1 & ") x where x.InterestAmount between " & mStartIntAmt & " and " & mEndIntAmt

            AddToLog("getTDSRegister", mSQLStr)

            dt = OpenDataTable(mSQLStr, "", True)
            ' An empty result sets blnData False and returns Nothing before any layout is loaded.
            If dt.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' GetReport loads layout 10104 into cmd.m_Report. If it returns False, Nothing is
            ' returned and blnData stays unchanged.
            If cmd.GetReport(10104, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' Text objects are looked up by name in the first section of area 1. A failure
                ' here is swallowed, so the report is still returned with its data bound.
                Try
                    With cmd.m_Report
                        .Database.Tables(0).SetDataSource(dt)
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & UserID & "/" & TerminalID
                        With CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                            .Text = "Interest Register From " & mStartPayDt.ToString("dd/MM/yyyy") & " To " & mEndPayDt.ToString("dd/MM/yyyy") & " For Transaction Date From " & mStartTrnDt.ToString("dd/MM/yyyy") & " To " & mEndTrnDt.ToString("dd/MM/yyyy") & "From Account No " & mStartAcNo & " To " & mEndAcNo & " From Deposit No " & mStartDepNo & " To " & mEndDepNo & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                        End With
                    End With
                Catch ex As Exception

                End Try
                blnData = True
                getInterestRegister = cmd.m_Report
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInterestRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Binds caller-supplied rows to the layout. Report 10110 uses the CrystalReport_204 file type,
    ''' sets the mRebatePer formula and gets a plain title; any other number uses the standard type
    ''' and a "Monthly" title.
    ''' </summary>
    Public Function getLoanRebateReg(ByVal dtLoanRebate As DataTable, ByVal UserId As String, ByVal TerminalID As Integer, ByVal mStDate As Object, ByVal mToDt As Object, ByVal mWorkingDate As Object, ByVal mStartAcNo As Double, ByVal mEndAcno As Double, ByVal mRebateRate As Decimal, ByVal ReportNo As Int64) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim cmd As New clsCallReport
        Dim tmp As Int32 = 0
        Try
            If ReportNo = 10110 Then
                tmp = EnumClass.RptFileTypeEnum.CrystalReport_204
            Else
                tmp = EnumClass.RptFileTypeEnum.CrystalReport
            End If
            If cmd.GetReport(CInt(ReportNo), tmp, True) Then
                ' The CDate conversions of the Object dates run inside this Try, so a value that
                ' is not a date only leaves the title unset and the report is still returned.
                Try
                    With cmd.m_Report
                        .Database.Tables(0).SetDataSource(dtLoanRebate)
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("UserName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & UserId & "/" & TerminalID
                        If ReportNo = 10110 Then
                            ' With Option Strict Off, the Decimal rate is converted implicitly to
                            ' the formula's text.
                            .DataDefinition.FormulaFields("mRebatePer").Text = mRebateRate
                            With CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject)
                                .Text = "Loan Interest  Rebate Calculations From " & CDate(mStDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDt).ToString("dd/MM/yyyy") & " For Transaction Date From " & CDate(mStDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDt).ToString("dd/MM/yyyy") & "From Account No " & mStartAcNo.ToString() & " To " & mEndAcno.ToString & " as on " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                            End With
                        Else
                            With CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject)
                                .Text = "Monthly Loan Interest  Rebate Calculations From " & CDate(mStDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDt).ToString("dd/MM/yyyy") & " For Transaction Date From " & CDate(mStDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDt).ToString("dd/MM/yyyy") & "From Account No " & mStartAcNo.ToString() & " To " & mEndAcno.ToString & " as on " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                            End With
                        End If
                    End With
                Catch ex As Exception

                End Try
                getLoanRebateReg = cmd.m_Report
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLoanRebateReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns VaultMaintenanceReqd from the first BankParameters row, or 0 when the table has no
    ''' rows. A DBNull value makes CType throw, and that error is rethrown wrapped.
    ''' </summary>
    Public Function GetBankPara() As Integer
        Dim dt As New DataTable
        Dim mSQL As String
        Dim VaultMaintenanceReqd As Integer
        Try
            mSQL = "select VaultMaintenanceReqd from BankParameters"
            dt = OpenDataTable(mSQL, "accounts", True)
            If dt.Rows.Count <> 0 Then
                VaultMaintenanceReqd = CType(dt.Rows(0)("VaultMaintenanceReqd"), Integer)
            Else
                VaultMaintenanceReqd = 0
            End If
        Catch ex As Exception
            dt = Nothing
            Throw LANVOVEXError(ex, "GetOnlyAcName", g_modName, True)
        End Try
        Return VaultMaintenanceReqd
    End Function

    ''' <summary>
    ''' Builds an aliased derived table of Code and Descr, where Descr comes from the row in the
    ''' requested language and falls back to the EN-US row. Only codes that have an EN-US row
    ''' appear. For example, ("incometax", "hi-IN") yields "...UPPER(b.LangID)='HI-IN' WHERE
    ''' UPPER(a.LangID)='EN-US') incometax".
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) = True Then Return ""
        TableName = TableName.Trim
        ' A null or blank language code is treated as "EN-US", which makes the join match the base
        ' row itself.
        If String.IsNullOrEmpty(LangCode) = True Then LangCode = "EN-US"
        If LangCode.Trim = "" Then LangCode = "EN-US"
        LangCode = LangCode.Trim
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper & "' WHERE UPPER(a.LangID)='EN-US') " & TableName
    End Function
#End Region
End Class
