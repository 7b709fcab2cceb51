' Reads and writes one inter-bank borrowing setup record through dInterBankBorrowing: three GL
' account numbers plus the entry time, operator and node. GetRecord loads the record into rsMain
' and copies row 0 into the backing fields through FillProperties. Callers then set the properties
' and call InsertUpdateRecord, which copies the fields back into row 0 with FillRs and passes the
' whole table to the data layer. For an update, RecordChanges runs before FillRs, comparing the
' stored row against the new property values and writing one change-history entry per differing
' field. An insert writes a single history entry.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInterBankBorrowing
    Inherits BusinessCommon
#Region "Module Variables Declarations"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInterBankBorrowing"
    ''' <summary>
    ''' Table last loaded by GetRecord and shared by every method below; the fill methods only ever
    ''' read or write its first row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Holds the business message set by GetRecord when no record is found.
    ''' </summary>
    Public ErrorStr As String

    Private __objData As New dInterBankBorrowing
    Private ReadOnly Property objData() As dInterBankBorrowing
        Get
            Return __objData
        End Get
    End Property
    Private mvarBorrowingGLAcNo As Long
    Public Property BorrowingGLAcNo() As Long
        Get
            Return mvarBorrowingGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarBorrowingGLAcNo = Value
        End Set
    End Property
    Private mvarTier1CapitalGLAcNo As Long
    Public Property Tier1CapitalGLAcNo() As Long
        Get
            Return mvarTier1CapitalGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarTier1CapitalGLAcNo = Value
        End Set
    End Property
    Private mvarTier2CapitalGLAcNo As Long
    Public Property Tier2CapitalGLAcNo() As Long
        Get
            Return mvarTier2CapitalGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarTier2CapitalGLAcNo = Value
        End Set
    End Property
    Private mvarEntryTime As Object
    Public Property EntryTime() As Object
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Private mvarOpr As Integer
    Public Property Opr() As Integer
        Get
            Return mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Private mvarNode As Integer
    Public Property Node() As Integer
        Get
            Return mvarNode
        End Get
        Set(ByVal Value As Integer)
            mvarNode = Value
        End Set
    End Property
    Private iBatchID As Integer
    Private bDataChanged As Boolean
