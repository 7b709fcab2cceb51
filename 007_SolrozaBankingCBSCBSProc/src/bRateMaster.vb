' Holds one account's rate settings as properties: credit, penal, against-clearing, five debit
' amount/rate pairs, dates and user fields. It copies them to and from row 0 of a DataTable
' supplied by dRateMaster. GetRecord loads the table and fills the properties through
' FillProperties. InsertUpdateRecord goes the other way: FillRs writes the properties into the
' row, RecordChanges logs a correction update through bChangeHistory, dRateMaster saves the table,
' and the properties are reloaded from the saved row. rsMain is the state shared by these calls,
' so an update edits whatever row an earlier GetRecord or insert left in it.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bRateMaster
	Inherits BusinessCommon

	Private mvarBranchCode As Integer 'Local copy
	Private mvarAcno As Double 'Local copy
	''' <summary>
	''' Dates are held as Object so a missing date can stay DBNull through a load and a save.
	''' FillProperties keeps DBNull and FillRs writes the value back unchanged.
	''' </summary>
	Private mvarAdditionDate As Object 'Local copy
	Private mvarEffectiveDate As Object 'Local copy
	Private mvarExpiredDate As Object 'Local copy
	Private mvarCreditRate As Decimal 'Local copy
	Private mvarPenalRate As Decimal 'Local copy
	Private mvarAgainstClearingRate As Decimal 'Local copy
	Private mvarMultipleRate As Short 'Local copy
	Private mvarDebitAmount1 As Decimal 'Local copy
	Private mvarDebitRate1 As Decimal 'Local copy
	Private mvarDebitAmount2 As Decimal 'Local copy
	Private mvarDebitRate2 As Decimal 'Local copy
	Private mvarDebitAmount3 As Decimal 'Local copy
	Private mvarDebitRate3 As Decimal 'Local copy
	Private mvarDebitAmount4 As Decimal 'Local copy
	Private mvarDebitRate4 As Decimal 'Local copy
	Private mvarDebitAmount5 As Decimal 'Local copy
	Private mvarDebitRate5 As Decimal 'Local copy
	Private mvarSupervisor As Integer 'Local copy
	Private mvarOperator As Integer 'Local copy
	Private mvarAuthorised As Short 'Local copy
	Private mvarAuto As Integer 'Local copy

	''' <summary>
	''' Read only by RecordChanges. It is separate from the mode passed to InsertUpdateRecord, so a
	''' caller wanting a logged update sets both.
	''' </summary>
	Public AddEdit As EnumClass.DataUpdateEnum
	''' <summary>
	''' Zero means no correction batch, and then no change history is written.
	''' </summary>
	Public CorrectionBatchNumber As Integer

	''' <summary>
	''' Table returned by dRateMaster, replaced on each GetRecord. Only its row 0 is ever read into
	''' or written from the properties.
	''' </summary>
	Private rsMain As DataTable


	''' <summary>
	''' Module name passed with every LANVOVEXError so wrapped errors show where they came from.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRateMaster"
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal value As Integer)
			mvarBranchCode = value
		End Set
	End Property
	Public Property Acno() As Double
		Get
			Acno = mvarAcno
		End Get
		Set(ByVal value As Double)
			mvarAcno = value
		End Set
	End Property
	Public Property AdditionDate() As Object
		Get
			AdditionDate = mvarAdditionDate
		End Get
		Set(ByVal value As Object)
			mvarAdditionDate = value
		End Set
	End Property
	Public Property EffectiveDate() As Object
		Get
			EffectiveDate = mvarEffectiveDate
		End Get
		Set(ByVal value As Object)
			mvarEffectiveDate = value
		End Set
	End Property
	Public Property ExpiredDate() As Object
		Get
			ExpiredDate = mvarExpiredDate
		End Get
		Set(ByVal value As Object)
			mvarExpiredDate = value
		End Set
	End Property
	Public Property CreditRate() As Decimal
		Get
			CreditRate = mvarCreditRate
		End Get
		Set(ByVal value As Decimal)
			mvarCreditRate = value
		End Set
	End Property
	Public Property PenalRate() As Decimal
		Get
			PenalRate = mvarPenalRate
		End Get
		Set(ByVal value As Decimal)
			mvarPenalRate = value
		End Set
	End Property
	Public Property AgainstClearingRate() As Decimal
		Get
			AgainstClearingRate = mvarAgainstClearingRate
		End Get
		Set(ByVal value As Decimal)
			mvarAgainstClearingRate = value
		End Set
	End Property
	Public Property MultipleRate() As Short
		Get
			MultipleRate = mvarMultipleRate
		End Get
		Set(ByVal value As Short)
			mvarMultipleRate = value
		End Set
	End Property
	Public Property DebitAmount1() As Decimal
		Get
			DebitAmount1 = mvarDebitAmount1
		End Get
		Set(ByVal value As Decimal)
			mvarDebitAmount1 = value
		End Set
	End Property
	Public Property DebitRate1() As Decimal
		Get
			DebitRate1 = mvarDebitRate1
		End Get
		Set(ByVal value As Decimal)
			mvarDebitRate1 = value
		End Set
	End Property
	Public Property DebitAmount2() As Decimal
		Get
			DebitAmount2 = mvarDebitAmount2
		End Get
		Set(ByVal value As Decimal)
			mvarDebitAmount2 = value
		End Set
	End Property
	Public Property DebitRate2() As Decimal
		Get
			DebitRate2 = mvarDebitRate2
		End Get
		Set(ByVal value As Decimal)
			mvarDebitRate2 = value
		End Set
	End Property
	Public Property DebitAmount3() As Decimal
		Get
			DebitAmount3 = mvarDebitAmount3
		End Get
		Set(ByVal value As Decimal)
			mvarDebitAmount3 = value
		End Set
	End Property
	Public Property DebitRate3() As Decimal
		Get
			DebitRate3 = mvarDebitRate3
		End Get
		Set(ByVal value As Decimal)
			mvarDebitRate3 = value
		End Set
	End Property
	Public Property DebitAmount4() As Decimal
		Get
			DebitAmount4 = mvarDebitAmount4
		End Get
		Set(ByVal value As Decimal)
			mvarDebitAmount4 = value
		End Set
	End Property
	Public Property DebitRate4() As Decimal
		Get
			DebitRate4 = mvarDebitRate4
		End Get
		Set(ByVal value As Decimal)
			mvarDebitRate4 = value
		End Set
	End Property
	Public Property DebitAmount5() As Decimal
		Get
			DebitAmount5 = mvarDebitAmount5
		End Get
		Set(ByVal value As Decimal)
			mvarDebitAmount5 = value
		End Set
	End Property
	Public Property DebitRate5() As Decimal
		Get
			DebitRate5 = mvarDebitRate5
		End Get
		Set(ByVal value As Decimal)
			mvarDebitRate5 = value
		End Set
	End Property
	Public Property Supervisor() As Integer
		Get
			Supervisor = mvarSupervisor
		End Get
		Set(ByVal value As Integer)
			mvarSupervisor = value
		End Set
	End Property
	Public Property Operator_Renamed() As Integer
		Get
			Operator_Renamed = mvarOperator
		End Get
		Set(ByVal value As Integer)
			mvarOperator = value
		End Set
	End Property
	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal value As Short)
			mvarAuthorised = value
		End Set
	End Property
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal value As Integer)
			mvarAuto = value
		End Set
	End Property
	Private Sub FillProperties()
		Try
			' At least one row must be loaded; an empty table fails here and the error
			' surfaces wrapped by LANVOVEXError.
			Dim rsTmp As DataRow = rsMain.Rows(0)
			With rsMain
				' Null numeric columns load as 0, which FillRs later turns back into DBNull. A
				' value the conversion cannot handle makes the cast throw, and the error is
				' wrapped below.
				BranchCode = CInt(IIf(IsDBNull(rsTmp("BranchCode")), 0, rsTmp("BranchCode")))
				Acno = CDbl(IIf(IsDBNull(rsTmp("Acno")), 0, rsTmp("Acno")))
				' Dates are not converted, so the property holds either the column's value or
				' DBNull.
				AdditionDate = IIf(IsDBNull(rsTmp("AdditionDate")), System.DBNull.Value, rsTmp("AdditionDate"))
				EffectiveDate = IIf(IsDBNull(rsTmp("EffectiveDate")), System.DBNull.Value, rsTmp("EffectiveDate"))
				ExpiredDate = IIf(IsDBNull(rsTmp("ExpiredDate")), System.DBNull.Value, rsTmp("ExpiredDate"))
				CreditRate = CDec(IIf(IsDBNull(rsTmp("CreditRate")), 0, rsTmp("CreditRate")))
				PenalRate = CDec(IIf(IsDBNull(rsTmp("PenalRate")), 0, rsTmp("PenalRate")))
				AgainstClearingRate = CDec(IIf(IsDBNull(rsTmp("AgainstClearingRate")), 0, rsTmp("AgainstClearingRate")))
				MultipleRate = CShort(IIf(IsDBNull(rsTmp("MultipleRate")), 0, rsTmp("MultipleRate")))
				DebitAmount1 = CDec(IIf(IsDBNull(rsTmp("DebitAmount1")), 0, rsTmp("DebitAmount1")))
				DebitRate1 = CDec(IIf(IsDBNull(rsTmp("DebitRate1")), 0, rsTmp("DebitRate1")))
				DebitAmount2 = CDec(IIf(IsDBNull(rsTmp("DebitAmount2")), 0, rsTmp("DebitAmount2")))
				DebitRate2 = CDec(IIf(IsDBNull(rsTmp("DebitRate2")), 0, rsTmp("DebitRate2")))
				DebitAmount3 = CDec(IIf(IsDBNull(rsTmp("DebitAmount3")), 0, rsTmp("DebitAmount3")))
				DebitRate3 = CDec(IIf(IsDBNull(rsTmp("DebitRate3")), 0, rsTmp("DebitRate3")))
				DebitAmount4 = CDec(IIf(IsDBNull(rsTmp("DebitAmount4")), 0, rsTmp("DebitAmount4")))
				DebitRate4 = CDec(IIf(IsDBNull(rsTmp("DebitRate4")), 0, rsTmp("DebitRate4")))
				DebitAmount5 = CDec(IIf(IsDBNull(rsTmp("DebitAmount5")), 0, rsTmp("DebitAmount5")))
				DebitRate5 = CDec(IIf(IsDBNull(rsTmp("DebitRate5")), 0, rsTmp("DebitRate5")))
				Supervisor = CInt(IIf(IsDBNull(rsTmp("Supervisor")), 0, rsTmp("Supervisor")))
				Operator_Renamed = CInt(IIf(IsDBNull(rsTmp("Operator")), 0, rsTmp("Operator")))
				Authorised = CShort(IIf(IsDBNull(rsTmp("Authorised")), 0, rsTmp("Authorised")))
				' Auto is loaded here but FillRs never writes it, so its column keeps whatever
				' value the row already holds.
				Auto_Renamed = CInt(IIf(IsDBNull(rsTmp("Auto")), 0, rsTmp("Auto")))
			End With
		Catch excp As Exception
			' Failures are rethrown through LANVOVEXError, tagged with the method and module
			' names.
			Throw LANVOVEXError(excp, "FillProperties", g_modName)
		End Try
	End Sub
	''' <summary>
	''' Inverse of FillProperties: copies the properties into row 0, storing any zero numeric as
	''' DBNull. A zero and a null therefore both save as null. For example, CreditRate 0 is written
	''' as DBNull and reads back as 0.
	''' </summary>
	Private Sub FillRs()
		Try
			Dim rsTmp As DataRow = rsMain.Rows(0)
			With rsMain
				rsTmp("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
				rsTmp("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
				' Dates go back exactly as held, DBNull included, with no zero check.
				rsTmp("AdditionDate") = AdditionDate
				rsTmp("EffectiveDate") = EffectiveDate
				rsTmp("ExpiredDate") = ExpiredDate
				rsTmp("CreditRate") = IIf(CreditRate = 0, System.DBNull.Value, CreditRate)
				rsTmp("PenalRate") = IIf(PenalRate = 0, System.DBNull.Value, PenalRate)
				rsTmp("AgainstClearingRate") = IIf(AgainstClearingRate = 0, System.DBNull.Value, AgainstClearingRate)
				rsTmp("MultipleRate") = IIf(MultipleRate = 0, System.DBNull.Value, MultipleRate)
				rsTmp("DebitAmount1") = IIf(DebitAmount1 = 0, System.DBNull.Value, DebitAmount1)
				rsTmp("DebitRate1") = IIf(DebitRate1 = 0, System.DBNull.Value, DebitRate1)
				rsTmp("DebitAmount2") = IIf(DebitAmount2 = 0, System.DBNull.Value, DebitAmount2)
				rsTmp("DebitRate2") = IIf(DebitRate2 = 0, System.DBNull.Value, DebitRate2)
				rsTmp("DebitAmount3") = IIf(DebitAmount3 = 0, System.DBNull.Value, DebitAmount3)
				rsTmp("DebitRate3") = IIf(DebitRate3 = 0, System.DBNull.Value, DebitRate3)
				rsTmp("DebitAmount4") = IIf(DebitAmount4 = 0, System.DBNull.Value, DebitAmount4)
				rsTmp("DebitRate4") = IIf(DebitRate4 = 0, System.DBNull.Value, DebitRate4)
				rsTmp("DebitAmount5") = IIf(DebitAmount5 = 0, System.DBNull.Value, DebitAmount5)
				rsTmp("DebitRate5") = IIf(DebitRate5 = 0, System.DBNull.Value, DebitRate5)
				rsTmp("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
				rsTmp("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
				rsTmp("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
			End With
		Catch excp As Exception
			Throw LANVOVEXError(excp, "FillRs", g_modName)
		End Try
	End Sub
	Private Sub RecordChanges()
		Try
			' History is kept only for updates that belong to a correction batch. Inserts, and
			' updates with CorrectionBatchNumber 0, skip it.
			If AddEdit = EnumClass.DataUpdateEnum.Update And Not (CorrectionBatchNumber = 0) Then
				Dim obj As New bChangeHistory
				Dim result As Integer
				' rsMain is passed after FillRs has written the pending values but before the data
				' layer saves them, which is why InsertUpdateRecord calls this between the two.
				' The working date comes from FetchWorkingDate for the record's branch, and the
				' returned integer is not used.
				result = obj.RecordChanges(mvarBranchCode, mvarAcno, 0, CorrectionBatchNumber, FetchWorkingDate(mvarBranchCode), 0, 0, EnumClass.TableNumberEnum.tblRateMaster, rsMain)
				obj = Nothing
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "RecordChanges", g_modName)
		End Try
	End Sub
	''' <summary>
	''' Loads the rate row for AccountID and fills the properties from it, returning True. When no
	''' row comes back, the properties are left as they were, rsMain holds the empty table, and the
	''' function returns the default False.
	''' </summary>
	Public Function GetRecord(ByRef AccountID As Double) As Boolean
		Try
			Dim clsObj As New dRateMaster
			rsMain = clsObj.GetRecord(AccountID, Nothing)
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				clsObj = Nothing
				Return True
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecord", g_modName)
		End Try
	End Function
	''' <summary>
	''' Writes the properties to the data layer as an insert or an update and returns dRateMaster's
	''' Boolean result.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		Try
			Dim obj As New dRateMaster
			Dim rsTmp As DataRow
			Dim result As Boolean
			Dim CurrentMode As EnumClass.DataUpdateEnum = UpdateMode
			' With no loaded table there is no row to update, so the call becomes an insert
			' whatever UpdateMode says.
			If rsMain Is Nothing Then
				rsMain = New DataTable
				CurrentMode = EnumClass.DataUpdateEnum.Insert
			End If
			If CurrentMode = EnumClass.DataUpdateEnum.Insert Then
				' GetRecord swaps in the data layer's table for Acno so the new row gets its
				' columns. If a row for Acno already exists, FillProperties inside GetRecord also
				' copies that row's values into the properties before FillRs runs.
				GetRecord(Acno)
			End If
			If CurrentMode = EnumClass.DataUpdateEnum.Insert Then
				' When GetRecord found no row, this added row becomes Rows(0), which is the row
				' FillRs writes.
				rsTmp = rsMain.NewRow()
				rsMain.Rows.Add(rsTmp)
			Else
				rsTmp = rsMain.Rows(0)
			End If
			' The properties must be in the row before RecordChanges sees the table and before the
			' save sends it.
			FillRs()
			'Call Record Changes
			RecordChanges()
			result = obj.InsertUpdateRecord(rsMain)
			' Reloads the properties from row 0 after saving, so values stored as DBNull come back
			' as 0.
			FillProperties()
			obj = Nothing
			Return result
		Catch excp As Exception
			Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
		End Try
	End Function
End Class
