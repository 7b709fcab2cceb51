' Keeps one minimum-balance account type mapping in memory and moves it between a DataTable from
' dMinBalanceAcMapping and five typed properties. GetRecord loads the table and copies its first
' row into the properties. A caller then sets the properties and calls InsertUpdateRecord, which
' writes them back with FillRs, saves the table through the data layer and re-reads the row. For
' updates, RecordChanges compares the still-unmodified row with the new property values and logs
' each difference under one batch ID, so it must run before FillRs. Inserts get a single history
' entry keyed by Auto after the save.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Web
Imports System.Web.Services

Public Class bMinBalanceAcMapping
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMinBalanceAcMapping"

    'local variable(s) to hold property value(s)
    Private mvarAuto As Long 'local copy
    Private mvarAcTypeCode As Long 'local copy
    Private mvarAcTypeName As String 'local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarStatus As Long 'local copy

    ''' <summary>
    ''' Table from the most recent GetRecord; all reads and writes use its first row, and
    ''' InsertUpdateRecord saves the whole table.
    ''' </summary>
    Private rsMain As DataTable
    Private iBatchID As Int32
    Private bDataChanged As Boolean
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are passed into both the insert and the update change-history
    ''' calls, so set them before InsertUpdateRecord.
    ''' </summary>
    Public CorrectedOpr As Int32
    Public CorrectedNode As Integer

    Private dr As DataRow

    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property


    Public Property AcTypeCode() As Long
        Get
            AcTypeCode = mvarAcTypeCode
        End Get
        Set(ByVal Value As Long)
            mvarAcTypeCode = Value
        End Set
    End Property


    Public Property AcTypeName() As String
        Get
            AcTypeName = mvarAcTypeName
        End Get
        Set(ByVal Value As String)
            mvarAcTypeName = Value
        End Set
    End Property


    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property


    Public Property Status() As Long
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Long)
            mvarStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' DBNull reads as 0 or an empty string, so a column stored as null comes back the same as an
    ''' explicit zero. An empty rsMain makes Rows(0) throw, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            AcTypeCode = IIf(IsDBNull(dr("AcTypeCode")), 0, dr("AcTypeCode"))
            AcTypeName = IIf(IsDBNull(dr("AcTypeName")), "", dr("AcTypeName"))
            CurrencyCode = IIf(IsDBNull(dr("CurrencyCode")), "", dr("CurrencyCode"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: zero or empty values become DBNull, so Status = 0 is stored as
    ''' null and reads back as 0. Auto is never written here, so its column keeps what the row
    ''' already holds.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)

            dr("AcTypeCode") = IIf(AcTypeCode = 0, System.DBNull.Value, AcTypeCode)
            dr("AcTypeName") = IIf(AcTypeName = "", System.DBNull.Value, AcTypeName)
            dr("CurrencyCode") = IIf(CurrencyCode = "", System.DBNull.Value, CurrencyCode)
            dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' rsMain is replaced by the data layer's result even when it is empty. The function returns
    ''' True and refreshes the properties only when a row came back; a nonzero count converts to
    ''' True. Otherwise it returns False and leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Int16) As Boolean
        Try
            Dim dMinBalanceAc As New dMinBalanceAcMapping
            rsMain = dMinBalanceAc.GetRecord(pCode, Nothing)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dMinBalanceAcMapping As New dMinBalanceAcMapping
        Try
            ' GetRecord(0) supplies a table with the right columns when none is loaded. For
            ' inserts it always reloads, so the new row is not added to the last record read.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then GetRecord(0)
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            ' This must come before FillRs, because afterwards the row already holds the new
            ' values and no difference would be found.
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dMinBalanceAcMapping.InsertUpdateRecord(rsMain)
            ' Auto is re-read from the saved row before it is used as the history key below.
            FillProperties()

            If UpdateMode = DataUpdateEnum.Insert Then
                Call ADDChangeHistory(9999, "MinBalanceAcTypeMapping", "Auto", Auto, "New Auto " & Auto, Auto, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Auto, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dMinBalanceAcMapping = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim dMinBalanceAcMapping As New dMinBalanceAcMapping
            Return dMinBalanceAcMapping.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Try
            Dim dMinBalanceAcMapping As New dMinBalanceAcMapping
            AutoNo = dMinBalanceAcMapping.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' One ChangeHistoryBatchID is drawn from the running numbers, so every field change from this
    ''' update shares a batch. AcTypeCode, AcTypeName, CurrencyCode and Status are each compared
    ''' with the stored row and logged with old and new values, keyed by Auto. Auto itself is not
    ''' compared.
    ''' </summary>
    Private Sub RecordChanges()
        Dim WorkingDate As Object
        Dim bChangeHistory As bChangeHistory
        Try

            WorkingDate = FetchWorkingDate(9999)
            Me.iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                bChangeHistory = New bChangeHistory
                If GetLongValue(.Rows(0).Item("AcTypeCode")) <> AcTypeCode Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(9999, Me.iBatchID, "MinBalanceAcTypeMapping", "AcTypeCode", GetLongValue(.Rows(0).Item("AcTypeCode")), "Old AcTypeCode : " & GetLongValue(.Rows(0).Item("AcTypeCode")), AcTypeCode, "New AcTypeCode: " & AcTypeCode, Auto, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                ' String.Concat with an empty string turns a Nothing property into an empty string
                ' so Trim cannot fail. Both sides are trimmed, so a stored 'SAV ' against a
                ' property of 'SAV' counts as unchanged.
                If .Rows(0).Item("AcTypeName").ToString.Trim <> String.Concat(AcTypeName, "").Trim Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(9999, Me.iBatchID, "MinBalanceAcTypeMapping", "AcTypeName", .Rows(0).Item("AcTypeName").ToString.Trim, "Old AcTypeName : " & .Rows(0).Item("AcTypeName").ToString.Trim, String.Concat(AcTypeName, "").Trim, "New AcTypeName: " & String.Concat(AcTypeName, "").Trim, Auto, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                If .Rows(0).Item("CurrencyCode").ToString.Trim <> String.Concat(CurrencyCode, "").Trim Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(9999, Me.iBatchID, "MinBalanceAcTypeMapping", "CurrencyCode", .Rows(0).Item("CurrencyCode").ToString.Trim, "Old CurrencyCode : " & .Rows(0).Item("CurrencyCode").ToString.Trim, String.Concat(CurrencyCode, "").Trim, "New CurrencyCode: " & String.Concat(CurrencyCode, "").Trim, Auto, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                If GetShortValue(.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(9999, Me.iBatchID, "MinBalanceAcTypeMapping", "Status", GetShortValue(.Rows(0).Item("Status")), "Old Status : " & GetShortValue(.Rows(0).Item("Status")), Status, "New Status: " & Status, Auto, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub
End Class
