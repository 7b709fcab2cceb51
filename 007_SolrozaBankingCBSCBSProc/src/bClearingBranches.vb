Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one clearing branch row. Its properties mirror the first row of rsMain.
''' Loads replace rsMain, and saves copy the properties back into it before passing it to
''' dClearingBranches.
''' </summary>
Public Class bClearingBranches
	Inherits BusinessCommon

	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClearingBranches"

	Dim mvarBankCode As Integer
	Dim mvarCode As Integer
	Dim mvarName As String
	Dim mvarHighValue As Short
	Dim mvarClearingApplicable As String
	Dim mvarCityCode As Short
	''' <summary>
	''' Holds the table last returned by the data layer. Only Rows(0) is read or written, so every
	''' fill step needs at least one row.
	''' </summary>
	Dim rsMain As DataTable
	Private iBatchID As Integer

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'' Correction variables
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private bDataChanged As Boolean
	Public CorrectedOpr As Integer
	''' <summary>
	''' Narrowed with CShort for each history entry, so a value outside -32768 to 32767 makes the
	''' save throw an OverflowException.
	''' </summary>
	Public CorrectedNode As Integer

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'' Properties exposed by 'bClearingBranches' class
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

	Public Property BankCode() As Integer
		Get
			BankCode = mvarBankCode
		End Get
		Set(ByVal Value As Integer)
			mvarBankCode = Value
		End Set
	End Property

	Public Property Code() As Integer
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Integer)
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

	Public Property HighValue() As Short
		Get
			HighValue = mvarHighValue
		End Get
		Set(ByVal Value As Short)
			mvarHighValue = Value
		End Set
	End Property

	Public Property ClearingApplicable() As String
		Get
			ClearingApplicable = mvarClearingApplicable
		End Get
		Set(ByVal Value As String)
			mvarClearingApplicable = Value
		End Set
	End Property

	Public Property CityCode() As Short
		Get
			CityCode = mvarCityCode
		End Get
		Set(ByVal Value As Short)
			mvarCityCode = Value
		End Set
	End Property


	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This routine takes the values in the DB and copies them
	' into the properties of the class
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub FillProperties()
		Dim rsTemp As DataTable

		Try
			rsTemp = rsMain

			' A null column becomes 0 or an empty string here. FillRs writes 0 and an empty string
			' back as null, so such columns stay null across a load and save.
			BankCode = CInt(IIf(IsDBNull(rsTemp.Rows(0)("BankCode")), 0, rsTemp.Rows(0)("BankCode")))
			Code = CInt(IIf(IsDBNull(rsTemp.Rows(0)("Code")), 0, rsTemp.Rows(0)("Code")))
			Name = CStr(IIf(IsDBNull(rsTemp.Rows(0)("Name")), "", rsTemp.Rows(0)("Name")))
			' CShort throws when the stored value is outside -32768 to 32767. The error is
			' rethrown through LANVOVEXError, and properties set above this line keep their new
			' values.
			HighValue = CShort(IIf(IsDBNull(rsTemp.Rows(0)("HighValue")), 0, rsTemp.Rows(0)("HighValue")))
			ClearingApplicable = CStr(IIf(IsDBNull(rsTemp.Rows(0)("ClearingApplicable")), "", rsTemp.Rows(0)("ClearingApplicable")))
			CityCode = CShort(IIf(IsDBNull(rsTemp.Rows(0)("CityCode")), 0, rsTemp.Rows(0)("CityCode")))

			rsTemp = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This routine takes the values from the properties of the class
	' and populates them in the recordset object
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub FillRs()
		Dim rsTemp As DataTable

		Try
			rsTemp = rsMain
			rsTemp.Rows(0)("BankCode") = IIf(BankCode = 0, System.DBNull.Value, BankCode)
			' Code and CityCode are written as they stand, so 0 is stored as 0 rather than null,
			' unlike the other columns.
			rsTemp.Rows(0)("Code") = Code
			rsTemp.Rows(0)("Name") = IIf(Name = "", System.DBNull.Value, Name)
			rsTemp.Rows(0)("HighValue") = IIf(HighValue = 0, System.DBNull.Value, HighValue)
			rsTemp.Rows(0)("ClearingApplicable") = IIf(ClearingApplicable = "", System.DBNull.Value, ClearingApplicable)
			rsTemp.Rows(0)("CityCode") = CityCode

			rsTemp = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This routine updates all the master tables
	'
	' ***Caution--This function (routine) was auto generated
	' and may require modification as per the requirement of corebanking.
	' Changes (if any) should be incorporated after appropriate review.***
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub SaveAll()
		Try
		Catch myError As Exception
			Throw LANVOVEXError(myError, "SaveAll", gModuleName)
		End Try

	End Sub

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This function retrieves a record from the database based on the primary
	' key that is passed to it. After retrieving the record, it calls 'FillProperties()'
	' to populate this class with the retrieved information.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Function GetRecord(ByVal CityCode As Integer, ByVal BankID As Integer, ByVal ClgBranchID As Integer) As Boolean
		Dim myDB As dClearingBranches

		Try
			myDB = New dClearingBranches
			rsMain = myDB.GetRecord(CityCode, BankID, ClgBranchID, "")
			' On no match the properties keep their earlier values and False is returned, but
			' rsMain now holds the empty table.
			If rsMain.Rows.Count = 0 Then
				'The record with the given key does not exist in the database
				Exit Function
			End If
			FillProperties()
			GetRecord = True
		Catch myError As Exception
			Throw LANVOVEXError(myError, "GetRecord", gModuleName)
		Finally
			myDB = Nothing
		End Try
	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This function updates the database. The parameter 'UpdateMode' tells this functions
	' whether the information in this class is to be updated or inserted as a
	' new record. On update it calls private procedure 'RecordChanges' which stores the
	' changes (if any) made to this object for future auditing before calling the
	' 'InsertUpdateRecord' function of the data class ('dClearingBranches') to save the
	' information in the database. It returns True if the record is saved successfully.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Dim myDB As dClearingBranches
		Dim rsNew As DataRow

		Try
			myDB = New dClearingBranches
			' On insert rsMain is always reloaded through GetRecord(0, 0, 0), and its result is
			' not checked. Only the table it leaves in rsMain is used, so the row added below
			' takes that table's columns.
			If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
				'Create recordset for first time
				rsMain = New DataTable
				'To simplify, get the DB record also here itself
				GetRecord(0, 0, 0)
			End If
			If UpdateMode = DataUpdateEnum.Insert Then
				rsNew = rsMain.NewRow
				rsMain.Rows.Add(rsNew)
			End If

			' Must run before FillRs. RecordChanges compares the loaded row with the properties,
			' and once FillRs has copied the properties in, no difference would be found and
			' nothing would be logged.
			If UpdateMode = DataUpdateEnum.Update Then RecordChanges()

			'Transfer properties to recordset
			FillRs()
			'Save the information in the database
			InsertUpdateRecord = myDB.InsertUpdateRecord(rsMain)
			'Refresh the properties from the recordset
			FillProperties()
			' Reached whatever the data layer returned, so properties are refreshed and an insert
			' is logged even when the save reports False. The entry uses Code as refreshed from
			' rsMain. Updates get no entry here because RecordChanges logged them before the save.
			If UpdateMode = DataUpdateEnum.Insert Then
				ADDChangeHistory(9999, "ClearingBranches", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, _
				CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), Code, BankCode, Nothing, Nothing, 0)
			End If
			myDB = Nothing
			Exit Function
		Catch myError As Exception
			Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName)
		End Try

	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This function returns a 'DataTable' object consisting of all the records
	' which were added to the DB in the table 'ClearingBranches'
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Function GetList(ByVal intListOpt As myListOptions, ByVal CityCode As Integer) As DataTable
		Try
			Dim myDB As dClearingBranches
			myDB = New dClearingBranches
			GetList = myDB.GetList(intListOpt, CityCode)
		Catch myError As Exception
			Throw LANVOVEXError(myError, "GetList", gModuleName)
		End Try
	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' This function checks if a Branch record already exists in the database
	' or not. It does so by calling 'CheckDuplicate' of the data object ('dClearingBranches')
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Function CheckDuplicate(ByVal intCityCode As Short, ByRef ClgBankCode As Integer, ByRef ClgBranchCode As Integer) As Boolean
		Dim myDB As dClearingBranches

		Try
			myDB = New dClearingBranches
			CheckDuplicate = myDB.CheckDuplicate(intCityCode, ClgBankCode, ClgBranchCode)
			Exit Function
		Catch myError As Exception
			Throw LANVOVEXError(myError, "CheckDuplicate", gModuleName)
		Finally
			myDB = Nothing
		End Try
	End Function

	Function GetListByCity_BrCode(ByVal lgBranchId As Integer, ByVal intCityId As Short, Optional ByRef intClgBank As Object = Nothing) As DataTable

		Dim myDB As dClearingBranches
		Try
			myDB = New dClearingBranches
			' A missing bank filter is passed on as an empty string, not Nothing.
			If IsNothing(intClgBank) Then
				Return myDB.GetListByCity_BrCode(lgBranchId, intCityId, "")
			Else
				Return myDB.GetListByCity_BrCode(lgBranchId, intCityId, intClgBank)
			End If

		Catch myError As Exception
			Throw LANVOVEXError(myError, "GetListByCity_BrCode", gModuleName)
		Finally
			myDB = Nothing
		End Try
	End Function

	Function GetRecordByCity_Bank_BrCode(ByVal intCityCode As Short, ByVal intBkCode As Short, ByVal intBrCode As Short) As Boolean
		Dim myDB As dClearingBranches
		Try
			myDB = New dClearingBranches
			rsMain = myDB.GetRecordByCity_Bank_BrCode(intCityCode, intBkCode, intBrCode)
			' With no match the properties keep their earlier values and the function returns
			' False.
			If rsMain.Rows.Count <> 0 Then
				GetRecordByCity_Bank_BrCode = True
				FillProperties()
			End If
		Catch myError As Exception
			Throw LANVOVEXError(myError, "GetRecordByCity_Bank_BrCode", gModuleName)
		Finally
			myDB = Nothing
		End Try
	End Function
	Public Function GetListByCity_BankCode(ByVal intCityCode As Short, ByVal intBkCode As Short) As DataTable
		Dim myDB As dClearingBranches
		Dim oDt As DataTable = Nothing
		Try
			myDB = New dClearingBranches
			oDt = myDB.GetListByCity_BankCode(intCityCode, intBkCode)
		Catch myError As Exception
			Throw LANVOVEXError(myError, "GetListByCity_BankCode", gModuleName)
		Finally
			myDB = Nothing
		End Try
		Return oDt
	End Function
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Whenever a property of the class is changed, this routine sets the 'datachanged'
	' flag to 'True'. Also, this routine records information about all the changes
	' through a 'bChangeHistory' object for future auditing.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub RecordChanges()
		Dim myChangeHistory As bChangeHistory
		Dim rsTemp As DataTable
		Dim WorkingDated As Object

		Try
			WorkingDated = FetchWorkingDate(9999)
			' One running number is drawn per call and shared by every change entry below, so all
			' field changes from one save fall in one batch.
			iBatchID = CInt(New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
			rsTemp = rsMain

			myChangeHistory = New bChangeHistory
			'Compare each property of the class with what is available
			'in the recordset and call AddChanges if the record has been changed

			With rsTemp
				' DBNull.ToString gives an empty string and (Name & "") turns Nothing into one, so
				' null against empty, or a difference only in leading or trailing spaces, counts
				' as unchanged. BankCode and Code are not compared here, so a change to them alone
				' writes no history entry.
				If rsMain.Rows(0)("Name").ToString.Trim <> (Name & "").Trim Then
					bDataChanged = True
					myChangeHistory.AddChanges(9999, iBatchID, "ClearingBranches", "Name", rsMain.Rows(0)("Name").ToString.Trim, "Old Name : " & rsMain.Rows(0)("Name").ToString.Trim, (Name & "").Trim, "New Name: " & (Name & "").Trim, Code, 0, WorkingDated, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, BankCode, Nothing, Nothing)
				End If
				If GetShortValue(rsMain.Rows(0)("HighValue")) <> HighValue Then
					bDataChanged = True
					myChangeHistory.AddChanges(9999, iBatchID, "ClearingBranches", "HighValue", CStr(GetShortValue(rsMain.Rows(0)("HighValue"))), "Old HighValue : " & CStr(GetShortValue(rsMain.Rows(0)("HighValue"))), CStr(HighValue), "New HighValue: " & CStr(HighValue), Code, 0, WorkingDated, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, BankCode, Nothing, Nothing)
				End If
				If rsMain.Rows(0)("ClearingApplicable").ToString.Trim <> (ClearingApplicable & "").Trim Then
					bDataChanged = True
					myChangeHistory.AddChanges(9999, iBatchID, "ClearingBranches", "ClearingApplicable", rsMain.Rows(0)("ClearingApplicable").ToString.Trim, "Old ClearingApplicable : " & rsMain.Rows(0)("ClearingApplicable").ToString.Trim, (ClearingApplicable & "").Trim, "New ClearingApplicable: " & (ClearingApplicable & "").Trim, Code, 0, WorkingDated, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, BankCode, Nothing, Nothing)
				End If
				If GetShortValue(rsMain.Rows(0)("CityCode")) <> CityCode Then
					bDataChanged = True
					myChangeHistory.AddChanges(9999, iBatchID, "ClearingBranches", "CityCode", CStr(GetShortValue(rsMain.Rows(0)("CityCode"))), "Old CityCode : " & CStr(GetShortValue(rsMain.Rows(0)("CityCode"))), CStr(CityCode), "New CityCode: " & CStr(CityCode), Code, 0, WorkingDated, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, BankCode, Nothing, Nothing)
				End If
			End With

			rsTemp = Nothing
		Catch myError As Exception
			Throw LANVOVEXError(myError, "RecordChanges", gModuleName)
		End Try
	End Sub
End Class
