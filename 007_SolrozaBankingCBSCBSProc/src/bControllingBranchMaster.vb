' Loads, saves, lists and deletes controlling-branch records, each keyed by a branch code, through
' dControllingBranchMaster. GetRecord copies the first returned row into the properties with
' FillProperties. InsertUpdateRecord writes the properties back into a row with FillRs, passes the
' whole table to the data class, and refreshes the properties after a successful save. The
' DataTable rsMain and the row field dr are shared between these steps, so the load or insert path
' must run before FillRs. IsValid checks required fields and collects messages in ErrorStr.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bControllingBranchMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError so that rethrown exceptions point at this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bControllingBranchMaster"

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarAcNo As Long
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Private mvarBranchName As String
    Public Property BranchName() As String
        Get
            BranchName = mvarBranchName
        End Get
        Set(ByVal Value As String)
            mvarBranchName = Value
        End Set
    End Property

    Private mvarIsAcAvailable As Integer
    Public Property IsAcAvailable() As Integer
        Get
            IsAcAvailable = mvarIsAcAvailable
        End Get
        Set(ByVal Value As Integer)
            mvarIsAcAvailable = Value
        End Set
    End Property

    Private mvarControllingBranchCode As Integer
    Public Property ControllingBranchCode() As Integer
        Get
            ControllingBranchCode = mvarControllingBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarControllingBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Integer but exposed as Short, so the value passes through a Short on each get and
    ''' set.
    ''' </summary>
    Private mvarStatus As Integer
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Private mvarOpr As Integer
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Private mvarControllingGroup As Short
    Public Property ControllingGroup() As Short
        Get
            ControllingGroup = mvarControllingGroup
        End Get
        Set(ByVal Value As Short)
            mvarControllingGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Pipe-terminated messages from IsValid; InsertUpdateRecord clears it at the start.
    ''' </summary>
    Public ErrorStr As String
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written; FillRs always rebinds it to Rows(0) before assigning columns.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Copies Rows(0) into the properties. Columns tested with IsNumeric fall back to 0 for DBNull
    ''' or any non-numeric value, while the others fall back only on DBNull; for example, a NULL
    ''' AcNo becomes 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchCode = IIf(Not IsNumeric(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                BranchName = IIf(IsDBNull(.Rows(0).Item("BranchName")), "", .Rows(0).Item("BranchName"))
                AcNo = IIf(Not IsNumeric(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                IsAcAvailable = IIf(Not IsNumeric(.Rows(0).Item("IsAcAvailable")), 0, .Rows(0).Item("IsAcAvailable"))
                ControllingBranchCode = IIf(Not IsNumeric(.Rows(0).Item("ControllingBranchCode")), 0, .Rows(0).Item("ControllingBranchCode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                ControllingGroup = IIf(IsDBNull(.Rows(0).Item("ControllingGroup")), 0, .Rows(0).Item("ControllingGroup"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties to the first row, storing zero or empty values as DBNull so they read
    ''' back as 0 or an empty string. Status is the exception: it is written as it stands, so a
    ''' Status of 0 is stored as 0 rather than NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("BranchName") = IIf(BranchName = "", DBNull.Value, BranchName)
            dr.Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
            dr.Item("IsAcAvailable") = IIf(IsAcAvailable = 0, DBNull.Value, IsAcAvailable)
            dr.Item("ControllingBranchCode") = IIf(ControllingBranchCode = 0, DBNull.Value, ControllingBranchCode)
            dr.Item("Status") = Status
            dr.Item("OPR") = IIf(Opr = 0, DBNull.Value, Opr)
            dr.Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr.Item("ControllingGroup") = IIf(ControllingGroup = 0, DBNull.Value, ControllingGroup)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no row matches, but rsMain is still replaced with the returned table.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer) As Boolean
        Dim myData As dControllingBranchMaster
        Try
            myData = New dControllingBranchMaster
            rsMain = myData.GetRecord(BranchCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears ErrorStr and makes sure rsMain holds a table. In insert mode it then reloads the
    ''' table with GetRecord(0) and appends a new row; in update mode the loaded row is overwritten.
    ''' FillRs always writes to Rows(0), and after a successful save FillProperties reads that row
    ''' back so the properties match what was stored.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim myData As dControllingBranchMaster
        Try
            ErrorStr = ""
            myData = New dControllingBranchMaster
            ' An update without a prior GetRecord loads the row for the current BranchCode, so
            ' there is a row to write into.
            If rsMain Is Nothing Then
                rsMain = myData.GetRecord(BranchCode)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim wd As Object = FetchWorkingDate(BranchCode)
                If IsDBNull(wd) Then

                Else

                End If
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            Call FillRs()
            InsertUpdateRecord = myData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                Call FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clearing myDT in Finally only drops the local reference; the table already assigned to the
    ''' result is still returned.
    ''' </summary>
    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim myData As dControllingBranchMaster
        Dim myDT As DataTable
        Try
            myData = New dControllingBranchMaster
            myDT = myData.GetList(BranchCode)
            GetList = myDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            myData = Nothing
            myDT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch code and token number straight to the data class and returns its answer.
    ''' </summary>
    Public Function CheckDuplicate(ByRef BranchCode As Integer, ByRef TokenNum As String) As Boolean
        Dim myData As dControllingBranchMaster
        Try
            myData = New dControllingBranchMaster
            CheckDuplicate = myData.CheckDuplicate(BranchCode, TokenNum)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes by branch code in the data layer without touching rsMain or the properties.
    ''' </summary>
    Public Function DeleteRecord(ByVal BranchCode As Integer) As Boolean
        Dim objData As dControllingBranchMaster
        Try
            objData = New dControllingBranchMaster
            DeleteRecord = objData.DeleteRecord(BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts as True and switches to False on each failed check, and each message ends in a pipe
    ''' so a caller can split them. For example, with BranchCode 0, AcNo 5 and Opr 0, ErrorStr ends
    ''' up holding the Msg0042 and Msg0153 texts and the result is False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            IsValid = True
            If mvarBranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0042") & "|"
                IsValid = False
            End If

            If Trim(mvarBranchCode) = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0152") & "|"
                IsValid = False
            End If

            If mvarAcNo = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0042") & "|"
                IsValid = False
            End If

            If mvarOpr = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0153") & "|"
                IsValid = False
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

End Class
