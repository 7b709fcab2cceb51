' Holds one customer's name record (a code, names in two forms, and a local residence address and
' city), loaded from and saved through the dCustomerNames data class. The private rsMain table is
' the shared state. GetRecord fills rsMain and copies its row 0 into the fields.
' InsertUpdateRecord logs differences between row 0 and the fields, copies the fields back into
' row 0 and hands the table to the data layer. IsValid checks the three names and collects
' messages in ErrorStr, and ReverseDetails uses history rows to put old column values back into
' stored records. Each method other than the property accessors rethrows any failure through
' LANVOVEXError.
Option Strict Off
Option Explicit On

Public Class bCustomerNames
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed to LANVOVEXError with the method name, so a rethrown error carries where it came
	''' from.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerNames"
	
	''' <summary>
	''' Customer key: GetRecord, RecordChanges and the history entries all identify the record by
	''' this value.
	''' </summary>
	Private mvarCode As Integer
	
	Private mvarFirstName As String
	Private mvarMiddleName As String
	Private mvarLastName As String
	
	Private mvarFirstNameLocal As String
	Private mvarMiddleNameLocal As String
	Private mvarLastNameLocal As String
	
	Private mvarResAdd1Local As String
	Private mvarResAdd2Local As String
	Private mvarResAdd3Local As String
	Private mvarResCityLocal As String

    ''' <summary>
    ''' Filled only by IsValid with one message per failed check, each followed by "|"; it is empty
    ''' after a call that passes.
    ''' </summary>
    Public ErrorStr As String
	
	''' <summary>
	''' Row 0 of this table mirrors the fields: it holds the stored values until FillRs overwrites
	''' them, which is what lets RecordChanges see the old values.
	''' </summary>
	Private rsMain As DataTable
	
	''' <summary>
	''' Zero turns off change history: RecordChanges then returns True without logging anything.
	''' </summary>
	Public iBatchID As Integer
	
	Public Property Code() As Integer
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Integer)
			mvarCode = Value
		End Set
	End Property
	
	Public Property FirstName() As String
		Get
			FirstName = mvarFirstName
		End Get
		Set(ByVal Value As String)
			mvarFirstName = Value
		End Set
	End Property
	
	Public Property MiddleName() As String
		Get
			MiddleName = mvarMiddleName
		End Get
		Set(ByVal Value As String)
			mvarMiddleName = Value
		End Set
	End Property
	
	Public Property LastName() As String
		Get
			LastName = mvarLastName
		End Get
		Set(ByVal Value As String)
			mvarLastName = Value
		End Set
	End Property
	
	Public Property FirstNameLocal() As String
		Get
			FirstNameLocal = mvarFirstNameLocal
		End Get
		Set(ByVal Value As String)
			mvarFirstNameLocal = Value
		End Set
	End Property
	
	Public Property MiddleNameLocal() As String
		Get
			MiddleNameLocal = mvarMiddleNameLocal
		End Get
		Set(ByVal Value As String)
			mvarMiddleNameLocal = Value
		End Set
	End Property
	
	Public Property LastNameLocal() As String
		Get
			LastNameLocal = mvarLastNameLocal
		End Get
		Set(ByVal Value As String)
			mvarLastNameLocal = Value
		End Set
	End Property
	
	Public Property ResAdd1Local() As String
		Get
			ResAdd1Local = mvarResAdd1Local
		End Get
		Set(ByVal Value As String)
			mvarResAdd1Local = Value
		End Set
	End Property
	
	Public Property ResAdd2Local() As String
		Get
			ResAdd2Local = mvarResAdd2Local
		End Get
		Set(ByVal Value As String)
			mvarResAdd2Local = Value
		End Set
	End Property
	
	Public Property ResAdd3Local() As String
		Get
			ResAdd3Local = mvarResAdd3Local
		End Get
		Set(ByVal Value As String)
			mvarResAdd3Local = Value
		End Set
	End Property
	
	Public Property ResCityLocal() As String
		Get
			ResCityLocal = mvarResCityLocal
		End Get
		Set(ByVal Value As String)
			mvarResCityLocal = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Copies row 0 of rsMain into the fields, turning DBNull into 0 for the code and "" for the
	''' strings. It needs at least one row; an empty table raises, and the error is rethrown.
	''' </summary>
	Private Sub FillProperties()
		Try
			With rsMain
				mvarCode = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
				
				mvarFirstName = IIf(IsDBNull(.Rows(0)("firstname")), "", .Rows(0)("firstname"))
				mvarMiddleName = IIf(IsDBNull(.Rows(0)("middlename")), "", .Rows(0)("middlename"))
				mvarLastName = IIf(IsDBNull(.Rows(0)("lastname")), "", .Rows(0)("lastname"))
				
				mvarFirstNameLocal = IIf(IsDBNull(.Rows(0)("firstnamelocal")), "", .Rows(0)("firstnamelocal"))
				mvarMiddleNameLocal = IIf(IsDBNull(.Rows(0)("middlenamelocal")), "", .Rows(0)("middlenamelocal"))
				mvarLastNameLocal = IIf(IsDBNull(.Rows(0)("lastnamelocal")), "", .Rows(0)("lastnamelocal"))
				
				mvarResAdd1Local = IIf(IsDBNull(.Rows(0)("resadd1local")), "", .Rows(0)("resadd1local"))
				mvarResAdd2Local = IIf(IsDBNull(.Rows(0)("resadd2local")), "", .Rows(0)("resadd2local"))
				mvarResAdd3Local = IIf(IsDBNull(.Rows(0)("resadd3local")), "", .Rows(0)("resadd3local"))
				mvarResCityLocal = IIf(IsDBNull(.Rows(0)("rescitylocal")), "", .Rows(0)("rescitylocal"))
				
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Reverse of FillProperties: writes every field into row 0 of rsMain, so rsMain must already
	''' hold a row with these columns.
	''' </summary>
	Private Sub FillRs()
		Try
			With rsMain
				.Rows(0)("code") = mvarCode
				
				.Rows(0)("firstname") = mvarFirstName
				.Rows(0)("middlename") = mvarMiddleName
				.Rows(0)("lastname") = mvarLastName
				
				.Rows(0)("firstnamelocal") = mvarFirstNameLocal
				.Rows(0)("middlenamelocal") = mvarMiddleNameLocal
				.Rows(0)("lastnamelocal") = mvarLastNameLocal
				
				.Rows(0)("resadd1local") = mvarResAdd1Local
				.Rows(0)("resadd2local") = mvarResAdd2Local
				.Rows(0)("resadd3local") = mvarResAdd3Local
				.Rows(0)("rescitylocal") = mvarResCityLocal
				
			End With
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Returns True and loads the fields only when the data layer returns at least one row. On
	''' False, rsMain still holds the empty result and the fields keep their earlier values.
	''' </summary>
	Public Function GetRecord(ByVal CustomerCode As Integer) As Boolean
		Dim objData As Solroza.Banking.CBS.CBSData.dCustomerNames
		
		Try
			objData = New Solroza.Banking.CBS.CBSData.dCustomerNames
			GetRecord = False
			
			' rsMain is replaced by whatever the data layer returns, so any earlier unsaved row is
			' dropped.
			rsMain = objData.GetRecord(CustomerCode, "")
			If rsMain.Rows.Count > 0 Then
				FillProperties()
				GetRecord = True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		Finally
			objData = Nothing
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
		' This is a standard function call.  Here we set up the object for saving.  basically
		' if a recordset doesn't exist we dim it, create it, and load it up with a blank line.
		' the fillrs function then passes all the properties in the class to the appropriate fields
		' in the recordset
		
		Dim objData As Solroza.Banking.CBS.CBSData.dCustomerNames
		
		Try
			objData = New Solroza.Banking.CBS.CBSData.dCustomerNames
			' With no loaded table, or in Delete mode, a table is built by GetRecord(0), which
			' replaces the New DataTable with the data layer's result, and a blank row is
			' appended.
			If rsMain Is Nothing OrElse UpdateMode = Enums.EnumClass.DataUpdateEnum.Delete Then
				rsMain = New DataTable
				GetRecord(0)
				rsMain.Rows.Add(rsMain.NewRow)
			End If
			
			' Must run before FillRs: it compares row 0 (still the stored values) with the fields,
			' and after FillRs the two would always match. Its result is not used here.
			RecordChanges(UpdateMode)
			
			FillRs()             'move data from properties to appropriate recordset columns
			InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
			objData = Nothing
			
			If InsertUpdateRecord Then
				' Re-reads row 0 into the fields, so any value the data layer has written back
				' into the row replaces the field values.
				FillProperties() 'if data was saved correctly, retrieve matching autoincrement field and place in mvarcode
			End If
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
			
		Finally
			objData = Nothing
		End Try
	End Function
	
	Public Function IsValid() As Boolean
		' This local shadows the public field, which is why the checks below write through
		' Me.ErrorStr.
		Dim ErrorStr As Object
		ErrorStr = ""
		Me.ErrorStr = ""
		
		Try
			
			IsValid = True
			
			' A name that was never set or loaded is Nothing, so Trim raises here and the error is
			' rethrown rather than counted as a failed check.
			If FirstName.Trim.Length = 0 Then
                ' Checks do not stop at the first failure. For example, with blank first and last
                ' names, ErrorStr becomes the CustMsg0037 text, "|", the CustMsg0039 text, "|",
                ' and IsValid is False.
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0037") & "|"
                IsValid = False
			End If
			
			If MiddleName.Trim.Length = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0038") & "|"
                IsValid = False
			End If
			
			If LastName.Trim.Length = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0039") & "|"
                IsValid = False
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValid", gModuleName)
		End Try
		
	End Function
	
	
	''' <summary>
	''' Returns True if at least one of the ten name and address fields differs from row 0, or if
	''' history is off. The code field itself is never compared.
	''' </summary>
	Private Function RecordChanges(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim CurrTime As Object
        Dim oHistory As New bChangeHistory
		Dim objCustomer As New bCustomer
		Dim objRunningNumbers As bRunningNumbers
		Dim TrnDefi As String
		
		Try
			
			RecordChanges = False
			If iBatchID = 0 Then RecordChanges = True : Exit Function
			
			' Loads the customer only to get its branch code and CorrectionOpr for the history
			' entries; the working date comes from that branch.
			objCustomer.GetRecord(Code)
			CurrTime = FetchWorkingDate(objCustomer.BranchCode)
			
			With rsMain
				
				
				TrnDefi = "CustomerNames"
				
				
				' Null stored values compare as "". For example, a stored DBNull last name with
				' LastName set to "abc" gives "" <> "abc", so one entry is written with old value
				' "" and new value "abc". Each of the ten blocks follows this pattern.
				If IIf(IsDBNull(.Rows(0)("FirstName")), "", .Rows(0)("FirstName")) <> FirstName Then
					' Records the field name, the old and new values with text labels, the
					' customer code, the batch, the branch working date and CorrectionOpr.
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "FirstName", IIf(IsDBNull(.Rows(0)("FirstName")), "", .Rows(0)("FirstName")), "Old Residence FirstName:" & IIf(IsDBNull(.Rows(0)("FirstName")), "", .Rows(0)("FirstName")), FirstName, "New Residence FirstName:" & FirstName, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("MiddleName")), "", .Rows(0)("MiddleName")) <> MiddleName Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "MiddleName", IIf(IsDBNull(.Rows(0)("MiddleName")), "", .Rows(0)("MiddleName")), "Old Residence MiddleName:" & IIf(IsDBNull(.Rows(0)("MiddleName")), "", .Rows(0)("MiddleName")), MiddleName, "New Residence MiddleName:" & MiddleName, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("LastName")), "", .Rows(0)("LastName")) <> LastName Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "LastName", IIf(IsDBNull(.Rows(0)("LastName")), "", .Rows(0)("LastName")), "Old Residence LastName:" & IIf(IsDBNull(.Rows(0)("LastName")), "", .Rows(0)("LastName")), LastName, "New Residence LastName:" & LastName, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("FirstNameLocal")), "", .Rows(0)("FirstNameLocal")) <> FirstNameLocal Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "FirstNameLocal", IIf(IsDBNull(.Rows(0)("FirstNameLocal")), "", .Rows(0)("FirstNameLocal")), "Old Residence FirstNameLocal:" & IIf(IsDBNull(.Rows(0)("FirstNameLocal")), "", .Rows(0)("FirstNameLocal")), FirstNameLocal, "New Residence FirstNameLocal:" & FirstNameLocal, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("MiddleNameLocal")), "", .Rows(0)("MiddleNameLocal")) <> MiddleNameLocal Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "MiddleNameLocal", IIf(IsDBNull(.Rows(0)("MiddleNameLocal")), "", .Rows(0)("MiddleNameLocal")), "Old Residence MiddleNameLocal:" & IIf(IsDBNull(.Rows(0)("MiddleNameLocal")), "", .Rows(0)("MiddleNameLocal")), MiddleNameLocal, "New Residence MiddleNameLocal:" & MiddleNameLocal, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("LastNameLocal")), "", .Rows(0)("LastNameLocal")) <> LastNameLocal Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "LastNameLocal", IIf(IsDBNull(.Rows(0)("LastNameLocal")), "", .Rows(0)("LastNameLocal")), "Old Residence LastNameLocal:" & IIf(IsDBNull(.Rows(0)("LastNameLocal")), "", .Rows(0)("LastNameLocal")), LastNameLocal, "New Residence LastNameLocal:" & LastNameLocal, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				
				If IIf(IsDBNull(.Rows(0)("ResAdd1Local")), "", .Rows(0)("ResAdd1Local")) <> ResAdd1Local Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "ResAdd1Local", IIf(IsDBNull(.Rows(0)("ResAdd1Local")), "", .Rows(0)("ResAdd1Local")), "Old Residence ResAdd1Local:" & IIf(IsDBNull(.Rows(0)("ResAdd1Local")), "", .Rows(0)("ResAdd1Local")), ResAdd1Local, "New Residence ResAdd1Local:" & ResAdd1Local, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("ResAdd2Local")), "", .Rows(0)("ResAdd2Local")) <> ResAdd2Local Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "ResAdd2Local", IIf(IsDBNull(.Rows(0)("ResAdd2Local")), "", .Rows(0)("ResAdd2Local")), "Old Residence ResAdd2Local:" & IIf(IsDBNull(.Rows(0)("ResAdd2Local")), "", .Rows(0)("ResAdd2Local")), ResAdd2Local, "New Residence ResAdd2Local:" & ResAdd2Local, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("ResAdd3Local")), "", .Rows(0)("ResAdd3Local")) <> ResAdd3Local Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "ResAdd3Local", IIf(IsDBNull(.Rows(0)("ResAdd3Local")), "", .Rows(0)("ResAdd3Local")), "Old Residence ResAdd3Local:" & IIf(IsDBNull(.Rows(0)("ResAdd3Local")), "", .Rows(0)("ResAdd3Local")), ResAdd3Local, "New Residence ResAdd3Local:" & ResAdd3Local, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
				If IIf(IsDBNull(.Rows(0)("ResCityLocal")), "", .Rows(0)("ResCityLocal")) <> ResCityLocal Then
					oHistory.AddChanges(objCustomer.BranchCode, iBatchID, TrnDefi, "ResCityLocal", IIf(IsDBNull(.Rows(0)("ResCityLocal")), "", .Rows(0)("ResCityLocal")), "Old Residence ResCityLocal:" & IIf(IsDBNull(.Rows(0)("ResCityLocal")), "", .Rows(0)("ResCityLocal")), ResCityLocal, "New Residence ResCityLocal:" & ResCityLocal, Code, 0, CurrTime, objCustomer.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
					RecordChanges = True
				End If
				
			End With
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
		Finally
			' objRunningNumbers is never assigned in this method; clearing it here has no effect.
			objRunningNumbers = Nothing
			oHistory = Nothing
		End Try
	End Function
	
	''' <summary>
	''' The only assignment to the result is True, so the function returns True unless an exception
	''' is raised. History rows whose FirstCode finds no record are skipped.
	''' </summary>
	Public Function ReverseDetails(ByRef rsHist As DataTable) As Boolean
		Dim objCustomerNames As Solroza.Banking.CBS.CBSData.dCustomerNames
		Dim rsData As DataRow
		Dim iCtr As Short
		
		Try
			
			objCustomerNames = New Solroza.Banking.CBS.CBSData.dCustomerNames
			ReverseDetails = True
			
			If rsHist.Rows.Count > 0 Then
				
				For Each rsData In rsHist.Rows
					If GetRecord(rsData("FirstCode")) Then
						' FieldCode is read as a column position in rsMain, not a name. For
						' example, FieldCode 2 puts OldValue into the third column of row 0.
						For iCtr = 0 To rsMain.Columns.Count - 1
							If rsData("FieldCode") = iCtr Then
								rsMain.Rows(0)(iCtr) = rsData("OldValue")
								' Saves straight through the data layer, bypassing RecordChanges
								' and FillRs, so a reversal writes no new history. The fields
								' still hold the values GetRecord loaded before the change.
								objCustomerNames.InsertUpdateRecord(rsMain)
								Exit For
							End If
						Next 'iCtr
					End If
				Next rsData
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "ReverseDetails", gModuleName)
		Finally
			objCustomerNames = Nothing
		End Try
		
	End Function
End Class
