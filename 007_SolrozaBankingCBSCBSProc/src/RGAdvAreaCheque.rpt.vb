' Holds one advance-cheque record for business callers. GetRecord loads a row from
' CBSData.dAdvancesCheques into rsMain and copies row 0 into the properties. InsertUpdateRecord
' copies the properties back into row 0 and hands the whole table to the same data class. IsValid
' checks the properties against accounts, clearing banks, clearing branches and cheque books, and
' collects the messages in ErrorStr. InsertUpdateRecord does not call IsValid itself. Exceptions
' in the data and validation methods are rethrown through LANVOVEXError, tagged with the method
' name and gModuleName.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bAdvanceCheques
	Inherits BusinessCommon

	''' <summary>
	''' Module tag passed to LANVOVEXError so rethrown exceptions name this class.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAdvanceCheques"
	Private mvarBranchCode As Integer
	Private mvarAcno As Double
	''' <summary>
	''' Object rather than Date so it can carry DBNull.Value, which FillProperties stores for a null
	''' column and FillRs writes back unchanged.
	''' </summary>
	Private mvarTrnDate As Object
	Private mvarChequeNo As Integer
	Private mvarAmount As Decimal
	Private mvarClgBankCode As Integer
	Private mvarClgBranchCode As Integer
	Private mvarTrnType As Short
	Private mvarStatus As Short
	Private mvarRemarks As String
	Private mvarDebitAccount As Double
	Private mvarClearingtype As Short
	''' <summary>
	''' Holds '|'-separated messages after a failed IsValid or a duplicate insert; after a passing
	''' IsValid it holds the '^'-joined names instead.
	''' </summary>
	Public ErrorStr As String

	''' <summary>
	''' Table returned by the data layer; row 0 is the record that FillProperties reads and FillRs
	''' writes.
	''' </summary>
	Private rsMain As DataTable
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property

	Public Property Acno() As Double
		Get
			Acno = mvarAcno
		End Get
		Set(ByVal Value As Double)
			mvarAcno = Value
		End Set
	End Property

	Public Property TrnDate() As Object
		Get
			TrnDate = mvarTrnDate
		End Get
		Set(ByVal Value As Object)
			mvarTrnDate = Value
		End Set
	End Property

	Public Property ChequeNo() As Integer
		Get
			ChequeNo = mvarChequeNo
		End Get
		Set(ByVal Value As Integer)
			mvarChequeNo = Value
		End Set
	End Property

	Public Property Amount() As Decimal
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarAmount = Value
		End Set
	End Property

	Public Property ClgBankCode() As Integer
		Get
			ClgBankCode = mvarClgBankCode
		End Get
		Set(ByVal Value As Integer)
			mvarClgBankCode = Value
		End Set
	End Property

	Public Property ClgBranchCode() As Integer
		Get
			ClgBranchCode = mvarClgBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarClgBranchCode = Value
		End Set
	End Property

	Public Property TrnType() As Short
		Get
			TrnType = mvarTrnType
		End Get
		Set(ByVal Value As Short)
			mvarTrnType = Value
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

	Public Property Remarks() As String
		Get
			Remarks = mvarRemarks
		End Get
		Set(ByVal Value As String)
			mvarRemarks = Value
		End Set
	End Property

	Public Property DebitAccount() As Double
		Get
			DebitAccount = mvarDebitAccount
		End Get
		Set(ByVal Value As Double)
			mvarDebitAccount = Value
		End Set
	End Property

	Public Property ClearingType() As Short
		Get
			ClearingType = mvarClearingtype
		End Get
		Set(ByVal Value As Short)
			mvarClearingtype = Value
		End Set
	End Property

	''' <summary>
	''' Turns DBNull into 0 for numbers, "" for Remarks and DBNull.Value for TrnDate. It throws if
	''' rsMain has no rows, so callers check the row count first.
	''' </summary>
	Private Sub FillProperties()
		With rsMain

			BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))

			Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))

			TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))

			ChequeNo = IIf(IsDBNull(.Rows(0).Item("ChequeNo")), 0, .Rows(0).Item("ChequeNo"))

			Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))

			ClgBankCode = IIf(IsDBNull(.Rows(0).Item("ClgBankCode")), 0, .Rows(0).Item("ClgBankCode"))

			ClgBranchCode = IIf(IsDBNull(.Rows(0).Item("ClgBranchCode")), 0, .Rows(0).Item("ClgBranchCode"))

			TrnType = IIf(IsDBNull(.Rows(0).Item("TrnType")), 0, .Rows(0).Item("TrnType"))

			Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))

			Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))

			DebitAccount = IIf(IsDBNull(.Rows(0).Item("DebitAccount")), 0, .Rows(0).Item("DebitAccount"))

			ClearingType = IIf(IsDBNull(.Rows(0).Item("ClearingType")), 0, .Rows(0).Item("ClearingType"))

		End With
	End Sub

	''' <summary>
	''' Reverse of FillProperties: zero codes, account numbers, amount, status and debit account,
	''' and an empty Remarks, are stored as DBNull. A null column that was read as 0 therefore goes
	''' back out as null. Only row 0 is written.
	''' </summary>
	Private Sub FillRs()
		With rsMain
			.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
			.Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
			.Rows(0).Item("TrnDate") = TrnDate
			.Rows(0).Item("ChequeNo") = IIf(ChequeNo = 0, System.DBNull.Value, ChequeNo)
			.Rows(0).Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
			.Rows(0).Item("ClgBankCode") = IIf(ClgBankCode = 0, System.DBNull.Value, ClgBankCode)
			.Rows(0).Item("ClgBranchCode") = IIf(ClgBranchCode = 0, System.DBNull.Value, ClgBranchCode)
			.Rows(0).Item("TrnType") = IIf(IsDBNull(TrnType), 0, TrnType)
			.Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
			.Rows(0).Item("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
			.Rows(0).Item("DebitAccount") = IIf(DebitAccount = 0, System.DBNull.Value, DebitAccount)
			.Rows(0).Item("ClearingType") = IIf(ClearingType = 0, System.DBNull.Value, ClearingType)
		End With
	End Sub

	''' <summary>
	''' Returns True only when the data layer finds a row; otherwise the default False is returned.
	''' In that case rsMain is still replaced by the empty table, which InsertUpdateRecord then uses
	''' to create its new row.
	''' </summary>
	Public Function GetRecord(ByRef Acno As Double, ByRef TrnDate As Object, ByRef ChequeNo As Integer) As Boolean

		Try
			Dim obj As New CBSData.dAdvancesCheques
			rsMain = obj.GetRecord(Acno, TrnDate, ChequeNo)
			' Row count used as a Boolean: any nonzero count is True.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecord = True
			End If
			obj = Nothing
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function

	Public Function GetListByTrnType(ByRef Acno As Double, ByRef TrnType As Short) As DataTable

		Try
               ' A fresh data object is made per call, and its table is returned directly.
               Return (New CBSData.dAdvancesCheques).GetListByTrnType(Acno, TrnType)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListByTrnType", gModuleName)
		End Try
	End Function

	''' <summary>
	''' In update mode FillRs writes into row 0 of rsMain, so a successful GetRecord must come
	''' first. Otherwise the row access throws and the exception is rethrown through LANVOVEXError.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Try
			Dim obj As New CBSData.dAdvancesCheques
			Dim rs As DataTable
			Dim nrow As DataRow
			If rsMain Is Nothing Then rsMain = New DataTable

			If UpdateMode = DataUpdateEnum.Insert Then
				' The result is ignored; the call reloads rsMain from the data layer so that the
				' new row below takes that table's columns. If a row is found, FillProperties also
				' overwrites the properties with it.
				GetRecord(Acno, TrnDate, ChequeNo)
				' Duplicate check by account and cheque number only; the date is not passed, so a
				' cheque already recorded on any date blocks the insert. The message is formatted
				' with ChequeNo and appended to ErrorStr.
				rs = obj.GetRecordByCheqNo(Acno, ChequeNo)
				If rs.Rows.Count Then
					ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0001"), ChequeNo) & "|"
					InsertUpdateRecord = False
					Exit Function
				Else
					' The new row is appended to the table. FillRs writes row 0, which is this new
					' row when GetRecord found nothing.
					nrow = rsMain.NewRow
					rsMain.Rows.Add(nrow)
				End If
			End If
			Call FillRs()
			' Returns whatever the data layer reports for the whole table.
			InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
			Exit Function
		Catch ex As Exception

			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function

	Public Function IsValid() As Boolean
		' Collects display names joined by '^'. A valid TrnType 1 entry ends as
		' "AccName^BankName^BranchName", and a TrnType 2 entry as "AccName^DebitName".
		Dim accNme As String = ""
		' Cleared on entry, so messages from an earlier call or a rejected insert are dropped.
		ErrorStr = ""
		Try
			' Every check below runs even after a failure, so ErrorStr lists all problems at once.
			IsValid = True

			Dim obj As New bAccounts

			If Acno = 0 Then
				ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0002") & "|"
				IsValid = False
			End If
			If Acno > 0 Then
				If Not obj.GetRecord(Acno) Then
					ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0003") & "|"
					IsValid = False
				Else
					accNme = obj.Name & "^"
					' Status values 9 and 2 each reject the account with their own message; any
					' other value passes.
					Select Case Val(obj.Status)
						Case 9
							ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0004") & "|"
							IsValid = False
						Case 2
							ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0005") & "|"
							IsValid = False
					End Select
				End If
			End If

			If ChequeNo = 0 Then
				ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0006") & "|"
				IsValid = False
			End If

			If Amount = 0 Then
				ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0007") & "|"
				IsValid = False
			End If

			If IsDateNull(TrnDate) Then
				ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0008") & "|"
				IsValid = False
			End If

			' TrnType 1 needs a clearing bank and branch; TrnType 2 needs a debit account and a
			' usable cheque. Any other value skips both blocks.
			If TrnType = 1 Then

				If ClgBankCode = 0 Then
					ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0009") & "|"
					IsValid = False
				End If

				If ClgBranchCode = 0 Then
					ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0010") & "|"
					IsValid = False
				End If


				If Val(ClgBankCode) > 0 Then
					Dim objClrBnks As New bClearingBanks
					' Clearing banks are looked up within the city of this record's branch, via
					' getBranchCityId.
					If Not objClrBnks.GetRecord(getBranchCityId(mvarBranchCode), ClgBankCode) Then
						ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0011") & "|"
						IsValid = False
					Else
						accNme &= objClrBnks.Name & "^"
					End If
				End If

				' The branch lookup also needs a bank code. A missing bank therefore yields only
				' the bank messages, not a branch-not-found one.
				If Val(ClgBranchCode) > 0 And Val(ClgBankCode) > 0 Then
					Dim objClrBrnch As New bClearingBranches
					If Not objClrBrnch.GetRecord(getBranchCityId(mvarBranchCode), ClgBankCode, ClgBranchCode) Then
						ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0012") & "|"
						IsValid = False
					Else
						accNme &= objClrBrnch.Name
					End If
				End If
			End If

			If TrnType = 2 Then

				If Val(DebitAccount) = 0 Then
					ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0013") & "|"
					IsValid = False
				End If

				' Debit and credit account may not be the same. With both at 0, this message fires
				' alongside the two missing-account messages.
				If Val(DebitAccount) = Val(Acno) Then
					ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0014") & "|"
					IsValid = False
				End If

				If DebitAccount > 0 Then

					obj = New bAccounts
					If Not obj.GetRecord(DebitAccount) Then
						ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0015") & "|"
						IsValid = False
					Else
						accNme &= obj.Name
						Select Case Val(obj.Status)
							Case 9
								ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0016") & "|"
								IsValid = False
							Case 2
								ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0017") & "|"
								IsValid = False
						End Select
					End If

					Dim objChqBk As New bChequeBook

					' The cheque number must belong to a cheque book of the debit account at
					' BranchCode; otherwise Msg0021 is added.
					If objChqBk.GetRecordForTransaction(BranchCode, DebitAccount, ChequeNo, "") Then
						Select Case objChqBk.Status(ChequeNo)
							Case ChequeBookStatusEnum.ChequeLost
								ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0018") & "|"
								IsValid = False
							Case ChequeBookStatusEnum.ChequePosted
								ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0019") & "|"
								IsValid = False
							' Empty cases accept issued, verifying and received cheques. Lost and
							' posted cheques get their own messages, and every other status gets a
							' generic one.
							Case ChequeBookStatusEnum.ChequeIssued
							Case ChequeBookStatusEnum.ChequeVerifying
							Case ChequeBookStatusEnum.ChequeReceived
							Case Else
								IsValid = False
								ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0020") & "|"
						End Select
					Else
						ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0021") & "|"
						IsValid = False
					End If
				End If
			End If

			' On success ErrorStr is reused to carry the collected names instead of messages.
			If IsValid Then ErrorStr = accNme

		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValid", gModuleName)
		End Try

	End Function
	''' <summary>
	''' Always returns True and does nothing else.
	''' </summary>
	Public Function MarkSetComplete() As Boolean
		MarkSetComplete = True
	End Function


End Class
