' Holds one share price history row as properties and moves it to and from a DataTable supplied by
' dShareRateHistory. The load methods set rsMain and copy its first row into the properties;
' InsertUpdateRecord copies the properties back into that row, or into a new row, and passes the
' table to the data layer. MakeRateEntries parses a delimited price list, inserts or updates one
' history row per entry, and then refreshes the share script master's last price and date. Every
' failure is rethrown through LANVOVEXError with the method and module name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bShareRateHistory : Inherits BusinessCommon

	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bShareRateHistory"
	'Properties
	Private mvarAuto As Integer
	Public Property Auto() As Integer 
		Get
			Auto = mvarAuto
		End Get
		Set(value As Integer)
			mvarAuto = value
		End Set
	End Property

	Private mvarScriptCode As String
	Public Property ScriptCode() As String 
		Get
			ScriptCode = mvarScriptCode
		End Get
		Set(value As String)
			mvarScriptCode = value
		End Set
	End Property

	Private mvarEffectiveDate As Object
	Public Property EffectiveDate() As Object 
		Get
			EffectiveDate = mvarEffectiveDate
		End Get
		Set(value As Object)
			mvarEffectiveDate = value
		End Set
	End Property

	Private mvarPrice As Decimal
	Public Property Price() As Decimal 
		Get
			Price = mvarPrice
		End Get
		Set(value As Decimal)
			mvarPrice = value
		End Set
	End Property

	Private mvarOperator As Integer
	Public Property Operator_Renamed() As Integer 
		Get
			Operator_Renamed = mvarOperator
		End Get
		Set(value As Integer)
			mvarOperator = value
		End Set
	End Property

	Private mvarSupervisor As Integer
	Public Property Supervisor() As Integer 
		Get
			Supervisor = mvarSupervisor
		End Get
		Set(value As Integer)
			mvarSupervisor = value
		End Set
	End Property

	Private mvarAuthorised As Short
	Public Property Authorised() As Short 
		Get
			Authorised = mvarAuthorised
		End Get
		Set(value As Short)
			mvarAuthorised = value
		End Set
	End Property

	Private mvarStatus As Short
	Public Property Status() As Short 
		Get
			Status = mvarStatus
		End Get
		Set(value As Short)
			mvarStatus = value
		End Set
	End Property


	Public ErrorStr As String
	''' <summary>
	''' rsMain is the table from the last load and is reused by the next save, so an update writes
	''' into the row that was loaded.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow

	''' <summary>
	''' DBNull columns become 0 or an empty string, but EffectiveDate keeps DBNull. Callers must
	''' make sure rsMain has at least one row first.
	''' </summary>
	Private Sub FillProperties()

		Try
			dr = rsMain.Rows(0)
			With dr
                Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
                ScriptCode = IIf(IsDBNull(dr("ScriptCode")), "", dr("ScriptCode"))
                EffectiveDate = IIf(IsDBNull(dr("EffectiveDate")), System.DBNull.Value, dr("EffectiveDate"))
                Price = IIf(IsDBNull(dr("Price")), 0, dr("Price"))
                Operator_Renamed = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
                Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))
                Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))
                Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))

			End With

		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub

	''' <summary>
	''' This reverses FillProperties: an empty ScriptCode and a zero Price, Operator or Supervisor
	''' are stored as DBNull, so a price of 0 is saved as null. Auto is never written back.
	''' </summary>
	Private Sub FillRs()

		Try
			dr = rsMain.Rows(0)
			With dr
				.Item("ScriptCode") = IIf(ScriptCode = "", System.DBNull.Value, ScriptCode)
				.Item("EffectiveDate") = EffectiveDate
                .Item("Price") = IIf(Price = 0, System.DBNull.Value, Price)
                .Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
				.Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
				.Item("Authorised") = Authorised
				.Item("Status") = Status

			End With

		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub

	Public Function GetRecordByScriptCode_Date(ByVal strScriptCode As String, ByVal vrEffDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
		Try
			Dim objShareRateHistory As New dShareRateHistory
			rsMain = objShareRateHistory.GetRecordByScriptCode_Date(strScriptCode, vrEffDate)
			' A nonzero row count counts as True. With no rows the function returns the default
			' False and leaves the properties unchanged.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecordByScriptCode_Date = True
			End If
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByScriptCode_Date", gModuleName)
		End Try
	End Function

	Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
		Try
			Dim objShareRateHistory As New dShareRateHistory
			rsMain = objShareRateHistory.GetRecord(lgAuto)
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecord = True
			End If
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Calls the data layer once and returns its result. The update path needs an earlier
	''' successful load, because it reads row 0 of the retained rsMain.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Try
	        Dim lgCheck As Boolean
			Dim objShareRateHistory As New dShareRateHistory
			If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
				' GetRecord(0) fills rsMain from the data layer so that NewRow builds a row with
				' that table's columns. The new row is then appended.
				lgCheck = GetRecord(0)
				dr = rsMain.NewRow()
				rsMain.Rows.Add(dr)
			Else
				dr = rsMain.Rows(0)
			End If
			FillRs()
			lgCheck = objShareRateHistory.InsertUpdateRecord(rsMain)
			objShareRateHistory = Nothing
			InsertUpdateRecord = lgCheck
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
	
    ''' <summary>
    ''' This only passes the query through to the data layer and does not touch rsMain or the
    ''' properties.
    ''' </summary>
    Public Function GetRateListForEntry(ByVal vrEffDate As Object, ByVal intStockExch As Short) As DataTable
		Try
			Dim rsList As DataTable
			rsList = New dShareRateHistory().GetRateListForEntry(vrEffDate, intStockExch)
			GetRateListForEntry = rsList
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRateListForEntry", gModuleName)
		End Try
	End Function
	''' <summary>
	''' Each entry in strAuto_PriceList has the form "Auto^ScriptCode^Price", and entries are
	''' separated by "|". The function returns True unless an exception is thrown, because the save
	''' results are ignored.
	''' </summary>
	Public Function MakeRateEntries(ByVal vrEffDate As Object, ByVal lgOpr As Integer, ByVal strAuto_PriceList As String) As Boolean
		Try
			Dim i As Integer
	        Dim objScriptMaster As bShareScriptMaster
			Dim arrRates As Object
			Dim arrData As Object
			Dim objRateHistory As bShareRateHistory
			Dim strScriptCode As String
			MakeRateEntries = True
			objScriptMaster = New bShareScriptMaster
			objRateHistory = New bShareRateHistory
			If strAuto_PriceList <> "" Then
				arrRates = Split(strAuto_PriceList, "|")
				' The loop stops at UBound - 1, so anything after the last "|" is skipped. For
				' "12^ABC^105.5|0^XYZ^40|" it updates row 12 to 105.5 and inserts XYZ at 40.
				For i = 0 To UBound(arrRates) - 1
					arrData = Split(arrRates(i), "^")
					strScriptCode = arrData(1)
					If Val(arrData(0)) > 0 Then
						' An update changes only the date and price. If row Auto is not found, the
						' entry writes no history row.
						If objRateHistory.GetRecord(Val(arrData(0))) Then
							objRateHistory.EffectiveDate = vrEffDate
							objRateHistory.Price = Val(arrData(2))
							objRateHistory.InsertUpdateRecord(UpdateMode:=DataUpdateEnum.Update)
						End If
					Else
						If Val(arrData(0)) = 0 Then
							' A fresh instance has rsMain set to Nothing, so the insert builds a
							' new row instead of reusing a table loaded by an earlier entry.
							objRateHistory = New bShareRateHistory
							objRateHistory.EffectiveDate = vrEffDate
							objRateHistory.ScriptCode = strScriptCode
							objRateHistory.Operator_Renamed = lgOpr
							objRateHistory.Price = Val(arrData(2))
							objRateHistory.InsertUpdateRecord(UpdateMode:=DataUpdateEnum.Insert)
						End If
					End If
					' The master is refreshed for every entry whose script code it finds,
					' including entries with a negative Auto that wrote no history row.
					If objScriptMaster.GetRecordByScriptCode(strScriptCode) Then
						objScriptMaster.LastPrice = Val(arrData(2))
						objScriptMaster.LastPriceDate = vrEffDate
						objScriptMaster.InsertUpdateRecord(UpdateMode:=DataUpdateEnum.Update)
					End If
				Next
			End If
			objScriptMaster = Nothing
			objRateHistory = Nothing
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MakeRateEntries", gModuleName)
		End Try
	End Function

End Class
