' Keeps one KPI entry row in memory as typed properties and moves it to and from storage through
' dKPIEntry. GetRecord loads a single-row DataTable into rsMain, and FillProperties copies row 0
' into the properties. InsertUpdateRecord does the reverse: FillRs writes the properties into row
' 0, the table is saved, and the properties are reloaded from it. rsMain is the shared state: in
' update mode RecordChanges compares the stored row with the properties before FillRs overwrites
' that row. Every method catches errors and rethrows them through LANVOVEXError with its own name
' and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DomainConstants
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Public Class bKPIEntry
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed with each method name when an exception is rethrown, so the error names this class.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bKPIEntry"
	
	Private mvarCode As Long
	Private mvarKPIMstCode As Integer
	Private mvarKPIFactor As Integer
	Private mvarDesirable As Short
	Private mvarUnit As Short
	Private mvarIndustryvalue As Decimal
	Private mvarOurvalue As Decimal
	Private mvarStatus As Short
	''' <summary>
	''' Held as Object rather than Date and passed through GetDateForDB both when loading and when
	''' saving.
	''' </summary>
	Private mvarEntryDate As Object
	Private mvarEntryOpr As Integer
	Private mvarEntryNode As Integer
	
	''' <summary>
	''' Single-row table shared by loading, saving and change tracking; only row 0 is ever read or
	''' written.
	''' </summary>
	Private rsMain As DataTable
	
	''' <summary>
	''' One batch number drawn per RecordChanges call, so all field changes from one update share
	''' it.
	''' </summary>
	Private iBatchID As Integer
	''' <summary>
	''' Set to True by RecordChanges when at least one tracked field differs from the stored row.
	''' </summary>
	Private bDataChanged As Boolean
	
	Public Property Code() As Long
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Long)
			mvarCode = Value
		End Set
	End Property
	
	Public Property KPIMstCode() As Integer
		Get
			KPIMstCode = mvarKPIMstCode
		End Get
		Set(ByVal Value As Integer)
			mvarKPIMstCode = Value
		End Set
	End Property
	
	Public Property KPIFactor() As Integer
		Get
			KPIFactor = mvarKPIFactor
		End Get
		Set(ByVal Value As Integer)
			mvarKPIFactor = Value
		End Set
	End Property
	
	Public Property Desirable() As Short
		Get
			Desirable = mvarDesirable
		End Get
		Set(ByVal Value As Short)
			mvarDesirable = Value
		End Set
	End Property
	
	Public Property Unit() As Short
		Get
			Unit = mvarUnit
		End Get
		Set(ByVal Value As Short)
			mvarUnit = Value
		End Set
	End Property
	
	Public Property Industryvalue() As Decimal
		Get
			Industryvalue = mvarIndustryvalue
		End Get
		Set(ByVal Value As Decimal)
			mvarIndustryvalue = Value
		End Set
	End Property
	
	Public Property Ourvalue() As Decimal
		Get
			Ourvalue = mvarOurvalue
		End Get
		Set(ByVal Value As Decimal)
			mvarOurvalue = Value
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
	
	Public Property EntryDate() As Object
		Get
			EntryDate = mvarEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarEntryDate = Value
		End Set
	End Property
	
	Public Property EntryOpr() As Integer
		Get
			EntryOpr = mvarEntryOpr
		End Get
		Set(ByVal Value As Integer)
			mvarEntryOpr = Value
		End Set
	End Property
	
	Public Property EntryNode() As Integer
		Get
			EntryNode = mvarEntryNode
		End Get
		Set(ByVal Value As Integer)
			mvarEntryNode = Value
		End Set
	End Property
	
	''' <summary>
	''' Assumes rsMain has at least one row; with none, Rows(0) throws and the error is rethrown.
	''' DBNull columns load as 0, so a NULL Ourvalue becomes 0 in the property.
	''' </summary>
	Private Sub FillProperties()
		
		Try
			
			With rsMain
				Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
				KPIMstCode = IIf(IsDBNull(.Rows(0).Item("KPIMstCode")), 0, .Rows(0).Item("KPIMstCode"))
				KPIFactor = IIf(IsDBNull(.Rows(0).Item("KPIFactor")), 0, .Rows(0).Item("KPIFactor"))
				Desirable = IIf(IsDBNull(.Rows(0).Item("Desirable")), 0, .Rows(0).Item("Desirable"))
				Unit = IIf(IsDBNull(.Rows(0).Item("Unit")), 0, .Rows(0).Item("Unit"))
				Industryvalue = IIf(IsDBNull(.Rows(0).Item("Industryvalue")), 0, .Rows(0).Item("Industryvalue"))
				Ourvalue = IIf(IsDBNull(.Rows(0).Item("Ourvalue")), 0, .Rows(0).Item("Ourvalue"))
				Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
				EntryDate = GetDateForDB(.Rows(0).Item("EntryDate"))
				EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
				EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
			End With
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
		
	End Sub
	
	''' <summary>
	''' Mirror of FillProperties: a property at 0 is written as DBNull, so 0 and NULL round-trip
	''' into each other. Status is the exception and is written as is, so a Status of 0 stays 0
	''' instead of becoming NULL.
	''' </summary>
	Private Sub FillRs()
		
		Try
			
			
			With rsMain
				.Rows(0).Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
				.Rows(0).Item("KPIMstCode") = IIf(KPIMstCode = 0, System.DBNull.Value, KPIMstCode)
				.Rows(0).Item("KPIFactor") = IIf(KPIFactor = 0, System.DBNull.Value, KPIFactor)
				.Rows(0).Item("Desirable") = IIf(Desirable = 0, System.DBNull.Value, Desirable)
				.Rows(0).Item("Unit") = IIf(Unit = 0, System.DBNull.Value, Unit)
				.Rows(0).Item("Industryvalue") = IIf(Industryvalue = 0, System.DBNull.Value, Industryvalue)
				.Rows(0).Item("Ourvalue") = IIf(Ourvalue = 0, System.DBNull.Value, Ourvalue)
				.Rows(0).Item("Status") = Status
				.Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
				.Rows(0).Item("EntryOpr") = IIf(EntryOpr = 0, System.DBNull.Value, EntryOpr)
				.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
			End With
			
			Exit Sub
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
		
	End Sub
	
	''' <summary>
	''' The first argument is the KPIMstCode key, matching the lookup in InsertUpdateRecord. With no
	''' rows, the function returns the Boolean default False. rsMain is still replaced by the empty
	''' table, and the properties keep their earlier values.
	''' </summary>
	Public Function GetRecord(ByVal pKPICode As Integer, ByVal pKPIFactor As Integer, Optional ByVal sQuery As Object = Nothing) As Boolean
		Dim rsOriginal As DataTable
		Dim lvarCBSData As dKPIEntry
		
		Try
			
			lvarCBSData = New dKPIEntry
			rsMain = lvarCBSData.GetRecord(pKPICode, pKPIFactor)
			
			' Under Option Strict Off the row count is used as a Boolean, so any nonzero count
			' counts as found.
			If rsMain.Rows.Count Then
				FillProperties()
				Return True
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' The properties must be set before the call. The key fields locate the stored row when
	''' nothing is loaded, update mode logs field changes, the row is saved, and the properties are
	''' then refreshed from the table.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		Dim lvarCBSData As dKPIEntry
		Dim lvarResult As Boolean
		
		Try
			
			lvarCBSData = New dKPIEntry
			
			' With no row loaded yet, the stored row is fetched by the current KPIMstCode and
			' KPIFactor. The properties keep the values the caller set; only a Code left at 0
			' is taken from the stored row, so an update saves the row under its own key.
			If rsMain Is Nothing Then
				rsMain = New DataTable
				rsMain = lvarCBSData.GetRecord(KPIMstCode, KPIFactor)
				If Code = 0 AndAlso rsMain.Rows.Count > 0 Then Code = GetLongValue(rsMain.Rows(0)("Code"))
			End If
			
			' A new row built from rsMain's own columns replaces whatever was loaded, so FillRs
			' fills only the new row. The row is created before Clear, and Clear does not remove a
			' row that was never added.
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				Dim newRow As DataRow = rsMain.NewRow
				rsMain.Rows.Clear()
				rsMain.Rows.Add(newRow)
			End If
			
			' RecordChanges must run before FillRs. Once FillRs has copied the properties into row
			' 0, the stored and new values would match and nothing would be logged.
			If UpdateMode = EnumClass.DataUpdateEnum.Update Then
				RecordChanges()
			End If
			
			FillRs()
			lvarResult = lvarCBSData.InsertUpdateRecord(rsMain)
			
			' Reloads the properties from whatever row 0 holds after the save. For example, a zero
			' written out as DBNull reads back as 0.
			FillProperties()
			
			' Inserts write one history entry carrying the new Code instead of the per-field
			' entries that updates write.
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				ADDChangeHistory(9999, "KPIEntry", "code", mvarCode, "New code " & Code, Code, 0, EntryOpr, EntryOpr, 1, EntryNode, Code)
			End If
			lvarCBSData = Nothing
			Return lvarResult
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Saves a table the caller built. There is no FillRs, no change history, and rsMain and the
	''' properties are untouched.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Dim lvarCBSData As dKPIEntry
		Dim lvarResult As Boolean
		
		Try
			
			lvarCBSData = New dKPIEntry
			lvarResult = lvarCBSData.InsertUpdateRecord(dt)
			lvarCBSData = Nothing
			Return lvarResult
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
	End Function
	
	''' <summary>
	''' The key is taken as Short here, while the class stores KPIMstCode as Integer, so values
	''' outside the Short range cannot be passed.
	''' </summary>
	Public Function GetList(ByVal KPIMstCode As Short) As DataTable
		Dim lvarCBSData As dKPIEntry
		
		Try
			lvarCBSData = New dKPIEntry
			Return lvarCBSData.GetList(KPIMstCode)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
		
	End Function
	
	Public Function GetNextCode() As Long
		Dim lvarCBSData As dKPIEntry
		
		Try
			lvarCBSData = New dKPIEntry
			Return lvarCBSData.GetNextCode()
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Removes rows by KPIMstCode only. It leaves rsMain and the properties as they were and writes
	''' no change history.
	''' </summary>
	Public Function DeleteKPIMstCode(ByVal KPIMstCode As Integer) As Boolean
		Dim lvarCBSData As dKPIEntry
		Dim lvarResult As Boolean
		
		Try
			lvarCBSData = New dKPIEntry
			lvarResult = lvarCBSData.DeleteKPIMstCode(KPIMstCode)
			lvarCBSData = Nothing
			Return lvarResult
		Catch ex As Exception
			Throw LANVOVEXError(ex, "DeleteKPIMstCode", gModuleName)
		Finally
			lvarCBSData = Nothing
		End Try
		
	End Function
	
	
	''' <summary>
	''' Checks seven fields, KPIMstCode, KPIFactor, Desirable, Unit, Industryvalue, Ourvalue and
	''' Status, against row 0 and adds one history entry for each that differs. Code, EntryDate,
	''' EntryOpr and EntryNode are not compared.
	''' </summary>
	Private Sub RecordChanges()
		Dim lvarComHistory As bChangeHistory
		Dim lvarOldValue As Object
		
		Try
			' Despite its name, this holds the working date from FetchWorkingDate, not a field's
			' old value. It goes into the same argument position of every AddChanges call.
			lvarOldValue = FetchWorkingDate(9999)
			' Drawn on every update, even when no field turns out to differ.
			iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
			
			With rsMain
				lvarComHistory = New bChangeHistory
				
				If GetIntegerValue(rsMain.Rows(0)("KPIMstCode")) <> KPIMstCode Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "KPIMstCode", GetIntegerValue(rsMain.Rows(0)("KPIMstCode")), "Old KPIMstCode : " & GetIntegerValue(rsMain.Rows(0)("KPIMstCode")), KPIMstCode, "New KPIMstCode: " & KPIMstCode, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				' Example: with 3 stored and KPIFactor set to 5, the entry records old 3 and new 5
				' with the texts "Old KPIFactor : 3" and "New KPIFactor: 5".
				If GetIntegerValue(rsMain.Rows(0)("KPIFactor")) <> KPIFactor Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "KPIFactor", GetIntegerValue(rsMain.Rows(0)("KPIFactor")), "Old KPIFactor : " & GetIntegerValue(rsMain.Rows(0)("KPIFactor")), KPIFactor, "New KPIFactor: " & KPIFactor, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				If GetShortValue(rsMain.Rows(0)("Desirable")) <> Desirable Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "Desirable", GetShortValue(rsMain.Rows(0)("Desirable")), "Old Desirable : " & GetShortValue(rsMain.Rows(0)("Desirable")), Desirable, "New Desirable: " & Desirable, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				If GetShortValue(rsMain.Rows(0)("Unit")) <> Unit Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "Unit", GetShortValue(rsMain.Rows(0)("Unit")), "Old Unit : " & GetShortValue(rsMain.Rows(0)("Unit")), Unit, "New Unit: " & Unit, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				' Compared as Decimal, so 12.50 stored against 12.5 in the property counts as
				' equal and logs nothing.
				If GetDecimalValue(rsMain.Rows(0)("Industryvalue")) <> Industryvalue Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "Industryvalue", GetDecimalValue(rsMain.Rows(0)("Industryvalue")), "Old Industryvalue : " & GetDecimalValue(rsMain.Rows(0)("Industryvalue")), Industryvalue, "New Industryvalue: " & Industryvalue, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				If GetDecimalValue(rsMain.Rows(0)("Ourvalue")) <> Ourvalue Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "Ourvalue", GetDecimalValue(rsMain.Rows(0)("Ourvalue")), "Old Ourvalue : " & GetDecimalValue(rsMain.Rows(0)("Ourvalue")), Ourvalue, "New Ourvalue: " & Ourvalue, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
				If GetShortValue(rsMain.Rows(0)("Status")) <> Status Then
					bDataChanged = True
					lvarComHistory.AddChanges(9999, iBatchID, "KPIEntry", "Status", GetShortValue(rsMain.Rows(0)("Status")), "Old Status : " & GetShortValue(rsMain.Rows(0)("Status")), Status, "New Status: " & Status, mvarCode, 0, lvarOldValue, EntryOpr, EntryOpr, 1, EntryNode, System.DBNull.Value, mvarCode)
				End If
				
			End With
			
			Exit Sub
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
		End Try
		
	End Sub
	
End Class
