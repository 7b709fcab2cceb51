' Holds one guarantee-type setup record (margin percentages, linked account numbers, commission,
' charges and exchange patterns, currency, operator, supervisor and status) and moves it between
' its properties and the single-row DataTable rsMain. GetRecord fills rsMain through
' dGuaranteeCtrl and copies row 0 into the properties. InsertUpdateRecord writes the properties
' back into that row and hands the table to dGuaranteeCtrl for saving. On edits it first logs
' changed fields to the change history, and PassReject later approves or undoes those edits.
' rsMain and iCorrectionBatchID carry state across these calls on one instance, and every method
' rethrows failures wrapped by LANVOVEXError with its own name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bGuaranteeCtrl
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with the method name, so a wrapped error shows where it
    ''' came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeCtrl"

    Private mvarGuaranteeType As String
    Private mvarDescription As String
    Private mvarMinMarginPct As Decimal
    Private mvarMaxMarginPct As Decimal
    Private mvarLiabilityAcNo As Double
    Private mvarAssetAcNo As Double
    Private mvarMarginAcNo As Double
    Private mvarCommPatternNo As String
    Private mvarCommSubPatternNo As String
    Private mvarChargesPatternNo As String
    Private mvarChargesSubPatternNo As String
    Private mvarExchangePatternNo As String
    Private mvarExchangeSubPatternNo As String
    Private mvarOperator As Integer
    Private mvarOperatorid As String
    Private mvarSupervisor As Integer
    Private mvarStatus As Byte
    Public ErrorStr As String
    ''' <summary>
    ''' Set to True by PassReject while it runs; InsertUpdateRecord in Update mode checks it to skip
    ''' StoreToHistory and the Status reset.
    ''' </summary>
    Public mvarIsForPassReject As Boolean
    ''' <summary>
    ''' Change-history batch number, taken from the running-number sequence on the first
    ''' StoreToHistory call and reused by later calls on the same instance, so all edits made
    ''' through one object share one batch.
    ''' </summary>
    Dim iCorrectionBatchID As Integer
    Private mvarCurrencyCode As String
    Private mvarAppropGLAcNo As Double

    Public Property GuaranteeType() As String
        Get
            GuaranteeType = mvarGuaranteeType
        End Get
        Set(ByVal Value As String)
            mvarGuaranteeType = Value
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

    Public Property MinMarginPct() As Decimal
        Get
            MinMarginPct = mvarMinMarginPct
        End Get
        Set(ByVal Value As Decimal)
            mvarMinMarginPct = Value
        End Set
    End Property

    Public Property MaxMarginPct() As Decimal
        Get
            MaxMarginPct = mvarMaxMarginPct
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxMarginPct = Value
        End Set
    End Property

    Public Property LiabilityAcNo() As Double
        Get
            LiabilityAcNo = mvarLiabilityAcNo
        End Get
        Set(ByVal Value As Double)
            mvarLiabilityAcNo = Value
        End Set
    End Property

    Public Property AssetAcNo() As Double
        Get
            AssetAcNo = mvarAssetAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAssetAcNo = Value
        End Set
    End Property

    Public Property MarginAcNo() As Double
        Get
            MarginAcNo = mvarMarginAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMarginAcNo = Value
        End Set
    End Property

    Public Property CommPatternNo() As String
        Get
            CommPatternNo = mvarCommPatternNo
        End Get
        Set(ByVal Value As String)
            mvarCommPatternNo = Value
        End Set
    End Property

    Public Property CommSubPatternNo() As String
        Get
            CommSubPatternNo = mvarCommSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarCommSubPatternNo = Value
        End Set
    End Property

    Public Property ChargesPatternNo() As String
        Get
            ChargesPatternNo = mvarChargesPatternNo
        End Get
        Set(ByVal Value As String)
            mvarChargesPatternNo = Value
        End Set
    End Property

    Public Property ChargesSubPatternNo() As String
        Get
            ChargesSubPatternNo = mvarChargesSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarChargesSubPatternNo = Value
        End Set
    End Property

    Public Property ExchangePatternNo() As String
        Get
            ExchangePatternNo = mvarExchangePatternNo
        End Get
        Set(ByVal Value As String)
            mvarExchangePatternNo = Value
        End Set
    End Property

    Public Property ExchangeSubPatternNo() As String
        Get
            ExchangeSubPatternNo = mvarExchangeSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarExchangeSubPatternNo = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property OperatorID() As String
        Get
            OperatorID = mvarOperatorid
        End Get
        Set(ByVal Value As String)
            mvarOperatorid = Value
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

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property AppropGLAcNo() As Double
        Get
            AppropGLAcNo = mvarAppropGLAcNo
        End Get
        Set(ByVal value As Double)
            mvarAppropGLAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' Working copy of the record; every method reads and writes Rows(0), so most of them need a
    ''' row to be loaded or added first.
    ''' </summary>
    Dim rsMain As New DataTable

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into "" for text columns and 0
    ''' for numeric ones. It is the reverse of FillRs, so a value saved as NULL comes back as "" or
    ''' 0. It raises an error if rsMain has no rows; GetRecord calls it only after checking the row
    ''' count.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                GuaranteeType = IIf(IsDBNull(.Rows(0)("GuaranteeType")), "", .Rows(0)("GuaranteeType"))
                Description = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
                MinMarginPct = IIf(IsDBNull(.Rows(0)("MinMarginPct")), 0, .Rows(0)("MinMarginPct"))
                MaxMarginPct = IIf(IsDBNull(.Rows(0)("MaxMarginPct")), 0, .Rows(0)("MaxMarginPct"))
                LiabilityAcNo = IIf(IsDBNull(.Rows(0)("LiabilityAcNo")), 0, .Rows(0)("LiabilityAcNo"))
                AssetAcNo = IIf(IsDBNull(.Rows(0)("AssetAcNo")), 0, .Rows(0)("AssetAcNo"))
                MarginAcNo = IIf(IsDBNull(.Rows(0)("MarginAcNo")), 0, .Rows(0)("MarginAcNo"))
                CommPatternNo = IIf(IsDBNull(.Rows(0)("CommPatternNo")), "", .Rows(0)("CommPatternNo"))
                CommSubPatternNo = IIf(IsDBNull(.Rows(0)("CommSubPatternNo")), "", .Rows(0)("CommSubPatternNo"))
                ChargesPatternNo = IIf(IsDBNull(.Rows(0)("ChargesPatternNo")), "", .Rows(0)("ChargesPatternNo"))
                ChargesSubPatternNo = IIf(IsDBNull(.Rows(0)("ChargesSubPatternNo")), "", .Rows(0)("ChargesSubPatternNo"))
                ExchangePatternNo = IIf(IsDBNull(.Rows(0)("ExchangePatternNo")), "", .Rows(0)("ExchangePatternNo"))
                ExchangeSubPatternNo = IIf(IsDBNull(.Rows(0)("ExchangeSubPatternNo")), "", .Rows(0)("ExchangeSubPatternNo"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("operator")), 0, .Rows(0)("operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("supervisor")), 0, .Rows(0)("supervisor"))
                ' Status is a Byte, so a stored value outside 0 to 255 fails the conversion and is
                ' rethrown as a FillProperties error.
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                AppropGLAcNo = IIf(IsDBNull(.Rows(0)("AppropGLAcNo")), 0, .Rows(0)("AppropGLAcNo"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain before a save. Empty strings and zero numbers
    ''' become DBNull, so a MinMarginPct of 0 is stored as NULL and reads back as 0 through
    ''' FillProperties. Status is the exception: both branches of its IIf give the same value, so 0
    ''' is stored as 0 and never as NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("GuaranteeType") = IIf(GuaranteeType = "", DBNull.Value, GuaranteeType)
                .Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
                .Rows(0)("MinMarginPct") = IIf(MinMarginPct = 0, DBNull.Value, MinMarginPct)
                .Rows(0)("MaxMarginPct") = IIf(MaxMarginPct = 0, DBNull.Value, MaxMarginPct)
                .Rows(0)("LiabilityAcNo") = IIf(LiabilityAcNo = 0, DBNull.Value, LiabilityAcNo)
                .Rows(0)("AssetAcNo") = IIf(AssetAcNo = 0, DBNull.Value, AssetAcNo)
                .Rows(0)("MarginAcNo") = IIf(MarginAcNo = 0, DBNull.Value, MarginAcNo)
                .Rows(0)("CommPatternNo") = IIf(CommPatternNo = "", DBNull.Value, CommPatternNo)
                .Rows(0)("CommSubPatternNo") = IIf(CommSubPatternNo = "", DBNull.Value, CommSubPatternNo)
                .Rows(0)("ChargesPatternNo") = IIf(ChargesPatternNo = "", DBNull.Value, ChargesPatternNo)
                .Rows(0)("ChargesSubPatternNo") = IIf(ChargesSubPatternNo = "", DBNull.Value, ChargesSubPatternNo)
                .Rows(0)("ExchangePatternNo") = IIf(ExchangePatternNo = "", DBNull.Value, ExchangePatternNo)
                .Rows(0)("ExchangeSubPatternNo") = IIf(ExchangeSubPatternNo = "", DBNull.Value, ExchangeSubPatternNo)
                .Rows(0)("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                ' Uses the backing field directly, which holds the same value that the
                ' CurrencyCode property returns.
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("AppropGLAcNo") = IIf(AppropGLAcNo = 0, DBNull.Value, AppropGLAcNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SaveAll()


    End Sub

    ''' <summary>
    ''' Loads a guarantee type through dGuaranteeCtrl into rsMain and fills the properties from its
    ''' first row. It returns True when at least one row comes back. Otherwise the function value is
    ''' never set, so it returns False, and rsMain is still replaced by the empty result. The
    ''' condition and reason arguments are passed on unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pStrGuaranteeType As String, Optional ByVal pGetCondition As EnumClass.GetRecordConditionEnum = 1, Optional ByVal PGetRecReason As EnumClass.GetRecordReasonEnum = EnumClass.GetRecordReasonEnum.BusinessReason, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim oGuaranteeDat As New dGuaranteeCtrl

        Try
            oGuaranteeDat = New dGuaranteeCtrl
            ' Replaces rsMain completely, so any row loaded or edited earlier on this instance is
            ' discarded.
            rsMain = oGuaranteeDat.GetRecord(pStrGuaranteeType, pGetCondition, PGetRecReason, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                'Move data
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            oGuaranteeDat = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. In Insert mode it rejects a GuaranteeType that already exists
    ''' by adding message Msg0712 to ErrorStr and returning False, then builds a fresh row with
    ''' Status 1. In Update mode rsMain must still hold the row loaded by GetRecord, because
    ''' StoreToHistory compares that row with the properties before FillRs overwrites it. The result
    ''' is whatever dGuaranteeCtrl.InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim oGuaranteeDat As New dGuaranteeCtrl

        Try
            oGuaranteeDat = New dGuaranteeCtrl
            With rsMain
                'If insert mode then check whether primary is unique
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    ' chkPrimaryKey reads the GuaranteeType property, so that property must be set
                    ' before an insert.
                    If chkPrimaryKey() = False Then
                        ' ErrorStr is appended to with a "|" separator and not cleared here, so
                        ' messages from earlier calls remain until IsValid resets it.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0712") & "|"
                        Return False
                    End If
                    'Move to rs
                    rsMain = New DataTable
                    ' Refills rsMain with condition 3 and an empty type before adding a row.
                    ' FillRs writes to Rows(0), so the new row becomes row 0 only when this call
                    ' returns an empty table; if it returns rows, FillProperties runs and replaces
                    ' the properties set by the caller.
                    GetRecord("", 3)
                    rsMain.Rows.Add(rsMain.NewRow())
                    Status = 1
                End If
                If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                    If Not mvarIsForPassReject Then
                        ' Must run before FillRs, because after FillRs row 0 holds the new values
                        ' and nothing would compare as changed.
                        StoreToHistory()
                        ' For Pass Reject Case, Status Column is not reset to 1 (In bTransactions method)
                        'status =1 means that it is visible on screen
                        Status = 1
                    End If
                End If
                ' The property values are copied into rsMain only here, so both the insert and the
                ' update paths save whatever the properties hold at this point.
                FillRs()
                InsertUpdateRecord = oGuaranteeDat.InsertUpdateRecord(rsMain)
            End With
            oGuaranteeDat = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list from dGuaranteeCtrl.GetList for the given condition without changing it;
    ''' rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetList(Optional ByVal pGetCondition As EnumClass.GetRecordConditionEnum = 1) As DataTable
        Try
            Dim oGuaranteeDat As New dGuaranteeCtrl

            oGuaranteeDat = New dGuaranteeCtrl
            GetList = oGuaranteeDat.GetList(pGetCondition)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Clears ErrorStr and returns True on every call; no property is checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try

            Dim oAccounts As New bAccounts
            oAccounts = New bAccounts

            ErrorStr = ""

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Approves or rejects a pending change to a guarantee type. On Pass, the supervisor and
    ''' VisibleOnScreen status are written straight into the row. On Reject, a row in Modify status
    ''' gets its old values back from history batch pLngHistoryBatchId and becomes visible again, a
    ''' row in Deleted status becomes Rejected, and rows in any other status are saved unchanged. If
    ''' the record cannot be loaded it returns False before saving anything. After a successful save
    ''' the history batch is marked through UpdateCorrectionBatch.
    ''' </summary>
    Public Function PassReject(ByVal pntPassReject As EnumClass.TransactionPassRejectEnum, ByVal pStrGuaranteeType As String, ByVal pSpr As Short, ByVal pLngHistoryBatchId As Integer) As Boolean
        Try
            Dim oGuaranteeDAt As New dGuaranteeCtrl
            Dim odChangeHistory As New dChangeHistory
            ' Set before any save so the InsertUpdateRecord Update path skips history logging
            ' while this flag is True; it is cleared again after the save path completes.
            mvarIsForPassReject = True

            oGuaranteeDAt = New dGuaranteeCtrl
            odChangeHistory = New dChangeHistory

            If GetRecord(pStrGuaranteeType, EnumClass.GetRecordConditionEnum.ForEdit) Then
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Me.Supervisor = pSpr
                    ' Pass edits rsMain directly instead of calling FillRs, so only Supervisor and
                    ' Status change in the saved row.
                    rsMain.Rows(0)("Supervisor") = pSpr
                    rsMain.Rows(0)("Status") = EnumClass.ScreenStatusEnum.VisibleOnScreen
                Else
                    ' On Reject the supervisor goes only to the property; row 0's supervisor
                    ' column is not changed, so the saved row keeps its loaded value.
                    Me.Supervisor = pSpr
                    ' Option Strict Off lets the untyped cell value be compared with the enum at
                    ' run time; a DBNull Status here raises an error that is rethrown as a
                    ' PassReject error.
                    If rsMain.Rows(0)("Status") = EnumClass.ScreenStatusEnum.Modify Then
                        ' Overwrites columns of row 0 in place with the logged old values, so the
                        ' save at the end writes the restored record.
                        RestoreOldValuesOnReject(pLngHistoryBatchId, pStrGuaranteeType)
                        Me.Status = EnumClass.ScreenStatusEnum.VisibleOnScreen
                        rsMain.Rows(0)("Status") = EnumClass.ScreenStatusEnum.VisibleOnScreen
                    ElseIf rsMain.Rows(0)("Status") = EnumClass.ScreenStatusEnum.Deleted Then
                        rsMain.Rows(0)("Status") = EnumClass.ScreenStatusEnum.Rejected
                    End If
                End If
                PassReject = oGuaranteeDAt.InsertUpdateRecord(rsMain)
            Else
                Return False
            End If

            ' History is updated only when the save reports success, so a failed save leaves the
            ' batch open for another pass or reject attempt.
            If PassReject Then
                'Change the status in History Table to Correction Pass/Reject
                odChangeHistory.UpdateCorrectionBatch(pLngHistoryBatchId, 9999, pSpr, "", False)
            End If

            oGuaranteeDAt = Nothing
            mvarIsForPassReject = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)

        End Try
    End Function
    ''' <summary>
    ''' Writes one change-history entry for each of ten fields whose stored value in row 0 differs
    ''' from its property: type, description, the three account numbers, the three main pattern
    ''' numbers and both margin percentages. Sub-patterns, currency, AppropGLAcNo, operator and
    ''' status are not logged. Entries use the batch held in iCorrectionBatchID, the working date
    ''' from FetchWorkingDate(9999), and the current operator and supervisor.
    ''' </summary>
    Private Function StoreToHistory() As Boolean
        Try
            Dim odChangeHistory As New bChangeHistory
            Dim obRunningNumber As New bRunningNumbers
            If obRunningNumber Is Nothing Then obRunningNumber = New bRunningNumbers
            ' Takes a new batch number only when none is held, so repeated updates on the same
            ' object add to one batch.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = obRunningNumber.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            odChangeHistory = New bChangeHistory

            Dim dtmEffDate As Object = FetchWorkingDate(9999)
            With rsMain

                ' Text is compared in upper case, so changing only the letter case of
                ' GuaranteeType or Description is not logged. The pattern fields below are
                ' compared as they are, so a case change there is logged.
                If (.Rows(0)("GuaranteeType").ToString.ToUpper <> GuaranteeType.ToUpper) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "GuaranteeType", .Rows(0)("GuaranteeType").ToString, "Old Guarantee Type: " & .Rows(0)("GuaranteeType").ToString, GuaranteeType, "New Guarantee Type : " & GuaranteeType, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, GuaranteeType, 0, Nothing, Nothing)
                End If
                If (.Rows(0)("Description").ToString.ToUpper <> Description.ToUpper) Then
                    ' Every entry after the GuaranteeType one passes Asc(GuaranteeType), the
                    ' character code of its first letter, where that entry passes the full string.
                    ' Asc raises an error for an empty string, so an empty GuaranteeType fails
                    ' once any of these fields has changed.
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "Description", .Rows(0)("Description").ToString, "Old Description: " & .Rows(0)("Description").ToString, Description, "New Description: " & Description, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                ' Numbers are compared through Val on text. A NULL column becomes "", and Val
                ' gives 0, so a NULL AssetAcNo and a property of 0 count as equal and nothing is
                ' logged.
                If (Val(.Rows(0)("AssetAcNo").ToString) <> Val(AssetAcNo)) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "AssetAcNo", .Rows(0)("AssetAcNo").ToString, "Old Assets A/c No.: " & .Rows(0)("AssetAcNo").ToString, AssetAcNo, "New Assets A/c No.: " & AssetAcNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                If (Val(.Rows(0)("LiabilityAcNo").ToString) <> Val(LiabilityAcNo)) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "LiabilityAcNo", .Rows(0)("LiabilityAcNo").ToString, "Old Liability A/c No. : " & .Rows(0)("LiabilityAcNo").ToString, LiabilityAcNo, "New Liability A/c No. : " & LiabilityAcNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                If (Val(.Rows(0)("MarginAcNo").ToString) <> Val(MarginAcNo)) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "MarginAcNo", .Rows(0)("MarginAcNo").ToString, "Old Margin A/c No. : " & .Rows(0)("MarginAcNo").ToString, MarginAcNo, "New Margin A/c No. : " & MarginAcNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                If (.Rows(0)("CommPatternNo").ToString <> CommPatternNo) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "CommPatternNo", .Rows(0)("CommPatternNo").ToString, "Old Commission Pattern: " & .Rows(0)("CommPatternNo").ToString, CommPatternNo, "New Commission Pattern: " & CommPatternNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                If (.Rows(0)("ChargesPatternNo").ToString <> ChargesPatternNo) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "ChargesPatternNo", .Rows(0)("ChargesPatternNo").ToString, "Old Charges Pattern: " & .Rows(0)("ChargesPatternNo").ToString, ChargesPatternNo, "New Charges Pattern: " & ChargesPatternNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
                If (.Rows(0)("ExchangePatternNo").ToString <> ExchangePatternNo) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "ExchangePatternNo", .Rows(0)("ExchangePatternNo").ToString, "Old Exchange Pattern: " & .Rows(0)("ExchangePatternNo").ToString, ExchangePatternNo, "New Exchange Pattern: " & ExchangePatternNo, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If

                ' The IsDBNull test is on the text form, so the Val branch decides: a stored 2.50
                ' against a property of 2.5 gives 2.5 on both sides and nothing is logged.
                If (IIf(IsDBNull(.Rows(0)("MinMarginPct").ToString), 0, Val(.Rows(0)("MinMarginPct").ToString))) <> Val(MinMarginPct) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "MinMarginPct", .Rows(0)("MinMarginPct").ToString, "Old Min. Margin Pct. : " & .Rows(0)("MinMarginPct").ToString, MinMarginPct, "New Min. Margin Pct. : " & MinMarginPct, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If

                If (Val(.Rows(0)("MaxMarginPct").ToString) <> Val(MaxMarginPct)) Then
                    odChangeHistory.AddChanges(9999, iCorrectionBatchID, "GuaranteeCtrl", "MaxMarginPct", .Rows(0)("MaxMarginPct").ToString, "Old Max. Margin Pct. : " & .Rows(0)("MaxMarginPct").ToString, MaxMarginPct, "New Max. Margin Pct. : " & MaxMarginPct, 0, 0, dtmEffDate, Operator_Renamed, Supervisor, 0, 0, System.DBNull.Value, Asc(GuaranteeType), 0, Nothing, Nothing)
                End If
            End With
            odChangeHistory = Nothing
            obRunningNumber = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "StoreToHistory", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Rolls row 0 of rsMain back to the old values logged under a history batch for one guarantee
    ''' type. Each history row's FieldCode is used as a column index: FieldCode 2 puts that row's
    ''' OldValue into the third column. Codes that match no column are skipped. It returns True
    ''' whenever rsMain has a row, even when the batch holds no changes, and False when rsMain is
    ''' empty.
    ''' </summary>
    Public Function RestoreOldValuesOnReject(ByVal lgBatchId As Integer, ByVal strGuaranteeType As String) As Boolean
        Dim intChangeCount As Short
        Dim otpdChangeHistoryDetail As dChangeHistory
        Dim otpdLimit As dLimit
        Dim rs As New DataTable
        Dim odTPChangeHistory As dChangeHistory
        otpdChangeHistoryDetail = New dChangeHistory
        otpdLimit = New dLimit
        odTPChangeHistory = New dChangeHistory
        Try
            rs = odTPChangeHistory.GetListForGuarCtrlByBatchId(lgBatchId, strGuaranteeType)
            If rsMain.Rows.Count <> 0 Then
                If rs.Rows.Count <> 0 Then

                    For Each rw As DataRow In rs.Rows
                        ' The inner loop only finds the column whose index equals FieldCode; Exit
                        ' For stops it after the first match.
                        For intChangeCount = 0 To rsMain.Columns.Count - 1
                            If intChangeCount = rw("FieldCode") Then
                                rsMain.Rows(0)(intChangeCount) = rw("OldValue")

                                Exit For

                            End If

                        Next

                    Next

                End If

                Return True
            End If
            otpdChangeHistoryDetail = Nothing
            otpdLimit = Nothing
            rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RestoreOldValuesOnReject", g_modName)

        End Try
    End Function
    ''' <summary>
    ''' Returns False when a record with the current GuaranteeType already exists and True
    ''' otherwise, including when the data call returns Nothing. InsertUpdateRecord uses it to block
    ''' duplicate inserts.
    ''' </summary>
    Private Function chkPrimaryKey() As Boolean
        Try
            Dim oGuaranteedat As dGuaranteeCtrl
            Dim rsTemp As New DataTable

            chkPrimaryKey = True
            oGuaranteedat = New dGuaranteeCtrl

            rsTemp = oGuaranteedat.GetRecord(GuaranteeType, EnumClass.GetRecordConditionEnum.GetPrimaryKeyValue)

            If Not rsTemp Is Nothing Then
                If rsTemp.Rows.Count <> 0 Then
                    chkPrimaryKey = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "chkPrimaryKey", g_modName)
        End Try
    End Function
End Class
