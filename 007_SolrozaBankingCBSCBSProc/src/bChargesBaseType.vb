' Holds one charges base type, an id and a description, and moves it between its properties and a
' DataTable kept in rsMain. dChargesBaseType does the reads and writes. GetRecord loads rsMain and
' copies its first row into the properties. InsertUpdateRecord copies the properties back into
' that first row, adding a row first for an insert, and hands the table to the data layer.
' FillProperties and FillRs mirror each other: DBNull reads as 0 or an empty string, and 0 or an
' empty string is written as DBNull.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bChargesBaseType
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesBaseType"

#Region " Properties Declaration "
    Private mvarBaseTypeId As Short
    Private mvarBaseTypeDesc As String
#End Region

    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. The fill methods work
    ''' only on its first row, so it must hold at least one row before they run.
    ''' </summary>
    Private rsMain As DataTable

    Public Property BaseTypeId() As Short
        Get
            BaseTypeId = mvarBaseTypeId
        End Get
        Set(ByVal value As Short)
            mvarBaseTypeId = value
        End Set
    End Property
    Public Property BaseTypeDesc() As String
        Get
            BaseTypeDesc = mvarBaseTypeDesc
        End Get
        Set(ByVal value As String)
            mvarBaseTypeDesc = value
        End Set
    End Property
    ''' <summary>
    ''' GetRecord calls this only after finding rows, so row 0 exists.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.BaseTypeId = IIf(IsDBNull(.Rows(0).Item("BaseTypeId")), 0, .Rows(0).Item("BaseTypeId"))
                Me.BaseTypeDesc = IIf(IsDBNull(.Rows(0).Item("BaseTypeDesc")), "", .Rows(0).Item("BaseTypeDesc"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Stores 0 and an empty string as DBNull, the reverse of FillProperties, so an id
                ' of 0 or a blank description never reaches the table as a value.
                .Rows(0).Item("BaseTypeId") = IIf(Me.BaseTypeId = 0, DBNull.Value, Me.BaseTypeId)
                .Rows(0).Item("BaseTypeDesc") = IIf(Me.BaseTypeDesc = "", DBNull.Value, Me.BaseTypeDesc)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByRef ChargesBaseTypeId As Short) As Boolean
        Dim dChargesBaseType As dChargesBaseType
        Try
            dChargesBaseType = New dChargesBaseType
            rsMain = dChargesBaseType.GetRecord(ChargesBaseTypeId, "")
            ' When no row is found, the properties keep their old values and the result stays
            ' False.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dChargesBaseType = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim dChargesBaseType As dChargesBaseType
            Dim lNewRow As DataRow
            Dim Rtn As Boolean
            dChargesBaseType = New dChargesBaseType
            ' With nothing loaded yet, a lookup for id 0 replaces rsMain with the table the data
            ' layer returns. That call discards the new DataTable assigned just before.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                lNewRow = rsMain.NewRow
                rsMain.Rows.Add(lNewRow)
            End If
            FillRs()
            ' The result is whatever the data layer returns for saving the table.
            Rtn = dChargesBaseType.InsertUpdateRecord(rsMain)
            dChargesBaseType = Nothing
            Return Rtn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function IsExisting(ByVal pGradeId As Short) As Boolean
        Dim dChargesBaseType As dChargesBaseType
        Dim rs As DataTable
        Try
            dChargesBaseType = New dChargesBaseType
            ' The lookup uses the current BaseTypeId property. A Nothing result and an empty one
            ' both mean the record does not exist.
            rs = dChargesBaseType.GetRecord((BaseTypeId), "")
            If rs Is Nothing Then IsExisting = False : Exit Function
            If rs.Rows.Count = 0 Then
                IsExisting = False
            Else
                IsExisting = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim dChargesBaseType As dChargesBaseType
            dChargesBaseType = New dChargesBaseType

            ' Returns the data layer's list table as it is.
            Return dChargesBaseType.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
