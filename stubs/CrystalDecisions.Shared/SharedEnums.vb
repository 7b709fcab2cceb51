' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.Shared), not the real one.
' It holds only the names the project's code uses; nothing here renders, prints or connects.

''' <summary>
''' Kind of a report section. The stand-in works it out from the section's name (the callers
''' name areas and sections "PageHeaderArea1", "DetailSection1" ...); a name with none of these
''' beginnings gives 0, no kind.
''' </summary>
Public Enum AreaSectionKind
    ReportHeader = 1
    PageHeader = 2
    GroupHeader = 3
    Detail = 4
    GroupFooter = 5
    PageFooter = 6
    ReportFooter = 7
End Enum

''' <summary>Kind of a report object. The stand-in makes text objects only.</summary>
Public Enum ReportObjectKind
    TextObject = 1
    SubreportObject = 2
End Enum

''' <summary>Format of ReportDocument.ExportToDisk.</summary>
Public Enum ExportFormatType
    HTML40 = 1
End Enum

''' <summary>
''' Named only by an Imports line of the project (clsReport4.31.vb); no member is used.
''' </summary>
Public Class TableLogOnInfo
End Class
