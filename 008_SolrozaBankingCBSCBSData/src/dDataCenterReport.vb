Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Public Class dDataCenterReport
    Inherits DataCommon

    Private Const gmodName As String = "dDataCenterReport"

    Public mByteReportType As Byte
    Public m_Report As ReportDocument = New ReportDocument
    Private mBrTeleNo1 As String, mBrTeleNo2 As String
    Private mvarReportId As Long, strDCRPTPath As String
    ''' <summary>
    ''' The report path is read once here from the DATACTRRPTPATH app setting. If the key is
    ''' missing, the path is Nothing.
    ''' </summary>
    Sub New()
        MyBase.New()

        'get the report path
        strDCRPTPath = System.Configuration.ConfigurationManager.AppSettings("DATACTRRPTPATH")

    End Sub

    ''' <summary>
    ''' Loads report pReportId as &lt;path&gt;\&lt;pReportId&gt;.rpt into a new m_Report and returns True; the path is
    ''' pRptPath when given, else the DATACTRRPTPATH setting. When the layout can't be loaded, False is
    ''' returned and m_Report stays as it was. pFileType and pOption are taken as the callers give them.
    ''' </summary>
    Public Function GetReport(ByVal pReportId As Integer, ByVal pFileType As Enums.EnumClass.RptFileTypeEnum, ByVal pRptPath As String, Optional ByVal pOption As Boolean = True) As Boolean
        Try
            Dim report As New ReportDocument
            report.Load(If(pRptPath <> "", pRptPath, strDCRPTPath) & "\" & pReportId & ".rpt")
            m_Report = report
            mvarReportId = pReportId
            mByteReportType = CByte(Val(System.Configuration.ConfigurationManager.AppSettings("ReportType")))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
