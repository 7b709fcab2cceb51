' Head-office cheque book stock logic: it validates and performs issue of a stock range to a
' branch queue or to a customer queue, authorises or rejects those despatches, marks ranges lost
' and reverses that, and marks single books for deletion. Each operation reads the public
' properties and fields the caller has set (branch, series, pages, start leaf, lngNoOfBooks,
' currency, dispatch details, lngUserID). It fetches the matching HO stock rows through the
' dChequeBookStockTrnHO data class, rewrites their status and dispatch columns, and saves the
' whole table back. Validation methods append pipe-separated messages to ErrorStr, entry methods
' write a queue record plus stock rows, and the PassReject methods finalise or undo that work for
' a supervisor. A single-row path keeps one row in rsMain, loaded through FillProperties and
' written back through FillRs by InsertUpdateRecord.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports iBizEnums = Solroza.Banking.CBS.Enums
Public Class bChequeBookStockTrnHO
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed with the method name to LANVOVEXError in every Catch block, so each rethrown error
	''' names this class and the failing method.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookStockTrnHO"
	
	''' <summary>
	''' Page sizes that PassRejectDespatch maps onto the summary counters Pages10 to Pages100; a
	''' book of any other size changes no counter there.
	''' </summary>
	Const CSTPAGE10 As Short = 10
	Const CSTPAGE20 As Short = 20
	Const CSTPAGE25 As Short = 25
	Const CSTPAGE50 As Short = 50
	Const CSTPAGE100 As Short = 100
	
	''' <summary>
	''' Branch code that PassRejectForCustomerDespatch writes as LoggedInBranch on cheque books it
	''' creates, and writes back into BranchCode when a customer despatch is rejected, so the rows
	''' return to HO stock.
	''' </summary>
	Const CSTHOBRCODE As Short = 9999
	
	'local variable(s) to hold property value(s)
	Private mvarAuto As Integer 'local copy
	''' <summary>
	''' Backing fields for the row properties. FillProperties loads them with database nulls turned
	''' into 0, "" or DBNull, and FillRs turns 0 and "" back into nulls for most columns.
	''' </summary>
	Private mvarPages As Short 'local copy
	Private mvarSeries As String 'local copy
	Private mvarStartPage As Integer 'local copy
	Private mvarBranchCode As Integer 'local copy
	Private mvarCustNo As Integer 'local copy
	Private mvarAcno As Double 'local copy
	''' <summary>
	''' Declared as Object so it can hold DBNull.Value as well as a date; FillProperties stores
	''' DBNull for a null column instead of a default date.
	''' </summary>
	Private mvarDispatchDate As Object 'local copy
	Private mvarDispatchBy As Integer 'local copy
	Private mvarDispatchThru As String 'local copy
	Private mvarDispatchRegNo As String 'local copy
	Private mvarDispatchAuthorised As Short 'local copy
	Private mvarRecDate As Object 'local copy
	Private mvarRecBy As Integer 'local copy
	Private mvarRecRegNo As String 'local copy
	Private mvarRecAuthorised As Short 'local copy
	Private mvarStatus As Short 'local copy
	Private mvarIsLooseCheqBook As Short 'local copy
	''' <summary>
	''' Copied into ReferStr of the lost-entry record that MarkLostAtHOLevel inserts.
	''' </summary>
	Public RemarksForLost As String
	
	''' <summary>
	''' Operator id stamped as DispatchBy on stock rows and as OperatorID on queue and lost records.
	''' </summary>
	Public lngUserID As Integer
	''' <summary>
	''' Number of consecutive books in the range being issued or marked lost; the validators, the
	''' stock queries and the summary adjustment all read it.
	''' </summary>
	Public lngNoOfBooks As Integer
	''' <summary>
	''' Messages are joined with a trailing "|". Most checks append, but IsValidIssueToBranchMain,
	''' IsValidIssueToCustomerMain, IsValidAccount (base type case), IsValidForLostMain and
	''' IsValidForLostDtl (series case) assign, which discards earlier text, so callers clear it
	''' between validations.
	''' </summary>
	Public ErrorStr As String
	Public BranchName As String
	Public AccountName As String
	''' <summary>
	''' Filled by IsValidIssueToCustomerDtl and copied into the customer queue record by
	''' MakeEntryInCustomerQueue; PassRejectForCustomerDespatch later reads the stored values back
	''' from that record.
	''' </summary>
	Public ChequeBookIssueCharges As Decimal
	Public CheqBkIssuedWaivedCharges As Decimal
	''' <summary>
	''' Set by GenerateChargesVouchers with the voucher numbers and amounts posted.
	''' </summary>
	Public VoucherGenMsg As String
	
	''' <summary>
	''' Read only by MarkUnMarkChequeBookDelete on the unmark path (intInd 2) to decide which extra
	''' columns to clear.
	''' </summary>
	Public bUnMarkAc_CustNo As Boolean
	Public bUnMark_Status As Boolean
	
	'local variable(s) to hold property value(s)
	Private mvarAcknowledged As Short 'local copy
	'local variable to hold property value
	Private mvarCurrencyCode As String 
	''' <summary>
	''' Besides being saved on the row, this property's value is what PassRejectForCustomerDespatch
	''' passes to UpdateMinBalanceInAcMst.
	''' </summary>
	Private mvarChequeType As Integer
	Public ChequeValidity As Integer
	''' <summary>
	''' AcType and AcCurrency are filled by IsValidAccount from the account record for the caller's
	''' use.
	''' </summary>
	Public AcType As String
	Public AcCurrency As String
	
	''' <summary>
	''' Class-level so that isBranchIssuePossible sees the value set by the validator that ran
	''' before it; it is True when the bank parameter BrReqdForHOChqStkIssue equals 1.
	''' </summary>
	Dim blnIsBrInputReqd As Boolean = False
	
	''' <summary>
	''' One-row table shared by GetRecord, GetUniqueRecordByParam, GetRecordForDeletionMarking,
	''' FillProperties, FillRs and InsertUpdateRecord; all of them use only Rows(0).
	''' </summary>
	Dim rsMain As DataTable
	
	''' <summary>
	''' Copied into PostageCharges of the customer queue record.
	''' </summary>
	Public ChequeBookPostageCharges As Decimal
	
	''' <summary>
	''' Loaded from the Auto column, but FillRs never writes it back, so setting it does not change
	''' which row InsertUpdateRecord saves.
	''' </summary>
	Public Property AutoID() As Integer
		Get
			AutoID = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	
	Public Property Pages() As Short
		Get
			Pages = mvarPages
		End Get
		Set(ByVal Value As Short)
			mvarPages = Value
		End Set
	End Property
	
	
	Public Property Series() As String
		Get
			Series = mvarSeries
		End Get
		Set(ByVal Value As String)
			mvarSeries = Value
		End Set
	End Property
	
	
	Public Property StartPage() As Integer
		Get
			StartPage = mvarStartPage
		End Get
		Set(ByVal Value As Integer)
			mvarStartPage = Value
		End Set
	End Property
	
	
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property
	
	
	Public Property CustNo() As Integer
		Get
			CustNo = mvarCustNo
		End Get
		Set(ByVal Value As Integer)
			mvarCustNo = Value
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
	
	
	''' <summary>
	''' Kept as Object for the same reason as DispatchDate's backing field: it may hold
	''' DBNull.Value.
	''' </summary>
	Public Property DispatchDate() As Object
		Get
			DispatchDate = mvarDispatchDate
		End Get
		Set(ByVal Value As Object)
			mvarDispatchDate = Value
		End Set
	End Property
	
	
	Public Property DispatchBy() As Integer
		Get
			DispatchBy = mvarDispatchBy
		End Get
		Set(ByVal Value As Integer)
			mvarDispatchBy = Value
		End Set
	End Property
	
	
	Public Property DispatchThru() As String
		Get
			DispatchThru = mvarDispatchThru
		End Get
		Set(ByVal Value As String)
			mvarDispatchThru = Value
		End Set
	End Property
	
	
	Public Property DispatchRegNo() As String
		Get
			DispatchRegNo = mvarDispatchRegNo
		End Get
		Set(ByVal Value As String)
			mvarDispatchRegNo = Value
		End Set
	End Property
	
	
	Public Property DispatchAuthorised() As Short
		Get
			DispatchAuthorised = mvarDispatchAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarDispatchAuthorised = Value
		End Set
	End Property
	
	
	Public Property RecDate() As Object
		Get
			RecDate = mvarRecDate
		End Get
		Set(ByVal Value As Object)
			mvarRecDate = Value
		End Set
	End Property
	
	
	Public Property RecBy() As Integer
		Get
			RecBy = mvarRecBy
		End Get
		Set(ByVal Value As Integer)
			mvarRecBy = Value
		End Set
	End Property
	
	
	Public Property RecRegNo() As String
		Get
			RecRegNo = mvarRecRegNo
		End Get
		Set(ByVal Value As String)
			mvarRecRegNo = Value
		End Set
	End Property
	
	
	Public Property RecAuthorised() As Short
		Get
			RecAuthorised = mvarRecAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarRecAuthorised = Value
		End Set
	End Property
	
	
	''' <summary>
	''' The methods here write 0, 1 and 9 into this column for stock rows and 9 for rejected or lost
	''' queue entries.
	''' </summary>
	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property
	
	
	Public Property Acknowledged() As Short
		Get
			Acknowledged = mvarAcknowledged
		End Get
		Set(ByVal Value As Short)
			mvarAcknowledged = Value
		End Set
	End Property
	
	Public Property IsLooseCheqBook() As Short
		Get
			' returns the value of the property
			IsLooseCheqBook = mvarIsLooseCheqBook
		End Get
		Set(ByVal Value As Short)
			' sets the value of the property
			mvarIsLooseCheqBook = Value
		End Set
	End Property
	
	Public Property CurrencyCode() As String
		Get
			' returns the value of the property
			CurrencyCode = mvarCurrencyCode
		End Get
		Set(ByVal Value As String)
			' sets the value of the property
			mvarCurrencyCode = Value
		End Set
	End Property
	
	Public Property ChequeType() As Integer
		Get
			ChequeType = mvarChequeType
		End Get
		Set(ByVal Value As Integer)
			' sets the value of the property
			mvarChequeType = Value
		End Set
	End Property
	
	''' <summary>
	''' Copies Rows(0) of rsMain into the properties, so the caller must load rsMain with at least
	''' one row first. Each null column becomes 0, "" or DBNull, for example a null Series becomes
	''' "" and a null RecDate stays DBNull.
	''' </summary>
	Private Sub FillProperties()
		Try
			With rsMain
				AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
				Pages = IIf(IsDBNull(.Rows(0).Item("Pages")), 0, .Rows(0).Item("Pages"))
				Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
				StartPage = IIf(IsDBNull(.Rows(0).Item("StartPage")), 0, .Rows(0).Item("StartPage"))
				BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
				CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
				Acno = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
				DispatchDate = IIf(IsDBNull(.Rows(0).Item("DispatchDate")), System.DBNull.Value, .Rows(0).Item("DispatchDate"))
				DispatchBy = IIf(IsDBNull(.Rows(0).Item("DispatchBy")), 0, .Rows(0).Item("DispatchBy"))
				DispatchThru = IIf(IsDBNull(.Rows(0).Item("DispatchThru")), "", .Rows(0).Item("DispatchThru"))
				DispatchRegNo = IIf(IsDBNull(.Rows(0).Item("DispatchRegNo")), "", .Rows(0).Item("DispatchRegNo"))
				DispatchAuthorised = IIf(IsDBNull(.Rows(0).Item("DispatchAuthorised")), 0, .Rows(0).Item("DispatchAuthorised"))
				RecDate = IIf(IsDBNull(.Rows(0).Item("RecDate")), System.DBNull.Value, .Rows(0).Item("RecDate"))
				RecBy = IIf(IsDBNull(.Rows(0).Item("RecBy")), 0, .Rows(0).Item("RecBy"))
				RecRegNo = IIf(IsDBNull(.Rows(0).Item("RecRegNo")), "", .Rows(0).Item("RecRegNo"))
				RecAuthorised = IIf(IsDBNull(.Rows(0).Item("RecAuthorised")), 0, .Rows(0).Item("RecAuthorised"))
				Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
				Acknowledged = IIf(IsDBNull(.Rows(0).Item("Acknowledged")), 0, .Rows(0).Item("Acknowledged"))
				IsLooseCheqBook = IIf(IsDBNull(.Rows(0).Item("IsLooseCheqBook")), 0, .Rows(0).Item("IsLooseCheqBook"))
				mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
				ChequeType = IIf(IsDBNull(.Rows(0).Item("ChequeType")), 0, .Rows(0).Item("ChequeType"))
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Reverse of FillProperties: writes the properties into Rows(0) of rsMain. Numeric and text
	''' columns map 0 and "" to DBNull, while the authorisation, status, acknowledgement and
	''' loose-book flags are written as they are so that 0 is stored as 0.
	''' </summary>
	Private Sub FillRs()
		Try
			With rsMain
				' A stored Pages of 0 therefore comes back as null after a load and save: 0 is
				' read as 0 and then written as DBNull.
				.Rows(0).Item("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
				.Rows(0).Item("Series") = IIf(Series = "", DBNull.Value, Series)
				.Rows(0).Item("StartPage") = IIf(StartPage = 0, DBNull.Value, StartPage)
				.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
				.Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
				.Rows(0).Item("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
				' IsNothing only catches Nothing; a DBNull.Value left by FillProperties passes
				' straight through and is stored as null.
				.Rows(0).Item("DispatchDate") = IIf(IsNothing(DispatchDate), System.DBNull.Value, DispatchDate)
				.Rows(0).Item("DispatchBy") = IIf(DispatchBy = 0, DBNull.Value, DispatchBy)
				.Rows(0).Item("DispatchThru") = IIf(DispatchThru = "", DBNull.Value, DispatchThru)
				.Rows(0).Item("DispatchRegNo") = IIf(DispatchRegNo = "", DBNull.Value, DispatchRegNo)
				.Rows(0).Item("DispatchAuthorised") = DispatchAuthorised
				.Rows(0).Item("RecDate") = IIf(IsNothing(RecDate), System.DBNull.Value, RecDate)
				.Rows(0).Item("RecBy") = IIf(RecBy = 0, DBNull.Value, RecBy)
				.Rows(0).Item("RecRegNo") = IIf(RecRegNo = "", DBNull.Value, RecRegNo)
				.Rows(0).Item("RecAuthorised") = RecAuthorised
				.Rows(0).Item("Status") = Status
				.Rows(0).Item("Acknowledged") = Acknowledged
				.Rows(0).Item("IsLooseCheqBook") = IsLooseCheqBook
				.Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
				.Rows(0).Item("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Loads the stock row with the given Auto id into rsMain and the properties. It returns True
	''' only when a row is found; with no row the properties keep their previous values and the
	''' result is False.
	''' </summary>
	Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rsMain = rData.GetRecord(lgAuto, "")
			' Under Option Strict Off the row count is used as the condition, so any nonzero count
			' is True.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecord = True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		Finally
			rData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Saves the properties as one stock row. When no table is loaded, or UpdateMode equals 1,
	''' rsMain is reloaded through GetRecord(0) and a new row is appended; because FillRs writes to
	''' Rows(0), this path relies on the lookup for id 0 returning no rows. Otherwise the loaded row
	''' 0 is updated.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As iBizEnums.EnumClass.DataUpdateEnum) As Boolean
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim mRStr As System.Data.DataRow
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			If rsMain Is Nothing Or UpdateMode = 1 Then
				rsMain = New DataTable
				Call GetRecord(0)
				mRStr = rsMain.NewRow()
				rsMain.Rows.Add(mRStr)
				' A new row with no customer number takes it from the account number through
				' gCustomerID before FillRs copies it into the row.
				If mvarCustNo = 0 Then
					mvarCustNo = gCustomerID(mvarAcno)
				End If
			End If
			' FillRs must run after the row exists; the data class then saves the whole table and
			' its result is returned.
			FillRs()
			InsertUpdateRecord = rData.InsertUpdateRecord(rsMain)
			rData = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Passes straight through to the data layer and returns its table, empty or not;
	''' blnBrApplicable defaults to True when the caller omits it.
	''' </summary>
	Function GetAvailableSeriesForIssue(ByVal intPages As Short, ByVal lgBranchId As Integer, Optional ByVal blnBrApplicable As Boolean = True) As DataTable
		Dim rsStockCheck As DataTable
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		rsStockCheck = New DataTable
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rsStockCheck = rData.GetAvailableSeriesForIssue(intPages, lgBranchId, blnBrApplicable)
			If rsStockCheck.Rows.Count > 0 Then
				GetAvailableSeriesForIssue = rsStockCheck
			Else
				GetAvailableSeriesForIssue = rsStockCheck
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetAvailableSeriesForIssue", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Issues a stock range from HO to a branch. It writes a branch inward queue record with
	''' Despatch 1, then stamps every matching HO stock row with the branch, working date, user and
	''' dispatch details and sets Status 1. The result reflects only the stock save, and it is False
	''' when no stock rows match.
	''' </summary>
	Public Function MakeBranchQueueTrn() As Boolean
		Dim bData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rsList As New DataTable
		Dim rDRow As DataRow
		Dim blnIsBrRequired As Boolean = False
		Dim bBankParams As bBankParameters
		Dim bBrInwChq As bBranchInwardChqTrn
		Dim varWD As Object
		Dim blnSuccess As Boolean
		
		Try
			bBrInwChq = New bBranchInwardChqTrn
			bData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			bBankParams = New bBankParameters
			' When the parameter record cannot be read, blnIsBrRequired stays False and the stock
			' lookup runs as if no branch input were required.
			If bBankParams.GetRecord Then
				If bBankParams.BrReqdForHOChqStkIssue = 1 Then blnIsBrRequired = True
			End If
			
			' Working date of branch 0, used as DispatchDate on every stamped row.
			varWD = FetchWorkingDate(0)
			With bBrInwChq
				.BranchCode = BranchCode
				.Series = Series
				.Pages = Pages
				.StartNo = StartPage
				.NoofBooks = lngNoOfBooks
				.Despatch = 1
				.DispatchThru = DispatchThru
				.DispatchRegNo = DispatchRegNo
				.CurrencyCode = CurrencyCode
				.ChequeType = ChequeType
				.ChequeValidity = ChequeValidity
				
				' The result of this insert is replaced by the stock update below and does not
				' reach the caller.
				blnSuccess = .InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
			End With
			'-----------------------------------------------------
			rsList = bData.GetListToMarkBranch(BranchCode, Pages, Series, StartPage, lngNoOfBooks, 0, False, CurrencyCode, blnIsBrRequired)
			' The lookup is passed 0 and False where the authorisation methods pass 1, and it is
			' passed this call's blnIsBrRequired as its last argument.
			If rsList.Rows.Count > 0 Then
				For Each rDRow In rsList.Rows
					'This is the NOt table field. This will be set from current value
					rDRow.Item("BranchCode") = BranchCode
					
					rDRow.Item("DispatchDate") = varWD
					rDRow.Item("DispatchBy") = lngUserID
					rDRow.Item("DispatchThru") = DispatchThru
					rDRow.Item("DispatchRegNo") = DispatchRegNo
					' Status 1 is the value PassRejectDespatch resets to 0 on rejection and
					' PassRejectForLostEntry restores for branch-level lost entries.
					rDRow.Item("Status") = 1
				Next rDRow
				blnSuccess = bData.InsertUpdateRecord(rsList)
				' Set only inside this branch, so an empty lookup returns the default False.
				MakeBranchQueueTrn = blnSuccess
			End If
			'------------------------------------------------------
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MakeBranchQueueTrn", gModuleName)
		Finally
			bBrInwChq = Nothing
			bData = Nothing
			bBankParams = Nothing
			rsList = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Thin wrapper returning the data layer's list of branch despatches awaiting authorisation.
	''' </summary>
	Public Function GetListForDespatchAutho() As DataTable
		Dim bData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			bData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			GetListForDespatchAutho = bData.GetListForDespatchAutho
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForDespatchAutho", gModuleName)
		Finally
			bData = Nothing
		End Try
	End Function
	
	'Pass Reject for branch despatch
	Public Function PassRejectDespatch(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As iBizEnums.EnumClass.TransactionPassRejectEnum) As Boolean
		'Mark for despatch in HO inventory
		Dim blnSuccess As Boolean = False
		' Supervisor pass or reject of a branch despatch queued by MakeBranchQueueTrn. The queue
		' record is always marked DespatchAutho 1, and on reject its Status becomes 9. The
		' matching stock rows are then either marked DispatchAuthorised or cleared back to Status
		' 0, and on pass, when branch input is not required, the branch summary gains the books.
		' The result is the stock save result, or False when the queue record is missing or its
		' save fails.
		Dim blnUpdateSucceed As Boolean
		Dim intpages As Short
		Dim strSeries As String = ""
		Dim iStLeaf As Integer
		Dim lgNoBooks As Integer
		Dim bBrInwChqTrn As Solroza.Banking.CBS.CBSData.dBranchInwardChqTrn
		Dim rsList As DataTable
		Dim rDRow As DataRow
		Dim blnBrRequired As Boolean = False
		
		Dim bBankPrms As bBankParameters
		Dim iBrCode As Integer
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim bChqBkSmmry As bChequeBookSummary
		Dim strCurrencyCode As String = ""
		Try
			
			'Mark for the branch queue AS authorised
			bBrInwChqTrn = New Solroza.Banking.CBS.CBSData.dBranchInwardChqTrn
			' The range to act on (branch, pages, series, start leaf, number of books) comes from
			' the stored queue record, not from the properties.
			rsList = bBrInwChqTrn.GetRecord(lgAuto, "")
			If rsList.Rows.Count Then
				iBrCode = rsList.Rows(0).Item("BranchCode")
				intpages = rsList.Rows(0).Item("Pages")
				strSeries = rsList.Rows(0).Item("Series")
				iStLeaf = rsList.Rows(0).Item("StartNo")
				lgNoBooks = rsList.Rows(0).Item("NoofBooks")
				
				'get the currency code of the
				rsList.Rows(0).Item("DespatchAutho") = 1
				' A null currency becomes "", which is what the stock lookup below then receives.
				strCurrencyCode = IIf(IsDBNull(rsList.Rows(0).Item("CurrencyCode")), "", rsList.Rows(0).Item("CurrencyCode"))
				' A value of 2 is the reject case; any other value is handled as a pass below only
				' when it equals 1.
				If intPassReject = 2 Then rsList.Rows(0).Item("Status") = 9
				
				'Mark the branch queue as authorised
				blnUpdateSucceed = bBrInwChqTrn.InsertUpdateRecord(rsList)
			End If
			
			' Nothing past the queue update runs unless it saved; blnUpdateSucceed is False by
			' default, also when no queue record was found.
			If blnUpdateSucceed Then
				'Mark for despatch in HO inventory
				'Check entries from setupmaster table
				bBankPrms = New bBankParameters
				If bBankPrms.GetRecord Then
					If bBankPrms.BrReqdForHOChqStkIssue = 1 Then
						blnBrRequired = True
					End If
				End If
				
				rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
				' The last argument is always True here, unlike in MakeBranchQueueTrn, which
				' passes the bank parameter.
				rsList = rData.GetListToMarkBranch(iBrCode, intpages, strSeries, iStLeaf, lgNoBooks, 1, False, strCurrencyCode, True)
				
				If rsList.Rows.Count > 0 Then
					For Each rDRow In rsList.Rows
						If intPassReject = 1 Then
							'MarkChequeBookAsDespatched
							rDRow.Item("DispatchAuthorised") = 1
						Else
							' On reject the branch is only cleared when branch input is not
							' required; otherwise the row keeps its branch and loses only its
							' dispatch details.
							If Not blnBrRequired Then
								rDRow.Item("BranchCode") = DBNull.Value
							End If
							rDRow.Item("DispatchBy") = DBNull.Value
							rDRow.Item("DispatchRegNo") = DBNull.Value
							rDRow.Item("DispatchDate") = DBNull.Value
							rDRow.Item("DispatchThru") = DBNull.Value
							rDRow.Item("Status") = 0
						End If
					Next rDRow
					blnUpdateSucceed = rData.InsertUpdateRecord(rsList)
					
					
					'Update the cheque book summary table to add the no of books
					'for the branch selected as we are transferring cheque books from HO inventory
					If Not blnBrRequired And intPassReject = 1 Then
						bChqBkSmmry = New bChequeBookSummary
						blnSuccess = bChqBkSmmry.GetRecord(iBrCode)
						
						' Adds the books to the counter for their page size; for example 5 books
						' of 20 pages raise Pages20 by 5. A size not listed leaves every counter
						' unchanged, but the record is still saved.
						Select Case intpages
							Case CSTPAGE10
								bChqBkSmmry.Pages10 = bChqBkSmmry.Pages10 + lgNoBooks
							Case CSTPAGE20
								bChqBkSmmry.Pages20 = bChqBkSmmry.Pages20 + lgNoBooks
							Case CSTPAGE25
								bChqBkSmmry.Pages25 = bChqBkSmmry.Pages25 + lgNoBooks
							Case CSTPAGE50
								bChqBkSmmry.Pages50 = bChqBkSmmry.Pages50 + lgNoBooks
							Case CSTPAGE100
								bChqBkSmmry.Pages100 = bChqBkSmmry.Pages100 + lgNoBooks
						End Select
						
						'update or insert
						If blnSuccess Then
							' GetRecord returning True means a summary row already exists for the
							' branch, so it is updated; otherwise a new row is inserted with
							' BranchCode set. The summary result does not change the value
							' returned.
							blnSuccess = bChqBkSmmry.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Update)
						Else
							bChqBkSmmry.BranchCode = iBrCode
							blnSuccess = bChqBkSmmry.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
						End If
					End If
				End If
			End If
			
			' Returns the stock save result, or the queue save result when no stock rows were
			' found.
			PassRejectDespatch = blnUpdateSucceed
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassRejectDespatch", gModuleName)
		End Try
	End Function
	
	'Forward customer queue
	Public Function MakeEntryInCustomerQueue()
		' Queues a stock range for a customer from HO. It inserts a customer inward record
		' carrying the charges, currency and dispatch details, lowers the branch summary by
		' lngNoOfBooks, and stamps the matching stock rows with the customer, account, dispatch
		' details and Status 1. The return type is undeclared, so the Boolean is returned as
		' Object.
		Dim bData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rsList As DataTable
		Dim rDRow As DataRow
		Dim bBrCustChqTrn As bCustomerInwardChqTrn
		Dim bchqBookSummary As bChequeBookSummary
		Dim varWD As Object
		Dim blnSuccess As Boolean
		Try
			
			bBrCustChqTrn = New bCustomerInwardChqTrn
			
			bchqBookSummary = New bChequeBookSummary
			bData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			
			varWD = FetchWorkingDate(0)
			
			' Fills the customer number from the account when the caller left it 0, so both the
			' queue record and the stock rows carry it.
			If CustNo = 0 Then
				CustNo = gCustomerID(Acno)
			End If
			
			With bBrCustChqTrn
				.BranchCode = BranchCode
				.Series = Series
				.Pages = Pages
				.StartNo = StartPage
				.NoofBooks = lngNoOfBooks
				.Despatch = 1
				.CustNo = CustNo
				.Acno = Acno
				.EntryDate = varWD
				.OperatorID = lngUserID
				.EntryFrom = "HO"
				.DispatchThru = DispatchThru
				.DispatchRegNo = DispatchRegNo
				.IssueCharges = ChequeBookIssueCharges
				.WaiveCharges = CheqBkIssuedWaivedCharges
				.CurrencyCode = CurrencyCode
				.PostageCharges = ChequeBookPostageCharges
				.ChequeType = ChequeType
				.ChequeValidity = ChequeValidity
				
				' Records originating here are marked with EntryFrom "HO".
				blnSuccess = .InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
				
				' A negative count removes the books from the branch summary;
				' PassRejectForCustomerDespatch adds NoofBooks back on rejection.
				bchqBookSummary.UpdateSummarisedPosition(BranchCode, Pages, -lngNoOfBooks)
			End With
			
			' Uses the same flags as MakeBranchQueueTrn except that the branch-required argument
			' is always True.
			rsList = bData.GetListToMarkBranch(BranchCode, Pages, Series, StartPage, lngNoOfBooks, 0, False, CurrencyCode, True)
			If rsList.Rows.Count > 0 Then
				For Each rDRow In rsList.Rows
					rDRow.Item("CustNo") = CustNo
					rDRow.Item("Acno") = Acno
					rDRow.Item("DispatchDate") = varWD
					rDRow.Item("DispatchBy") = lngUserID
					rDRow.Item("DispatchThru") = DispatchThru
					rDRow.Item("DispatchRegNo") = DispatchRegNo
					rDRow.Item("Status") = 1
				Next rDRow
				blnSuccess = bData.InsertUpdateRecord(rsList)
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MakeEntryInCustomerQueue", gModuleName)
		Finally
			' Assigned in Finally, so the value is the last result set: the stock save when rows
			' matched, otherwise the queue insert.
			MakeEntryInCustomerQueue = blnSuccess
			bBrCustChqTrn = Nothing
			bchqBookSummary = Nothing
			rsList = Nothing
			bData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Supervisor pass or reject of a customer despatch. On pass, it refuses when the supervisor
	''' entered the record, marks the stock rows despatch-authorised, creates one cheque book per
	''' stock row, updates the account's minimum balance and posts the issue charges. On reject, it
	''' sets the record's Status to 9, returns the books to the branch summary and resets the stock
	''' rows to HO stock with no customer. The record is marked Authorised with supervisor and date
	''' in both cases.
	''' </summary>
	Public Function PassRejectForCustomerDespatch(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As iBizEnums.EnumClass.TransactionPassRejectEnum, Optional ByRef vrTerminalNo As Object = Nothing) As Boolean
		'1. mark as authorised at customer level
		'2. mark as despatched
		Dim lgAccountNo As Double
		Dim lgTotalChgs As Decimal
		Dim lgTotalIssue As Decimal
		Dim iBrCode As Integer
		Dim iPages As Short
		Dim strSeries As String = ""
		Dim iStLeaf As Integer
		Dim lgNoBooks As Integer
		Dim iOpr As Integer
		Dim bCustBrInwChq As Solroza.Banking.CBS.CBSData.dCustomerInwardChqTrn
		Dim rsList As DataTable
		Dim rDRow As DataRow
		Dim bchqBook As bChequeBook
		Dim ichqBookSummary As bChequeBookSummary
		Dim blnSucceed As Boolean
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim vrWD As Object
		Dim strCurrencyCode As String = ""
		Dim lgHoTerminal As Integer
		Try
			
			bCustBrInwChq = New Solroza.Banking.CBS.CBSData.dCustomerInwardChqTrn
			bchqBook = New bChequeBook
			ichqBookSummary = New bChequeBookSummary
			
			rsList = bCustBrInwChq.GetRecord(lgAuto, "")
			vrWD = FetchWorkingDate(0)
			
			' A missing terminal number becomes 0 and is used as the entry and authorisation node
			' of the charge vouchers.
			If IsNothing(vrTerminalNo) Then
				lgHoTerminal = 0
			Else
				lgHoTerminal = CInt(vrTerminalNo)
			End If
			
			If rsList.Rows.Count Then
				If intPassReject = 1 Then
					'Check for VIOLATION OF FOUR EYES PRINCIPLE
					'CAN A SUPERVISOR MARK HE HIMSELF PUT IN AN ENTRY
					If Not IsDBNull(rsList.Rows(0).Item("Operator")) Then
						' Exit Function leaves the result False and still runs Finally; the reject
						' path skips this check.
						If rsList.Rows(0).Item("Operator") = iSpr Then
							'VIOLATION OF 4EYE PRINCIPLE
							'This operation can not be performed bcos u
							'entered the transaction yourself - Not allowed.
							PassRejectForCustomerDespatch = False
							ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0244") & "|"
							Exit Function
						End If
					End If
				End If
				
				' Everything below reads the range and charges from the stored queue record, not
				' from the properties.
				strCurrencyCode = IIf(IsDBNull(rsList.Rows(0).Item("CurrencyCode")), "", rsList.Rows(0).Item("CurrencyCode"))
				lgAccountNo = rsList.Rows(0).Item("Acno")
				
				iBrCode = rsList.Rows(0).Item("BranchCode")
				iPages = rsList.Rows(0).Item("Pages")
				strSeries = rsList.Rows(0).Item("Series")
				iStLeaf = rsList.Rows(0).Item("StartNo")
				lgNoBooks = rsList.Rows(0).Item("NoofBooks")
				iOpr = rsList.Rows(0).Item("Operator")
				
				rsList.Rows(0).Item("Authorised") = 1
				rsList.Rows(0).Item("Supervisor") = iSpr
				rsList.Rows(0).Item("AuthoDate") = vrWD
				' Both charge columns default to 0 when null; a waived amount of 0 later means the
				' full issue charge is posted.
				lgTotalIssue = IIf(IsDBNull(rsList.Rows(0).Item("IssueCharges")), 0, rsList.Rows(0).Item("IssueCharges"))
				lgTotalChgs = IIf(IsDBNull(rsList.Rows(0).Item("WaiveCharges")), 0, rsList.Rows(0).Item("WaiveCharges"))
				
				' Reverses the summary decrement made by MakeEntryInCustomerQueue, using the same
				' branch, pages and book count stored on the record.
				If intPassReject = 2 Then
					rsList.Rows(0).Item("Status") = 9
					
					'UPDATE THE SUMMARY TABLE
					ichqBookSummary.UpdateSummarisedPosition(CInt(rsList.Rows(0).Item("BranchCode")), CShort(rsList.Rows(0).Item("Pages")), CInt(rsList.Rows(0).Item("NoofBooks")))
				End If
				
				' When the queue record is missing blnSucceed stays False, so the stock rows are
				' left alone and False is returned.
				blnSucceed = bCustBrInwChq.InsertUpdateRecord(rsList)
			End If
			
			If blnSucceed Then
				'Mark for despatch in branch inventory
				rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
				' The flag 1 matches PassRejectDespatch and selects the rows that
				' MakeEntryInCustomerQueue stamped for this range.
				rsList = rData.GetListToMarkBranch(iBrCode, iPages, strSeries, iStLeaf, lgNoBooks, 1, False, strCurrencyCode, True)
				If rsList.Rows.Count > 0 Then
					For Each rDRow In rsList.Rows
						If intPassReject = 1 Then
							'MarkChequeBookAsDespatched
							rDRow.Item("DispatchAuthorised") = 1
							bchqBook.BranchCode = rDRow.Item("BranchCode")
							bchqBook.Acno = rDRow.Item("Acno")
							bchqBook.ChequeAlpha = rDRow.Item("Series")
							bchqBook.Pages = rDRow.Item("Pages")
							' Leaf numbers are assigned in row order from the start leaf: a start
							' of 101 with 25-page books gives books starting at 101, 126 and 151.
							bchqBook.ChequeNumber = iStLeaf
							bchqBook.IssuedOperator = iOpr
							bchqBook.IssuedDate = vrWD
							bchqBook.IssuedSupervisor = iSpr
							bchqBook.Authorised = 1
							bchqBook.LoggedInBranch = CSTHOBRCODE
							bchqBook.ChequeType = IIf(IsDBNull(rDRow.Item("ChequeType")), 0, rDRow.Item("ChequeType"))
							' Each book insert overwrites blnSucceed; only the later stock save
							' decides the returned value.
							blnSucceed = bchqBook.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
							iStLeaf = iStLeaf + rDRow.Item("Pages")
						Else
							'MarkChequeBookAsDespatchedFalse
							'Setting the zero value will make it an empty entry
							rDRow.Item("DispatchBy") = DBNull.Value
							rDRow.Item("DispatchRegNo") = DBNull.Value
							rDRow.Item("DispatchDate") = DBNull.Value
							rDRow.Item("DispatchThru") = DBNull.Value
							' The row goes back to the HO branch code with Status 0 and no
							' customer or account, making it available for issue again.
							rDRow.Item("BranchCode") = CSTHOBRCODE
							rDRow.Item("Status") = 0
							rDRow.Item("CustNo") = DBNull.Value
							rDRow.Item("Acno") = DBNull.Value
						End If
					Next rDRow
					' Saves every stock row in one call after the loop.
					blnSucceed = rData.InsertUpdateRecord(rsList)
					
					If intPassReject = 1 Then
						' The minimum balance update uses this object's ChequeType property rather
						' than the type stored on the stock rows.
						If bchqBook Is Nothing Then bchqBook = New bChequeBook
						'update minimum balance in account master
						bchqBook.UpdateMinBalanceInAcMst(lgAccountNo, ChequeType)
						
						' Leaves charged are books times pages, for example 2 books of 25 pages
						' give 50. The posted amount is the waived charge when nonzero and
						' otherwise the full issue charge, and the full issue charge is passed as
						' the actual amount. The method's result is not checked.
						GenerateChargesVouchers(iBrCode, lgAccountNo, lgNoBooks * iPages, iSpr, lgHoTerminal, IIf(lgTotalChgs = 0, lgTotalIssue, lgTotalChgs), lgTotalIssue)
					End If
				End If
			End If
			
			' Returns the stock save result; charge posting does not change it.
			PassRejectForCustomerDespatch = blnSucceed
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassRejectForCustomerDespatch", gModuleName)
		Finally
			rsList = Nothing
			bCustBrInwChq = Nothing
			bchqBook = Nothing
			ichqBookSummary = Nothing
			rData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Thin wrapper returning the data layer's HO list of customer despatches awaiting
	''' authorisation.
	''' </summary>
	Public Function GetListForCustomerDespatchAutho() As DataTable
		Dim rDespatchAutho As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rs As DataTable
		Try
			rDespatchAutho = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rs = rDespatchAutho.GetListForCustomerDespatchAuthoHO
			GetListForCustomerDespatchAutho = rs
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForCustomerDespatchAutho", gModuleName)
		Finally
			rs = Nothing
			rDespatchAutho = Nothing
		End Try
	End Function
	
	'HO User marks lost or not lost
	'Inventory at Ho for HO cheque book
	Public Function MarkLostAtHOLevel(ByVal intHOInd As Short) As Boolean
		' Marks a stock range lost and records it. intHOInd 1 selects the HO-level inventory rows
		' and 2 the branch-level rows; every selected row gets Status 9 and is saved, then a lost
		' inward record with IsHOEntry 1 is inserted. Any other intHOInd leaves the table empty
		' and returns False, as does an empty lookup.
		Dim blnSuccess As Boolean
		'Update the inventory in HO data to indicate
		'the lost status
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rs As New DataTable
		Dim rDRow As DataRow
		Dim bLostTrn As bLostInwardChqTrn
		Dim varWD As Object
		
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			varWD = FetchWorkingDate(0)
			'intHOInd = 1 implies Mark Lost
			'Add - 28/06/1999
			If intHOInd = 1 Then
				' The False argument differs from the True that PassRejectForLostEntry passes when
				' reading the same range back.
				rs = rData.GetListToMarkLOSTATHOLevel(BranchCode, Pages, Series, StartPage, lngNoOfBooks, False, CurrencyCode)
			ElseIf intHOInd = 2 Then 
				'Mark lost inventory at branch level
				rs = rData.GetListToMarkLOSTATHO_BRLevel(BranchCode, Pages, Series, StartPage, lngNoOfBooks, False, CurrencyCode)
			End If
			' Nonzero row count counts as True here under Option Strict Off.
			If rs.Rows.Count Then
				For Each rDRow In rs.Rows
					rDRow.Item("Status") = 9
				Next 
				blnSuccess = rData.InsertUpdateRecord(rs)
				
				'-----------------------------------------
				bLostTrn = New bLostInwardChqTrn
				
				' HOInd is stored so PassRejectForLostEntry knows which inventory level to
				' restore.
				With bLostTrn
					.BranchCode = BranchCode
					.EntryDate = varWD
					.StartNo = StartPage
					.Pages = Pages
					.Series = Series
					.NoofBooks = lngNoOfBooks
					.OperatorID = lngUserID
					.ReferStr = RemarksForLost
					.HOInd = intHOInd
					.IsHOEntry = 1
					.CurrencyCode = CurrencyCode
					blnSuccess = .InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
				End With
				
				' Returns the lost-record insert result; the stock save result is overwritten.
				MarkLostAtHOLevel = blnSuccess
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkLostAtHOLevel", gModuleName)
		Finally
			rData = Nothing
			rs = Nothing
			bLostTrn = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Thin wrapper; blnHOInventory chooses between HO and branch inventory in the data layer's
	''' lost-entry series list.
	''' </summary>
	Public Function GetSeriesListForLostATHOLevel(ByVal intPages As Short, ByVal lgBranchId As Integer, ByVal blnHOInventory As Boolean) As DataTable
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			GetSeriesListForLostATHOLevel = rData.GetAvailableSeriesForLostEntry(intPages, lgBranchId, blnHOInventory)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetSeriesListForLostATHOLevel", gModuleName)
		Finally
			rData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Supervisor pass or reject of a lost entry. The lost record is always marked Authorised with
	''' the working date. On reject its Status becomes 9 and the inventory range is restored from
	''' the stored values: HOInd 1 rows go back to Status 0 and HOInd 2 rows back to Status 1. The
	''' result is the last save made, or False when the record is missing.
	''' </summary>
	Public Function PassRejectForLostEntry(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As iBizEnums.EnumClass.TransactionPassRejectEnum) As Boolean
		Dim rLostTrn As Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
		Dim blnUpdateSucceed As Boolean
		Dim varWD As Object
		Dim rsList As New DataTable
		Dim rsList1 As New DataTable
		Dim rDRow As DataRow
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			
			varWD = FetchWorkingDate(0)
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rLostTrn = New Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
			' The range to restore comes from this stored lost record, not from the properties.
			rsList = rLostTrn.GetRecord(lgAuto, Nothing)
			If rsList.Rows.Count Then
				rsList.Rows(0).Item("AuthoDate") = varWD
				rsList.Rows(0).Item("Authorised") = 1
				If intPassReject = 2 Then
					rsList.Rows(0).Item("Status") = 9
				End If
				blnUpdateSucceed = rLostTrn.InsertUpdateRecord(rsList)
				If intPassReject = 2 Then
					'If 9 is passed then 0 will be passed in the arguement over which
					'the current status 1 will be updated
					If rsList.Rows(0).Item("HOInd") = 1 Then
						'Mark HO inventory as available again
						rsList1 = rData.GetListToMarkLOSTATHOLevel(CInt(rsList.Rows(0).Item("BranchCode")), CShort(rsList.Rows(0).Item("Pages")), CStr(rsList.Rows(0).Item("Series")), CInt(rsList.Rows(0).Item("StartNo")), CInt(rsList.Rows(0).Item("NoofBooks")), True, rsList.Rows(0).Item("CurrencyCode").ToString)
						
						' Status 0 matches the value PassRejectDespatch and
						' PassRejectForCustomerDespatch give rows returned to HO stock.
						For Each rDRow In rsList1.Rows
							rDRow.Item("Status") = 0
						Next rDRow
					End If
					
					If rsList.Rows(0).Item("HOInd") = 2 Then
						'Mark inventory at branch level as despatched again
						rsList1 = rData.GetListToMarkLOSTATHO_BRLevel(CInt(rsList.Rows(0).Item("BranchCode")), CShort(rsList.Rows(0).Item("Pages")), CStr(rsList.Rows(0).Item("Series")), CInt(rsList.Rows(0).Item("StartNo")), CInt(rsList.Rows(0).Item("NoofBooks")), True, rsList.Rows(0).Item("CurrencyCode").ToString)
						For Each rDRow In rsList1.Rows
							rDRow.Item("Status") = 1
						Next rDRow
						
					End If
					' Runs for every reject; with an HOInd other than 1 or 2 it saves the empty
					' table created at the start.
					blnUpdateSucceed = rData.InsertUpdateRecord(rsList1)
				End If
				' Reports the inventory save on reject and the lost-record save on pass.
				PassRejectForLostEntry = blnUpdateSucceed
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassRejectForLostEntry", gModuleName)
		Finally
			rData = Nothing
			rsList = Nothing
			rLostTrn = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Thin wrapper returning the data layer's count of issued books for the page size and branch.
	''' </summary>
	Public Function GetTotalIssuedBooks(ByVal intPages As Short, ByVal lgBranchId As Integer) As Integer
		Dim rData As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			rData = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			GetTotalIssuedBooks = rData.GetTotalIssuedBooks(intPages, lgBranchId)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetTotalIssuedBooks", gModuleName)
		Finally
			rData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' First-stage check for issue to a branch. Branch 0 is refused only when the bank parameter
	''' requires a branch, and that message replaces ErrorStr. Otherwise the branch is looked up by
	''' isValidBranch, including branch 0 when no branch is required.
	''' </summary>
	Public Function IsValidIssueToBranchMain() As Boolean
		Dim bBankParameters As bBankParameters
		IsValidIssueToBranchMain = True
		Try
			bBankParameters = New bBankParameters
			' This reads the parameter from a new object without calling GetRecord, and it can
			' only raise the shared flag, never clear it.
			If bBankParameters.BrReqdForHOChqStkIssue = 1 Then blnIsBrInputReqd = True
			If BranchCode = 0 And blnIsBrInputReqd = True Then
				IsValidIssueToBranchMain = False
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0273")
			Else
				If Not isValidBranch Then
					IsValidIssueToBranchMain = False
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidIssueToBranchMain", gModuleName)
		Finally
			bBankParameters = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Second-stage check for issue to a branch. It collects every failing basic check into
	''' ErrorStr (series empty, start leaf 0 or not valid for the page size, no books) and calls
	''' isBranchIssuePossible only when all of them pass. For example an empty series and 0 books
	''' add two messages.
	''' </summary>
	Public Function IsValidIssueToBranchDtl() As Boolean
		Dim bBankParameters As bBankParameters
		
		IsValidIssueToBranchDtl = True
		Try
			' Resets the shared flag before reloading it, so isBranchIssuePossible sees this
			' parameter read and not a value left by an earlier call.
			blnIsBrInputReqd = False
			bBankParameters = New bBankParameters
			If bBankParameters.GetRecord Then
				If bBankParameters.BrReqdForHOChqStkIssue = 1 Then
					blnIsBrInputReqd = True
				End If
			End If
			
			If Series = "" Then
				IsValidIssueToBranchDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
			End If
			
			' A zero start leaf adds the same message as an empty series.
			If StartPage = 0 Then
				IsValidIssueToBranchDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
			Else
				If Not ValidStartNo(StartPage, Pages) Then
					IsValidIssueToBranchDtl = False
				End If
			End If
			
			If lngNoOfBooks = 0 Then
				IsValidIssueToBranchDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
			End If
			
			' Stock queries run only after the inputs are complete, so their messages never mix
			' with input errors.
			If IsValidIssueToBranchDtl = True Then
				If Not isBranchIssuePossible Then
					IsValidIssueToBranchDtl = False
				End If
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidIssueToBranchDtl", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Second-stage check for issue to a customer, following the same pattern as
	''' IsValidIssueToBranchDtl. It also computes the issue charge and the waived charge into the
	''' public charge fields on every call, even when validation fails.
	''' </summary>
	Public Function IsValidIssueToCustomerDtl() As Boolean
		
		Dim dblID As Double
		Dim vrWD As Object
		IsValidIssueToCustomerDtl = True
		Try
			vrWD = FetchWorkingDate(0)
			
			If Series = "" Then
				IsValidIssueToCustomerDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
			End If
			
			If StartPage = 0 Then
				IsValidIssueToCustomerDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0272") & "|"
			Else
				If Not ValidStartNo(StartPage, Pages) Then
					IsValidIssueToCustomerDtl = False
				End If
			End If
			
			If lngNoOfBooks = 0 Then
				IsValidIssueToCustomerDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
			End If
			
			If IsValidIssueToCustomerDtl = True Then
				If Not isCustomerIssuePossible Then
					IsValidIssueToCustomerDtl = False
				End If
			End If
			
			' Charges are computed on the total leaves, books times pages; dblID only receives the
			' charge account number.
			ChequeBookIssueCharges = getChequeBookIssueChgs(Acno, lngNoOfBooks * Pages, dblID)
			' Charge type 5 is the same charge number that getChequeBookIssueChgs uses; a 0 result
			' means no waiver applies.
			CheqBkIssuedWaivedCharges = getWaivedCharges(Acno, vrWD, 5, ChequeBookIssueCharges)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidIssueToCustomerDtl", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Looks the branch up by mvarBranchCode and sets BranchName when found. A missing branch, a
	''' system lock or maintenance mode each fail; the lock is tested first, so only one of those
	''' two messages is added.
	''' </summary>
	Private Function isValidBranch() As Boolean
		Dim blnValid As Boolean
		Dim bBrMaster As bBranchMaster
		
		isValidBranch = True
		Try
			bBrMaster = New bBranchMaster
			
			blnValid = bBrMaster.GetRecord(mvarBranchCode)
			If Not blnValid Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0274") & "|"
				isValidBranch = False
			Else
				BranchName = bBrMaster.Name
				If bBrMaster.SystemLock <> 0 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0275") & "|"
					
					isValidBranch = False
					
				ElseIf bBrMaster.MaintainanceMode <> 0 Then 
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0276") & "|"
					isValidBranch = False
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "isValidBranch", gModuleName)
		Finally
			bBrMaster = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Delegates to BusinessCommon.ValidStartCheqBookNo and appends its message to ErrorStr. The
	''' parameter Pages hides the class property inside this method.
	''' </summary>
	Private Function ValidStartNo(ByVal StartNumber As Integer, ByVal Pages As Short) As Boolean
		Dim errStr As String
		Dim iBus As BusinessCommon
		errStr = ""
		ValidStartNo = True
		Try
			iBus = New BusinessCommon
			If Not iBus.ValidStartCheqBookNo(StartNumber, Pages, errStr) Then
				ValidStartNo = False
				ErrorStr = ErrorStr & errStr
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "ValidStartNo", gModuleName)
		Finally
			iBus = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Two stock tests for the requested branch range. Any rows from IsValidForIssueToBranch add a
	''' conflict message but do not stop the checks. The available stock must then cover the
	''' request: no rows, or fewer rows than lngNoOfBooks, fail. For example 3 rows for 5 books fail
	''' with Msg0279.
	''' </summary>
	Private Function isBranchIssuePossible() As Boolean
		Dim rStock As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rsStockCheck As DataTable
		
		Try
			rStock = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			isBranchIssuePossible = True
			rsStockCheck = rStock.IsValidForIssueToBranch(BranchCode, Pages, Series, StartPage, lngNoOfBooks, blnIsBrInputReqd, CurrencyCode)
			If rsStockCheck.Rows.Count <> 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0277") & "|"
				isBranchIssuePossible = False
			End If
			
			' Uses the shared blnIsBrInputReqd set by IsValidIssueToBranchDtl, and the currency
			' set by the caller.
			rsStockCheck = rStock.IsStockAvailableForIssue(BranchCode, Pages, Series, StartPage, lngNoOfBooks, blnIsBrInputReqd, CurrencyCode)
			If rsStockCheck.Rows.Count = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0278") & "|"
				isBranchIssuePossible = False
				Exit Function
			End If
			If rsStockCheck.Rows.Count < lngNoOfBooks Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0279") & "|"
				isBranchIssuePossible = False
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "isBranchIssuePossible", gModuleName)
		Finally
			rsStockCheck = Nothing
			rStock = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Customer counterpart of isBranchIssuePossible. The branch is taken from the account number,
	''' the branch flag is always True and the currency is always "". When no stock is available, an
	''' extra lookup picks between two messages.
	''' </summary>
	Private Function isCustomerIssuePossible() As Boolean
		Dim rStock As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim chData As Solroza.Banking.CBS.CBSData.dChequeBook
		Dim rsStockCheck As DataTable
		Dim lgBranchCode As Integer
		
		Try
			
			rStock = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			isCustomerIssuePossible = True
			'Database operation - Retrieve branch code of account number
			'with this account number
			If Acno > 0 Then
				' The branch is the first four digits of the account number as text: 1234000567
				' gives 1234. A zero account leaves the branch at 0.
				lgBranchCode = Val(Mid(CStr(Acno), 1, 4))
			End If
			'End db operation
			
			rsStockCheck = rStock.IsValidForIssueToBranch(lgBranchCode, Pages, Series, StartPage, lngNoOfBooks, True, "")
			If rsStockCheck.Rows.Count <> 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0259") & "|"
				isCustomerIssuePossible = False
			End If
			
			rsStockCheck = rStock.IsStockAvailableForIssue(lgBranchCode, Pages, Series, StartPage, lngNoOfBooks, True, "")
			If rsStockCheck.Rows.Count = 0 Then
				'Added 9.25.97 to check if issue by chance
				'any other teller is issuing cheque book to some customer
				'for this start number
				chData = New Solroza.Banking.CBS.CBSData.dChequeBook
				' Distinguishes a range already issued to another customer (Msg0258) from plain
				' lack of stock (Msg0259); both stop the check.
				If chData.CheckAlreadyCheqBkIssuedForNewIssue(StartPage, Series) Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0258") & "|"
					isCustomerIssuePossible = False
					Exit Function
				Else
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0259") & "|"
					isCustomerIssuePossible = False
					Exit Function
				End If
			End If
			' Fewer rows than books requested fails even when some stock exists: 2 rows for 3
			' books add Msg0260.
			If rsStockCheck.Rows.Count < lngNoOfBooks Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0260") & "|"
				isCustomerIssuePossible = False
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "isCustomerIssuePossible", gModuleName)
		Finally
			rsStockCheck = Nothing
			rStock = Nothing
			chData = Nothing
		End Try
	End Function
	
	''' <summary>
	''' First-stage check for issue to a customer: account 0 replaces ErrorStr with Msg0255 and
	''' stops; otherwise IsValidAccount decides.
	''' </summary>
	Public Function IsValidIssueToCustomerMain() As Boolean
		IsValidIssueToCustomerMain = True
		Try
			If Acno = 0 Then
				IsValidIssueToCustomerMain = False
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0255") & "|"
				Exit Function
			End If
			
			If Not IsValidAccount Then
				IsValidIssueToCustomerMain = False
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidIssueToCustomerMain", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Loads the account and copies customer number, name, type code and currency into this object,
	''' so a successful check also sets CustNo for MakeEntryInCustomerQueue. Base types 5 and 6 are
	''' refused outright; other accounts must pass bAccounts.IsValidAccount, whose message is
	''' appended.
	''' </summary>
	Private Function IsValidAccount() As Boolean
		Dim bAc As bAccounts
		Dim blnValid As Boolean
		Try
			bAc = New bAccounts
			IsValidAccount = True
			
			blnValid = bAc.GetRecord(Acno, Nothing, 0, 0.0F, True, True)
			If blnValid Then
				CustNo = bAc.CustomerNumber
				AccountName = bAc.Name
				AcType = bAc.AccountType.AlphaCode
				AcCurrency = bAc.CurrencyCode
				'Check for base type
				If bAc.BaseType <> 5 And bAc.BaseType <> 6 Then
					' For other base types the account's own check decides, and its ErrorStr is
					' appended with a "|".
					If Not bAc.IsValidAccount Then
						IsValidAccount = False
						ErrorStr = ErrorStr & bAc.ErrorStr & "|"
					End If
				Else
					IsValidAccount = False
					ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0256") & "|"
				End If
			Else
				IsValidAccount = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0171") & "|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
		Finally
			bAc = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Works out the cheque book issue charge for the given number of leaves.
	''' bChargeCalc.GetFunctionType chooses the calculation for charge number 5 and returns the
	''' charge account through dblPLAcNo, which is passed back to the caller. An unhandled function
	''' type returns 0.
	''' </summary>
	Private Function getChequeBookIssueChgs(ByVal dblAcNo As Double, ByVal lgTotalLeafs As Integer, ByRef dblReturnPLAc As Object) As Decimal
		Dim iFunctionTypeCheq As iBizEnums.EnumClass.ChgCalFunction
		Dim iBranchCode As Integer
		Dim strMsgCode As String = ""
		Dim strParticulars As String = ""
		Dim bChrgCalc As bChargeCalc
		Dim vrWD As Object
		Dim dblPLAcNo As Double
		
		Try
			bChrgCalc = New bChargeCalc
			
			' Same first-four-digits rule as isCustomerIssuePossible: account 5678000123 gives
			' branch 5678.
			iBranchCode = Val(Mid(CStr(dblAcNo), 1, 4))
			vrWD = FetchWorkingDate(0)
			
			iFunctionTypeCheq = bChrgCalc.GetFunctionType(dblAcNo, 5, iBranchCode, strMsgCode, strParticulars, dblPLAcNo, 0, 0)
			dblReturnPLAc = dblPLAcNo
			Select Case iFunctionTypeCheq
				Case iBizEnums.EnumClass.ChgCalFunction.TransactionCharge
					getChequeBookIssueChgs = bChrgCalc.TrnChgForAmtnBT(dblAcNo, iBranchCode, strParticulars, 5, lgTotalLeafs, lgTotalLeafs, vrWD, dblPLAcNo)
				Case iBizEnums.EnumClass.ChgCalFunction.AccountTypeCharge
					getChequeBookIssueChgs = bChrgCalc.TrnChgForAmtTypeOnly(dblAcNo, iBranchCode, strParticulars, 5, lgTotalLeafs, vrWD, dblPLAcNo)
				Case iBizEnums.EnumClass.ChgCalFunction.BaseTypeCharge
					getChequeBookIssueChgs = bChrgCalc.TrnChgForBaseTypeOnly(dblAcNo, iBranchCode, strParticulars, 5, lgTotalLeafs, vrWD, dblPLAcNo)
			End Select
		Catch ex As Exception
			Throw LANVOVEXError(ex, "getChequeBookIssueChgs", gModuleName)
		Finally
			bChrgCalc = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Returns True when paying the charge would leave the account's free balance below its limit,
	''' adding Msg0280 to sOutAcMsg. An account that cannot be loaded returns False. A
	''' cheque-book-not-allowed status only adds Msg0261 and does not by itself make the result
	''' True.
	''' </summary>
	Private Function IsBalanceShort(ByVal pAcNo As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object) As Boolean
		Dim lgFreeAmount As Decimal
		Dim bAc As bAccounts
		Try
			bAc = New bAccounts
			If bAc.GetRecord(pAcNo, Nothing, 0, 0.0F, True, True) Then
				With bAc.AccountMaster
					'fix for freeze
					If bAc.Status = iBizEnums.EnumClass.AccountStatusEnum.CHEQUE_BOOK_NOT_ISSUED_ALLOWED Then
						sOutAcMsg = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0261") & "|"
					End If
					' Free amount is clear plus flexi balance plus drawing power, minus the charge
					' and the frozen amount. For example 500 + 0 + 0 - 50 - 100 = 350, which
					' against a limit of 400 is short.
					lgFreeAmount = .ClearBalance + .FlexiBalance + .DrawingPower - pChgAmt - .FreezingAmount
					'check for positive only account
					If lgFreeAmount < .WithBalLimit Then
						IsBalanceShort = True
						sOutAcMsg = sOutAcMsg & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0280") & "|"
					End If
				End With
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsBalanceShort", gModuleName)
		Finally
			bAc = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Posts the issue charge as two vouchers: a credit to the charge account and a debit to the
	''' customer account, both for crChgAmt, with crActualAmt recorded as the actual charge. When
	''' the balance is short it also records a pending charge first, and the vouchers are still
	''' posted. Nothing is posted when the amount is 0 or no charge account is found, and True is
	''' returned whenever no error is raised.
	''' </summary>
	Private Function GenerateChargesVouchers(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal lgLeafs As Integer, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal crChgAmt As Decimal, ByVal crActualAmt As Decimal) As Boolean
		Dim lgPLAcno As Double
		Dim crTotalChgs As Decimal
		Dim blnBalanceShort As Boolean = False
		Dim bPendingChg As bPendingCharges
		Dim trnData As bDailyTransactions
		Dim strMsg As String = ""
		Dim varWD As Object
		Try
			' Working date of the customer's branch, unlike the branch-0 date used elsewhere in
			' this class.
			varWD = FetchWorkingDate(lgBranchId)
			' This call supplies lgPLAcno through its ByRef argument; the amounts posted come from
			' crChgAmt.
			crTotalChgs = getChequeBookIssueChgs(dblAcNo, lgLeafs, lgPLAcno)
			If crChgAmt > 0 And lgPLAcno > 0 Then
				blnBalanceShort = IsBalanceShort(dblAcNo, strMsg, crChgAmt)
				' The pending charge keeps the full amount as both Amount and PendingAmount, with
				' the operator recorded as both operator and supervisor.
				If blnBalanceShort Then
					bPendingChg = New bPendingCharges
					'Insert in pending charges
					With bPendingChg
						.Acno = dblAcNo
						.BranchCode = lgBranchId
						.PLAcNo = lgPLAcno
						.Amount = crChgAmt
						.ChargesNo = 5
						.ChargesDate = FetchWorkingDate(lgBranchId)
						.EntryNode = lgTerminalNo
						.PendingAmount = crChgAmt
						.OperatorID = lgOpr
						.Supervisor = lgOpr
						.TrnType = 15
						.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
					End With
					VoucherGenMsg = strMsg & String.Format(CStr(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0263")), crChgAmt)
				End If
				
				'Insert in daily trn and post
				trnData = New bDailyTransactions
				' The credit leg is inserted first so its TrnAuto can be quoted in VoucherGenMsg.
				With trnData
					.AcNo = lgPLAcno
					.CrDr = iBizEnums.EnumClass.TransactionNatureEnum.Credit
					.Amount = crChgAmt
					.TrnType = 15
					.BranchCode = lgBranchId
					.OperatorID = lgOpr
					.Supervisor = lgOpr
					.TrnProcessType = iBizEnums.EnumClass.TransProcessEnum.SchedulerProcess
					.SystemGenerated = 1
					.ChequeDate = varWD
					.EntryNode = lgTerminalNo
					.AuthorisationNode = lgTerminalNo
					.AuthorisationTime = Now
					.ActualCharge = crActualAmt
					.Particulars = "Cheque Book Isssue Charges:Acno #" & dblAcNo
					.VoucherType = iBizEnums.EnumClass.VoucherTypesEnum.CASH_INTEREST_CALC_CHARGES_VOUCHER
					.VoucherTakenFrom = iBizEnums.EnumClass.ModuleTypesEnum.PostageCharges
					.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
					VoucherGenMsg = String.Format(CStr(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0264")), .TrnAuto, crChgAmt) & "|"
					' Clearing TrnAuto before the second insert keeps the credit voucher's number
					' off the debit leg; the amount, type, branch, nodes and other fields set for
					' the credit remain on the object.
					.TrnAuto = 0
					.AcNo = dblAcNo
					.CrDr = iBizEnums.EnumClass.TransactionNatureEnum.Debit
					.TrnProcessType = iBizEnums.EnumClass.TransProcessEnum.SchedulerProcess
					.Particulars = "Cheque Book Issue Charges"
					.InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Insert)
					' The final message holds both voucher numbers and amounts followed by any
					' balance message from IsBalanceShort.
					VoucherGenMsg = VoucherGenMsg & String.Format(CStr(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265")), .TrnAuto, crChgAmt) & "|" & strMsg
				End With
				
			End If
			
			GenerateChargesVouchers = True
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateChargesVouchers", gModuleName)
		Finally
			bPendingChg = Nothing
			trnData = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Returns the charge left after a waiver percentage: 200 with a 25 percent waiver gives 200 -
	''' 50 = 150. With no waiver record for the account, charge type and date, or a percentage of 0,
	''' the result is 0.
	''' </summary>
	Private Function getWaivedCharges(ByVal dblAcNo As Double, ByVal vTrnDate As Object, ByVal iChgType As iBizEnums.EnumCharges.ChargesEnum, ByVal crCalcAmount As Decimal) As Decimal
		Dim bWaivedCharges As bChargesWaiver
		
		Try
			bWaivedCharges = New bChargesWaiver
			If bWaivedCharges.GetRecordByAcno_ChgType_Date(dblAcNo, vTrnDate, iChgType) Then
				If bWaivedCharges.Percentage > 0 Then
					getWaivedCharges = crCalcAmount - ((crCalcAmount * bWaivedCharges.Percentage) / 100)
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "getWaivedCharges", gModuleName)
		Finally
			bWaivedCharges = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Thin wrapper returning the data layer's list of despatches to acknowledge for a dispatch
	''' date and branch.
	''' </summary>
	Public Function GetListForAcknowledgement(ByVal vrDispatchDate As Object, ByVal lgBranchId As Integer) As DataTable
		Dim bchk As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		
		Try
			bchk = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			GetListForAcknowledgement = bchk.GetListForAcknowledgement(vrDispatchDate, lgBranchId)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForAcknowledgement", gModuleName)
		Finally
			bchk = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Passes the string of auto numbers unchanged to the data layer and returns its result.
	''' </summary>
	Public Function MarkAcknowledgement(ByVal strAutoNos As String) As Boolean
		Dim bAck As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		
		Try
			bAck = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			MarkAcknowledgement = bAck.MarkAcknowledgement(strAutoNos)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkAcknowledgement", gModuleName)
		Finally
			bAck = Nothing
		End Try
	End Function
	
	
	''' <summary>
	''' Finds one stock row by branch, account, series, start leaf and pages and loads it into
	''' rsMain and the properties. With no match it returns False and leaves the properties
	''' unchanged.
	''' </summary>
	Public Function GetUniqueRecordByParam(ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As Boolean
		Dim bchequebookstock As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Try
			bchequebookstock = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rsMain = bchequebookstock.GetUniqueRecordByParam(lgBranchCode, dblAcNo, strSeries, lgStartNo, intPages)
			If rsMain.Rows.Count Then
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkAcknowledgement", gModuleName)
		Finally
			bchequebookstock = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Marks a stock book for deletion or unmarks it. intInd 1 sets Status 9; intInd 2 sets Status
	''' 1 and, depending on the two bUnMark flags, clears the account and customer and resets status
	''' and dispatch details. The row is then saved through InsertUpdateRecord. It returns True when
	''' no row matched, since nothing needed saving.
	''' </summary>
	Public Function MarkUnMarkChequeBookDelete(ByVal intInd As Short, ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As Boolean
		Dim blnResult As Boolean = True
		Try
			If GetRecordForDeletionMarking(intInd, lgBranchCode, dblAcNo, strSeries, lgStartNo, intPages) Then
				If intInd = 1 Then
					mvarStatus = 9
				ElseIf intInd = 2 Then 
					mvarStatus = 1
					' On a single-line If every colon-separated statement belongs to the Then
					' part, so both fields are cleared only when the flag is set; the zeros are
					' then written as nulls by FillRs.
					If bUnMarkAc_CustNo Then mvarAcno = 0 : mvarCustNo = 0
					' This overrides the Status 1 set just above with 0, and the DBNull date and
					' empty strings are stored as nulls by FillRs.
					If bUnMark_Status Then mvarStatus = 0 : mvarDispatchAuthorised = 0 : mvarDispatchBy = 0 : mvarDispatchDate = System.DBNull.Value : mvarDispatchRegNo = "" : mvarDispatchThru = ""
				End If
				' rsMain already holds the loaded row, so this updates it rather than taking the
				' new-row path.
				blnResult = InsertUpdateRecord(iBizEnums.EnumClass.DataUpdateEnum.Update)
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkUnMarkChequeBookDelete", gModuleName)
		End Try
		Return blnResult
	End Function
	
	''' <summary>
	''' Branch 0 fails with Msg0267, which replaces ErrorStr; otherwise the result is isValidBranch,
	''' which also fills BranchName. bHOInventory is not read here.
	''' </summary>
	Public Function IsValidForLostMain(ByVal bHOInventory As Boolean) As Boolean
		IsValidForLostMain = True
		Try
			If BranchCode = 0 Then
				IsValidForLostMain = False
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0267") & "|"
				Exit Function
			End If
			IsValidForLostMain = isValidBranch
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidForLostMain", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Checks a lost-entry range: series, branch, start leaf and book count are all tested so their
	''' messages accumulate, and stock is looked up only when all of them pass. An empty series
	''' replaces ErrorStr rather than appending, so it must come first.
	''' </summary>
	Public Function IsValidForLostDtl(ByVal bHOInventory As Boolean) As Boolean
		Dim varWD As Object
		
		IsValidForLostDtl = True
		Try
			varWD = FetchWorkingDate(0)
			
			If Series = "" Then
				IsValidForLostDtl = False
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
			End If
			
			' The branch is validated again here even though IsValidForLostMain checked it.
			If Not isValidBranch Then
				IsValidForLostDtl = False
			End If
			
			If StartPage = 0 Then
				IsValidForLostDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0272") & "|"
			Else
				If Not ValidStartNo(StartPage, Pages) Then
					IsValidForLostDtl = False
				End If
			End If
			
			If lngNoOfBooks = 0 Then
				IsValidForLostDtl = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
			End If
			
			If IsValidForLostDtl = True Then
				If Not IsStockAvailForLost(BranchCode, Pages, Series, StartPage, lngNoOfBooks, bHOInventory) Then
					IsValidForLostDtl = False
				End If
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidForLostDtl", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Returns False when the data layer finds no stock for the range (Msg0271) or fewer rows than
	''' books (Msg0260). The count sent to the data layer and the count compared are both the
	''' lngNoOfBooks field.
	''' </summary>
	Public Function IsStockAvailForLost(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal bHOInventory As Boolean) As Boolean
		Dim bLostEntry As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim rsStockCheck As DataTable
		
		IsStockAvailForLost = True
		Try
			bLostEntry = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rsStockCheck = bLostEntry.IsStockAvailForLost(lgBranchId, intPages, strSeries, lgStartNo, lngNoOfBooks, bHOInventory)
			If rsStockCheck.Rows.Count = 0 Then
				IsStockAvailForLost = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0271") & "|"
				Exit Function
			End If
			If rsStockCheck.Rows.Count < lngNoOfBooks Then
				IsStockAvailForLost = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0260") & "|"
				IsStockAvailForLost = False
				Exit Function
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsStockAvailForLost", gModuleName)
		Finally
			bLostEntry = Nothing
			rsStockCheck = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Loads the stock row selected for deletion marking into rsMain and the properties;
	''' MarkUnMarkChequeBookDelete depends on this load before it edits and saves the row. It
	''' returns False with the properties unchanged when nothing matches.
	''' </summary>
	Public Function GetRecordForDeletionMarking(ByVal pMarkInd As Short, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal iPages As Short) As Boolean
		Dim rsList As Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
		Dim strMsgCode As String = ""
		Try
			rsList = New Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO
			rsMain = rsList.GetRecordForDeletionMarking(pMarkInd, pBranchCode, pAcNo, pSeries, pStartNo, iPages)
			If rsMain.Rows.Count = 0 Then
				Return False
			Else
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordForDeletionMarking", gModuleName)
		Finally
			rsList = Nothing
		End Try
	End Function
	
End Class
