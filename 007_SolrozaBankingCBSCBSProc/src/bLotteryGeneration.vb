' Business object for lottery ticket records. It holds one record's fields as properties and moves
' them between those properties and the DataTable rsMain, which it exchanges with
' dLotteryGeneration. GetRecord loads rsMain and then calls FillProperties. InsertUpdateRecord
' calls FillRs, sends rsMain to the data layer and, on success, calls FillProperties again.
' GenerateLotteries reads balance rows from dBalances and calls InsertUpdateRecord once per unit.
' It raises FlashTicketMessage for each ticket inserted.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Web.HttpContext
Imports Solroza.Banking.CBS.UI.Common
Imports Solroza.Banking.CBS.ReportEngine

Public Class bLotteryGeneration : Inherits BusinessCommon
''' <summary>
''' Passed to LANVOVEXError in every Catch so a wrapped exception names this class as its source.
''' </summary>
Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLotteryGeneration"

''''''Private variables holding property settings

Private mvarAuto As Long 
Private mvarAcno As Double
Private mvarFromDate As Date
Private mvarToDate As Date
Private mvarGenerateDate As Date
Private mvarMinBalance As Decimal 
Private mvarTotalUnits As Long 
''' <summary>
''' GenerateLotteries never assigns this. It gets a value only when FillProperties reads the
''' TicketNumber column back from rsMain.
''' </summary>
Private mvarTicketNumber As Long 
Private mvarAmountPerUnit As Decimal 
Private mvarCurrencyForAmtPerUnit As String
Private mvarConvRateForUnitCCy As Decimal 
''' <summary>
''' Typed String, unlike ConvRateForUnitCCy. A numeric default assigned to it becomes text, so a
''' zero arrives as "0" rather than "".
''' </summary>
Private mvarConvRateForAcnoCCy As String
Private mvarBatchID As Long 
Private mvarIsPrinted As Integer
Private mvarPrintDate As Date
Private mvarStatus As Integer
Private mvarOperator As Long 
Private mvarSupervisor As Long 
''' <summary>
''' Raised by GenerateLotteries once for each ticket whose insert returns True.
''' </summary>
Public Event FlashTicketMessage(ByVal strEventMsg As String)
Public Event FlashAcnoMsg(ByVal strEventMsg As String)

''''''Module level collection object used in get and update

Dim rsMain As DataTable

