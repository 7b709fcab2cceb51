' Loads, edits and validates one record that links an account number to a pattern number, through
' the data-layer class dAmortiseAcNoPattern. GetRecord or GetRecordByAcNo store the returned table
' in rsMain and copy its first row into the properties. InsertUpdateRecord copies the properties
' back into that first row and passes the whole table to the data layer. Because FillProperties
' and FillRs work on rsMain.Rows(0), a load or an insert-mode row must come before them. IsValid
' looks up the current Acno on its own and appends messages to ErrorStr.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Public Class bAmortiseAcNoPattern
    Inherits BusinessCommon
    '// used for error handling, do not remove unless you do not have any function within the class
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAmortiseAcNoPattern"

    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarOperator As Integer
    Private mvarNodeID As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthoNodeId As Integer
    Private mvarIsAuthorised As Byte
    Private mvarStatus As Short
    Private mvarPatternNo As Short

    ''' <summary>
    ''' Table from the last load; only its first row is mapped to and from the properties.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Messages from IsValid are appended here, each followed by "|", and nothing in this class
    ''' clears them.
    ''' </summary>
    Private mvarErrorStr As String
    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            mvarErrorStr = Value
        End Set
    End Property


    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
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

    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property

    Public Property AuthoNodeID() As Integer
        Get
            AuthoNodeID = mvarAuthoNodeId
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNodeId = Value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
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

    Public Property PatternNo() As Short
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As Short)
            mvarPatternNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the first row of rsMain onto the properties, turning DBNull into 0. With an empty
    ''' table, Rows(0) throws, and the error is wrapped and rethrown. This is why the callers check
    ''' the row count first.
    ''' </summary>
    Private Sub FillProperties()
        Dim objRow As DataTable
        Try
            With rsMain
                objRow = rsMain
                ' IIf evaluates both branches, so the column is read even when it is null; only
                ' the chosen value is converted to the property's type.
                Auto = IIf(IsDBNull(objRow.Rows(0)("Auto")), 0, objRow.Rows(0)("Auto"))
                Acno = IIf(IsDBNull(objRow.Rows(0)("AcNo")), 0, objRow.Rows(0)("AcNo"))
                Operator1 = IIf(IsDBNull(objRow.Rows(0)("Operator")), 0, objRow.Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(objRow.Rows(0)("supervisor")), 0, objRow.Rows(0)("supervisor"))
                NodeID = IIf(IsDBNull(objRow.Rows(0)("Nodeid")), 0, objRow.Rows(0)("Nodeid"))
                AuthoNodeID = IIf(IsDBNull(objRow.Rows(0)("AuthoNodeId")), 0, objRow.Rows(0)("AuthoNodeId"))
                Status = IIf(IsDBNull(objRow.Rows(0)("Status")), 0, objRow.Rows(0)("Status"))
                IsAuthorised = IIf(IsDBNull(objRow.Rows(0)("IsAuthorised")), 0, objRow.Rows(0)("IsAuthorised"))
                PatternNo = IIf(IsDBNull(objRow.Rows(0)("PatternNo")), 0, objRow.Rows(0)("PatternNo"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: any property equal to 0 is stored as DBNull. For example, Status
    ''' 0 is written as null, so a stored 0 and a stored null both read back as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim objRow As DataTable
        Try
            With rsMain
                objRow = rsMain
                objRow.Rows(0)("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                objRow.Rows(0)("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
                objRow.Rows(0)("Operator") = IIf(Operator1 = 0, DBNull.Value, Operator1)
                objRow.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                objRow.Rows(0)("NodeId") = IIf(NodeID = 0, DBNull.Value, NodeID)
                objRow.Rows(0)("AuthoNodeId") = IIf(AuthoNodeID = 0, DBNull.Value, AuthoNodeID)
                objRow.Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                objRow.Rows(0)("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
                objRow.Rows(0)("PatternNo") = IIf(PatternNo = 0, DBNull.Value, PatternNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Sub SaveAll()
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row, and then fills the
    ''' properties from the first row. Otherwise the result stays at its default of False, the
    ''' properties are unchanged, and rsMain still holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Short) As Boolean
        Dim objdAmortiseAcNoPattern As dAmortiseAcNoPattern
        Try
            objdAmortiseAcNoPattern = New dAmortiseAcNoPattern
            ' The empty string is passed through to the data layer unchanged.
            rsMain = objdAmortiseAcNoPattern.GetRecord(pAuto, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objdAmortiseAcNoPattern = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord, but the lookup is by account number instead of by the Auto key.
    ''' </summary>
    Public Function GetRecordByAcNo(ByRef pAcNo As Double) As Boolean
        Dim objdAmortiseAcNoPattern As dAmortiseAcNoPattern
        Try
            objdAmortiseAcNoPattern = New dAmortiseAcNoPattern
            rsMain = objdAmortiseAcNoPattern.GetRecordByAcNo(pAcNo, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAcNo = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objdAmortiseAcNoPattern As dAmortiseAcNoPattern
        Dim objRow As DataRow
        Try
            objdAmortiseAcNoPattern = New dAmortiseAcNoPattern
            ' With no loaded table, GetRecord(0) fetches the data layer's table for key 0, so
            ' rsMain gets the columns FillRs needs even if no row comes back.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If
            ' Insert mode appends a blank row, so an empty table still has a Rows(0) for FillRs to
            ' write into.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                objRow = rsMain.NewRow()
                rsMain.Rows.Add(objRow)
            End If
            Call FillRs()
            ' The result is whatever the data layer reports for saving the whole table.
            InsertUpdateRecord = objdAmortiseAcNoPattern.InsertUpdateRecord(rsMain)
            objdAmortiseAcNoPattern = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' With pChkForInsOrUpd 1, this fails when an active record for Acno already exists. With 2, it
    ''' fails when no record exists or the record's Status is 9. Any other value always passes. For
    ''' example, a record with Status 9 counts as absent: mode 1 returns True, and mode 2 adds
    ''' Msg0023 and returns False.
    ''' </summary>
    Public Function IsValid(Optional ByVal pChkForInsOrUpd As Byte = 1) As Boolean
        Dim objdAmortiseAcNoPattern As dAmortiseAcNoPattern
        Dim rsTemp As DataTable
        Dim mvarIsValid As Boolean
        Try
            mvarIsValid = True

            objdAmortiseAcNoPattern = New dAmortiseAcNoPattern
            rsTemp = objdAmortiseAcNoPattern.GetRecordByAcNo(Acno, "")
            ' If the lookup returns Nothing, Exit Function leaves the result at False without
            ' adding a message, whatever the mode.
            If rsTemp Is Nothing Then
                mvarIsValid = False
                Exit Function
            End If
            If rsTemp.Rows.Count = 0 Then
                mvarIsValid = False
            Else
                ' A null Status counts as an active record.
                If Not IsDBNull(rsTemp.Rows(0)("Status")) Then
                    If rsTemp.Rows(0)("Status") = 9 Then
                        mvarIsValid = False
                    End If
                End If
            End If

            If mvarIsValid = True Then
                If pChkForInsOrUpd = 1 Then
                    ' An active record already exists, so an insert is refused.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0022") & "|"
                    IsValid = False
                    Exit Function
                End If
            Else
                If pChkForInsOrUpd = 2 Then
                    ' No active record exists, so an update is refused.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0023") & "|"
                    IsValid = False
                    Exit Function
                End If
            End If
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

End Class
