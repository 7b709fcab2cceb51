' Holds one loan rebate record in fields, loads and saves it through dLoanRebate, and posts a
' system-generated, already-authorised voucher for it through bDailyTransactions. GetRecord fills
' rsMain and copies its first row into the properties. InsertUpdateRecord copies the properties
' back into rsMain, adding a blank row for inserts, then saves and reloads them.
' GenerateVoucherForLoanRebate reads BranchCode, CalcDate, Opr, TDBatchNumber and ScrollId from
' the instance, so these must be set or loaded first. The batch and scroll numbers of the first
' posted voucher are kept, so later vouchers on the same instance go into that batch.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports System.Transactions
Public Class bLoanRebate
	Inherits BusinessCommon

	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanRebate"

	Private mvarBranchCode As Int32
	Private mvarAcNo As Double
	Private mvarAcName As String
	''' <summary>
	''' CalcDate, PeriodFrom and PeriodTo are Object so they can hold DBNull.Value for a null
	''' column, and FillRs writes them back unchanged.
	''' </summary>
	Private mvarCalcDate As Object
	Private mvarInterestAmount As Decimal
	Private mvarRebatePer As Decimal
	Private mvarRebateAmount As Decimal
	Private mvarRebateForInst As Int32
	Private mvarODueInst As Int32
	Private mvarPeriodFrom As Object
	Private mvarPeriodTo As Object
	Private mvarOpr As Int32
	Private mVarTDBatchNumber As Int32
	Private mvarScrollId As Int32
	''' <summary>
	''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only row 0 is ever read
	''' or written.
	''' </summary>
	Private rsMain As DataTable

	Property BranchCode() As Int32
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Int32)
			mvarBranchCode = Value
		End Set
	End Property
	Property AcNo() As Double
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Double)
			mvarAcNo = Value
		End Set
	End Property
	Property AcName() As String
		Get
			AcName = mvarAcName
		End Get
		Set(ByVal Value As String)
			mvarAcName = Value
		End Set
	End Property
	Property CalcDate() As Object
		Get
			CalcDate = mvarCalcDate
		End Get
		Set(ByVal Value As Object)
			mvarCalcDate = Value
		End Set
	End Property
	Property InterestAmount() As Decimal
		Get
			InterestAmount = mvarInterestAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarInterestAmount = Value
		End Set
	End Property
	Property RebatePer() As Decimal
		Get
			RebatePer = mvarRebatePer
		End Get
		Set(ByVal Value As Decimal)
			mvarRebatePer = Value
		End Set
	End Property
	Property RebateAmount() As Decimal
		Get
			RebateAmount = mvarRebateAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarRebateAmount = Value
		End Set
	End Property
	Property RebateForInst() As Int32
		Get
			RebateForInst = mvarRebateForInst
		End Get
		Set(ByVal Value As Int32)
			mvarRebateForInst = Value
		End Set
	End Property
	Property ODueInst() As Int32
		Get
			ODueInst = mvarODueInst
		End Get
		Set(ByVal Value As Int32)
			mvarODueInst = Value
		End Set
	End Property
	Property PeriodFrom() As Object
		Get
			PeriodFrom = mvarPeriodFrom
		End Get
		Set(ByVal Value As Object)
			mvarPeriodFrom = Value
		End Set
	End Property
	Property PeriodTo() As Object
		Get
			PeriodTo = mvarPeriodTo
		End Get
		Set(ByVal Value As Object)
			mvarPeriodTo = Value
		End Set
	End Property
	Property Opr() As Int32
		Get
			Opr = mvarOpr
		End Get
		Set(ByVal Value As Int32)
			mvarOpr = Value
		End Set
	End Property
	Public Property TDBatchNumber As Integer
		Get
			TDBatchNumber = mVarTDBatchNumber
		End Get
		Set(value As Integer)
			mVarTDBatchNumber = value
		End Set
	End Property
	Public Property ScrollId As Integer
		Get
			ScrollId = mvarScrollId
		End Get
		Set(value As Integer)
			mvarScrollId = value
		End Set
	End Property
	''' <summary>
	''' Needs at least one row in rsMain, or Rows(0) throws; GetRecord checks the count before
	''' calling it. Null numeric columns become 0, a null AcName becomes "", and null date columns
	''' stay DBNull.
	''' </summary>
	Private Sub FillProperties()
		With rsMain
			BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
			AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
			AcName = IIf(IsDBNull(.Rows(0)("AcName")), "", .Rows(0)("AcName"))
			CalcDate = IIf(IsDBNull(.Rows(0)("CalcDate")), DBNull.Value, .Rows(0)("CalcDate"))
			InterestAmount = IIf(IsDBNull(.Rows(0)("InterestAmount")), 0, .Rows(0)("InterestAmount"))
			RebatePer = IIf(IsDBNull(.Rows(0)("RebatePer")), 0, .Rows(0)("RebatePer"))
			RebateAmount = IIf(IsDBNull(.Rows(0)("RebateAmount")), 0, .Rows(0)("RebateAmount"))
			RebateForInst = IIf(IsDBNull(.Rows(0)("RebateForInst")), 0, .Rows(0)("RebateForInst"))
			ODueInst = IIf(IsDBNull(.Rows(0)("ODueInst")), 0, .Rows(0)("ODueInst"))
			PeriodFrom = IIf(IsDBNull(.Rows(0)("PeriodFrom")), DBNull.Value, .Rows(0)("PeriodFrom"))
			PeriodTo = IIf(IsDBNull(.Rows(0)("PeriodTo")), DBNull.Value, .Rows(0)("PeriodTo"))
			Opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr"))
		End With
	End Sub
	''' <summary>
	''' Reverse of FillProperties: a zero amount or count and an empty AcName are stored as DBNull,
	''' so a rebate of 0 is saved as null and reads back as 0. BranchCode, AcNo and Opr are written
	''' as they are, even when 0. Needs a row in rsMain, which in update mode must come from an
	''' earlier GetRecord.
	''' </summary>
	Private Sub FillRs()
		With rsMain
			.Rows(0)("BranchCode") = BranchCode
			.Rows(0)("AcNo") = AcNo
			.Rows(0)("AcName") = IIf(AcName = "", DBNull.Value, AcName)
			.Rows(0)("CalcDate") = CalcDate
			.Rows(0)("InterestAmount") = IIf(InterestAmount = 0, DBNull.Value, InterestAmount)
			.Rows(0)("RebatePer") = IIf(RebatePer = 0, DBNull.Value, RebatePer)
			.Rows(0)("RebateAmount") = IIf(RebateAmount = 0, DBNull.Value, RebateAmount)
			.Rows(0)("RebateForInst") = IIf(RebateForInst = 0, DBNull.Value, RebateForInst)
			.Rows(0)("ODueInst") = IIf(ODueInst = 0, DBNull.Value, ODueInst)
			.Rows(0)("PeriodFrom") = PeriodFrom
			.Rows(0)("PeriodTo") = PeriodTo
			.Rows(0)("Opr") = Opr
		End With
	End Sub
	''' <summary>
	''' Returns False, the function's default, when no row matches; rsMain is then the empty table
	''' and the properties keep their old values. Errors are rethrown through LANVOVEXError with the
	''' method and module names.
	''' </summary>
	Public Function GetRecord(ByVal mBranchCode As Integer, ByVal mAcno As Double, ByVal mCalcdate As Object, Optional ByVal sQuery As Object = Nothing) As Boolean
		Dim mdLoanRebate As dLoanRebate
		Try
			mdLoanRebate = New dLoanRebate
			rsMain = mdLoanRebate.GetRecord(mBranchCode, mAcno, mCalcdate, sQuery)
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecord = True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", g_modName)
		Finally
			mdLoanRebate = Nothing
		End Try
	End Function
	''' <summary>
	''' In update mode nothing is fetched here, so the row saved is whatever the last GetRecord left
	''' in rsMain. After the save, the properties are reloaded from rsMain, with nulls turned back
	''' into 0 or "".
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Try
			Dim mdLoanRebate As New dLoanRebate
			Dim mNewRow As DataRow
			If UpdateMode = DataUpdateEnum.Insert Then
				' The condition 1=2 matches no rows, so this only brings back the table's columns;
				' GetRecord returns False here and the result is ignored.
				GetRecord(mvarBranchCode, mvarAcNo, mvarCalcDate, dbHelper.GetSelectQuery(TableNames.LoanRebate) & " where 1=2")
				mNewRow = rsMain.NewRow
				rsMain.Rows.Add(mNewRow)
			End If
			FillRs()
			InsertUpdateRecord = mdLoanRebate.InsertUpdateRecord(rsMain)
			FillProperties()
			mdLoanRebate = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
		End Try
	End Function
	''' <summary>
	''' mCrDR is passed straight to CrDr. The voucher is dated CalcDate, not today, and is marked
	''' authorised at once, with the rebate's operator as both operator and supervisor.
	''' </summary>
	Public Function GenerateVoucherForLoanRebate(ByVal mAcno As Double, ByVal mAmount As Double, ByVal mUserId As Integer, _
												 ByVal mTerminalId As Integer, ByVal mCrDR As Integer, ByVal mParticulars As String, Optional ByVal mIsPayOrder As Boolean = False, _
												 Optional ByVal mActualAcno As Long = 0, Optional ByVal mActualAcName As String = "") As Boolean
		Try
			Dim mdaily As bDailyTransactions
			mdaily = New bDailyTransactions
			With mdaily
				.InitTrn()
				.AcNo = mAcno
				.Amount = mAmount
				.BranchCode = mvarBranchCode
				.TrnDate = mvarCalcDate
				.CrDr = mCrDR
				.AcType = gAccountType(mAcno)
				.TrnType = ModuleTypesEnum.LoanModule
				.Particulars = mParticulars
				.EntryNode = mTerminalId
				.Authorised = 1
				.OperatorID = mvarOpr
				.Supervisor = mvarOpr
				.AuthorisationNode = mTerminalId
				.AuthorisationTime = Now
				.LedgerNumber = .Accounts.Ledger
				.VoucherNumber = VoucherNumbers.LoanRebate
				.VoucherTakenFrom = ModuleTypesEnum.ControlRoom
				.VoucherType = VoucherTypesEnum.LoanRebate
				.TrnProcessType = TransProcessEnum.Individual_Transaction
				.DepositNumber = 0
				.SystemGenerated = 1
				' Only when the account loads and is a GL/PL account of liability nature does the
				' voucher become a PayOrder with remittance details filled in; in every other case
				' it stays a LoanRebate voucher.
				If mIsPayOrder Then
					If .Accounts.GetRecord(mAcno, Nothing, Nothing, , True, True) Then
						If .Accounts.BaseType = AccountTypeEnum.GLPL Then
							If .Accounts.GLPL.AccountNature = GLAccountNatureEnum.Liability Then
								.VoucherType = VoucherTypesEnum.PayOrder
								If .RemitDetails Is Nothing Then
									.RemitDetails = New bTrnRemitDetails()
								End If
								.RemitDetails.SUBTRCODE = "BC"
								.RemitDetails.RemmiterName = mActualAcName
								.RemitDetails.Favouring = mActualAcName
								.RemitDetails.BCRemarks = mActualAcno
								.RemitDetails.BCRemarks = mParticulars
								.RemitDetails.AuthoriseSign1 = mvarOpr
								.RemitDetails.AuthoriseSign2 = mvarOpr
								.RemitDetails.Commission = 0
							End If
						End If
					End If
				End If
				' A nonzero batch number means an earlier voucher from this instance, or from the
				' caller, has already opened a batch, so this voucher joins it with the stored
				' scroll id.
				If mVarTDBatchNumber <> 0 Then
					.TDBatchNumber = mVarTDBatchNumber
					.ScrollID = mvarScrollId
				End If
				' A failed insert returns False without throwing.
				If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
					' For the first voucher, keep the batch and scroll numbers read back after the
					' insert. For example, if the first call posts into batch 57 with scroll 12, a
					' second call on the same instance sets TDBatchNumber 57 and ScrollID 12
					' before inserting.
					If mVarTDBatchNumber = 0 Then
						mvarScrollId = .ScrollID
						mVarTDBatchNumber = .TDBatchNumber
					End If
					GenerateVoucherForLoanRebate = True
				End If
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateVoucherForLoanRebate", g_modName)
		Finally
		End Try
	End Function
End Class
