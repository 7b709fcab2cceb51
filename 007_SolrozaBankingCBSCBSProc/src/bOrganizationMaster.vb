' Loads and saves one organization record, exposed through the Code and Descr properties, by
' handing each call to a new dOrganizationMaster data object. GetRecord stores the returned table
' in rsMain and copies its first row into the properties. InsertUpdateRecord copies the properties
' back into that first row and passes the whole table to the data layer. rsMain is the state the
' two share, so a modify normally follows a GetRecord; if none ran, InsertUpdateRecord loads the
' row for the current Code itself. Each public method rethrows failures as the exception built by
' LANVOVEXError from a method name and gModuleName.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bOrganizationMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bOrganizationMaster"

    'local variable(s) to hold property value(s)
    Private mvarCode As Int32 'local copy
    Private mvarDescr As String 'local copy

    'local data collection
    Dim rsMain As DataTable

    Public Property Code() As Int32
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Int32)
            mvarCode = value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal value As String)
            mvarDescr = value
        End Set
    End Property

    Private Sub FillProperties()
        Dim rsMain_Renamed As DataTable
        rsMain_Renamed = rsMain

        With rsMain_Renamed
            ' IIf evaluates both branches, so the row item is read even when it is DBNull; a
            ' DBNull Code becomes 0 and a DBNull Descr becomes an empty string.
            Me.Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
            Me.Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
        End With

        rsMain_Renamed = Nothing
    End Sub

    Private Sub FillRs()
        Dim rsMain_Renamed As DataTable
        rsMain_Renamed = rsMain

        With rsMain_Renamed
            .Rows(0).Item("Code") = Code
            ' An empty Descr is stored as DBNull, mirroring FillProperties, so a null description
            ' comes back as DBNull after a load and save; Code is written as it stands, including
            ' 0.
            .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
        End With
        rsMain_Renamed = Nothing
    End Sub

    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dOrganizationMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOrganizationMaster
            rsMain = objData.GetRecord(pCode, "")
            ' A nonzero row count converts to True; with no rows the result stays False and the
            ' properties keep their earlier values.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetNextOrgCode() As Integer
        Dim objData As Solroza.Banking.CBS.CBSData.dOrganizationMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOrganizationMaster
            GetNextOrgCode = objData.GetNextOrgCode()
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dOrganizationMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOrganizationMaster
            ' With no table yet, the record for the current Code is fetched so the table has its
            ' columns; a non-insert save also needs that fetch to return a row, since FillRs
            ' writes Rows(0).
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Code)
            End If
            ' The new row is appended after any fetched rows, and FillRs fills Rows(0), so the new
            ' row gets the property values only when the table held no rows before.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim objRow As DataRow
                objRow = rsMain.NewRow
                rsMain.Rows.Add(objRow)
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
        Catch e As Exception
            Throw LANVOVEXError(e, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dOrganizationMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOrganizationMaster
            GetList = objData.GetList()
        Catch e As Exception
            Throw LANVOVEXError(e, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetOrganizationFromDepartment(ByVal Type As Enums.EnumClass.Organization, ByVal DeptCode As Long) As String
        Dim objData As Solroza.Banking.CBS.CBSData.dOrganizationMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOrganizationMaster
            GetOrganizationFromDepartment = objData.GetOrganizationFromDepartment(Type, DeptCode)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetOrganizationFromDepartment", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
