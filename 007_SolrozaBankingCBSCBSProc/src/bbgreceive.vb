' Loads one bank-guarantee receive record into typed properties, writes it back, and drives its
' authorisation steps. GetRecord gets a DataTable from the data layer, and fillproperties copies
' row 0 into the fields, turning database nulls into 0, an empty string or DBNull. FILLRS reverses
' that mapping, and InsertUpdateRecord hands the table to the data layer, re-reads the fields on
' success, then drops the table. PassIssue, RejectIssue and PassReceive each load a record by
' Auto, change its authorisation and status fields, and save it. PassReceive also posts ledger
' entries through GenerateVoucherForPartyCredit and writes the old values back if posting fails.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class bbgreceive
	Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
	''' <summary>
	''' Passed to LANVOVEXError with the routine name, so wrapped exceptions identify this class.
	''' </summary>
	Private Const gModuleName As String = "bbgreceive"
	
	''' <summary>
	''' Holds the table from the last GetRecord, and row 0 is the working record for fillproperties,
	''' FILLRS and InsertUpdateRecord. InsertUpdateRecord sets it to Nothing after every save.
	''' </summary>
	Private rsMain As DataTable
	Private m_Auto As Integer
	Private m_BranchCode As Integer
	''' <summary>
	''' Used both as the key for bAccounts.GetRecord and as text in voucher particulars.
	''' </summary>
	Private m_Acno As Double
	Private m_RefNo As String
	Private m_IssueBank As String
	Private m_IssueBranch As String
	Private m_Amount As Decimal
	Private m_CurrencyCode As String
	''' <summary>
	''' The date fields are Object so they can hold DBNull.Value when the column is null.
	''' PassReceive relies on this when it tests CancelDate with IsDBNull.
	''' </summary>
	Private m_IssueDate As Object
	Private m_ExpiryDate As Object
	Private m_PeriodMOnth As Integer
	Private m_PeriodDays As Integer
	Private m_Charges As Decimal
	Private m_Detail As String
	Private m_Reason As String
	Private m_Remark As String
	Private m_SwiftCode As String
	Private m_Operator As Integer
	Private m_EntryNode As Integer
	Private m_Supervisor As Integer
	Private m_AuthoNode As Integer
	''' <summary>
	''' Set to 1 by both PassIssue and RejectIssue.
	''' </summary>
	Private m_Authorised As Integer
	''' <summary>
	''' RejectIssue sets this to 9 and PassReceive sets it to 3.
	''' </summary>
	Private m_Status As Integer
	''' <summary>
	''' Maps to the column named EntryDate, despite the spelling of the field.
	''' </summary>
	Private m_EnrtyDate As Object
	Private m_AuthorisedDate As Object
	Private m_Dispatch As Integer
	Private m_DispatchDate As Object
	Private m_CancelDate As Object
	Private m_ReceiveDate As Object
	''' <summary>
	''' The voucher posting takes the party credit as ReceiveAmount minus Charges.
	''' </summary>
	Private m_ReceiveAmount As Decimal
	Private m_ReceiveAuthorised As Integer
	''' <summary>
	''' PassReceive compares this with the approving supervisor, so the person who entered the
	''' receive cannot also approve it.
	''' </summary>
	Private m_ReceiveOperator As Integer
	Private m_ReceiveSupervisor As Integer

	''' <summary>
	''' Assigned only on failure paths, with a business message or a data-layer error text. Callers
	''' read it after a False result.
	''' </summary>
	Public ErrorStr As String

	Public Property Auto() As Integer
		Get
			Auto = m_Auto
		End Get
		Set(ByVal Value As integer)
			m_Auto = Value
		End Set
	End Property

	Public Property BranchCode() As Integer
		Get
			BranchCode = m_BranchCode
		End Get
		Set(ByVal Value As integer)
			m_BranchCode = Value
		End Set
	End Property

	Public Property Acno() As Double
		Get
			Acno = m_Acno
		End Get
		Set(ByVal Value As double)
			m_Acno = Value
		End Set
	End Property

	Public Property RefNo() As String
		Get
			RefNo = m_RefNo
		End Get
		Set(ByVal Value As String)
			m_RefNo = Value
		End Set
	End Property

	Public Property IssueBank() As String
		Get
			IssueBank = m_IssueBank
		End Get
		Set(ByVal Value As String)
			m_IssueBank = Value
		End Set
	End Property

	Public Property IssueBranch() As String
		Get
			IssueBranch = m_IssueBranch
		End Get
		Set(ByVal Value As String)
			m_IssueBranch = Value
		End Set
	End Property

	Public Property Amount() As Decimal
		Get
			Amount = m_Amount
		End Get
		Set(ByVal Value As Decimal)
			m_Amount = Value
		End Set
	End Property

	Public Property CurrencyCode() As String
		Get
			CurrencyCode = m_CurrencyCode
		End Get
		Set(ByVal Value As String)
			m_CurrencyCode = Value
		End Set
	End Property

	Public Property IssueDate() As Object
		Get
			IssueDate = m_IssueDate
		End Get
		Set(ByVal Value As Object)
			m_IssueDate = Value
		End Set
	End Property

	Public Property ExpiryDate() As Object
		Get
			ExpiryDate = m_ExpiryDate
		End Get
		Set(ByVal Value As Object)
			m_ExpiryDate = Value
		End Set
	End Property

	Public Property PeriodMOnth() As Integer
		Get
			PeriodMOnth = m_PeriodMOnth
		End Get
		Set(ByVal Value As Integer)
			m_PeriodMOnth = Value
		End Set
	End Property

	Public Property PeriodDays() As Integer
		Get
			PeriodDays = m_PeriodDays
		End Get
		Set(ByVal Value As Integer)
			m_PeriodDays = Value
		End Set
	End Property

	Public Property Charges() As Decimal
		Get
			Charges = m_Charges
		End Get
		Set(ByVal Value As Decimal)
			m_Charges = Value
		End Set
	End Property

	Public Property Detail() As String
		Get
			Detail = m_Detail
		End Get
		Set(ByVal Value As String)
			m_Detail = Value
		End Set
	End Property

	Public Property Reason() As String
		Get
			Reason = m_Reason
		End Get
		Set(ByVal Value As String)
			m_Reason = Value
		End Set
	End Property

	Public Property Remark() As String
		Get
			Remark = m_Remark
		End Get
		Set(ByVal Value As String)
			m_Remark = Value
		End Set
	End Property

	Public Property SwiftCode() As String
		Get
			SwiftCode = m_SwiftCode
		End Get
		Set(ByVal Value As String)
			m_SwiftCode = Value
		End Set
	End Property

	''' <summary>
	''' Maps to the column named Operator.
	''' </summary>
	Public Property Operator_renamed() As Integer
		Get
			Operator_renamed = m_Operator
		End Get
		Set(ByVal Value As Integer)
			m_Operator = Value
		End Set
	End Property

	Public Property EntryNode() As Integer
		Get
			EntryNode = m_EntryNode
		End Get
		Set(ByVal Value As Integer)
			m_EntryNode = Value
		End Set
	End Property

	Public Property Supervisor() As Integer
		Get
			Supervisor = m_Supervisor
		End Get
		Set(ByVal Value As Integer)
			m_Supervisor = Value
		End Set
	End Property

	Public Property AuthoNode() As Integer
		Get
			AuthoNode = m_AuthoNode
		End Get
		Set(ByVal Value As Integer)
			m_AuthoNode = Value
		End Set
	End Property

	Public Property Authorised() As Integer
		Get
			Authorised = m_Authorised
		End Get
		Set(ByVal Value As Integer)
			m_Authorised = Value
		End Set
	End Property

	Public Property Status() As Integer
		Get
			Status = m_Status
		End Get
		Set(ByVal Value As Integer)
			m_Status = Value
		End Set
	End Property

	Public Property EnrtyDate() As Object
		Get
			EnrtyDate = m_EnrtyDate
		End Get
		Set(ByVal Value As Object)
			m_EnrtyDate = Value
		End Set
	End Property

	Public Property AuthorisedDate() As Object
		Get
			AuthorisedDate = m_AuthorisedDate
		End Get
		Set(ByVal Value As Object)
			m_AuthorisedDate = Value
		End Set
	End Property

	Public Property Dispatch() As Integer
		Get
			Dispatch = m_Dispatch
		End Get
		Set(ByVal Value As Integer)
			m_Dispatch = Value
		End Set
	End Property

	Public Property DispatchDate() As Object
		Get
			DispatchDate = m_DispatchDate
		End Get
		Set(ByVal Value As Object)
			m_DispatchDate = Value
		End Set
	End Property

	Public Property CancelDate() As Object
		Get
			CancelDate = m_CancelDate
		End Get
		Set(ByVal Value As Object)
			m_CancelDate = Value
		End Set
	End Property

	Public Property ReceiveDate() As Object
		Get
			ReceiveDate = m_ReceiveDate
		End Get
		Set(ByVal Value As Object)
			m_ReceiveDate = Value
		End Set
	End Property

	Public Property ReceiveAmount() As Decimal
		Get
			ReceiveAmount = m_ReceiveAmount
		End Get
		Set(ByVal Value As Decimal)
			m_ReceiveAmount = Value
		End Set
	End Property

	Public Property ReceiveOperator() As Integer
		Get
			ReceiveOperator = m_ReceiveOperator
		End Get
		Set(ByVal Value As Integer)
			m_ReceiveOperator = Value
		End Set
	End Property

	Public Property ReceiveAuthorised() As Integer
		Get
			ReceiveAuthorised = m_ReceiveAuthorised
		End Get
		Set(ByVal Value As Integer)
			m_ReceiveAuthorised = Value
		End Set
	End Property

	Public Property ReceiveSupervisor() As Integer
		Get
			ReceiveSupervisor = m_ReceiveSupervisor
		End Get
		Set(ByVal Value As Integer)
			m_ReceiveSupervisor = Value
		End Set
	End Property

	''' <summary>
	''' Copies row 0 of rsMain into the properties. A null numeric column becomes 0, a null string
	''' becomes "", and a null date stays DBNull. With Option Strict Off, the Object returned by IIf
	''' is converted implicitly to each property's type. A missing column or a bad conversion is
	''' rethrown through LANVOVEXError.
	''' </summary>
	Private Sub fillproperties()
		Dim dRow As DataRow
		' Rows(0) needs at least one row. GetRecord calls this method only after it has checked
		' Rows.Count above zero.
		dRow = rsMain.Rows(0)
		If IsNothing(dRow) Then
			Exit Sub
		End If
		
		Try
			With rsMain
				' Example: a null Auto column gives Auto = 0, and a stored 42 gives 42.
				Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
				BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
				Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
				RefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")), "", .Rows(0).Item("RefNo"))
				IssueBank = IIf(IsDBNull(.Rows(0).Item("IssueBank")), "", .Rows(0).Item("IssueBank"))
				IssueBranch = IIf(IsDBNull(.Rows(0).Item("IssueBranch")), "", .Rows(0).Item("IssueBranch"))
				Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
				CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
				' IIf evaluates both branches, but both are plain reads, so the result is the
				' column value or DBNull.
				IssueDate = IIf(IsDBNull(.Rows(0).Item("IssueDate")), DBNull.Value, .Rows(0).Item("IssueDate"))
				ExpiryDate = IIf(IsDBNull(.Rows(0).Item("ExpiryDate")), DBNull.Value, .Rows(0).Item("ExpiryDate"))
				PeriodMOnth = IIf(IsDBNull(.Rows(0).Item("PeriodMOnth")), 0, .Rows(0).Item("PeriodMOnth"))
				PeriodDays = IIf(IsDBNull(.Rows(0).Item("PeriodDays")), 0, .Rows(0).Item("PeriodDays"))
				Charges = IIf(IsDBNull(.Rows(0).Item("Charges")), 0, .Rows(0).Item("Charges"))
				Detail = IIf(IsDBNull(.Rows(0).Item("Detail")), "", .Rows(0).Item("Detail"))
				Reason = IIf(IsDBNull(.Rows(0).Item("Reason")), "", .Rows(0).Item("Reason"))
				Remark = IIf(IsDBNull(.Rows(0).Item("Remark")), "", .Rows(0).Item("Remark"))
				SwiftCode = IIf(IsDBNull(.Rows(0).Item("SwiftCode")), "", .Rows(0).Item("SwiftCode"))
				Operator_renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
				EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
				Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
				AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
				Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
				Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
				EnrtyDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
				AuthorisedDate = IIf(IsDBNull(.Rows(0).Item("AuthorisedDate")), DBNull.Value, .Rows(0).Item("AuthorisedDate"))
				Dispatch = IIf(IsDBNull(.Rows(0).Item("Dispatch")), 0, .Rows(0).Item("Dispatch"))
				DispatchDate = IIf(IsDBNull(.Rows(0).Item("DispatchDate")), DBNull.Value, .Rows(0).Item("DispatchDate"))
				CancelDate = IIf(IsDBNull(.Rows(0).Item("CancelDate")), DBNull.Value, .Rows(0).Item("CancelDate"))
				ReceiveDate = IIf(IsDBNull(.Rows(0).Item("ReceiveDate")), DBNull.Value, .Rows(0).Item("ReceiveDate"))
				ReceiveAmount = IIf(IsDBNull(.Rows(0).Item("ReceiveAmount")), 0, .Rows(0).Item("ReceiveAmount"))
				ReceiveAuthorised = IIf(IsDBNull(.Rows(0).Item("ReceiveAuthorised")), 0, .Rows(0).Item("ReceiveAuthorised"))
				ReceiveOperator = IIf(IsDBNull(.Rows(0).Item("ReceiveOperator")), 0, .Rows(0).Item("ReceiveOperator"))
				ReceiveSupervisor = IIf(IsDBNull(.Rows(0).Item("ReceiveSupervisor")), 0, .Rows(0).Item("ReceiveSupervisor"))
			End With
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
	End Sub
	
	''' <summary>
	''' Writes the properties back into row 0, the reverse of fillproperties. Zero numbers and empty
	''' strings are stored as DBNull. A record loaded with null Charges therefore reads as 0 and is
	''' saved as null again. Dates pass through FormatDateForDB.
	''' </summary>
	Private Sub FILLRS()
		Dim dRow As DataRow
		dRow = rsMain.Rows(0)
		If IsNothing(dRow) Then
			Exit Sub
		End If
		
		Try
			With rsMain
				' A new record has Auto = 0, so its Auto column is written as DBNull.
				.Rows(0).Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
				.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
				.Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
				.Rows(0).Item("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
				.Rows(0).Item("IssueBank") = IIf(IssueBank = "", DBNull.Value, IssueBank)
				.Rows(0).Item("IssueBranch") = IIf(IssueBranch = "", DBNull.Value, IssueBranch)
				.Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
				.Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
				' FormatDateForDB receives the Object date, which may be DBNull when the record
				' has no date.
				.Rows(0).Item("IssueDate") = FormatDateForDB(IssueDate)
				.Rows(0).Item("ExpiryDate") = FormatDateForDB(ExpiryDate)
				.Rows(0).Item("PeriodMOnth") = IIf(PeriodMOnth = 0, DBNull.Value, PeriodMOnth)
				.Rows(0).Item("PeriodDays") = IIf(PeriodDays = 0, DBNull.Value, PeriodDays)
				.Rows(0).Item("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
				.Rows(0).Item("Detail") = IIf(Detail = "", DBNull.Value, Detail)
				.Rows(0).Item("Reason") = IIf(Reason = "", DBNull.Value, Reason)
				.Rows(0).Item("Remark") = IIf(Remark = "", DBNull.Value, Remark)
				.Rows(0).Item("SwiftCode") = IIf(SwiftCode = "", DBNull.Value, SwiftCode)
				.Rows(0).Item("Operator") = IIf(Operator_renamed = 0, DBNull.Value, Operator_renamed)
				.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
				.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
				.Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
				.Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
				.Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
				.Rows(0).Item("EntryDate") = FormatDateForDB(EnrtyDate)
				.Rows(0).Item("AuthorisedDate") = FormatDateForDB(AuthorisedDate)
				.Rows(0).Item("Dispatch") = IIf(Dispatch = 0, DBNull.Value, Dispatch)
				.Rows(0).Item("DispatchDate") = FormatDateForDB(DispatchDate)
				.Rows(0).Item("CancelDate") = FormatDateForDB(CancelDate)
				.Rows(0).Item("ReceiveDate") = FormatDateForDB(ReceiveDate)
				.Rows(0).Item("ReceiveAmount") = IIf(ReceiveAmount = 0, DBNull.Value, ReceiveAmount)
				.Rows(0).Item("ReceiveAuthorised") = IIf(ReceiveAuthorised = 0, DBNull.Value, ReceiveAuthorised)
				.Rows(0).Item("ReceiveOperator") = IIf(ReceiveOperator = 0, DBNull.Value, ReceiveOperator)
				.Rows(0).Item("ReceiveSupervisor") = IIf(ReceiveSupervisor = 0, DBNull.Value, ReceiveSupervisor)
			End With
		 Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
	End Sub
	
	''' <summary>
	''' Returns True only when the data layer gives back a table with at least one row. Otherwise
	''' the result stays at its default of False. rsMain is replaced in both cases, which is what
	''' InsertUpdateRecord relies on when it calls GetRecord(0).
	''' </summary>
	Public Function GetRecord(ByVal pAuto As Integer) As Boolean
		Dim rsTmp As DataTable
		Dim objBG As New CBSData.dBGReceive
		Try
			rsMain = objBG.GetRecord(pAuto)
			' Properties are left unchanged when nothing is found, so they may still hold an
			' earlier record's values.
			If rsMain Is Nothing = False Then
				If rsMain.Rows.Count > 0 Then
					Call fillproperties()
					GetRecord = True
				End If
			End If
			objBG = Nothing
			rsTmp = Nothing
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' For UPDATE, FILLRS writes into row 0 of the table loaded by the last GetRecord, so the
	''' record must be loaded first. For INSERT a new row is added as row 0.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum, _
            Optional ByVal blnByPassIsValid As Boolean = False) As Boolean
		' Save flow: make sure a table exists, add a row for INSERT, copy the properties in, save,
		' then re-read on success.
		Try
			Dim objBG As New CBSData.dBGReceive
			
			' With no table, or an empty one, GetRecord(0) fetches the table from the data layer
			' so that FILLRS has a row or columns to write into.
			If rsMain Is Nothing Then
				rsMain = New DataTable
				Call GetRecord(0) 
			ElseIf rsMain.Rows.Count = 0 Then
				Call GetRecord(0) 
			End If
			
			If UpdateMode = EnumClass.DataUpdateEnum.INSERT Then
				' The new row goes at index 0 because FILLRS and fillproperties touch only row 0.
				' Any loaded row moves to index 1 and is left as it was.
				rsMain.Rows.InsertAt(rsMain.NewRow, 0)
			End If
			
			Call FILLRS()
			
			Dim blnReturn As Boolean
			
			' The data layer receives the whole table, not only row 0.
			blnReturn = objBG.InsertUpdateRecord(rsMain)
			If blnReturn = True Then
				' Re-reading row 0 after a successful save refreshes the properties from the row
				' as the data layer left it.
				Call fillproperties()
			End If
			
			' Dropping the table means a later save with no GetRecord in between starts again from
			' GetRecord(0). For this reason, PassReceive reloads the record before its rollback
			' update.
			rsMain = Nothing
			objBG = Nothing
			
			InsertUpdateRecord = blnReturn
			
		Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Issue approval under a maker-checker rule. The approving supervisor must differ from
	''' Operator_renamed, the user who entered the record.
	''' </summary>
	Public Function PassIssue(ByVal pAuto As Integer, _
                              ByVal pSupervisor As Integer, _
                              Optional ByVal pTerminalId As Integer = 0) As Boolean
		Try
			PassIssue = False
			' Example: a record entered by user 5 and approved by user 5 gets Msg0397 and is not
			' saved. Approval by user 7 sets Supervisor 7, Authorised 1 and the current time.
			If GetRecord(pAuto) = True Then
				If Operator_renamed = pSupervisor Then
					ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
					PassIssue = False
					Exit Function
				End If
				Supervisor = pSupervisor
				Authorised = 1
				AuthorisedDate = System.DateTime.Now
				' UPDATE writes into the row just loaded by GetRecord, because InsertUpdateRecord
				' finds rsMain already filled.
				If InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE, True) Then
					PassIssue = True
				Else
					' Msg0732 means the save failed, and Msg0733 below means no record was found
					' for pAuto.
					ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0732")
					PassIssue = False
				End If
			Else
				ErrorStr = GetBusinessMessage(BusinessResource.CommonResource,  "Msg0733")
				PassIssue = False
			End If
		Catch ex As Exception
            Throw LANVOVEXError(ex, "PassIssue", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Same flow as PassIssue, but it also sets Status to 9 and has no check that the supervisor
	''' differs from the operator.
	''' </summary>
	Public Function RejectIssue(ByVal pAuto As Integer, ByVal pSupervisor As Integer) As Boolean
		Try
			If GetRecord(pAuto) = True Then
				Supervisor = pSupervisor
				Status = 9
				Authorised = 1
				AuthorisedDate = System.DateTime.Now
				' A failed save returns the default False without setting ErrorStr. Only a missing
				' record sets the Msg0028 message.
				If InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE, True) = False Then
				Else
					RejectIssue = True
				End If
			Else
				ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
			End If
		Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectIssue", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Receive approval. It records the supervisor, sets ReceiveAuthorised to 1 and Status to 3,
	''' saves, and then posts the party credit.
	''' </summary>
	Public Function PassReceive(ByVal pAuto As Integer, _
                                ByVal pSupervisor As Integer, _
                                Optional ByVal pTerminalId As Integer = 0) As Boolean
		Try
			PassReceive = False
			If GetRecord(pAuto) = True Then
				' The prior values are kept before they are changed, so that a failed voucher
				' posting can restore them.
				Dim intOldRecSupervisor As Integer = ReceiveSupervisor
				Dim intOldRecAuthorised As Integer = ReceiveAuthorised
				Dim intOldStatus As Integer = Status
				' Same maker-checker rule as PassIssue, applied to the receive operator.
				If ReceiveOperator = pSupervisor Then
					ErrorStr =GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
					PassReceive = False
					Exit Function
				End If
				ReceiveSupervisor = pSupervisor
				ReceiveAuthorised = 1
				Status = 3
				If InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE, True) Then
					' Vouchers are posted only when the record has no CancelDate. A cancelled
					' record is approved without any ledger entries.
					If IsDBNull(CancelDate) Then
						' The voucher uses the property values re-read by InsertUpdateRecord after
						' the save.
						If GenerateVoucherForPartyCredit() = False Then
							' Rollback: the record is reloaded because the save dropped rsMain,
							' and then the old receive fields and status are written back. The
							' result of this second update is not checked. ErrorStr keeps whatever
							' GenerateVoucherForPartyCredit set.
							If GetRecord(pAuto) = True Then
								ReceiveSupervisor = intOldRecSupervisor
								ReceiveAuthorised = intOldRecAuthorised
								Status = intOldStatus
								Call InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE, True)
							End If
							PassReceive = False
							Exit Function
						End If
					End If
					PassReceive = True
				Else
					ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0732")
					PassReceive = False
				End If
			Else
				ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
				PassReceive = False
			End If
		Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReceive", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Builds the receive posting from up to three legs. The party account (Acno) is credited with
	''' ReceiveAmount minus Charges. The control's ReceiveGLAcNo gets a GL credit of ReceiveAmount.
	''' When Charges is above zero, ChargesPLAcno is credited with Charges. Example: ReceiveAmount
	''' 10000 and Charges 250 give 9750, 10000 and 250.
	''' </summary>
	Public Function GenerateVoucherForPartyCredit() As Boolean
		Dim blnReturn As Boolean = False
		
		Dim lScrollID As Long
		Dim objAccount As bAccounts
		Dim lTrnAuto As Long
		Dim objBGRecCtrl As bBGReceiveCtrl
		Dim blnFirstEntry As Boolean
		Dim objDCommon As New CBSData.DataCommon
		Dim objDTrans As bDailyTransactions
		Dim lBatchNumber As Long
		Dim TDSVchInfo As String = ""
		
		Try
			objBGRecCtrl = New bBGReceiveCtrl
			' The control record supplies the GL account for receipts and the charges account.
			Call objBGRecCtrl.GetRecord()
			
			' A GL account of zero or less stops the posting with a fixed message before any entry
			' is built.
			If objBGRecCtrl.ReceiveGLAcNo <= 0 Then
				ErrorStr = "Exchange Account - This Facility Is Temporary Not Available."
				GenerateVoucherForPartyCredit = False
				Exit Function
			End If
			
			' Runs at most twice. The first pass, with blnFirstEntry False, only validates each
			' leg. The second pass inserts them. No entry is written unless every leg passes
			' IsValid. The condition 1 = 2 never holds, so the loop ends only through Exit Do,
			' Return or Exit Function.
			Do
				
				' A fresh object on each pass, so the second pass starts without values left from
				' validation.
				objDTrans = New bDailyTransactions
				
				objAccount = New bAccounts
				' Returns False without setting ErrorStr when the party account is not found.
				If objAccount.GetRecord(Acno) = False Then
					GenerateVoucherForPartyCredit = False
					Exit Function
				End If
				
				
				With objDTrans
					.AcNo = Acno
					' The currency is taken from the account record, not from this record's
					' CurrencyCode.
					.CurrencyCode = objAccount.CurrencyCode
					.BranchCode = BranchCode
					.TrnDate = gWorkingDateOfHO
					.Amount = ReceiveAmount - Charges
					.CrDr = 3 ' TransactionNatureEnum.Credit
					.TrnType = EnumClass.TransactionTypeEnum.CLEARING
					.VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
					.VoucherTakenFrom = EnumClass.ModuleTypesEnum.frmBGReceive
					.OperatorID = ReceiveSupervisor
					.EntryNode = 1
					.Supervisor = ReceiveSupervisor
					.AuthorisationNode = 1
					.AuthorisationTime = DateTime.Now
					.Particulars = "BG Receive : " & RefNo
					.ServiceTaxVoucherInfo = TDSVchInfo
					.TrnProcessType = 5 'TransProcessEnum.BankGuaranteeReceive
					.TDBatchNumber = lBatchNumber
					.ScrollID = lScrollID
					.ChequeDate = gWorkingDateOfHO
					
					' On the insert pass, the first leg's insert produces the batch number and
					' scroll ID. The later legs reuse them so that all legs share one batch.
					' Before this point both values are 0.
					If blnFirstEntry = True Then
						.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.INSERT)
						lBatchNumber = .TDBatchNumber
						lScrollID = .ScrollID
					Else
						If .IsValid() = False Then
							ErrorStr = .ErrorStr
							Return False
						End If
					End If
					
					lTrnAuto = .TrnAuto
				End With
				
				
				' The same bAccounts object is reloaded with the GL account to get that account's
				' currency.
				If objAccount.GetRecord(objBGRecCtrl.ReceiveGLAcNo) = False Then
					GenerateVoucherForPartyCredit = False
					Exit Function
				End If
				
				With objDTrans
					' TrnAuto is reset before the object is reused for the next leg. Branch, date,
					' transaction type, operator and the other fields not assigned here carry over
					' from the party leg.
					.TrnAuto = 0
					.AcNo = objBGRecCtrl.ReceiveGLAcNo
					.CurrencyCode = objAccount.CurrencyCode
					.Amount = ReceiveAmount
					' The inline comments mark this leg as a GL credit and the party and charges
					' legs as credits. The party and charges amounts add up to this leg's
					' ReceiveAmount.
					.CrDr = 6 ' TransactionNatureEnum.GLCredit
					.VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
					.Particulars = "BG Payment " & Acno & " Ref No:" & RefNo
					.ServiceTaxVoucherInfo = ""
					.TDBatchNumber = lBatchNumber
					.ScrollID = lScrollID
					If blnFirstEntry = True Then
						.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.INSERT)
					Else
						If .IsValid() = False Then
							' Concatenating with "" gives a string even when ErrorStr is Nothing.
							ErrorStr = "" & .ErrorStr
							Return False
						End If
					End If
				End With
				
				' The charges leg exists only for a positive Charges value. With 0 or a negative
				' value, the posting has just the two legs above.
				If Charges > 0 Then
					With objDTrans
						.TrnAuto = 0
						.AcNo = objBGRecCtrl.ChargesPLAcno
						.Amount = Charges
						.CrDr = 3 'TransactionNatureEnum.Credit
						.VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
						.Particulars = "BG Charges " & Acno & " Ref no:" & RefNo
						.ServiceTaxVoucherInfo = ""
						.TDBatchNumber = lBatchNumber
						.ScrollID = lScrollID
						If blnFirstEntry = True Then
							' After the last leg is inserted, the result becomes True and the loop
							' ends, so the assignment to blnFirstEntry below runs only on the
							' validation pass.
							.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.INSERT)
							blnReturn = True
							Exit Do
						Else
							
							If .IsValid() = False Then
								ErrorStr = .ErrorStr
								Return False
							End If
						End If
						' Switches the next pass from validating to inserting.
						blnFirstEntry = True
					End With
				Else
					' Without charges, the same switch happens here. The second pass ends the loop
					' after the GL leg.
					If blnFirstEntry = True Then
						blnReturn = True
						Exit Do
					Else
						blnFirstEntry = True
					End If
				End If
			Loop Until 1 = 2
			
			GenerateVoucherForPartyCredit = blnReturn
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateVoucherForPartyCredit", gModuleName)
		End Try
	End Function
End Class
