' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.

''' <summary>An object placed on the layout.</summary>
Public MustInherit Class ReportObject

    Private ReadOnly mName As String
    Private ReadOnly mObjectFormat As New ObjectFormat

    Protected Sub New(ByVal name As String)
        mName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public MustOverride ReadOnly Property Kind() As ReportObjectKind

    ''' <summary>Distance from the left edge of the section.</summary>
    Public Property Left As Integer

    Public ReadOnly Property ObjectFormat() As ObjectFormat
        Get
            Return mObjectFormat
        End Get
    End Property
End Class

''' <summary>A text object: Text is what the report shows there.</summary>
Public Class TextObject
    Inherits ReportObject

    Friend Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Public Property Text As String = ""

    Public Overrides ReadOnly Property Kind() As ReportObjectKind
        Get
            Return ReportObjectKind.TextObject
        End Get
    End Property
End Class

Public Class ObjectFormat
    Public Property EnableSuppress As Boolean
    Public Property CssClass As String
End Class
