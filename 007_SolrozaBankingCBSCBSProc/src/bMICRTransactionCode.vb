' Business object for one MICR transaction code row. It keeps the row's fields in properties and
' moves them to and from a DataTable supplied by the CBSData dMICRTransactionCode class. List
' queries and per-branch last-cheque-number queries go straight to that class. GetRecord fills
' rsMain and then the properties through FillProperties. InsertUpdateRecord either adds a blank
' row or, for an update, logs field changes through RecordChanges; it then copies the properties
' into row 0 with FillRs and hands the table to the data class. rsMain is shared state, so an
' update depends on an earlier GetRecord having loaded the row being edited.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class bMICRTransactionCode
	Inherits BusinessCommon
	
	''' <summary>
	''' Module name passed with every caught exception to LANVOVEXError, and whatever that returns
	''' is thrown.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMICRTransactionCode"
	
	
	'Properties Variable
	Private mvarTrnCode As Short
	Private mvarDescription As String
	Private mvarInwdClgByServiceBr As Short
	Private mvarBaseType As String
    Private mvarLastChequeNumber As Integer
	Private mvarSeries As String
	
	''' <summary>
	''' Public field set by the caller; its value is passed to each AddChanges call in
	''' RecordChanges.
	''' </summary>
	Public Operator_Renamed As Integer
	
	''' <summary>
	''' Table last loaded by GetRecord. FillProperties, FillRs and RecordChanges read or write only
	''' its first row, so it must hold at least one row before they run.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow
	
	
	Public Property TrnCode() As Short
		Get
			
			TrnCode = mvarTrnCode
			
		End Get
		Set(ByVal Value As Short)
			
			mvarTrnCode = Value
			
		End Set
	End Property
	Public Property LastChequeNumber() As Integer
		Get
			
			LastChequeNumber = mvarLastChequeNumber
			
		End Get
		Set(ByVal Value As Integer)
			
			mvarLastChequeNumber = Value
			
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
	Public Property Series() As String
		Get
			
			Series = mvarSeries
			
		End Get
		Set(ByVal Value As String)
			
			mvarSeries = Value
			
		End Set
	End Property
	Public Property InwdClgByServiceBr() As Short
		Get
			
			InwdClgByServiceBr = mvarInwdClgByServiceBr
			
		End Get
		Set(ByVal Value As Short)
			
			mvarInwdClgByServiceBr = Value
			
		End Set
	End Property
	Public Property BaseType() As String
		Get
			
			BaseType = mvarBaseType
			
		End Get
		Set(ByVal Value As String)
			
			mvarBaseType = Value
			
		End Set
	End Property
	
	
	
	
	''' <summary>
	''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numeric columns and an
	''' empty string for text columns; each IIf result is an Object converted implicitly because
	''' Option Strict is Off.
	''' </summary>
	Private Sub FillProperties()
		
		Try
			
			TrnCode = IIf(IsDBNull(rsMain.Rows(0).Item("TrnCode")), 0, rsMain.Rows(0).Item("TrnCode"))
            LastChequeNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LastChequeNumber")), 0, rsMain.Rows(0).Item("LastChequeNumber"))
			Description = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description"))
			Series = IIf(IsDBNull(rsMain.Rows(0).Item("Series")), "", rsMain.Rows(0).Item("Series"))
			InwdClgByServiceBr = IIf(IsDBNull(rsMain.Rows(0).Item("InwdClgByServiceBr")), 0, rsMain.Rows(0).Item("InwdClgByServiceBr"))
			BaseType = IIf(IsDBNull(rsMain.Rows(0).Item("BaseType")), "", rsMain.Rows(0).Item("BaseType"))
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, "FillProperties", g_modName)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' Reverse of FillProperties: writes the properties into row 0 and stores DBNull where a number
	''' is 0 or a string is empty. For example, LastChequeNumber = 0 is saved as DBNull and reads
	''' back as 0, so zero and missing cannot be told apart.
	''' </summary>
	Private Sub FillRs()
		
		Try
			
			dr = rsMain.Rows(0)
			dr.Item("TrnCode") = IIf(TrnCode = 0, DBNull.Value, TrnCode)
			dr.Item("LastChequeNumber") = IIf(LastChequeNumber = 0, DBNull.Value, LastChequeNumber)
			dr.Item("Description") = IIf(Description = "", DBNull.Value, Description)
			dr.Item("Series") = IIf(Series = "", DBNull.Value, Series)
			dr.Item("InwdClgByServiceBr") = IIf(InwdClgByServiceBr = 0, DBNull.Value, InwdClgByServiceBr)
			dr.Item("BaseType") = IIf(BaseType = "", DBNull.Value, BaseType)
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, "FillRs", g_modName)
		End Try
		
	End Sub
	
	'This Function Opens a Recordset on the Table MICRTransactionCode for given key values.
	'The Properties of the Business Object is updated from the Recordset.  VSTL Errors if any
	'which occur. are handled in this module
	Public Function GetRecord(ByVal intTrnCode As Short) As Boolean
		Const PROCEDURE_NAME As String = "GetRecord"
		Dim MyDataFactory As Solroza.Banking.CBS.CBSData.dMICRTransactionCode
		
		Try
			MyDataFactory = New Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			' When the returned table has no rows the function falls through and returns the
			' default False, leaving the properties unchanged.
			rsMain = MyDataFactory.GetRecord(intTrnCode)
			If rsMain.Rows.Count > 0 Then
				FillProperties()
				GetRecord = True
				Exit Function
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
			
		Finally
			MyDataFactory = Nothing
		End Try
		
		
	End Function
	
	'Function to Insert/Update the record of MICRTransactionCode table.
	'This function calls the Data Function to perform the Insert Opertion
	'We will know here Whether to Insert or To update based on UpdateMode.
	Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
		Const PROCEDURE_NAME As String = "InsertUpdateRecord"
		Dim MyDataObject As Solroza.Banking.CBS.CBSData.dMICRTransactionCode
		
		Try
			
			MyDataObject = New Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			
			' On insert, or when nothing has been loaded yet, GetRecord(0) supplies a table with
			' the right columns and a blank row is appended. On update the previously loaded row
			' is kept, and its old values are compared first.
			If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
				Call GetRecord(0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
			Else
				' RecordChanges must run before FillRs, because it reads the old values from row 0
				' and FillRs then overwrites them with the new ones.
				Call RecordChanges()
			End If
			
			Call FillRs()
			
			' The data class decides how the table is stored; its Boolean result is returned
			' unchanged.
			InsertUpdateRecord = MyDataObject.InsertUpdateRecord(rsMain)
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		Finally
			MyDataObject = Nothing
		End Try
		
	End Function
	
	
	'Private Routine to Save the Change History in the Data Base.
	'We will get What are the values which are overwritten.
	'We will Record/Insert the row into ChangeHistory table
	
	Private Sub RecordChanges()
		Const PROCEDURE_NAME As String = "RecordChanges"
		
		Try
			
			Dim lOldDescription As String
			Dim lEffectiveDate As Object
			Dim lRunningNumber As Integer
			Dim lTableId As Short
			Dim lSerialNo As Short
			Dim lOldInwdClgByServiceBr As Short
			Dim lOldBaseType As String
			Dim lOldLastChequeNumber As Integer
			Dim lOldSeries As String
			Dim lChangeHistory As bChangeHistory
			Dim lblnChange As Boolean
			
			' For Description, InwdClgByServiceBr, BaseType, LastChequeNumber and Series, each
			' field whose old value in row 0 differs from its current property gets an AddChanges
			' entry with old and new values plus labelled text; TrnCode itself is not compared.
			' lTableId goes to FetchWorkingDate and is the first argument of every AddChanges
			' call.
			lTableId = 9999
			lSerialNo = 1
			
			lEffectiveDate = FetchWorkingDate(lTableId)
			' One running number is taken per call and shared by all entries of this batch, even
			' when no field has changed.
			lRunningNumber = CInt((New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
			
			
			With rsMain
				' Old values are normalised the same way as in FillProperties, so a DBNull column
				' compares equal to an empty or zero property and is not logged as a change.
				lOldDescription = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description"))
				lOldInwdClgByServiceBr = IIf(IsDBNull(rsMain.Rows(0).Item("InwdClgByServiceBr")), 0, rsMain.Rows(0).Item("InwdClgByServiceBr"))
				lOldBaseType = IIf(IsDBNull(rsMain.Rows(0).Item("BaseType")), "", rsMain.Rows(0).Item("BaseType"))
				lOldLastChequeNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LastChequeNumber")), 0, rsMain.Rows(0).Item("LastChequeNumber"))
				lOldSeries = IIf(IsDBNull(rsMain.Rows(0).Item("Series")), "", rsMain.Rows(0).Item("Series"))
				
				
				lChangeHistory = New bChangeHistory
				
				If lOldDescription <> Description Then
					lblnChange = True
					lChangeHistory.AddChanges(lTableId, lRunningNumber, "MICRTransactionCode", "Description", lOldDescription, "Old Description: " & lOldDescription, Description, "New Description: " & Description, 0, 0, lEffectiveDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarTrnCode, 0, Val(CStr(lSerialNo)))
				End If
				If lOldInwdClgByServiceBr <> InwdClgByServiceBr Then
					lblnChange = True
					' Numeric fields are converted with CStr so they are passed as text like the
					' string fields; for example, 3 changed to 5 gives old value "3" and the text
					' "Old InwdClgByServiceBr: 3".
					lChangeHistory.AddChanges(lTableId, lRunningNumber, "MICRTransactionCode", "InwdClgByServiceBr", CStr(lOldInwdClgByServiceBr), "Old InwdClgByServiceBr: " & CStr(lOldInwdClgByServiceBr), CStr(InwdClgByServiceBr), "New InwdClgByServiceBr: " & CStr(InwdClgByServiceBr), 0, 0, lEffectiveDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarTrnCode, 0, Val(CStr(lSerialNo)))
				End If
				If lOldBaseType <> BaseType Then
					lblnChange = True
					lChangeHistory.AddChanges(lTableId, lRunningNumber, "MICRTransactionCode", "BaseType", lOldBaseType, "Old BaseType: " & lOldBaseType, BaseType, "New BaseType: " & BaseType, 0, 0, lEffectiveDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarTrnCode, 0, Val(CStr(lSerialNo)))
				End If
				If lOldLastChequeNumber <> LastChequeNumber Then
					lblnChange = True
					lChangeHistory.AddChanges(lTableId, lRunningNumber, "MICRTransactionCode", "LastChequeNumber", CStr(lOldLastChequeNumber), "Old LastChequeNumber: " & CStr(lOldLastChequeNumber), CStr(LastChequeNumber), "New LastChequeNumber: " & CStr(LastChequeNumber), 0, 0, lEffectiveDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarTrnCode, 0, Val(CStr(lSerialNo)))
				End If
				If lOldSeries <> Series Then
					lblnChange = True
					lChangeHistory.AddChanges(lTableId, lRunningNumber, "MICRTransactionCode", "Series", lOldSeries, "Old Series: " & lOldSeries, Series, "New Series: " & Series, 0, 0, lEffectiveDate, Operator_Renamed, 0, 0, 0, System.DBNull.Value, mvarTrnCode, 0, Val(CStr(lSerialNo)))
				End If
				
				
			End With
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		End Try
	End Sub
	''' <summary>
	''' Returns the table from the data class's GetList as is, without filtering or touching rsMain.
	''' </summary>
	Public Function GetList() As DataTable
		Const PROCEDURE_NAME As String = "GetList"
		
		Try
			Dim aFactory As Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			aFactory = New Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			GetList = aFactory.GetList
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		End Try
		
	End Function
	
	''' <summary>
	''' Reads the per-branch value through the data class, not from this object's LastChequeNumber
	''' property or rsMain.
	''' </summary>
	Public Function GetLastChequeNumberForBranch(ByVal pBranchId As Integer, ByVal pTrnCode As Short) As Integer
		
		Const PROCEDURE_NAME As String = "GetLastChequeNumberForBranch"
		
		
		Try
			
			Dim myDataObject As Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			myDataObject = New Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			GetLastChequeNumberForBranch = myDataObject.GetLastChequeNumberForBranch(pBranchId, pTrnCode)
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		End Try
		
	End Function
	
	''' <summary>
	''' Writes pLastChqNo for the branch and code directly through the data class; rsMain and the
	''' properties are left as they were.
	''' </summary>
	Public Function UpdateLastChequeNumberForBranch(ByVal pBranchId As Integer, ByVal pTrnCode As Short, ByVal pLastChqNo As Integer) As Boolean
		
		Const PROCEDURE_NAME As String = "UpdateLastChequeNumberForBranch"
		
		
		Try
			
			Dim myDataObject As Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			myDataObject = New Solroza.Banking.CBS.CBSData.dMICRTransactionCode
			
			UpdateLastChequeNumberForBranch = myDataObject.UpdateLastChequeNumberForBranch(pBranchId, pTrnCode, pLastChqNo)
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		End Try
		
	End Function
End Class
