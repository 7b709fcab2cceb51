' Builds three Crystal Reports exception reports: accounts that moved between operative and
' in-operative status, returned inward or outward clearing cheques, and deleted transactions. Each
' function follows the same path. It picks the transaction table for the requested date, loads the
' report template through clsCallReport.GetReport, fills a DataTable from a stored procedure or an
' ad hoc query chosen by DBType, binds it to the report's first table, then writes header text
' objects. The ByRef blndata flag is both the result indicator and the cleanup switch: when it is
' False at exit, Finally closes and disposes the report, and when it is True the caller receives
' the open ReportDocument. Errors are wrapped by LANVOVEXError and rethrown.
#Region "Imports"

Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Globalization
Imports System.Threading
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.DBInterface
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Reports"


#Region "In-Operative  Account"

    '***************************************************************
    ' Purpose       :   Generates Inoperative Account Report Object
    '
    ' Inputs        :   blndata                     Boolean         Output variable
    '                   mvrReportFor                Date            date of transactions (to be selected)
    '                   mWorkingDate                Date            Processing date
    '                   mBranchCode                 Integer         Branchcode
    '                   mToBrCode                   Integer         Branchcode
    '                   mReportOption               Integer         18 = Operative to Inoperative; else Inoperative to Operative
    '                   mShowSecondDate             Boolean         Set true to show system date also
    '                   Userid                      String          User Id of current user
    '                   Terminalid                  Integer         Terminal Id of current workstation


    ' Outputs       :   Returns Report object ReportDocument

    ' Dependencies  :   CallReport to initialize the report
    '
    ' Notes         :   None
    '
    ' Created       :   19-May-2010
    '****************************************************************
    Private Function GetInOperativeAccount(ByRef blndata As Boolean, ByVal mvrReportFor As Date,
                                         ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                                         ByVal userid As String, ByVal terminalid As Integer,
                                         Optional ByVal mShowSeconddate As Boolean = False,
                                         Optional ByVal mReportOption As Integer = 18,
                                         Optional ByVal mToBrCode As Integer = 0) As ReportDocument
        ' Numeric copy of mShowSeconddate, because the procedures take a number rather than a
        ' Boolean. It is assigned only in the option-18 branch, so the other SQL Server call
        ' passes its default of 0.
        Dim mShowSecondDateNew As Short

        Const mFunctionName As String = "GetInOperativeAccount"
        ' Holds the loaded template in m_Report and the mByteReportType value read by GetReport;
        ' both are used after that call succeeds.
        Dim m_RES As New clsCallReport
        Dim mOraCmd As OracleCommand

        Dim daTable As New DataTable
        Dim mTablename As String

        Dim mStrDateRangeLable As String = ""
        Dim sqlParameters() As SqlParameter

        mOraCmd = Nothing

        Try
            ' Sets the default result so that every early Exit Function returns Nothing unless the
            ' success path later overwrites it.
            GetInOperativeAccount = Nothing
            mTablename = "dailytransactions"
            ' When the report date equals the working date, rows come from dailytransactions; any
            ' other date maps to a month table through GetTrnMonthTableName. Only the Oracle call
            ' for the In-Operative to Operative option reads this name.
            If mvrReportFor <> mWorkingDate Then mTablename = GetTrnMonthTableName(mvrReportFor, True)

            ' GetReport must run before mByteReportType is read, since it sets that value along
            ' with m_Report; a False result skips straight to the Else branch.
            If m_RES.GetReport(EnumClass.ReportScreen.Inoperative_Account, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' The label shows the working date in the regional format chosen by
                ' GetRegionDateString. It is built only when the second date is requested and
                ' mByteReportType is not 2, and it is appended to the title later.
                If mShowSeconddate = True And Not m_RES.mByteReportType = 2 Then
                    mStrDateRangeLable = "( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " )"
                End If

                ' Option 18 reads Operative to In-Operative changes through
                ' LANVOVEX_REPEXCPOPRTOINOPR; every other value uses LANVOVEX_REPEXCPACINOPRTOOPR.
                If mReportOption = 18 Then
                    If mShowSeconddate = True Then
                        mShowSecondDateNew = 1
                    Else
                        mShowSecondDateNew = 0
                    End If

                    ' The Oracle procedure returns its rows through the output ref cursor io_cv1.
                    ' OpenDataTableWithSP_Oracle reads that cursor, so the parameter names and
                    ' order must match the procedure signature.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        mOraCmd = New OracleCommand
                        mOraCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        mOraCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        mOraCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = mShowSecondDateNew
                        mOraCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = m_RES.mByteReportType
                        mOraCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        mOraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        daTable = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPOPRTOINOPR", mOraCmd, 0)
                    Else
                        ' Six slots, indices 0 to 5. The last slot holds the procedure's return
                        ' value rather than an input, and the names must match the SQL Server
                        ' procedure's declared parameters.
                        ReDim sqlParameters(5)
                        sqlParameters(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        sqlParameters(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        sqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, mShowSecondDateNew, ParameterDirection.Input)
                        sqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, m_RES.mByteReportType, ParameterDirection.Input)
                        sqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        sqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        daTable = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPOPRTOINOPR", sqlParameters, False, 0, True)
                    End If
                Else
                    ' The Oracle version of this procedure takes the resolved table name instead
                    ' of the date and flags, so the caller-side table choice decides which month
                    ' is read.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        mOraCmd = New OracleCommand
                        mOraCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        mOraCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTablename
                        mOraCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        mOraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        daTable = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPACINOPRTOOPR", mOraCmd, 0)
                    Else
                        ' The SQL Server call sends the same five inputs as the option-18 branch,
                        ' including the date rather than a table name. Here mShowSecondDateNew is
                        ' still 0.
                        ReDim sqlParameters(5)
                        sqlParameters(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        sqlParameters(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        sqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, mShowSecondDateNew, ParameterDirection.Input)
                        sqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, m_RES.mByteReportType, ParameterDirection.Input)
                        sqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        sqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        daTable = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPACINOPRTOOPR", sqlParameters, False, 0, True)
                    End If
                End If

                ' An empty result returns Nothing instead of a blank report, so callers must test
                ' blndata before using the return value.
                If daTable.Rows.Count <= 0 Then
                    blndata = False
                    GetInOperativeAccount = Nothing
                    Exit Function
                End If
                'Now set the parameters for the report and view the data
                m_RES.m_Report.Database.Tables(0).SetDataSource(daTable)

                ' This inner Try swallows any error from a missing text object, section or formula
                ' field, so the report is still returned. Assignments after the one that failed
                ' are skipped.
                Try
                    CType(m_RES.m_Report.ReportDefinition.ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Uses the machine clock, not the banking working date. This makes the printed
                    ' time stamp differ from the business date in the title.
                    CType(m_RES.m_Report.ReportDefinition.ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(m_RES.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid

                    ' The title always shows mWorkingDate, while the rows were selected by
                    ' mvrReportFor. When a past date is reported, the two dates differ.
                    If mReportOption = 18 Then
                        CType(m_RES.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text =
                         "Operative To In-Operative Accounts On " & mWorkingDate.ToString("dd-MM-yyyy") & mStrDateRangeLable
                    Else
                        CType(m_RES.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text =
                         "In-Operative To Operative Accounts On " & mWorkingDate.ToString("dd-MM-yyyy") & mStrDateRangeLable
                    End If

                    ' The detail section is shown only when the second date is requested. When
                    ' mByteReportType is 2, the template's own suppression setting is left
                    ' untouched.
                    If mShowSeconddate = True Then
                        If Not m_RES.mByteReportType = 2 Then m_RES.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    Else
                        If Not m_RES.mByteReportType = 2 Then m_RES.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    End If
                    ' Formula fields are addressed by position. Index 6 receives the report date
                    ' as a quoted SQL date string, so reordering the formula fields in the
                    ' template would send the date to a different field.
                    m_RES.m_Report.DataDefinition.FormulaFields(6).Text = """" & GetDateStringForSQL(mvrReportFor, False) & """"
                Catch ex As Exception
                End Try

            Else
                blndata = False
                GetInOperativeAccount = Nothing
                Exit Function
            End If
            ' Success leaves blndata True, so Finally does not dispose the report and ownership
            ' passes to the caller with the returned object.
            blndata = True
            GetInOperativeAccount = m_RES.m_Report
            Exit Function
        Catch ex As Exception
            blndata = False
            ' blndata is cleared before rethrowing so that Finally releases the half-built report.
            Throw LANVOVEXError(ex, mFunctionName, g_modName, True)
        Finally
            ' Cleanup runs only when blndata is False at exit. That covers the empty-result path,
            ' because Finally still runs after Exit Function, so the report opened by GetReport is
            ' closed and disposed. When blndata is True, the caller owns the returned report and
            ' must dispose it. An exception sets blndata to False, so the report is released then
            ' too, whatever value the caller passed in.
            If blndata = False AndAlso Not m_RES.m_Report Is Nothing Then
                ' Close is isolated in its own Try so that a failing Close still lets Dispose run
                ' and the references are cleared.
                Try
                    m_RES.m_Report.Close()
                Catch ex As Exception
                End Try  'close the report explicitly
                m_RES.m_Report.Dispose() 'release the report resurces
                m_RES.m_Report = Nothing
                m_RES = Nothing
            End If
        End Try
    End Function

#End Region
#Region "GetInWardReturn"

    '***************************************************************
    ' Purpose       :   Generates Inward / Outward Cheque Return Report Object
    '
    ' Inputs        :   blndata                     Boolean         Output variable

    '                   mWorkingDate                Date            Processing date
    '                   mBranchCode                 Integer         Branchcode
    '                   mCityCode                   Integer         citycode
    '                   mvrReportFor                Date            date of transactions (to be selected)
    '                   mintExceptionRep            Integer         report choice 11 - Inward return; else Outward return
    '                   mToBrCode                   Integer         Branchcode
    '                   Userid                      String          User Id of current user
    '                   Terminalid                  Integer         Terminal Id of current workstation


    ' Outputs       :   Returns Report object ReportDocument

    ' Dependencies  :   CallReport to initialize the report
    '
    ' Notes       :   None
    '
    ' Created       :   5/07/2010
    '****************************************************************
    Private Function GetInWardReturn(ByRef blndata As Boolean, ByVal mintExceptionRep As Short,
                                            ByVal mvrReportFor As Object, ByVal mWorkingDate As Object,
                                            ByVal mCityCode As Integer,
                                            ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mToBrCode As Integer = 0) As ReportDocument

        ' Both choices produce the same column set, including five return-reason columns, so a
        ' single template lays out inward and outward returns.
        Const mFunctionName As String = "GetInWardReturn"
        Dim m_RES As New clsCallReport
        Dim daTable As New DataTable
        Dim objSql As clsSqlServer = New clsSqlServer
        Dim sSql As String

        Dim mTablename As String
        Dim strLang As String
        Dim curUICulture As CultureInfo

        Try
            mTablename = "dailytransactions"

            ' mvrReportFor arrives as Object and is converted with CDate. The comparison against
            ' mWorkingDate, also an Object, decides between the daily table and the month table,
            ' as in the in-operative report.
            If CDate(mvrReportFor) <> mWorkingDate Then mTablename = GetTrnMonthTableName(CDate(mvrReportFor), True)
            strLang = ""
            ' The current UI culture name, upper-cased, selects localized return-reason text. The
            ' query falls back to the EN-US text when no row exists for that language.
            curUICulture = Thread.CurrentThread.CurrentUICulture
            strLang = curUICulture.TextInfo.CultureName

            If m_RES.GetReport(EnumClass.ReportScreen.InwardChaqReturn, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' A value of 11 reports inward returns from inwardreturn joined to the transaction
                ' table; any other value reports outward returns from outwardreturn only.
                If mintExceptionRep = 11 Then
                    ' Rows are joined on account number and on dailyauto matching the
                    ' transaction's auto number. Each of the five reason codes is resolved
                    ' separately through the GetIsNullForSQL wrapper to localized text. Bank and
                    ' clearing-branch names are looked up within mCityCode. Only authorised
                    ' transactions whose status is 1 on the report date qualify.
                    sSql = " select t.branchcode,t.auto,t.vouchernumber, t.acno as tacno,ac.name,t.amount,tc.returncharges as returncharges, " &
                          " t.chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " &
                          " (select z.name from clearingbanks z where z.code = tc.bankcode " &
                          " and citycode =" & mCityCode & " ) as bank,  " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason1 = code and UPPER(Langid) = '" & strLang.ToUpper & "' ),(select reasonhead from returnreason where tc.reason1 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc,  " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason2 = code and UPPER(Langid) = '" & strLang.ToUpper & "' ),(select reasonhead from returnreason where tc.reason2 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc2,  " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason3 = code and UPPER(Langid) = '" & strLang.ToUpper & "' ),(select reasonhead from returnreason where tc.reason3 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc3,  " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason4 = code and UPPER(Langid) = '" & strLang.ToUpper & "' ),(select reasonhead from returnreason where tc.reason4 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc4,  " & GetIsNullForSQL() & "((select reasonhead from returnreason where tc.reason5 = code and UPPER(Langid) = '" & strLang.ToUpper & "' ),(select reasonhead from returnreason where tc.reason5 = code and UPPER(Langid) = 'EN-US' )) as rerurndisc5, " &
                          " tc.clgbranchcode, " &
                          " (select z.name from clearingbranches z " &
                          " where z.code = tc.clgbranchcode and z.bankcode = tc.bankcode " &
                          " and z.citycode =" & mCityCode & ")as clrbname,at.ALphaCode,t.CurrencyCode ," &
                          "am.ClearBalance,tc.reason1 as ReasonCode,tc.BankCode,am.PendingClg," &
                          "c.ResPhone1 " &
                          " from " & mTablename & " t,accounts ac,inwardreturn tc,Accounttype at, " &
                          " users op,users sp ,Customer c ,AccountMaster am " &
                          " Where t.acno = ac.acno " &
                          " and t.acno = am.acno and am.acno = ac.acno and c.code = ac.CustomerNumber " &
                          " and at.code = ac.Actype  " &
                          " and t.acno = tc.acno And t.Auto = tc.dailyauto " &
                          " and UPPER(ac.CurrencyCode) = UPPER(at.CurrencyCode) And ((t.actype=at.code and t.actype>2)" &
                          " or (t.actype=at.code and t.actype<=2 and UPPER(t.currencycode)=UPPER(at.currencycode))) " &
                          "  and t.branchcode = tc.branchcode and t.trndate= tc.trndate " &
                          " and t.operator=op.code and t.supervisor=sp.code  and t.authorised = 1 and " & GetIsNullForSQL() & "(t.status,0) = 1 and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "'  "

                    ' The head-office branch sees every branch. Other branches are limited to an
                    ' inclusive BETWEEN range with mBranchCode as the lower bound, so 3 and 7
                    ' select branches 3 through 7.
                    If mBranchCode <> HOBRANCHCODE Then
                        sSql = sSql & " and t.branchcode between  " & mBranchCode & " and  " & mToBrCode & ""
                    End If

                    ' The type filter and the branch-then-auto ordering are appended last, after
                    ' the optional branch range, so the ORDER BY stays at the end of the
                    ' statement.
                    sSql = sSql & " and t.type = 2 order by t.branchcode,t.auto"

                    Try
                        ' The title is set on the template before the query runs. A missing
                        ' txtRepTitle object is ignored.
                        CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inward clearing cheques return Taken As On date " & CDate(mvrReportFor).ToString("dd/MMM/yyyy")
                    Catch ex As Exception
                    End Try

                Else
                    ' The outward query has separate Oracle and SQL Server texts. They differ in
                    ' how a single bank or branch name is taken (rownum < 2 against top 1) and in
                    ' that Oracle upper-cases both currency codes before comparing them.
                    If DBType = DataBaseTypeEnum.ORACLE Then

                        ' Only the first reason code is resolved, through a left join so that rows
                        ' without a reason are kept. Reason columns 2 to 5 are returned as empty
                        ' strings to keep the column set shared with the inward query. Rows
                        ' qualify when their status is 0 or null.
                        sSql = "select t.branchcode,t.status,t.auto,t.vouchernumber,t.acno as tacno,ac.name,t.amount,t.returncharges as returncharges," &
                       " t.chequeno as chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " &
                       " (select z.name  from clearingbanks z, branchmaster y where z.citycode =y.citycode " &
                       " and z.code = t.bankcode and y.code = t.branchcode and rownum < 2)as bank, " &
                       " r.reasonhead as rerurndisc,'' as rerurndisc2,'' as rerurndisc3, " &
                       " '' as rerurndisc4,'' as rerurndisc5,t.clgbranchcode, " &
                       " (select z.name from clearingbranches z, branchmaster y where z.code = t.clgbranchcode and z.bankcode = t.bankcode" &
                       " and z.citycode = y.citycode and y.code = t.branchcode and rownum < 2) as clrbname,at.AlphaCode,at.CurrencyCode,t.ChequeDate,t.TrnDate " &
                       " from outwardreturn t LEFT OUTER JOIN returnreason r ON t.reason1=r.code,accounts ac,Accounttype at, " &
                       " users op,users sp where t.acno = ac.acno and UPPER(ac.CurrencyCode) = UPPER(at.CurrencyCode) and at.code = ac.actype and t.operator=op.code and t.supervisor=sp.code " &
                       " and (t.status = 0 or t.status is null)  and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "' "


                    Else

                        sSql = "select t.branchcode,t.status,t.auto,t.vouchernumber,t.acno as tacno,ac.name,t.amount,t.returncharges as returncharges," &
                        " t.chequeno as chequenumber,t.particulars,op.alphacode as opr ,sp.alphacode as spr, " &
                        " (select top 1 z.name  from clearingbanks z, branchmaster y where z.citycode =y.citycode " &
                        " and z.code = t.bankcode and y.code = t.branchcode)as bank, " &
                        " r.reasonhead as rerurndisc,'' as rerurndisc2,'' as rerurndisc3, " &
                        " '' as rerurndisc4,'' as rerurndisc5,t.clgbranchcode, " &
                        " (select top 1 z.name from clearingbranches z, branchmaster y where z.code = t.clgbranchcode and z.bankcode = t.bankcode" &
                        " and z.citycode = y.citycode and y.code = t.branchcode)as clrbname,at.AlphaCode,at.CurrencyCode,t.ChequeDate,t.TrnDate " &
                        " from outwardreturn t LEFT OUTER JOIN returnreason r ON t.reason1=r.code,accounts ac,Accounttype at, " &
                        " users op,users sp where t.acno = ac.acno and ac.CurrencyCode = at.CurrencyCode  and at.code = ac.actype and t.operator=op.code and t.supervisor=sp.code " &
                        " and (t.status = 0 or t.status is null)  and t.trndate = '" & GetDateStringForSQL(CDate(mvrReportFor), False) & "' "

                    End If
                    ' This is the same inclusive branch-range rule as in the inward branch: head
                    ' office sees all branches, and other branches need mToBrCode at or above
                    ' mBranchCode.
                    If mBranchCode <> HOBRANCHCODE Then
                        sSql = sSql & " and t.branchcode between  " & mBranchCode & " and  " & mToBrCode
                    End If

                    ' Outward rows are ordered by account within branch, unlike inward rows, which
                    ' are ordered by auto number only.
                    sSql = sSql & " order by t.branchcode, t.acno, t.auto"
                    Try
                        CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Outward clearing cheques return Taken As On date " & CDate(mvrReportFor).ToString("dd/MMM/yyyy")
                    Catch ex As Exception
                    End Try
                End If

                ' The full SQL text is logged before execution, so the exact statement for the
                ' chosen direction and branch range can be traced.
                AddToLog(mFunctionName, sSql)
                ' One OpenDataTable call serves both directions, because sSql was fully built by
                ' whichever branch ran.
                daTable = OpenDataTable(sSql, "", True)


                ' As in the other reports, no rows means no report: blndata is False and Finally
                ' disposes the loaded template.
                If daTable.Rows.Count <= 0 Then
                    blndata = False
                    GetInWardReturn = Nothing
                    Exit Function
                End If

                'Now set the parameters for the report and view the data
                m_RES.m_Report.Database.Tables(0).SetDataSource(daTable)
                ' The header objects live in section 0 of Area1. A template that lacks any of them
                ' still returns the report, because the error is swallowed.
                Try


                    CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid

                Catch ex As Exception

                End Try
                ' Only this path hands the report to the caller, and the True flag stops Finally
                ' from disposing it.
                blndata = True
                GetInWardReturn = m_RES.m_Report

            Else
                ' The template did not load, so no query was run and Nothing is returned.
                GetInWardReturn = Nothing
            End If
            Exit Function

        Catch ex As Exception
            blndata = False
            Throw LANVOVEXError(ex, mFunctionName, g_modName, True)

        Finally
            ' This cleanup clears m_Report but keeps the m_RES reference. The report object is
            ' released either way before the function exits.
            If blndata = False AndAlso Not m_RES.m_Report Is Nothing Then

                Try
                    m_RES.m_Report.Close()
                Catch ex As Exception
                End Try  'close the report explicitly

                m_RES.m_Report.Dispose() 'release the report resurces
                m_RES.m_Report = Nothing

            End If
        End Try
    End Function

#End Region

#Region "GetTrnDeletion"


    '***************************************************************
    ' Purpose       :   Generates Deleted Transactions Report Object
    '
    ' Inputs        :   blndata                     Boolean         Output variable
    '                   mvrReportFor                Date            date of transactions (to be selected)
    '                   mWorkingDate                Date            Processing date
    '                   mBranchCode                 Integer         Branchcode
    '                   mShowSeconddate             Boolean         Set true to show system date also
    '                   Userid                      String          User Id of current user
    '                   Terminalid                  Integer         Terminal Id of current workstation


    ' Outputs       :   Returns Report object ReportDocument

    ' Dependencies  :   CallReport to initialize the report
    '
    ' Notes       :   None
    '
    ' Created       :   5/07/2010
    '****************************************************************
    Private Function GetTrnDeletion(ByRef blndata As Boolean, ByVal mintExceptionRep As Short,
                                       ByVal mvrReportFor As Date, ByVal mWorkingDate As Object,
                                       ByVal mBranchCode As Integer,
                                       ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mToBrCode As Integer = 0) As ReportDocument

        ' Deleted transactions come from stored procedures that take the resolved table name as a
        ' parameter. Both database paths also receive the show-second-date flag and the report
        ' type.
        Const mFunctionName As String = "GetTrnDeletion"

        Dim m_RES As New clsCallReport
        Dim mOraCmd As OracleCommand
        Dim sqlParameters() As SqlParameter
        Dim daTable As New DataTable

        Dim mTableName As String
        Dim m_DA As New clsSqlServer
        Dim sDatestring As String = ""
        mOraCmd = Nothing

        Try
            mTableName = "dailytransactions"
            ' The month table name is built inline: "trn", then the month name from GetMonthName,
            ' then the year digits appended directly. A report date equal to the working date
            ' reads dailytransactions.
            If mvrReportFor <> mWorkingDate Then
                mTableName = "trn" & GetMonthName(mvrReportFor.Month, True) & mvrReportFor.Year
            End If
            ' Here the GetReport result only decides whether the second-date label is built.
            ' Unlike the in-operative report, the label uses the report date rather than the
            ' working date.
            If m_RES.GetReport(EnumClass.ReportScreen.TransactionDeletion, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                If mShowSecondDate And Not m_RES.mByteReportType = 2 Then
                    sDatestring = " ( " & GetRegionDateString(mvrReportFor, True, 1, "", True) & " ) "
                End If
            End If

            ' Oracle receives the table name and a 1/0 flag converted by IIf, and returns rows
            ' through the io_cv1 output cursor.
            If DBType = DataBaseTypeEnum.ORACLE Then
                mOraCmd = New OracleCommand
                mOraCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                mOraCmd.Parameters.Add("P_TrnDate", OracleType.DateTime).Value = mvrReportFor
                mOraCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                mOraCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(mShowSecondDate, 1, 0)
                mOraCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = m_RES.mByteReportType
                mOraCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                mOraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                daTable = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDeletedTrnList", mOraCmd, 0)
            Else
                ' Seven slots, indices 0 to 6, with the return value last. The SQL Server
                ' procedure name uses a different prefix from the Oracle one, so renaming either
                ' must be done on both sides.
                ReDim sqlParameters(6)
                sqlParameters(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                sqlParameters(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                sqlParameters(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                sqlParameters(3) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(mShowSecondDate, 1, 0), ParameterDirection.Input)
                sqlParameters(4) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, m_RES.mByteReportType, ParameterDirection.Input)
                sqlParameters(5) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                sqlParameters(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                daTable = OpenDataTableWithStoredProc("VSTL_REPEXCPDeletedTrnList", sqlParameters, False, 0, True)
            End If

            ' With no deleted transactions for the date and branch range, the function returns
            ' Nothing and Finally disposes the template.
            If daTable.Rows.Count <= 0 Then
                blndata = False
                GetTrnDeletion = Nothing
                Exit Function
            End If
            'Now set the parameters for the report and view the data
            m_RES.m_Report.Database.Tables(0).SetDataSource(daTable)
            ' The title combines the report date with the optional regional-date label built
            ' earlier. A missing text object is ignored, and later assignments in this block are
            ' then skipped.
            Try
                CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deleted transaction List as on " & mvrReportFor.ToString("dd/MMM/yyyy") & sDatestring
                CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(m_RES.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid


                ' The detail section is visible only with the second date requested, except when
                ' mByteReportType is 2, where the template setting is left unchanged.
                If mShowSecondDate = True Then
                    If Not m_RES.mByteReportType = 2 Then m_RES.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                Else
                    If Not m_RES.mByteReportType = 2 Then m_RES.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                End If
            Catch ex As Exception
            End Try
            ' Success keeps the report open for the caller; Finally skips cleanup because blndata
            ' is True.
            blndata = True
            GetTrnDeletion = m_RES.m_Report

        Catch ex As Exception
            blndata = False
            Throw LANVOVEXError(ex, mFunctionName, g_modName, True)

        Finally
            ' The cleanup matches the in-operative report. It closes inside its own Try, then
            ' disposes the report and drops both m_Report and m_RES.
            If blndata = False AndAlso Not m_RES.m_Report Is Nothing Then

                Try
                    m_RES.m_Report.Close()
                Catch ex As Exception
                End Try  'close the report explicitly

                m_RES.m_Report.Dispose() 'release the report resurces
                m_RES.m_Report = Nothing
                m_RES = Nothing
            End If
        End Try
    End Function

#End Region

#End Region


End Class
