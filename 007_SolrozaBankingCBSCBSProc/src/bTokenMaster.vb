' Keeps one token record, keyed by branch and token number, in private fields and moves it to and
' from a DataTable held in rsMain. GetRecord loads the table and copies its first row into the
' properties. InsertUpdateRecord writes the properties into that row, or on insert into a new row
' dated from FetchWorkingDate, saves the table and reloads the properties. ReleaseToken chains the
' two to set a token's status to 0, IsValid checks the key fields and operator and gathers
' messages in ErrorStr, and the list and duplicate lookups pass straight through to the data
' layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CommonFunctions
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTokenMaster
    Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTokenMaster"

    Private mvarBranchCode As Integer
    Private mvarNumber As String
    Private mvarDescription As String
    Private mvarRemark As String
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value, which FillProperties stores for a null issue
    ''' date and FillRs writes back unchanged.
    ''' </summary>
    Private mvarIssuedDate As Object
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Cleared by InsertUpdateRecord and IsValid; IsValid fills it with messages, each followed by
    ''' "|".
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Table from the last GetRecord call; its Rows(0) is read by FillProperties and written by
    ''' FillRs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the new row on insert, then to Rows(0) by FillRs.
    ''' </summary>
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Number() As String
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As String)
            mvarNumber = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal Value As String)
            mvarRemark = Value
        End Set
    End Property

    Public Property IssuedDate() As Object
        Get
            IssuedDate = mvarIssuedDate
        End Get
        Set(ByVal Value As Object)
            mvarIssuedDate = Value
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

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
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

    ''' <summary>
    ''' Copies Rows(0) into the properties, replacing DBNull with 0 for numbers, "" for strings and
    ''' DBNull.Value for the issue date. Needs at least one row; GetRecord only calls it after
    ''' checking the count, and InsertUpdateRecord only after a successful save.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Number = IIf(IsDBNull(rsMain.Rows(0)("TokenNo")), "", rsMain.Rows(0)("TokenNo"))
            Description = IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description"))
            Remark = IIf(IsDBNull(rsMain.Rows(0)("Remark")), "", rsMain.Rows(0)("Remark"))
            IssuedDate = IIf(IsDBNull(rsMain.Rows(0)("IssuedDate")), System.DBNull.Value, rsMain.Rows(0)("IssuedDate"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            OperatorID = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: 0 and "" become DBNull, and because VB's = treats Nothing as
    ''' equal to "", an unset string property is stored as DBNull too. Status is always written as
    ''' it is. Example: Number "T5", Remark Nothing and OperatorID 0 give TokenNo "T5", Remark
    ''' DBNull and Operator DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("TokenNo") = IIf(Number = "", System.DBNull.Value, Number)
            dr("Description") = IIf(Description = "", System.DBNull.Value, Description)
            dr("Remark") = IIf(Remark = "", System.DBNull.Value, Remark)
            ' IsNothing is False for DBNull.Value, so a DBNull issue date from FillProperties
            ' passes through unchanged; only a property that was never set is turned into DBNull
            ' here.
            dr("IssuedDate") = IIf(IsNothing(IssuedDate), System.DBNull.Value, IssuedDate)
            dr("Status") = Status
            dr("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the lookup for the branch and token number and returns True only when
    ''' it has a row, after loading Rows(0) into the properties. Otherwise it returns False and
    ''' leaves the properties as they were, and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TokenID As String) As Boolean
        Dim objData As dTokenMaster
        Try
            objData = New dTokenMaster
            rsMain = objData.GetRecord(BranchID, TokenID, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties and returns the data layer's result; on success Rows(0) is read back,
    ''' so the properties match the saved row, for example "" where a string went in as Nothing. In
    ''' update mode it writes over the row from an earlier GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As dTokenMaster

        Try
            ErrorStr = ""
            objData = New dTokenMaster

            ' With no table yet, loads the record for the current branch and number. A match
            ' replaces every property with the stored values before anything is written, even in
            ' insert mode. With no match rsMain stays empty, so in update mode FillRs finds no
            ' Rows(0) to write.
            If rsMain Is Nothing Then
                GetRecord(mvarBranchCode, mvarNumber)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Refreshes rsMain with the 0, "" lookup before a new row is appended; FillRs
                ' fills Rows(0), so the new row is the one saved when this lookup returns an empty
                ' table. The working date is fetched afterwards with mvarBranchCode, which an
                ' empty lookup leaves as the caller set it. On insert this date replaces any
                ' IssuedDate the caller gave, unless it comes back as DBNull.
                GetRecord(0, "")

                'Get the ProcessDate and Set it to the IssuedDate
                Dim dbProcessDate As Object = FetchWorkingDate(mvarBranchCode)
                If Not IsDBNull(dbProcessDate) Then
                    mvarIssuedDate = dbProcessDate
                End If

                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    Private Sub RecordChanges()
    End Sub

    ''' <summary>
    ''' Returns the data layer's token table for the branch; the ByRef argument is not changed here.
    ''' </summary>
    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim objData As dTokenMaster
        Dim dt As DataTable

        Try
            objData = New dTokenMaster
            dt = objData.GetList(BranchCode)
            GetList = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's used-token table for the branch; the ByRef argument is not changed
    ''' here.
    ''' </summary>
    Public Function GetUsedTokens(ByRef BranchCode As Integer) As DataTable
        Dim objData As dTokenMaster
        Dim dt As DataTable

        Try
            objData = New dTokenMaster
            dt = objData.GetUsedTokens(BranchCode)
            GetUsedTokens = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUsedTokens", g_modName)
        Finally
            objData = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's duplicate check for the branch and token number.
    ''' </summary>
    Public Function CheckDuplicate(ByRef BranchCode As Integer, ByRef TokenNum As String) As Boolean
        Dim objData As dTokenMaster

        Try
            objData = New dTokenMaster
            CheckDuplicate = objData.CheckDuplicate(BranchCode, TokenNum)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    'To get the Unused tokens from the Token Master
    Public Function GetUnUsedTokens(ByVal BranchID As Integer) As DataTable
        Dim objData As dTokenMaster
        Try
            objData = New dTokenMaster
            GetUnUsedTokens = objData.GetUnUsedTokens(BranchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUsedTokens", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs every check instead of stopping at the first, appending each failing message and a "|"
    ''' to ErrorStr. Example: branch 0, number "T5" and operator 0 give the branch message, "|", the
    ''' operator message, "|" and a result of False. Trim of an unset Number gives "", so it fails
    ''' the number check. Supervisor, Status and the other fields are not checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            IsValid = True

            If mvarBranchCode = 0 Then
                ErrorStr = CStr(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0042")) & "|" 'No branch code defined
                IsValid = False
            End If

            If Trim(mvarNumber) = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0152") & "|" 'No Token No Defined
                IsValid = False
            End If

            If mvarOperator = 0 Then
                ErrorStr = ErrorStr & CStr(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0153")) & "|" 'No operator defined
                IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the token by branch and number, sets Status to 0 and saves in update mode. Because
    ''' GetRecord has just filled rsMain, InsertUpdateRecord skips its reload and writes over the
    ''' loaded row. Returns False without saving when no record is found.
    ''' </summary>
    Public Function ReleaseToken(ByVal iBranchId As Integer, ByVal sTokenId As String) As Boolean
        Try
            ReleaseToken = False

            If GetRecord(iBranchId, sTokenId) Then

                'Free the token
                Status = 0

                'Update the Record
                ReleaseToken = InsertUpdateRecord(DataUpdateEnum.Update)

            Else
                ReleaseToken = False
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseToken", g_modName)
        End Try
    End Function

End Class
