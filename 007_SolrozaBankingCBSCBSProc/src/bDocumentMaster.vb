' Holds one document-master record as typed properties and moves it between those properties and a
' single-row DataTable supplied by dDocumentMaster. GetRecord and GetRecordCustBankDocu load
' rsMain and copy row 0 into the properties through FillProperties. InsertUpdateRecord copies the
' properties back into row 0 through FillRs, passes the table to dDocumentMaster to save, and then
' refreshes the properties from it. rsMain is the state shared across these calls, so a save in
' any mode other than duEnumUnlock expects an earlier load to have filled it. Each failure is
' rethrown through LANVOVEXError, tagged with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bDocumentMaster
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed to LANVOVEXError in every Catch block so that wrapped errors name this class.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDocumentMaster"
	
	''' <summary>
	''' Each backing field mirrors the rsMain column of the same name without the mvar prefix; Auto
	''' and Operator are exposed as Auto_Renamed and Operator_Renamed.
	''' </summary>
	Private mvarAuto As Integer
	Private mvarDescription As String
	Private mvarDate1 As String
	Private mvarDate2 As String
	Private mvarNumber1 As String
	Private mvarNumber2 As String
	Private mvarQuantity1 As String
	Private mvarQuantity2 As String
	Private mvarUnitofMeasure1 As String
	Private mvarUnitofMeasure2 As String
	Private mvarAmount1 As String
	Private mvarAmount2 As String
	Private mvarOperator As Integer
	Private mvarSupervisor As Integer
	Private mvarAuthorised As Short
	Private mvarStatus As Short
	Private mvarCustBankDocument As Short
	
	''' <summary>
	''' This table is shared between loading and saving, and FillProperties and FillRs read and
	''' write only Rows(0).
	''' </summary>
	Private rsMain As New DataTable
	
	''' <summary>
	''' The record key. FillRs never writes it back, so row 0 keeps the key it was loaded or saved
	''' with.
	''' </summary>
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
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
	
	
	Public Property Date1() As String
		Get
			Date1 = mvarDate1
		End Get
		Set(ByVal Value As String)
			mvarDate1 = Value
		End Set
	End Property
	
	
	Public Property Date2() As String
		Get
			Date2 = mvarDate2
		End Get
		Set(ByVal Value As String)
			mvarDate2 = Value
		End Set
	End Property
	
	
	Public Property Number1() As String
		Get
			Number1 = mvarNumber1
		End Get
		Set(ByVal Value As String)
			mvarNumber1 = Value
		End Set
	End Property
	
	
	Public Property Number2() As String
		Get
			Number2 = mvarNumber2
		End Get
		Set(ByVal Value As String)
			mvarNumber2 = Value
		End Set
	End Property
	
	
	Public Property Quantity1() As String
		Get
			Quantity1 = mvarQuantity1
		End Get
		Set(ByVal Value As String)
			mvarQuantity1 = Value
		End Set
	End Property
	
	
	Public Property Quantity2() As String
		Get
			Quantity2 = mvarQuantity2
		End Get
		Set(ByVal Value As String)
			mvarQuantity2 = Value
		End Set
	End Property
	
	
	Public Property UnitofMeasure1() As String
		Get
			UnitofMeasure1 = mvarUnitofMeasure1
		End Get
		Set(ByVal Value As String)
			mvarUnitofMeasure1 = Value
		End Set
	End Property
	
	
	Public Property UnitofMeasure2() As String
		Get
			UnitofMeasure2 = mvarUnitofMeasure2
		End Get
		Set(ByVal Value As String)
			mvarUnitofMeasure2 = Value
		End Set
	End Property
	
	
	Public Property Amount1() As String
		Get
			Amount1 = mvarAmount1
		End Get
		Set(ByVal Value As String)
			mvarAmount1 = Value
		End Set
	End Property
	
	
	Public Property Amount2() As String
		Get
			Amount2 = mvarAmount2
		End Get
		Set(ByVal Value As String)
			mvarAmount2 = Value
		End Set
	End Property
	
	
	Public Property Operator_Renamed() As Integer
		Get
			Operator_Renamed = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
		End Set
	End Property
	
	
	Public Property Supervisor() As Integer
		Get
			Supervisor = mvarSupervisor
		End Get
		Set(ByVal Value As Integer)
			mvarSupervisor = Value
		End Set
	End Property
	
	
	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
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
	
	
	Public Property CustBankDocument() As Short
		Get
			CustBankDocument = mvarCustBankDocument
		End Get
		Set(ByVal Value As Short)
			mvarCustBankDocument = Value
		End Set
	End Property
	
	
	Private Sub FillProperties()
		Try
			
			With rsMain
				' A DBNull column becomes 0 for Integer and Short properties and "" for String
				' properties; other values are converted implicitly because Option Strict is Off.
				' For example, a NULL Supervisor column gives Supervisor = 0.
				Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
				Description = IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
				Date1 = IIf(IsDBNull(.Rows(0)("Date1")), "", .Rows(0)("Date1"))
				Date2 = IIf(IsDBNull(.Rows(0)("Date2")), "", .Rows(0)("Date2"))
				Number1 = IIf(IsDBNull(.Rows(0)("Number1")), "", .Rows(0)("Number1"))
				Number2 = IIf(IsDBNull(.Rows(0)("Number2")), "", .Rows(0)("Number2"))
				Quantity1 = IIf(IsDBNull(.Rows(0)("Quantity1")), "", .Rows(0)("Quantity1"))
				Quantity2 = IIf(IsDBNull(.Rows(0)("Quantity2")), "", .Rows(0)("Quantity2"))
				UnitofMeasure1 = IIf(IsDBNull(.Rows(0)("UnitofMeasure1")), "", .Rows(0)("UnitofMeasure1"))
				UnitofMeasure2 = IIf(IsDBNull(.Rows(0)("UnitofMeasure2")), "", .Rows(0)("UnitofMeasure2"))
				Amount1 = IIf(IsDBNull(.Rows(0)("Amount1")), "", .Rows(0)("Amount1"))
				Amount2 = IIf(IsDBNull(.Rows(0)("Amount2")), "", .Rows(0)("Amount2"))
				Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
				Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
				Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
				Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
				CustBankDocument = IIf(IsDBNull(.Rows(0)("CustBankDocument")), 0, .Rows(0)("CustBankDocument"))
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub
	
	
	Private Sub FillRs()
		Try
			
			With rsMain
				' This reverses FillProperties: "" is written as DBNull, so a NULL column loaded
				' as "" is saved back as NULL.
				.Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
				.Rows(0)("Date1") = IIf(Date1 = "", DBNull.Value, Date1)
				.Rows(0)("Date2") = IIf(Date2 = "", DBNull.Value, Date2)
				.Rows(0)("Number1") = IIf(Number1 = "", DBNull.Value, Number1)
				.Rows(0)("Number2") = IIf(Number2 = "", DBNull.Value, Number2)
				.Rows(0)("Quantity1") = IIf(Quantity1 = "", DBNull.Value, Quantity1)
				.Rows(0)("Quantity2") = IIf(Quantity2 = "", DBNull.Value, Quantity2)
				.Rows(0)("UnitofMeasure1") = IIf(UnitofMeasure1 = "", DBNull.Value, UnitofMeasure1)
				.Rows(0)("UnitofMeasure2") = IIf(UnitofMeasure2 = "", DBNull.Value, UnitofMeasure2)
				.Rows(0)("Amount1") = IIf(Amount1 = "", DBNull.Value, Amount1)
				.Rows(0)("Amount2") = IIf(Amount2 = "", DBNull.Value, Amount2)
				' A zero Operator or Supervisor is stored as NULL, matching how FillProperties
				' maps NULL to 0.
				.Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
				.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
				' These three are written as they are, so a zero is saved as 0 rather than NULL,
				' unlike Operator and Supervisor.
				.Rows(0)("Authorised") = Authorised
				.Rows(0)("Status") = Status
				.Rows(0)("CustBankDocument") = CustBankDocument
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub
	
	''' <summary>
	''' Replaces rsMain with the data layer's result for AutoNo. The function returns True, and the
	''' properties are refreshed from row 0, only when at least one row comes back. Otherwise it
	''' returns the default False and the properties keep their previous values.
	''' </summary>
	Public Function GetRecord(ByVal AutoNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
		Dim rsData As New dDocumentMaster
		Dim strCriteria As String = ""
		
		Try
			rsData = New dDocumentMaster
			rsMain = rsData.GetRecord(AutoNo, strCriteria, Nothing)
			' Even when no row is found, rsMain now holds the empty result, so a later FillRs has
			' no row 0 to write into.
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecord = True
				Exit Function
			End If
			rsData = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", g_modName)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Dim rsData As New dDocumentMaster
		
		Try
			rsData = New dDocumentMaster
			
			' A new record (duEnumUnlock) reloads rsMain through GetRecord(0), so the table
			' carries the data layer's columns before a row is added.
			If (rsMain Is Nothing) Or (UpdateMode = DataUpdateEnum.duEnumUnlock) Then
				rsMain = New DataTable
				GetRecord(0)
			End If
			
			' FillRs writes to Rows(0), so this appended blank row is the one filled only when
			' GetRecord(0) returned no rows.
			If UpdateMode = DataUpdateEnum.duEnumUnlock Then rsMain.Rows.Add()
			
			FillRs()
			
			' The function's result is the data layer's own success flag for saving rsMain.
			InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
			
			' Reading row 0 back after the save makes the properties reflect whatever the save
			' left in the table.
			FillProperties()
			
			rsData = Nothing
			
			If InsertUpdateRecord Then
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Returns the data layer's list table as it comes, without touching rsMain or the properties.
	''' </summary>
	Public Function GetDocumentList() As DataTable
		Dim rsData As New dDocumentMaster
		Dim rsTemp As New DataTable
		
		Try
			rsData = New dDocumentMaster
			rsTemp = rsData.GetDocumentList()
			rsData = Nothing
			
			GetDocumentList = rsTemp
			
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetDocumentList", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Looks up only the description through a fresh dDocumentMaster, leaving rsMain and the
	''' properties unchanged.
	''' </summary>
	Public Function GetDescription(ByVal AutoNo As Long) As String
		GetDescription = ""

		Try
			GetDescription = (New dDocumentMaster).GetDescription(AutoNo)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetDescription", g_modName)
		End Try
	End Function
	
	
	
	''' <summary>
	''' Works like GetRecord, except the lookup also takes pCustBankDoc. The function returns True,
	''' with the properties filled from row 0, only when a row comes back; rsMain is replaced either
	''' way.
	''' </summary>
	Public Function GetRecordCustBankDocu(ByVal AutoNo As Integer, ByVal pCustBankDoc As Integer) As Boolean
		Dim rsData As New dDocumentMaster

		Try
			rsData = New dDocumentMaster

			rsMain = rsData.GetRecordCustBankDocu(AutoNo, pCustBankDoc)

			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecordCustBankDocu = True
				Exit Function
			End If

			rsData = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordCustBankDocu", g_modName)
		End Try
	End Function

End Class
