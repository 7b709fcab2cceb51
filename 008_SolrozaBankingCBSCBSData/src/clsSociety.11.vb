' Builds the surety register report for loans as a Crystal Reports document covering sureties
' whose customer numbers fall in a given range for one branch. It queries surety, account and
' customer tables, and sums the active limit amounts per loan account. The rows are bound to the
' report, and its title, branch header, user and selection text boxes are filled in. Callers get
' the report back, or Nothing when no row matches or the report file cannot be loaded.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsSociety
    Inherits clsCommon

    Function DCBSuretyForLoanReport(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal BranchCode As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mStrSql As String
        Dim mReport As clsCallReport = New clsCallReport
        Dim tblData As DataTable = New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Each row pairs a surety customer with a loan account they guarantee, and loan
                ' totals that account's limitAccount amounts. Rows with status 9 are left out, and
                ' a null status counts as 0, so those rows are kept. The customer range is
                ' inclusive at both ends.
                mStrSql = "select b.CustNo as Custno,cu.Name as sName,0 as AnnualIncome,  0 as PropertyWorth,d.Customernumber as LCustno,   " _
                         & " c.Alphacode,a.acno as SAcno,  d.Name as CustName, loan=(select sum(Amount) from limitAccount where  " _
                         & "acno=d.acno and " & GetIsNullForSQL() & "(status,0)<>9),  d.closingdate  from suretyMaster b,SuretyAccount a,AccountType c,Accounts d   " _
                         & ", Customer cu Where cu.code = b.custno and  b.auto=a.suretycode and d.actype = c.code  and a.acno=d.acno and " _
                         & " b.CustNo between " & mFromNo & " and " & mToNo & " and b.branchcode = " & BranchCode & " order by d.custno"

            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                mStrSql = " select b.CustNo as Custno,cu.Name as sName,0 as AnnualIncome,  0 as PropertyWorth,d.Customernumber as LCustno,   "
                mStrSql = mStrSql & " c.Alphacode,a.acno as SAcno,  d.Name as CustName, (select sum(Amount) from limitAccount where  "
                mStrSql = mStrSql & " acno=d.acno and  NVL (status,0)<>9) AS loan,  d.closingdate  from suretyMaster b,SuretyAccount a,AccountType c,Accounts d   "
                mStrSql = mStrSql & " , Customer cu Where cu.code = b.custno and  b.auto=a.suretycode and d.actype = c.code  and a.acno=d.acno  "

                mStrSql = mStrSql & " and b.CustNo between " & mFromNo & " and " & mToNo & "  "
                mStrSql = mStrSql & " and b.branchcode = " & BranchCode & "  "
                mStrSql = mStrSql & " order by B.custno "
            End If

            tblData = OpenDataTable(mStrSql, "", True)

            ' With no rows the function returns Nothing without touching blnData, so the caller's
            ' flag keeps whatever it held.
            If tblData.Rows.Count <= 0 Then Return Nothing
            ' If the report cannot be loaded, the function ends with its default Nothing and
            ' blnData stays unchanged.
            If mReport.GetReport(ReportId.SurityForLoanReport, EnumClass.RptFileTypeEnum.Reports, True) = True Then
                mReport.m_Report.Database.Tables(0).SetDataSource(tblData)
                CType(mReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Surety Register For Loan As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(mReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' Doubles concatenate as written, so 100 and 250 give "Customer No Between 100 -
                ' 250".
                CType(mReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Customer No Between " & mFromNo & " - " & mToNo
                DCBSuretyForLoanReport = mReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Every failure is rethrown as the exception built by basGen.LANVOVEXError, tagged
            ' with this function's name.
            Throw basGen.LANVOVEXError(ex, "DCBSuretyForLoanReport", g_modName, True)
        Finally
        End Try
    End Function

End Class
