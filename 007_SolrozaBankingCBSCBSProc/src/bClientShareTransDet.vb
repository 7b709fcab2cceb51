' Keeps one share transaction detail as typed properties and moves it to and from a DataTable that
' dClientShareTransDet reads and saves. GetRecord loads the table for a transaction number and
' date, then copies its first row into the properties. InsertUpdateRecord writes the properties
' back into that row, passes the table to the data layer, and reloads the properties from it. The
' rsMain field is the shared state between these calls, so an update relies on an earlier
' successful GetRecord, while an insert prepares its own row. For most columns, a database null
' and a zero or empty property value stand for each other in both directions.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Public Class bClientShareTransDet
    Inherits BusinessCommon
    ''' <summary>
    ''' Every Catch passes this name and the method name to LANVOVEXError, which builds the
    ''' exception that is rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClientShareTransDet"

    ''' <summary>
    ''' The table from the latest GetRecord call. It stays Nothing until GetRecord or an insert sets
    ''' it, and FillProperties and FillRs only ever touch its first row.
    ''' </summary>
    Dim rsMain As DataTable
    Private mvarSrNo As Integer
    Private mvarTransAuto As Integer
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value as well as a date. A null date read from the
    ''' table is therefore kept as null, not turned into a default.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarScriptCode As String
    Private mvarISINNo As String
    Private mvarQty As Integer
    Private mvarStatus As Short
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarBatchId As Integer

    Private mvarTriggerPrice As Double
    Private mvarLimitPrice As Double

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property

    Public Property TransAuto() As Integer
        Get
            TransAuto = mvarTransAuto
        End Get
        Set(ByVal Value As Integer)
            mvarTransAuto = Value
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

    Public Property ScriptCode() As String
        Get
            ScriptCode = mvarScriptCode
        End Get
        Set(ByVal Value As String)
            mvarScriptCode = Value
        End Set
    End Property

    Public Property ISINNo() As String
        Get
            ISINNo = mvarISINNo
        End Get
        Set(ByVal Value As String)
            mvarISINNo = Value
        End Set
    End Property

    Public Property Qty() As Integer
        Get
            Qty = mvarQty
        End Get
        Set(ByVal Value As Integer)
            mvarQty = Value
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

    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Short)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Short)
            mvarEntrySpr = Value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
        End Set
    End Property

    Public Property TriggerPrice() As Double
        Get
            TriggerPrice = mvarTriggerPrice
        End Get
        Set(ByVal Value As Double)
            mvarTriggerPrice = Value
        End Set
    End Property

    Public Property LimitPrice() As Double
        Get
            LimitPrice = mvarLimitPrice
        End Get
        Set(ByVal Value As Double)
            mvarLimitPrice = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to have at least one row, and an empty table fails on Rows(0). Each null column
    ''' becomes 0 or "", so a null Qty reads as 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches and returns Object, so the column is read even when
                ' it is null. The result is converted to the property's type on assignment.
                SrNo = IIf(IsDBNull(.Rows(0).Item("SrNo")), 0, .Rows(0).Item("SrNo"))
                TransAuto = IIf(IsDBNull(.Rows(0).Item("TransAuto")), 0, .Rows(0).Item("TransAuto"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                ScriptCode = IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode"))
                ISINNo = IIf(IsDBNull(.Rows(0).Item("ISINNo")), "", .Rows(0).Item("ISINNo"))
                Qty = IIf(IsDBNull(.Rows(0).Item("Qty")), 0, .Rows(0).Item("Qty"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
                EntrySpr = IIf(IsDBNull(.Rows(0).Item("EntrySpr")), 0, .Rows(0).Item("EntrySpr"))
                BatchId = IIf(IsDBNull(.Rows(0).Item("BatchId")), 0, .Rows(0).Item("BatchId"))
                TriggerPrice = IIf(IsDBNull(.Rows(0).Item("TriggerPrice")), 0, .Rows(0).Item("TriggerPrice"))
                LimitPrice = IIf(IsDBNull(.Rows(0).Item("LimitPrice")), 0, .Rows(0).Item("LimitPrice"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties, writing 0 or "" as DBNull so a column loaded as null is saved as
    ''' null again. For example, a TriggerPrice of 0 is stored as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("SrNo") = IIf(SrNo = 0, DBNull.Value, SrNo)
                .Rows(0).Item("TransAuto") = IIf(TransAuto = 0, DBNull.Value, TransAuto)
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("ScriptCode") = IIf(ScriptCode = "", DBNull.Value, ScriptCode)
                .Rows(0).Item("ISINNo") = IIf(ISINNo = "", DBNull.Value, ISINNo)
                .Rows(0).Item("Qty") = IIf(Qty = 0, DBNull.Value, Qty)
                ' Status is written as it is, so a Status of 0 is saved as 0 rather than null,
                ' unlike the other numeric columns.
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
                .Rows(0).Item("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
                .Rows(0).Item("BatchId") = IIf(BatchId = 0, DBNull.Value, BatchId)
                .Rows(0).Item("TriggerPrice") = IIf(TriggerPrice = 0, DBNull.Value, TriggerPrice)
                .Rows(0).Item("LimitPrice") = IIf(LimitPrice = 0, DBNull.Value, LimitPrice)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The empty string is passed as the third argument of the data-layer lookup.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, ByVal mTrnDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim objData As New dClientShareTransDet
            objData = New dClientShareTransDet
            rsMain = objData.GetRecord(Auto, mTrnDate, "")
            ' The result stays False when the lookup returns Nothing or no rows, and the
            ' properties then keep their earlier values. rsMain is still replaced by that result.
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Insert and update both end in the same data-layer call. The only difference is that an
    ''' insert first prepares a row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New dClientShareTransDet
        Try
            objData = New dClientShareTransDet
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable()
                End If
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' For an insert, this reloads rsMain using transaction number 0 and the current
                ' TrnDate, replacing the table created just above. FillProperties runs here only
                ' if that lookup returns rows.
                Call GetRecord(0, mvarTrnDate)
                Dim dRow As DataRow
                ' FillRs always fills Rows(0), so this appended row is the one it fills only when
                ' the lookup above returned an empty table.
                dRow = rsMain.NewRow()
                rsMain.Rows.Add(dRow)
            End If
            FillRs()
            ' The Boolean from the data layer becomes this method's result.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after saving, so they match what the data layer
            ' left in the table. For example, a column left null reads back as 0 or "".
            FillProperties()
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
