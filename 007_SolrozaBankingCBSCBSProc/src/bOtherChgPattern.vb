' Loads, holds and saves one charges-pattern row keyed by account type and charges type, and logs
' edits to change history. GetRecord asks dOtherChgPattern for the row, keeps the table in rsMain
' and copies row 0 into the properties. Callers then change the properties and call
' InsertUpdateRecord. That method either builds an empty row (Update mode) or first compares the
' stored row with the properties through RecordChanges. It then copies the properties back with
' FillRs, hands the table to the data layer and reloads the properties from the result. The
' Corrected fields supply the branch, operator and node written to each history entry.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bOtherChgPattern
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bOtherChgPattern"
    ''' <summary>
    ''' Table last returned by the data layer. FillProperties, FillRs and RecordChanges only read or
    ''' write its row 0.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarAcType As Short
    Private mvarChargesType As Short
    Private mvarNoofTimesTO As Short
    Private mvarchargesPer As Decimal
    Private mvarPLAcNo As Double
    Private mvarLimitDP As Short
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator, node and branch passed into every change-history entry. The caller sets them
    ''' before saving, and a branch of 0 is replaced by 9999 when history is written.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Cleared on each GetRecord call, including the one InsertUpdateRecord makes, and set to
    ''' "Record not Found" when no row comes back.
    ''' </summary>
    Public ErrorStr As String

    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property

    Public Property ChargesType() As Short
        Get
            ChargesType = mvarChargesType
        End Get
        Set(ByVal Value As Short)
            mvarChargesType = Value
        End Set
    End Property

    Public Property NoofTimesTO() As Short
        Get
            NoofTimesTO = mvarNoofTimesTO
        End Get
        Set(ByVal Value As Short)
            mvarNoofTimesTO = Value
        End Set
    End Property

    Public Property chargesPer() As Decimal
        Get
            chargesPer = mvarchargesPer
        End Get
        Set(ByVal Value As Decimal)
            mvarchargesPer = Value
        End Set
    End Property

    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarPLAcNo = Value
        End Set
    End Property

    Public Property LimitDP() As Short
        Get
            LimitDP = mvarLimitDP
        End Get
        Set(ByVal Value As Short)
            mvarLimitDP = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping database nulls to 0. With no table or no
    ''' rows it returns early, so the properties keep their earlier values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Dim rsRow As DataRow
            If IsNothing(Me.rsMain) = True Then Exit Sub
            If Me.rsMain.Rows.Count = 0 Then Exit Sub
            rsRow = Me.rsMain.Rows(0)
            ' IIf evaluates both branches, so it reads the column twice. The Object result is
            ' converted implicitly to the property type, and a failed conversion is rewrapped
            ' below.
            Me.AcType = IIf(IsDBNull(rsRow("AcType")), 0, rsRow("AcType")) 'Short
            Me.ChargesType = IIf(IsDBNull(rsRow("ChargesType")), 0, rsRow("ChargesType")) 'Short
            Me.NoofTimesTO = IIf(IsDBNull(rsRow("NoofTimesTO")), 0, rsRow("NoofTimesTO")) 'Short
            Me.chargesPer = IIf(IsDBNull(rsRow("chargesPer")), 0, rsRow("chargesPer")) 'Decimal
            Me.PLAcNo = IIf(IsDBNull(rsRow("PLAcNo")), 0, rsRow("PLAcNo")) 'Double
            Me.LimitDP = IIf(IsDBNull(rsRow("LimitDP")), 0, rsRow("LimitDP")) 'Short
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the six properties into row 0 so the data layer saves
    ''' them. With no table or no row it writes nothing.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim rsRow As DataRow
            If IsNothing(Me.rsMain) = True Then Exit Sub
            If Me.rsMain.Rows.Count = 0 Then Exit Sub
            rsRow = Me.rsMain.Rows(0)
            rsRow("AcType") = Me.AcType 'Short
            rsRow("ChargesType") = Me.ChargesType 'Short
            rsRow("NoofTimesTO") = Me.NoofTimesTO 'Short
            rsRow("chargesPer") = Me.chargesPer 'Decimal
            rsRow("PLAcNo") = Me.PLAcNo 'Double
            rsRow("LimitDP") = Me.LimitDP 'Short
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False rather than throwing when no row matches. rsMain still holds whatever table
    ''' the data layer returned, and InsertUpdateRecord relies on that for the column layout.
    ''' Properties are refreshed only when a row is found.
    ''' </summary>
    Public Function GetRecord(ByVal AcType As Integer, ByVal ChargesType As Short) As Boolean
        Try
            ErrorStr = ""
            Dim objOtherChgPattern As New dOtherChgPattern
            rsMain = objOtherChgPattern.GetRecord(AcType, ChargesType)
            objOtherChgPattern = Nothing
            If rsMain Is Nothing = False AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ErrorStr = "Record not Found"
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode selects the path. Update starts from an empty row with the data layer's columns.
    ''' Any other value treats rsMain row 0 as the stored version and logs field differences before
    ''' saving. That second path needs a prior successful GetRecord: on a fresh object rsMain
    ''' becomes an empty table, and RecordChanges then fails on row 0 with a wrapped error.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim blnRetVal As Boolean = False
        Try
            Dim objOtherChgPattern As New dOtherChgPattern
            If Me.rsMain Is Nothing Then
                Me.rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Update Then
                GetRecord(0, 0) ' this will return nothing but it will give the structure to rsMain recordset
                ' The row is added after GetRecord so FillRs, which touches only row 0, has a row
                ' to fill when the zero keys match nothing.
                rsMain.Rows.Add(rsMain.NewRow())
            Else
                RecordChanges()
            End If
            FillRs()
            blnRetVal = objOtherChgPattern.InsertUpdateRecord(Me.rsMain)
            ' Re-reads row 0 so the properties reflect the table as the data layer left it after
            ' the save.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Update Then
                ' Add New Record to Change History Table
                If Me.CorrectedBranchCode = 0 Then Me.CorrectedBranchCode = 9999
                ADDChangeHistory(Me.CorrectedBranchCode, "OtherChgPattern", "AcType", AcType, _
                       "New AcType " & AcType, AcType, ChargesType, Me.CorrectedOpr, Me.CorrectedOpr, _
                     1, Me.CorrectedNode, AcType, ChargesType, Nothing, Nothing, 0)
            End If
            objOtherChgPattern = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return blnRetVal
    End Function

    Private Sub RecordChanges()
        Try
            Dim rsTemp As DataTable
            Dim WorkingDate As Object
            Dim iBatchID As Integer 'we will use this variable to make the BatchID for Correction
            Dim objChangeHistory As bChangeHistory
            Dim bChanges As Boolean
            Dim varAcType As Short
            Dim varChargesType As Short
            Dim varNoofTimesTO As Short
            Dim varchargesPer As Decimal
            Dim varPLAcNo As Double
            Dim varLimitDP As Short
            ' Branch 0 falls back to 9999 before the working date is fetched, so the date lookup
            ' and every history entry use the same branch.
            If Me.CorrectedBranchCode = 0 Then Me.CorrectedBranchCode = 9999
            WorkingDate = FetchWorkingDate(Me.CorrectedBranchCode)
            ' One batch ID is taken per call, even when no field differs. Every entry written
            ' below carries it, so all changes from one save share a batch.
            iBatchID = GetCorrectionBatchID()
            rsTemp = Me.rsMain
            ' Old values come from row 0 as last loaded, with nulls read as 0. So a stored null
            ' against a property of 0 counts as unchanged.
            varAcType = IIf(IsDBNull(rsTemp.Rows(0)("AcType")), 0, rsTemp.Rows(0)("AcType")) 'Short
            varChargesType = IIf(IsDBNull(rsTemp.Rows(0)("ChargesType")), 0, rsTemp.Rows(0)("ChargesType")) 'Short
            varNoofTimesTO = IIf(IsDBNull(rsTemp.Rows(0)("NoofTimesTO")), 0, rsTemp.Rows(0)("NoofTimesTO")) 'Short
            varchargesPer = IIf(IsDBNull(rsTemp.Rows(0)("chargesPer")), 0, rsTemp.Rows(0)("chargesPer")) 'Decimal
            varPLAcNo = IIf(IsDBNull(rsTemp.Rows(0)("PLAcNo")), 0, rsTemp.Rows(0)("PLAcNo")) 'Double
            varLimitDP = IIf(IsDBNull(rsTemp.Rows(0)("LimitDP")), 0, rsTemp.Rows(0)("LimitDP")) 'Short

            objChangeHistory = New bChangeHistory

            ' Each field is compared and logged on its own, with old value and text, then new
            ' value and text. Every entry is keyed by the new AcType and ChargesType, so a changed
            ' key is logged under its new value.
            If varAcType <> Me.AcType Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "AcType", varAcType, _
                               "Old AcType : " & varAcType, Me.AcType, _
                               "New AcType : " & Me.AcType, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            If varChargesType <> Me.ChargesType Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "ChargesType", varChargesType, _
                               "Old ChargesType : " & varChargesType, Me.ChargesType, _
                               "New ChargesType : " & Me.ChargesType, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            If varNoofTimesTO <> Me.NoofTimesTO Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "NoofTimesTO", varNoofTimesTO, _
                               "Old NoofTimesTO : " & varNoofTimesTO, Me.NoofTimesTO, _
                               "New NoofTimesTO : " & Me.NoofTimesTO, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            ' Worked case: a stored chargesPer of 2.5 with the property set to 3 gives one entry,
            ' "Old chargesPer : 2.5" / "New chargesPer : 3". Equal values produce no entry.
            If varchargesPer <> Me.chargesPer Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "chargesPer", varchargesPer, _
                               "Old chargesPer : " & varchargesPer, Me.chargesPer, _
                               "New chargesPer : " & Me.chargesPer, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            If varPLAcNo <> Me.PLAcNo Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "PLAcNo", varPLAcNo, _
                               "Old PLAcNo : " & varPLAcNo, Me.PLAcNo, _
                               "New PLAcNo : " & Me.PLAcNo, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            If varLimitDP <> Me.LimitDP Then
                bChanges = True
                objChangeHistory.AddChanges(Me.CorrectedBranchCode, iBatchID, "OtherChgPattern", "LimitDP", varLimitDP, _
                               "Old LimitDP : " & varLimitDP, Me.LimitDP, _
                               "New LimitDP : " & Me.LimitDP, Me.AcType, _
                        Me.ChargesType, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, _
                        DBNull.Value, Me.AcType, Me.ChargesType, Nothing, Nothing)
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    Private Function GetCorrectionBatchID() As Integer
        ' A new bRunningNumbers is created per call. The batch ID is the value its
        ' ChangeHistoryBatchID sequence returns, converted to Integer.
        Dim objRNumbers As New bRunningNumbers
        Try
            ' CInt throws OverflowException once the running number exceeds Integer.MaxValue
            ' (2147483647); it reaches the caller wrapped by LANVOVEXError.
            Return CInt(objRNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function

End Class
