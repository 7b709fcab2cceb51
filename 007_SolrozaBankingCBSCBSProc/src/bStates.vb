' Maintains a state master record: GetRecord loads one state by code from CBSData.dStates into
' rsMain and the properties, and InsertUpdateRecord writes the properties back and saves the
' table. In update mode RecordChanges runs before FillRs, comparing the stored row with the edited
' properties and adding one change-history entry per differing field under a single batch number.
' Operator_Renamed and NodeId are never loaded from the row; callers set them so the audit entries
' carry the acting operator and node.
Option Strict Off
Option Explicit On

Public Class bStates
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStates"

    Private mvarCode As Short
    Private mvarName As String
    Private mvarCountrycode As Integer
    Private mvarNameLocal As String
    Private mvarShortName As String
    Dim rsMain As DataTable 'This recordset holds the record for this scheme
    Dim dr As DataRow 	'This is used in FillProperties. Once record is fetched
    'FillProperties needs the current record row indicated
    'by this variable. In previous versions of VB this was done
    'automatically, but for .NET we need to explicitly assign it
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' CShort in RecordChanges throws OverflowException if this exceeds 32767.
    ''' </summary>
    Public NodeId As Integer 'It is used for AuditTrail. It is the system id from which action is taken by an operator.

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Property Countrycode() As Integer
        Get
            Countrycode = mvarCountrycode
        End Get
        Set(ByVal Value As Integer)
            mvarCountrycode = Value
        End Set
    End Property
    Public Property NameLocal() As String
        Get
            NameLocal = mvarNameLocal
        End Get
        Set(ByVal Value As String)
            mvarNameLocal = Value
        End Set
    End Property
    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
        End Set
    End Property
    Private Sub FillProperties()
        Try
            'The function assumes that the dr row is properly assigned
            dr = rsMain.Rows(0)
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
            Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
            Countrycode = IIf(IsDBNull(dr("Countrycode")), 0, dr("Countrycode"))
            NameLocal = IIf(IsDBNull(dr("NameLocal")), "", dr("NameLocal"))
            ShortName = IIf(IsDBNull(dr("ShortName")), "", dr("ShortName"))
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the editable columns into row 0. Code is not written, so changing the Code property
    ''' does not change the saved key. Countrycode is stored as is, including 0, while empty strings
    ''' become DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Name") = IIf(Name = "", DBNull.Value, Name)
            dr("Countrycode") = mvarCountrycode
            dr("NameLocal") = IIf(NameLocal = "", DBNull.Value, NameLocal)
            dr("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
            Exit Sub
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' A nonzero row count is treated as True and loads row 0; with no rows the properties are left
    ''' as they were.
    ''' </summary>
    Public Function GetRecord(ByRef StateID As Short) As Boolean
        Try

            rsMain = New CBSData.dStates().GetRecord(StateID)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
            Exit Function

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' An UpdateMode of 1 inserts a new row; other values edit row 0, which should be the state
    ''' fetched by GetRecord. Unlike the print log class, the properties are not reread after the
    ''' save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim pData As New CBSData.dStates
            Dim RetVal As Boolean

            If rsMain Is Nothing Or UpdateMode = 1 Then GetRecord(0)

            If UpdateMode = 1 Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
                ' Must run before FillRs: it reads the old values from the row, and once FillRs
                ' has copied the properties in, there would be nothing left to compare.
                RecordChanges()
            End If
            FillRs()
            RetVal = pData.InsertUpdateRecord(rsMain)
            pData = Nothing

            InsertUpdateRecord = RetVal
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Compares the stored values in row 0 with the current properties and adds a change-history
    ''' entry for each field that differs, tagged with table "States", the field name, old and new
    ''' values, the working date and mvarCode as the record key. The test is plain inequality, so a
    ''' Name changed from "North" to "NORTH" is logged, while a NULL name edited to "" is not, since
    ''' DBNull reads as "".
    ''' </summary>
    Private Sub RecordChanges()
        Try

            Dim RetVal As Boolean
            Dim WorkingDate As Object
            Dim AuditAuto As Integer
            Dim NewChange As bChangeHistory
            Dim sOldName As String
            Dim sOldCountrycode As Integer
            Dim sOldNameLocal As String
            Dim sOldShortName As String

            WorkingDate = FetchWorkingDate((9999))

            ' One batch number is drawn per save and shared by all entries from this call; it is
            ' drawn even when no field has changed.
            With New bRunningNumbers
                AuditAuto = .NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End With

            With rsMain

                ' Name is read through .Rows(0) and the rest through dr, which InsertUpdateRecord
                ' has just set to the same row.
                sOldName = IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                sOldCountrycode = IIf(IsDBNull(dr("Countrycode")), 0, dr("Countrycode"))
                sOldNameLocal = IIf(IsDBNull(dr("NameLocal")), "", dr("NameLocal"))
                sOldShortName = IIf(IsDBNull(dr("ShortName")), "", dr("ShortName"))
                NewChange = New bChangeHistory

                If sOldName <> Name Then
                    RetVal = True
                    NewChange.AddChanges((9999), AuditAuto, "States", "Name", sOldName, "Old Name: " & sOldName, Name, "New Name: " & Name, 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), DBNull.Value, mvarCode, 0, 0)
                End If

                If sOldCountrycode <> Countrycode Then
                    RetVal = True
                    NewChange.AddChanges((9999), AuditAuto, "States", "Countrycode", CStr(sOldCountrycode), "Old Countrycode: " & CStr(sOldCountrycode), CStr(Countrycode), "New Countrycode: " & CStr(Countrycode), 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), DBNull.Value, mvarCode, 0, 0)
                End If

                If sOldNameLocal <> NameLocal Then
                    RetVal = True
                    NewChange.AddChanges((9999), AuditAuto, "States", "NameLocal", sOldNameLocal, "Old NameLocal: " & sOldNameLocal, NameLocal, "New NameLocal: " & NameLocal, 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), DBNull.Value, mvarCode, 0, 0)
                End If

                If sOldShortName <> ShortName Then
                    RetVal = True
                    NewChange.AddChanges((9999), AuditAuto, "States", "ShortName", sOldShortName, "Old ShortName: " & sOldShortName, ShortName, "New ShortName: " & ShortName, 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), DBNull.Value, mvarCode, 0, 0)
                End If

            End With

        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The list option goes straight to the data layer, and its DataTable is returned unchanged.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Solroza.Banking.CBS.Enums.EnumClass.myListOptions) As DataTable

        Try
            GetList = New CBSData.dStates().GetList(intListOpt)
            Exit Function
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function


End Class
