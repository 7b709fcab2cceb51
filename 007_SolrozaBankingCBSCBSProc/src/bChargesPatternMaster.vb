' Keeps one charges pattern record, a numeric code and a description, and moves it between the
' properties and row 0 of a table supplied by dChargesPatternMaster. GetRecord loads a row into
' the properties, and InsertUpdateRecord checks the properties, writes them back into the row and
' passes the table to the data layer. An update first compares the loaded row with the new values
' and logs each difference as change history, while an insert logs one creation entry.
' CorrectedOpr and CorrectedNode should be set before saving, because every history entry written
' here carries them.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bChargesPatternMaster
  Inherits BusinessCommon

  Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesPatternMaster"

  Private mvarCode As Long
  Private mvarDescription As String

#Region "Properties"
  Public Property Code() As Long
    Get
      Code = mvarCode
    End Get
    Set(ByVal value As Long)
      mvarCode = value
    End Set
  End Property

  Public Property Description() As String
    Get
      Description = mvarDescription
    End Get
    Set(ByVal value As String)
      mvarDescription = value
    End Set
  End Property
#End Region

  Private rsMain As DataTable
  Public CorrectedOpr As Integer
  Public CorrectedNode As Integer
  ''' <summary>
  ''' Holds validation messages from the last InsertUpdateRecord, each ending in "|". For example,
  ''' failing both checks gives "Code is required.|Description is required.|".
  ''' </summary>
  Public ErrorStr As String

  ''' <summary>
  ''' Reads only row 0. A missing or empty table leaves the fields as they were instead of failing.
  ''' </summary>
  Private Sub FillProperties()
    Dim nRow As DataRow
    Try
      If IsNothing(rsMain) = True Then
        Exit Sub
      End If
      If rsMain.Rows.Count = 0 Then
        Exit Sub
      End If
      nRow = rsMain.Rows(0)
      mvarCode = nRow("Code")
      mvarDescription = nRow("Description")

    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillProperties", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Does nothing when there is no row, so the caller must make sure row 0 exists first.
  ''' </summary>
  Private Sub FillRs()
    Dim nRow As DataRow
    Try
      If IsNothing(rsMain) = True Then
        Exit Sub
      End If
      If rsMain.Rows.Count = 0 Then
        Exit Sub
      End If
      nRow = rsMain.Rows(0)
      nRow("Code") = mvarCode
      nRow("Description") = mvarDescription
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillRs", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when a row is found. Otherwise the result stays False, the properties keep
  ''' their old values and rsMain holds the empty table.
  ''' </summary>
  Public Function GetRecord(ByVal pAuto As Long) As Boolean
    Dim ds As dChargesPatternMaster
    Try
      ds = New dChargesPatternMaster
      rsMain = ds.GetRecord(pAuto)
      If rsMain.Rows.Count <> 0 Then
        FillProperties()
        GetRecord = True
      End If
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName)
    Finally
      ds = Nothing
    End Try
  End Function

  Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
    Dim ds As dChargesPatternMaster
    Try
      ErrorStr = ""

      ' Both checks run before returning, so the caller sees every failure at once. A failed check
      ' touches neither the database nor the history.
      If Code <= 0 Then
        ErrorStr = "Code is required.|"
      End If
      If String.IsNullOrEmpty(Description) OrElse Description.Trim.Length = 0 Then
        ErrorStr += "Description is required.|"
      End If
      If ErrorStr.Length > 0 Then Return False

      ds = New dChargesPatternMaster
      If UpdateMode = DataUpdateEnum.Insert Then
        ' Loading by Code gives the table its columns for NewRow; the properties keep the values
        ' the caller set, and the rows held are cleared, so the added row is row 0 and FillRs fills it.
        rsMain = ds.GetRecord(Code)
        rsMain.Rows.Clear()
        rsMain.Rows.Add(rsMain.NewRow())
      Else
        ' This must run before FillRs, because it compares row 0 as loaded, and FillRs then
        ' overwrites that row. An update therefore needs an earlier GetRecord.
        RecordChanges()
      End If
      FillRs()
      InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)

      If UpdateMode = DataUpdateEnum.Insert Then
        ADDChangeHistory(9999, "ChargesPatternMaster", "Code", Code, "New Charges Pattern " & Code, Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0, Nothing, Nothing, 0)
      End If
    Catch ex As Exception
      Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
    Finally
      ds = Nothing
    End Try
  End Function

  Public Function GetList() As DataTable
    Dim ds As dChargesPatternMaster
    GetList = New DataTable
    Try
      ds = New dChargesPatternMaster
      Return ds.GetList
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetList", gModuleName)
    Finally
      ds = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Logs one entry for each field whose stored value differs from its property, recording old and
  ''' new values. Database nulls count as empty text, so a stored Description of "Flat" saved as
  ''' "Slab" gives one Description entry.
  ''' </summary>
  Private Sub RecordChanges()
    Dim pvarCode, pvarDescription As String
    Dim bDataChanged As Boolean
    Dim oChangeHistory As bChangeHistory
    Const RecType As Short = 9999
    Dim wDate As Object
    Dim iBatchID As Integer

    Try
      ' All entries from one save share this working date and batch number.
      wDate = FetchWorkingDate(RecType)
      iBatchID = GetCorrectionBatchID()

      With rsMain
        pvarCode = IIf(IsDBNull(.Rows(0)("Code")), "", .Rows(0)("Code"))
        pvarDescription = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
      End With

      oChangeHistory = New bChangeHistory

      If pvarCode <> Code Then
        bDataChanged = True
        oChangeHistory.AddChanges(RecType, iBatchID, "ChargesPatternMaster", "Code", pvarCode, "Old Code : " & pvarCode, Code, "New Code : " & Code, Code, 0, wDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0, Nothing, Nothing)
      End If
      If pvarDescription <> Description Then
        bDataChanged = True
        oChangeHistory.AddChanges(RecType, iBatchID, "ChargesPatternMaster", "Description", pvarDescription, "Old Description : " & pvarDescription, Description, "New Description : " & Description, Code, 0, wDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, 0, Nothing, Nothing)
      End If

    Catch ex As Exception
      Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Each call uses up the next ChangeHistoryBatchID from the running-number sequence.
  ''' </summary>
  Private Function GetCorrectionBatchID() As Integer
    Dim oRunningNumbers As New bRunningNumbers
    Try
      Return oRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
    End Try
  End Function

End Class
