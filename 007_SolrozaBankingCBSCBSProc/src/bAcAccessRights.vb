' Holds one access-rights record, looked up by operator, account number and CrDr, as properties
' and moves it between those properties and a DataTable from the dAcAccessRights data layer.
' GetRecord loads the table into rsMain and copies row 0 into the properties. InsertUpdateRecord
' copies the properties back through FillRs and passes the table to the data layer to save. rsMain
' is the shared state, and an Update expects GetRecord to have loaded a row first, because FillRs
' then writes into row 0. Errors are rethrown through LANVOVEXError with the method and module
' name.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bAcAccessRights
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAcAccessRights"
    ''' <summary>
    ''' Table last returned by the data layer. Row 0 is the record the properties mirror, and FillRs
    ''' writes back into this same table.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when GetRecord finds no row; a later successful lookup
    ''' does not clear it.
    ''' </summary>
    Public ErrorStr As String
    Private m_objData As New dAcAccessRights
    Private mvarOperatorId As Integer 'local copy
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarOperatorId = Value
        End Set
    End Property
    Private mvarAcNo As Long 'local copy
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property
    Private mvarCrDr As Short 'local copy
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property
    Private mvarEntryOpr As Integer 'local copy
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property
    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Private mvarEntryDate As Object 'local copy
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Private ReadOnly Property objData() As dAcAccessRights
        Get
            objData = m_objData
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 for the numbers and into Nothing for
    ''' EntryDate. It does nothing while rsMain is Nothing. Each IIf result is an Object and is
    ''' converted to the property's type on assignment.
    ''' </summary>
    Private Sub FillProperties()
        If rsMain Is Nothing = False Then
            With rsMain.Rows(0)
                Try
                    OperatorId = IIf(IsDBNull(.Item("OperatorId")) = True, 0, .Item("OperatorId"))
                    AcNo = IIf(IsDBNull(.Item("AcNo")) = True, 0, .Item("AcNo"))
                    CrDr = IIf(IsDBNull(.Item("CrDr")) = True, 0, .Item("CrDr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")) = True, 0, .Item("EntryNode"))
                    EntryOpr = IIf(IsDBNull(.Item("EntryOpr")) = True, 0, .Item("EntryOpr"))
                    EntryDate = IIf(IsDBNull(.Item("EntryDate")) = True, Nothing, .Item("EntryDate"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Zero values are written as 0, not DBNull. Both branches turn an empty EntryDate
    ''' into DBNull.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As DataUpdateEnum)
        If rsMain Is Nothing = False Then
            With rsMain
                Dim myCurrentRow As DataRow
                Try
                    If UpdateMode = DataUpdateEnum.Insert Then
                        myCurrentRow = .NewRow()
                        myCurrentRow.Item("OperatorId") = OperatorId
                        myCurrentRow.Item("AcNo") = AcNo
                        myCurrentRow.Item("CrDr") = CrDr
                        myCurrentRow.Item("EntryNode") = EntryNode
                        myCurrentRow.Item("EntryDate") = IIf(IsDateNull(EntryDate) = True, DBNull.Value, EntryDate)
                        myCurrentRow.Item("EntryOpr") = EntryOpr
                        .Rows.Add(myCurrentRow)
                    Else
                        ' Update overwrites row 0 in place, key values included, so the row then
                        ' holds whatever OperatorId, AcNo and CrDr the properties carry, not the
                        ' ones it was loaded by.
                        myCurrentRow = .Rows.Item(0)
                        myCurrentRow.Item("OperatorId") = OperatorId
                        myCurrentRow.Item("AcNo") = AcNo
                        myCurrentRow.Item("CrDr") = CrDr
                        myCurrentRow.Item("EntryNode") = EntryNode
                        myCurrentRow.Item("EntryDate") = IIf(IsDateNull(EntryDate) = True, DBNull.Value, EntryDate)
                        myCurrentRow.Item("EntryOpr") = EntryOpr
                    End If
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillRs", gModuleName)
                End Try
            End With
        End If
    End Sub
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False with ErrorStr set when the data layer gives Nothing or an empty table, and the
    ''' properties are left as they were. Otherwise it fills them from row 0. rsMain is replaced in
    ''' both cases.
    ''' </summary>
    Public Function GetRecord(ByVal operatorId As Integer, ByVal acNo As Long, ByVal crDr As Short) As Boolean
        Try
            rsMain = objData.GetRecord(operatorId, acNo, crDr)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Insert adds a new row; any other mode rewrites row 0 of the loaded table. When the data
    ''' layer reports success, the properties are refilled from row 0 so they match the table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            ' Insert reloads rsMain with all-zero keys so the table carries the data layer's
            ' columns before FillRs calls NewRow. rsMain becomes whatever that lookup returns.
            If UpdateMode = DataUpdateEnum.Insert Then GetRecord(0, 0, 0)
            FillRs(UpdateMode)
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
