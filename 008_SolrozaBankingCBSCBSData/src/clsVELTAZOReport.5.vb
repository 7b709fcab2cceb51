' Builds Crystal Reports documents from rows held in database report tables. Each public report
' method follows one path: it queries rows into a DataTable with OpenDataTable and returns Nothing
' if the table is empty. Otherwise it loads a numbered template through clsCallReport.GetReport,
' binds the DataTable to the template's table, fills header text objects and sets the ByRef
' blnData flag. The first five methods only read tables that already hold rows keyed by UserID.
' DCBKGBNpaReport and GetDCBIBITRegister first build a per-terminal temp table with SQL that
' differs between Oracle and other databases, read it back, and drop it in a Finally block;
' BuildAcnoList turns a comma-separated account list into the numeric text used in
' GetDCBIBITRegister's IN clauses.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsVELTAZOReport
    Inherits clsCommon

    ''' <summary>
    ''' Reads rows that were prepared earlier for this user in VELTAZO19_Report and binds them to
    ''' template 11073. Returns Nothing when there are no rows or the template cannot be loaded.
    ''' blnData is set to True only on success and is otherwise left as the caller passed it.
    ''' </summary>
    Public Function GetSuspenseAccountDetail(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' A new clsCallReport is created on every call, and the document handed back is that
        ' instance's m_Report, so two calls never share one report object.
        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable
        Try
            ' Replace doubles each single quote so the user id stays inside the SQL literal:
            ' O'Neil becomes 'O''Neil'. ORDER BY Auto fixes the order in which rows reach the
            ' report, and so the printed row order.
            Dim strQry As String = "Select * FROM VELTAZO19_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            mDataTable = OpenDataTable(strQry, "", True)

            ' The check runs before any template is loaded, so an empty result costs no report
            ' file load.
            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' The function's result is only assigned inside this block. If GetReport returns
            ' False, control falls through to End Function and the caller receives the default
            ' Nothing with blnData untouched.
            If cReport.GetReport(11073, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    ' The template's single table takes the DataTable, and fields resolve by
                    ' column name. Renaming a column in VELTAZO19_Report breaks the report even though
                    ' the query still runs.
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    ' CType to TextObject throws if the named object is not a text object in the
                    ' template; that exception is caught below and rethrown through LANVOVEXError
                    ' like any query failure.
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' With user ADMIN on terminal 3, the header reads "ADMIN / 3".
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                End With
                ' Assigning to the function name sets the return value without leaving the method,
                ' so blnData is still set on the next line.
                GetSuspenseAccountDetail = cReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' The Try covers the query as well as the template work, so database errors and report
            ' errors both leave through this wrapper, labelled with this method's name.
            Throw LANVOVEXError(ex, "GetSuspenseAccountDetail", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetSuspenseAccountDetail, reading VELTAZO14_Report into template 11093.
    ''' </summary>
    Public Function GetQuarterlyReturnOnProtestedBill(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable
        Try
            ' Same per-user filter and quote doubling as GetSuspenseAccountDetail, applied to
            ' VELTAZO14_Report.
            Dim strQry As String = "Select * FROM VELTAZO14_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            mDataTable = OpenDataTable(strQry, "", True)

            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If cReport.GetReport(11093, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    ' Binding by index 0 hands the rows to whichever table comes first in template
                    ' 11093, whatever its name in the template.
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                End With
                GetQuarterlyReturnOnProtestedBill = cReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQuarterlyReturnOnProtestedBill", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetSuspenseAccountDetail, reading VELTAZO24_Report into template 11074.
    ''' </summary>
    Public Function GetHeadOfAccountDetail(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable
        Try
            ' This method only reads VELTAZO24_Report; it neither fills nor clears it. The report
            ' therefore shows whatever that table holds for mUserId at the moment of the call.
            Dim strQry As String = "Select * FROM VELTAZO24_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            mDataTable = OpenDataTable(strQry, "", True)

            ' Returning here skips the template load entirely, leaving blnData as the caller set
            ' it.
            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If cReport.GetReport(11074, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                End With
                GetHeadOfAccountDetail = cReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHeadOfAccountDetail", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetSuspenseAccountDetail, reading VELTAZO23_Report into template 11075.
    ''' </summary>
    Public Function GetChargesAccountDetail(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable
        Try
            ' Rows for other users in VELTAZO23_Report are never returned, because the WHERE
            ' clause matches UserID exactly.
            Dim strQry As String = "Select * FROM VELTAZO23_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            mDataTable = OpenDataTable(strQry, "", True)

            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' The template number is the only thing besides the source table that sets this report
            ' apart from the three methods above.
            If cReport.GetReport(11075, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                End With
                GetChargesAccountDetail = cReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesAccountDetail", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Two-table report: header rows from VELTAZO25_Report and detail rows from VELTAZO25_ReportDet, both
    ''' for this user. The dates only feed the title.
    ''' </summary>
    Public Function GetPLChargesDetail(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable
        Dim mDataTable1 As New DataTable
        Try
            Dim strQry As String = "Select * FROM VELTAZO25_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            mDataTable = OpenDataTable(strQry, "", True)
            strQry = "Select * FROM VELTAZO25_ReportDet WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            ' The detail table is read before the emptiness check, so both queries always run even
            ' when the header is empty.
            mDataTable1 = OpenDataTable(strQry, "", True)

            ' Only the header table decides whether a report is produced. A user with header rows
            ' but no detail rows still gets a report whose detail table is bound to an empty
            ' DataTable.
            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If cReport.GetReport(11076, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    ' Both tables are bound by their names in the template rather than by
                    ' position, so the order of tables inside template 11076 does not matter here.
                    .m_Report.Database.Tables("VELTAZO25_Report").SetDataSource(mDataTable)
                    .m_Report.Database.Tables("VELTAZO25_ReportDet").SetDataSource(mDataTable1)

                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' For mDate 1 April 2024 and mToDate 30 June 2024 this gives "Statement Of
                    ' General Charges  From 01/04/2024 To 30/06/2024". The "/" in a .NET custom
                    ' format is the current culture's date separator, so another culture may print
                    ' dots or dashes instead.
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement Of General Charges  From " & mDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & ""
                End With
                GetPLChargesDetail = cReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPLChargesDetail", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Runs the caller's statement unchanged with the same 180 timeout used for the temp-table
    ''' builds. The caller is responsible for the SQL text and its quoting. Any failure is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function ExecuteInsertQuery(ByVal mStr As String)
        Try
            ' The 180 passed here matches the timeout used when the temp tables are built in the
            ' methods below.
            ExecuteQuery(mStr, True, 180)
            ' The function has no As clause, so under Option Strict Off it returns Object. Nothing
            ' is ever assigned to it, so callers always receive Nothing.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteInsertQuery", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds the register in a temp table from two unioned selects over accounts whose
    ''' iNPAAcMaster EffDate lies between mFromDate and mToDate and whose Acno lies between
    ''' mFromAcno and mToAcno. BaseType 5 accounts take their overdue figure from LoanDetails, and
    ''' BaseType 4 accounts take it from drawing power plus clear balance. With no As clause the
    ''' result is Object, holding the ReportDocument on success.
    ''' </summary>
    Public Function DCBKGBNpaReport(ByRef blnData As Boolean, _
                             ByVal mFromAcno As Long, _
                             ByVal mToAcno As Long, _
                             ByVal mFromDate As DateTime, _
                             ByVal mToDate As DateTime, _
                             ByVal mWorkingDate As DateTime, _
                             ByVal mUserID As String, _
                             ByVal mTerminalId As String, _
                             ByVal mBranchID As String)


        Dim strTempTab As String = ""
        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable

        Try
            ' The name carries the terminal id, so terminal 7 works in tmpNPAReg7 and different
            ' terminals never build into the same table. Both CREATE TABLE AS and SELECT INTO fail
            ' if the name already exists, so DeleteDummyTable is called on it before the build.
            strTempTab = "tmpNPAReg" & mTerminalId
            DeleteDummyTable(strTempTab)

            ' Both strings are correlated subqueries, tied to the outer row through acno = M.Acno,
            ' and are pasted into the select lists below.
            Dim strLimitAmt As String
            Dim strDP As String

            ' The limit subquery sums Amount over limitaccount rows with status other than 9 and
            ' authorised = 0. Each of its three renewal dates must be null or on or after
            ' mFromDate. With limits of 50000 and 20000 where the second has a RenewalDate before
            ' mFromDate, Limit is 50000. NVL or ISNULL turns "no rows" into 0 rather than null.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strLimitAmt = "(select NVL(sum(Amount),0) from limitaccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(mFromDate, False) & "') " & _
                                "and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(mFromDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(mFromDate, False) & "') " & _
                                "and status <> 9 and authorised=0 and acno = M.Acno ) "
            Else
                strLimitAmt = "(select isnull(sum(Amount),0) from limitaccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(mFromDate, False) & "') " & _
                             "and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(mFromDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(mFromDate, False) & "') " & _
                             "and status <> 9 and authorised=0 and acno = M.Acno ) "
            End If
            ' The drawing-power subquery uses the same row rules as the limit subquery but tests
            ' the renewal dates against mWorkingDate instead of mFromDate, so the two can count
            ' different limit rows for one account.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strDP = "(select NVL(sum(drawingpower),0)  from limitaccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                        "and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(mWorkingDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                        "and status<>9 and authorised=0 and acno = M.Acno )"
            Else
                strDP = "(select isnull(sum(drawingpower),0)  from limitaccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                        "and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(mWorkingDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                        "and status<>9 and authorised=0 and acno = M.Acno )"
            End If

            Dim strQry As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' In the BaseType 5 half, OverdueAmt is total dues minus total recoveries, floored
                ' at 0: with dues of 10000 principal and 500 interest and recoveries of 8000, it
                ' is 2500, while recoveries of 11000 give 0. The (+) on P.Code keeps accounts
                ' whose Purpose has no match in the Purpose table, with a null PurposeName.
                strQry = "Select Distinct M.AcNo,M.Acno As Acn, ac.AcType,A.AlphaCode,A.AccountName,clearbalance, " & _
                        "Purpose, P.Descr As PurposeName, " & _
                        strLimitAmt & " as Limit, " & _
                        " Case WHEN (NVL(L.DuePrinciple,0)  + NVL(L.DueInterest,0) + NVL(L.DueCharges,0) + NVL(L.DuePenal,0)) -(NVL(L.RecPrinciple,0)  + " & _
                        "NVL(L.RecInterest,0) + NVL(L.RecCharges,0) + NVL(L.RecPenal,0)) > 0 THEN (NVL(L.DuePrinciple,0)  + NVL(L.DueInterest,0) + NVL(L.DueCharges,0) + NVL(L.DuePenal,0)) -(NVL(L.RecPrinciple,0) +  " & _
                        "NVL(L.RecInterest,0) + NVL(L.RecCharges,0) + NVL(L.RecPenal,0)) ELSE 0 END AS OverdueAmt ,  " & _
                        "Ac.Name,  LM.EffectiveDate as SanctionDate  ,LM.RenewalDate,   (Select Cast(NVL(Code,0) As Varchar(25))  || '-' || NVL(Descr,'')  " & _
                        "From NPA Where Code = N.NpaCode) as Status  " & _
                        "From Accounts ac, AccountCodes acs ,  AccountMaster M,AccountType A,Purpose P,LoanDetails L ,LimitAccount Lm , iNPAAcMaster N " & _
                        " Where Acs.acno  = ac.acno and ac.acno = m.acno and ac.AcType = A.Code  And m.Acno = L.Acno And Purpose = P.Code(+) And  m.Acno = LM.Acno  " & _
                        "And m.Acno = N.Acno And ac.Status <> 9 And LM.Status <> 9 And N.EffDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' " & _
                        "And M.Acno Between " & mFromAcno & " And " & mToAcno & " And A.BaseType In (5) " & _
                        "Union ALL " & _
                        "Select Distinct M.AcNo,M.Acno As Acn,  ac.AcType, A.AlphaCode, A.AccountName, clearbalance, Purpose,P.Descr As PurposeName, " & _
                        strLimitAmt & " as Limit,  CASE WHEN ( " & strDP & " + clearbalance) > 0 THEN 0 ELSE (" & strDP & " + clearbalance)  END as OverdueAmt , " & _
                        "ac.Name, L.EffectiveDate as SanctionDate , L.RenewalDate, (Select Cast(NVL(Code,0) As Varchar(25))  || '-' || NVL(Descr,'')  " & _
                        "From NPA Where Code = N.NpaCode) as Status  " & _
                        "From Accounts ac, AccountCodes acs , AccountMaster M,  AccountType A,LimitAccount L,Purpose P ,iNPAAcMaster N " & _
                        "Where Acs.acno = ac.acno and ac.acno = m.acno and  ac.AcType = A.Code And Purpose = P.Code(+) And m.Acno = L.Acno And m.Acno = N.Acno And L.Status <> 9 And  ac.Status <> 9  " & _
                        "And N.EffDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' And M.Acno Between " & mFromAcno & " And " & mToAcno & " " & _
                        "And A.BaseType In (4) "

                ' In the BaseType 4 half, OverdueAmt is drawing power plus clearbalance when that
                ' sum is zero or negative, and 0 otherwise. DP 100000 with balance -120000 gives
                ' -20000, while balance -80000 gives 0. DISTINCT works within each half only, and
                ' UNION ALL keeps any row that appears in both.
                strQry = "CREATE TABLE " & strTempTab & " As(" & strQry & ") "
                ExecuteQuery(strQry, True, 180)
            Else
                ' The SQL Server text mirrors the Oracle one, with ISNULL, "+" concatenation,
                ' "alias =" column naming and *= for the Purpose outer join. The resulting column
                ' names are the same, so the read-back query below works for either database.
                strQry = "Select Distinct M.AcNo,M.Acno As Acn, ac.AcType,A.AlphaCode,A.AccountName,clearbalance, " & _
                        "Purpose, P.Descr As PurposeName, " & _
                        strLimitAmt & " as Limit, " & _
                        "OverdueAmt = Case WHEN (ISNULL(L.DuePrinciple,0)  + ISNULL(L.DueInterest,0) + ISNULL(L.DueCharges,0) + ISNULL(L.DuePenal,0)) -(ISNULL(L.RecPrinciple,0)  + " & _
                        "ISNULL(L.RecInterest,0) + ISNULL(L.RecCharges,0) + ISNULL(L.RecPenal,0)) > 0 THEN (ISNULL(L.DuePrinciple,0)  + ISNULL(L.DueInterest,0) + ISNULL(L.DueCharges,0) + ISNULL(L.DuePenal,0)) -(ISNULL(L.RecPrinciple,0) +  " & _
                        "ISNULL(L.RecInterest,0) + ISNULL(L.RecCharges,0) + ISNULL(L.RecPenal,0)) ELSE 0 END,  " & _
                        "Ac.Name,  SanctionDate = LM.EffectiveDate,LM.RenewalDate,  Status = (Select Cast(Isnull(Code,0) As Varchar(25))  + '-' + ISNULL(Descr,'')  " & _
                        "From NPA Where Code = N.NpaCode)  " & _
                        "From Accounts ac, AccountCodes acs ,  AccountMaster M,AccountType A,Purpose P,LoanDetails L ,LimitAccount Lm , iNPAAcMaster N " & _
                        " Where Acs.acno  = ac.acno and ac.acno = m.acno and ac.AcType = A.Code  And m.Acno = L.Acno And Purpose *= P.Code And  m.Acno = LM.Acno  " & _
                        "And m.Acno = N.Acno And ac.Status <> 9 And LM.Status <> 9 And N.EffDate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                        "And M.Acno Between " & mFromAcno & " And " & mToAcno & " And A.BaseType In (5) " & _
                        "Union ALL " & _
                        "Select Distinct M.AcNo,M.Acno As Acn,  ac.AcType, A.AlphaCode, A.AccountName, clearbalance, Purpose,P.Descr As PurposeName, " & _
                        strLimitAmt & " as Limit, OverdueAmt = CASE WHEN ( " & strDP & " + clearbalance) > 0 THEN 0 ELSE (" & strDP & " + clearbalance)  END , " & _
                        "ac.Name,SanctionDate = L.EffectiveDate, L.RenewalDate, Status = (Select Cast(ISNULL(Code,0) As Varchar(25))  + '-' + ISNULL(Descr,'')  " & _
                        "From NPA Where Code = N.NpaCode) From Accounts ac, AccountCodes acs , AccountMaster M,  AccountType A,LimitAccount L,Purpose P ,iNPAAcMaster N " & _
                        "Where Acs.acno = ac.acno and ac.acno = m.acno and  ac.AcType = A.Code And Purpose *= P.Code And m.Acno = L.Acno And m.Acno = N.Acno And L.Status <> 9 And  ac.Status <> 9  " & _
                        "And N.EffDate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' And M.Acno Between " & mFromAcno & " And " & mToAcno & " " & _
                        "And A.BaseType In (4) "

                ' The derived table TMP is required because SELECT INTO cannot take a UNION
                ' directly as its source in this form; the temp table's columns take the union's
                ' names and order.
                strQry = "SELECT * INTO " & strTempTab & " FROM (" & strQry & ") TMP "
                ExecuteQuery(strQry, True, 180)
            End If

            ' Only rows with a nonzero overdue figure and a negative clearbalance are reported. Of
            ' the examples above, the -20000 row with balance -120000 is kept and the 0 rows are
            ' dropped. Ordering by Acno groups both halves by account.
            strQry = "Select * FROM " & strTempTab & " Where OverdueAmt <> 0 and clearbalance < 0  Order By Acno "
            mDataTable = OpenDataTable(strQry, "", True)

            ' The Finally block still drops the temp table when this early return is taken.
            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If cReport.GetReport(11071, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    ' The title shows only the requested EffDate range. Header text goes to
                    ' txtBrName here, not txtBank as in the other reports.
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ASSET INSURANCE DATE BETWEEN " & mFromDate.ToString("dd/MM/yyyy") & " AND " & mToDate.ToString("dd/MM/yyyy")
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserID & " / " & mTerminalId
                End With
                DCBKGBNpaReport = cReport.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBNPAReport", g_modName, True)
        Finally
            ' The Finally block runs on success, on the empty-result return and on any exception,
            ' so the per-terminal table never outlives the call. The rows already sit in the
            ' in-memory DataTable, so the report still has its data after the drop. The length
            ' check skips the drop when the name was never assigned.
            If strTempTab.Trim.Length <> 0 Then DropTableExist(strTempTab, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists IBIT entries for the given accounts in two halves. The first half covers Status 1 or 2
    ''' rows matched to MonthlyTransactions on TrnDate with VoucherTakenFrom 6. The second covers
    ''' Status 2 rows matched on StatusDate with VoucherTakenFrom 7. Debit and credit swap between
    ''' the halves: an amount of 5000 with Crdr 4 is a 5000 debit in the first half and a 5000
    ''' credit in the second.
    ''' </summary>
    Public Function GetDCBIBITRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, _
        ByVal mAcno As String, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
        ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strTempTab As String = ""
        Dim cReport As New clsCallReport
        Dim mDataTable As New DataTable

        Try
            ' Validation runs before strTempTab is set, so a bad account list throws while the
            ' name is still empty. The exception is wrapped by the Catch, and the Finally block
            ' then skips the drop.
            mAcno = BuildAcnoList(mAcno)
            ' As in DCBKGBNpaReport, the terminal id makes the table name per terminal, and any
            ' table left under that name is passed to DeleteDummyTable before the build.
            strTempTab = "tmpIBITRegister" & mTerminalId
            DeleteDummyTable(strTempTab)

            Dim strQry As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The first half fills OIORNo and RespondBranch and leaves RIORNo, RIORDate and
                ' OriginBranch as empty or null casts; the second half does the reverse. The casts
                ' give each column the same type in both halves so the UNION ALL lines up. The
                ' Oracle text picks one Description with RowNum <= 1 where SQL Server uses TOP 1.
                strQry = "Select  (Select * From (Select  Description from IBITDetails id where  I.ACNO = id.acno)" & _
                        "Where RowNum <= 1) as Description , " & _
                        "  I.Acno as GLCode," & _
                        "I.TrnDate,M.VoucherNumber," & _
                        " Cast(I.IBITNO As varchar(15)) As OIORNo, " & _
                        " Cast(I.BranchCode || '-' || B.Name as varchar(40)) As RespondBranch, '' As RIORNo," & _
                        " Cast(NULL As Datetime) As RIORDate,'' as OriginBranch,Particulars," & _
                        " Case when M.Crdr > 3 then I.Amount Else 0 End as  DebitAmount,  " & _
                        " Case when M.Crdr <= 3 then I.Amount Else 0 End as CreditAmount" & _
                        " From IBIT I,MonthlyTransactions M,BranchMaster B  " & _
                        " Where I.TrnDate = M.TrnDate And M.VoucherTakenFrom in(6) " & _
                        " And M.auto = I.DailyAuto And I.Status In(1,2)  " & _
                        " And M.AcNo = I.acno " & _
                        " And I.BranchCode = B.Code And I.Acno In(" & mAcno & ")" & _
                        " And I.TrnDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "'" & _
                        " Union All Select  " & _
                        " (Select * From (Select  Description from IBITDetails where  I.Acno = Acno)" & _
                        "Where RowNum<=1) as Description ," & _
                        " I.Acno as GLCode ," & _
                        " I.StatusDate As TrnDate,M.VoucherNumber," & _
                        " '' As OIORNo, CAST('' AS varchar(40)) As RespondBranch, " & _
                        " Cast(I.IBITNo As Varchar(15)) As RIORNo, I.StatusDate As RIORDate," & _
                        " CAST((Select  Cast(Code As  Varchar(15)) ||+ '-' || Name From BranchMaster Where RowNum<=1) AS Varchar(40)) As OriginBranch," & _
                        " Particulars,  Case when M.Crdr <= 3 then I.Amount Else 0 End as DebitAmount, " & _
                        " Case when M.Crdr > 3  then I.Amount Else 0 End as CreditAmount" & _
                        " From IBIT I , MonthlyTransactions M" & _
                        " Where I.StatusDate = M.TrnDate And  M.VoucherTakenFrom in(7) " & _
                        " And M.auto = I.DailyAuto And I.Status =2 And M.AcNo = I.acno" & _
                        " And I.Acno  In( " & mAcno & ") And I.StatusDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' "

                ' Oracle needs the union wrapped as a derived table inside CREATE TABLE AS; the
                ' statement itself is executed once, below, for either database.
                strQry = "Create Table  " & strTempTab & " As Select * FROM (" & strQry & ") TMP "
            Else
                strQry = "Select Description = (Select Top 1 Description from IBITDetails id where  I.ACNO = id.acno)," & _
                    "  GLCode = I.Acno," & _
                    "I.TrnDate,M.VoucherNumber," & _
                    " Cast(I.IBITNO As varchar(15)) As OIORNo, " & _
                    " Cast(I.BranchCode + '-' + B.Name as varchar(40)) As RespondBranch, '' As RIORNo," & _
                    " Cast(NULL As Datetime) As RIORDate,'' as OriginBranch,Particulars," & _
                    " DebitAmount= Case when M.Crdr > 3 then I.Amount Else 0 End,  " & _
                    " CreditAmount= Case when M.Crdr <= 3 then I.Amount Else 0 End" & _
                    " From IBIT I,MonthlyTransactions M,BranchMaster B  " & _
                    " Where I.TrnDate = M.TrnDate And M.VoucherTakenFrom in(6) " & _
                    " And M.auto = I.DailyAuto And I.Status In(1,2)  " & _
                    " And M.AcNo = I.acno " & _
                    " And I.BranchCode = B.Code And I.Acno In(" & mAcno & ")" & _
                    " And I.TrnDate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                    " Union All Select  " & _
                    "Description = (Select Top 1 Description from IBITDetails where  I.Acno = Acno)," & _
                    " GLCode = I.Acno ," & _
                    " I.StatusDate As TrnDate,M.VoucherNumber," & _
                    " '' As OIORNo, CAST('' AS varchar(40)) As RespondBranch, " & _
                    " Cast(I.IBITNo As Varchar(15)) As RIORNo, I.StatusDate As RIORDate," & _
                    " CAST((Select TOP 1 Cast(Code As  Varchar(15)) + '-' + Name From BranchMaster) AS Varchar(40)) As OriginBranch," & _
                    " Particulars,  DebitAmount=Case when M.Crdr <= 3 then I.Amount Else 0 End, " & _
                    " CreditAmount=Case when M.Crdr > 3  then I.Amount Else 0 End" & _
                    " From IBIT I , MonthlyTransactions M" & _
                    " Where I.StatusDate = M.TrnDate And  M.VoucherTakenFrom in(7) " & _
                    " And M.auto = I.DailyAuto And I.Status =2 And M.AcNo = I.acno" & _
                    " And I.Acno  In( " & mAcno & ") And I.StatusDate Between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' "

                ' On SQL Server the table is created from the union with SELECT INTO, so its
                ' columns take the query's names and order.
                strQry = "SELECT * INTO " & strTempTab & " FROM (" & strQry & ") TMP "
            End If
            ' One ExecuteQuery call serves both branches, each of which has left a complete
            ' table-creating statement in strQry.
            ExecuteQuery(strQry, True, 180)

            ' In second-half rows TrnDate holds StatusDate, so within each GLCode the two kinds of
            ' entry interleave by date and then by voucher number.
            strQry = "Select * FROM " & strTempTab & " Order by GLCode,TrnDate,VoucherNumber "
            mDataTable = OpenDataTable(strQry, "", True)

            If mDataTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If cReport.GetReport(11079, EnumClass.RptFileTypeEnum.Report, True) = True Then
                With cReport
                    .m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    CType(.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' Only mFromDate appears in the title; mToDate only bounds the query.
                    CType(.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "INTER OFFICE RECONCILIATION SCHEDULE AS ON LAST FRIDAY OF THE MONTH " & mFromDate.ToString("dd/MM/yyyy")
                End With
                GetDCBIBITRegister = cReport.m_Report
                blnData = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBIBITRegister", g_modName, True)
        Finally
            ' This drop follows the same rules as in DCBKGBNpaReport: it runs on every exit, and
            ' only once the table name has been set.
            If strTempTab.Trim.Length <> 0 Then DropTableExist(strTempTab, True)
        End Try

    End Function

    ''' <summary>
    ''' Each comma-separated part is trimmed and parsed as a Long with invariant culture, then
    ''' written back in canonical form, so " 101, 0205 ,+7" becomes "101,205,7". The output holds
    ''' only digits, minus signs and commas, which lets it sit unquoted inside IN(...).
    ''' </summary>
    Private Function BuildAcnoList(ByVal strAcnoList As String) As String
        Dim values As New System.Collections.Generic.List(Of String)
        ' Nothing is treated as an empty string, which splits into one empty part. That part fails
        ' to parse, so an empty or missing list throws instead of producing "IN()".
        For Each part As String In If(strAcnoList, "").Split(","c)
            Dim acno As Long
            ' NumberStyles.Integer allows surrounding whitespace and a leading sign but no
            ' thousands separators or decimals. "1,000" splits into "1" and "000", which both
            ' parse, whereas "12.5" throws.
            If Not Long.TryParse(part.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, acno) Then
                Throw New ArgumentException("Invalid account number list.", "mAcno")
            End If
            ' Duplicates are kept as given; in an IN list a repeated number changes nothing.
            values.Add(acno.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", values.ToArray())
    End Function

End Class
