' Stand-in for the Crystal Reports engine (assembly CrystalDecisions.CrystalReports.Engine), not the real one.

''' <summary>
''' The named collections of a report (areas, sections, report objects, formula fields, tables,
''' subreports). No layout file is read, so an item is made on its first lookup: by name
''' (any case), or by index, when as many items as needed are made with names from nameAt.
''' Later lookups give back the same item, with what the code set on it. Like the engine's
''' collections it is a ReadOnlyCollectionBase (the items are its InnerList).
''' </summary>
Public Class ReportItems(Of T As Class)
    Inherits System.Collections.ReadOnlyCollectionBase
    Implements IEnumerable(Of T)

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
                    InnerList.Add(found)
                End If
                Return found
            End If
            Dim position As Integer = CInt(index)
            If position < 0 Then Throw New ArgumentOutOfRangeException("index")
            Dim k As Integer = InnerList.Count
            While InnerList.Count <= position
                Dim name As String = mNameAt(k)
                k += 1
                If Not mByName.ContainsKey(name) Then
                    Dim made As T = mMake(name)
                    mByName.Add(name, made)
                    InnerList.Add(made)
                End If
            End While
            Return CType(InnerList(position), T)
        End Get
    End Property

    Public Shadows Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return InnerList.Cast(Of T)().GetEnumerator()
    End Function
End Class
