''' <summary>
''' Holds one tax payment record as properties and moves it to and from a data-layer object that
''' exchanges a DataTable. GetRecord fetches rows by customer, tax code and optional financial year,
''' keeps the table in rsMain and copies its first row into the properties. InsertUpdateRecord
''' copies the properties back into that row and passes the table to the data layer. A save after a
''' successful load therefore writes over the loaded row, while insert mode first reloads the table
''' and appends a new row. In both directions, zero numbers and empty strings stand for database
''' null.
''' </summary>
Public Class bIBTaxPayment
	Inherits BusinessCommon
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bIBTaxPayment"

	Private mvarTaxCode As Integer
	Private mvarcustid As Integer
	Private mvarDrAcNo As Double
	Private mvarAssementYr As String
	Private mvarTaxPeriodFrom As String
	Private mvarTaxPeriodTo As String
	Private mvarTaxAmount As Decimal
	Private mvarPanNo As String
	Private mvarRemarks As String
	Private mvarTdBatchNumber As Integer
	Private mvarScrollId As Integer

	''' <summary>
	''' Typed as Object so it can hold Nothing when the column is null; FillRs writes null for
	''' anything IsDate rejects.
	''' </summary>
	Private mvarTrnDate As Object
	Private mvarDailyAuto As Integer

	''' <summary>
	''' Shared between the load and save paths, and always replaced by the table the data layer
	''' returns.
	''' </summary>
	Private rsMain As DataTable

	Public Property TaxCode() As Integer
		Get
			TaxCode = mvarTaxCode
		End Get
		Set(ByVal value As Integer)
			mvarTaxCode = value
		End Set
	End Property
	Public Property custid() As Integer
		Get
			custid = mvarcustid
		End Get
		Set(ByVal value As Integer)
			mvarcustid = value
		End Set
	End Property
	Public Property DrAcNo() As Double
		Get
			DrAcNo = mvarDrAcNo
		End Get
		Set(ByVal value As Double)
			mvarDrAcNo = value
		End Set
	End Property
	Public Property AssementYr() As String
		Get
			AssementYr = mvarAssementYr
		End Get
		Set(ByVal value As String)
			mvarAssementYr = value
		End Set
	End Property
	Public Property TaxPeriodFrom() As String
		Get
			TaxPeriodFrom = mvarTaxPeriodFrom
		End Get
		Set(ByVal value As String)
			mvarTaxPeriodFrom = value
		End Set
	End Property
	Public Property TaxPeriodTo() As String
		Get
			TaxPeriodTo = mvarTaxPeriodTo
		End Get
		Set(ByVal value As String)
			mvarTaxPeriodTo = value
		End Set
	End Property
	Public Property TaxAmount() As Decimal
		Get
			TaxAmount = mvarTaxAmount
		End Get
		Set(ByVal value As Decimal)
			mvarTaxAmount = value
		End Set
	End Property
	Public Property PanNo() As String
		Get
			PanNo = mvarPanNo
		End Get
		Set(ByVal value As String)
			mvarPanNo = value
		End Set
	End Property
	Public Property Remarks() As String
		Get
			Remarks = mvarRemarks
		End Get
		Set(ByVal value As String)
			mvarRemarks = value
		End Set
	End Property
	Public Property TdBatchNumber() As Integer
		Get
			TdBatchNumber = mvarTdBatchNumber
		End Get
		Set(ByVal value As Integer)
			mvarTdBatchNumber = value
		End Set
	End Property
	Public Property TrnDate() As Object
		Get
			TrnDate = mvarTrnDate
		End Get
		Set(ByVal value As Object)
			mvarTrnDate = value
		End Set
	End Property
	Public Property DailyAuto() As Integer
		Get
			DailyAuto = mvarDailyAuto
		End Get
		Set(ByVal value As Integer)
			mvarDailyAuto = value
		End Set
	End Property

	Public Property ScrollId() As Integer
		Get
			ScrollId = mvarScrollId
		End Get
		Set(ByVal value As Integer)
			mvarScrollId = value
		End Set
	End Property

	''' <summary>
	''' Reads only row 0, so the caller must make sure the table has at least one row. Null columns
	''' become 0 or an empty string, and TrnDate becomes Nothing. IIf evaluates both branches, so
	''' each column is read twice.
	''' </summary>
	Private Sub FillProperties()
		With rsMain
			TaxCode = IIf(IsDBNull(.Rows(0)("TaxCode")), 0, .Rows(0)("TaxCode"))
			custid = IIf(IsDBNull(.Rows(0)("custid")), 0, .Rows(0)("custid"))
			DrAcNo = IIf(IsDBNull(.Rows(0)("DrAcNo")), 0, .Rows(0)("DrAcNo"))
			AssementYr = IIf(IsDBNull(.Rows(0)("AssementYr")), "", .Rows(0)("AssementYr"))
			TaxPeriodFrom = IIf(IsDBNull(.Rows(0)("TaxPeriodFrom")), "", .Rows(0)("TaxPeriodFrom"))
			TaxPeriodTo = IIf(IsDBNull(.Rows(0)("TaxPeriodTo")), "", .Rows(0)("TaxPeriodTo"))
			TaxAmount = IIf(IsDBNull(.Rows(0)("TaxAmount")), 0, .Rows(0)("TaxAmount"))
			PanNo = IIf(IsDBNull(.Rows(0)("PanNo")), "", .Rows(0)("PanNo"))
			Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
			TdBatchNumber = IIf(IsDBNull(.Rows(0)("TdBatchNumber")), 0, .Rows(0)("TdBatchNumber"))
			ScrollId = IIf(IsDBNull(.Rows(0)("ScrollId")), 0, .Rows(0)("ScrollId"))
            TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), Nothing, .Rows(0)("TrnDate"))
			DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")), 0, .Rows(0)("DailyAuto"))
		End With
	End Sub
	''' <summary>
	''' Writes only row 0 and turns the defaults back into DBNull. For example, a TaxAmount of 0D is
	''' stored as null, while 1500.50 is stored as is, so a genuine zero cannot be saved.
	''' </summary>
	Private Sub FillRs()
		With rsMain
			.Rows(0)("TaxCode") = IIf(TaxCode = 0, DBNull.Value, TaxCode)
			.Rows(0)("custid") = IIf(custid = 0, DBNull.Value, custid)
			.Rows(0)("DrAcNo") = IIf(DrAcNo = 0, DBNull.Value, DrAcNo)
			.Rows(0)("AssementYr") = IIf(AssementYr = "", DBNull.Value, AssementYr)
			.Rows(0)("TaxPeriodFrom") = IIf(TaxPeriodFrom = "", DBNull.Value, TaxPeriodFrom)
			.Rows(0)("TaxPeriodTo") = IIf(TaxPeriodTo = "", DBNull.Value, TaxPeriodTo)
			.Rows(0)("TaxAmount") = IIf(TaxAmount = 0D, DBNull.Value, TaxAmount)
			.Rows(0)("PanNo") = IIf(PanNo = "", DBNull.Value, PanNo)
			.Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
			.Rows(0)("TdBatchNumber") = IIf(TdBatchNumber = 0, DBNull.Value, TdBatchNumber)
			.Rows(0)("ScrollId") = IIf(ScrollId = 0, DBNull.Value, ScrollId)
			' Both Nothing and a string that does not parse as a date are stored as null.
			.Rows(0)("TrnDate") = IIf(Not IsDate(TrnDate), DBNull.Value, TrnDate)
			.Rows(0)("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
		End With
	End Sub
	''' <summary>
	''' Returns True only when the lookup yields at least one row. Otherwise the function returns
	''' False and leaves the properties unchanged, although rsMain still takes whatever table came
	''' back.
	''' </summary>
	Public Function GetRecord(ByVal custId As Integer, ByVal taxCode As Integer, Optional ByVal finYear As String = "") As Boolean
		Try
			With New CBSData.dIBTaxPayment
				rsMain = .GetRecord(custId, taxCode, finYear, Nothing)

				If Not rsMain Is Nothing AndAlso rsMain.Rows.Count <> 0 Then
					FillProperties()
					GetRecord = True
				End If
			End With

		Catch ex As Exception
			' Wraps the error with the method and module names and rethrows it, so the caller
			' never gets a False return from a failed fetch.
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Returns the data layer's success flag. An exception raised along the way is rethrown rather
	''' than reported as False.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
		Try
			With New CBSData.dIBTaxPayment
				Dim bSuccess As Boolean

				' The table is rebuilt when none has been loaded yet or when inserting, so an
				' insert never writes over a previously loaded row.
				If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
					rsMain = New DataTable
					' The zero-key fetch is used to give rsMain the columns that the new row and
					' FillRs need.
					GetRecord(0, 0, "")
				End If

				' The new row takes the table's schema. FillRs then fills row 0, which is this new
				' row when the fetch came back empty.
				If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)

				FillRs()
				bSuccess = .InsertUpdateRecord(rsMain)

				InsertUpdateRecord = bSuccess
			End With

		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
End Class
