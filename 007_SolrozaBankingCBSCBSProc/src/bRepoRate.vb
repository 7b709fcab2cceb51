' Loads one rate record, keyed by PLR number and starting date, into properties and saves those
' properties back through dREPORate. Each read method replaces the shared rsMain table, and
' FillProperties copies its first row into the properties. InsertUpdateRecord points dr at a new
' or existing row, fills it with FillRs, saves rsMain and reloads the properties from the saved
' row. On an update outside approval, RecordChanges first compares the stored row with the
' properties and logs each difference under one batch ID. UpdateRateChange ends the current period
' the day before a new effective date and inserts the new one; PassReject approves or reverses a
' record and logs the decision.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Holds one record's values in properties, with rsMain and dr as working state. Every data call
''' builds a new dREPORate, and every failure is rethrown through LANVOVEXError with the method
''' name.
''' </summary>
Public Class bRepoRate : Inherits BusinessCommon
	
	''' <summary>
	''' Module name passed to LANVOVEXError so each rethrown error names this class.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRepoRate"
       ''' <summary>
       ''' End date given to every newly inserted record and to a record whose pending change is
       ''' rejected from Authorised 2, so the record has no closing date until UpdateRateChange
       ''' replaces it with a real one. It is assigned as a string into an Object property and
       ''' written to the row as that string.
       ''' </summary>
       Private Const CSTPLRENDDATE As String = "31-Dec-9999"

	Private mvarPLRNo As Short 'local copy
	Private mvarPLRRate As Decimal 'local copy
	Private mvarMinPLRRate As Decimal 'local copy
	Private mvarMaxPLRRate As Decimal 'local copy
	''' <summary>
	''' Date fields are Object so they can hold a date, DBNull.Value from FillProperties, Nothing
	''' before any load, or the CSTPLRENDDATE string.
	''' </summary>
	Private mvarStartingDate As Object 'local copy
	Private mvarEndingDate As Object 'local copy
	Private mvarEffectiveDate As Object 'local copy
	Private mvarClearDate As Object 'local copy
	Private mvarOperator As Integer 'local copy
	Private mvarSupervisor As Integer 'local copy
	Private mvarRemarks As String 'local copy
	Private mvarCreateDate As Object 'local copy
	Private mvarCorrectionOperator As Integer 'local copy
	Private mvarCorrectionSupervisor As Integer 'local copy
	Private mvarCorrectionDate As Object 'local copy
	Private mvarCorrectionRemark As String 'local copy
	Private mvarAuthorised As Short 'local copy

	''' <summary>
	''' Set to True by UpdateRateChange just before it inserts the new rate record.
	''' </summary>
	Private blnRateUpdate As Boolean

	''' <summary>
	''' Set by PassReject for approval or rejection. While either is True, InsertUpdateRecord skips
	''' RecordChanges. The shown code never resets them, so later updates through the same instance
	''' are not compared either.
	''' </summary>
	Private blnPass As Boolean
	Private blnReject As Boolean
	''' <summary>
	''' Zero until the first RecordChanges call takes a number from bRunningNumbers. After that,
	''' every change logged through this instance shares that batch ID.
	''' </summary>
	Private iBatchID As Integer
	''' <summary>
	''' Set to True by RecordChanges whenever any compared field differs from the stored row.
	''' </summary>
	Private bDataChanged As Boolean
	
	''' <summary>
	''' Public values passed into change-history calls. CorrectedBranchCode is overwritten with 9999
	''' by RecordChanges and by an insert, so a value set by a caller does not survive those calls.
	''' </summary>
	Public CorrectedOpr As Integer
	Public CorrectedNode As Integer
	Public CorrectedBranchCode As Integer
	''' <summary>
	''' Node value passed to UpdateChangeHistory when PassReject records its decision.
	''' </summary>
	Public AuthoNode As Integer
	
	Public mvarmarginRate As Decimal 'local copy
	''' <summary>
	''' Change-history writer used by RecordChanges. It is created on demand and set to Nothing in
	''' that method's Finally block, so any object a caller assigns here is dropped after one
	''' comparison.
	''' </summary>
	Public objHist As bChangeHistory

       ''' <summary>
       ''' Table from the most recent read. GetRecord, GetRecordForRateChange,
       ''' GetAllRecordForPatternNo, UpdateRateChange and an insert each replace it. FillProperties,
       ''' RecordChanges and the update path all work on its first row.
       ''' </summary>
       Private rsMain As DataTable
       ''' <summary>
       ''' Row that FillRs writes into. InsertUpdateRecord sets it to a newly added row on insert,
       ''' or to the first row of rsMain on update, before FillRs runs.
       ''' </summary>
       Dim dr As DataRow

       ''' <summary>
       ''' Each property below only reads or writes its backing field. Conversions to and from table
       ''' columns happen in FillProperties and FillRs.
       ''' </summary>
       Public Property marginRate() As Decimal
           Get
               marginRate = mvarmarginRate
           End Get
           Set(ByVal Value As Decimal)
               mvarmarginRate = Value
           End Set
       End Property
       Public Property PLRRate() As Decimal
           Get
               PLRRate = mvarPLRRate
           End Get
           Set(ByVal Value As Decimal)
               mvarPLRRate = Value
           End Set
       End Property
       Public Property StartingDate() As Object
           Get
               StartingDate = mvarStartingDate
           End Get
           Set(ByVal Value As Object)
               mvarStartingDate = Value
           End Set
       End Property
       Public Property EndingDate() As Object
           Get
               EndingDate = mvarEndingDate
           End Get
           Set(ByVal Value As Object)
               mvarEndingDate = Value
           End Set
       End Property
       Public Property EffectiveDate() As Object
           Get
               EffectiveDate = mvarEffectiveDate
           End Get
           Set(ByVal Value As Object)
               mvarEffectiveDate = Value
           End Set
       End Property
       Public Property ClearDate() As Object
           Get
               ClearDate = mvarClearDate
           End Get
           Set(ByVal Value As Object)
               mvarClearDate = Value
           End Set
       End Property
       ''' <summary>
       ''' Holds the value of the "Operator" column.
       ''' </summary>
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
       Public Property Remarks() As String
           Get
               Remarks = mvarRemarks
           End Get
           Set(ByVal Value As String)
               mvarRemarks = Value
           End Set
       End Property
       Public Property CorrectionOperator() As Integer
           Get
               CorrectionOperator = mvarCorrectionOperator
           End Get
           Set(ByVal Value As Integer)
               mvarCorrectionOperator = Value
           End Set
       End Property
       Public Property CorrectionSupervisor() As Integer
           Get
               CorrectionSupervisor = mvarCorrectionSupervisor
           End Get
           Set(ByVal Value As Integer)
               mvarCorrectionSupervisor = Value
           End Set
       End Property
       Public Property CorrectionDate() As Object
           Get
               CorrectionDate = mvarCorrectionDate
           End Get
           Set(ByVal Value As Object)
               mvarCorrectionDate = Value
           End Set
       End Property
       Public Property CorrectionRemark() As String
           Get
               CorrectionRemark = mvarCorrectionRemark
           End Get
           Set(ByVal Value As String)
               mvarCorrectionRemark = Value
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
       Public Property PLRNo() As Short
           Get
               PLRNo = mvarPLRNo
           End Get
           Set(ByVal Value As Short)
               mvarPLRNo = Value
           End Set
       End Property
       Public Property MinPLRRate() As Decimal
           Get
               MinPLRRate = mvarMinPLRRate
           End Get
           Set(ByVal Value As Decimal)
               mvarMinPLRRate = Value
           End Set
       End Property
       Public Property MaxPLRRate() As Decimal
           Get
               MaxPLRRate = mvarMaxPLRRate
           End Get
           Set(ByVal Value As Decimal)
               mvarMaxPLRRate = Value
           End Set
       End Property
       Public Property CreateDate() As Object
           Get
               CreateDate = mvarCreateDate
           End Get
           Set(ByVal Value As Object)
               mvarCreateDate = Value
           End Set
       End Property

       ''' <summary>
       ''' Copies the first row of rsMain into the properties. A DBNull number becomes 0, DBNull
       ''' text becomes "", and a DBNull date stays DBNull.Value. With Option Strict Off, the Object
       ''' returned by IIf is converted late to each property's type, so a column value that does
       ''' not fit, such as a PLRNo above Short range, throws and is wrapped. rsMain must hold at
       ''' least one row, otherwise Rows(0) throws. Both IIf branches are evaluated, which works
       ''' here because each branch only reads the same cell.
       ''' </summary>
       Private Sub FillProperties()
           Try
               PLRNo = IIf(IsDBNull(rsMain.Rows(0)("PLRNo")), 0, rsMain.Rows(0)("PLRNo"))
               PLRRate = IIf(IsDBNull(rsMain.Rows(0)("PLRRate")), 0, rsMain.Rows(0)("PLRRate"))
               StartingDate = IIf(IsDBNull(rsMain.Rows(0)("StartingDate")), DBNull.Value, rsMain.Rows(0)("StartingDate"))
               EndingDate = IIf(IsDBNull(rsMain.Rows(0)("EndingDate")), DBNull.Value, rsMain.Rows(0)("EndingDate"))
               MinPLRRate = IIf(IsDBNull(rsMain.Rows(0)("MinRate")), 0, rsMain.Rows(0)("MinRate"))
               MaxPLRRate = IIf(IsDBNull(rsMain.Rows(0)("MaxRate")), 0, rsMain.Rows(0)("MaxRate"))
               EffectiveDate = IIf(IsDBNull(rsMain.Rows(0)("EffectiveDate")), DBNull.Value, rsMain.Rows(0)("EffectiveDate"))
               ClearDate = IIf(IsDBNull(rsMain.Rows(0)("ClearDate")), DBNull.Value, rsMain.Rows(0)("ClearDate"))
               CreateDate = IIf(IsDBNull(rsMain.Rows(0)("CreateDate")), DBNull.Value, rsMain.Rows(0)("CreateDate"))
               Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
               Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
               Remarks = IIf(IsDBNull(rsMain.Rows(0)("Remarks")), "", rsMain.Rows(0)("Remarks"))
               CorrectionOperator = IIf(IsDBNull(rsMain.Rows(0)("CorrectionOperator")), 0, rsMain.Rows(0)("CorrectionOperator"))
               CorrectionSupervisor = IIf(IsDBNull(rsMain.Rows(0)("CorrectionSupervisor")), 0, rsMain.Rows(0)("CorrectionSupervisor"))
               CorrectionDate = IIf(IsDBNull(rsMain.Rows(0)("CorrectionDate")), DBNull.Value, rsMain.Rows(0)("CorrectionDate"))
               CorrectionRemark = IIf(IsDBNull(rsMain.Rows(0)("CorrectionRemark")), "", rsMain.Rows(0)("CorrectionRemark"))
               Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
               marginRate = IIf(IsDBNull(rsMain.Rows(0)("marginRate")), 0, rsMain.Rows(0)("marginRate"))
           Catch excep As Exception
               Throw LANVOVEXError(excep, "FillProperties", g_modName)
           End Try
       End Sub
       ''' <summary>
       ''' Writes the properties into dr, the inverse of FillProperties. Dates that are Nothing,
       ''' operator or supervisor IDs of 0, and empty remarks become DBNull, so a 0 read back from a
       ''' null column is stored as null again. StartingDate and EndingDate are written unchanged,
       ''' and Authorised and marginRate keep 0 as 0. dr must already point at a row of rsMain; the
       ''' With block itself is never used.
       ''' </summary>
       Private Sub FillRs()
           Try
               With rsMain
                   dr("PLRNo") = PLRNo
                   dr("PLRRate") = PLRRate
                   dr("StartingDate") = StartingDate
                   dr("EndingDate") = EndingDate
                   dr("EffectiveDate") = IIf(IsNothing(EffectiveDate), DBNull.Value, EffectiveDate)
                   dr("MinRate") = MinPLRRate
                   dr("MaxRate") = MaxPLRRate
                   dr("ClearDate") = IIf(IsNothing(ClearDate), DBNull.Value, ClearDate)
                   dr("CreateDate") = IIf(IsNothing(CreateDate), DBNull.Value, CreateDate)
                   dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                   dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                   dr("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                   dr("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
                   dr("CorrectionSupervisor") = IIf(CorrectionSupervisor = 0, DBNull.Value, CorrectionSupervisor)
                   dr("CorrectionDate") = IIf(IsNothing(CorrectionDate), DBNull.Value, CorrectionDate)
                   dr("CorrectionRemark") = IIf(CorrectionRemark = "", DBNull.Value, CorrectionRemark)
                   dr("Authorised") = Authorised
                   dr("marginRate") = marginRate
               End With
           Catch excep As Exception
               Throw LANVOVEXError(excep, "FillRs", g_modName)
           End Try
       End Sub
	
	''' <summary>
	''' Loads the record for a PLR number and starting date into rsMain, then into the properties
	''' when a row comes back. It returns True only in that case. With no row it returns False, but
	''' rsMain is still replaced by the empty table and the properties keep their earlier values.
	''' </summary>
	Public Function GetRecord(ByVal intPlrNo As Short, ByVal sDate As Object) As Boolean
		Dim objdRepo As dREPORate
		Try
			objdRepo = New dREPORate
			rsMain = objdRepo.GetRecord(intPlrNo, sDate, Nothing)
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecord = True
				Exit Function
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetRecord", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Saves the properties as a new row or over the loaded row and returns dREPORate's result. It
	''' runs insert handling whenever nothing has been loaded yet, even in Update mode. After
	''' saving, the properties are reloaded from the row, so any values set while saving show up in
	''' them. UpdateMode is taken ByRef but never changed.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
		Dim objdRepo As dREPORate
		Dim vWorkingDate As Object
		
		Try
			objdRepo = New dREPORate
               vWorkingDate = gWorkingDateOfHO()
			If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
				' Called with PLR number 0 to obtain a table shaped for a new row. If a row with
				' that key exists, FillProperties also overwrites the caller's values with it, so
				' StartingDate and the other properties would then come from that row.
				GetRecord(0, DBNull.Value)
                   CreateDate = vWorkingDate

                   EndingDate = CSTPLRENDDATE
                   ' A new record becomes effective on its starting date and stays open through
                   ' CSTPLRENDDATE.
                   EffectiveDate = StartingDate
                   dr = rsMain.NewRow

                   rsMain.Rows.Add(dr)
               Else
                   ' Update path: overwrite the row that the last read left first in rsMain.
                   dr = rsMain.Rows(0)
                   If blnPass = False And blnReject = False Then
                       ' Must run before FillRs. Until then dr still holds the stored values, so
                       ' RecordChanges can compare old against new. After FillRs both would match
                       ' and nothing would be logged.
                       RecordChanges()
                   End If
               End If
               FillRs()
               InsertUpdateRecord = objdRepo.InsertUpdateRecord(rsMain)
               FillProperties()
               If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                   ' Insert history is logged under branch code 9999, with PLRNo as the key and
                   ' StartingDate as the date.
                   CorrectedBranchCode = 9999
                   ADDChangeHistory(CorrectedBranchCode, "RepoRate", "PLRNo", PLRNo, "New PLRNo " & PLRNo, PLRNo, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, PLRNo, 0, StartingDate, Nothing, 0)
               End If
           Catch excep As Exception
               Throw LANVOVEXError(excep, "InsertUpdateRecord", g_modName)
           Finally
               objdRepo = Nothing
           End Try
	End Function
	
	''' <summary>
	''' Changes a pattern's rate from vEffectiveFrom. It loads the record dREPORate finds for that
	''' pattern and date, logs the differences between it and the properties, and closes it one day
	''' before vEffectiveFrom. If that save succeeds, it inserts the properties as a new open-ended
	''' record. For an effective-from on the first of a month, the old record ends on the last day
	''' of the previous month. It returns False when no record matches or the close fails, and
	''' otherwise the result of the insert.
	''' </summary>
	Public Function UpdateRateChange(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As Boolean
		Dim objdRepo As dREPORate
		Dim rsTemp As DataTable
		Dim vOldEndDate As Object ' never used
		Try
			objdRepo = New dREPORate
			
			rsTemp = objdRepo.GetRecordByDateCondition(intPatternCd, vEffectiveFrom)
			If rsTemp.Rows.Count > 0 Then
				' Sets the new record's dates before RecordChanges, so the change log compares the
				' old row with the values about to be inserted.
				EndingDate = CSTPLRENDDATE
				EffectiveDate = StartingDate
				' RecordChanges reads rsMain, so the fetched table must be put there first.
				rsMain = rsTemp
				RecordChanges()
				vOldEndDate = rsTemp.Rows(0).Item("EndingDate")
				' With Option Strict Off, DateAdd accepts the Object argument and converts it to a
				' date at run time. Text that is not a date throws and is wrapped.
				rsTemp.Rows(0).Item("EndingDate") = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, vEffectiveFrom)
				UpdateRateChange = objdRepo.InsertUpdateRecord(rsTemp)
				If UpdateRateChange = True Then
					blnRateUpdate = True
					' The insert reloads rsMain through GetRecord(0, ...), so the closed record is
					' no longer in rsMain afterwards.
					UpdateRateChange = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
				End If
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "UpdateRateChange ", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Same as GetRecord, except dREPORate picks the record by pattern and effective-from date.
	''' Returns True only when a row comes back and is copied into the properties.
	''' </summary>
	Public Function GetRecordForRateChange(ByVal intPatternCode As Short, ByVal vEffectiveFrom As Object) As Boolean
		Dim objdRepo As dREPORate
		
		Try
			objdRepo = New dREPORate
			rsMain = objdRepo.GetRecordByDateCondition(intPatternCode, vEffectiveFrom)
			If rsMain.Rows.Count > 0 Then
				FillProperties()
				GetRecordForRateChange = True
				Exit Function
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetRecordForRateChange", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Passes through dREPORate's list. Clearing mobjDB in Finally only drops the local reference;
	''' the function result still holds the table.
	''' </summary>
	Public Function GetList() As DataTable
		Dim objdRepo As dREPORate
		Dim mobjDB As DataTable
		
		Try
			objdRepo = New dREPORate
			mobjDB = objdRepo.GetList
			GetList = mobjDB
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetList", g_modName)
		Finally
			objdRepo = Nothing
			mobjDB = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Passes through dREPORate's edit list. Errors carry the name "GetList".
	''' </summary>
	Public Function GetListForEdit() As DataTable
		Dim objdRepo As dREPORate
		Dim mobjDB As DataTable
		
		Try
			objdRepo = New dREPORate
			mobjDB = objdRepo.GetListForEdit
			GetListForEdit = mobjDB
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetList", g_modName)
		Finally
			objdRepo = Nothing
			mobjDB = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Passes both filters through unchanged, with 0 as each default.
	''' </summary>
	Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
		Dim objdRepo As dREPORate
		
		Try
			objdRepo = New dREPORate
			GetListForAuthorisation = objdRepo.GetListForAuthorisation(pBranchCode, pSpr)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListForAuthorisation", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Approves or rejects the record for a PLR number and starting date, saves it, and logs the
	''' decision with 1 for approval and 0 for rejection. The result is set to True before the
	''' lookup, so it stays True when no record matches. When the delete in the reject path fails,
	''' the result is False unless the following save succeeds, which sets it back to True.
	''' </summary>
	Public Function PassReject(ByVal iSpr As Integer, ByVal intPlrNo As Short, ByVal vStartDate As Object, ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
		
		Try
			PassReject = True
			If GetRecord(intPlrNo, vStartDate) Then
				If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
					' Setting blnPass or blnReject makes InsertUpdateRecord skip the change
					' comparison for this save.
					blnPass = True
					Supervisor = iSpr
					Authorised = 1
				Else
					blnReject = True
					Supervisor = iSpr
					' Rejection depends on the loaded Authorised value. With 0, the record is
					' deleted with status 0 and the result follows that delete. With 2, records
					' with status 2 are deleted, and the loaded record goes back to Authorised 1
					' with an open end date. Any other value is set to 9.
					If Authorised = 0 Or Authorised = "0" Then
						If DeleteRecord(intPlrNo, vStartDate, 0) Then
							PassReject = True
						Else
							PassReject = False
						End If
					ElseIf Authorised = 2 Then 
						DeleteRecord(intPlrNo, vStartDate, 2)
						Authorised = 1
						EndingDate = CSTPLRENDDATE
					Else
						Authorised = 9
					End If
				End If
				' Runs in every branch, including after a delete with status 0. The save goes
				' through the update path because GetRecord has already filled rsMain.
				If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
					PassReject = True
				End If
				UpdateChangeHistory(9999, "RepoRate", intPlrNo, iSpr, IIf(blnPass, 1, 0), AuthoNode, intPlrNo, Nothing, vStartDate)
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "PassReject", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Passes the working date to dREPORate and returns its table unchanged.
	''' </summary>
	Public Function GetCurrentValidPLRList(ByVal vrWorkingDate As Object) As DataTable
		Dim objdRepo As dREPORate
		Try
			objdRepo = New dREPORate
			GetCurrentValidPLRList = objdRepo.GetCurrentValidPLRList(vrWorkingDate)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetCurrentValidPLRList", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' CShort throws for text that is not a whole number within Short range, and the error is
	''' rethrown through LANVOVEXError. Returns "" when no table or no row comes back.
	''' </summary>
	Public Function GetDescForPatternNo(ByVal pPatternId As String) As String
		Dim objdRepo As dREPORate
		Dim rsTemp As DataTable
		
		Try
			objdRepo = New dREPORate
			rsTemp = objdRepo.GetDescForPatternNo(CShort(pPatternId), Nothing)
			GetDescForPatternNo = ""
			If rsTemp Is Nothing Then
			ElseIf rsTemp.Rows.Count > 0 Then 
				GetDescForPatternNo = rsTemp.Rows(0).Item("Description")
				Exit Function
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetDescForPatternNo", g_modName)
		Finally
			objdRepo = Nothing
			rsTemp = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Replaces rsMain with the pattern's records as well as returning them. A later update through
	''' this instance then writes over the first row of this table.
	''' </summary>
	Public Function GetAllRecordForPatternNo(ByVal intPatternCd As Short) As DataTable
		Dim objdRepo As dREPORate
		
		Try
			objdRepo = New dREPORate
			rsMain = objdRepo.GetAllRecordForPatternNo(intPatternCd, Nothing)
			GetAllRecordForPatternNo = rsMain
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetAllRecordForPatternNo", g_modName)
		Finally
			objdRepo = Nothing
		End Try
	End Function
	
	''' <summary>
	''' The parameter hides the PLRNo property. dREPORate is created outside the Try, so an error
	''' from its constructor is not wrapped.
	''' </summary>
	Public Function CheckDuplicatePattern(ByVal PLRNo As Short) As Boolean
		Dim objdRepo As dREPORate
           objdRepo = New dREPORate
           Try
               CheckDuplicatePattern = objdRepo.CheckDuplicatePattern(PLRNo)
           Catch excep As Exception
               Throw LANVOVEXError(excep, "CheckDuplicate", g_modName)
           Finally
               objdRepo = Nothing
           End Try
       End Function
	
	''' <summary>
	''' The Object start date from PassReject is converted to Date on the call under Option Strict
	''' Off. status selects which records dREPORate deletes; PassReject uses 0 and 2.
	''' </summary>
	Protected Function DeleteRecord(ByVal intPlrNo As Short, ByVal sDate As Date, ByVal status As Short) As Boolean
		Dim objData As dREPORate
		
           objData = New dREPORate
           Try
               DeleteRecord = objData.DeleteRecord(intPlrNo, sDate, status)
           Catch excep As Exception
               Throw LANVOVEXError(excep, "CheckDuplicate", g_modName)
           Finally
               objData = Nothing
           End Try
       End Function

       ''' <summary>
       ''' Compares the first row of rsMain, which holds the stored values, with the current
       ''' properties. For each field that differs, it sets bDataChanged and adds one change-history
       ''' entry with the old and new values, PLRNo as key, StartingDate and the branch working
       ''' date. Nothing is written when all fields match.
       ''' </summary>
       Private Sub RecordChanges()

           Dim mvarOld As Object
           Dim vOldAuthorised As Short
           Dim objRunNumbers As bRunningNumbers
           Dim vOldLRInterRate As Decimal
           Dim vOldCorrectionDate As Object
           Dim vOldCorrectionRemark As String
           Dim vOldCorrectionOperator As Integer
           Dim vOldCorrectionSupervisor As Integer

           Dim vOldPLRNo As Short
           Dim vOldPLRRate As Decimal
           Dim vOldStartingDate As Object
           Dim vOldEndingDate As Object
           Dim vOldMinRate As Decimal
           Dim vOldMaxRate As Decimal
           Dim vOldEffectiveDate As Object
           Dim vOldClearDate As Object
           Dim vOldCreateDate As Object
           Dim vOldOperator As Integer
           Dim vOldSupervisor As Integer
           Dim vOldRemarks As String

           Try
               If iBatchID = 0 Then
                   objRunNumbers = New bRunningNumbers
                   ' A batch number is taken only once per instance, so every change from later
                   ' calls joins the same batch.
                   iBatchID = objRunNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
               End If

               If objHist Is Nothing Then
                   objHist = New bChangeHistory
               End If

               CorrectedBranchCode = 9999

               ' The working date of branch 9999 is stored with every entry as its transaction
               ' date.
               mvarOld = FetchWorkingDate(CorrectedBranchCode) 'vWorking date

               With rsMain
                   ' Old values are normalised the same way FillProperties does, with DBNull
                   ' becoming 0 or "". A null stored ID and a property of 0 therefore compare
                   ' equal and are not logged.
                   vOldPLRNo = IIf(IsDBNull(.Rows(0)("PLRNo")), 0, .Rows(0)("PLRNo"))
                   vOldPLRRate = IIf(IsDBNull(.Rows(0)("PLRRate")), 0, .Rows(0)("PLRRate"))
                   vOldStartingDate = IIf(IsDBNull(.Rows(0)("StartingDate")), DBNull.Value, .Rows(0)("StartingDate"))
                   vOldEndingDate = IIf(IsDBNull(.Rows(0)("EndingDate")), DBNull.Value, .Rows(0)("EndingDate"))
                   vOldMinRate = IIf(IsDBNull(.Rows(0)("MinRate")), 0, .Rows(0)("MinRate"))
                   vOldMaxRate = IIf(IsDBNull(.Rows(0)("MaxRate")), 0, .Rows(0)("MaxRate"))
                   vOldEffectiveDate = IIf(IsDBNull(.Rows(0)("EffectiveDate")), DBNull.Value, .Rows(0)("EffectiveDate"))
                   vOldClearDate = IIf(IsDBNull(.Rows(0)("ClearDate")), DBNull.Value, .Rows(0)("ClearDate"))
                   vOldCreateDate = IIf(IsDBNull(.Rows(0)("CreateDate")), DBNull.Value, .Rows(0)("CreateDate"))
                   vOldOperator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                   vOldSupervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                   vOldRemarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                   vOldCorrectionOperator = IIf(IsDBNull(.Rows(0)("CorrectionOperator")), 0, .Rows(0)("CorrectionOperator"))
                   vOldCorrectionSupervisor = IIf(IsDBNull(.Rows(0)("CorrectionSupervisor")), 0, .Rows(0)("CorrectionSupervisor"))
                   vOldCorrectionDate = IIf(IsDBNull(.Rows(0)("CorrectionDate")), DBNull.Value, .Rows(0)("CorrectionDate"))
                   vOldCorrectionRemark = IIf(IsDBNull(.Rows(0)("CorrectionRemark")), "", .Rows(0)("CorrectionRemark"))
                   vOldAuthorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                   vOldLRInterRate = IIf(IsDBNull(.Rows(0)("marginRate")), 0, .Rows(0)("marginRate"))


                   If vOldPLRNo <> PLRNo Then
                       bDataChanged = True

                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "PLRNo", vOldPLRNo, _
                       "Old PLR No : " & vOldPLRNo, PLRNo, "New PLRno : " & PLRNo, PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldPLRRate <> PLRRate Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "PLRRate", CStr(vOldPLRRate) & "", _
                       "Old PLR RATE : " & vOldPLRRate & "", CStr(PLRRate) & "", "New PLR RATE : " & PLRRate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   ' Dates are compared as text. DBNull and Nothing both concatenate to "", so a
                   ' null stored date and an unset property count as equal. A date and a string
                   ' naming the same day count as different only when their text differs.
                   If vOldStartingDate & "" <> StartingDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "StartingDate", vOldStartingDate & "", _
                       "Old Starting Date : " & vOldStartingDate & "", StartingDate & "", "New Starting Date : " & StartingDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldEndingDate & "" <> EndingDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "EndingDate", vOldEndingDate & "", _
                       "Old Ending Date : " & vOldEndingDate & "", EndingDate & "", "New Ending Date : " & EndingDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldMinRate <> MinPLRRate Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "MinRate", CStr(vOldMinRate) & "", _
                       "Old Min PLRRate : " & vOldMinRate & "", CStr(MinPLRRate) & "", "New Min PLRRate : " & MinPLRRate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldMaxRate <> MaxPLRRate Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "MaxRate", CStr(vOldMaxRate) & "", _
                       "Old Max PLRRate : " & vOldMaxRate & "", CStr(MaxPLRRate) & "", "New Max PLRRate : " & MaxPLRRate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldEffectiveDate & "" <> EffectiveDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "EffectiveDate", vOldEffectiveDate & "", _
                       "Old Effective Date : " & vOldEffectiveDate & "", EffectiveDate & "", "New Effective Date : " & EffectiveDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldClearDate & "" <> ClearDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "ClearDate", vOldClearDate & "", _
                       "Old Clear Date : " & vOldClearDate & "", ClearDate & "", "New Clear Date : " & ClearDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldCreateDate & "" <> CreateDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "CreateDate", vOldCreateDate & "", _
                       "Old Create Date : " & vOldCreateDate & "", CreateDate & "", "New Create Date : " & CreateDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldOperator <> Operator_Renamed Then
                       bDataChanged = True

                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "Operator", CStr(vOldOperator) & "", _
                       "Old Operator : " & vOldOperator & "", CStr(Operator_Renamed) & "", "New Operator : " & Operator_Renamed & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldSupervisor <> Supervisor Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "Supervisor", CStr(vOldSupervisor) & "", _
                       "Old Supervisor : " & vOldSupervisor & "", CStr(Supervisor) & "", "New Supervisor : " & Supervisor & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldRemarks <> Remarks Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "Remarks", vOldRemarks & "", _
                       "Old Remarks : " & vOldRemarks & "", Remarks & "", "New Remarks : " & Remarks & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldCorrectionOperator <> CorrectionOperator Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "CorrectionOperator", CStr(vOldCorrectionOperator) & "", _
                       "Old Correction Operator : " & vOldCorrectionOperator & "", CStr(CorrectionOperator) & "", "New Correction Operator : " & CorrectionOperator & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldCorrectionSupervisor <> CorrectionSupervisor Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "CorrectionSupervisor", CStr(vOldCorrectionSupervisor) & "", _
                       "Old Correction Supervisor : " & vOldCorrectionSupervisor & "", CStr(CorrectionSupervisor) & "", "New Correction Supervisor : " & CorrectionSupervisor & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldCorrectionDate & "" <> CorrectionDate & "" Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "CorrectionDate", vOldCorrectionDate & "", _
                       "Old Correction Date : " & vOldCorrectionDate & "", CorrectionDate & "", "New Correction Date : " & CorrectionDate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldCorrectionRemark <> CorrectionRemark Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "CorrectionRemark", vOldCorrectionRemark & "", _
                       "Old Correction Remark : " & vOldCorrectionRemark & "", CorrectionRemark & "", "New Correction Remark : " & CorrectionRemark & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   If vOldAuthorised <> Authorised Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "Authorised", CStr(vOldAuthorised) & "", _
                       "Old Authorised : " & vOldAuthorised & "", CStr(Authorised) & "", "New Authorised : " & Authorised & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
                   ' The old value of the "marginRate" column is compared with the marginRate
                   ' property.
                   If vOldLRInterRate <> marginRate Then
                       bDataChanged = True
                       objHist.AddChanges(CorrectedBranchCode, iBatchID, "RepoRate", "marginRate", CStr(vOldLRInterRate) & "", _
                       "Old marginRate : " & vOldLRInterRate & "", CStr(marginRate) & "", "New marginRate : " & marginRate & "", PLRNo, 0, _
                       mvarOld, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
                   End If
               End With
           Catch excep As Exception
               Throw LANVOVEXError(excep, "RecordChanges", g_modName)
           Finally
               ' Releasing objHist here means the next call builds a fresh bChangeHistory, while
               ' iBatchID keeps the batch number.
               objHist = Nothing
               objRunNumbers = Nothing
           End Try
       End Sub
   End Class
