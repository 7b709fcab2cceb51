' Holds one account recovery assignment in private fields and moves it to and from a DataTable
' (rsMain) that the dAccountRecoveryAssign data layer supplies and saves. The two Get methods
' replace rsMain with the data layer's table and, when it has rows, copy the first row into the
' fields. InsertUpdateRecord writes the fields into row 0 of rsMain, passes the table to the data
' layer, and then reads row 0 back. FillProperties and FillRs always work on row 0, so a row must
' exist before they run.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Data
Imports System.Data.OleDb

Public Class bAccountRecoveryAssign
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, so a rethrown error records which class and
    ''' method raised it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountRecoveryAssign"
    Public ErrorStr As String
    '撹 property variables  撹
    Private mvarAuto As Integer
    Private mvarAcNo As Long
    Private mvarEmployeeCode As String
    Private mvarClearBalance As Decimal
    Private mvarRemarks As String
    Private mvarAssignDate As System.DateTime
    Private mvarOperatorID As Integer
    Private mvarEntryDateTime As System.DateTime
    Private mvarEmployeeName As String
    '撹 end property variables 撹


    '撹 Class level variables 撹
    Private rsMain As DataTable
    '撹 end Class level variables 撹


    '撹 Property declarations 撹

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Long)
            mvarAcNo = value
        End Set
    End Property
    Public Property EmployeeCode() As String
        Get
            EmployeeCode = mvarEmployeeCode
        End Get
        Set(ByVal value As String)
            mvarEmployeeCode = value
        End Set
    End Property
    Public Property AssignDate() As Date
        Get
            AssignDate = mvarAssignDate
        End Get
        Set(ByVal value As Date)
            mvarAssignDate = value
        End Set
    End Property
    Public Property ClearBalance() As Decimal
        Get
            ClearBalance = mvarClearBalance
        End Get
        Set(ByVal value As Decimal)
            mvarClearBalance = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorID
        End Get
        Set(ByVal value As Integer)
            mvarOperatorID = value
        End Set
    End Property
    Public Property EntryDateTime() As Date
        Get
            EntryDateTime = mvarEntryDateTime
        End Get
        Set(ByVal value As Date)
            mvarEntryDateTime = value
        End Set
    End Property
    Public Property EmployeeName() As String
        Get
            EmployeeName = mvarEmployeeName
        End Get
        Set(ByVal value As String)
            mvarEmployeeName = value
        End Set
    End Property
    '撹 end Property declarations 撹



    '*******************************************
    'Purpose : Private sub to fill the properties with data from table
    'Inputs  : 
    'Outputs :
    '*******************************************
    Private Sub FillProperties()
        Try
            With rsMain
                ' NULL columns become 0 or "", so the fields never hold DBNull. Option Strict Off
                ' lets the Object returned by IIf convert implicitly to each field's type.
                mvarAuto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                mvarAcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                ' The ClearingBalance column feeds the ClearBalance property, and the Operator
                ' column further down feeds OperatorId.
                mvarClearBalance = IIf(IsDBNull(.Rows(0)("ClearingBalance")), 0, .Rows(0)("ClearingBalance"))
                mvarEmployeeCode = IIf(IsDBNull(.Rows(0)("EmployeeCode")), "", .Rows(0)("EmployeeCode"))
                mvarRemarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                ' Dates go through GetDateFromDB instead of an IsDBNull check like the other
                ' columns.
                mvarAssignDate = GetDateFromDB(.Rows(0)("AssignDate"))
                mvarOperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                mvarEntryDateTime = GetDateFromDB(.Rows(0)("EntryDateTime"))
                mvarEmployeeName = IIf(IsDBNull(.Rows(0)("EmployeeName")), "", .Rows(0)("EmployeeName"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
        End Try
    End Sub

    '*******************************************
    'Purpose : Private sub to fill the recordset with data from properties
    '          when used by method .Add
    'Inputs  : 
    'Outputs :
    '*******************************************
    Private Sub FillRs()
        Try
            With rsMain
                ' Writes only to row 0. If rsMain has no rows, Rows(0) throws, and the error is
                ' rethrown through LANVOVEXError.
                .Rows(0)("Auto") = mvarAuto
                .Rows(0)("AcNo") = mvarAcNo
                .Rows(0)("EmployeeCode") = mvarEmployeeCode
                .Rows(0)("ClearingBalance") = mvarClearBalance
                ' An empty Remarks is stored as NULL, and an OperatorId of 0 is stored as NULL.
                ' FillProperties turns NULL back into "" and 0, so these values survive a save and
                ' reload unchanged.
                .Rows(0)("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
                .Rows(0)("AssignDate") = GetDateForDB(mvarAssignDate)
                .Rows(0)("Operator") = IIf(mvarOperatorID = 0, DBNull.Value, mvarOperatorID)
                .Rows(0)("AssignDate") = GetDateForDB(mvarAssignDate)
                ' The EntryDateTime property is ignored when saving. Every save stamps the current
                ' local time, which FillProperties then copies back into the property.
                .Rows(0)("EntryDateTime") = System.DateTime.Now
                .Rows(0)("EmployeeName") = mvarEmployeeName
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
        End Try
    End Sub

    'Purpose : Gets record in the class Based on the Auto
    '          This method returns record in disconnected mode and the constrction and destruction
    '          of recordset is client's responsibility
    'Inputs  : AutoID
    'Outputs : Result as boolean
    '*******************************************
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim p As dAccountRecoveryAssign
        GetRecordByAuto = False
        Try
            p = New dAccountRecoveryAssign
            ' rsMain is replaced even when the table comes back empty. In that case the fields
            ' keep their earlier values and the function returns False.
            rsMain = p.GetRecordByAuto(pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            ' Releases the data-layer object whether the load succeeded or threw.
            p = Nothing
        End Try
    End Function

    'Purpose : Inserts/Edits/Deletes/ a record
    'Inputs  : UpdateMode (Edit,Insert,Delete)
    'Outputs : (True) if insertion is successful
    '          (False) if insertion fails
    '          and ErrorString in case of failure
    '*******************************************
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim p As dAccountRecoveryAssign
        Dim result As Boolean
        Try
            p = New dAccountRecoveryAssign

            ' UpdateMode is only checked here and is not passed on to the data layer. For Edit or
            ' Delete on a loaded record, the existing row 0 is overwritten in place. For Insert,
            ' or when nothing has been loaded, a fresh table is prepared.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces rsMain with the table the data layer returns for Auto 0, which gives
                ' the column layout; the new row is then appended to it. This discards the
                ' DataTable created on the line above.
                GetRecordByAuto(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' For example, after setting AcNo and EmployeeCode and calling with Insert, row 0 of
            ' the newly built table receives those values plus the current time before the data
            ' layer is called.
            FillRs()
            result = p.InsertUpdateRecord(rsMain)
            ' Reloads the fields from row 0 after the save, so properties such as EntryDateTime
            ' show what the table now holds.
            FillProperties()
            Return result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            p = Nothing
        End Try
    End Function
    Public Function GetRecordByAcNo(ByVal pAcNo As Long) As Boolean
        'Inputs  : AcNo
        'Outputs : Result as boolean
        '*******************************************
        Dim p As dAccountRecoveryAssign
        GetRecordByAcNo = False
        Try
            p = New dAccountRecoveryAssign
            ' Works like GetRecordByAuto. If several rows match the account number, only the first
            ' one is copied into the properties.
            rsMain = p.GetRecordByAcNo(pAcNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAcNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        Finally
            p = Nothing
        End Try
    End Function
End Class
