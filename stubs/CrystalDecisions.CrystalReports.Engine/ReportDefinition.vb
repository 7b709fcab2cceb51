' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.

''' <summary>
''' The layout side of a report: areas, their sections, and the report objects in them. One
''' report object of a name is kept for the whole report, so a text object set through
''' Areas(..).Sections(..).ReportObjects("txtX") reads back from ReportObjects("txtX") too; the
''' same holds for sections by name.
''' </summary>
Public Class ReportDefinition

    Private ReadOnly mReportObjects As ReportItems(Of TextObject)
    Private ReadOnly mSections As ReportItems(Of Section)
    Private ReadOnly mAreas As ReportItems(Of Area)

    Friend Sub New()
        mReportObjects = New ReportItems(Of TextObject)(Function(name) New TextObject(name), Function(i) "Text" & (i + 1))
        mSections = New ReportItems(Of Section)(Function(name) New Section(name, Me), Function(i) "Section" & (i + 1))
        mAreas = New ReportItems(Of Area)(Function(name) New Area(name, Me), Function(i) "Area" & (i + 1))
    End Sub

    ''' <summary>
    ''' Every report object of the report. The stand-in makes each one, on its first lookup by
    ''' name, as a text object.
    ''' </summary>
    Public ReadOnly Property ReportObjects() As ReportItems(Of TextObject)
        Get
            Return mReportObjects
        End Get
    End Property

    Public ReadOnly Property Sections() As ReportItems(Of Section)
        Get
            Return mSections
        End Get
    End Property

    Public ReadOnly Property Areas() As ReportItems(Of Area)
        Get
            Return mAreas
        End Get
    End Property
End Class

''' <summary>An area of the layout (page header, detail ...), holding sections.</summary>
Public Class Area

    Private ReadOnly mName As String
    Private ReadOnly mSections As ReportItems(Of Section)
    Private ReadOnly mAreaFormat As New AreaFormat

    ''' <summary>
    ''' Sections of an area are the report's sections: section 0 of "PageHeaderArea1" is
    ''' "PageHeaderSection1", section n after it "PageHeaderSection1_n".
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal definition As ReportDefinition)
        mName = name
        Dim first As String = Strings.Replace(name, "Area", "Section", Compare:=CompareMethod.Text)
        mSections = New ReportItems(Of Section)(Function(sectionName) definition.Sections(sectionName),
            Function(i) If(i = 0, first, first & "_" & i))
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Sections() As ReportItems(Of Section)
        Get
            Return mSections
        End Get
    End Property

    Public ReadOnly Property AreaFormat() As AreaFormat
        Get
            Return mAreaFormat
        End Get
    End Property
End Class

''' <summary>A section of the layout, holding report objects.</summary>
Public Class Section

    Private ReadOnly mName As String
    Private ReadOnly mKind As AreaSectionKind
    Private ReadOnly mReportObjects As ReportItems(Of TextObject)
    Private ReadOnly mSectionFormat As New SectionFormat

    Friend Sub New(ByVal name As String, ByVal definition As ReportDefinition)
        mName = name
        For Each kind As AreaSectionKind In [Enum].GetValues(GetType(AreaSectionKind))
            If name.StartsWith(kind.ToString(), StringComparison.OrdinalIgnoreCase) Then mKind = kind
        Next
        mReportObjects = New ReportItems(Of TextObject)(Function(objectName) definition.ReportObjects(objectName),
            Function(i) name & "Text" & (i + 1))
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>Taken from the beginning of the name ("DetailSection1" is Detail); 0 for none.</summary>
    Public ReadOnly Property Kind() As AreaSectionKind
        Get
            Return mKind
        End Get
    End Property

    Public ReadOnly Property ReportObjects() As ReportItems(Of TextObject)
        Get
            Return mReportObjects
        End Get
    End Property

    Public ReadOnly Property SectionFormat() As SectionFormat
        Get
            Return mSectionFormat
        End Get
    End Property
End Class

Public Class AreaFormat
    Public Property EnableSuppress As Boolean
End Class

Public Class SectionFormat
    Public Property EnableSuppress As Boolean
    Public Property EnableSuppressIfBlank As Boolean
    Public Property EnableNewPageAfter As Boolean
End Class
