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

End Class
