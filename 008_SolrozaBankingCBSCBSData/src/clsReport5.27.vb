' Builds the average balance report as a Crystal report document and reports through the ByRef
' flag whether any data was produced. The report template is loaded first, then a stored procedure
' fills a temporary table whose name is made up per call. Up to five balance bands are then
' written into that table by separate updates, and rows left in group 0 are deleted. The table is
' read back, sorted by band and balance, and dropped before the rows are bound to the report and
' its header and footer texts are set.
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class clsReport5
    Inherits clsCommon
#Region "Report Screen"

    Public Function GetAverageBalRep(ByRef BlnDataChk As Boolean, ByVal dblSAcNo As Double, ByVal dblEAcNo As Double, ByVal Stdate As Date, ByVal EnDate As Date, ByVal strFromCurrency As String, ByVal dblDicgAmt1 As Double, ByVal dblDicgAmt2 As Double, ByVal dblDicgAmt3 As Double, ByVal dblDicgAmt4 As Double, ByVal dblDicgAmt5 As Double, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal bytBaseType As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oCallReport As New clsCallReport
        Dim mTempTableName As String = ""
        Dim mPrmArr() As SqlParameter, dtTemp As DataTable
        Dim strSQL As String = ""
        Dim strInsterstUnder As String = ""
        Dim strGrpDes As String = ""

        ' Report 9015 must load before any database work; if it fails, the flag is cleared and
        ' Nothing is returned without creating a table.
        If oCallReport.GetReport(9015, RptFileTypeEnum.Crystal, True) = False Then
            BlnDataChk = False
            Return Nothing
        End If
        VB.Randomize()
        Dim TStamp As Date = Now
        ' The name is "tmpAvgBal", then the hour, minute and second in 12-hour form, then a random
        ' 0–999. For example, at 02:15:07 with Rnd giving 0.4567, the name is tmpAvgBal021507456.
        ' This name links the procedure call, the updates, the select and the drop.
        mTempTableName = "tmpAvgBal" & TStamp.ToString("hhmmss") & Int(Rnd() * 1000)

        Dim Arr(5, 3) As Object
        Arr(0, 3) = dblSAcNo : Arr(1, 3) = dblEAcNo : Arr(2, 3) = GetDateStringForSQL(Stdate, False) : Arr(3, 3) = GetDateStringForSQL(EnDate, False)
        Arr(4, 3) = strFromCurrency : Arr(5, 3) = mTempTableName
        Arr(0, 0) = "@FromAcno" : Arr(1, 0) = "@ToAcno" : Arr(2, 0) = "@FromDate" : Arr(3, 0) = "@ToDate"
        Arr(4, 0) = "@BaseCurrency" : Arr(5, 0) = "@TmpTableName"
        ' The Oracle path passes only the six range, currency and table-name values. Branch code
        ' and base type are sent only on the other path.
        If DBType = DataBaseTypeEnum.Oracle Then
            Dim cmd As New OracleClient.OracleCommand
            cmd.Connection = DirectCast(getConnObj, OracleClient.OracleConnection)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "vstlspCalc_Avg_Bal"
            cmd.Parameters.Add("FromAcNo", OracleClient.OracleType.Number).Value = dblSAcNo
            cmd.Parameters.Add("ToAcNo", OracleClient.OracleType.Number).Value = dblEAcNo
            cmd.Parameters.Add("FromDate", OracleClient.OracleType.DateTime).Value = Stdate
            cmd.Parameters.Add("ToDate", OracleClient.OracleType.DateTime).Value = EnDate
            cmd.Parameters.Add("BaseCurrency", OracleClient.OracleType.VarChar).Value = strFromCurrency
            cmd.Parameters.Add("TmpTableName", OracleClient.OracleType.VarChar).Value = mTempTableName
            cmd.ExecuteNonQuery()
        Else
            ' Nine slots are used: six inputs, a return value, the branch code and the base type.
            ReDim mPrmArr(8)
            mPrmArr(0) = GetDBParameterWithoutCMD("@FromAcno", System.Data.DbType.Double, dblSAcNo, ParameterDirection.Input)
            mPrmArr(1) = GetDBParameterWithoutCMD("@ToAcno", System.Data.DbType.Double, dblEAcNo, ParameterDirection.Input)
            mPrmArr(2) = GetDBParameterWithoutCMD("@FromDate", System.Data.DbType.DateTime, Stdate, ParameterDirection.Input)
            mPrmArr(3) = GetDBParameterWithoutCMD("@ToDate", System.Data.DbType.DateTime, EnDate, ParameterDirection.Input)
            mPrmArr(4) = GetDBParameterWithoutCMD("@BaseCurrency", System.Data.DbType.String, strFromCurrency, ParameterDirection.Input)
            mPrmArr(5) = GetDBParameterWithoutCMD("@TmpTableName", System.Data.DbType.String, mTempTableName, ParameterDirection.Input)
            mPrmArr(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
            mPrmArr(7) = GetDBParameterWithoutCMD("@Branchcode", System.Data.DbType.String, mBranchCode, ParameterDirection.Input)
            mPrmArr(8) = GetDBParameterWithoutCMD("@Basetype", System.Data.DbType.String, bytBaseType, ParameterDirection.Input)

            dtTemp = OpenDataTableWithStoredProc("vstlspCalc_Avg_Bal", mPrmArr, False, 0, True)
        End If

        If dblDicgAmt1 > 0 Then
            strGrpDes = "<=" & dblDicgAmt1
            ' Amounts go into the WHERE clause with InvariantCulture so the SQL always gets a
            ' period as the decimal separator. The grpdescr text uses default formatting.
            strSQL = "update " & mTempTableName & " set grpid=1,grpdescr='" & strGrpDes & "' where avgbalance <=" & dblDicgAmt1.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExecuteQuery(strSQL, True, 180)
        End If
        If dblDicgAmt2 > 0 Then
            ' Each band's lower bound is the previous amount. With amounts 1000 and 5000 and the
            ' rest 0, band 1 is <=1000 and band 2 is >1000 and <=5000. Balances above 5000 get no
            ' update. If amount 1 is 0, band 1 is skipped and band 2 starts above 0.
            strGrpDes = ">" & dblDicgAmt1 & " and <=" & dblDicgAmt2
            strSQL = "update " & mTempTableName & " set grpid=2,grpdescr='" & strGrpDes & "' where avgbalance >" & dblDicgAmt1.ToString(System.Globalization.CultureInfo.InvariantCulture) & " and avgbalance<=" & dblDicgAmt2.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExecuteQuery(strSQL, True, 180)
        End If
        ' The band updates run in order 1 to 5, and each band is used only when its own amount is
        ' above zero.
        If dblDicgAmt3 > 0 Then
            strGrpDes = ">" & dblDicgAmt2 & " and <=" & dblDicgAmt3
            strSQL = "update " & mTempTableName & " set grpid=3,grpdescr='" & strGrpDes & "' where avgbalance >" & dblDicgAmt2.ToString(System.Globalization.CultureInfo.InvariantCulture) & " and avgbalance<=" & dblDicgAmt3.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExecuteQuery(strSQL, True, 180)
        End If
        If dblDicgAmt4 > 0 Then
            strGrpDes = ">" & dblDicgAmt3 & " and <=" & dblDicgAmt4
            strSQL = "update " & mTempTableName & " set grpid=4,grpdescr='" & strGrpDes & "' where avgbalance >" & dblDicgAmt3.ToString(System.Globalization.CultureInfo.InvariantCulture) & " and avgbalance<=" & dblDicgAmt4.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExecuteQuery(strSQL, True, 180)
        End If
        If dblDicgAmt5 > 0 Then
            strGrpDes = ">" & dblDicgAmt4 & " and <=" & dblDicgAmt5
            strSQL = "update " & mTempTableName & " set grpid=5,grpdescr='" & strGrpDes & "' where avgbalance >" & dblDicgAmt4.ToString(System.Globalization.CultureInfo.InvariantCulture) & " and avgbalance<=" & dblDicgAmt5.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExecuteQuery(strSQL, True, 180)
        End If

        ' Rows that no band update moved away from group 0 are dropped here, so they never reach
        ' the report.
        strSQL = "delete from " & mTempTableName & " where grpid=0"
        ExecuteQuery(strSQL, True, 180)

        ' Sorting by grpid and then avgbalance gives the report its rows in band order, ascending
        ' by balance within each band.
        strSQL = "select alphacode,branchcode,acno,customernumber,name,currencycode,openingbalance,clearbalance,avgbalance,grpid,grpdescr from " & mTempTableName & " order by grpid,avgbalance"
        dtTemp = OpenDataTable(strSQL, "", True)
        AddToLog("GetAverageBalRep", strSQL)
        ' The table is dropped once its rows are in dtTemp, so the report depends only on the
        ' in-memory table.
        DropTableExist(mTempTableName, True)
        ' If no row fell into any band, the flag is cleared and Nothing is returned.
        If dtTemp.Rows.Count <= 0 Then
            BlnDataChk = False
            Return Nothing
        End If
        With oCallReport.m_Report
            ' All selected columns are bound to the report's first table.
            .Database.Tables(0).SetDataSource(dtTemp)

            ' Any missing report object or failed cast stops the remaining text assignments
            ' without an error, and the report is still returned.
            Try
                CType(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Average Balance Reprot for Date between " & Stdate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & " As On  Date " & mWorkingDate

                'Header
                CType(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                'Footer
                CType(oCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mWorkingDate
                CType(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Userid & " / " & TerminalId

            Catch ex As Exception

            End Try

        End With

        ' The loaded report document is returned with the flag set to True.
        GetAverageBalRep = oCallReport.m_Report
        BlnDataChk = True
        Return GetAverageBalRep
    End Function
#End Region
End Class
