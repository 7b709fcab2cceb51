' Holds one employee record, found by Code, department and organisation, as properties over a
' DataTable that the dEmployeeMaster data class reads and saves. GetRecord copies row 0 of a
' lookup into the properties, and InsertUpdateRecord copies them back with FillRs before the data
' class saves the table. rsMain is Nothing until one of those two calls. An update writes over
' whatever row 0 it holds, so a successful GetRecord should come first.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Public Class bEmployeeMaster
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bEmployeeMaster"
    Private mvarCode As String
    Private mvarDepartmentCode As Integer
    Private mvarOrgCode As Integer
    Private mvarOrgMobileNo As String
    Private mvarAmtRecoverable As Decimal
    Private mvarSaction As String
    Private mvarCustNo As Integer

    ''' <summary>
    ''' Starts as Nothing; InsertUpdateRecord tests for that to build the table on first use.
    ''' </summary>
    Private rsMain As DataTable
    ''All properties of business object
    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As String)
            mvarCode = value
        End Set
    End Property
    Public Property DepartmentCode() As Integer
        Get
            DepartmentCode = mvarDepartmentCode
        End Get
        Set(ByVal value As Integer)
            mvarDepartmentCode = value
        End Set
    End Property
    Public Property OrgCode() As Integer
        Get
            OrgCode = mvarOrgCode
        End Get
        Set(ByVal value As Integer)
            mvarOrgCode = value
        End Set
    End Property
    Public Property OrgMobileNo() As String
        Get
            OrgMobileNo = mvarOrgMobileNo
        End Get
        Set(ByVal value As String)
            mvarOrgMobileNo = value
        End Set
    End Property
    Public Property AmtRecoverable() As Decimal
        Get
            AmtRecoverable = mvarAmtRecoverable
        End Get
        Set(ByVal value As Decimal)
            mvarAmtRecoverable = value
        End Set
    End Property
    Public Property Saction() As String
        Get
            Saction = mvarSaction
        End Get
        Set(ByVal value As String)
            mvarSaction = value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property

    ''Function to set values from database to properties
    Private Sub FillProperties()
        ' Code is read without a null test, while the other columns fall back to 0 or an empty
        ' string; a stored Code of " e7 " becomes "E7".
        With rsMain
            Code = UCase(Trim(.Rows(0).Item("Code")))
            DepartmentCode = IIf(IsDBNull(.Rows(0).Item("DepartmentCode")), 0, .Rows(0).Item("DepartmentCode"))
            OrgCode = IIf(IsDBNull(.Rows(0).Item("OrgCode")), 0, .Rows(0).Item("OrgCode"))
            OrgMobileNo = IIf(IsDBNull(.Rows(0).Item("OrgMobileNo")), "", .Rows(0).Item("OrgMobileNo"))
            AmtRecoverable = IIf(IsDBNull(.Rows(0).Item("AmtRecoverable")), 0, .Rows(0).Item("AmtRecoverable"))
            Saction = IIf(IsDBNull(.Rows(0).Item("Saction")), "", .Rows(0).Item("Saction"))
            CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
        End With
    End Sub

    ''Function to set values to record to be inserted or updated
    Private Sub FillRs()
        ' DepartmentCode and OrgCode are written even when 0, but an empty OrgMobileNo or Saction
        ' and a zero AmtRecoverable or CustNo go in as null. FillProperties turns those nulls back
        ' into the same empty values.
        With rsMain
            .Rows(0).Item("Code") = UCase(Trim(Code))
            .Rows(0).Item("DepartmentCode") = DepartmentCode
            .Rows(0).Item("OrgCode") = OrgCode
            .Rows(0).Item("OrgMobileNo") = IIf(OrgMobileNo = "", DBNull.Value, OrgMobileNo)
            .Rows(0).Item("AmtRecoverable") = IIf(AmtRecoverable = 0, DBNull.Value, AmtRecoverable)
            .Rows(0).Item("Saction") = IIf(Saction = "", DBNull.Value, Saction)
            .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
        End With
    End Sub
    ''' <summary>
    ''' With no row found, the properties keep their earlier values and the result stays at its
    ''' default of False. rsMain is replaced either way, so an update after a failed lookup has no
    ''' row 0 to fill.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String, ByVal pDepCode As Integer, ByVal pOrgCode As Integer) As Boolean
        Dim objData As dEmployeeMaster ''objData instance of dEmployeeMaster class
        Try
            objData = New dEmployeeMaster
            rsMain = objData.GetRecord(pCode, pDepCode, pOrgCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' In both modes FillRs fills row 0 from the properties and the data class saves the whole
    ''' table. The properties are not reloaded afterwards.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dEmployeeMaster ''objData instance of dEmployeeMaster class
        Try
            objData = New dEmployeeMaster
            ' On an object that was never loaded, a lookup by Code with department and
            ' organisation 0 gives rsMain the table's columns before a row is added. The
            ' properties keep the values the caller set.
            If rsMain Is Nothing Then
                rsMain = objData.GetRecord(Code, 0, 0, "")
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The rows held before are cleared, so the added row is the row 0 that FillRs fills.
                rsMain.Rows.Clear()
                Dim drNewRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drNewRow)
            End If
            ' On Update this overwrites the loaded row, key columns included, with the current
            ' properties.
            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Leaves rsMain and the properties unchanged.
    ''' </summary>
    Public Function GetList(ByVal pDepCode As Integer, ByVal pOrgCode As Integer) As DataTable
        Dim objData As dEmployeeMaster ''objData instance of dEmployeeMaster class
        Try
            objData = New dEmployeeMaster
            GetList = objData.GetList(pDepCode, pOrgCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
