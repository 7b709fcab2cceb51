' Keeps one tax add-on row in memory: it is keyed by tax, pattern and item code and carries a rate
' and an exemption. GetRecord loads the row through CBSData.dSTaxAddOns into rsMain, and
' FillProperties copies row 0 into the properties. InsertUpdateRecord goes the other way: FillRs
' writes the properties into row 0, then the table is handed back to the data layer. rsMain and dr
' are the state these methods share, so an edit expects a table already loaded by GetRecord or by
' the reload inside InsertUpdateRecord. GetListByTax_PatternCode stands apart and returns the data
' layer's list for a tax and pattern code, or Nothing when that list is empty.
Imports Solroza.Banking.CBS.Enums

Public Class TaxAddOns
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.TaxAddOns"

    Private mvarTaxCode As Short
    Private mvarPatternCode As Short
    Private mvarTaxAddONItemCode As Short
    Private mvarRate As Decimal
    Private mvarExemption As Decimal
    ''' <summary>
    ''' Table from the last load; InsertUpdateRecord reuses it for edits instead of reading again.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being read or written; FillProperties and FillRs both reset it to row 0.
    ''' </summary>
    Private dr As DataRow

    Public Property TaxCode() As Short
        Get
            TaxCode = mvarTaxCode
        End Get
        Set(ByVal Value As Short)
            mvarTaxCode = Value
        End Set
    End Property
    Public Property PatternCode() As Short
        Get
            PatternCode = mvarPatternCode
        End Get
        Set(ByVal Value As Short)
            mvarPatternCode = Value
        End Set
    End Property
    Public Property TaxAddONItemCode() As Short
        Get
            TaxAddONItemCode = mvarTaxAddONItemCode
        End Get
        Set(ByVal Value As Short)
            mvarTaxAddONItemCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the Rate column.
    ''' </summary>
    Public Property Rate_Renamed() As Decimal
        Get
            Rate_Renamed = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property
    Public Property Exemption() As Decimal
        Get
            Exemption = mvarExemption
        End Get
        Set(ByVal Value As Decimal)
            mvarExemption = Value
        End Set
    End Property
    ''' <summary>
    ''' Needs at least one row in rsMain, or it throws through LANVOVEXError. Null codes, rate and
    ''' exemption are read as 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            TaxCode = CShort(IIf(IsDBNull(dr("TaxCode")), 0, dr("TaxCode")))
            PatternCode = CShort(IIf(IsDBNull(dr("PatternCode")), 0, dr("PatternCode")))
            TaxAddONItemCode = CShort(IIf(IsDBNull(dr("TaxAddONItemCode")), 0, dr("TaxAddONItemCode")))
            Rate_Renamed = CDec(IIf(IsDBNull(dr("Rate")), 0, dr("Rate")))
            Exemption = CDec(IIf(IsDBNull(dr("Exemption")), 0, dr("Exemption")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: a code of 0 is stored as DBNull, so TaxCode 0 is written as null
    ''' and reads back as 0. Rate and exemption are written as they are, zero included, and only row
    ''' 0 is written.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr("TaxCode") = IIf(TaxCode = 0, DBNull.Value, TaxCode)
            dr("PatternCode") = IIf(PatternCode = 0, DBNull.Value, PatternCode)
            dr("TaxAddONItemCode") = IIf(TaxAddONItemCode = 0, DBNull.Value, TaxAddONItemCode)
            dr("Rate") = (Rate_Renamed)
            dr("Exemption") = (Exemption)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when a row matches; otherwise the result is False, rsMain holds the empty
    ''' table and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pTaxCode As Short, ByVal pPatternCode As Short, ByVal pTaxAddOnItemCode As Short) As Boolean
        Dim NewdSTaxAddOns As CBSData.dSTaxAddOns
        Try
            NewdSTaxAddOns = New CBSData.dSTaxAddOns
            rsMain = NewdSTaxAddOns.GetRecord(pTaxCode, pPatternCode, pTaxAddOnItemCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties through the data layer and returns its result; an edit changes
    ''' row 0 of whatever table rsMain holds.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim r As Boolean
        Dim NewdSTaxAddOns As New CBSData.dSTaxAddOns
        Try

            ' Or evaluates both sides. On Add, rsMain is reloaded for the current tax and pattern
            ' codes with item code 0, which no stored row has, so the new row is its only row. An
            ' Edit with nothing loaded yet reads the row of the set item code, leaving the set
            ' rate and exemption in place. The result is not checked.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = NewdSTaxAddOns.GetRecord(mvarTaxCode, mvarPatternCode, IIf(UpdateMode = EnumClass.DataUpdateEnum.Insert, 0, mvarTaxAddONItemCode))
            End If
            ' Because FillRs always writes row 0, an insert relies on the added row being first in
            ' the table; an edit needs a row already there, or Rows(0) throws and the error is
            ' rethrown.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            FillRs()
            r = NewdSTaxAddOns.InsertUpdateRecord(rsMain)
            NewdSTaxAddOns = Nothing
            InsertUpdateRecord = r
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            NewdSTaxAddOns = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty table, so callers must test for Nothing before reading
    ''' Rows; clearing dtList in Finally does not touch the table already set as the result.
    ''' </summary>
    Public Function GetListByTax_PatternCode(pTaxCode As Short, pPatternCode As Short) As DataTable
        Dim dtList As New DataTable
        Try
            Dim newTaxaddOnItems As New CBSData.dSTaxAddOns
            dtList = newTaxaddOnItems.GetListByTax_PatternCode(pTaxCode, pPatternCode)
            If dtList.Rows.Count <> 0 Then
                GetListByTax_PatternCode = dtList
            Else
                GetListByTax_PatternCode = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByTax_PatternCode", gModuleName)
        Finally
            dtList = Nothing
        End Try
    End Function


End Class
