' Builds a Crystal Reports document that lists active limit accounts for customers whose group
' code falls in a given range, with each group's limit, the sanction and renewal dates, the limit
' amount and the clear balance. The method loads report 13665, runs one SQL query and binds its
' rows to the report's first table. It then fills the header text objects and uses blndata to tell
' the caller whether any rows were found.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports LanvovexCKBarcode128
Imports System.Transactions
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Text
Imports System.Web.UI
Imports Solroza.Banking.CBS.Functions
Imports System.Web.UI.WebControls
Imports System.Web
Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing when the report cannot be loaded or the query finds no rows, and blndata is
    ''' left untouched if the report fails to load.
    ''' </summary>
    Public Function GetGroupBorrowerExposureLimitReport(ByRef blndata As Boolean, ByVal fromGroupNo As Integer, ByVal toGroupNo As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objrep As New clsCallReport
        Dim dtTemp As DataTable
        Dim sSQL As New System.Text.StringBuilder
        Dim l_strISNull As String = GetIsNullForSQL()
        Try
            If objrep.GetReport(13665, RptFileTypeEnum.CrystalReport, True) = True Then
                ' BETWEEN makes the range inclusive, so groups 3 to 5 select codes 3, 4 and 5,
                ' while a from value above the to value matches nothing. Rows with status 9 are
                ' dropped, and a null status counts as 0, so those rows are kept.
                sSQL.Append(" select cg.code,cg.description,cg.grouplimit,a.customernumber,a.acno,a.name,la.sanctiondate,la.renewaldate,la.amount,am.clearbalance from " & _
                " accounts a inner join customer c on a.customernumber = c.code and  " & l_strISNull & "(a.status,0) <> 9  and " & _
                l_strISNull & "(c.status,0) <> 9  inner join CustomerGroupMaster cg on c.groupno = cg.code and cg.code between " & _
                fromGroupNo & " and " & toGroupNo & " inner join accountmaster am on a.acno  = am.acno " & _
                " inner join limitaccount la on a.acno = la.acno and " & l_strISNull & "(la.status,0) <> 9  order by cg.code ")
                dtTemp = OpenDataTable(sSQL.ToString, "", True)
                AddToLog("GroupBorrowerExposureLimitRep", sSQL.ToString)
                If dtTemp.Rows.Count > 0 Then
                    objrep.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                    ' Header failures, such as a missing text object, are swallowed so the bound
                    ' report is still returned.
                    Try
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Individual / Group Borrowers  Exposure Limit  Report for Group No "
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(objrep.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return objrep.m_Report
                End If
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Any failure in loading or querying is wrapped with the method and module names and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetGroupBorrowerExposureLimitReport", g_modName, True)
        End Try
        Return Nothing
    End Function

End Class
