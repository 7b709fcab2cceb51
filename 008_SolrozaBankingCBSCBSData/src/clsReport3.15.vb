' Builds Crystal Reports documents for three banking registers: a security register from inline
' SQL, a family of NPA reports from the lanvovex_REPNPA stored procedure, and an NPA register read
' from a daily or monthly transaction table. Each function follows the same order. It loads a
' template by numeric id through clsCallReport.GetReport, fetches rows, and returns Nothing with
' its ByRef flag False when no rows come back. Otherwise it binds the data to the template's first
' database table and writes the page-header text objects, using the shared gStrRepHeader for the
' bank line. Each function rethrows failures through LANVOVEXError with its own name and
' g_modName.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Picks one of three SQL shapes. Two or more entries in SecurityType build a query filtered by
    ''' an IN list of security base codes. One entry, or none, builds a query with no base-code
    ''' filter, so a lone type value never reaches the SQL. In that case mChkUnMapped then chooses
    ''' between mapped and unmapped securities. Every shape limits SecurityId to FromSecno through
    ''' ToSecNo inclusive.
    ''' </summary>
    Public Function GetSecurityReg(ByRef blnData As Boolean, ByVal FromSecno As Integer, ByVal ToSecNo As Integer, ByVal mworkingdate As Date, ByVal SecurityType() As Integer, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mChkUnMapped As Short = 0, Optional ByVal mOrder As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As String
        Dim rsTemp As New DataTable
        Dim mRepObj As New clsCallReport
        Dim i As Int32

        Try
            ' When the template fails to load, rsTemp stays the empty table created above, so the
            ' row-count check below returns Nothing with blnData False.
            If mRepObj.GetReport(9186, RptFileTypeEnum.CrystalReport, True) Then
                If SecurityType.Length > 1 Then
                    ' The loop runs one pass past the last index, and that extra pass closes the
                    ' IN list with ")". OrElse short-circuits, so SecurityType(Length) is never
                    ' read. Example: {3, 0, 7} gives i=0 "in (3", i=1 skipped, i=2 ",7", i=3 ")",
                    ' producing "in (3,7)".
                    For i = 0 To SecurityType.Length
                        ' Zero entries are left out of the list, while the extra final pass always
                        ' enters so the parenthesis gets closed.
                        If i = SecurityType.Length OrElse SecurityType(i) <> 0 Then

                            If i = SecurityType.Length Then
                                strsql = strsql + ")"
                            ElseIf i = 0 Then
                                ' The first entry opens the SELECT. It drops security ids that
                                ' have an authorised TrnType 3 row in SecurityTrans, and drops
                                ' rows whose account Status is 9.
                                strsql = " SELECT  distinct " & GetIsNullForSQL() & "(sm.SecurityAmount,0) as SecurityAmount ," & GetIsNullForSQL() & "(sm.UsedAmount,0) as UsedAmount,   SD.BranchCode, SD.Acno,  SD.SecurityCode, SD.SecurityBaseCode, SD.SecurityType,  SD.Status, SD.SecurityId, AC.Name , p.name as SecurityName , am.clearbalance  ," & GetIsNullForSQL() & "(p.add1,'') as add1, " & GetIsNullForSQL() & " (p.add2,'') as add2," & GetIsNullForSQL() & " (p.add3,'') as add3,dm.depositamount,dm.DepositNumber,dm.Maturitydate,dm.accountno as SecurityAcNo, sm.mortgageNo  FROM SecurityData SD inner join securitymaster Sm  on sd.SecurityId = sm.SecurityId  and sd.BranchCode = sm.branchcode Left outer JOIN  Accounts AC ON SD.BranchCode = AC.BranchCode AND SD.Acno = AC.Acno  left outer join accountmaster am on am.acno=ac.acno  left outer join PropertySecMast p on p.securityid =  sd.securityid and p.securitybasecode = sd.securitybasecode  left outer join DepositSecMast dm on dm.securityid =  sd.securityid and dm.securitybasecode = sd.securitybasecode  where(" & GetIsNullForSQL() & "(SD.SecurityId, 0) <> 0) And " & GetIsNullForSQL() & "(AC.Status,0) <> 9  And SD.SecurityId Not In (Select SecurityId From SecurityTrans Where TrnType = 3 And Authorised = 1)  and SD.SecurityId between " & FromSecno & " and " & ToSecNo & " and SD.SecurityBaseCode in (" & SecurityType(i)
                            Else
                                strsql = strsql + "," & SecurityType(i)

                            End If


                        End If



                    Next i

                    ' Only the first type code decides ordering here: when it is 25 the rows sort
                    ' by mortgage number, otherwise no ORDER BY is added and mOrder has no effect
                    ' on this path.
                    If SecurityType(0) = 25 Then
                        strsql = strsql + " Order By sm.mortgageNo"
                    End If

                Else

                    ' With mChkUnMapped 0, SecurityData is joined to securitymaster and Accounts,
                    ' giving one row per security-to-account mapping. Both SecurityData and
                    ' account rows with Status 9 are excluded.
                    If mChkUnMapped = 0 Then
                        strsql = " SELECT  distinct " & GetIsNullForSQL() & "(sm.mortgageNo,0) as mortgageNo, " & GetIsNullForSQL() & "(sm.SecurityAmount,0) as SecurityAmount ," & GetIsNullForSQL() & "(sm.UsedAmount,0) as UsedAmount,   SD.BranchCode, SD.Acno,   SD.SecurityCode, SD.SecurityBaseCode, SD.SecurityType,    SD.Status, SD.SecurityId, AC.Name, p.name as SecurityName, am.clearbalance   ," & GetIsNullForSQL() & "(p.add1,'') as add1, " & GetIsNullForSQL() & " (p.add2,'') as add2," & GetIsNullForSQL() & " (p.add3,'') as add3,dm.depositamount,dm.DepositNumber,dm.Maturitydate,dm.accountno as SecurityAcNo   FROM SecurityData SD inner join securitymaster Sm  on sd.SecurityId = sm.SecurityId  and sd.BranchCode = sm.branchcode Left outer JOIN  Accounts AC ON SD.BranchCode = AC.BranchCode AND SD.Acno = AC.Acno   left outer join accountmaster am on am.acno=ac.acno   left outer join PropertySecMast p on p.securityid =  sd.securityid and p.securitybasecode = sd.securitybasecode   left outer join DepositSecMast dm on dm.securityid =  sd.securityid and dm.securitybasecode = sd.securitybasecode   where(" & GetIsNullForSQL() & "(SD.SecurityId, 0) <> 0)  And SD.SecurityId Not In (Select SecurityId From SecurityTrans Where TrnType = 3 And Authorised = 1)  And " & GetIsNullForSQL() & "(SD.Status,0) <> 9 And " & GetIsNullForSQL() & "(AC.Status,0) <> 9  and SD.SecurityId between " & FromSecno & " and " & ToSecNo & "  "
                    Else
                        ' The unmapped form reads securitymaster alone. It keeps only ids with no
                        ' SecurityData row whose Status differs from 9. Account columns are filled
                        ' with constants (0 and ''), so the template sees the same column names as
                        ' in the mapped form.
                        strsql = " SELECT  distinct " & GetIsNullForSQL() & "(SD.mortgageNo,0) as mortgageNo, " & GetIsNullForSQL() & "(sd.SecurityAmount,0) as SecurityAmount ," & GetIsNullForSQL() & "(sd.UsedAmount,0) as UsedAmount,  SD.BranchCode, 0 as Acno,   0 as SecurityCode, SD.SecurityBaseCode, 0 as SecurityType,   SD.Status, SD.SecurityId, '' as Name, p.name as SecurityName  , 0 as clearbalance ,  " & GetIsNullForSQL() & "(p.add1,'') as add1, " & GetIsNullForSQL() & " (p.add2,'') as add2," & GetIsNullForSQL() & " (p.add3,'') as add3,dm.depositamount,dm.DepositNumber,dm.Maturitydate,dm.accountno as SecurityAcNo   FROM securitymaster SD   left outer join PropertySecMast p on p.securityid =  sd.securityid and p.securitybasecode = sd.securitybasecode  left outer join DepositSecMast dm on dm.securityid =  sd.securityid and dm.securitybasecode = sd.securitybasecode  where(" & GetIsNullForSQL() & "(SD.SecurityId, 0) <> 0)  And SD.SecurityId Not In (Select SecurityId From SecurityTrans Where TrnType = 3 And Authorised = 1)  and SD.SecurityId between " & FromSecno & " and " & ToSecNo & "  and sd.securityid not in(select distinct securityid from securitydata Where " & GetIsNullForSQL() & "(Status,0) <> 9 ) "
                    End If
                    ' mOrder 1 sorts by security id, and any other value sorts by mortgage number.
                    If mOrder = 1 Then
                        strsql = strsql + " Order By sd.securityid "
                    Else
                        ' The mortgage number comes from sm in the mapped query and from the sd
                        ' alias of securitymaster in the unmapped one. Both select it as the
                        ' mortgageNo column, so the ORDER BY uses that selected name.
                        strsql = strsql + " Order By mortgageNo "
                    End If
                End If
                rsTemp = OpenDataTable(strsql, "", True)
            End If
            ' The query text is logged before the empty-result check, so a run that finds no rows
            ' is still recorded.
            AddToLog("GetSecurityReg", strsql)
            If rsTemp.Rows.Count = 0 Then
                blnData = False
                GetSecurityReg = Nothing
                Exit Function
            End If
            ' The title reads, for FromSecno 100 and ToSecNo 250, "Security Register : 100 To :
            ' 250  As On Date " followed by mworkingdate in the default date string form. If any
            ' named text object is missing from the template, the lookup throws and lands in the
            ' Catch.
            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Security Register" & " : " & FromSecno & " To : " & ToSecNo & "  As On Date " & mworkingdate
            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader

            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            ' This line uses the machine clock, not mworkingdate. "HH:mm" gives a 24-hour time
            ' such as 14:05.
            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text24"), TextObject).Text = "System Date : " & DateAndTime.Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            ' Data is bound after the header text is written. blnData turns True only once every
            ' step has succeeded.
            mRepObj.m_Report.Database.Tables(0).SetDataSource(rsTemp)
            blnData = True
            GetSecurityReg = mRepObj.m_Report

        Catch ex As Exception
            ' LANVOVEXError wraps the exception with the function name and module before it is
            ' thrown to the caller.
            Throw LANVOVEXError(ex, "GetSecurityReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs lanvovex_REPNPA and binds its result sets to the template chosen by intRep. It returns
    ''' Nothing, leaving blndata False, for an unknown intRep, a failed template load or an empty
    ''' first result set.
    ''' </summary>
    Public Function GetNpaReport_SP(ByRef blndata As Boolean, ByVal intRep As Integer, ByVal stAcno As Double, ByVal EndAcno As Double, ByVal Actype As Integer, ByVal Code As String, ByVal IntWithInte As Integer, ByVal dblStCustNo As Double, ByVal dblEnCustNo As Double, ByVal RCode As String, ByVal stDate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal mBranchCode As Long, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal CurrencyCode As String = "", Optional ByVal pTActype As Integer = 0, Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As ReportDocument = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim RepName As String = ""
        Dim mRepObj As clsCallReport
        Dim ds As DataSet
        Dim paramList() As SqlParameter
        Dim dttable, dtNpaReason, dtParams As DataTable
        Try
            ' blndata is cleared first, so any early exit or exception leaves it False.
            blndata = False
            mRepObj = New clsCallReport
            ' Each intRep value maps to a fixed template id. A False from GetReport ends the
            ' function with Nothing as its result.
            Select Case intRep

                Case 1
                    If mRepObj.GetReport(9023, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 2
                    If mRepObj.GetReport(9032, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 3
                    If mRepObj.GetReport(9033, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 4
                    If mRepObj.GetReport(9028, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 5
                    If mRepObj.GetReport(9035, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 6
                Case 7
                    If mRepObj.GetReport(9024, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 8
                    If mRepObj.GetReport(9025, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 9
                    If mRepObj.GetReport(9027, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 10
                    If mRepObj.GetReport(9029, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 11
                    If mRepObj.GetReport(9030, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 12
                    If mRepObj.GetReport(9031, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case 13
                    If mRepObj.GetReport(9044, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function
                Case Else
                    GetNpaReport_SP = Nothing
                    Exit Function
            End Select

            ' Fifteen slots, indexed 0 to 14. The same procedure is called for every report kind,
            ' with intRep passed as @intRep. The last parameter has ReturnValue direction and all
            ' the others are inputs.
            ReDim paramList(14)
            paramList(0) = GetDBParameterWithoutCMD("@intRep", System.Data.DbType.Int32, intRep, ParameterDirection.Input)
            paramList(1) = GetDBParameterWithoutCMD("@stAcno", System.Data.DbType.Int64, stAcno, ParameterDirection.Input)
            paramList(2) = GetDBParameterWithoutCMD("@EndAcno", System.Data.DbType.Int64, EndAcno, ParameterDirection.Input)
            paramList(3) = GetDBParameterWithoutCMD("@Actype", System.Data.DbType.Int32, Actype, ParameterDirection.Input)
            paramList(4) = GetDBParameterWithoutCMD("@Code", System.Data.DbType.String, Code, ParameterDirection.Input)
            paramList(5) = GetDBParameterWithoutCMD("@IntWithInte", System.Data.DbType.Int32, IntWithInte, ParameterDirection.Input)
            paramList(6) = GetDBParameterWithoutCMD("@dblStCustNo", System.Data.DbType.Int64, dblStCustNo, ParameterDirection.Input)
            paramList(7) = GetDBParameterWithoutCMD("@dblEnCustNo", System.Data.DbType.Int64, dblEnCustNo, ParameterDirection.Input)
            paramList(8) = GetDBParameterWithoutCMD("@stDate", System.Data.DbType.Date, stDate, ParameterDirection.Input)
            paramList(9) = GetDBParameterWithoutCMD("@EnDate", System.Data.DbType.Date, EnDate, ParameterDirection.Input)
            paramList(10) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.Date, WorkingDate, ParameterDirection.Input)
            paramList(11) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
            paramList(12) = GetDBParameterWithoutCMD("@CurrencyCode", System.Data.DbType.String, CurrencyCode, ParameterDirection.Input)
            paramList(13) = GetDBParameterWithoutCMD("@pTActype", System.Data.DbType.Int32, pTActype, ParameterDirection.Input)
            paramList(14) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

            ds = OpenDataSetWithStoredProc("lanvovex_REPNPA", paramList, 0)

            ' A missing DataSet, or one with no tables, ends the function with Nothing and blndata
            ' still False.
            If IsNothing(ds) = True OrElse ds.Tables.Count <= 0 Then
                GetNpaReport_SP = Nothing
                Exit Function
            End If

            dttable = ds.Tables(0)
            If IsNothing(dttable) = True OrElse dttable.Rows.Count <= 0 Then
                GetNpaReport_SP = Nothing
                Exit Function
            End If

            ' The first result set always feeds the main report table. Result sets at index 1 and
            ' 2 are optional and are bound to subreports per case below.
            mRepObj.m_Report.Database.Tables(0).SetDataSource(dttable)

            ' This second switch sets the title prefix and binds subreports. Cases 1 and 2 bind a
            ' reason or remarks subreport plus NPAParameter. Cases 4 and 9 bind only NPAReason,
            ' and case 13 binds the movement and days subreports. Each extra table is checked by
            ' ds.Tables.Count, and a missing one is bound as Nothing rather than read out of
            ' range.
            Select Case intRep
                Case 1
                    RepName = " NPA New Account Details Report For " & CurrencyCode & " Currency  "

                    If ds.Tables.Count > 1 Then
                        dtNpaReason = ds.Tables(1)
                    Else
                        dtNpaReason = Nothing
                    End If
                    ' This subreport name must exist in template 9023, or the lookup throws into
                    ' the Catch.
                    mRepObj.m_Report.Subreports("NPARemarks").Database.Tables(0).SetDataSource(dtNpaReason)

                    If ds.Tables.Count > 2 Then
                        dtParams = ds.Tables(2)
                    Else
                        dtParams = Nothing
                    End If
                    mRepObj.m_Report.Subreports("NPAParameter").Database.Tables(0).SetDataSource(dtParams)

                Case 2

                    RepName = " NPA Classification Report  "

                    If ds.Tables.Count > 1 Then
                        dtNpaReason = ds.Tables(1)
                    Else
                        dtNpaReason = Nothing
                    End If
                    mRepObj.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dtNpaReason)

                    If ds.Tables.Count > 2 Then
                        dtParams = ds.Tables(2)
                    Else
                        dtParams = Nothing
                    End If
                    mRepObj.m_Report.Subreports("NPAParameter").Database.Tables(0).SetDataSource(dtParams)


                Case 3
                    RepName = " NPA Query  Report  "
                Case 4
                    RepName = " NPA Alert Report  "
                    If ds.Tables.Count > 1 Then
                        dtNpaReason = ds.Tables(1)
                    Else
                        dtNpaReason = Nothing
                    End If
                    mRepObj.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dtNpaReason)

                Case 5
                    ' For Actype 10 and pTActype 20 the prefix becomes " NPA Front-End A/c Type
                    ' from  10  To 20 taken  ".
                    RepName = " NPA Front-End A/c Type from  " & Actype & "  To " & pTActype & " taken  "
                Case 6
                Case 7
                    RepName = " NPA Register Report  "
                Case 8
                    RepName = " Overdue Int Classification Report  "

                    ' IntWithInte is sent to the procedure and also drives the template. The value
                    ' 1 shows the second group footer, and any other value suppresses it.
                    If IntWithInte = 1 Then
                        mRepObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    Else
                        mRepObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                    End If

                Case 9
                    RepName = "NPA ReasonWise Report  "

                    If ds.Tables.Count > 1 Then
                        dtNpaReason = ds.Tables(1)
                    Else
                        dtNpaReason = Nothing
                    End If
                    mRepObj.m_Report.Subreports("NPAReason").Database.Tables(0).SetDataSource(dtNpaReason)

                Case 10
                    RepName = "NPA CustomerWise Report  "

                Case 11
                    RepName = " NPA Provision Trnasaction Report as on Date "
                Case 12
                    RepName = " NPA Provision Trnasaction Report  "
                Case 13
                    RepName = " NPA Movement Report  "

                    Dim dtNPAMovement, dtNPADays As DataTable

                    ' Table 1 holds movement rows and table 2 holds day rows. Each goes to its own
                    ' subreport, and whichever is absent is bound as Nothing.
                    If ds.Tables.Count > 1 Then
                        dtNPAMovement = ds.Tables(1)
                    Else
                        dtNPAMovement = Nothing
                    End If

                    If ds.Tables.Count > 2 Then
                        dtNPADays = ds.Tables(2)
                    Else
                        dtNPADays = Nothing
                    End If

                    mRepObj.m_Report.Subreports("rptNPAMovementSub").Database.Tables(0).SetDataSource(dtNPAMovement)
                    mRepObj.m_Report.Subreports("NpaDays").Database.Tables(0).SetDataSource(dtNPADays)

            End Select

            With mRepObj.m_Report
                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                ' The prefix is followed directly by "And From Date". For example, case 3 gives "
                ' NPA Query  Report  And From Date " followed by stDate, " To Date " with EnDate,
                ' and " As On Date " with WorkingDate.
                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = RepName & "And From Date " & stDate & " To Date " & EnDate & " As On Date " & WorkingDate
                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            End With
            ' blndata is set True only after every binding and header write has succeeded.
            blndata = True
            GetNpaReport_SP = mRepObj.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaReport_SP", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts whose transaction rows on dtSupdate pass the status, authorisation and type
    ''' filters. Each is shown with its closing balance for that date, split into NPA-class columns.
    ''' </summary>
    Public Function GetNewNPAReport(ByRef blnData As Boolean, ByVal dtSupdate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim rsTemp As New DataTable
        Dim mRepObj As New clsCallReport
        Dim strtabName As String

        Try
            ' The working date reads DailyTransactions, while any other date reads the month table
            ' named by GetTrnMonthTableName. For example, a dtSupdate one month before
            ' mworkingdate reads that earlier month's table.
            If dtSupdate <> mworkingdate Then
                strtabName = GetTrnMonthTableName(dtSupdate, True)
            Else
                strtabName = "DailyTransactions"
            End If
            ' Template 10135. A failed load goes to the Else branch below, which returns Nothing
            ' with blnData False.
            If mRepObj.GetReport(10135, RptFileTypeEnum.CrystalReport, True) Then

                ' Comma-joined tables act as inner joins, so an account without a matching
                ' transaction row and Balances row on dtSupdate is not listed. The CASE columns
                ' route the closing balance by NpaCode: 3 to SunSta, 4 to DouFull1, 5 to Loss, and
                ' any other code leaves all three 0. For example, NpaCode 4 with a closing balance
                ' of 5000 gives DouFull1 5000, with SunSta and Loss 0. The constant-zero columns
                ' fill template fields this query does not compute.
                strsql = " select   a.acno ,a.Name ,at.AlphaCode ,l.Amount as LimitAmt ,a.OpeningDate  ,ld.NextInstDate as DueDate,  b.ClosingBalance as BalAmt,0 as  BalAmt1,0 as BalAmt2,am.NPADate, " _
                & " case when am.NpaCode = 3 then b.ClosingBalance else 0 end as SunSta ,  " _
                & " case when am.NpaCode = 4 then b.ClosingBalance else 0 end as DouFull1,  " _
                & " 0 as DouFull3 ,0 as DoufullOver3,case when am.NpaCode = 5 then b.ClosingBalance else 0 end as Loss ,0 as interestAmt   ,InterestInd7 as  undebited,penalinterestind7 as UbPenInt " _
                & " from Accounts a ,AccountType at  ,LimitAccount l ,AccountMaster am ,Loandetails ld," & strtabName & " d,Balances b " _
                & " where a.actype = at.code  and a.acno = l.acno   and l.acno = am.acno and am.acno = a.acno and am.acno = ld.acno " _
                & " and d.acno = a.acno and d.TrnDate = '" & GetDateStringForSQL(dtSupdate, False) & "' and d.status <> 9 and d.Authorised = 1 and d.type < 26  and d.TrnDate = b.TrnDate and d.acno = b.acno  " _
                & " Order by a.acno "


                ' The query is logged before it runs, so the text is recorded even if execution
                ' throws.
                AddToLog("GetNewNPAReport", strsql)
                rsTemp = OpenDataTable(strsql, "", True)

                ' No qualifying rows means Nothing is returned, and blnData stays False.
                If rsTemp.Rows.Count = 0 Then
                    blnData = False
                    GetNewNPAReport = Nothing
                    Exit Function
                End If

                mRepObj.m_Report.Database.Tables(0).SetDataSource(rsTemp)


                ' The title carries only dtSupdate; mworkingdate serves only to choose the table.
                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "NPA Register as on date " & dtSupdate
                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader

                CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            Else
                blnData = False
                GetNewNPAReport = Nothing
                Exit Function
            End If

            ' Reached only after the template loaded, rows were found and the header was written.
            blnData = True
            GetNewNPAReport = mRepObj.m_Report
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewNPAReport", g_modName, True)
        End Try
    End Function

End Class
