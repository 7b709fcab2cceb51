' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.
' It renders and prints nothing: a document keeps what the code gives it, so that a caller can read
' back what the report would show (FileName, DataSource, text objects, formula fields, subreports).

''' <summary>A report, or a subreport of one.</summary>
Public Class ReportDocument

    Private mFileName As String
    Private ReadOnly mName As String
    Private ReadOnly mIsSubreport As Boolean
    Private ReadOnly mReportDefinition As New ReportDefinition
    Private ReadOnly mDataDefinition As New DataDefinition
    Private ReadOnly mDatabase As New Database
    Private ReadOnly mSubreports As New ReportItems(Of ReportDocument)(
        Function(name) New ReportDocument(name, True), Function(i) "Subreport" & (i + 1))

    Public Sub New()
    End Sub

    Private Sub New(ByVal name As String, ByVal isSubreport As Boolean)
        mName = name
        mIsSubreport = isSubreport
    End Sub

    ''' <summary>Takes the report by its file name. Only the name is kept; no file is read.</summary>
    Public Sub Load(ByVal filename As String)
        mFileName = filename
    End Sub

    ''' <summary>The file name given to Load; Nothing before Load and after Close.</summary>
    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property

    ''' <summary>The name a subreport was asked for by; Nothing for a main report.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property IsSubreport() As Boolean
        Get
            Return mIsSubreport
        End Get
    End Property

    Public ReadOnly Property ReportDefinition() As ReportDefinition
        Get
            Return mReportDefinition
        End Get
    End Property

    Public ReadOnly Property DataDefinition() As DataDefinition
        Get
            Return mDataDefinition
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mDatabase
        End Get
    End Property

    Public ReadOnly Property Subreports() As ReportItems(Of ReportDocument)
        Get
            Return mSubreports
        End Get
    End Property

    ''' <summary>The subreport of that name: the same document Subreports(name) gives.</summary>
    Public Function OpenSubreport(ByVal subreportName As String) As ReportDocument
        Return mSubreports(subreportName)
    End Function

    ''' <summary>
    ''' The data the code gave the report's first table (Database.Tables(0).SetDataSource), as it
    ''' was given (DataTable, DataSet, ...); Nothing when none was given.
    ''' </summary>
    Public ReadOnly Property DataSource() As Object
        Get
            If mDatabase.Tables.Count = 0 Then Return Nothing
            Return mDatabase.Tables(0).DataSource
        End Get
    End Property

    ''' <summary>Lets the report go: the file name is dropped.</summary>
    Public Sub Close()
        mFileName = Nothing
    End Sub

    Public Sub Dispose()
        Close()
    End Sub

    ''' <summary>
    ''' Writes what the report holds as plain text (see ToText), inside a bare HTML page for
    ''' HTML40, to fileName.
    ''' </summary>
    Public Sub ExportToDisk(ByVal formatType As ExportFormatType, ByVal fileName As String)
        Dim text As String = ToText()
        If formatType = ExportFormatType.HTML40 Then
            text = "<html><body><pre>" & System.Net.WebUtility.HtmlEncode(text) & "</pre></body></html>"
        End If
        File.WriteAllText(fileName, text)
    End Sub

    ''' <summary>
    ''' What the report holds, one thing a line: text objects (name: text), formula fields
    ''' (name = text), then each table's rows with tab-separated values, then the subreports.
    ''' </summary>
    Public Function ToText() As String
        Dim sb As New StringBuilder
        For Each obj As TextObject In mReportDefinition.ReportObjects
            sb.AppendLine(obj.Name & ": " & obj.Text)
        Next
        For Each field As FormulaFieldDefinition In mDataDefinition.FormulaFields
            sb.AppendLine(field.Name & " = " & field.Text)
        Next
        For Each tbl As Table In mDatabase.Tables
            AppendData(sb, tbl.DataSource)
        Next
        For Each subreport As ReportDocument In mSubreports
            sb.AppendLine("[" & subreport.Name & "]")
            sb.Append(subreport.ToText())
        Next
        Return sb.ToString()
    End Function

    Private Shared Sub AppendData(ByVal sb As StringBuilder, ByVal data As Object)
        If TypeOf data Is DataSet Then
            For Each dt As DataTable In DirectCast(data, DataSet).Tables
                AppendData(sb, dt)
            Next
        ElseIf TypeOf data Is DataTable Then
            For Each row As DataRow In DirectCast(data, DataTable).Rows
                sb.AppendLine(String.Join(vbTab, row.ItemArray))
            Next
        ElseIf TypeOf data Is IEnumerable Then
            For Each item As Object In DirectCast(data, IEnumerable)
                sb.AppendLine(Convert.ToString(item))
            Next
        End If
    End Sub
End Class
