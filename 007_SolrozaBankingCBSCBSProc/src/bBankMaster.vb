' Holds one bank master record as properties and moves it between those properties and a DataTable
' from the CBSData.dBankMaster data layer. GetRecord loads the row and copies it into the
' properties. Callers then change properties, check IsValid, and call InsertUpdateRecord, which
' writes the properties back into row 0 and hands the table to the data layer. When AddEdit is
' Modify, every field that differs from the loaded row is first logged through bChangeHistory
' under one batch number. rsMain is the state shared by these steps, so an update expects an
' earlier successful GetRecord.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Public Class bBankMaster
	Inherits BusinessCommon
	Implements IDisposable
	
	'=========================================================================
	' Module   : bBankMaster
	' Comments : Business functions for BankMaster table
	'=========================================================================

	Private disposed As Boolean = False
	
	''' <summary>
	''' Module name passed, with each method's name, to LANVOVEXError; every method throws the
	''' result of that call.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBankMaster"
	
	Private mvarCode As Integer
	Private mvarBankName As String
	Private mvarBranchName As String
	Private mvarAddress1 As String
	Private mvarAddress2 As String
	Private mvarAddress3 As String
	Private mvarCity As String
	Private mvarPin As String
	Private mvarMessage As String
	
	''' <summary>
	''' Batch number drawn in RecordChanges and shared by every change logged in one save; it is
	''' public, so the caller can read it afterwards.
	''' </summary>
	Public iBatchID As Integer
	Public LastCorrectionOpr As Integer
	''' <summary>
	''' Set to True when RecordChanges finds any differing field; nothing here sets it back to
	''' False.
	''' </summary>
	Private bDataChanged As Boolean
	
	Public AddEdit As Solroza.Banking.CBS.Enums.EnumClass.AcAddEditEnum
	''' <summary>
	''' Row 0 is the record being edited. It keeps the stored values until FillRs overwrites them,
	''' and RecordChanges compares against those stored values.
	''' </summary>
	Private rsMain As DataTable
	
	Public Property Code() As Integer
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Integer)
			mvarCode = Value
		End Set
	End Property
	
	Public Property BankName() As String
		Get
			BankName = mvarBankName
		End Get
		Set(ByVal Value As String)
			mvarBankName = Value
		End Set
	End Property
	
	Public Property BranchName() As String
		Get
			BranchName = mvarBranchName
		End Get
		Set(ByVal Value As String)
			mvarBranchName = Value
		End Set
	End Property
	
	Public Property Address1() As String
		Get
			Address1 = mvarAddress1
		End Get
		Set(ByVal Value As String)
			mvarAddress1 = Value
		End Set
	End Property
	
	Public Property Address2() As String
		Get
			Address2 = mvarAddress2
		End Get
		Set(ByVal Value As String)
			mvarAddress2 = Value
		End Set
	End Property
	
	Public Property Address3() As String
		Get
			Address3 = mvarAddress3
		End Get
		Set(ByVal Value As String)
			mvarAddress3 = Value
		End Set
	End Property
	
	Public Property City() As String
		Get
			City = mvarCity
		End Get
		Set(ByVal Value As String)
			mvarCity = Value
		End Set
	End Property
	
	Public Property Pin() As String
		Get
			Pin = mvarPin
		End Get
		Set(ByVal Value As String)
			mvarPin = Value
		End Set
	End Property
	
	Public Property Message() As String
		Get
			Message = mvarMessage
		End Get
		Set(ByVal Value As String)
			mvarMessage = Value
		End Set
	End Property
	
	''' <summary>
	''' Copies row 0 into the properties, turning DBNull into 0 for Code and "" for the text fields,
	''' so the properties never hold DBNull. Throws if rsMain has no rows. Option Strict Off lets
	''' the Object returned by IIf convert implicitly.
	''' </summary>
	Private Sub FillProperties()
		Try
			
			With rsMain
				
				Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
				BankName = IIf(IsDBNull(.Rows(0).Item("BankName")), "", .Rows(0).Item("BankName"))
				BranchName = IIf(IsDBNull(.Rows(0).Item("BranchName")), "", .Rows(0).Item("BranchName"))
				Address1 = IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))
				Address2 = IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))
				Address3 = IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))
				City = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
				Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
			End With
			
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Reverse of FillProperties: empty strings go to the table as DBNull, so a blank City is
	''' stored as null and reads back as "". Code is not written, so the row keeps the key it
	''' already had.
	''' </summary>
	Private Sub FillRs()
		Try
			
			With rsMain
				
				.Rows(0).Item("BankName") = IIf(BankName = "", DBNull.Value, BankName)
				.Rows(0).Item("BranchName") = IIf(BranchName = "", DBNull.Value, BranchName)
				.Rows(0).Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
				.Rows(0).Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
				.Rows(0).Item("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
				.Rows(0).Item("City") = IIf(City = "", DBNull.Value, City)
				.Rows(0).Item("Pin") = IIf(Pin = "", DBNull.Value, Pin)
				
			End With
			
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Replaces rsMain with the table for this code. If at least one row comes back, fills the
	''' properties and returns True. Otherwise it leaves the properties as they were, sets Message
	''' to the common not-found text and returns False.
	''' </summary>
	Public Function GetRecord(ByRef BankCode As Integer) As Boolean
		Dim datBankMaster As CBSData.dBankMaster
		
		Try
			
			Message = ""
			
			datBankMaster = New CBSData.dBankMaster
			rsMain = datBankMaster.GetRecord(BankCode, "")
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecord = True
			Else
				Message = GetBusinessMessage(BusinessResource.CommonResource, "Msg0032")
				GetRecord = False
			End If
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' The order of steps matters. For Insert, rsMain is reloaded for code 0 and a blank row is
	''' appended; FillRs then writes row 0, which is that new row only when the lookup for code 0
	''' returned nothing. For Modify, RecordChanges must run before FillRs because it compares the
	''' untouched row 0 with the new property values; after FillRs the two would match and nothing
	''' would be logged.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		
		Dim datBankMaster As CBSData.dBankMaster
		Dim drowMain As DataRow
		
		Message = ""
		Try
			
			datBankMaster = New CBSData.dBankMaster
			
			' A fresh table has no rows, so a non-Insert save without an earlier GetRecord reaches
			' Rows(0) and throws.
			If rsMain Is Nothing Then
				rsMain = New DataTable
			End If
			
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				GetRecord(0)
				drowMain = rsMain.NewRow
				rsMain.Rows.Add(drowMain)
			End If
			
			If AddEdit = EnumClass.AcAddEditEnum.Modify Then
				RecordChanges()
			End If
			FillRs()
			InsertUpdateRecord = datBankMaster.InsertUpdateRecord(rsMain)
			' Reads row 0 back after the save, so nulls written by FillRs come back as "" and the
			' properties match what is left in the row.
			FillProperties()
			datBankMaster = Nothing
			
			If InsertUpdateRecord Then
			End If
			
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Passes straight through to the data layer and forwards the list option unchanged.
	''' </summary>
	Public Function GetList(ByRef intListOpt As Solroza.Banking.CBS.Enums.EnumClass.myListOptions) As DataTable
		
		Try
			
			Dim datBankMaster As New CBSData.dBankMaster
			GetList = datBankMaster.GetList(intListOpt)
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetList", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Same as GetList but calls the data layer's bills variant.
	''' </summary>
	Public Function GetListForBills(ByRef intListOpt As Solroza.Banking.CBS.Enums.EnumClass.myListOptions) As DataTable
		
		Try
			
			Dim datBankMaster As New CBSData.dBankMaster
			GetListForBills = datBankMaster.GetListForBills(intListOpt)
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetListForBills", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Only BankName is required. Trim treats Nothing and whitespace-only names as empty, so a name
	''' of "  " fails and sets Message.
	''' </summary>
	Public Function IsValid() As Boolean
		Try
			
			If Trim(mvarBankName) = "" Then
				Message = GetBusinessMessage(BusinessResource.CommonResource, "Msg0033")
				IsValid = False
				Exit Function
			End If
			IsValid = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValid", gModuleName)
		End Try
	End Function
	
	
	
	''' <summary>
	''' The disposed flag stops a second call from running the cleanup again. The table's rows are
	''' cleared, the table is disposed and rsMain is set to Nothing; the disposing argument does not
	''' change what runs.
	''' </summary>
	Private Sub Dispose(disposing As Boolean)
		If Not Me.disposed Then
			Me.disposed = True
			If rsMain IsNot Nothing Then
				If rsMain.Rows.Count <> 0 Then
					rsMain.Rows.Clear()
				End If
				rsMain.Dispose()
			End If
			rsMain = Nothing
        End If
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime that no finalizer needs to run for this object.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Draws the next ChangeHistoryBatchID running number through bRunningNumbers, so each call
    ''' uses up a new number.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
		
		Dim bRunNos As New bRunningNumbers
		
		Try
			GetCorrectionBatchID = bRunNos.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Compares the stored values in row 0 with the current properties field by field. For each
	''' difference it logs one change record holding the old and new values with labels, the record
	''' code, the working date and the batch number. Text is compared after trimming, so an old
	''' "Main St " against a new "Main St" logs nothing. DBNull in the row counts as "" or 0.
	''' </summary>
	Private Sub RecordChanges()
		
		Dim objAlttime As Object
		Dim intTermID As Short
		Dim intOprID As Short
		
		Dim intCode As Integer
		Dim strBankName As String
		Dim strBranchName As String
		Dim strAddress1 As String
		Dim strAddress2 As String
		Dim strAddress3 As String
		Dim strCity As String
		Dim strPin As String
		Dim objBatchCBS As bChangeHistory
		
		Try
			
			' Fixed terminal and operator values, used for the working-date lookup and for every
			' change record below.
			intTermID = 9999
			intOprID = 1
			
			' Fetched once, so every record in the batch carries the same working date.
			objAlttime = FetchWorkingDate(intTermID)
			' One batch number per save groups all the field changes from this call.
			iBatchID = GetCorrectionBatchID
			
			With rsMain
				intCode = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
				strBankName = IIf(IsDBNull(.Rows(0).Item("BankName")), "", .Rows(0).Item("BankName"))
				strBranchName = IIf(IsDBNull(.Rows(0).Item("BranchName")), "", .Rows(0).Item("BranchName"))
                strAddress1 = IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))
                strAddress2 = IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))
                strAddress3 = IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))
                strCity = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
				strPin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
			End With
			
			objBatchCBS = New bChangeHistory()
			
			' FillRs never writes Code, so this comparison only differs if the caller changed Code
			' after loading.
			If intCode <> Code Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "Code", CStr(intCode), "Old Code: " & CStr(intCode), CStr(Code), "New Code: " & CStr(Code), Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			' .Trim is called on the properties, so they must not be Nothing here; after GetRecord
			' they hold "" rather than Nothing.
			If strBankName.Trim <> BankName.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "BankName", strBankName, "Old BankName : " & strBankName, BankName, "New BankName : " & BankName, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strBranchName.Trim <> BranchName.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "BranchName", strBranchName, "Old BranchName : " & strBranchName, BranchName, "New BranchName : " & BranchName, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strAddress1.Trim <> Address1.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "Address1", strAddress1, "Old Address1 : " & strAddress1, Address1, "New Address1 : " & Address1, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strAddress2.Trim <> Address2.Trim Then
                bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "Address2", strAddress2, "Old Address2 : " & strAddress2, Address2, "New Address2 : " & Address2, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strAddress3.Trim <> Address3.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "Address3", strAddress3, "Old Address3 : " & strAddress3, Address3, "New Address3 : " & Address3, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strCity.Trim <> City.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "City", strCity, "Old City : " & strCity, City, "New City : " & City, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			If strPin.Trim <> Pin.Trim Then
				bDataChanged = True
				objBatchCBS.AddChanges(intTermID, iBatchID, "BankMaster", "Pin", strPin, "Old Pin : " & strPin, Pin, "New Pin : " & Pin, Code, 0, objAlttime, LastCorrectionOpr, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(intOprID)))
			End If
			
			
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
		End Try
	End Sub
End Class
