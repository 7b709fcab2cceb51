''' <summary>
''' Holds one transaction type record (a code, a name and four short-valued flags) and moves it
''' between its properties and a table returned by the data layer. GetRecord loads the table into
''' rsMain and copies its first row into the properties. InsertUpdateRecord writes the properties
''' back. In Update mode it first reloads the stored row by Code and logs each changed field to
''' change history. In Insert mode it appends a new row to rsMain, so rsMain must already hold a
''' table, such as one left by an earlier GetRecord. Null columns and 0 or empty values map onto
''' each other in both directions.
''' </summary>
Public Class bTransactionType
    Inherits BusinessCommon
    Private Const g_modName As String = "bTransactionType"

    ''' <summary>
    ''' Key of the record, used to reload the row in Update mode and passed as the record key of
    ''' each change history entry.
    ''' </summary>
    Private mvarCode As Short
    Private mvarName As String
    Private mvarCash As Short
    Private mvarClearing As Short
    Private mvarTransfer As Short
    Private mvarAdviceFlag As Short
    ''' <summary>
    ''' Operator passed to every change history entry, so callers set it before an update.
    ''' </summary>
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' Table shared by every method here; only its first row is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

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

    Public Property Cash() As Short
        Get
            Cash = mvarCash
        End Get
        Set(ByVal Value As Short)
            mvarCash = Value
        End Set
    End Property

    Public Property Clearing() As Short
        Get
            Clearing = mvarClearing
        End Get
        Set(ByVal Value As Short)
            mvarClearing = Value
        End Set
    End Property

    Public Property Transfer() As Short
        Get
            Transfer = mvarTransfer
        End Get
        Set(ByVal Value As Short)
            mvarTransfer = Value
        End Set
    End Property

    Public Property AdviceFlag() As Short
        Get
            AdviceFlag = mvarAdviceFlag
        End Get
        Set(ByVal Value As Short)
            mvarAdviceFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to have at least one row; GetRecord checks this before calling. Each null
    ''' column becomes 0, or an empty string for Name.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")) = True, 0, rsMain.Rows(0).Item("Code"))
            Name = IIf(IsDBNull(rsMain.Rows(0).Item("Name")) = True, "", rsMain.Rows(0).Item("Name"))
            Cash = IIf(IsDBNull(rsMain.Rows(0).Item("Cash")) = True, 0, rsMain.Rows(0).Item("Cash"))
            Clearing = IIf(IsDBNull(rsMain.Rows(0).Item("Clearing")) = True, 0, rsMain.Rows(0).Item("Clearing"))
            Transfer = IIf(IsDBNull(rsMain.Rows(0).Item("Transfer")) = True, 0, rsMain.Rows(0).Item("Transfer"))
            AdviceFlag = IIf(IsDBNull(rsMain.Rows(0).Item("AdviceFlag")) = True, 0, rsMain.Rows(0).Item("AdviceFlag"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    'Fills up a disconnected recordset from the given property values
    Private Sub FillRs()
        Try
            ' Writes into the first row of rsMain.
            dr = rsMain.Rows(0)
            ' Mirrors FillProperties: 0 or an empty string is stored as null, so a flag set to 0
            ' is saved as null rather than 0.
            dr("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr("Name") = IIf(Name = "", DBNull.Value, Name)
            dr("Cash") = IIf(Cash = 0, DBNull.Value, Cash)
            dr("Clearing") = IIf(Clearing = 0, DBNull.Value, Clearing)
            dr("Transfer") = IIf(Transfer = 0, DBNull.Value, Transfer)
            dr("AdviceFlag") = IIf(AdviceFlag = 0, DBNull.Value, AdviceFlag)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties when the data layer returns any row. On False the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal TrnCode As Short) As Boolean
        Dim dTransactionType As CBSData.dTransactionType
        Try
            dTransactionType = New CBSData.dTransactionType
            rsMain = dTransactionType.GetRecord(TrnCode, "")
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dTransactionType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read. The result is whatever the data layer's InsertUpdateRecord returns
    ''' for the filled table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim CBSData As Object
        Try
            CBSData = New CBSData.dTransactionType
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                CBSData = New CBSData.dTransactionType
                ' Reloading by Code makes RecordChanges compare the properties against what is
                ' stored now, not against an earlier load.
                rsMain = CBSData.GetRecord(Code)
                Call RecordChanges()
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            Call FillRs()
            InsertUpdateRecord = CBSData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord = True Then
                InsertUpdateRecord = True
            Else
                InsertUpdateRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Compares the stored first row with the current properties and adds one history entry per
    ''' differing field. All entries from one call share a single KeyID. Example: stored Cash 0 and
    ''' Clearing 1, properties Cash 1 and Clearing 1, gives one entry for Cash with old 0 and new 1.
    ''' </summary>
    Private Sub RecordChanges()
        Dim DateAppl As Object
        Dim KeyID As Integer
        Dim OldTrnName As String
        Dim OldCash, OldClearing, OldTransfer, OldAdviceFlag As Short
        Dim HasChanged As Boolean
        Dim ChangeHist As bChangeHistory
        Dim bRunning As bRunningNumbers

        Dim ApplCode, Counter As Short
        Try
            ' ApplCode goes to FetchWorkingDate and to every entry. Counter is passed through Val
            ' as the count argument of each entry.
            Const CUST_CONST As Short = 9999
            Const AUTO_AUTH As Short = 1
            ApplCode = CUST_CONST
            Counter = AUTO_AUTH
            DateAppl = FetchWorkingDate(ApplCode)

            bRunning = New bRunningNumbers
            ' The batch number is taken before any comparison, so one is consumed even when no
            ' field differs.
            KeyID = bRunning.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' Nulls are read as 0 or an empty string, as in FillProperties, so a stored null
                ' against a property of 0 creates no entry.
                OldTrnName = IIf(IsDBNull(rsMain.Rows(0).Item("Name")) = True, "", rsMain.Rows(0).Item("Name"))
                OldCash = IIf(IsDBNull(rsMain.Rows(0).Item("Cash")) = True, 0, rsMain.Rows(0).Item("Cash"))
                OldClearing = IIf(IsDBNull(rsMain.Rows(0).Item("Clearing")) = True, 0, rsMain.Rows(0).Item("Clearing"))
                OldTransfer = IIf(IsDBNull(rsMain.Rows(0).Item("Transfer")) = True, 0, rsMain.Rows(0).Item("Transfer"))
                OldAdviceFlag = IIf(IsDBNull(rsMain.Rows(0).Item("AdviceFlag")) = True, 0, rsMain.Rows(0).Item("AdviceFlag"))

                ChangeHist = New bChangeHistory
                If OldTrnName <> Name Then
                    HasChanged = True
                    ' Each entry carries the old and new value, readable old and new labels, the
                    ' working date, the operator and mvarCode as the key.
                    ChangeHist.AddChanges(ApplCode, KeyID, "transactiontype", "Name", OldTrnName, "Old Name: " & OldTrnName, Name, "New Name: " & Name, 0, 0, DateAppl, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(Counter), Nothing)
                End If
                If OldCash <> Cash Then
                    HasChanged = True
                    ChangeHist.AddChanges(ApplCode, KeyID, "transactiontype", "Cash", OldCash, "Old Cash: " & OldCash, Cash, "New Cash: " & Cash, 0, 0, DateAppl, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(Counter), Nothing)
                End If
                If OldClearing <> Clearing Then
                    HasChanged = True
                    ChangeHist.AddChanges(ApplCode, KeyID, "transactiontype", "Clearing", OldClearing, "Old Clearing: " & OldClearing, Clearing, "New Clearing: " & Clearing, 0, 0, DateAppl, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(Counter), Nothing)
                End If
                If OldTransfer <> Transfer Then
                    HasChanged = True
                    ChangeHist.AddChanges(ApplCode, KeyID, "transactiontype", "Transfer", OldTransfer, "Old Transfer: " & OldTransfer, Transfer, "New Transfer: " & Transfer, 0, 0, DateAppl, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(Counter), Nothing)
                End If
                If OldAdviceFlag <> AdviceFlag Then
                    HasChanged = True
                    ChangeHist.AddChanges(ApplCode, KeyID, "transactiontype", "AdviceFlag", OldAdviceFlag, "Old AdviceFlag: " & OldAdviceFlag, AdviceFlag, "New AdviceFlag: " & AdviceFlag, 0, 0, DateAppl, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarCode, 0, Val(Counter), Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Passes both options straight to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As Solroza.Banking.CBS.Enums.EnumClass.myListOptions, ByVal TrnType As Solroza.Banking.CBS.Enums.EnumClass.TransactionTypeEnum) As DataTable
        Dim CBSData As Object
        Try
            CBSData = New CBSData.dTransactionType
            GetList = CBSData.GetList(intListOpt, TrnType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
End Class
