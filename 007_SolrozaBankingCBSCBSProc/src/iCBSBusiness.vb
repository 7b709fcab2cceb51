' Two business classes each hold one record's fields in private members and mirror them to and
' from row 0 of a private DataTable, rsMain. GetRecord asks a data-layer object for a table, keeps
' it in rsMain and copies row 0 into the fields through FillProperties. InsertUpdateRecord copies
' the fields back into row 0 through FillRs and hands the whole table to the data layer. For an
' insert, it first fetches an empty table by looking up a zero key, then adds a row. rsMain
' persists between calls, so an update only works after a GetRecord on the same instance. Every
' error is rethrown through LANVOVEXError with the method name and module name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Carries one record from the table behind dUserForgetPassword: a code and branch, a status, and
''' three groups of node, IP address, operator id and date, named entry, autho and reset, plus a
''' working date.
''' </summary>
Public Class bUserForgetPassword
    Inherits BusinessCommon
    Private mvarCode As Integer        'local copy
    Private mvarAlphaCode As String        'local copy
    Private mvarBranchCode As Integer        'local copy
    Private mvarStatus As Short        'local copy
    Private mvarEntryNode As Integer        'local copy
    Private mvarEntryIpAddress As String        'local copy
    Private mvarEntryOperatorId As Integer        'local copy
    ''' <summary>
    ''' Object rather than Date so it can hold Nothing when the column is DBNull; the other date
    ''' fields here follow the same rule, and FillRs writes each back only when IsDate accepts it.
    ''' </summary>
    Private mvarEntryDate As Object        'local copy
    Private mvarAuthoNode As Integer        'local copy
    Private mvarAuthoIpAddress As String        'local copy
    Private mvarAuthoOperatorId As Integer        'local copy
    Private mvarAuthoDate As Object        'local copy
    Private mvarResetNode As Integer        'local copy
    Private mvarResetIpAddress As String        'local copy
    Private mvarResetOperatorId As Integer        'local copy
    Private mvarResetDate As Object        'local copy
    Private mvarWorkingDate As Object
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError on every rethrow in this class.
    ''' </summary>
    Const g_modName = "Solroza.Banking.CBS.CBSProc.bUserForgetPassword"

    ''' <summary>
    ''' Starts as an empty table with no columns and no rows, so until GetRecord replaces it
    ''' FillProperties has nothing to read and FillRs has nothing to write.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Cleared at the start of each InsertUpdateRecord; nothing else in this class sets it.
    ''' </summary>
    Public ErrorStr As String

    Public Property code() As Integer
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property EntryIpAddress() As String
        Get
            EntryIpAddress = mvarEntryIpAddress
        End Get
        Set(ByVal Value As String)
            mvarEntryIpAddress = Value
        End Set
    End Property


    Public Property EntryOperatorId() As Integer
        Get
            EntryOperatorId = mvarEntryOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOperatorId = Value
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


    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property AuthoIpAddress() As String
        Get
            AuthoIpAddress = mvarAuthoIpAddress
        End Get
        Set(ByVal Value As String)
            mvarAuthoIpAddress = Value
        End Set
    End Property


    Public Property AuthoOperatorId() As Integer
        Get
            AuthoOperatorId = mvarAuthoOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoOperatorId = Value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property


    Public Property ResetNode() As Integer
        Get
            ResetNode = mvarResetNode
        End Get
        Set(ByVal Value As Integer)
            mvarResetNode = Value
        End Set
    End Property

    Public Property ResetIpAddress() As String
        Get
            ResetIpAddress = mvarResetIpAddress
        End Get
        Set(ByVal Value As String)
            mvarResetIpAddress = Value
        End Set
    End Property


    Public Property ResetOperatorId() As Integer
        Get
            ResetOperatorId = mvarResetOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarResetOperatorId = Value
        End Set
    End Property

    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            mvarWorkingDate = Value
        End Set
    End Property

    Public Property ResetDate() As Object
        Get
            ResetDate = mvarResetDate
        End Get
        Set(ByVal Value As Object)
            mvarResetDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces rsMain with the data layer's table for IntCode and returns True after copying its
    ''' first row into the properties. With no rows it returns False and leaves the properties as
    ''' they were. If the data layer returns Nothing, reading Rows.Count fails and the error is
    ''' rethrown.
    ''' </summary>
    Public Function GetRecord(ByRef IntCode As Integer) As Boolean
        Dim GetRecordErr As Boolean
        Dim objDUserForgetPassword As New dUserForgetPassword
        Try

            rsMain = objDUserForgetPassword.GetRecord(IntCode)
            If rsMain.Rows.Count > 0 Then
                ' Only the first row is copied; any further rows stay in rsMain and go back to the
                ' data layer with the next InsertUpdateRecord.
                Call FillProperties()
                GetRecordErr = True
            Else
                GetRecordErr = False
                ' Exit Function skips the Return below, so the result is the function's default,
                ' False, which matches GetRecordErr anyway.
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
        Return GetRecordErr
    End Function

    ''' <summary>
    ''' Reads only the first row. DBNull becomes 0 for numbers, "" for strings and Nothing for
    ''' dates, the reverse of FillRs. Status is Short, so a stored value outside -32768..32767 fails
    ''' the conversion and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    code = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                    AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                    BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                    Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                    EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                    EntryIpAddress = IIf(IsDBNull(.Rows(0)("EntryIpAddress")), "", .Rows(0)("EntryIpAddress"))
                    EntryOperatorId = IIf(IsDBNull(.Rows(0)("EntryOperatorId")), 0, .Rows(0)("EntryOperatorId"))
                    EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), Nothing, .Rows(0)("EntryDate"))
                    AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                    AuthoIpAddress = IIf(IsDBNull(.Rows(0)("AuthoIpAddress")), "", .Rows(0)("AuthoIpAddress"))
                    AuthoOperatorId = IIf(IsDBNull(.Rows(0)("AuthoOperatorId")), 0, .Rows(0)("AuthoOperatorId"))
                    AuthoDate = IIf(IsDBNull(.Rows(0)("AuthoDate")), Nothing, .Rows(0)("AuthoDate"))
                    ResetNode = IIf(IsDBNull(.Rows(0)("ResetNode")), 0, .Rows(0)("ResetNode"))
                    ResetIpAddress = IIf(IsDBNull(.Rows(0)("ResetIpAddress")), "", .Rows(0)("ResetIpAddress"))
                    ResetOperatorId = IIf(IsDBNull(.Rows(0)("ResetOperatorId")), 0, .Rows(0)("ResetOperatorId"))
                    ResetDate = IIf(IsDBNull(.Rows(0)("ResetDate")), Nothing, .Rows(0)("ResetDate"))
                    WorkingDate = IIf(IsDBNull(.Rows(0)("WorkingDate")), Nothing, .Rows(0)("WorkingDate"))
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)


        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties for row 0: a zero number or empty string is written as DBNull, and
    ''' a date field is written only if IsDate accepts it, else DBNull. For example, Status 0 is
    ''' stored as DBNull and reads back as 0, and EntryDate Nothing is stored as DBNull and reads
    ''' back as Nothing. With no rows it writes nothing and raises no error.
    ''' </summary>
    Private Sub FillRs()
        If rsMain.Rows.Count > 0 Then
            With rsMain
                ' DataTable looks up columns by name without regard to case unless two names
                ' differ only by case, so "Code" here reaches the column that FillProperties reads
                ' as "code".
                .Rows(0)("Code") = IIf(code = 0, DBNull.Value, code)
                .Rows(0)("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("EntryIpAddress") = IIf(EntryIpAddress = "", DBNull.Value, EntryIpAddress)
                .Rows(0)("EntryOperatorId") = IIf(EntryOperatorId = 0, DBNull.Value, EntryOperatorId)
                .Rows(0)("EntryDate") = IIf(IsDate(EntryDate), EntryDate, DBNull.Value)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Rows(0)("AuthoIpAddress") = IIf(AuthoIpAddress = "", DBNull.Value, AuthoIpAddress)
                .Rows(0)("AuthoOperatorId") = IIf(AuthoOperatorId = 0, DBNull.Value, AuthoOperatorId)
                .Rows(0)("AuthoDate") = IIf(IsDate(AuthoDate), AuthoDate, DBNull.Value)
                .Rows(0)("ResetNode") = IIf(ResetNode = 0, DBNull.Value, ResetNode)
                .Rows(0)("ResetIpAddress") = IIf(ResetIpAddress = "", DBNull.Value, ResetIpAddress)
                .Rows(0)("ResetOperatorId") = IIf(ResetOperatorId = 0, DBNull.Value, ResetOperatorId)
                .Rows(0)("ResetDate") = IIf(IsDate(ResetDate), ResetDate, DBNull.Value)
                .Rows(0)("WorkingDate") = IIf(IsDate(WorkingDate), WorkingDate, DBNull.Value)
            End With
        End If


    End Sub

    ''' <summary>
    ''' Returns the data layer's result. For Insert it starts from a fresh table, takes the empty
    ''' schema table by looking up code 0, appends a blank row and fills it. For Update it writes
    ''' into the row left by the last GetRecord; if no row is there, FillRs writes nothing and the
    ''' table goes to the data layer unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim InsertUpdateRecordErr As Boolean
        Dim objDUserForgetPassword As New dUserForgetPassword
        Try

            ErrorStr = ""
            ' Or evaluates both sides; rsMain is replaced for every Insert, but for Update only
            ' when it is Nothing.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Relies on code 0 matching no row, so rsMain becomes the data layer's empty table
                ' with its columns and the caller's property values are left as set. The False
                ' this returns is ignored.
                GetRecord(0)
                ' Rows.Add with no values appends a row holding the column defaults; it becomes
                ' Rows(0), which FillRs then fills.
                rsMain.Rows.Add()
            End If
            Call FillRs()

            InsertUpdateRecordErr = objDUserForgetPassword.InsertUpdateRecord(rsMain)

            If InsertUpdateRecordErr = True Then
                ' Reloads the properties from row 0 only after a True result, so they reflect
                ' whatever the data layer left in the row it saved.
                Call FillProperties()
            End If

            InsertUpdateRecord = InsertUpdateRecordErr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objDUserForgetPassword = Nothing
        End Try
    End Function

    ''' <summary>
    ''' userCode is untyped and is handed on to the data layer as given. Errors are rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function IsUserRequestExists(ByVal userCode) As Boolean
        Dim objDUserForgetPassword As New dUserForgetPassword
        Try
            Return objDUserForgetPassword.IsUserRequestExists(userCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsUserRequestExists", g_modName)
        End Try
    End Function

End Class



Partial Public Class bUserTransferMst
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError on every rethrow in this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bUserTransferMst"

    Private mvarBranchCode As Integer        'local copy
    Private mvarUserCode As Integer        'local copy
    Private mvarAlphaCode As String        'local copy
    Private mvarToBranchCode As Integer        'local copy
    Private mvarTrfSpr As Integer        'local copy
    Private mvarTrfOpr As Integer        'local copy
    Private mvarStatus As Integer        'local copy
    Private mvarAcceptOpr As Integer        'local copy
    Private mvarAcceptDate As Object        'local copy
    Private mvarTrfDate As Object        'local copy
    ''' <summary>
    ''' Neither FillProperties nor FillRs reads or writes this field, so GetRecord and
    ''' InsertUpdateRecord leave it as it was.
    ''' </summary>
    Private mvarAuto As Integer

    ''' <summary>
    ''' Starts as Nothing, unlike the forgotten-password class, and stays Nothing if the data layer
    ''' returns Nothing from GetRecord.
    ''' </summary>
    Private rsMain As DataTable
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property UserCode() As Integer
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal Value As Integer)
            mvarUserCode = Value
        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
        End Set
    End Property

    Public Property ToBranchCode() As Integer
        Get
            ToBranchCode = mvarToBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarToBranchCode = Value
        End Set
    End Property

    Public Property TrfOpr() As Integer
        Get
            TrfOpr = mvarTrfOpr
        End Get
        Set(ByVal Value As Integer)
            mvarTrfOpr = Value
        End Set
    End Property

    Public Property TrfSpr() As Integer
        Get
            TrfSpr = mvarTrfSpr
        End Get
        Set(ByVal Value As Integer)
            mvarTrfSpr = Value
        End Set
    End Property


    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property AcceptOpr() As Integer
        Get
            AcceptOpr = mvarAcceptOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAcceptOpr = Value
        End Set
    End Property

    Public Property TrfDate() As Object
        Get
            TrfDate = mvarTrfDate
        End Get
        Set(ByVal Value As Object)
            mvarTrfDate = Value
        End Set
    End Property


    Public Property AcceptDate() As Object
        Get
            AcceptDate = mvarAcceptDate
        End Get
        Set(ByVal Value As Object)
            mvarAcceptDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads Rows(0) directly, so an empty table raises an error that is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataRow
        Try
            rsTemp = rsMain.Rows(0)
            With rsMain
                mvarBranchCode = IIf(IsDBNull(rsTemp("BranchCode")), 0, rsTemp("BranchCode"))
                mvarUserCode = IIf(IsDBNull(rsTemp("UserCode")), 0, rsTemp("UserCode"))
                mvarAlphaCode = IIf(IsDBNull(rsTemp("AlphaCode")), "", rsTemp("AlphaCode"))
                mvarToBranchCode = IIf(IsDBNull(rsTemp("ToBranchCode")), 0, rsTemp("ToBranchCode"))
                mvarTrfOpr = IIf(IsDBNull(rsTemp("TrfOpr")), 0, rsTemp("TrfOpr"))
                mvarTrfSpr = IIf(IsDBNull(rsTemp("TrfSpr")), 0, rsTemp("TrfSpr"))
                mvarStatus = IIf(IsDBNull(rsTemp("Status")), 0, rsTemp("Status"))
                mvarAcceptOpr = IIf(IsDBNull(rsTemp("AcceptOpr")), 0, rsTemp("AcceptOpr"))
                ' The two dates go through GetDateForDB both here and in FillRs, whereas the other
                ' fields map DBNull to 0 or "" only on the way in.
                mvarTrfDate = GetDateForDB(.Rows(0)("TrfDate"))
                mvarAcceptDate = GetDateForDB(.Rows(0)("AcceptDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes every field as it stands, with no mapping of 0 or "" to DBNull, so a zero status is
    ''' stored as 0. Because it reads Rows(0) directly, a Nothing or empty rsMain raises an error
    ''' that is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataRow
        Try
            rsTemp = rsMain.Rows(0)
            With rsMain
                rsTemp("BranchCode") = mvarBranchCode
                rsTemp("UserCode") = mvarUserCode
                rsTemp("AlphaCode") = mvarAlphaCode
                rsTemp("ToBranchCode") = mvarToBranchCode
                rsTemp("TrfOpr") = mvarTrfOpr
                rsTemp("TrfSpr") = mvarTrfSpr
                rsTemp("Status") = mvarStatus
                rsTemp("AcceptOpr") = mvarAcceptOpr
                rsTemp("TrfDate") = GetDateForDB(mvarTrfDate)
                rsTemp("AcceptDate") = GetDateForDB(mvarAcceptDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' The parameters are Short while BranchCode and UserCode are Integer, so a code outside
    ''' -32768..32767 fails conversion before the call. The data layer gets Nothing as its third
    ''' argument. It returns False, leaving the properties untouched, when that call gives Nothing
    ''' or an empty table, but rsMain still takes that result.
    ''' </summary>
    Public Function GetRecord(ByVal PBrCode As Short, ByVal PUsCode As Short) As Boolean
        Dim objDUserTransferMst As dUserTransferMst
        Try
            objDUserTransferMst = New dUserTransferMst
            objDUserTransferMst = New dUserTransferMst
            rsMain = objDUserTransferMst.GetRecord(PBrCode, PUsCode, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            objDUserTransferMst = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's table as it is, with errors rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objDUserTransferMst As dUserTransferMst
        Dim rsTemp As New DataTable
        Try
            objDUserTransferMst = New dUserTransferMst
            rsTemp = objDUserTransferMst.GetList
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Clearing rsTemp here does not reach the caller, because the Return value has already
            ' been taken.
            rsTemp = Nothing
            objDUserTransferMst = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Update mode needs an earlier successful GetRecord. rsMain starts as Nothing, so without one,
    ''' reading Rows(0) fails and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As DataRow
        Dim blnResult As Boolean
        Dim objDUserTransferMst As New dUserTransferMst

        Try
            objDUserTransferMst = New dUserTransferMst

            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' As with the forgotten-password insert, this relies on (0, 0) matching no row, so
                ' that rsMain becomes the data layer's empty table. If the data layer gives
                ' Nothing, NewRow below fails and the error is rethrown through LANVOVEXError.
                GetRecord(0, 0)
            End If

            If (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' NewRow builds a row with the columns of the table that GetRecord(0, 0) left in
                ' rsMain. Adding it makes it Rows(0), the row that FillRs fills.
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            Else
                rsTemp = rsMain.Rows(0)
            End If
            Call FillRs()

            blnResult = objDUserTransferMst.InsertUpdateRecord(rsMain)
            ' Runs whatever the data layer returned, unlike the forgotten-password save, which
            ' reloads only on True. The properties therefore reflect row 0 as the data layer left
            ' it even after a False result.
            Call FillProperties()
            objDUserTransferMst = Nothing
            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
