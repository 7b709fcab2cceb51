' Holds one customer card response row in memory and moves it between a DataTable and typed
' properties. GetRecord loads row 0 through dCustomerCardResponse and FillProperties copies it
' into the fields, while InsertUpdateRecord copies the fields back with FillRs and saves. The
' shared rsMain table links these steps, so an update needs a successful GetRecord first, whereas
' an insert builds a fresh row. PassReject is the supervisor step: it loads the response, checks
' it against the matching bCustomerCardRequest and existing customer cards, and marks the response
' authorised. It then either rejects it or copies card data into the request, card access,
' customer and bCustomerCards records.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Customer card response record with load, save and supervisor pass/reject. Validation failures
''' return False and set ErrorStr, with each message ending in "|". Exceptions are wrapped by
''' LANVOVEXError with the method and module name and rethrown.
''' </summary>
Public Class bCustomerCardResponse
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed with the method name to LANVOVEXError in every Catch block of the class.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCardResponse"
	
	''' <summary>
	''' Backing field for Auto_Renamed, which FillProperties and FillRs map to the "Auto" column;
	''' PassReject uses it to find the linked request and stamps it on each card row as RespAuto.
	''' </summary>
	Private mvarAuto As Integer
	Private mvarRecordDate As Date
	Private mvarAccountNumber As Double
	Private mvarBankAcNo As Double
	Private mvarCardNumber As Decimal
    Private mvarLastName As String
	Private mvarFirstName As String
    Private mvarEmbossLine1 As String
	Private mvarExpiryDate As Date
	Private mvarCardStatus As Integer
	Private mvarInstitutionNumber As Long
	Private mvarCardEvent As Integer
	Private mvarParentClientNo As Double
    Private mvarContractReference As String
	Private mvarIDNumber As Double
	Private mvarEventTime As Date
    Private mvarFiller As String
    Private mvarDrivingLicence As String
	''' <summary>
	''' Backing field for OperatorId, stored in the "Operator" column; PassReject compares it with
	''' the supervisor id so a pass cannot be given by the operator who entered the record.
	''' </summary>
	Private mvarOperator As Integer
	Private mvarEntryTime As Date
	Private mvarEntryNode As Integer
	''' <summary>
	''' PassReject sets this to 1 on both pass and reject, and it refuses any record already at 1,
	''' so each response can be processed once.
	''' </summary>
	Private mvarAuthorised As Short
	Private mvarSupervisor As Integer
	Private mvarAuthorisedTime As Date
	Private mvarAuthoNode As Integer
	Private mvarStatus As Short
	''' <summary>
	''' Only PassReject writes this: it is cleared at the start of each call and holds one message
	''' ending in "|" when the call returns False.
	''' </summary>
	Private mvarErrorStr As String
	
	''' <summary>
	''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; every read
	''' and write uses Rows(0) only, so it must hold at least one row before FillRs or
	''' FillProperties runs.
	''' </summary>
	Private rsMain As DataTable
	
	
	''' <summary>
	''' Named Auto_Renamed but read from and written to the "Auto" column.
	''' </summary>
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	
	Public Property RecordDate() As Date
		Get
			RecordDate = mvarRecordDate
		End Get
		Set(ByVal Value As Date)
			mvarRecordDate = Value
		End Set
	End Property
	
	
	Public Property AccountNumber() As Double
		Get
			AccountNumber = mvarAccountNumber
		End Get
		Set(ByVal Value As Double)
			mvarAccountNumber = Value
		End Set
	End Property
	
	
	Public Property BankAcNo() As Double
		Get
			BankAcNo = mvarBankAcNo
		End Get
		Set(ByVal Value As Double)
			mvarBankAcNo = Value
		End Set
	End Property
	
	
	Public Property CardNumber() As Decimal
		Get
			CardNumber = mvarCardNumber
		End Get
		Set(ByVal Value As Decimal)
			mvarCardNumber = Value
		End Set
	End Property
	
	
	Public Property LastName() As String
		Get
			LastName = mvarLastName
		End Get
		Set(ByVal Value As String)
			mvarLastName = Value
		End Set
	End Property
	
	
	Public Property FirstName() As String
		Get
			FirstName = mvarFirstName
		End Get
		Set(ByVal Value As String)
			mvarFirstName = Value
		End Set
	End Property
	
	
    Public Property EmbossLine1() As String
        Get
            EmbossLine1 = mvarEmbossLine1
        End Get
        Set(ByVal Value As String)
            mvarEmbossLine1 = Value
        End Set
    End Property


    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarExpiryDate = Value
        End Set
    End Property


    Public Property CardStatus() As Integer
		Get
			CardStatus = mvarCardStatus
		End Get
		Set(ByVal Value As Integer)
			mvarCardStatus = Value
		End Set
	End Property
	
	
	Public Property InstitutionNumber() As Long
		Get
			InstitutionNumber = mvarInstitutionNumber
		End Get
		Set(ByVal Value As Long)
			mvarInstitutionNumber = Value
		End Set
	End Property
	
	
	Public Property CardEvent() As Integer
		Get
			CardEvent = mvarCardEvent
		End Get
		Set(ByVal Value As Integer)
			mvarCardEvent = Value
		End Set
	End Property
	
	
	Public Property ParentClientNo() As Double
		Get
			ParentClientNo = mvarParentClientNo
		End Get
		Set(ByVal Value As Double)
			mvarParentClientNo = Value
		End Set
	End Property
	
	
    Public Property ContractReference() As String
        Get
            ContractReference = mvarContractReference
        End Get
        Set(ByVal Value As String)
            mvarContractReference = Value
        End Set
    End Property


    Public Property IDNumber() As Double
        Get
            IDNumber = mvarIDNumber
        End Get
        Set(ByVal Value As Double)
            mvarIDNumber = Value
        End Set
    End Property


    Public Property EventTime() As Date
        Get
            EventTime = mvarEventTime
        End Get
        Set(ByVal Value As Date)
            mvarEventTime = Value
        End Set
    End Property


    Public Property Filler() As String
        Get
            Filler = mvarFiller
        End Get
        Set(ByVal Value As String)
            mvarFiller = Value
        End Set
    End Property


    Public Property DrivingLicence() As String
        Get
            DrivingLicence = mvarDrivingLicence
        End Get
        Set(ByVal Value As String)
            mvarDrivingLicence = Value
        End Set
    End Property


    ''' <summary>
    ''' Maps to the "Operator" column rather than a column named OperatorId.
    ''' </summary>
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property


    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property


    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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


    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property


    Public Property AuthorisedTime() As Date
        Get
            AuthorisedTime = mvarAuthorisedTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisedTime = Value
        End Set
    End Property


    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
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

    ''' <summary>
    ''' Read-only; callers read it after PassReject returns False to get the reason.
    ''' </summary>
    Public ReadOnly Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
    End Property
	
	
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties: numeric columns that are DBNull become 0, text
    ''' columns become "", and dates go through GetDateFromDB. With Option Strict Off, the Object
    ''' returned by IIf is converted implicitly to each property's type, so a value that does not
    ''' fit raises an exception here, for example a Status of 40000 for the Short property.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            ' Auto is read without a DBNull guard, so the row is expected to carry a key value.
            Auto_Renamed = .Rows(0).Item("Auto")
            RecordDate = GetDateFromDB(.Rows(0).Item("RecordDate"))
            ' IIf evaluates both branches before choosing, which has no side effect here because
            ' both only read the same cell.
            AccountNumber = IIf(IsDBNull(.Rows(0).Item("AccountNumber")), 0, .Rows(0).Item("AccountNumber"))
            BankAcNo = IIf(IsDBNull(.Rows(0).Item("BankAcNo")), 0, .Rows(0).Item("BankAcNo"))
            CardNumber = IIf(IsDBNull(.Rows(0).Item("CardNumber")), 0, .Rows(0).Item("CardNumber"))
            LastName = IIf(IsDBNull(.Rows(0).Item("LastName")), "", .Rows(0).Item("LastName"))
            FirstName = IIf(IsDBNull(.Rows(0).Item("FirstName")), "", .Rows(0).Item("FirstName"))
            EmbossLine1 = IIf(IsDBNull(.Rows(0).Item("EmbossLine1")), "", .Rows(0).Item("EmbossLine1"))
            ExpiryDate = GetDateFromDB(.Rows(0).Item("ExpiryDate"))
            CardStatus = IIf(IsDBNull(.Rows(0).Item("CardStatus")), 0, .Rows(0).Item("CardStatus"))
            InstitutionNumber = IIf(IsDBNull(.Rows(0).Item("InstitutionNumber")), 0, .Rows(0).Item("InstitutionNumber"))
            CardEvent = IIf(IsDBNull(.Rows(0).Item("CardEvent")), 0, .Rows(0).Item("CardEvent"))
            ParentClientNo = IIf(IsDBNull(.Rows(0).Item("ParentClientNo")), 0, .Rows(0).Item("ParentClientNo"))
            ContractReference = IIf(IsDBNull(.Rows(0).Item("ContractReference")), "", .Rows(0).Item("ContractReference"))
            IDNumber = IIf(IsDBNull(.Rows(0).Item("IDNumber")), 0, .Rows(0).Item("IDNumber"))
            EventTime = GetDateFromDB(.Rows(0).Item("EventTime"))
            Filler = IIf(IsDBNull(.Rows(0).Item("Filler")), "", .Rows(0).Item("Filler"))
            DrivingLicence = IIf(IsDBNull(.Rows(0).Item("DrivingLicence")), "", .Rows(0).Item("DrivingLicence"))
            OperatorId = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            AuthorisedTime = GetDateFromDB(.Rows(0).Item("AuthorisedTime"))
            AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
        End With
    End Sub
	
	
	''' <summary>
	''' Writes the properties back into row 0, the mirror of FillProperties: a numeric 0 or an empty
	''' string is stored as DBNull, so zero and null become the same value after a round trip. For
	''' example, Status = 0 is saved as NULL and reads back as 0, and Authorised = 0 is saved as
	''' NULL rather than 0.
	''' </summary>
	Private Sub FillRs()
        With rsMain
            ' Auto is written as it stands, even 0, unlike the other numeric columns.
            .Rows(0).Item("Auto") = Auto_Renamed
            .Rows(0).Item("RecordDate") = GetDateForDB(RecordDate)
            .Rows(0).Item("AccountNumber") = IIf(AccountNumber = 0, System.DBNull.Value, AccountNumber)
            .Rows(0).Item("BankAcNo") = IIf(BankAcNo = 0, System.DBNull.Value, BankAcNo)
            .Rows(0).Item("CardNumber") = IIf(CardNumber = 0, System.DBNull.Value, CardNumber)
            .Rows(0).Item("LastName") = IIf(LastName = "", System.DBNull.Value, LastName)
            .Rows(0).Item("FirstName") = IIf(FirstName = "", System.DBNull.Value, FirstName)
            .Rows(0).Item("EmbossLine1") = IIf(EmbossLine1 = "", System.DBNull.Value, EmbossLine1)
            .Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
            .Rows(0).Item("CardStatus") = IIf(CardStatus = 0, System.DBNull.Value, CardStatus)
            .Rows(0).Item("InstitutionNumber") = IIf(InstitutionNumber = 0, System.DBNull.Value, InstitutionNumber)
            .Rows(0).Item("CardEvent") = IIf(CardEvent = 0, System.DBNull.Value, CardEvent)
            .Rows(0).Item("ParentClientNo") = IIf(ParentClientNo = 0, System.DBNull.Value, ParentClientNo)
            .Rows(0).Item("ContractReference") = IIf(ContractReference = "", System.DBNull.Value, ContractReference)
            .Rows(0).Item("IDNumber") = IIf(IDNumber = 0, System.DBNull.Value, IDNumber)
            .Rows(0).Item("EventTime") = GetDateForDB(EventTime)
            .Rows(0).Item("Filler") = IIf(Filler = "", System.DBNull.Value, Filler)
            .Rows(0).Item("DrivingLicence") = IIf(DrivingLicence = "", System.DBNull.Value, DrivingLicence)
            .Rows(0).Item("Operator") = IIf(OperatorId = 0, System.DBNull.Value, OperatorId)
            .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            .Rows(0).Item("AuthorisedTime") = GetDateForDB(AuthorisedTime)
            .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, System.DBNull.Value, AuthoNode)
            .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
        End With
    End Sub
	
	
	''' <summary>
	''' Replaces rsMain with whatever dCustomerCardResponse.GetRecord returns for pAuto and fills
	''' the properties only when there is a row. On False the properties keep their earlier values,
	''' while rsMain holds the returned table, which may be Nothing or have no rows.
	''' </summary>
	Public Function GetRecord(ByVal pAuto As Integer) As Boolean
		'**********************************************************************************
		'Purpose: Retrieves Customer Card Responses
		'Inputs:    pAuto
		'Returns:   True or False
		'**********************************************************************************
		Try
            Dim objData As New dCustomerCardResponse

			rsMain = objData.GetRecord(pAuto)
			' Nothing and an empty table both count as not found; OrElse keeps Rows from being
			' read when the result is Nothing.
			If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
				GetRecord = False
			Else
				FillProperties()
				GetRecord = True
			End If
			objData = Nothing
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function
	
	
	''' <summary>
	''' Saves the current properties through rsMain. For Insert, or when nothing has been loaded, it
	''' calls GetRecord(0) to get a table from the data layer and appends a new row; for Update it
	''' writes into the row loaded by the last successful GetRecord. After the save, FillProperties
	''' reads row 0 back, so values left in that row replace the property values. UpdateMode is
	''' ByRef but is not assigned here.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		'**********************************************************************************
		'Purpose: Inserts or updates Customer Card Response table
		'Inputs:    Pass by Reference the UpdateMode (add/update)
		'Returns:   True or False
		'**********************************************************************************
		Dim objData As dCustomerCardResponse
		Try
            objData = New dCustomerCardResponse
            Dim blnSuccess As Boolean

			' GetRecord(0) below reassigns rsMain from the data layer, so the New DataTable is
			' replaced. The table returned for key 0 must carry the columns FillRs writes, and if
			' key 0 did return a row, FillProperties would overwrite the caller's property values
			' before FillRs.
			If (rsMain Is Nothing) OrElse (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
				rsMain = New DataTable
				' The Boolean result is not checked; the call only serves to fill rsMain.
				GetRecord(0)
			End If
			
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				' The new row is Rows(0), the row FillRs writes, only when the table came back
				' empty.
				rsMain.Rows.Add(rsMain.NewRow)
			End If
			
            FillRs()
            blnSuccess = objData.InsertUpdateRecord(rsMain)

            ' Runs even when the save returned False, so the properties then reflect row 0 as it
            ' stands after the attempt.
            FillProperties()
            InsertUpdateRecord = blnSuccess
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			objData = Nothing
		End Try
	End Function

    ''' <summary>
    ''' Passes straight to the data layer; PassReject calls it with the request's AcNo and the
    ''' response CardNumber and fails with a message when it returns True.
    ''' </summary>
    Public Function IsDuplicateCardNumber(ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Boolean
        'Purpose: to check duplicate card number for the same customer
        Dim objData As dCustomerCardResponse
        Try
            objData = New dCustomerCardResponse
            IsDuplicateCardNumber = objData.IsDuplicateCardNumber(pAcNo, pCardNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateCardNumber", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
	
	''' <summary>
	''' Supervisor pass or reject of the response with key pAuto. Every validation failure returns
	''' False with mvarErrorStr set, and all of them happen before any write, so a False result
	''' leaves stored records as they were. On success the response is stamped with pSpr, pAuthoNode
	''' and the current time, and the call returns True. The Boolean results of the later saves are
	''' not checked, so once validation is done only an exception stops the path.
	''' </summary>
	Public Function PassReject(ByVal intPassReject As EnumClass.TransactionPassRejectEnum, ByVal pAuto As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
		'Authorise a Response record
		
		Try
            Dim rsAccounts As DataTable
            Dim rsCTX As DataRow()
            Dim intCon As Integer
            Dim intRow As Integer
            Dim objCardReq As bCustomerCardRequest
            Dim objCard As bCustomerCards
            Dim intCardStatus As Short
            Dim booIsNewCardIssue As Boolean
            ' Cleared first so that a True result leaves ErrorStr empty.
            mvarErrorStr = ""

            If GetRecord(pAuto) = False Then
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0243") & "|" 'No record found with given auto
                PassReject = False
                Exit Function
            End If

			' Applies to both pass and reject, so a response rejected earlier is also refused
			' here.
			If mvarAuthorised = 1 Then
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0112") & "|" 'Customer Card Response already verified.
                PassReject = False
                Exit Function
			End If
			
            ' A reject skips every check below and goes straight to the stamping; only a pass
            ' needs the supervisor to differ from the entering operator.
            If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                If OperatorId = pSpr Then
                    mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|" 'Operator and Supervisor cannot be the same
                    PassReject = False
                    Exit Function
                End If
                objCard = New bCustomerCards
                objCardReq = New bCustomerCardRequest

                ' CardEvent 100 finds the request by the response IDNumber and sets
                ' booIsNewCardIssue to False. Any other value except 9 finds the request linked by
                ' ResponseAuto, requires an existing card row and sets the flag to True. The flag
                ' later chooses between inserting card rows and updating existing ones.
                If CardEvent = 100 Then
                    booIsNewCardIssue = False
                    ' CInt raises an OverflowException when IDNumber is outside the Integer range.
                    ' LANVOVEXError rethrows it, so it does not come back as False.
                    If Not objCardReq.GetRecord(CInt(IDNumber)) Then
                        mvarErrorStr = "ID Number Not Found|"
                        PassReject = False
                        Exit Function
                    End If
                    ' Checked only on this branch; the other branch instead requires the card to
                    ' exist already.
                    If IsDuplicateCardNumber(objCardReq.AcNo, CardNumber) Then
                        mvarErrorStr = "Card Number Already Assign to Another Customer Account|"
                        PassReject = False
                        Exit Function
                    End If
                Else

                    If CardEvent = 9 Then
                        mvarErrorStr = "Response status is rejected.|"
                        PassReject = False
                        Exit Function
                    End If

                    booIsNewCardIssue = True
                    If Not objCardReq.GetRecordByResponseAuto(Auto_Renamed) Then
                        mvarErrorStr = "Card Number Request for Status Change not found|"
                        PassReject = False
                        Exit Function
                    End If

                    ' Loads objCard for CardNumber with account 0; in the loop below, objCard is
                    ' reloaded per account before each update.
                    If Not objCard.GetRecord(CardNumber, 0) Then
                        mvarErrorStr = "Card Number not found in Customer Cards|"
                        PassReject = False
                        Exit Function
                    End If

                End If

                ' Both branches must agree with the request on account and institution before
                ' anything is written.
                If BankAcNo <> objCardReq.AcNo Then
                    mvarErrorStr = "Request and Response Account Number Not match|"
                    PassReject = False
                    Exit Function
                End If

                If InstitutionNumber <> objCardReq.InstitutionNumber Then
                    mvarErrorStr = "Institution Number Not match|"
                    PassReject = False
                    Exit Function
                End If

                Dim objBCDB As dCustomerCards
                objBCDB = New dCustomerCards
                ' Lists the accounts already holding this card number. On the update branch its
                ' row count sets how many card rows are rewritten; on the insert branch it is used
                ' to find base-type clashes.
                rsAccounts = objBCDB.GetValidAcNoListByCardNo(CardNumber)
                If booIsNewCardIssue Then
                    intCon = rsAccounts.Rows.Count()
                Else
                    ' One loop pass, which inserts a row for AcNo and one more for each of AcNo2
                    ' to AcNo6 that is above 0.
                    intCon = 1
                    ' With a bank nature of 11 the base-type checks are skipped.
                    If GetBankNature() <> 11 Then
                        ' Fails if any account already linked to this card shares the base type of
                        ' the request's AcNo. For example, if gBaseType(AcNo) gives 3 and an
                        ' existing row has BaseType 3, the message names that row's AcNo. The
                        ' value is concatenated into the DataTable.Select filter text.
                        rsCTX = rsAccounts.Select("BaseType=" & gBaseType(objCardReq.AcNo))
                        If rsCTX.Length > 0 Then
                            mvarErrorStr = "Card already mapped with same account base type to " & rsCTX(0).Item("AcNo") & "|"
                            PassReject = False
                            Exit Function
                        End If
                        ' Only AcNo, AcNo2 and AcNo3 are checked against existing base types.
                        If objCardReq.AcNo2 > 0 Then
                            rsCTX = rsAccounts.Select("BaseType=" & gBaseType(objCardReq.AcNo2))
                            If rsCTX.Length > 0 Then
                                mvarErrorStr = "Card already mapped with same account base type to " & rsCTX(0).Item("AcNo") & "|"
                                PassReject = False
                                Exit Function
                            End If
                        End If
                        If objCardReq.AcNo3 > 0 Then
                            rsCTX = rsAccounts.Select("BaseType=" & gBaseType(objCardReq.AcNo3))
                            If rsCTX.Length > 0 Then
                                mvarErrorStr = "Card already mapped with same account base type to " & rsCTX(0).Item("AcNo") & "|"
                                PassReject = False
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' Reached by a reject, or by a pass that cleared every check. These values reach the
            ' database only through the InsertUpdateRecord calls below, and a rejected response is
            ' also left with Authorised 1.
            mvarAuthorised = 1
            mvarSupervisor = pSpr
            mvarAuthoNode = pAuthoNode
            mvarAuthorisedTime = Now

            If intPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                ' objCardReq is created only on the pass path, so a reject has to create it here.
                If objCardReq Is Nothing Then
                    objCardReq = New bCustomerCardRequest
                End If
                ' Same CInt conversion of IDNumber as on the pass path; if the request is not
                ' found, only the response is updated.
                If objCardReq.GetRecord(CInt(IDNumber)) Then
                    ' Appending "" turns a missing setting, returned as Nothing, into an empty
                    ' string so ToUpper can run.
                    Dim bankShortName As String = System.Configuration.ConfigurationManager.AppSettings("BankShortName") & ""
                    ' For this one configured bank short name, or bank nature 11, the request is
                    ' given Status 9. Otherwise the request and response are unlinked by clearing
                    ' ResponseAuto and IDNumber, and FillRs saves the IDNumber 0 as NULL.
                    If bankShortName.ToUpper() = "SSBL" OrElse GetBankNature() = 11 Then
                        objCardReq.Status = 9
                    Else
                        objCardReq.ResponseAuto = 0
                        IDNumber = 0
                    End If
                    objCardReq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If

                ' The response itself is saved with Status 9 on every reject.
                Status = 9
                InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                PassReject = True
                Exit Function
            Else
                ' The response is saved first with Status 0, which FillRs stores as NULL; the
                ' request then takes the card number and expiry from the response.
                Status = 0
                InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                objCardReq.CardNumber = CardNumber
                objCardReq.ExpiryDate = ExpiryDate
                objCardReq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                ' Only CardEvent 100 updates card access, the customer ATM flag, the welcome alert
                ' and change history.
                If CardEvent = 100 Then
                    Dim objCardAcc As bCustomerCardAccess
                    objCardAcc = New bCustomerCardAccess
                    ' The card access record found by the request key gets the card number and the
                    ' same supervisor stamp as the response.
                    If objCardAcc.GetRecordByNewCardReqAuto(objCardReq.Auto_Renamed) Then
                        objCardAcc.CardNumber = CardNumber
                        objCardAcc.Authorised = 1
                        objCardAcc.Supervisor = pSpr
                        objCardAcc.AuthoNode = pAuthoNode
                        objCardAcc.Authorisetime = Now
                        objCardAcc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If

                    Dim objCustEx As dCustomer
                    objCustEx = New dCustomer
                    ' intCardStatus is not assigned before this call. The test below uses whatever
                    ' value it holds afterwards, and a change-history entry is written only when
                    ' that value is not 1.
                    objCustEx.UpdateCustATMAllowed(objCardReq.CustNo, 1, intCardStatus)

                    Dim objAlert As New dCustomerAlerts
                    Dim lngAlertNo As Integer
                    objAlert.GenerateATMWelcomeMessage(objCardReq.CustNo, CardNumber, EntryNode, OperatorId, objCardReq.AcNo)
                    If intCardStatus <> 1 Then

                        Dim objRunning As New bRunningNumbers
                        Dim objChange As New bChangeHistory
                        ' A new batch id from the running number series, narrowed to Integer by
                        ' CInt, identifies this change-history entry.
                        lngAlertNo = CInt(objRunning.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
                        objChange.AddChanges(objCardReq.BranchCode, _
                                             lngAlertNo, "Customer", _
                                             "ATMAllowed", 0, _
                                             "Old ATMAllowed:No", 1, _
                                             "New ATMAllowed:Yes", _
                                             objCardReq.CustNo, 0, _
                                             FetchWorkingDate(objCardReq.BranchCode), OperatorId, pSpr, 1, CShort(pAuthoNode), _
                                             System.DBNull.Value, objCardReq.CustNo, 0, Nothing, Nothing)
                    End If

                End If

                ' intCon is 1 on the insert branch. On the update branch it is the number of
                ' accounts linked to the card, and when that is zero no card rows are touched.
                For intRow = 0 To intCon - 1 Step 1

                    If booIsNewCardIssue Then
                        ' The result is ignored; if the load fails, objCard keeps its earlier
                        ' values.
                        objCard.GetRecord(CardNumber, rsAccounts.Rows(intRow).Item("AcNo"))
                    End If

                    ' Request fields, then response fields, are copied into objCard; the same
                    ' objCard carries these values into every insert and update in this loop.
                    objCard.ReqAuto = objCardReq.Auto_Renamed
                    objCard.BranchCode = objCardReq.BranchCode
                    objCard.CustNo = objCardReq.CustNo
                    objCard.AcNo = objCardReq.AcNo
                    objCard.ReqRecordDate = objCardReq.RecordDate
                    objCard.InstitutionNumber = objCardReq.InstitutionNumber
                    objCard.EmbossLine1 = objCardReq.EmbossLine1
                    objCard.EmbossLine2 = objCardReq.EmbossLine2
                    objCard.BirthPlace = objCardReq.BirthPlace
                    objCard.ClientLanguage = objCardReq.ClientLanguage
                    objCard.EmploymentStatus = objCardReq.EmploymentStatus
                    objCard.ServiceContactID = objCardReq.ServiceContactID
                    objCard.ConditionSet = objCardReq.ConditionSet
                    objCard.ClientLimit = objCardReq.ClientLimit
                    objCard.LimitCurrency = objCardReq.LimitCurrency
                    objCard.SettlementMethod = objCardReq.SettlementMethod
                    objCard.ClientLevel = objCardReq.ClientLevel
                    objCard.BillingLevel = objCardReq.BillingLevel
                    objCard.ParentApllNumber = objCardReq.ParentApllNumber
                    objCard.ContractReference = objCardReq.ContractReference
                    objCard.InstitutionAccountOfficer = objCardReq.InstitutionAccountOfficer
                    objCard.ProviderAccountOfficer = objCardReq.ProviderAccountOfficer

                    objCard.CardNumber = CardNumber
                    objCard.ExpiryDate = ExpiryDate

                    objCard.CardProdStatus = objCardReq.CardProdStatus

                    objCard.ReqOperator = objCardReq.OperatorId
                    objCard.ReqEntryTime = objCardReq.EntryTime
                    objCard.ReqEntryNode = objCardReq.EntryNode
                    objCard.ReqAuthorised = objCardReq.Authorised
                    objCard.ReqSupervisor = objCardReq.Supervisor
                    objCard.ReqAuthorisedTime = objCardReq.AuthorisedTime
                    objCard.ReqAuthoNode = objCardReq.AuthoNode
                    objCard.ReqStatus = objCardReq.Status

                    objCard.RespAuto = Auto_Renamed
                    objCard.RespRecordDate = RecordDate
                    objCard.RespAccountNumber = AccountNumber
                    objCard.RespEmbossLine1 = EmbossLine1
                    objCard.RespCardStatus = CardStatus
                    objCard.RespCardEvent = CardEvent
                    objCard.RespParentClientNo = ParentClientNo
                    objCard.RespEventTime = EventTime
                    objCard.RespFiller = Filler
                    objCard.RespOperator = OperatorId
                    objCard.RespEntryTime = EntryTime
                    objCard.RespEntryNode = EntryNode
                    objCard.RespAuthorised = Authorised
                    objCard.RespSupervisor = Supervisor
                    objCard.RespAuthorisedTime = AuthorisedTime
                    objCard.RespAuthoNode = AuthoNode
                    objCard.RespStatus = Status

                    ' These request overrides come after the copies, so they take precedence: a
                    ' NewCardNumber above 0, a non-null NewExpiryDate or a non-empty NewEmbossName
                    ' replaces the value taken from the response.
                    If objCardReq.NewCardNumber > 0 Then
                        objCard.CardNumber = objCardReq.NewCardNumber
                    End If

                    If Not IsDateNull(objCardReq.NewExpiryDate) Then
                        objCard.ExpiryDate = objCardReq.NewExpiryDate
                    End If

                    If objCardReq.NewEmbossName <> "" Then
                        objCard.EmbossLine1 = objCardReq.NewEmbossName
                    End If

                    objCard.CardCategory = objCardReq.CardCategory

                    ' The update branch rewrites the loaded card row. The insert branch writes one
                    ' row per account, and only AcNo changes between those rows. For example, AcNo
                    ' 1001, AcNo2 1002 and AcNo3 to AcNo6 at 0 give two inserted rows.
                    If booIsNewCardIssue Then
                        objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                        If objCardReq.AcNo2 > 0 Then
                            objCard.AcNo = objCardReq.AcNo2
                            objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        If objCardReq.AcNo3 > 0 Then
                            objCard.AcNo = objCardReq.AcNo3
                            objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        If objCardReq.AcNo4 > 0 Then
                            objCard.AcNo = objCardReq.AcNo4
                            objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        If objCardReq.AcNo5 > 0 Then
                            objCard.AcNo = objCardReq.AcNo5
                            objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        If objCardReq.AcNo6 > 0 Then
                            objCard.AcNo = objCardReq.AcNo6
                            objCard.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    End If
                Next
            End If

			
			' Reached only on a pass; a reject returns earlier.
			PassReject = True
		Catch ex As Exception
			' Any exception, including the CInt overflow, is wrapped and rethrown, so this path
			' never produces a False result.
			Throw LANVOVEXError(ex, "PassReject", gModuleName)
		End Try
		
	End Function
	
End Class
