''' <summary>
''' Loads a report layout by its report number for the report classes, which then fill
''' m_Report (data, text objects, formula fields) and hand it back.
''' </summary>
Public Class clsCallReport
    Inherits clsCommon

    ''' <summary>The report loaded by GetReport; an empty document until then.</summary>
    Public m_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
    ''' <summary>Report type of the loaded report, from the ReportType setting; 0 when it is not set.</summary>
    Public mByteReportType As Byte

    ''' <summary>Report numbers (the number ends the name).</summary>
    Public Enum REPORT_ID
        rptLoanBalanceRegister_10236 = 10236
    End Enum

    ''' <summary>
    ''' Loads report pReportId from the report folder (setting RPTPath) as &lt;RPTPath&gt;\&lt;pReportId&gt;.rpt
    ''' into a new m_Report and returns True. When the layout can't be loaded, False is returned and
    ''' m_Report stays as it was. pFileType and pOption are taken as the callers give them; they
    ''' do not change the load.
    ''' </summary>
    Public Function GetReport(ByVal pReportId As Integer, Optional ByVal pFileType As Enums.EnumClass.RptFileTypeEnum = 0, Optional ByVal pOption As Boolean = True) As Boolean
        Try
            Dim report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            report.Load(mRPTPath & pReportId & ".rpt")
            m_Report = report
            mByteReportType = CByte(Val(MReportType))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
