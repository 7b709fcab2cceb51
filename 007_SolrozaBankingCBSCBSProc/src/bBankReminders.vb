' Loads, edits and saves bank reminder rows, keeping one row's values in properties that mirror
' its columns. GetRecord asks dBankReminders for a row, keeps it in rsMain and copies it into the
' properties. InsertUpdateRecord copies the properties back into row 0 of rsMain, hands the table
' to the data layer, then re-reads the row. GenerateReminders sets the fields shared by a batch
' once, then inserts one row per target, all on the same instance state. Every public method
' rethrows, through LANVOVEXError, any exception raised inside it, tagged with the method name and
' g_modName.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml.XPath

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions
Public Class bBankReminders
    Inherits BusinessCommon

    ''' <summary>
    ''' A zero, empty or default value in these fields means "no value": FillRs writes DBNull for
    ''' it, and FillProperties turns a DBNull back into it.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarUserID As Integer 'local copy
    Private mvarReminderType As Short 'local copy
    Private mvarMessage As String 'local copy
    Private mvarLevelID As Short 'local copy
    Private mvarRemindDate As Date 'local copy
    Private mvarRemindExpDate As DateTime 'local copy
    Private mvarEntryDate As Date 'local copy
    Private mvarEntryOpr As String 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarEntryIP As String 'local copy
    Private mvarBatchid As Integer 'local copy
    Private mvarRemoveOpr As Integer 'local copy
    Private mvarRemoveDateTime As Date 'local copy
    Private mvarRemoveNode As Integer 'local copy
    Private mvarRemoveIP As String 'local copy
    Public ErrorStr As String

    ''' <summary>
    ''' Table returned by the data layer; FillProperties and FillRs only ever touch Rows(0).
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Holds the row appended by InsertUpdateRecord in insert mode.
    ''' </summary>
    Private dr As DataRow

    Private Const g_modName As String = "bBankReminders"

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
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

    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal Value As Integer)
            mvarUserID = Value
        End Set
    End Property

    Public Property ReminderType() As Short
        Get
            ReminderType = mvarReminderType
        End Get
        Set(ByVal Value As Short)
            mvarReminderType = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Message = mvarMessage
        End Get
        Set(ByVal Value As String)
            mvarMessage = Value
        End Set
    End Property

    Public Property LevelID() As Short
        Get
            LevelID = mvarLevelID
        End Get
        Set(ByVal Value As Short)
            mvarLevelID = Value
        End Set
    End Property

    Public Property RemindDate() As Date
        Get
            RemindDate = mvarRemindDate
        End Get
        Set(ByVal Value As Date)
            mvarRemindDate = Value
        End Set
    End Property

    Public Property RemindExpDate() As DateTime
        Get
            RemindExpDate = mvarRemindExpDate
        End Get
        Set(ByVal Value As DateTime)
            mvarRemindExpDate = Value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property EntryOpr() As String
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As String)
            mvarEntryOpr = Value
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryIP() As String
        Get
            EntryIP = mvarEntryIP
        End Get
        Set(ByVal Value As String)
            mvarEntryIP = Value
        End Set
    End Property

    Public Property Batchid() As Integer
        Get
            Batchid = mvarBatchid
        End Get
        Set(ByVal Value As Integer)
            mvarBatchid = Value
        End Set
    End Property

    Public Property RemoveOpr() As Integer
        Get
            RemoveOpr = mvarRemoveOpr
        End Get
        Set(ByVal Value As Integer)
            mvarRemoveOpr = Value
        End Set
    End Property

    Public Property RemoveDateTime() As Date
        Get
            RemoveDateTime = mvarRemoveDateTime
        End Get
        Set(ByVal Value As Date)
            mvarRemoveDateTime = Value
        End Set
    End Property

    Public Property RemoveNode() As Integer
        Get
            RemoveNode = mvarRemoveNode
        End Get
        Set(ByVal Value As Integer)
            mvarRemoveNode = Value
        End Set
    End Property

    Public Property RemoveIP() As String
        Get
            RemoveIP = mvarRemoveIP
        End Get
        Set(ByVal Value As String)
            mvarRemoveIP = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row or the
    ''' indexer throws; a null number becomes 0, a null string becomes "" and a null date becomes
    ''' CDate(Nothing).
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        ' Auto is only read here; FillRs never writes it, so the row keeps whatever key it already
        ' holds.
        AutoID = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
        BranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchCode")), 0, rsTemp.Rows(0).Item("BranchCode"))
        UserID = IIf(IsDBNull(rsTemp.Rows(0).Item("UserID")), 0, rsTemp.Rows(0).Item("UserID"))
        ReminderType = IIf(IsDBNull(rsTemp.Rows(0).Item("ReminderType")), 0, rsTemp.Rows(0).Item("ReminderType"))
        Message = IIf(IsDBNull(rsTemp.Rows(0).Item("Message")), "", rsTemp.Rows(0).Item("Message"))
        LevelID = IIf(IsDBNull(rsTemp.Rows(0).Item("LevelID")), 0, rsTemp.Rows(0).Item("LevelID"))
        RemindDate = IIf(IsDBNull(rsTemp.Rows(0).Item("RemindDate")), CDate(Nothing), rsTemp.Rows(0).Item("RemindDate"))
        RemindExpDate = IIf(IsDBNull(rsTemp.Rows(0).Item("RemindExpDate")), CDate(Nothing), rsTemp.Rows(0).Item("RemindExpDate"))
        EntryDate = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryDate")), CDate(Nothing), rsTemp.Rows(0).Item("EntryDate"))
        EntryOpr = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryOpr")), "", rsTemp.Rows(0).Item("EntryOpr"))
        EntryNode = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryNode")), 0, rsTemp.Rows(0).Item("EntryNode"))
        Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
        EntryIP = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryIP")), "", rsTemp.Rows(0).Item("EntryIP"))
        Batchid = IIf(IsDBNull(rsTemp.Rows(0).Item("Batchid")), 0, rsTemp.Rows(0).Item("Batchid"))
        RemoveOpr = IIf(IsDBNull(rsTemp.Rows(0).Item("RemoveOpr")), 0, rsTemp.Rows(0).Item("RemoveOpr"))
        ' RemoveDateTime goes through the base-class helper GetDateFromDB instead of the IIf null
        ' check used for the other columns.
        RemoveDateTime = Me.GetDateFromDB(rsTemp.Rows(0).Item("RemoveDateTime"))
        RemoveNode = IIf(IsDBNull(rsTemp.Rows(0).Item("RemoveNode")), 0, rsTemp.Rows(0).Item("RemoveNode"))
        RemoveIP = IIf(IsDBNull(rsTemp.Rows(0).Item("RemoveIP")), "", rsTemp.Rows(0).Item("RemoveIP"))
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: each 0, "" or CDate(Nothing) property is stored as DBNull, so a
    ''' real zero (for example BranchCode 0) cannot be saved as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        rsTemp.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
        rsTemp.Rows(0).Item("UserID") = IIf(UserID = 0, System.DBNull.Value, UserID)
        rsTemp.Rows(0).Item("ReminderType") = IIf(ReminderType = 0, System.DBNull.Value, ReminderType)
        rsTemp.Rows(0).Item("Message") = IIf(Message = "", System.DBNull.Value, Message)
        rsTemp.Rows(0).Item("LevelID") = IIf(LevelID = 0, System.DBNull.Value, LevelID)
        rsTemp.Rows(0).Item("RemindDate") = IIf(RemindDate = CDate(Nothing), System.DBNull.Value, RemindDate)
        rsTemp.Rows(0).Item("RemindExpDate") = IIf(RemindExpDate = CDate(Nothing), System.DBNull.Value, RemindExpDate)
        rsTemp.Rows(0).Item("EntryDate") = IIf(EntryDate = CDate(Nothing), System.DBNull.Value, EntryDate)
        rsTemp.Rows(0).Item("EntryOpr") = IIf(EntryOpr = "", System.DBNull.Value, EntryOpr)
        rsTemp.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
        ' Status is written as it stands, so a Status of 0 is stored as 0, not as null.
        rsTemp.Rows(0).Item("Status") = mvarStatus
        rsTemp.Rows(0).Item("EntryIP") = IIf(EntryIP = "", System.DBNull.Value, EntryIP)
        rsTemp.Rows(0).Item("Batchid") = IIf(Batchid = 0, System.DBNull.Value, Batchid)
        rsTemp.Rows(0).Item("RemoveOpr") = IIf(RemoveOpr = 0, System.DBNull.Value, RemoveOpr)
        ' GetDateForDB pairs with the GetDateFromDB call in FillProperties.
        rsTemp.Rows(0).Item("RemoveDateTime") = Me.GetDateForDB(RemoveDateTime)
        rsTemp.Rows(0).Item("RemoveNode") = IIf(RemoveNode = 0, System.DBNull.Value, RemoveNode)
        rsTemp.Rows(0).Item("RemoveIP") = IIf(RemoveIP = "", System.DBNull.Value, RemoveIP)
        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a row. Otherwise the result keeps its default
    ''' False and the properties are left as they were, while rsMain still holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean

        Dim db As dBankReminders

        '******************************************************
        'To return a recordset based on a single criterion
        'Possible criterion: Primary Key
        'Output: one complete row of a recordset
        'Errirs: raises to parent
        '********************************************************

        Try
            db = New dBankReminders
            rsMain = db.GetRecord(pAuto)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' In insert mode rsMain is rebuilt and a new row is added before the properties are copied in.
    ''' In any other mode the rsMain from an earlier GetRecord is reused, and its row 0 is
    ''' overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            '******************************************************
            'To insert a new row or update old row based on the data
            '********************************************************

            Dim retval As Boolean
            Dim db As New dBankReminders
            ' GetRecord(0) replaces the new DataTable with the data layer's result, which gives
            ' rsMain its columns before a row is appended.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            ' FillRs writes Rows(0), so this appended row is the one filled only when GetRecord(0)
            ' came back with no rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs() 'Fill the recordset
            retval = db.InsertUpdateRecord(rsMain)
            db = Nothing

            ' After a successful save, the properties are re-read from row 0 so they match what
            ' the table now holds.
            If retval Then
                FillProperties()
            End If

            InsertUpdateRecord = retval
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the messages the user should see, each followed by "|". It returns "" when the user
    ''' is not found or the data layer returns no rows.
    ''' </summary>
    Public Function GetListToDisplay(ByVal pUserID As Integer, ByVal pWorkingDate As Date) As String
        Dim strString As String
        Dim db As dBankReminders
        Dim rsTemp As DataTable
        Dim i As Integer
        Dim lLevelID As Short
        Dim lUserLevel As Short
        Dim objUser As bUsers

        Try
            objUser = New bUsers
            ' The user's PassingLevel is the level each reminder is matched against.
            If objUser.GetRecord(pUserID) Then
                lUserLevel = objUser.PassingLevel
            Else
                GetListToDisplay = ""
                Exit Function
            End If

            db = New dBankReminders
            rsTemp = db.GetListToDisplay(pUserID, pWorkingDate)
            If rsTemp.Rows.Count = 0 Then
                GetListToDisplay = ""
                Exit Function
            End If
            For i = 0 To rsTemp.Rows.Count - 1
                ' A null or 0 LevelID counts as the user's own level, so that reminder is always
                ' shown. For example, with PassingLevel 3 and rows at levels 0, 3 and 5 holding A,
                ' B and C, the result is "A|B|".
                lLevelID = IIf(IsDBNull(rsTemp.Rows(i).Item("LevelID")), 0, rsTemp.Rows(i).Item("LevelID"))
                If lLevelID = 0 Then lLevelID = lUserLevel
                If (lUserLevel = lLevelID) Then
                    strString = strString & IIf(IsDBNull(rsTemp.Rows(i).Item("Message")), "", rsTemp.Rows(i).Item("Message")) & "|"
                End If
            Next
            db = Nothing
            objUser = Nothing
            rsTemp = Nothing
            ' If rows came back but none matched, strString was never assigned, so the result is
            ' Nothing rather than "".
            GetListToDisplay = strString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToDisplay", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Validates the date range, then inserts one reminder row per target in pUserSelData, or a
    ''' single row when pUserSelData is empty. It returns False with ErrorStr set when a date check
    ''' fails.
    ''' </summary>
    Public Function GenerateReminders(ByVal pBrCode As Integer, ByVal pWorkingDate As Object, ByVal pUserID As Integer, ByVal pNodeID As Integer, ByVal pReminderType As Short, ByVal pMessage As String, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pUserSelData As String, ByVal pEntryIP As String) As Boolean
        Dim lusertempdata As Object
        Dim ltemplist As Object
        Dim blnretval As Boolean
        Dim lvalue As Integer
        Dim lDbparams As dBankParameters
        Try
            'Check Dates
            If pStDate < CDate(pWorkingDate) Then
                ErrorStr = Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg0034")
                GenerateReminders = False
                Exit Function
            End If
            ' Equal start and end dates pass; only a start after the end is rejected.
            If pStDate > pEndDate Then
                ErrorStr = Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg0035")
                GenerateReminders = False
                Exit Function
            End If

            ' These values are set once and carried into every row inserted below, because each
            ' insert reads the same properties.
            Me.EntryDate = CDate(pWorkingDate)
            Me.EntryOpr = CStr(pUserID)
            Me.EntryNode = pNodeID
            Me.Message = pMessage
            Me.ReminderType = pReminderType
            Me.RemindDate = pStDate
            Me.RemindExpDate = pEndDate
            lDbparams = New dBankParameters
            ' One batch id is taken for the whole call, so every row generated here shares it;
            ' RemoveReminders works from a list of batch ids.
            Me.Batchid = lDbparams.GetNextAutoNo("BankReminders", "Batchid")
            Me.EntryIP = pEntryIP
            If pUserSelData <> "" Then
                ' Entries are "|"-separated and the loop stops at UBound - 1, so the list is
                ' expected to end with "|". For example, "5^a|7^b|" splits into three parts, and
                ' only "5^a" and "7^b" are used. Input with no "|" at all runs no iteration and
                ' returns False.
                lusertempdata = Split(pUserSelData, "|")
                For lvalue = 0 To UBound(lusertempdata) - 1
                    ltemplist = Split(lusertempdata(lvalue), "^")
                    ' Only the text before the first "^" is used, and Val turns non-numeric text
                    ' into 0, which FillRs then stores as null. Type 1 targets a level, type 2 a
                    ' branch and type 3 a user; each case clears the other two targets, and any
                    ' other type leaves them as they were.
                    Select Case pReminderType
                        Case 1
                            UserID = 0 : BranchCode = 0
                            LevelID = CShort(Val(ltemplist(0)))
                        Case 2
                            UserID = 0 : LevelID = 0
                            BranchCode = CInt(Val(ltemplist(0)))
                        Case 3
                            BranchCode = 0 : LevelID = 0
                            UserID = CInt(Val(ltemplist(0)))
                    End Select
                    ' Each insert rebuilds rsMain, and blnretval keeps only the result of the last
                    ' insert.
                    blnretval = InsertUpdateRecord(DataUpdateEnum.Insert)
                Next
            Else
                ' With no selection, a single row is inserted using whatever UserID, BranchCode
                ' and LevelID the instance already holds.
                blnretval = InsertUpdateRecord(DataUpdateEnum.Insert)
            End If

            GenerateReminders = blnretval
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateReminders", g_modName)
        Finally
            lDbparams = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's result unchanged, typed as Object.
    ''' </summary>
    Public Function GetListForRemove(ByVal pOpr As Integer, ByVal pWorkingdate As Date) As Object
        Dim db As dBankReminders
        Try
            db = New dBankReminders
            GetListForRemove = db.GetListForRemove(pOpr, pWorkingdate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForRemove", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands the removal details to the data layer and returns its result; this method does not
    ''' change any properties.
    ''' </summary>
    Public Function RemoveReminders(ByVal pBatchidList As String, ByVal pRemoveOpr As Integer, ByVal pRemoveDate As Date, ByVal pRemoveNode As Integer, ByVal pRemoveIP As String) As Boolean
        Dim db As dBankReminders
        Try
            db = New dBankReminders
            Return db.RemoveReminders(pBatchidList, pRemoveOpr, pRemoveDate, pRemoveNode, pRemoveIP)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveReminders", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pEmpId and pUserId are passed ByRef to the data layer, so any values it assigns come back to
    ''' the caller.
    ''' </summary>
    Public Function CheckEmployeeAlertActive(ByVal pCustNo As Long, ByRef pEmpId As String, ByRef pUserId As Int32) As Boolean
        Dim db As dBankReminders
        Try
            db = New dBankReminders
            CheckEmployeeAlertActive = db.CheckEmployeeAlertActive(pCustNo, pEmpId, pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckEmployeeAlertActive", g_modName)
        Finally
            db = Nothing
        End Try
    End Function
End Class