''' <summary>
''' When True, GenerateLotteries stops at the next change of account number between tickets.
''' </summary>
Private mvarPageRefresh As Boolean
Public Property PageRefresh() As Boolean
	Get
		PageRefresh = mvarPageRefresh
	End Get
	Set(ByVal vData As Boolean)
		mvarPageRefresh = vData
	End Set
End Property
Public Property Auto_Renamed() As Integer
	Get
		Auto_Renamed = mvarAuto
	End Get
	Set(ByVal vData As Integer)
		mvarAuto = vData
	End Set
End Property

Public Property Acno() As Double
	Get
		Acno = mvarAcno
	End Get
	Set(ByVal vData As Double)
		mvarAcno = vData
	End Set
End Property

Public Property FromDate() As Date
	Get
		FromDate = mvarFromDate
	End Get
	Set(ByVal vData As Date)
		mvarFromDate = vData
	End Set
End Property

Public Property ToDate() As Date
	Get
		ToDate = mvarToDate
	End Get
	Set(ByVal vData As Date)
		mvarToDate = vData
	End Set
End Property

Public Property GenerateDate() As Date
	Get
		GenerateDate = mvarGenerateDate
	End Get
	Set(ByVal vData As Date)
		mvarGenerateDate = vData
	End Set
End Property

Public Property MinBalance() As Decimal 
	Get
		MinBalance = mvarMinBalance
	End Get
	Set(ByVal vData As Decimal )
		mvarMinBalance = vData
	End Set
End Property

Public Property TotalUnits() As Integer
	Get
		TotalUnits = mvarTotalUnits
	End Get
	Set(ByVal vData As Integer)
		mvarTotalUnits = vData
	End Set
End Property

Public Property TicketNumber() As Integer
	Get
		TicketNumber = mvarTicketNumber
	End Get
	Set(ByVal vData As Integer)
		mvarTicketNumber = vData
	End Set
End Property

Public Property AmountPerUnit() As Decimal 
	Get
		AmountPerUnit = mvarAmountPerUnit
	End Get
	Set(ByVal vData As Decimal )
		mvarAmountPerUnit = vData
	End Set
End Property

Public Property CurrencyForAmtPerUnit() As String
	Get
		CurrencyForAmtPerUnit = mvarCurrencyForAmtPerUnit
	End Get
	Set(ByVal vData  As String)
		mvarCurrencyForAmtPerUnit = vData
	End Set
End Property

Public Property ConvRateForUnitCCy() As Decimal 
	Get
		ConvRateForUnitCCy = mvarConvRateForUnitCCy
	End Get
	Set(ByVal vData As Decimal )
		mvarConvRateForUnitCCy = vData
	End Set
End Property

Public Property ConvRateForAcnoCCy() As String
	Get
		ConvRateForAcnoCCy = mvarConvRateForAcnoCCy
	End Get
	Set(ByVal vData  As String)
		mvarConvRateForAcnoCCy = vData
	End Set
End Property

Public Property BatchID() As Integer
	Get
		BatchID = mvarBatchID
	End Get
	Set(ByVal vData As Integer)
		mvarBatchID = vData
	End Set
End Property

Public Property IsPrinted() As Short
	Get
		IsPrinted = mvarIsPrinted
	End Get
	Set(ByVal vData As Short)
		mvarIsPrinted = vData
	End Set
End Property

Public Property PrintDate() As Date
	Get
		PrintDate = mvarPrintDate
	End Get
	Set(ByVal vData As Date)
		mvarPrintDate = vData
	End Set
End Property

Public Property Status() As Short
	Get
		Status = mvarStatus
	End Get
	Set(ByVal vData As Short)
		mvarStatus = vData
	End Set
End Property


Public Property Operator_Renamed() As Integer
	Get
		Operator_Renamed = mvarOperator
	End Get
	Set(ByVal vData As Integer)
		mvarOperator = vData
	End Set
End Property


Public Property Supervisor() As Integer
	Get
		Supervisor = mvarSupervisor
	End Get
	Set(ByVal vData As Integer)
		mvarSupervisor = vData
	End Set
End Property


''' <summary>
''' Copies row 0 of rsMain into the properties. DBNull becomes 0 or "", and dates go through
''' GetDateFromDB. rsMain must hold at least one row, which GetRecord checks before calling this.
''' </summary>
Private Sub FillProperties()
	With rsMain
		Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
		Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
		FromDate = GetDateFromDB(.Rows(0)("FromDate"))
		ToDate = GetDateFromDB(.Rows(0)("ToDate"))
		GenerateDate = GetDateFromDB(.Rows(0)("GenerateDate"))
		MinBalance = IIf(IsDBNull(.Rows(0)("MinBalance")), 0, .Rows(0)("MinBalance"))
		TotalUnits = IIf(IsDBNull(.Rows(0)("TotalUnits")), 0, .Rows(0)("TotalUnits"))
		TicketNumber = IIf(IsDBNull(.Rows(0)("TicketNumber")), 0, .Rows(0)("TicketNumber"))
		AmountPerUnit = IIf(IsDBNull(.Rows(0)("AmountPerUnit")), 0, .Rows(0)("AmountPerUnit"))
		CurrencyForAmtPerUnit = IIf(IsDBNull(.Rows(0)("CurrencyForAmtPerUnit")), "", .Rows(0)("CurrencyForAmtPerUnit"))
		ConvRateForUnitCCy = IIf(IsDBNull(.Rows(0)("ConvRateForUnitCCy")), 0, .Rows(0)("ConvRateForUnitCCy"))
		ConvRateForAcnoCCy = IIf(IsDBNull(.Rows(0)("ConvRateForAcnoCCy")), "", .Rows(0)("ConvRateForAcnoCCy"))
		BatchID = IIf(IsDBNull(.Rows(0)("BatchID")), 0, .Rows(0)("BatchID"))
		IsPrinted = IIf(IsDBNull(.Rows(0)("IsPrinted")), 0, .Rows(0)("IsPrinted"))
		PrintDate = GetDateFromDB(.Rows(0)("PrintDate"))
		Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
		Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
		Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
	End With
End Sub

''' <summary>
''' Does the reverse of FillProperties, except that Auto is not copied back. Zero or empty values
''' are written as DBNull, so a real 0 (for example Status = 0) is stored as NULL and reads back as
''' 0.
''' </summary>
Private Sub FillRs()
	
	''''''fill up the VO from the properties
	With rsMain

		.Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
		.Rows(0)("FromDate") = GetDateForDB(FromDate)
		.Rows(0)("ToDate") = GetDateForDB(ToDate)
		.Rows(0)("GenerateDate") = GetDateForDB(GenerateDate)
		.Rows(0)("MinBalance") = IIf(MinBalance = 0, System.DBNull.Value, MinBalance)
		.Rows(0)("TotalUnits") = IIf(TotalUnits = 0, System.DBNull.Value, TotalUnits)
		.Rows(0)("TicketNumber") = IIf(TicketNumber = 0, System.DBNull.Value, TicketNumber)
		.Rows(0)("AmountPerUnit") = IIf(AmountPerUnit = 0, System.DBNull.Value, AmountPerUnit)
		.Rows(0)("CurrencyForAmtPerUnit") = IIf(CurrencyForAmtPerUnit = "", System.DBNull.Value, CurrencyForAmtPerUnit)
		.Rows(0)("ConvRateForUnitCCy") = IIf(ConvRateForUnitCCy = 0, System.DBNull.Value, ConvRateForUnitCCy)
		.Rows(0)("ConvRateForAcnoCCy") = IIf(ConvRateForAcnoCCy = "", System.DBNull.Value, ConvRateForAcnoCCy)
		.Rows(0)("BatchID") = IIf(BatchID = 0, System.DBNull.Value, BatchID)
		.Rows(0)("IsPrinted") = IIf(IsPrinted = 0, System.DBNull.Value, IsPrinted)
		.Rows(0)("PrintDate") = GetDateForDB(PrintDate)
		.Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
		.Rows(0)("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
		.Rows(0)("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
	End With
End Sub


''' <summary>
''' Replaces rsMain with the data layer's result for pAuto. If no row comes back, the properties are
''' left untouched and the function returns False.
''' </summary>
Public Function GetRecord(ByVal pAuto As Integer) As Boolean
	'******************************************************************************
	'Purpose  : This function will return the RecordSet of Requested Record from
	'           dLotteryGeneration
	'Inputs   : Please specify the RecordNumber of the table to fetch it
	'Outputs  : Fills the properties from the fetched record
	'******************************************************************************
	Dim objBusinesss As dLotteryGeneration
	Try

		objBusinesss = New dLotteryGeneration
		rsMain = objBusinesss.GetRecord(pAuto)

		' The row count is used as a Boolean, so any nonzero count counts as found.
		If rsMain.Rows.Count Then
			FillProperties()
			GetRecord = True
		End If

		objBusinesss = Nothing
	Catch ex As Exception
		Throw LANVOVEXError(ex, "GetRecord", gModuleName)
	End Try
End Function
''' <summary>
''' On Insert, or when nothing is loaded yet, rsMain is first reloaded through GetRecord(0) so the
''' table has its columns, and then a row is appended. FillRs always writes Rows(0), so on an insert
''' it fills the appended row only when that load came back empty.
''' </summary>
Public Function InsertUpdateRecord(ByRef UpdateMode As _
			Solroza.Banking.CBS.Enums.EnumClass. _
			DataUpdateEnum) As Boolean
	'******************************************************************************
	' Will add a new record to the Database after setting the property
	'           values
	' Inputs : UpdateMode -- AddNew or Edit
	' Outputs: Returns True on success, false on failure.
	'******************************************************************************
	Dim bRetVal As Boolean
	Dim DBO As dLotteryGeneration

	Try

			DBO = New dLotteryGeneration
			
			''''''Create a row for this object if needed, else, get the data from Db
			If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
					rsMain = New DataTable
					GetRecord(0)
			End If

			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then 
					' The new row keeps its default column values for anything FillRs does not
					' set, including Auto.
					rsMain.Rows.Add(rsMain.NewRow)
			End If
			
			''''''Set the updatable fields
			FillRs()
			''''''Now call the update module of dbobject with the prepared dataset
			bRetVal = DBO.InsertUpdateRecord(rsMain)
			DBO = Nothing
			
			''''''Refresh properties once db operation is successful
			If bRetVal Then FillProperties()
			' Before this, a successful save has already refreshed the properties from row 0, so
			' anything the data layer wrote back into the table shows up in them.
			InsertUpdateRecord = bRetVal
	Catch ex As Exception
		Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
	End Try
End Function

''' <summary>
''' Hands off to dLotteryGeneration. The object is created outside the Try, so a failure in its
''' constructor is not wrapped by LANVOVEXError.
''' </summary>
Public Function GetNextLotteryBatchID() As Integer
	Dim DBO As dLotteryGeneration

	DBO = New dLotteryGeneration
	Try
		GetNextLotteryBatchID = DBO.GetNextLotteryBatchID
	Catch ex As Exception
		Throw LANVOVEXError(ex, "GetNextLotteryBatchID", gModuleName)
	End Try
End Function

''' <summary>
''' Fetches balance rows filtered by account range, balance period and account-opening period, and
''' inserts one ticket record per unit in each row. poutErrMsg is set only when no rows come back.
''' The function returns False for no rows or for a stop caused by PageRefresh, and True otherwise.
''' </summary>
Public Function GenerateLotteries(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pAcOpenFromDate As Date, ByVal pAcOpenToDate As Date, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pWorkignDate As Date, ByVal pEntryNode As Integer, ByVal pOpr As Integer, ByRef poutErrMsg As String) As Boolean
	Dim DBO As dBalances
	Dim rsLottery As DataTable
	Dim oDr As DataRow
	' Holds the account number of the previous ticket and starts at 0. PageRefresh compares
	' against it to find the first unit of a new account.
	Dim lDefAcno As Double		
	Dim iTmpCount As Integer
	
	DBO = New dBalances
	
	Try

			rsLottery = DBO.GetRsForLottery(pFromAcno, pToAcno, pFromDate, pToDate, pAcOpenFromDate, pAcOpenToDate)

			If rsLottery.Rows.Count = 0 Then
					GenerateLotteries = False
					poutErrMsg = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1073") '''''No records found
					Exit Function
			End If

			For Each oDr In rsLottery.Rows
					iTmpCount = 0

					' A NULL unit count gives an upper bound of 0, so that row inserts nothing. A
					' count of 3 inserts three records for the account, and each one carries
					' TotalUnits = 3.
					For iTmpCount = 1 To IIf(IsDBNull(oDr("noofunits")), 0, oDr("noofunits"))
							
							''''''If page refreshed, stop generating tickets any more
							If PageRefresh Then
									If oDr("AcNo") <> lDefAcno Then
											GenerateLotteries = False
											Exit Function
									End If
							End If

							lDefAcno = oDr("AcNo")

							Me.Acno = oDr("Acno")
							Me.GenerateDate = pWorkignDate
							Me.FromDate = pFromDate
							Me.ToDate = pToDate
							' The row's Clbal column goes into MinBalance.
							Me.MinBalance = IIf(IsDBNull(oDr("Clbal")), 0, oDr("Clbal"))
							Me.TotalUnits = IIf(IsDBNull(oDr("noofunits")), 0, oDr("noofunits"))
							Me.AmountPerUnit = IIf(IsDBNull(oDr("AmountPerUnit")), 0, oDr("AmountPerUnit"))
							Me.CurrencyForAmtPerUnit = IIf(IsDBNull(oDr("CurrencyForAmtPerUnit")), "", oDr("CurrencyForAmtPerUnit"))
							' A NULL rate defaults to the number 0, which the String property
							' holds as "0". FillRs therefore writes "0" rather than DBNull.
							Me.ConvRateForAcnoCCy = IIf(IsDBNull(oDr("acnonotrate")), 0, oDr("acnonotrate"))
							Me.ConvRateForUnitCCy = IIf(IsDBNull(oDr("unitccynotrate")), 0, oDr("unitccynotrate"))
							Me.Operator_Renamed = pOpr
							' Both are written as DBNull by FillRs because their value is zero.
							Me.Status = 0
							Me.IsPrinted = 0
							
							' Each call reloads rsMain and adds a fresh row. Properties not set
							' above, such as BatchID, Supervisor and PrintDate, go into FillRs
							' with whatever value they already hold, possibly refreshed from the
							' previous insert.
							If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
								' The ticket number in the message comes from FillProperties after
								' the insert, not from the loop.
								RaiseEvent FlashTicketMessage(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1074"), Me.Acno, Me.TicketNumber))
							End If
							
					Next
			Next

			' Reached even if some inserts returned False. Only an exception or a PageRefresh stop
			' ends the loops early.
			GenerateLotteries = True
			
			DBO = Nothing
			rsLottery = Nothing
	Catch ex As Exception
		Throw LANVOVEXError(ex, "GenerateLotteries", gModuleName)
	End Try
End Function

End Class
