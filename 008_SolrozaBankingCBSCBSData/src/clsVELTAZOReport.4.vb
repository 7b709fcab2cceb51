' Builds Crystal report documents for several bank statements and registers, and every method
' follows the same path: fetch rows into a DataTable through OpenDataTable, load a numbered
' template through a new clsCallReport, bind the rows to the template's first table, fill named
' text objects, and return the filled ReportDocument. Five methods only read rows already written
' to a per-user work table, so whatever fills that table must run first for the same user ID or
' they find nothing. The other three build their own insurance or disbursement query, with one SQL
' dialect for Oracle and another for every other database type. An empty result returns Nothing,
' while a built report also sets the caller's blnData to True.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSSavings.savingClass
Imports System.Data.OracleClient

Partial Public Class clsVELTAZOReport
    Inherits clsCommon

    ''' <summary>
    ''' Reads the LBR3PartA rows kept for mUserId and returns them bound to template 11065. blnData
    ''' is only ever set to True here and never reset, so a caller that passes True in still gets
    ''' True back when the function returns Nothing.
    ''' </summary>
    Public Function GetLBR3U3Statement(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' Doubling each single quote keeps the user ID inside the SQL string literal; for
            ' example O'Neil is sent as 'O''Neil'. The rows reach the template in ascending Auto
            ' order, and the template receives them in that order.
            strSQL = "Select * FROM LBR3PartA WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' With no rows the function returns Nothing at once, before any template is loaded,
            ' and blnData keeps whatever value the caller passed in.
            If dtTemp.Rows.Count <= 0 Then GetLBR3U3Statement = Nothing : Exit Function
            ' GetReport loads template 11065 into tClass.m_Report and reports success as a
            ' Boolean; when it returns False the If is skipped and the function ends with its
            ' default Nothing, again without touching blnData.
            If tClass.GetReport(11065, RptFileTypeEnum.Crystal, True) Then
                ' The whole DataTable becomes the source of the template's first database table,
                ' so the template's field names must match the columns that Select * returns from
                ' LBR3PartA.
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' The text objects are found by name; if one is not a TextObject, or the lookup
                ' yields Nothing, the resulting exception goes to the Catch below and no report is
                ' returned.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                ' The user line is the user ID, a slash and the terminal number, for example user
                ' ADMIN at terminal 3 prints as "ADMIN / 3".
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRounding"), TextObject).Text = strRoundTitle
                ' blnData turns True only after the report has been assigned, so a True flag from
                ' this method always comes with a non-Nothing return value.
                GetLBR3U3Statement = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            ' Failures are not swallowed. They are rethrown through LANVOVEXError, tagged with the
            ' method and module name.
            Throw LANVOVEXError(ex, "GetLBR3U3Statement", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same flow and the same LBR3PartA rows as GetLBR3U3Statement; only the template number,
    ''' 11066, differs, so the two layouts show identical data.
    ''' </summary>
    Public Function GetLBR3Statement(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' The user ID is quoted the same way as in GetLBR3U3Statement, and the rows come back
            ' in Auto order.
            strSQL = "Select * FROM LBR3PartA WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' No prepared rows for this user gives Nothing, with blnData unchanged.
            If dtTemp.Rows.Count <= 0 Then GetLBR3Statement = Nothing : Exit Function
            ' A False result from GetReport also leaves the function returning Nothing without
            ' setting blnData.
            If tClass.GetReport(11066, RptFileTypeEnum.Crystal, True) Then
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' strRoundTitle is written unchanged into txtRounding.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRounding"), TextObject).Text = strRoundTitle
                GetLBR3Statement = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLBR3Statement", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' This reads the prepared rows in VELTAZO6_Report for the current user and fills template
    ''' 11067.
    ''' </summary>
    Public Function GetLoanToDepositMobilesed(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' Same quote doubling and Auto ordering as the LBR3 statements, but from
            ' VELTAZO6_Report, so the rows must already have been written there for this user ID.
            strSQL = "Select * FROM VELTAZO6_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' An empty VELTAZO6_Report for this user returns Nothing before template 11067 is
            ' loaded.
            If dtTemp.Rows.Count <= 0 Then GetLoanToDepositMobilesed = Nothing : Exit Function
            If tClass.GetReport(11067, RptFileTypeEnum.Crystal, True) Then
                ' Select * again feeds every column of the work table to the template's first
                ' table, so column names in VELTAZO6_Report and field names in template 11067 must
                ' agree.
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRounding"), TextObject).Text = strRoundTitle
                ' The filled report is returned only when GetReport succeeded; otherwise the
                ' result stays Nothing.
                GetLoanToDepositMobilesed = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanToDepositMobilesed", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' This reads the prepared rows in VELTAZO7_Report for the current user and fills template
    ''' 11068.
    ''' </summary>
    Public Function GetPrioritySectorAdvance(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' Reads VELTAZO7_Report for this user with the same quoting and Auto ordering; the
            ' table must have been filled for the same user ID beforehand.
            strSQL = "Select * FROM VELTAZO7_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' No rows for this user means Nothing, and template 11068 is never loaded.
            If dtTemp.Rows.Count <= 0 Then GetPrioritySectorAdvance = Nothing : Exit Function
            If tClass.GetReport(11068, RptFileTypeEnum.Crystal, True) Then
                ' The work table's columns bind straight to the template's first table, with no
                ' renaming in between.
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRounding"), TextObject).Text = strRoundTitle
                ' blnData is set right after the report is assigned, as in the other methods.
                GetPrioritySectorAdvance = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrioritySectorAdvance", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists insured loan limits whose insurance date falls within mFromDate to mToDate and whose
    ''' account number lies within mFromAcno to mToAcno, bound to template 11071. Both ranges are
    ''' inclusive at each end because the query uses SQL Between, and a from value above its to
    ''' value matches no rows, so the function returns Nothing.
    ''' </summary>
    Public Function GetDCBNPAReport(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' DBType picks the dialect: the Oracle text marks the optional Purpose join with (+)
            ' and formats dates through GetDateStringForSQL, while the other text uses the *=
            ' outer-join operator, the alias = expression column form and SQLDATEFORMAT. A change
            ' to columns or conditions has to be made in both texts.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The first half of the Union ALL covers base type 5 accounts, which need a
                ' LoanDetails row and take their limit and sanction date from LimitAccount LM; the
                ' second half covers base type 4 accounts joined to LimitAccount directly. In both
                ' halves the insurance row must match the account and the limit number, the
                ' account needs a Customer row, and records with status 9 are left out.
                strSQL = "Select M.AcNo,M.Acno As Acn,LM.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, " & _
                         " Acs.Purpose,P.Descr As PurposeName, " & _
                         " M.Name,LM.EffectiveDate As SanctionDate,LM.RenewalDate, " & _
                         " I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M,Customer C,AccountType A, " & _
                         " Purpose P,LoanDetails L ,LimitAccount Lm , InsuranceMaster I  , AccountCodes Acs" & _
                         " Where M.AcType =  A.Code " & _
                         " And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Acs.Acno = m.Acno And Acs.Purpose = P.Code(+) And m.Acno  = LM.Acno And m.Acno = I.Acno" & _
                         " And Lm.LimitNumber = I.LimitNo" & _
                         " And M.Status <> 9 And LM.Status <> 9 " & _
                         " And I.InsuranceDate Between " & "'" & GetDateStringForSQL(mFromDate, False) & "'" & " And " & "'" & GetDateStringForSQL(mToDate, False) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And  A.BaseType In (5)" & _
                         " Union ALL Select M.AcNo,M.Acno As Acn,L.LimitNumber,M.AcType,A.BaseType, " & _
                         " A.AlphaCode,A.AccountName, Acs.Purpose,P.Descr As PurposeName, M.Name, L.EffectiveDate As SanctionDate, " & _
                         " L.RenewalDate, I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M,Customer C, " & _
                         " AccountType A,LimitAccount L,Purpose P ,InsuranceMaster I ,AccountCodes Acs" & _
                         " Where M.AcType = A.Code " & _
                         " And M.CustomerNumber = C.Code" & _
                         " And m.Acno = L.Acno And m.Acno = L.Acno And m.Acno = I.Acno And " & _
                         " L.LimitNumber = I.LimitNo And Acs.Acno = m.Acno And Acs.Purpose = P.Code(+) And L.Status <> 9 And M.Status <> 9" & _
                         " And " & _
                         " I.InsuranceDate Between " & "'" & GetDateStringForSQL(mFromDate, False) & "'" & " And " & "'" & GetDateStringForSQL(mToDate, False) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (4) "
            Else
                ' Same two halves as the Oracle text; here the dates are written with
                ' ToString(SQLDATEFORMAT(False)) inside quotes, so the database must read that
                ' text as a date.
                strSQL = "Select M.AcNo,M.Acno As Acn,LM.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, " & _
                         " Acs.Purpose,P.Descr As PurposeName, " & _
                         " M.Name,SanctionDate = LM.EffectiveDate,LM.RenewalDate, " & _
                         " I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M,Customer C,AccountType A, " & _
                         " Purpose P,LoanDetails L ,LimitAccount Lm , InsuranceMaster I  , AccountCodes Acs" & _
                         " Where M.AcType =  A.Code " & _
                         " And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Acs.Acno = m.Acno And Acs.Purpose *= P.Code And m.Acno  = LM.Acno And m.Acno = I.Acno" & _
                         " And Lm.LimitNumber = I.LimitNo" & _
                         " And M.Status <> 9 And LM.Status <> 9 " & _
                         " And I.InsuranceDate Between " & "'" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" & " And " & "'" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And  A.BaseType In (5)" & _
                         " Union ALL Select M.AcNo,M.Acno As Acn,L.LimitNumber,M.AcType,A.BaseType, " & _
                         " A.AlphaCode,A.AccountName, Acs.Purpose,P.Descr As PurposeName, M.Name, SanctionDate = L.EffectiveDate, " & _
                         " L.RenewalDate, I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M,Customer C, " & _
                         " AccountType A,LimitAccount L,Purpose P ,InsuranceMaster I ,AccountCodes Acs" & _
                         " Where M.AcType = A.Code " & _
                         " And M.CustomerNumber = C.Code" & _
                         " And m.Acno = L.Acno And m.Acno = L.Acno And m.Acno = I.Acno And " & _
                         " L.LimitNumber = I.LimitNo And Acs.Acno = m.Acno And Acs.Purpose *= P.Code And L.Status <> 9 And M.Status <> 9" & _
                         " And " & _
                         " I.InsuranceDate Between " & "'" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" & " And " & "'" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (4) "

            End If
            ' Account numbers go into the text as bare numbers, while dates are quoted; for
            ' example accounts 1001 to 1050 produce "M.Acno Between 1001 And 1050".
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' When no insurance row matches both ranges, Nothing is returned and template 11071 is
            ' never loaded.
            If dtTemp.Rows.Count <= 0 Then GetDCBNPAReport = Nothing : Exit Function
            If tClass.GetReport(11071, RptFileTypeEnum.Crystal, True) Then
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' The title repeats the date range as day/month/year with two-digit day and month,
                ' whatever format the query used for the same dates.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "ASSET INSURANCE DATE BETWEEN " & mFromDate.ToString("dd/MM/yyyy") & " AND " & mToDate.ToString("dd/MM/yyyy")

                ' This template takes the header in txtBrName instead of txtBank and has no
                ' rounding text.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                GetDCBNPAReport = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBNPAReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same range filters, union halves and title as GetDCBNPAReport, but bound to template 11070.
    ''' </summary>
    Public Function GetAssetInsuranceRegister(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' This is the same insurance query shape as GetDCBNPAReport, except that
                ' Purpose comes from P.Code. Results go to a different template.
                strSQL = "Select M.AcNo,M.Acno As Acn,LM.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, " & _
                         " p.Code as Purpose,P.Descr As PurposeName, M.Name, SanctionDate, LM.RenewalDate, I.InsuranceAmount, " & _
                         " I.InsuranceDate, I.RenewalDate From Accounts M,Customer C,AccountType A,Purpose P,LoanDetails L , LimitAccount Lm , InsuranceMaster I  , AccountCodes acs" & _
                         " Where Acs.Acno = m.Acno and M.AcType = A.Code  And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Acs.Purpose = P.Code(+) " & _
                         " And m.Acno = LM.Acno  And m.Acno = I.Acno And Lm.LimitNumber = I.LimitNo" & _
                         " And M.Status <> 9 And LM.Status <> 9" & _
                         " And I.InsuranceDate Between " & "'" & GetDateStringForSQL(mFromDate, False) & "'" & " And " & "'" & GetDateStringForSQL(mToDate, False) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (5)" & _
                         " Union ALL Select M.AcNo,M.Acno As Acn, " & _
                         " L.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, p.Code as Purpose,P.Descr As PurposeName, " & _
                         " M.Name, SanctionDate, L.RenewalDate, I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M, " & _
                         " Customer C,AccountType A,LimitAccount L,Purpose P ,InsuranceMaster I  , AccountCodes acs" & _
                         " Where Acs.Acno = m.Acno  And M.AcType = A.Code" & _
                         " And M.CustomerNumber = C.Code And m.Acno = L.Acno And m.Acno = L.Acno And m.Acno = I.Acno " & _
                         " And L.LimitNumber = I.LimitNo And Acs.Purpose = P.Code(+) And L.Status <> 9" & _
                         " And M.Status <> 9 And I.InsuranceDate " & _
                         " Between " & "'" & GetDateStringForSQL(mFromDate, False) & "'" & " And " & "'" & GetDateStringForSQL(mToDate, False) & "'" & " And M.Acno " & _
                         " Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (4) "
            Else
                ' Non-Oracle form of the same query, with *= for the optional Purpose join and
                ' SQLDATEFORMAT for the quoted dates.
                strSQL = "Select M.AcNo,M.Acno As Acn,LM.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, " & _
                         " p.Code as Purpose,P.Descr As PurposeName, M.Name, SanctionDate, LM.RenewalDate, I.InsuranceAmount, " & _
                         " I.InsuranceDate, I.RenewalDate From Accounts M,Customer C,AccountType A,Purpose P,LoanDetails L , LimitAccount Lm , InsuranceMaster I  , AccountCodes acs" & _
                         " Where Acs.Acno = m.Acno and M.AcType = A.Code  And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Acs.Purpose *= P.Code " & _
                         " And m.Acno = LM.Acno  And m.Acno = I.Acno And Lm.LimitNumber = I.LimitNo" & _
                         " And M.Status <> 9 And LM.Status <> 9" & _
                         " And I.InsuranceDate Between " & "'" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" & " And " & "'" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                         " And M.Acno Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (5)" & _
                         " Union ALL Select M.AcNo,M.Acno As Acn, " & _
                         " L.LimitNumber,M.AcType,A.BaseType,A.AlphaCode,A.AccountName, p.Code as Purpose,P.Descr As PurposeName, " & _
                         " M.Name, SanctionDate, L.RenewalDate, I.InsuranceAmount, I.InsuranceDate, I.RenewalDate" & _
                         " From Accounts M, " & _
                         " Customer C,AccountType A,LimitAccount L,Purpose P ,InsuranceMaster I  , AccountCodes acs" & _
                         " Where Acs.Acno = m.Acno  And M.AcType = A.Code" & _
                         " And M.CustomerNumber = C.Code And m.Acno = L.Acno And m.Acno = L.Acno And m.Acno = I.Acno " & _
                         " And L.LimitNumber = I.LimitNo And Acs.Purpose *= P.Code And L.Status <> 9" & _
                         " And M.Status <> 9 And I.InsuranceDate " & _
                         " Between " & "'" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" & " And " & "'" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" & " And M.Acno " & _
                         " Between " & mFromAcno & " And " & mToAcno & _
                         " And A.BaseType In (4) "
            End If
            ' Both Between tests are inclusive, so insurance dated exactly on mFromDate or mToDate
            ' is listed.
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' An empty result returns Nothing and blnData stays as passed.
            If dtTemp.Rows.Count <= 0 Then GetAssetInsuranceRegister = Nothing : Exit Function
            If tClass.GetReport(11070, RptFileTypeEnum.Crystal, True) Then
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' The title text is the same as in GetDCBNPAReport, so only the template number
                ' separates the two outputs.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "ASSET INSURANCE DATE BETWEEN " & mFromDate.ToString("dd/MM/yyyy") & " AND " & mToDate.ToString("dd/MM/yyyy")

                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                GetAssetInsuranceRegister = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAssetInsuranceRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists disbursement schedule entries dated within mFromDate to mToDate for base type 5
    ''' accounts numbered within mFromAcno to mToAcno, bound to template 11069.
    ''' </summary>
    Public Function GetServiceAreaDisbReport(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The inner query o collects, for each base type 5 account with LoanDetails,
                ' LimitAccount and AccountCodes rows and no status 9, its classification columns
                ' and its purpose and sub-purpose names through outer joins, plus a DisbDate that
                ' falls back to the limit's SanctionDate when LastDisbDate is null. Each
                ' DisbursementSchedule row m is then joined to o by account number.
                strSQL = "select m.DisbDate as transactiondate, m.DisbAmount as Finalamount, m.DisbAmount as ClgCrVchrRefer , " & _
                         " null as Ongoing, null as Complete, o.* from DisbursementSchedule m, (Select M.AcNo,M.Acno As Acn, " & _
                         " LM.LimitNumber, M.AcType,A.BaseType,A.AlphaCode,A.AccountName, Location, Occupation, Category, " & _
                         " SCC, SCCClassification, prioritysector, ResCity,  Ac.Purpose, P.Descr As PurposeName, SubPurpose, " & _
                         " S.Descr As SubPurposeName,  M.Name,LM.EffectiveDate As SanctionDate, L.Principle, L.principle  as DisbAmount, " & _
                         " NVL(L.LastDisbDate,LM.SanctionDate) As DisbDate From Accounts M,AccountType A, " & _
                         " Customer C,LoanDetails L,LimitAccount LM,Purpose P, SubPurpose S , AccountCodes ac Where " & _
                         " M.AcType = A.Code " & _
                         " And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Ac.Purpose =  P.Code(+) And Ac.SubPurpose = S.Code(+)" & _
                         " And M.Status <> 9 And m.Acno = LM.Acno And LM.Status <> 9 " & _
                         " And A.BaseType In (5) and m.acno = ac.acno) o where status <> 9 and m.acno Between " & mFromAcno & " And " & mToAcno & _
                         " and m.acno = o.acno and o.disbamount>0 and m.Disbdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by m.Disbdate"
            Else
                ' Non-Oracle form: ISNULL replaces NVL, *= replaces (+), and dates are quoted with
                ' SQLDATEFORMAT.
                strSQL = "select m.DisbDate as transactiondate, m.DisbAmount as Finalamount, m.DisbAmount as ClgCrVchrRefer , " & _
                         " null as Ongoing, null as Complete, o.* from DisbursementSchedule m, (Select M.AcNo,M.Acno As Acn, " & _
                         " LM.LimitNumber, M.AcType,A.BaseType,A.AlphaCode,A.AccountName, Location, Occupation, Category, " & _
                         " SCC, SCCClassification, prioritysector, ResCity,  Ac.Purpose, P.Descr As PurposeName, SubPurpose, " & _
                         " S.Descr As SubPurposeName,  M.Name,SanctionDate = LM.EffectiveDate, L.Principle, L.principle  as DisbAmount, " & _
                         " DisbDate=ISNULL(L.LastDisbDate,LM.SanctionDate) From Accounts M,AccountType A, " & _
                         " Customer C,LoanDetails L,LimitAccount LM,Purpose P, SubPurpose S , AccountCodes ac Where " & _
                         " M.AcType = A.Code " & _
                         " And M.CustomerNumber = C.Code " & _
                         " And m.Acno = L.Acno And Ac.Purpose *=  P.Code And Ac.SubPurpose *= S.Code" & _
                         " And M.Status <> 9 And m.Acno = LM.Acno And LM.Status <> 9 " & _
                         " And A.BaseType In (5) and m.acno = ac.acno) o where status <> 9 and m.acno Between " & mFromAcno & " And " & mToAcno & _
                         " and m.acno = o.acno and o.disbamount>0 and m.Disbdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' order by m.Disbdate"
            End If
            ' Rows arrive ordered by schedule date, and the template receives them in that order.
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' No schedule entries in range gives Nothing before template 11069 is loaded.
            If dtTemp.Rows.Count <= 0 Then GetServiceAreaDisbReport = Nothing : Exit Function
            If tClass.GetReport(11069, RptFileTypeEnum.Crystal, True) Then
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' Unlike the insurance titles, this one is wrapped in parentheses and names the
                ' disbursement date.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "(DISBURSEMENT DATE BETWEEN " & mFromDate.ToString("dd/MM/yyyy") & " AND " & mToDate.ToString("dd/MM/yyyy") & ")"

                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                GetServiceAreaDisbReport = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServiceAreaDisbReport", g_modName, True)
        End Try
    End Function

#Region "Sundry Deposit Account"
    ''' <summary>
    ''' This reads the prepared rows in VELTAZO18_Report for the current user and fills template
    ''' 11072.
    ''' </summary>
    Public Function GetSundryDepositAccount(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim dtTemp As DataTable
        Dim tClass As New clsCallReport
        dtTemp = New DataTable
        Try
            Dim strSQL As String
            ' Reads VELTAZO18_Report for this user with the same quote doubling and Auto ordering
            ' as the other work-table reports.
            strSQL = "Select * FROM VELTAZO18_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dtTemp = Me.OpenDataTable(strSQL, "", True)

            ' An empty result returns Nothing before template 11072 is loaded, leaving blnData
            ' unchanged.
            If dtTemp.Rows.Count <= 0 Then GetSundryDepositAccount = Nothing : Exit Function
            If tClass.GetReport(11072, RptFileTypeEnum.Crystal, True) Then
                tClass.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' strRoundTitle goes into txtRounding exactly as passed.
                CType(tClass.m_Report.ReportDefinition.ReportObjects("txtRounding"), TextObject).Text = strRoundTitle
                GetSundryDepositAccount = tClass.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSundryDepositAccount", g_modName, True)
        End Try
    End Function

#End Region

End Class
