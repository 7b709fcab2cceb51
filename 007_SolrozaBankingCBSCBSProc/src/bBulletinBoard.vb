' Holds one bulletin-board record as properties and moves it between those properties and a
' DataTable returned by CBSData.dBulletInBoard. GetRecord loads the table for a branch,
' transaction date and Auto key, and FillProperties copies row 0 into the fields.
' InsertUpdateRecord copies the fields back into row 0 through FillRs, saves the table, and
' reloads the fields from it. rsMain is the state these steps share, so an update of an existing
' record needs a prior GetRecord that found a row. The two message lookups pass straight through
' to the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Public Class bBulletinBoard
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBulletinBoard"
    ''' <summary>
    ''' Table last returned by the data layer; every read and write in this class works on its row 0
    ''' only.
    ''' </summary>
    Dim rsMain As DataTable
    Dim mvarBranchCode As Integer
    ''' <summary>
    ''' Object rather than Date so it can hold the DBNull.Value set by FillProperties and pass it
    ''' back to the row unchanged in FillRs; ExpiryDate works the same way.
    ''' </summary>
    Dim mvarTrnDate As Object
    Dim mvarAuto As Integer
    Dim mvarParticulars As String
    Dim mvarNodeID As Integer
    Dim mvarUserId As Integer
    Dim mvarMessageID As Short
    Dim mvarLevelID As Short
    Dim mvarCounter As Short
    Dim mvarMaxCount As Short
    Dim mvarExpired As Short
    Dim mvarExpiryDate As Object
    Dim mvarDailyAuto As Integer

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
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

    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property

    Public Property MessageID() As Short
        Get
            MessageID = mvarMessageID
        End Get
        Set(ByVal Value As Short)
            mvarMessageID = Value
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

    Public Property Counter() As Short
        Get
            Counter = mvarCounter
        End Get
        Set(ByVal Value As Short)
            mvarCounter = Value
        End Set
    End Property

    Public Property MaxCount() As Short
        Get
            MaxCount = mvarMaxCount
        End Get
        Set(ByVal Value As Short)
            mvarMaxCount = Value
        End Set
    End Property

    Public Property Expired() As Short
        Get
            Expired = mvarExpired
        End Get
        Set(ByVal Value As Short)
            mvarExpired = Value
        End Set
    End Property

    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 into the properties, putting 0, an empty string or DBNull.Value in place of
    ''' database nulls so no typed setter receives DBNull. An empty table throws at Rows(0), and the
    ''' error is rethrown through LANVOVEXError with this method's name.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                Me.Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Me.Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
                Me.NodeID = IIf(IsDBNull(.Rows(0).Item("NodeID")), 0, .Rows(0).Item("NodeID"))
                Me.UserId = IIf(IsDBNull(.Rows(0).Item("UserID")), 0, .Rows(0).Item("UserID"))
                Me.MessageID = IIf(IsDBNull(.Rows(0).Item("MessageID")), 0, .Rows(0).Item("MessageID"))
                Me.LevelID = IIf(IsDBNull(.Rows(0).Item("LevelID")), 0, .Rows(0).Item("LevelID"))
                Me.Counter = IIf(IsDBNull(.Rows(0).Item("Counter")), 0, .Rows(0).Item("Counter"))
                Me.MaxCount = IIf(IsDBNull(.Rows(0).Item("MaxCount")), 0, .Rows(0).Item("MaxCount"))
                Me.Expired = IIf(IsDBNull(.Rows(0).Item("Expired")), 0, .Rows(0).Item("Expired"))
                Me.ExpiryDate = IIf(IsDBNull(.Rows(0).Item("ExpiryDate")), System.DBNull.Value, .Rows(0).Item("ExpiryDate"))
                Me.DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current properties into row 0, which must already exist with the data layer's
    ''' columns; TrnDate and ExpiryDate are written as held, so a DBNull loaded earlier goes back as
    ''' null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = mvarBranchCode
                .Rows(0).Item("TrnDate") = mvarTrnDate
                .Rows(0).Item("Auto") = mvarAuto
                ' Both Nothing and an empty string compare equal to "" in VB, so either is stored
                ' as DBNull, the reverse of the null-to-empty substitution in FillProperties.
                .Rows(0).Item("Particulars") = IIf(Me.Particulars = "", System.DBNull.Value, Me.Particulars)
                .Rows(0).Item("NodeID") = mvarNodeID
                .Rows(0).Item("UserID") = mvarUserId
                .Rows(0).Item("MessageID") = mvarMessageID
                .Rows(0).Item("LevelID") = mvarLevelID
                .Rows(0).Item("Counter") = mvarCounter
                .Rows(0).Item("MaxCount") = mvarMaxCount
                .Rows(0).Item("Expired") = mvarExpired
                .Rows(0).Item("ExpiryDate") = Me.ExpiryDate
                .Rows(0).Item("DailyAuto") = mvarDailyAuto
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The row count is coerced to Boolean, so one or more rows fills the properties and returns
    ''' True, while zero rows leaves the properties untouched and returns the default False.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Integer, ByVal iTrnDate As Object, ByVal iAuto As Integer) As Boolean
        Dim objEx As CBSData.dBulletInBoard
        Dim ErrorStr As String = ""
        Try
            objEx = New CBSData.dBulletInBoard
            rsMain = objEx.GetRecord(iBranchCode, iTrnDate, iAuto, ErrorStr)
            If rsMain.Rows.Count Then FillProperties() : Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objEx = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When the data layer reports success, the properties are reloaded from rsMain, so values the
    ''' save wrote into the row show up in them; UpdateMode is taken ByRef but never changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objEx As CBSData.dBulletInBoard
        Try
            objEx = New CBSData.dBulletInBoard
            ' For an insert, or when nothing has been loaded, GetRecord with Auto 0 replaces the
            ' new empty table with the data layer's table for this branch and date, and a blank
            ' row is appended to it. In update mode row 0 from the last GetRecord is overwritten
            ' in place.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New Data.DataTable
                Call GetRecord(BranchCode, TrnDate, 0)
                Dim dr As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' Must run after the table exists and before the save, or the data layer receives the
            ' row's earlier values.
            FillRs()
            Dim iResp As Boolean = objEx.InsertUpdateRecord(rsMain)
            If iResp Then FillProperties()
            Return iResp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objEx = Nothing
        End Try
    End Function

    Public Function GetCommonMessages() As DataTable
        Dim objEx As CBSData.dBulletInBoard
        Try
            objEx = New CBSData.dBulletInBoard
            GetCommonMessages = objEx.GetCommonMessages()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommonMessages", gModuleName)
        Finally
            objEx = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, user and node filters to the data layer together with gPassingLevel
    ''' computed for the same user id, and returns the data layer's table unchanged.
    ''' </summary>
    Public Function GetPrivateMessages(ByVal iBranchCode As Integer, ByVal iUserID As Integer, ByVal iNodeID As Integer) As DataTable
        Dim objEx As CBSData.dBulletInBoard
        Try
            objEx = New CBSData.dBulletInBoard
            GetPrivateMessages = objEx.GetPrivateMessages(iBranchCode, iUserID, iNodeID, gPassingLevel(iUserID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrivateMessages", gModuleName)
        Finally
            objEx = Nothing
        End Try
    End Function

End Class
