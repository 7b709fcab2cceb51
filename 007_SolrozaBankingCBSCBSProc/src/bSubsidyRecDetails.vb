' Holds one record, keyed by account number, branch code and serial number, in public properties
' and moves it between those properties and the single-row DataTable `rsMain` that the
' `dsubsidyRecDetails` data layer reads and saves. `GetRecord` loads the table and copies row 0
' into the properties. `InsertUpdateRecord` copies the properties back into row 0, passes the
' table to the data layer, then reloads the properties from it. Both copy routines touch only row
' 0, so an update needs a successful `GetRecord` first, while an insert builds its own row. Every
' failure is rewrapped by `LANVOVEXError` with the procedure and module names.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.Core
Imports Solroza.Banking.CBS.Enums
Public Class bSubsidyRecDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each procedure name to `LANVOVEXError`, so wrapped errors show where they arose.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSubsidyRecDetails"
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property
    Public Property RecAmount() As Decimal
        Get
            RecAmount = mvarRecAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarRecAmount = Value
        End Set
    End Property
    Public Property RecDate() As Object
        Get
            RecDate = mvarRecDate
        End Get
        Set(ByVal Value As Object)
            mvarRecDate = Value
        End Set
    End Property
    Public Property EffectInAc() As Short
        Get
            EffectInAc = mvarEffectInAc
        End Get
        Set(ByVal Value As Short)
            mvarEffectInAc = Value
        End Set
    End Property
    Public Property TDAcNo() As Integer
        Get
            TDAcNo = mvarTDAcNo
        End Get
        Set(ByVal Value As Integer)
            mvarTDAcNo = Value
        End Set
    End Property
    Public Property TDDepNo() As Short
        Get
            TDDepNo = mvarTDDepNo
        End Get
        Set(ByVal Value As Short)
            mvarTDDepNo = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property NodeId() As Integer
        Get
            NodeId = mvarNodeId
        End Get
        Set(ByVal Value As Integer)
            mvarNodeId = Value
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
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
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Dim mvarAcNo As Double
    Dim mvarBranchCode As Integer
    Dim mvarSrNo As Integer
    Dim mvarRecAmount As Decimal
    ''' <summary>
    ''' Dates are kept as `Object` so they can carry `DBNull.Value` when the column is empty.
    ''' Numeric fields use 0 for that case instead.
    ''' </summary>
    Dim mvarRecDate As Object
    Dim mvarEffectInAc As Short
    Dim mvarTDAcNo As Integer
    Dim mvarTDDepNo As Short
    Dim mvarAuthorised As Short
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarNodeId As Integer
    Dim mvarEntryDate As Object
    Dim mvarStatus As Short
    Dim mvarAuthoNode As Integer


    ''' <summary>
    ''' Table last fetched from or saved through the data layer, shared by every method here. Row 0
    ''' is the current record.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 into the properties, turning null numeric columns into 0 and null dates into
    ''' `DBNull.Value`. With no rows, `.Rows(0)` throws and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()

        Const strProcName As String = "FillProperties"

        Try

            With rsMain
                ' `IIf` returns `Object`, and with `Option Strict Off` it is converted implicitly
                ' to the property type. A null `AcNo` column becomes 0.0 and a stored 1234 stays
                ' 1234.
                Me.AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Me.SrNo = IIf(IsDBNull(.Rows(0)("SrNo")), 0, .Rows(0)("SrNo"))
                Me.RecAmount = IIf(IsDBNull(.Rows(0)("RecAmount")), 0, .Rows(0)("RecAmount"))
                Me.RecDate = IIf(IsDBNull(.Rows(0)("RecDate")), DBNull.Value, .Rows(0)("RecDate"))
                Me.EffectInAc = IIf(IsDBNull(.Rows(0)("EffectInAc")), 0, .Rows(0)("EffectInAc"))
                Me.TDAcNo = IIf(IsDBNull(.Rows(0)("TDAcNo")), 0, .Rows(0)("TDAcNo"))
                Me.TDDepNo = IIf(IsDBNull(.Rows(0)("TDDepNo")), 0, .Rows(0)("TDDepNo"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Me.NodeId = IIf(IsDBNull(.Rows(0)("NodeId")), 0, .Rows(0)("NodeId"))
                Me.EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Me.AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, strProcName, g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Reverse of `FillProperties`: zero values are written as `DBNull.Value`, so 0 and null are
    ''' interchangeable. For example, `SrNo` 0 is stored as null and read back as 0.
    ''' </summary>
    Private Sub FillRs()

        Const strProcName As String = "FillRs"

        Try

            With rsMain
                .Rows(0)("AcNo") = IIf(Me.AcNo = 0, DBNull.Value, Me.AcNo)
                .Rows(0)("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                .Rows(0)("SrNo") = IIf(Me.SrNo = 0, DBNull.Value, Me.SrNo)
                .Rows(0)("RecAmount") = IIf(Me.RecAmount = 0, DBNull.Value, Me.RecAmount)
                ' Dates are written unchanged, so they must hold a date or `DBNull.Value` that the
                ' column accepts.
                .Rows(0)("RecDate") = Me.RecDate
                ' Unlike its neighbours, `EffectInAc` is written as-is, so 0 is stored as 0 and
                ' not as null.
                .Rows(0)("EffectInAc") = Me.EffectInAc
                .Rows(0)("TDAcNo") = IIf(Me.TDAcNo = 0, DBNull.Value, Me.TDAcNo)
                .Rows(0)("TDDepNo") = IIf(Me.TDDepNo = 0, DBNull.Value, Me.TDDepNo)
                .Rows(0)("Authorised") = IIf(Me.Authorised = 0, DBNull.Value, Me.Authorised)
                .Rows(0)("Operator") = IIf(Me.Operator_Renamed = 0, DBNull.Value, Me.Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
                .Rows(0)("NodeId") = IIf(Me.NodeId = 0, DBNull.Value, Me.NodeId)
                .Rows(0)("EntryDate") = Me.EntryDate
                .Rows(0)("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
                .Rows(0)("AuthoNode") = IIf(Me.AuthoNode = 0, DBNull.Value, Me.AuthoNode)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, strProcName, g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back a table with at least one row. When it
    ''' returns False, the properties keep their earlier values, but `rsMain` has still been
    ''' replaced by the returned table.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSrNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Const strProcName As String = "GetRecord"

        Try

            Dim objData As dsubsidyRecDetails = New dsubsidyRecDetails
            objData = New dsubsidyRecDetails()

            ' The lookup uses the three key values exactly as passed, with no checks here.
            rsMain = objData.GetRecord(pAcNo, pBranchCode, pSrNo)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, strProcName, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's result. Any error is rethrown through LANVOVEXError with the procedure
    ''' and module names.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Const strProcName As String = "InsertUpdateRecord"

        Dim objData As dsubsidyRecDetails = New dsubsidyRecDetails


        Try

            objData = New dsubsidyRecDetails()

            ' For an insert, a working table is guaranteed before the empty-row step below.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads `rsMain` from the data layer with all keys 0, so the new row gets that
                ' table's columns. If no record has those keys, the caller's property values are
                ' left untouched.
                GetRecord(0, 0, 0, Nothing)
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' In update mode this overwrites row 0 of the table from the last `GetRecord`. Without
            ' that earlier call, `rsMain` is Nothing or empty and this step fails.
            FillRs()

            ' The method's result is whatever the data layer returns for saving the whole table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' Re-reads row 0 after the save, so the properties match the table as the data layer
            ' left it. Nulls written by `FillRs` come back as 0.
            FillProperties()

            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, strProcName, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's table unchanged. The record properties and `rsMain` are not
    ''' affected.
    ''' </summary>
    Public Function GetList() As DataTable

        Const strProcName As String = "GetList"

        Dim objData As dsubsidyRecDetails
        Dim objDataSet As New DataTable

        Try

            objData = New dsubsidyRecDetails

            objDataSet = objData.GetList()

            GetList = objDataSet

        Catch ex As Exception
            Throw LANVOVEXError(ex, strProcName, g_modName)
        Finally
            ' Only the local references are cleared. The caller still holds the returned table.
            objDataSet = Nothing
            objData = Nothing
        End Try

    End Function

End Class
