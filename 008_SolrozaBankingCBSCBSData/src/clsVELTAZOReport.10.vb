' Two report helpers for account limits and bonds. GetLimit checks that the account exists in
' accountmaster, then totals sanctioned limit or drawing power from limitAccount rows still in
' force on a given date. GetDCBBondRegister picks one of two bond queries, binds the rows to a
' Crystal Reports template and fills its header text objects. Both build SQL text from their
' arguments and read it through OpenDataTable, with date and null-handling syntax from the
' inherited helpers.
Option Strict Off
Option Explicit On

Imports System.text
Partial Public Class clsVELTAZOReport
    Inherits clsCommon


    ''' <summary>
    ''' Returns 0 when the account number is not in accountmaster; otherwise it returns a sum over
    ''' that account's limitAccount rows.
    ''' </summary>
    Public Function GetLimit(ByRef iAcno As Long, ByRef iLimitDrPwrOption As Short, ByVal mWorkingDate As Date, Optional ByRef ForDate As Object = Nothing) As Double

        Dim DT As New DataTable
        Dim strSQL As String = "Select * from accountmaster where acno = " & iAcno
        DT = OpenDataTable(strSQL, DT, "", True)

        With DT

            If .Rows.Count = 0 Then
                GetLimit = 0
            Else

                ' ForDate is ByRef, so when the caller omits it or passes Nothing, the caller's
                ' variable is set to the working date.
                If IsNothing(ForDate) Then
                    ForDate = mWorkingDate
                End If

                ' Option 1 sums Amount (the limit); any other value sums drawingpower. Each filter
                ' keeps only rows whose renewal, document renewal and stock renewal dates are null
                ' or not earlier than ForDate, with status other than 9 and authorised = 0. For
                ' example, rows of 50000 and 25000 give 75000, but a row whose RenewalDate is
                ' before ForDate is left out.
                If iLimitDrPwrOption = 1 Then
                    ' The null-replacement function wraps SUM so an account with no qualifying
                    ' rows yields 0 rather than a null.
                    strSQL = "select " & GetIsNullForSQL() & "(sum(Amount),0) as Limit from limitAccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(ForDate, False) & "') and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(ForDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(ForDate, False) & "') and status <> 9 and authorised=0 and acno = " & iAcno
                Else
                    strSQL = "select " & GetIsNullForSQL() & "(sum(drawingpower),0) as DrawingPower from limitAccount where (RenewalDate is null or RenewalDate>='" & GetDateStringForSQL(ForDate, False) & "') and (docrenewalDate is null or docrenewalDate >='" & GetDateStringForSQL(ForDate, False) & "') and (stockrenewalDate is null or stockrenewalDate >='" & GetDateStringForSQL(ForDate, False) & "') and status<>9 and authorised=0 and acno = " & iAcno
                End If

                ' The account lookup rows are cleared before the same table is passed for the
                ' limit query.
                .Clear()
                DT = OpenDataTable(strSQL, DT, "", True)

                ' The aggregate query always returns one row, so the first cell holds the total.
                GetLimit = CDbl(.Rows(0)(0))
            End If
        End With

        DT.Clear()
        DT = Nothing

    End Function

    Public Function GetDCBBondRegister(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mReport As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport
        Dim dt As New DataTable
        Dim strSql As String
        Try
            'Report 1 : Higher Duration Bond
            If mReport = 1 Then
                strSql = "select c.alphacode,a.Name,a.acno as AccountNo,b.bonddate,b.*,c.accountname,a.operator, a.supervisor, (select " & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, "", " Top 1 ") & " bondno from limitAccount where acno=a.acno " & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, " and RowNum<=1", "") & ") as bondno  " & _
                " From Accounts A, ShareStockSecurity B,AccountType C    " & _
                " Where A.acno = B.acno And A.AcType = C.Code And A.Status <> 9 and " & _
                "A.AcNo between  " & mFromAcno & " and " & mToAcno & " and B.BondMatDate BetWeen '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' and sharetype = 3 order by c.code,bondno"
            Else
                ' Part II reads active limit rows on active accounts whose bond sanction date
                ' falls in the period. Both queries sort by account type code, then bond number.
                strSql = "Select A.AcNo as AcNo,C.AlphaCode,b.BondNo,b.BondSancDt, b.BondEffDate , b.BondExpDt,  a.Name, b.LimitNumber as  limitno, b.Amount as Limit, b.SanctionDate as limitdate,  b.operator, b.Supervisor,c.accountname   From Accounts A,LimitAccount B,AccountType C    Where a.acno = b.acno And a.AcType = C.Code And a.Status <> 9 And b.Status <> 9  and  B.AcNo between " & mFromAcno & " and " & mToAcno & " And B.BondSancDt between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by c.code,bondno"
            End If
            dt = OpenDataTable(strSql, "", True)

            ' When no rows come back, or the template fails to load, the function returns Nothing
            ' and blnData is left as the caller passed it.
            If dt.Rows.Count > 0 Then  'Data Exist

                If mReport = 1 Then
                    'Report 1 : Higher Duration Bond

                    If objCall.GetReport(11099, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then

                        ' The query rows become the data source of the template's first table. The
                        ' text objects below show the period as dd/MM/yyyy, the branch header, the
                        ' user / terminal pair and the caller's selection text.
                        objCall.m_Report.Database.Tables.Item(0).SetDataSource(dt)

                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bond Register Part I- Period From :" & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle

                        'Report 1 : Higher Duration Bond 
                        GetDCBBondRegister = objCall.m_Report
                        blnData = True
                    End If

                Else

                    'Report 2 : Limit exceeded Bond
                    If objCall.GetReport(11100, Enums.EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then

                        objCall.m_Report.Database.Tables.Item(0).SetDataSource(dt)

                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bond Register Part II- Period From :" & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle

                        'Report 2 : Limit exceeded Bond 
                        GetDCBBondRegister = objCall.m_Report
                        blnData = True
                    End If

                End If

            End If
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method and module names.
            Throw LANVOVEXError(ex, "GetDCBBondRegister", g_modName, True)
        End Try
    End Function


End Class
