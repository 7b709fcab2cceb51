' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.

''' <summary>The data side of a report: its formula fields and group selection formula.</summary>
Public Class DataDefinition

    Private ReadOnly mFormulaFields As New ReportItems(Of FormulaFieldDefinition)(
        Function(name) New FormulaFieldDefinition(name), Function(i) "Formula" & (i + 1))

    Friend Sub New()
    End Sub

    Public ReadOnly Property FormulaFields() As ReportItems(Of FormulaFieldDefinition)
        Get
            Return mFormulaFields
        End Get
    End Property

    Public Property GroupSelectionFormula As String = ""
End Class

''' <summary>A formula field: Text is the formula the code sets.</summary>
Public Class FormulaFieldDefinition

    Private ReadOnly mName As String

    Friend Sub New(ByVal name As String)
        mName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public Property Text As String = ""
End Class

''' <summary>The tables the report reads its rows from.</summary>
Public Class Database

    Private ReadOnly mTables As New ReportItems(Of Table)(Function(name) New Table(name), Function(i) "Table" & (i + 1))

    Friend Sub New()
    End Sub

    Public ReadOnly Property Tables() As ReportItems(Of Table)
        Get
            Return mTables
        End Get
    End Property
End Class

''' <summary>A table of the report; SetDataSource gives it its rows.</summary>
Public Class Table

    Private ReadOnly mName As String
    Private mDataSource As Object

    Friend Sub New(ByVal name As String)
        mName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>Keeps the data (DataSet, DataView or any IEnumerable) as given; a DataTable's rows are
    ''' taken in here, as the engine takes them (callers clear their table after).</summary>
    Public Sub SetDataSource(ByVal val As Object)
        mDataSource = If(TypeOf val Is System.Data.DataTable, DirectCast(val, System.Data.DataTable).Copy(), val)
    End Sub

    ''' <summary>The data given to SetDataSource; Nothing before.</summary>
    Public ReadOnly Property DataSource() As Object
        Get
            Return mDataSource
        End Get
    End Property
End Class
