' Wraps one MHCFDTDS record (Code, Rate, Amount) over the dMHCFDTDS data object, which it creates
' fresh in each method. Load methods put the returned table in rsMain and copy its first row into
' the properties. InsertUpdateRecord goes the other way: it logs changed fields to history, writes
' the properties back into the row, saves the table and then reloads the properties. rsMain and dr
' carry the loaded row between calls, so an update expects an earlier load. Errors are rethrown
' through LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bMHCFDTDS : Inherits BusinessCommon
		Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMHCFDTDS"
		
		Private Const CSTITAXENDDATE As String = "31-Dec-2025"
		
		Private mvarCode As Short 'local copy
		Private mvarRate As Decimal 'local copy
		Private mvarAmount As Decimal 'local copy
		Private blnRateUpdate As Boolean
		' Pass Status Variable
		Private blnPass As Boolean
		' Reject Status Variable
		Private blnReject As Boolean
		'local batchid variable for storing
		Private iBatchID As Integer
		Private bDataChanged As Boolean
		
		''' <summary>
		''' Operator, node and branch used when writing change-history entries; a branch of 0 is
		''' replaced by 9999 before use.
		''' </summary>
		Public CorrectedOpr As Integer
		Public CorrectedNode As Integer
		Public CorrectedBranchCode As Integer
		Public objHist As bChangeHistory
		
		''' <summary>
		''' Table from the last load, shared by the load, fill and save methods; only row 0 is read
		''' or compared.
		''' </summary>
		Dim rsMain As DataTable
		Dim dr As DataRow
		
		Public Property Rate() As Decimal
			Get
				Rate = mvarRate
			End Get
			Set(ByVal Value As Decimal)
				mvarRate = Value
			End Set
		End Property
		
		Public Property Amount() As Decimal
			Get
				Amount = mvarAmount
			End Get
			Set(ByVal Value As Decimal)
				mvarAmount = Value
			End Set
		End Property
		
		Public Property Code() As Short
			Get
				Code = mvarCode
			End Get
			Set(ByVal Value As Short)
				mvarCode = Value
			End Set
		End Property
		
		''' <summary>
		''' Copies row 0 of rsMain into the properties, turning DBNull into 0; with Option Strict
		''' Off, IIf's Object result is converted implicitly to Short or Decimal, and extra rows are
		''' ignored.
		''' </summary>
		Private Sub FillProperties()
			Try
				'-- Populates the properties with the current record values.
				
				Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
				Rate = IIf(IsDBNull(rsMain.Rows(0).Item("Rate")), 0, rsMain.Rows(0).Item("Rate"))
				Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "FillProperties", g_modName)
			End Try
		End Sub
		
		''' <summary>
		''' Pushes the current properties into row 0 of rsMain and keeps dr pointing at that row,
		''' ready for the data layer to save.
		''' </summary>
		Private Sub FillRs()
			Try
				dr = rsMain.Rows(0)
				dr.Item("Code") = Code
				dr.Item("Rate") = Rate
				dr.Item("Amount") = IIf(IsDBNull(Amount), DBNull.Value, Amount)
			Catch exc As Exception
				Throw LANVOVEXError(exc, "FillRs", g_modName)
			End Try
		End Sub
		
		''' <summary>
		''' Returns True and fills the properties when the data layer gives back at least one row;
		''' otherwise returns the default False and leaves the properties as they were.
		''' </summary>
		Public Function GetRecord(ByVal intITAXNo As Short) As Boolean
			Dim objData As dMHCFDTDS
			Try
				objData = New dMHCFDTDS
				
				rsMain = objData.GetRecord(intITAXNo, Nothing)
				
				If rsMain.Rows.Count > 0 Then
					
					FillProperties()
					
					GetRecord = True
					Exit Function
				Else
					'--- If no record found, returns false.
					objData = Nothing
					Exit Function
				End If
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetRecord", g_modName)
			Finally
				objData = Nothing
			End Try
		End Function
		
		''' <summary>
		''' Same flow as GetRecord but loads through the data layer's date-condition query keyed by
		''' the ITAX number.
		''' </summary>
		Public Function GetRecordByDateCondition(ByVal intITAXNo As Short, ByVal sDate As Object) As Boolean
			Dim objData As dMHCFDTDS
			Try
				objData = New dMHCFDTDS
				rsMain = objData.GetRecordByDateCondition(intITAXNo)
				
				If rsMain.Rows.Count <> 0 Then
					
					FillProperties()
					
					GetRecordByDateCondition = True
					Exit Function
				Else
					'--- If no record found, returns false.
					
					objData = Nothing
					Exit Function
				End If
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetRecordByDateCondition", g_modName)
			Finally
				objData = Nothing
			End Try
		End Function
		
		Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
			Dim objData As dMHCFDTDS
			Try
				objData = New dMHCFDTDS
				
				' Insert mode, or nothing loaded yet, refreshes rsMain and appends a new row to
				' receive the values.
				If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
					' GetRecord fills the properties if code 0 returns a row, so the caller's
					' Code, Rate and Amount survive this step only when code 0 has no record.
					GetRecord(0)
					dr = rsMain.NewRow()
					rsMain.Rows.Add(dr)
				Else
					dr = rsMain.Rows(0)
				End If
				
				' RecordChanges must run before FillRs, because it compares the row's stored
				' values with the properties; once FillRs has run they match and nothing would be
				' logged.
				If UpdateMode = EnumClass.DataUpdateEnum.Update Then
					'--- Records the changes into the History file.
					RecordChanges()
				End If
				'--- Fills the data store with the new values.
				FillRs()
				
				'--- Tries to insert or update the data.
				InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
				
				' Reloads the properties from row 0 after the save, so they match the saved row.
				FillProperties()
				
				If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
					' A zero branch defaults to 9999, e.g. CorrectedBranchCode 0 logs the new-code
					' entry under branch 9999.
					If CorrectedBranchCode = 0 Then
						CorrectedBranchCode = 9999
					End If
					Call ADDChangeHistory(CorrectedBranchCode, "MHCFDTDS", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, CorrectedOpr, CorrectedOpr, CInt(1), CorrectedNode, Code, 0, Nothing, Nothing, 0)
				End If
				
				objData = Nothing
				
				If InsertUpdateRecord Then
					
				End If
				
				
				Exit Function
				
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
			Finally
				objData = Nothing
			End Try
		End Function
		
		''' <summary>
		''' Works on its own table from the date-condition query for the pattern and writes that
		''' table straight back; rsMain and the properties are not touched.
		''' </summary>
		Public Function UpdateRateChange(ByVal intPatternCd As Short) As Boolean
			Dim objData1 As dMHCFDTDS
			Dim rsData As DataTable
			
			Try
				objData1 = New dMHCFDTDS
				
				rsData = objData1.GetRecordByDateCondition(intPatternCd)
				If rsData.Rows.Count > 0 Then
					UpdateRateChange = objData1.InsertUpdateRecord(rsData)
				End If
				UpdateRateChange = True
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "UpdateRateChange", g_modName)
			Finally
				objData1 = Nothing
				rsData = Nothing
			End Try
		End Function
		
		''' <summary>
		''' Loads rsMain by pattern code through the date-condition query and fills the properties,
		''' returning False when no row comes back.
		''' </summary>
		Public Function GetRecordForRateChange(ByVal intPatternCode As Short) As Boolean
			Dim objData As dMHCFDTDS
			
			Try
				objData = New dMHCFDTDS
				
				rsMain = objData.GetRecordByDateCondition(intPatternCode)
				
				If rsMain.Rows.Count > 0 Then
					
					FillProperties()
					
					GetRecordForRateChange = True
					Exit Function
				Else
					'--- If no record found, returns false.
					
					Exit Function
				End If
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetRecordForRateChange", g_modName)
			Finally
				objData = Nothing
				
			End Try
		End Function
		
		Public Function GetList() As DataTable
			Dim objData As dMHCFDTDS
			Dim rsData As DataTable
			
			Try
				objData = New dMHCFDTDS
				
				rsData = objData.GetList
				
				' An empty result is returned as Nothing rather than an empty table, so callers
				' must test for Nothing.
				If rsData.Rows.Count > 0 Then
					GetList = rsData
				Else
					GetList = Nothing
				End If
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetList", g_modName)
			Finally
				objData = Nothing
				rsData = Nothing
			End Try
		End Function
		
		Public Function GetListForEdit() As DataTable
			Dim objData As dMHCFDTDS
			Dim rsData As DataTable
			
			Try
				objData = New dMHCFDTDS
				
				rsData = objData.GetListForEdit
				
				If rsData.Rows.Count > 0 Then
					GetListForEdit = rsData
				Else
					GetListForEdit = Nothing
				End If
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetList", g_modName)
			Finally
				objData = Nothing
				rsData = Nothing
			End Try
		End Function
		
		Public Function GetRecordForPatternAndDate(ByVal pPattern As Integer) As Boolean
			Dim lDataObj As dMHCFDTDS
			
			Try
				lDataObj = New dMHCFDTDS
				rsMain = lDataObj.GetRecordForPatternAndDate(pPattern)
				
				' Unlike the other loaders, this one allows a missing table as well as an empty
				' one and returns False for both.
				If rsMain Is Nothing Then
					GetRecordForPatternAndDate = False
					Exit Function
				ElseIf rsMain.Rows.Count <= 0 Then
					GetRecordForPatternAndDate = False
				Else
					
					FillProperties()
					
					GetRecordForPatternAndDate = True
				End If
				
			Catch exc As Exception
				Throw LANVOVEXError(exc, "GetRecordForPatternAndDate", g_modName)
				
			Finally
				lDataObj = Nothing
			End Try
		End Function
		
		Public Function CheckDuplicate(ByVal ITaxNo As Short) As Boolean
			Dim objData As dMHCFDTDS
			' The data object is built outside Try, so an error while creating it is not wrapped
			' by LANVOVEXError.
			objData = New dMHCFDTDS
			Try
				CheckDuplicate = objData.CheckDuplicate(ITaxNo)
			Catch exc As Exception
				Throw LANVOVEXError(exc, "CheckDuplicate", g_modName)
			Finally
				objData = Nothing
			End Try
		End Function
		
		Public Function CheckDuplicatePattern(ByVal ITaxNo As Short) As Boolean
			Dim objData As dMHCFDTDS
			' The data object is built outside Try, so an error while creating it is not wrapped
			' by LANVOVEXError.
			objData = New dMHCFDTDS
			Try
				CheckDuplicatePattern = objData.CheckDuplicatePattern(ITaxNo)
			Catch exc As Exception
				Throw LANVOVEXError(exc, "CheckDuplicatePattern", g_modName)
			Finally
				objData = Nothing
			End Try
		End Function
		
		
		''' <summary>
		''' Logs one history entry for each of Code, Rate and Amount whose stored value in row 0
		''' differs from its property.
		''' </summary>
		Private Sub RecordChanges()
			Dim objHistory As bChangeHistory
			Try
				Dim FDate As Object
				If CorrectedBranchCode = 0 Then
					CorrectedBranchCode = 9999
				End If
				' The working date for the branch is stamped on every entry logged in this call.
				FDate = FetchWorkingDate(CorrectedBranchCode)
				
				' One batch number is drawn for each call, even when no field differs, and it is
				' shared by all entries from that call.
				iBatchID = (New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
				
				With rsMain
					objHistory = New bChangeHistory
					
					If GetShortValue(rsMain.Rows(0).Item("Code")) <> Code Then
						
						bDataChanged = True
						objHistory.AddChanges(CorrectedBranchCode, iBatchID, "MHCFDTDS", "Code", CStr(GetShortValue(rsMain.Rows(0).Item("Code"))), "Old Code : " & CStr(GetShortValue(rsMain.Rows(0).Item("Code"))), CStr(Code), "New Code: " & CStr(Code), Code, 0, FDate, CorrectedOpr, CorrectedOpr, CInt(1), CorrectedNode, DBNull.Value, Code, 0, Nothing, Nothing)
						
						
					End If
					
					' For example, a stored Rate of 10 and a Rate property of 12.5 log one entry
					' with "Old Rate : 10" and "New Rate: 12.5" and set bDataChanged.
					If GetDecimalValue(rsMain.Rows(0).Item("Rate")) <> Rate Then
						
						bDataChanged = True
						objHistory.AddChanges(CorrectedBranchCode, iBatchID, "MHCFDTDS", "Rate", CStr(GetDecimalValue(rsMain.Rows(0).Item("Rate"))), "Old Rate : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("Rate"))), CStr(Rate), "New Rate: " & CStr(Rate), Code, 0, FDate, CorrectedOpr, CorrectedOpr, CInt(1), CorrectedNode, DBNull.Value, Code, 0, Nothing, Nothing)
						
						
					End If
					
					' GetDecimalValue converts the stored Amount before comparing, so the
					' comparison is on the converted stored value against the Amount property.
					If GetDecimalValue(rsMain.Rows(0).Item("Amount")) <> Amount Then
						
						bDataChanged = True
						objHistory.AddChanges(CorrectedBranchCode, iBatchID, "MHCFDTDS", "Amount", CStr(GetDecimalValue(rsMain.Rows(0).Item("Amount"))), "Old Amount : " & CStr(GetDecimalValue(rsMain.Rows(0).Item("Amount"))), CStr(Amount), "New Amount: " & CStr(Amount), Code, 0, FDate, CorrectedOpr, CorrectedOpr, CInt(1), CorrectedNode, DBNull.Value, Code, 0, Nothing, Nothing)
						
						
					End If
					
				End With
			Catch exc As Exception
				Throw LANVOVEXError(exc, "RecordChanges", g_modName)
			End Try
		End Sub
	End Class