#End Region
    ''' <summary>
    ''' Does nothing when rsMain is Nothing or has no rows, so the properties keep whatever values
    ''' they already had.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' A null numeric column becomes 0 in its field. EntryTime is always passed through
    ''' GetDateFromDB, null or not.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            If dr.IsNull("BorrowingGLAcNo") Then
                mvarBorrowingGLAcNo = 0
            Else
                mvarBorrowingGLAcNo = dr("BorrowingGLAcNo")
            End If
            If dr.IsNull("Tier1CapitalGLAcNo") Then
                mvarTier1CapitalGLAcNo = 0
            Else
                mvarTier1CapitalGLAcNo = dr("Tier1CapitalGLAcNo")
            End If
            If dr.IsNull("Tier2CapitalGLAcNo") Then
                mvarTier2CapitalGLAcNo = 0
            Else
                mvarTier2CapitalGLAcNo = dr("Tier2CapitalGLAcNo")
            End If

            mvarEntryTime = GetDateFromDB(dr("EntryTime"))
            If dr.IsNull("Opr") Then
                mvarOpr = 0
            Else
                mvarOpr = dr("Opr")
            End If
            If dr.IsNull("Node") Then
                mvarNode = 0
            Else
                mvarNode = dr("Node")
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Like FillProperties, this silently does nothing for a missing or empty table, so nothing is
    ''' copied into it.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every field back whether or not it was changed. Any property the caller did not set
    ''' goes out with its current backing value.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            dr("BorrowingGLAcNo") = mvarBorrowingGLAcNo
            dr("Tier1CapitalGLAcNo") = mvarTier1CapitalGLAcNo
            dr("Tier2CapitalGLAcNo") = mvarTier2CapitalGLAcNo
            dr("EntryTime") = GetDateForDB(mvarEntryTime)
            dr("Opr") = mvarOpr
            dr("Node") = mvarNode

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Takes no key and loads the record straight from the data layer. It returns False with
    ''' ErrorStr set only when no row comes back. Exceptions are wrapped by LANVOVEXError and
    ''' rethrown, not turned into False.
    ''' </summary>
    Public Function GetRecord() As Boolean
        Dim bRetValue As Boolean = False
        Try

            rsMain = objData.GetRecord()

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            bRetValue = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return bRetValue
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' Guarantees a table object exists. With an empty table, FillRs copies nothing and the
            ' data layer receives the table as it stands.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Refreshes rsMain from the data layer, which also re-runs FillProperties, before
                ' a fresh row is appended to the table.
                GetRecord()
                rsMain.Rows.Add(rsMain.NewRow)

            End If
            If UpdateMode = DataUpdateEnum.Update Then
                ' Must run before FillRs. The comparison reads the old values from row 0, which
                ' FillRs is about to overwrite with the new ones.
                RecordChanges()
            End If

            FillRs()
            ' The function's result is whatever the data layer returns, since no other value is
            ' assigned.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The insert history entry keys on BorrowingGLAcNo and records the operator and
                ' node as both the entering and the approving party.
                ADDChangeHistory(9999, "InterBankBorrowing", "BorrowingGLAcNo", BorrowingGLAcNo, "New BorrowingGLAcNo " & BorrowingGLAcNo, BorrowingGLAcNo, 0, Opr, Opr, 1, Node, BorrowingGLAcNo, 0, Nothing, Node, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function
    ''' <summary>
    ''' Builds change-history entries for fields whose stored value differs from the current
    ''' property. Node is not compared, so a change to it leaves no entry.
    ''' </summary>
    Private Sub RecordChanges()
        Dim bRecChanged As Boolean
        Try
            Dim cWorkingDate As Object
            Dim iBatchID As Integer
            ' All entries from one call share this working date and a single batch number, so they
            ' group together as one save.
            cWorkingDate = FetchWorkingDate(9999)

            Dim oBRunningNumbers As New bRunningNumbers
            ' A batch number is drawn on every call, even when no field turns out to differ.
            iBatchID = oBRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

#Region "Old Database Values"
            Dim oldBorrowingGLAcNo As Long
            Dim oldTier1CapitalGLAcNo As Long
            Dim oldTier2CapitalGLAcNo As Long
            Dim oldEntryTime As Object
            Dim oldOpr As Integer
            With rsMain
                ' A null column is read as Nothing, which is 0 for a Long. For example, a null
                ' column with the property at 0 logs nothing, while the property at 5 logs old 0
                ' and new 5.
                If .Rows(0).IsNull("BorrowingGLAcNo") Then
                    oldBorrowingGLAcNo = Nothing
                Else
                    oldBorrowingGLAcNo = CLng(.Rows(0)("BorrowingGLAcNo"))
                End If
                If .Rows(0).IsNull("Tier1CapitalGLAcNo") Then
                    oldTier1CapitalGLAcNo = Nothing
                Else
                    oldTier1CapitalGLAcNo = CLng(.Rows(0)("Tier1CapitalGLAcNo"))
                End If
                If .Rows(0).IsNull("Tier2CapitalGLAcNo") Then
                    oldTier2CapitalGLAcNo = Nothing
                Else
                    oldTier2CapitalGLAcNo = CLng(.Rows(0)("Tier2CapitalGLAcNo"))
                End If
                ' Taken raw from the row rather than through GetDateFromDB, because it is only
                ' compared as text below.
                oldEntryTime = .Rows(0)("EntryTime")
                If .Rows(0).IsNull("Opr") Then
                    oldOpr = Nothing
                Else
                    oldOpr = CInt(.Rows(0)("Opr"))
                End If
            End With
#End Region

            Dim oCH As New bChangeHistory
            If oldBorrowingGLAcNo <> BorrowingGLAcNo Then
                bRecChanged = True
                oCH.AddChanges(9999, iBatchID, "InterBankBorrowing", "BorrowingGLAcNo", oldBorrowingGLAcNo, "Old BorrowingGLAcNo: " & oldBorrowingGLAcNo, BorrowingGLAcNo, "New BorrowingGLAcNo: " & BorrowingGLAcNo, BorrowingGLAcNo, 0, cWorkingDate, Opr, Opr, 1, Node, DBNull.Value, BorrowingGLAcNo, 0, 0, Node)
            End If
            If oldTier1CapitalGLAcNo <> Tier1CapitalGLAcNo Then
                bRecChanged = True
                oCH.AddChanges(9999, iBatchID, "InterBankBorrowing", "Tier1CapitalGLAcNo", oldTier1CapitalGLAcNo, "Old Tier1CapitalGLAcNo: " & oldTier1CapitalGLAcNo, Tier1CapitalGLAcNo, "New Tier1CapitalGLAcNo: " & Tier1CapitalGLAcNo, BorrowingGLAcNo, 0, cWorkingDate, Opr, Opr, 1, Node, DBNull.Value, BorrowingGLAcNo, 0, 0, Node)
            End If
            If oldTier2CapitalGLAcNo <> Tier2CapitalGLAcNo Then
                bRecChanged = True
                oCH.AddChanges(9999, iBatchID, "InterBankBorrowing", "Tier2CapitalGLAcNo", oldTier2CapitalGLAcNo, "Old Tier2CapitalGLAcNo: " & oldTier2CapitalGLAcNo, Tier2CapitalGLAcNo, "New Tier2CapitalGLAcNo: " & Tier2CapitalGLAcNo, BorrowingGLAcNo, 0, cWorkingDate, Opr, Opr, 1, Node, DBNull.Value, BorrowingGLAcNo, 0, 0, Node)
            End If
            ' Appending an empty string turns Nothing or DBNull into an empty string. A missing
            ' old value and a missing new value therefore count as equal, while any textual
            ' difference in the date logs a change.
            If (oldEntryTime & "").ToString <> (EntryTime & "").ToString Then
                bRecChanged = True
                oCH.AddChanges(9999, iBatchID, "InterBankBorrowing", "EntryTime", (oldEntryTime & "").ToString, "Old EntryTime: " & (oldEntryTime & "").ToString, (EntryTime & "").ToString, "New EntryTime: " & (EntryTime & "").ToString, BorrowingGLAcNo, 0, cWorkingDate, Opr, Opr, 1, Node, DBNull.Value, BorrowingGLAcNo, 0, 0, Node)
            End If
            ' Like the account numbers, a null stored operator compares as 0.
            If oldOpr <> Opr Then
                bRecChanged = True
                oCH.AddChanges(9999, iBatchID, "InterBankBorrowing", "Opr", oldOpr, "Old Opr: " & oldOpr, Opr, "New Opr: " & Opr, BorrowingGLAcNo, 0, cWorkingDate, Opr, Opr, 1, Node, DBNull.Value, BorrowingGLAcNo, 0, 0, Node)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
