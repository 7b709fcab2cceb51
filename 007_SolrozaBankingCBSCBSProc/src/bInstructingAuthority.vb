' Loads, saves and looks up instructing authority records, each a numeric Code and a description,
' through the CBSData dInstructingAuthority data class. GetRecord keeps the fetched table in
' rsMain and copies its first row into the properties. InsertUpdateRecord later writes the
' properties back into that same row, so a record is normally fetched before an update. Updates
' log a change-history entry when the description differs, and inserts log one for the new code.
' The remaining public methods pass straight through to the data class, and the data methods wrap
' exceptions with LANVOVEXError and rethrow them.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInstructingAuthority

    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInstructingAuthority"
    Private mvarCode As Short
    Private mvarDescr As String
    ''' <summary>
    ''' Batch number drawn in RecordChanges to group its change-history entries.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set when RecordChanges finds the description changed; nothing in this class clears it.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator and node written on change-history entries; callers set them before saving.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Table from the last GetRecord or save. FillProperties and FillRs read and write only its
    ''' first row.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Private Sub FillProperties()
        Dim rs As DataTable = rsMain
        ' Null columns fall back to 0.
        Code = IIf(IsDBNull(rs.Rows(0).Item("Code")), 0, rs.Rows(0).Item("Code"))
        Descr = IIf(IsDBNull(rs.Rows(0).Item("Descr")), 0, rs.Rows(0).Item("Descr"))
        rs = Nothing
    End Sub

    Private Sub FillRs()
        Dim rs As DataTable = rsMain
        ' A Code of 0 and an empty or Nothing description are stored as database null, the reverse
        ' of the mapping in FillProperties.
        rs.Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
        rs.Rows(0).Item("Descr") = IIf(Descr = vbNullString, DBNull.Value, Descr)
        rs = Nothing
    End Sub

    Public Function GetRecord(ByRef pCode As Short) As Boolean
        Try
            Dim dIF As New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            rsMain = dIF.GetRecord(pCode)

            ' With no row the function returns False by default, and the properties keep their
            ' previous values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return (True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' If nothing has been loaded, the current Code is looked up first so the table has its
    ''' columns; the properties set by the caller are kept. In new mode the new row is put first,
    ''' because FillRs writes only Rows(0), so a row already loaded is left as stored.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim dIF As New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            If rsMain Is Nothing Then rsMain = dIF.GetRecord(Code)
            Dim aRow As DataRow
            If UpdateMode = DataUpdateEnum.Insert Then
                aRow = rsMain.NewRow()
                rsMain.Rows.InsertAt(aRow, 0)
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                ' Must run before FillRs. It compares the stored Descr still held in Rows(0) with
                ' the new value, and FillRs would overwrite that stored value.
                RecordChanges()
            End If

            FillRs()

            InsertUpdateRecord = dIF.InsertUpdateRecord(rsMain)
            ' Properties are refreshed from the saved row so they match what was written.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Insert logs a single history entry naming the new code.
                ADDChangeHistory(9999, "InstructingAuthority", "Code", Code, "New Code " & Code, Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0.0, Nothing, Nothing, Nothing)
            End If
            dIF = Nothing

            If InsertUpdateRecord Then
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dIF As Solroza.Banking.CBS.CBSData.dInstructingAuthority
        Try
            dIF = New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            GetList = dIF.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Public Function GetBlackListedCutomers(ByVal pInstrAuthoId As Short) As DataTable
        Dim dIF As Solroza.Banking.CBS.CBSData.dInstructingAuthority
        Try
            dIF = New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            GetBlackListedCutomers = dIF.GetBlackListedCutomers(pInstrAuthoId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustDetailsByGroupID", gModuleName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Public Function GetNextCode() As Long
        Dim dIF As Solroza.Banking.CBS.CBSData.dInstructingAuthority
        Try
            dIF = New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            Return dIF.GetNextCode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Public Function DeleteInstrAuthority(ByVal pCode As Long) As Boolean
        Dim dIF As Solroza.Banking.CBS.CBSData.dInstructingAuthority
        Try
            dIF = New Solroza.Banking.CBS.CBSData.dInstructingAuthority
            Return dIF.DeleteInstrAuthority(pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteInstrAuthority", gModuleName)
        Finally
            dIF = Nothing
        End Try
    End Function

    Private Sub RecordChanges()
        Try
            ' Each change set gets the working date and a new batch number from the running-number
            ' sequence.
            Dim dCurDate As Object = FetchWorkingDate(9999)
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.BatchId)
            With rsMain
                Dim bChangeHistory As New bChangeHistory
                ' Only Descr is compared, trimmed on both sides, with & "" turning Nothing into an
                ' empty string. A stored "Loans " against a new "Loans" counts as unchanged. A
                ' stored "Loans" against "Loan" logs the old and new values under the batch.
                If rsMain.Rows(0).Item("Descr").ToString.Trim <> (Descr & "").Trim Then bDataChanged = True : bChangeHistory.AddChanges(9999, iBatchID, "InstructingAuthority", "Descr", rsMain.Rows(0).Item("Descr").ToString.Trim, "Old Descr : " & rsMain.Rows(0).Item("Descr").ToString.Trim, (Descr & "").Trim, "New Descr: " & (Descr & "").Trim, Code, 0, dCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0.0, Nothing, Nothing)
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
