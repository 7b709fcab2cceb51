' Holds one department row, keyed by Code and OrgCode, in rsMain and moves it between these
' properties and the dDepartmentMaster data layer. GetRecord loads the row and InsertUpdateRecord
' saves the properties through the data layer. GetList returns an organization's departments.
' Errors are wrapped through LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Utilities
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bDepartmentMaster
    Inherits BusinessCommon
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bDepartmentMaster"

    Private mvarCode As Integer

    Private mvarDescr As String

    Private mvarOrgCode As Integer

    Private mvarStatus As Short

    ''' <summary>
    ''' Nothing until the first GetRecord. After that it holds the returned table, even an empty
    ''' one, and InsertUpdateRecord reuses it.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property


    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property


    Public Property OrgCode() As Integer
        Get
            OrgCode = mvarOrgCode
        End Get
        Set(ByVal Value As Integer)
            mvarOrgCode = Value
        End Set
    End Property


    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Code and OrgCode have no DBNull guard, unlike Descr and Status, which fall back to an empty
    ''' string and 0.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Code = .Rows(0)("Code")
            Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))
            OrgCode = .Rows(0)("OrgCode")
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
        End With
    End Sub

    Private Sub FillRs()
        With rsMain
            .Rows(0)("Code") = Code
            .Rows(0)("Descr") = Descr
            .Rows(0)("OrgCode") = OrgCode
            ' Status 0 is stored as DBNull and read back as 0, so it survives a save and reload.
            .Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
        End With
    End Sub

    ''' <summary>
    ''' Returns False with the properties unchanged when no row comes back.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, ByVal pOrgCode As Integer) As Boolean
        Dim vdbDept As dDepartmentMaster
        Try
            vdbDept = New dDepartmentMaster
            rsMain = vdbDept.GetRecord(pCode, pOrgCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            vdbDept = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim vdbDept As dDepartmentMaster
        Try
            vdbDept = New dDepartmentMaster
            ' Fetches by the current key only when no table is held. For example, after
            ' GetRecord(5, 1) found nothing, the empty table is used as is.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Code, OrgCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dbr As DataRow = rsMain.NewRow
                ' Inserting at position 0 makes the new row the one FillRs writes, whatever rows
                ' the table already has.
                rsMain.Rows.InsertAt(dbr, 0)
            End If
            FillRs()
            InsertUpdateRecord = vdbDept.InsertUpdateRecord(rsMain)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            vdbDept = Nothing
        End Try
    End Function

    Public Function GetList(ByVal pOrgCode As Integer) As DataTable
        Dim vdbDept As dDepartmentMaster
        Try
            vdbDept = New dDepartmentMaster
            Return vdbDept.GetList(pOrgCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            vdbDept = Nothing
        End Try
    End Function

End Class
