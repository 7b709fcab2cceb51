' Holds one inward clearing data row meant for a branch, and moves it between the
' dInwardClgDataForBranch data class and a set of properties. GetRecord loads rsMain and maps its
' first row into the properties, turning nulls into 0 or an empty string. InsertUpdateRecord
' writes the properties back into that first row and saves the table. Zero and empty values are
' stored as DBNull, so a load after a save reads them back as 0 or an empty string. On insert, the
' entry date is taken from the entry branch's working date.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bInwardClgDataForBranch
	Inherits BusinessCommon
	''' <summary>
	''' Module name passed to LANVOVEXError for errors raised in this class.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInwardClgDataForBranch"
	
	'local variable(s) to hold property value(s)
	Private mvarAuto As Integer 'local copy
	Private mvarEntryBranchCode As Integer 'local copy
	Private mvarForBranchCode As Integer 'local copy
	Private mvarDataString As String 'local copy
	Private mvarClgType As Short 'local copy
	''' <summary>
	''' ClgDate and EntryDate are Object so they can hold DBNull as well as a date and carry a null
	''' column through a load and save unchanged.
	''' </summary>
	Private mvarClgDate As Object 'local copy
	Private mvarEntryDate As Object 'local copy
	Private mvarOperator As Integer 'local copy
	Private mvarReceivedByBr As Short 'local copy
	Private mvarStatus As Short 'local copy
	
	''' <summary>
	''' Table from the last GetRecord call; its first row is the record that FillProperties reads
	''' and FillRs writes.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow
	
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	Public Property EntryBranchCode() As Integer
		Get
			EntryBranchCode = mvarEntryBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarEntryBranchCode = Value
		End Set
	End Property
	
	Public Property ForBranchCode() As Integer
		Get
			ForBranchCode = mvarForBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarForBranchCode = Value
		End Set
	End Property
	
	Public Property DataString() As String
		Get
			DataString = mvarDataString
		End Get
		Set(ByVal Value As String)
			mvarDataString = Value
		End Set
	End Property
	
	Public Property ClgType() As Short
		Get
			ClgType = mvarClgType
		End Get
		Set(ByVal Value As Short)
			mvarClgType = Value
		End Set
	End Property
	
	Public Property ClgDate() As Object
		Get
			ClgDate = mvarClgDate
		End Get
		Set(ByVal Value As Object)
			mvarClgDate = Value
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
	
	Public Property Operator_Renamed() As Integer
		Get
			Operator_Renamed = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
		End Set
	End Property
	
	Public Property ReceivedByBr() As Short
		Get
			ReceivedByBr = mvarReceivedByBr
		End Get
		Set(ByVal Value As Short)
			mvarReceivedByBr = Value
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
	
	Private Sub FillProperties()
		
		Try
			
			' Every column maps DBNull to a default: 0 for numbers, "" for DataString, and DBNull
			' itself for the two dates. A row with all nulls therefore loads without error.
			Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
			EntryBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryBranchCode")), 0, rsMain.Rows(0).Item("EntryBranchCode"))
			ForBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("ForBranchCode")), 0, rsMain.Rows(0).Item("ForBranchCode"))
			DataString = IIf(IsDBNull(rsMain.Rows(0).Item("DataString")), "", rsMain.Rows(0).Item("DataString"))
			ClgType = IIf(IsDBNull(rsMain.Rows(0).Item("ClgType")), 0, rsMain.Rows(0).Item("ClgType"))
			ClgDate = IIf(IsDBNull(rsMain.Rows(0).Item("ClgDate")), Convert.DBNull, rsMain.Rows(0).Item("ClgDate"))
			EntryDate = IIf(IsDBNull(rsMain.Rows(0).Item("EntryDate")), Convert.DBNull, rsMain.Rows(0).Item("EntryDate"))
			Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
			ReceivedByBr = IIf(IsDBNull(rsMain.Rows(0).Item("ReceivedByBr")), 0, rsMain.Rows(0).Item("ReceivedByBr"))
			Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "FillProperties", g_modName)
		End Try
		
	End Sub
	
	''' <summary>
	''' The Auto key is never written here, so the row keeps whatever key it already has. For zero
	''' values, ForBranchCode = 0, for example, is stored as DBNull and reads back as 0.
	''' </summary>
	Private Sub FillRs()
		
		Try
			
			dr = rsMain.Rows(0)
			dr.Item("EntryBranchCode") = IIf(EntryBranchCode = 0, Convert.DBNull, EntryBranchCode)
			dr.Item("ForBranchCode") = IIf(ForBranchCode = 0, Convert.DBNull, ForBranchCode)
			dr.Item("DataString") = IIf(DataString = "", Convert.DBNull, DataString)
			dr.Item("ClgType") = IIf(ClgType = 0, Convert.DBNull, ClgType)
			dr.Item("ClgDate") = ClgDate
			dr.Item("EntryDate") = EntryDate
			dr.Item("Operator") = IIf(Operator_Renamed = 0, Convert.DBNull, Operator_Renamed)
			' Unlike the fields above, ReceivedByBr and Status are written as is, so 0 is stored
			' as 0 rather than DBNull.
			dr.Item("ReceivedByBr") = ReceivedByBr
			dr.Item("Status") = Status
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "FillRs", g_modName)
		End Try
		
	End Sub
	
	Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClgDataForBranch
		' Passed to the data layer as Nothing, so no branch code goes with the lookup.
		Dim lgBranchCode As Object = Nothing
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClgDataForBranch
			rsMain = objData.GetRecord(lgAuto, lgBranchCode)
			
			' No matching row gives the default result False. A Nothing table fails here and is
			' rethrown through LANVOVEXError.
			If rsMain.Rows.Count > 0 Then
				FillProperties()
				GetRecord = True
			End If
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecord", g_modName)
		Finally
			objData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' For an update, GetRecord must have loaded rsMain first. If rsMain is Nothing the call
	''' becomes an insert regardless of UpdateMode. Or evaluates both operands, which is harmless
	''' here.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClgDataForBranch
		Dim EntryDateFromMmaster As Object
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClgDataForBranch
			
			' Fetched on every call, including updates, but only used on the insert path, so an
			' update keeps the EntryDate property as set.
			EntryDateFromMmaster = FetchWorkingDate(EntryBranchCode)
			
			If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
				' The id-0 table gets a new blank row, and FillRs fills Rows(0), so that row is
				' the one written when the table comes back empty. EntryDate is assigned after
				' this reload so the working date is what FillRs writes, replacing any value the
				' caller set.
				GetRecord(0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
				EntryDate = EntryDateFromMmaster
			End If
			
			FillRs()
			' The whole rsMain table is handed to the data layer, and the Boolean result comes
			' from it directly.
			InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
			
			objData = Nothing
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
		Finally
			objData = Nothing
		End Try
		
	End Function
End Class
