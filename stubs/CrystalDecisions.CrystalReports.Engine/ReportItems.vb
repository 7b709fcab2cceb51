' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.

''' <summary>
''' The named collections of a report (areas, sections, report objects, formula fields, tables,
''' subreports). No layout file is read, so an item is made on its first lookup: by name
''' (any case), or by index, when as many items as needed are made with names from nameAt.
''' Later lookups give back the same item, with what the code set on it.
''' </summary>
Public Class ReportItems(Of T As Class)
    Implements IEnumerable(Of T)

    Private ReadOnly mItems As New List(Of T)
    Private ReadOnly mByName As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mMake As Func(Of String, T)
    Private ReadOnly mNameAt As Func(Of Integer, String)

    Friend Sub New(ByVal make As Func(Of String, T), ByVal nameAt As Func(Of Integer, String))
        mMake = make
        mNameAt = nameAt
    End Sub

    ''' <summary>The item of that name (String) or position (number), made when not there yet.</summary>
    Default Public ReadOnly Property Item(ByVal index As Object) As T
        Get
            If TypeOf index Is String Then
                Dim name As String = CStr(index)
                Dim found As T = Nothing
                If Not mByName.TryGetValue(name, found) Then
                    found = mMake(name)
                    mByName.Add(name, found)
                    mItems.Add(found)
                End If
                Return found
            End If
            Dim position As Integer = CInt(index)
            If position < 0 Then Throw New ArgumentOutOfRangeException("index")
            Dim k As Integer = mItems.Count
            While mItems.Count <= position
                Dim name As String = mNameAt(k)
                k += 1
                If Not mByName.ContainsKey(name) Then
                    Dim made As T = mMake(name)
                    mByName.Add(name, made)
                    mItems.Add(made)
                End If
            End While
            Return mItems(position)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return mItems.GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.GetEnumerator()
    End Function
End Class
