' Holds one auction bid entry as typed properties and moves it between those properties and a
' DataTable row supplied by the dTrnAuctionEntry data layer. GetRecord loads the table into rsMain
' and copies its first row into the properties; InsertUpdateRecord copies the properties back into
' a row and hands the whole table to the data layer. Pass and Reject chain these steps: load,
' check the supervisor against the operator, set the authorisation fields, save. Other public
' methods create a new data-layer object per call, and each caught exception is rethrown through
' LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bTrnAuctionEntry
	Inherits BusinessCommon
	
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnAuctionEntry"
	''' <summary>
	''' Shared state: GetRecord replaces it, FillProperties and FillRs read and write its row 0, and
	''' InsertUpdateRecord sends it to the data layer, so an update acts on whatever the last
	''' GetRecord loaded.
	''' </summary>
	Private rsMain As DataTable
	''' <summary>
	''' Keeps the last row appended by InsertUpdateRecord in insert mode.
	''' </summary>
	Dim dr As DataRow
	
	Dim mvarAuto As Integer
	Dim mvarAuctionDate As Object
	Dim mvarAuctionNumber As Double
	Dim mvarLicenseNumber As String
	Dim mvarBidFormNumber As Double
	Dim mvarAmount1 As Double
	Dim mvarRate1 As Double
	Dim mvarAmount2 As Double
	Dim mvarRate2 As Double
	Dim mvarSelected1 As Short
       Dim mvarSelected2 As Short
	Dim mvarSelectedAmount1 As Double
	Dim mvarSelectedAmount2 As Double
	Dim mvarSupervisor As Integer
	Dim mvarOperator As Integer
	Dim mvarIsAuthorised As Byte
	Dim mvarStatus As Byte
	Dim mvarBranchCode As Integer
	Dim mvarSettAmount1 As Decimal
	Dim mvarSettAmount2 As Decimal
	Dim mvarSettAuthorised As Short
	''' <summary>
	''' Set by Pass and Reject on a business failure and never cleared on success, so a message from
	''' an earlier failed call is still there after a later successful one.
	''' </summary>
	Public strError As String
	
	
	Public ErrorStr As String
	
	
	Public Property Auto() As Integer
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Typed Object so it can carry DBNull.Value loaded from the row as well as a date.
	''' </summary>
	Public Property AuctionDate() As Object
		Get
			AuctionDate = mvarAuctionDate
		End Get
		Set(ByVal Value As Object)
			mvarAuctionDate = Value
		End Set
	End Property
	
	
	Public Property AuctionNumber() As Double
		Get
			AuctionNumber = mvarAuctionNumber
		End Get
		Set(ByVal Value As Double)
			mvarAuctionNumber = Value
		End Set
	End Property
	
	
	Public Property LicenseNumber() As String
		Get
			LicenseNumber = mvarLicenseNumber
		End Get
		Set(ByVal Value As String)
			mvarLicenseNumber = Value
		End Set
	End Property
	
	
	Public Property BidFormNumber() As Double
		Get
			BidFormNumber = mvarBidFormNumber
		End Get
		Set(ByVal Value As Double)
			mvarBidFormNumber = Value
		End Set
	End Property
	
	
	Public Property Amount1() As Double
		Get
			Amount1 = mvarAmount1
		End Get
		Set(ByVal Value As Double)
			mvarAmount1 = Value
		End Set
	End Property
	
	
	Public Property Amount2() As Double
		Get
			Amount2 = mvarAmount2
		End Get
		Set(ByVal Value As Double)
			mvarAmount2 = Value
		End Set
	End Property
	
	
	Public Property Rate1() As Double
		Get
			Rate1 = mvarRate1
		End Get
		Set(ByVal Value As Double)
			mvarRate1 = Value
		End Set
	End Property
	
	
	Public Property Rate2() As Double
		Get
			Rate2 = mvarRate2
		End Get
		Set(ByVal Value As Double)
			mvarRate2 = Value
		End Set
	End Property
	
	
	Public Property Selected1() As Short
		Get
			Selected1 = mvarSelected1
		End Get
		Set(ByVal Value As Short)
			mvarSelected1 = Value
		End Set
	End Property
	
	
	Public Property Selected2() As Short
		Get
			Selected2 = mvarSelected2
		End Get
		Set(ByVal Value As Short)
			mvarSelected2 = Value
		End Set
	End Property
	
	
	Public Property SelectedAmount1() As Double
		Get
			SelectedAmount1 = mvarSelectedAmount1
		End Get
		Set(ByVal Value As Double)
			mvarSelectedAmount1 = Value
		End Set
	End Property
	
	
	Public Property SelectedAmount2() As Double
		Get
			SelectedAmount2 = mvarSelectedAmount2
		End Get
		Set(ByVal Value As Double)
			mvarSelectedAmount2 = Value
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
	
	
	Public Property Operator1() As Integer
		Get
			Operator1 = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
		End Set
	End Property
	
	
	Public Property IsAuthorised() As Byte
		Get
			IsAuthorised = mvarIsAuthorised
		End Get
		Set(ByVal Value As Byte)
			mvarIsAuthorised = Value
		End Set
	End Property
	
	
	Public Property Status() As Byte
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Byte)
			mvarStatus = Value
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
	
	
	Public Property SettAmount1() As Decimal
		Get
			SettAmount1 = mvarSettAmount1
		End Get
		Set(ByVal Value As Decimal)
			mvarSettAmount1 = Value
		End Set
	End Property
	
	
	Public Property SettAmount2() As Decimal
		Get
			SettAmount2 = mvarSettAmount2
		End Get
		Set(ByVal Value As Decimal)
			mvarSettAmount2 = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Exposed as Decimal but stored as Short: CShort rounds half to even, so 2.5 is stored as 2
	''' and 3.5 as 4, and a value outside -32768 to 32767 throws OverflowException.
	''' </summary>
	Public Property SettAuthorised() As Decimal
		Get
			SettAuthorised = mvarSettAuthorised
		End Get
		Set(ByVal Value As Decimal)
			mvarSettAuthorised = CShort(Value)
		End Set
	End Property
	
	''' <summary>
	''' Copies only row 0 into the properties; a missing or empty table returns early, leaving every
	''' property at its previous value.
	''' </summary>
	Private Sub FillProperties()
		If Not IsNothing(rsMain) Then
			If rsMain.Rows.Count = 0 Then
				Exit Sub
			End If
			With rsMain.Rows(0)
				' With Option Strict Off, each IIf returns Object and is converted on assignment
				' to the property's type; IIf evaluates both branches before choosing, and null
				' columns become 0 or "" except Auto and AuctionDate, which get DBNull.Value.
				Auto = IIf(IsDBNull(.Item("Auto")), DBNull.Value, .Item("Auto"))
				AuctionDate = IIf(IsDBNull(.Item("AuctionDate")), DBNull.Value, .Item("AuctionDate"))
				AuctionNumber = IIf(IsDBNull(.Item("AuctionNumber")), 0, .Item("AuctionNumber"))
				LicenseNumber = IIf(IsDBNull(.Item("LicenseNumber")), "", .Item("LicenseNumber"))
				BidFormNumber = IIf(IsDBNull(.Item("BidFormNumber")), 0, .Item("BidFormNumber"))
				Amount1 = IIf(IsDBNull(.Item("Amount1")), 0, .Item("Amount1"))
				Rate1 = IIf(IsDBNull(.Item("Rate1")), 0, .Item("Rate1"))
				Amount2 = IIf(IsDBNull(.Item("Amount2")), 0, .Item("Amount2"))
				Rate2 = IIf(IsDBNull(.Item("Rate2")), 0, .Item("Rate2"))
				Selected1 = IIf(IsDBNull(.Item("Selected1")), 0, .Item("Selected1"))
				Selected2 = IIf(IsDBNull(.Item("Selected2")), 0, .Item("Selected2"))
				SelectedAmount1 = IIf(IsDBNull(.Item("SelectedAmount1")), 0, .Item("SelectedAmount1"))
				SelectedAmount2 = IIf(IsDBNull(.Item("SelectedAmount2")), 0, .Item("SelectedAmount2"))
				Operator1 = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
				Supervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
				IsAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
				Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
				BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
				SettAmount1 = IIf(IsDBNull(.Item("SettAmount1")), 0, .Item("SettAmount1"))
				SettAmount2 = IIf(IsDBNull(.Item("SettAmount2")), 0, .Item("SettAmount2"))
				SettAuthorised = IIf(IsDBNull(.Item("SettAuthorised")), 0, .Item("SettAuthorised"))
			End With
		End If
		
	End Sub
	
	''' <summary>
	''' Reverse of FillProperties for row 0, except that Auto is not written here, so a row keeps
	''' the Auto it was loaded or created with.
	''' </summary>
	Private Sub FillRs()
		Try
			If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
				Exit Sub
			End If
			With rsMain.Rows(0)
				' Null dates and empty licence numbers are stored as DBNull rather than as a
				' value.
				.Item("AuctionDate") = IIf(IsDateNull(AuctionDate), DBNull.Value, AuctionDate)
				.Item("AuctionNumber") = AuctionNumber
				.Item("LicenseNumber") = IIf(LicenseNumber = "", DBNull.Value, LicenseNumber)
				.Item("BidFormNumber") = BidFormNumber
				.Item("Amount1") = Amount1
				.Item("Rate1") = Rate1
				.Item("Amount2") = Amount2
				.Item("Rate2") = Rate2
				.Item("Selected1") = Selected1
				.Item("Selected2") = Selected2
				.Item("SelectedAmount1") = SelectedAmount1
				.Item("SelectedAmount2") = SelectedAmount2
				.Item("Operator") = Operator1
				.Item("Supervisor") = Supervisor
				.Item("Authorised") = IsAuthorised
				.Item("Status") = Status
				.Item("BranchCode") = BranchCode
				.Item("SettAmount1") = SettAmount1
				.Item("SettAmount2") = SettAmount2
				.Item("SettAuthorised") = SettAuthorised
			End With
		Catch ex As Exception
			'Error in Filling Data from Properties Variables in Recordset.
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub
	
	''' <summary>
	''' Returns True only when the data layer returns at least one row; otherwise it falls through
	''' with the default False. rsMain is replaced in both cases, so after a miss it holds the empty
	''' table and the properties keep their old values.
	''' </summary>
	Public Function GetRecord(ByVal pCode As Integer, ByVal pLicNum As String, ByVal pBranchCode As Integer) As Boolean
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			rsMain = obj.GetRecord(pCode, pLicNum, pBranchCode)
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				Return True
			Else
				Exit Function
			End If
		Catch ex As Exception
               Throw LANVOVEXError(ex, "GetRecord", g_modName)
           Finally
               obj = Nothing
		End Try
	End Function
	
	''' <summary>
	''' In Update mode the row loaded by an earlier GetRecord is reused, so GetRecord must run
	''' first, as Pass and Reject do. UpdateMode is ByRef but is never changed here.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			' Or evaluates both sides; either a missing table or insert mode leads to the insert
			' path.
			If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then
				' Replaces rsMain with the table returned for code 0 and an empty licence number;
				' if that lookup finds a row, FillProperties also runs and overwrites the current
				' property values.
				GetRecord(0, "", 0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
				' Auto is set directly on the new row because FillRs never writes that column.
				dr("Auto") = GetAutoNo()
			End If
			' FillRs writes into row 0, so the properties go into the appended row only when it is
			' the table's first row.
			FillRs()
			Dim rtnVal As Boolean = obj.InsertUpdateRecord(rsMain)
			obj = Nothing
			Return rtnVal
		Catch ex As Exception
			'Error in Updating Data.
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
           Finally
               obj = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Takes the next Auto value from the data layer; InsertUpdateRecord calls it once for each row
	''' it appends.
	''' </summary>
	Public Function GetAutoNo() As Integer
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			GetAutoNo = obj.GetAutoNo()
			obj = Nothing
		Catch ex As Exception
			'Error in Getting Auto.
			Throw LANVOVEXError(ex, "GetAutoNo", g_modName)
           Finally
               obj = Nothing
           End Try
	End Function
	
	Public Function GetList(ByVal pBranchCode As Integer) As DataTable
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			GetList = obj.GetList(pBranchCode)
			obj = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", g_modName)
           Finally
               obj = Nothing
           End Try
	End Function

       ''' <summary>
       ''' pSpr defaults to 0 when omitted and is passed through to the data layer unchanged.
       ''' </summary>
       Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
           Dim obj As dTrnAuctionEntry
           Try
               obj = New dTrnAuctionEntry
               GetUnAuthorisedList = obj.GetUnAuthorisedList(pBranchCode, pSpr)
               obj = Nothing
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
           Finally
               obj = Nothing
           End Try
       End Function
	
	''' <summary>
	''' Delegates the check to the data layer by auction number and branch.
	''' </summary>
	Public Function checkIfUnAuthoRecExist(ByVal pAuctionNum As Integer, ByVal pBranchCode As Integer) As Boolean
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			checkIfUnAuthoRecExist = obj.checkIfUnAuthoRecExist(pAuctionNum, pBranchCode)
			obj = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "checkIfUnAuthoRecExist", g_modName)
           Finally
               obj = Nothing
           End Try
	End Function
	
	''' <summary>
	''' Returns False unless the data layer reports True; on an exception the wrapped error is
	''' thrown instead.
	''' </summary>
	Public Function CheckBidFormNumber(ByVal pBidFormNum As Integer, ByVal pAuctionNum As Integer, ByVal pBranchCode As Integer) As Boolean
		Dim obj As dTrnAuctionEntry
		Dim rtnval As Boolean = False
		Try
			obj = New dTrnAuctionEntry()
			rtnval = obj.CheckBidFormNumber(pBidFormNum, pAuctionNum, pBranchCode)
			obj = Nothing
		Catch ex As Exception
			'Error in Getting Bid Form Number
			Throw LANVOVEXError(ex, "CheckBidFormNumber", g_modName)
           Finally
               obj = Nothing
           End Try
           Return rtnval
	End Function
	''' <summary>
	''' The Auto parameter shadows the Auto property, so the value passed down is the caller's
	''' argument, not this object's loaded Auto.
	''' </summary>
	Public Function CheckBidFormNumber(ByVal pBidFormNum As Integer, ByVal pAuctionNum As Integer, ByVal pBranchCode As Integer, ByVal Auto As Long) As Boolean
		Dim obj As dTrnAuctionEntry
		Dim rtnval As Boolean = False
		Try
			obj = New dTrnAuctionEntry()
			rtnval = obj.CheckBidFormNumber(pBidFormNum, pAuctionNum, pBranchCode, Auto)
			obj = Nothing
		Catch ex As Exception
			'Error in Getting Bid Form Number
			Throw LANVOVEXError(ex, "CheckBidFormNumber", g_modName)
           Finally
               obj = Nothing
           End Try
		Return rtnval
	End Function
	
	''' <summary>
	''' Hands the auction and branch to the data layer, which performs the update; its result is
	''' returned as is.
	''' </summary>
	Public Function UpdateNullSelectedAmount(ByVal pAuctionNum As Integer, ByVal pBranchCode As Integer) As Boolean
		Dim obj As dTrnAuctionEntry
		Try
			obj = New dTrnAuctionEntry
			UpdateNullSelectedAmount = obj.UpdateNullSelectedAmount(pAuctionNum, pBranchCode)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateNullSelectedAmount", g_modName)
           Finally
               obj = Nothing
           End Try
	End Function
	
	''' <summary>
	''' Business failures return False with strError set to a resource message ending in "|".
	''' Exceptions are wrapped by LANVOVEXError and rethrown instead.
	''' </summary>
	Public Function Pass(ByVal pCode As Integer, ByVal pLicNum As String, ByRef pSpr As Short, ByVal pBranchCode As Integer) As Boolean
		' The default return value False is what callers get on each early exit.
		Try
			If GetRecord(pCode, pLicNum, pBranchCode) Then
				' Supervisor is assigned before the check, so after a refusal the property still
				' holds pSpr even though nothing was saved.
				Supervisor = pSpr
				' Same as Supervisor = Operator1: an entry cannot be passed by the user who
				' entered it. For example, operator 12 with pSpr 12 fails with Msg0113, and pSpr
				' 15 continues.
				If Not Supervisor <> Operator1 Then
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0113") & "|"
					Exit Function
				End If
				' Authorised 1 with Status 0 is what a pass stores; Reject stores Authorised 1
				' with Status 9.
				IsAuthorised = 1
				Status = 0
				' Update mode saves into the row GetRecord just loaded into rsMain.
				If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
					Pass = True
				Else
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0147") & "|"
					Exit Function
				End If
			Else
				strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0111") & "|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "Pass", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Follows the same steps and failure messages as Pass, except that it saves Status 9 and
	''' reports a save failure with Msg0148 instead of Msg0147.
	''' </summary>
	Public Function Reject(ByVal pCode As Integer, ByVal pLicNum As String, ByRef pSpr As Short, ByVal pBranchCode As Integer) As Boolean
		Try
			If GetRecord(pCode, pLicNum, pBranchCode) Then
				Supervisor = pSpr
				' The same operator-versus-supervisor rule as in Pass, written here as a direct
				' equality test.
				If Supervisor = Operator1 Then
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0113") & "|"
					Exit Function
				End If
				IsAuthorised = 1
				Status = 9
				If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
					Reject = True
				Else
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0148") & "|"
					Exit Function
				End If
			Else
				strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0111") & "|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "Reject", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' dtSettlement is passed ByRef into the data-layer call, so that call can replace the caller's
	''' table variable; the Boolean result is returned as is, and it stays False only if an
	''' exception is thrown and wrapped.
	''' </summary>
	Public Function IsSettlementPendingForLicenceNo(ByVal pLicenceNo As String, ByRef dtSettlement As DataTable) As Boolean
           Dim rtnValue As Boolean = False
		Dim obj As dTrnAuctionEntry
		Try
               obj = New dTrnAuctionEntry
			rtnValue = obj.IsSettlementPendingForLicenceNo(pLicenceNo, dtSettlement)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsSettlementPendingForLicenceNo", g_modName)
		End Try
           Return rtnValue
	End Function
End Class
