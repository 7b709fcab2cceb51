' Holds one signature and photo record, keyed by account and signatory number, by account and
' employee code, or by user ID, in the shared rsMain table and in private fields. The GetRecordBy
' functions load rsMain through dSignatures and copy its first row into the fields with
' FillProperties. InsertUpdateRecord goes the other way: FillRs copies the fields into row 0 and
' the table goes back to dSignatures. The three Pass functions authorise or reject a pending
' record for a supervisor. On pass they first copy any superseded record into dOldSignPhoto; on
' reject they mark the row with status 9 and make the previous record current again. The other
' functions forward list and report queries to dSignatures unchanged.
Imports Solroza.Banking.CBS.CBSData
imports Solroza.Banking.CBS.Enums.EnumClass
imports CrystalDecisions.CrystalReports.Engine
imports CommonReportLib
imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Parameters
''' <summary>
''' All loaded state lives in rsMain, dr and the fields, so an instance works on one record at a
''' time; each new load replaces the previous one.
''' </summary>
Public Class bSignatures
	Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
	''' <summary>
	''' Passed with the method name to LANVOVEXError in every Catch block of the class.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bSignatures)

	''' <summary>
	''' Set by the Pass functions to a message ending in "|" when they return False; they never
	''' clear it, so it can still hold text from an earlier call.
	''' </summary>
	Public strError As String
	Public PhotoFilePath As String
	Public SignFilePath As String
	Private mvarBranchCode As Integer
	Private mvarCustNo As Integer
	''' <summary>
	''' Account number kept as a Double; IsValid treats 0 as missing.
	''' </summary>
	Private mvarAcNo As Double
	Private mvarSignatoriesNo As Integer
	Private mvarUserId As Integer
	Private mvarName As String
	''' <summary>
	''' Typed Object. After a load it holds a Byte() or Nothing, and FillRs writes Nothing back as
	''' DBNull. The same applies to mvarPhoto.
	''' </summary>
	Private mvarSign As Object
	Private mvarPhoto As Object
	Private mvarOperator As Integer
	Private mvarSupervisor As Integer
	''' <summary>
	''' 1 means authorised. FillRs and InsertUpdateRecord stamp the current time into
	''' AuthorisedDateTime when it is 1, and IsValid then requires a supervisor.
	''' </summary>
	Private mvarAuthorised As Short
	Private mvarNodeID As Short
	Private mvarAuthorisedDateTime As Date
	Private mvarStatus As Short
	Private mvarAuto As Long
	Private blnPass As Boolean = False
	Private blnReject As Boolean = False
	''' <summary>
	''' Rebuilt from empty by each IsValid call, with one resource message per failed check.
	''' </summary>
	Public ErrorStr As String

	Const conChunkSize As Short = 5000
	''' <summary>
	''' Table of the currently loaded record. Every field copy reads or writes its row 0, and each
	''' GetRecordBy call replaces it even when nothing matches.
	''' </summary>
	Dim rsMain As DataTable
	''' <summary>
	''' Row 0 of rsMain, as last picked by FillProperties, FillRs or InsertUpdateRecord.
	''' </summary>
	Dim dr As DataRow
	Private mvarEntryTime As Date
	Private mvarAuthoNode As Integer
	Private mvarPrevAuto As Integer
	Private blnGetRecordByAuto As Boolean
	Private mvarEmpCode As String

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
	Public Property AcNo() As Double
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Double)
			mvarAcNo = Value
		End Set
	End Property
	Public Property SignatoriesNo() As Integer
		Get
			SignatoriesNo = mvarSignatoriesNo
		End Get
		Set(ByVal Value As Integer)
			mvarSignatoriesNo = Value
		End Set
	End Property
	Public Property UserId() As Integer
		Get
			UserId = mvarUserId
		End Get
		Set(ByVal Value As Integer)
			mvarUserId = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			Name = mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public Property Sign() As Object
		Get
			Sign = mvarSign
		End Get
		Set(ByVal Value As Object)
			mvarSign = Value
		End Set
	End Property
	Public Property Photo() As Object
		Get
			Photo = mvarPhoto
		End Get
		Set(ByVal Value As Object)
			mvarPhoto = Value
		End Set
	End Property
	''' <summary>
	''' Backs mvarOperator, the entry operator, which IsValid requires to be non-zero and the Pass
	''' functions compare with the supervisor.
	''' </summary>
	Public Property OperatorID() As Integer
		Get
			OperatorID = mvarOperator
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
	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
		End Set
	End Property
	Public Property NodeID() As Short
		Get
			NodeID = mvarNodeID
		End Get
		Set(ByVal Value As Short)
			mvarNodeID = Value
		End Set
	End Property
	Public Property AuthorisedDateTime() As Date
		Get
			AuthorisedDateTime = mvarAuthorisedDateTime
		End Get
		Set(ByVal Value As Date)
			mvarAuthorisedDateTime = Value
		End Set
	End Property

	''' <summary>
	''' Values of the Status column. The reject paths of the Pass functions write the literal 9
	''' (eDelete_Update) to the rejected row and pass 1 (eCurrent) to dSignatures.UpdateStatus for
	''' the previous record.
	''' </summary>
	Public Enum eSignStatus
		[eNew] = 0
		[eCurrent] = 1
		[eDelete_Update] = 9
		[eDelete] = 10
	End Enum

	''' <summary>
	''' Backed by a Short field, so the enum converts implicitly both ways with no range check; a
	''' stored value such as 2 round-trips unchanged.
	''' </summary>
	Public Property Status() As eSignStatus
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As eSignStatus)
			mvarStatus = Value
		End Set
	End Property

	Public Property Auto() As Long
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal Value As Long)
			mvarAuto = Value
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

	Public Property AuthoNode() As Integer
		Get
			AuthoNode = mvarAuthoNode
		End Get
		Set(ByVal Value As Integer)
			mvarAuthoNode = Value
		End Set
	End Property

	''' <summary>
	''' Auto of the record this one supersedes. FillRs stores 0 as DBNull, and the Pass functions
	''' treat any value above 0 as a previous record to archive or restore.
	''' </summary>
	Public Property PrevAuto() As Integer
		Get
			PrevAuto = mvarPrevAuto
		End Get
		Set(ByVal Value As Integer)
			mvarPrevAuto = Value
		End Set
	End Property

	Public Property EmpCode() As String
		Get
			EmpCode = mvarEmpCode
		End Get
		Set(ByVal Value As String)
			mvarEmpCode = Value
		End Set
	End Property

	''' <summary>
	''' Copies row 0 of rsMain into the fields, so the table must hold at least one row; every
	''' caller checks Rows.Count first. DBNull becomes 0, an empty string or Nothing, so callers
	''' never see DBNull. For example, a row with CustNo DBNull and Name "A" gives CustNo 0 and Name
	''' "A". A missing column raises an error, which is rethrown through LANVOVEXError.
	''' </summary>
	Private Sub FillProperties()
		Try
			dr = rsMain.Rows(CInt(0))
			BranchCode = CInt(IIf(IsDBNull(dr.Item("BranchCode")), 0, dr.Item("BranchCode")))
			Auto = CLng(IIf(IsDBNull(dr("Auto")), 0, dr("Auto")))
			CustNo = CInt(IIf(IsDBNull(dr.Item("CustNo")), 0, dr.Item("CustNo")))
			AcNo = CDbl(IIf(IsDBNull(dr.Item("Acno")), 0, dr.Item("Acno")))
			SignatoriesNo = CInt(IIf(IsDBNull(dr.Item("SignatoriesNo")), 0, dr.Item("SignatoriesNo")))
			UserId = CInt(IIf(IsDBNull(dr.Item("UserID")), 0, dr.Item("UserID")))
			Name = CStr(IIf(IsDBNull(dr.Item("Name")), "", dr.Item("Name")))
			' The blob columns are cast to Byte(), so after a load Sign and Photo hold byte
			' arrays; a non-binary value in these columns raises here.
			If Not IsDBNull(rsMain.Rows(CInt(0)).Item("sign")) Then
				Sign = CType(rsMain.Rows(CInt(0)).Item("sign"), Byte())
			Else
				Sign = Nothing
			End If

			If Not IsDBNull(rsMain.Rows(CInt(0)).Item("photo")) Then
				Photo = CType(rsMain.Rows(CInt(0)).Item("photo"), Byte())
			Else
				Photo = Nothing
			End If
			mvarOperator = CInt(IIf(IsDBNull(dr.Item("Operator")), 0, dr.Item("Operator")))
			Supervisor = CInt(IIf(IsDBNull(dr.Item("Supervisor")), 0, dr.Item("Supervisor")))
			Authorised = CShort(IIf(IsDBNull(dr.Item("Authorised")), 0, dr.Item("Authorised")))
			NodeID = CShort(IIf(IsDBNull(dr.Item("NodeID")), 0, dr.Item("NodeID")))
			' Dates go through GetDateFromDB rather than the IIf pattern used for the other
			' columns.
			AuthorisedDateTime = GetDateFromDB(dr.Item("AuthorisedDateTime"))
			Status = CInt(IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status")))
			EntryTime = GetDateFromDB(dr.Item("EntryTime"))
			AuthoNode = CInt(IIf(IsDBNull(dr.Item("AuthoNode")), 0, dr.Item("AuthoNode")))
			PrevAuto = CInt(IIf(IsDBNull(dr.Item("PrevAuto")), 0, dr.Item("PrevAuto")))
			EmpCode = CStr(IIf(IsDBNull(dr.Item("EmpCode")), "", dr.Item("EmpCode")))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		Finally

		End Try
	End Sub

	''' <summary>
	''' Reverse of FillProperties: writes the fields into row 0, which InsertUpdateRecord makes sure
	''' exists. A value of 0 or empty for CustNo, Name, Operator, Supervisor, AuthoNode, PrevAuto
	''' and EmpCode becomes DBNull. BranchCode, AcNo, SignatoriesNo, UserID, Authorised, NodeID and
	''' Status are written even when 0.
	''' </summary>
	Private Sub FillRs()
		Try
			dr = rsMain.Rows(CInt(0))
			dr.Item("BranchCode") = BranchCode
			' For example, CustNo 0 stores DBNull and CustNo 15 stores 15.
			dr("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
			dr("Acno") = AcNo
			dr.Item("SignatoriesNo") = SignatoriesNo
			dr.Item("UserID") = UserId
			dr.Item("Name") = IIf(Name = "", DBNull.Value, Name)
			If IsNothing(mvarPhoto) Then
				dr.Item("photo") = DBNull.Value
			Else
				dr.Item("photo") = mvarPhoto
			End If

			If IsNothing(mvarSign) Then
				dr.Item("Sign") = DBNull.Value
			Else
				dr.Item("Sign") = mvarSign
			End If
			dr.Item("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
			dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
			dr.Item("Authorised") = Authorised
			dr.Item("NodeID") = NodeID
			dr.Item("AuthorisedDateTime") = GetDateForDB(AuthorisedDateTime)
			dr.Item("Status") = Status
			dr.Item("EntryTime") = GetDateForDB(EntryTime)
			dr.Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
			dr.Item("PrevAuto") = IIf(PrevAuto = 0, DBNull.Value, PrevAuto)

			' Runs after the plain date copies, so it overrides them. A pending record (Authorised
			' 0) whose EntryTime IsDateNull reports as empty gets the current time.
			If Authorised = 0 AndAlso IsDateNull(EntryTime) Then
				dr.Item("EntryTime") = Now
			End If
			' An authorised record always gets a fresh AuthorisedDateTime, replacing the value
			' copied above.
			If Authorised = 1 Then
				dr.Item("AuthorisedDateTime") = Now
			End If

			' IsNothing is tested first so that Trim is never called on Nothing. A code of only
			' spaces counts as empty, and any other code is stored trimmed, so " E12 " becomes
			' "E12".
			If IsNothing(EmpCode) OrElse EmpCode.Trim.Length = 0 Then
				dr.Item("EmpCode") = DBNull.Value
			Else
				dr.Item("EmpCode") = EmpCode.Trim
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub


	Public Sub SaveAll()
		Try
		Catch ex As Exception
			Throw LANVOVEXError(ex, "SaveAll", gModuleName)
		End Try
	End Sub

	Private Sub FillRsWithImages(ByRef myImage As Object, ByVal ImageType As Short)
		Try
			Dim i As Integer
			Dim lMaxLen, iStartPtr As Integer
			Dim saveImage As Object
			iStartPtr = 0
			If IsDBNull(myImage) Or IsNothing(myImage) Then Exit Sub
			lMaxLen = Len(myImage)
			Do While iStartPtr < lMaxLen
				saveImage = Mid(CStr(myImage), iStartPtr + 1, conChunkSize)
				If ImageType = 1 Then
					rsMain.Rows(CInt(0)).Item("sign").AppendChunk(saveImage)
				ElseIf ImageType = 2 Then
					rsMain.Rows(CInt(0)).Item("photo").AppendChunk(saveImage)
				End If
				iStartPtr = iStartPtr + conChunkSize
			Loop
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRsWithImages", gModuleName)
		End Try
	End Sub

	Private Sub FillImageFromRS(ByRef myImage As Object, ByVal ImageType As Short)
		Try
			Dim imageSize As Integer
			Dim i As Integer
			Dim saveImage As Object
			i = 0
			If ImageType = 1 Then
				If IsDBNull(rsMain.Rows(CInt(0)).Item("sign")) Then
					myImage = DBNull.Value
					Exit Sub
				End If
				imageSize = rsMain.Rows(CInt(0)).Item("sign").ActualSize
			ElseIf ImageType = 2 Then
				If IsDBNull(rsMain.Rows(CInt(0)).Item("photo")) Then
					myImage = DBNull.Value
					Exit Sub
				End If
				imageSize = rsMain.Rows(CInt(0)).Item("photo").ActualSize
			End If
			myImage = ""
			saveImage = DBNull.Value
			Do While i < imageSize
				If ImageType = 1 Then
					saveImage = rsMain.Rows(CInt(0)).Item("sign").GetChunk(conChunkSize)
				ElseIf ImageType = 2 Then
					saveImage = rsMain.Rows(CInt(0)).Item("photo").GetChunk(conChunkSize)
				End If
				myImage = myImage + saveImage
				i = i + conChunkSize
			Loop

		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillImageFromRS", gModuleName)
		End Try
	End Sub

	''' <summary>
	''' Saves the fields through dSignatures and returns its result unchanged. For an insert, or
	''' when nothing has been loaded yet, GetRecordByAuto(0) reloads rsMain and a new row built from
	''' that table's schema is added. Otherwise row 0 of the loaded table is updated in place, so
	''' the earlier GetRecordBy call decides which record an update changes.
	''' </summary>
	Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Dim db As dSignatures
		Try
			db = New dSignatures
			' An insert always starts from a newly loaded table and drops any record loaded
			' before. An update with rsMain still Nothing takes the same path.
			If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
				rsMain = New DataTable
				GetRecordByAuto(0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
			Else
				dr = rsMain.Rows(CInt(0))
			End If


			FillRs()
			' FillRs stores an AuthoNode of 0 as DBNull, but this line writes the raw value for
			' authorised records, so 0 is stored as 0 here.
			If Authorised = 1 Then
				rsMain.Rows(CInt(0)).Item("AuthoNode") = AuthoNode
				rsMain.Rows(CInt(0)).Item("AuthorisedDateTime") = Now
			End If
			' On insert, EntryTime is always the current time, whatever FillRs wrote.
			If UpdateMode = DataUpdateEnum.Insert Then
				rsMain.Rows(CInt(0)).Item("NodeID") = NodeID
				rsMain.Rows(CInt(0)).Item("EntryTime") = Now
			End If
			Return db.InsertUpdateRecord(rsMain)


		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			db = Nothing
		End Try
	End Function

	''' <summary>
	''' Runs every check instead of stopping at the first, so ErrorStr gathers all messages, each
	''' followed by vbCrLf. For example, BranchCode 0 and an empty Name return False with two lines.
	''' When every check passes it returns True and ErrorStr stays empty.
	''' </summary>
	Function IsValid() As Boolean
		Try
			IsValid = True
			ErrorStr = ""
			If mvarBranchCode = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1337") & vbCrLf
				IsValid = False
			End If
			If mvarAcNo = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1338") & vbCrLf
				IsValid = False
			End If
			' Trim$ returns an empty string for Nothing, so a name that was never set fails this
			' check as well.
			If Trim$(mvarName) = "" Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1339") & vbCrLf
				IsValid = False
			End If
			' Any Sign object that is neither Nothing nor DBNull passes, including a zero-length
			' byte array.
			If IsDBNull((mvarSign)) Or IsNothing(mvarSign) Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1340") & vbCrLf
				IsValid = False
			End If
			If mvarOperator = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1341") & vbCrLf
				IsValid = False
			End If

			' A supervisor is required only once the record is marked authorised, so pending
			' records pass with Supervisor 0.
			If mvarAuthorised = 1 And mvarSupervisor = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1342") & vbCrLf
				IsValid = False
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValid", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Pass-through to dSignatures. The result is not stored in rsMain, so the loaded record and
	''' fields stay as they are; the same holds for the other list and report functions.
	''' </summary>
	Function GetList(ByVal iAcno As Double) As DataTable
		Try
			Dim db As New dSignatures
			Return db.GetList(iAcno)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName)
		End Try
	End Function
	''' <summary>
	''' With no match it returns the default False and the fields keep their old values, but rsMain
	''' is still replaced by the empty result.
	''' </summary>
	Function GetRecordByCustID(ByVal pCustNo As Integer) As Boolean
		Try
			rsMain = New dSignatures().GetRecordByCustID(pCustNo, Nothing)
			If rsMain.Rows.Count <> CInt(0) Then
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByCustID", gModuleName)
		End Try
	End Function

	Function GetRecordByUserID(ByVal pUserID As Integer) As Boolean
		Try
			rsMain = New dSignatures().GetRecordByUserID(pUserID, Nothing)
			If rsMain.Rows.Count <> CInt(0) Then
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByCustID", gModuleName)
		End Try
	End Function

	''' <summary>
	''' InsertUpdateRecord calls this with 0 to get a table for a new row. A match also sets
	''' blnGetRecordByAuto.
	''' </summary>
	Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
		Try
			rsMain = New dSignatures().GetRecordByAuto(pAutoNo)
			If rsMain.Rows.Count <> CInt(0) Then
				blnGetRecordByAuto = True
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByUserID", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Loads the row for one account and signatory number; the explicit False start gives the same
	''' result as the default when nothing matches.
	''' </summary>
	Public Function GetRecordByAcNo(ByVal pAcno As Double, pSignNo As Integer) As Boolean
		Try
			GetRecordByAcNo = False
			rsMain = New dSignatures().GetRecordByAcNo(pAcno, pSignNo, Nothing)
			If rsMain.Rows.Count <> CInt(0) Then
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
		End Try
	End Function

	Public Function GetSignaturewithout(ByVal vDate As Date) As DataTable
		Try
			Dim rsTemp As New DataTable
			Dim db As New dSignatures
			db = New dSignatures
			rsTemp = db.GetSignaturewithout(vDate)
			GetSignaturewithout = rsTemp
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetSignaturewithout", gModuleName)
		End Try
	End Function

	''' <summary>
	''' blndata is taken ByRef and handed to dSignatures with the bank, branch, city, user, terminal
	''' and working-date header values; the ReportDocument it builds is returned as is.
	''' </summary>
	Public Function GetSignaturewithoutRep(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal vDate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As String, ByVal workingdate As Date) As ReportDocument
		Try
			Dim rsTemp As New DataTable
			Dim db As New dSignatures
			db = New dSignatures
			GetSignaturewithoutRep = db.GetSignaturewithoutRep(blndata, mBranchCode, vDate, pblBankName, pblBranchName, pblCityName, userid, terminalid, workingdate)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetSignaturewithoutRep", gModuleName)
		End Try
	End Function

	''' <summary>
	''' pSpr defaults to 0 when omitted; the branch, signature type and pSpr all go to
	''' dSignatures.GetAuthorisedList.
	''' </summary>
	Function GetAuthorisedList(ByVal pBranchCode As Integer, ByVal pSigType As bSignaturesColl.eSignType, Optional pSpr As Integer = 0) As DataTable
		Try
			Dim db As New dSignatures
			Return db.GetAuthorisedList(pBranchCode, pSigType, pSpr)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetAuthorisedList", gModuleName)
		End Try
	End Function

	''' <summary>
	''' The dates are typed Object and passed on without conversion; db is released on both the
	''' success and the error path.
	''' </summary>
	Function GetShaheenRep(ByVal pFromCurrency As String, ByVal mWorkingDate As Object, ByVal mScrollDate As Object,
		ByVal mbranchcode As Long) As DataTable
		Dim rsTemp As New DataTable
		Dim db As dSignatures
		Try
			db = New dSignatures
			rsTemp = db.GetShaheenRep(pFromCurrency, mWorkingDate, mScrollDate, mbranchcode)
			GetShaheenRep = rsTemp
			db = Nothing
		Catch ex As Exception
			db = Nothing
			Throw LANVOVEXError(ex, "GetShaheenRep", gModuleName)
		End Try

	End Function


	''' <summary>
	''' Authorises or rejects, for supervisor pSpr, the pending record for account pAcno and
	''' signatory pSignNo. The record is read straight through dSignatures, not through rsMain, so
	''' the object's fields are left alone. It returns True only when the row is saved. Every other
	''' outcome returns False with a message ending in "|" in strError, except an intPassReject that
	''' is neither Pass nor Reject, which returns False with no message.
	''' </summary>
	Function PassSignatures(ByVal intPassReject As TransactionPassRejectEnum, ByVal pAcno As Double, pSignNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
		Dim drSign As DataRow
		Dim drPhoto As DataRow
		Dim rsSign As DataTable
		Dim rsPhoto As DataTable
		Dim rsOldPhoto As DataTable
		Dim db As dSignatures
		Dim dbPhoto As dOldSignPhoto
		Dim pOpr, pPrevAuto As Integer

		Try

			db = New dSignatures
			rsOldPhoto = db.GetRecordByAcNo(pAcno, pSignNo, Nothing)
			' When no row is found it returns False with "Record Not Found|".
			If Not rsOldPhoto Is Nothing AndAlso rsOldPhoto.Rows.Count > 0 Then

				' pOpr stays 0 when Operator is DBNull, and that 0 is the value the passing-level
				' and same-person checks then use.
				If rsOldPhoto.Rows(0).IsNull("Operator") = False Then
					pOpr = CInt(rsOldPhoto.Rows(0).Item("Operator"))
				End If

				' Refused with Msg1408 when gPassingLevel of the entry operator is less than that
				' of the supervisor. This check comes before the Pass and Reject split, so it
				' blocks rejects too.
				If gPassingLevel(pOpr) < gPassingLevel(pSpr) Then
					PassSignatures = False
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1408") & "|"
					Exit Function
				End If


				If rsOldPhoto.Rows(0).IsNull("PrevAuto") = False Then
					pPrevAuto = CInt(rsOldPhoto.Rows(0).Item("PrevAuto"))
				End If
				If intPassReject = TransactionPassRejectEnum.Pass Then

					' The same-person rule applies only to passing: an operator may reject their
					' own entry but not pass it.
					If pOpr = pSpr Then
						strError = "Entry Operator and Authoriser can not be same|"
						Exit Function
					End If
					' Before the pending row is passed, the superseded record, with its sign and
					' photo, is copied into the dOldSignPhoto table. GetRecord(0) supplies a table
					' with that schema for the new row.
					If pPrevAuto > 0 Then
						rsSign = db.GetRecordByAuto(pPrevAuto)
						If Not rsSign Is Nothing AndAlso rsSign.Rows.Count > 0 Then
							drSign = rsSign.Rows(0)
							dbPhoto = New dOldSignPhoto
							rsPhoto = dbPhoto.GetRecord(0)
							drPhoto = rsPhoto.NewRow
							drPhoto("AcNo") = drSign.Item("AcNo")
							drPhoto("SignatoriesNo") = drSign.Item("SignatoriesNo")
							drPhoto("Name") = drSign.Item("Name")
							drPhoto("BranchCode") = drSign.Item("BranchCode")
							drPhoto("Operator") = drSign.Item("Operator")
							drPhoto("Supervisor") = drSign.Item("Supervisor")
							drPhoto("NodeID") = drSign.Item("NodeID")
							drPhoto("AuthorisedDateTime") = drSign.Item("AuthorisedDateTime")
							drPhoto("EntryTime") = drSign.Item("EntryTime")
							drPhoto("AuthoNode") = drSign.Item("AuthoNode")
							drPhoto("NowDateTime") = FetchWorkingDate(drPhoto("BranchCode"))
							' Joins the branch working date from FetchWorkingDate with the current
							' clock time, so working date D at 14:05:09 gives "D 14:05:09". The
							' joined string is converted back by the column, so the parse follows
							' the current culture's date format.
							drPhoto("NowDateTime") = CDate(drPhoto("NowDateTime")) & " " & Now.ToString("HH:mm:ss")
							drPhoto("Sign") = drSign.Item("Sign")
							drPhoto("Photo") = drSign.Item("Photo")
							rsPhoto.Rows.Add(drPhoto)
							dbPhoto.InsertUpdateRecord(rsPhoto)
							dbPhoto = Nothing
						End If
					End If

					' The archive copy is written before the pending row is stamped with the
					' supervisor, Authorised 1, the node and the time, and then saved.
					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then
						PassSignatures = True

						' Change history is written only after a successful save, with 1 for pass
						' (0 on the reject path) as the fifth argument. The account number goes in
						' twice and the signatory number last.
						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", Val(drSign.Item("ACNo") & ""), pSpr, 1, CShort(pAuthoNode), Val(drSign.Item("ACNo") & ""), Val(drSign.Item("SignatoriesNo")), Nothing)
					Else
						strError = "Error While Passing The Record|"
					End If
				ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

					' A reject also sets Authorised 1, so the row is no longer pending, while
					' Status 9 (eDelete_Update) sets it apart from a passed row.
					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Status") = 9
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then
						PassSignatures = True

						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", Val(drSign.Item("ACNo") & ""), pSpr, 0, CShort(pAuthoNode), Val(drSign.Item("ACNo") & ""), Val(drSign.Item("SignatoriesNo")), Nothing)

						' After a reject, the superseded record gets status 1 (eCurrent) again
						' through dSignatures.UpdateStatus.
						If pPrevAuto > 0 Then
							db = New dSignatures
							db.UpdateStatus(pPrevAuto, 1)
							db = Nothing
						End If
					Else
						strError = "Error While Reject The Record|"
					End If
				End If
			Else
				strError = "Record Not Found|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassSignatures", gModuleName)
		Finally
			If Not rsOldPhoto Is Nothing Then
				rsOldPhoto.Rows.Clear()
				rsOldPhoto.Dispose()
				rsOldPhoto = Nothing

			End If

			If Not rsSign Is Nothing Then
				rsSign.Rows.Clear()
				rsSign.Dispose()
				rsSign = Nothing

			End If

			If Not rsPhoto Is Nothing Then
				rsPhoto.Rows.Clear()
				rsPhoto.Dispose()
				rsPhoto = Nothing

			End If
		End Try
	End Function

	''' <summary>
	''' Same flow as PassSignatures, but the record is found by account and employee code, and the
	''' archive row carries EmpCode instead of SignatoriesNo. Change history gets 0 for both account
	''' arguments and Val of the employee code last, so "0452" is logged as 452 and a code that
	''' starts with a letter as 0.
	''' </summary>
	Function PassEmpCodeSignatures(ByVal intPassReject As TransactionPassRejectEnum, ByVal pAcno As Double, pEmpCode As String, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
		Dim drSign As DataRow
		Dim drPhoto As DataRow
		Dim rsSign As DataTable
		Dim rsPhoto As DataTable
		Dim rsOldPhoto As DataTable
		Dim db As dSignatures
		Dim dbPhoto As dOldSignPhoto
		Dim pOpr, pPrevAuto As Integer

		Try
			db = New dSignatures
			rsOldPhoto = db.GetRecordByEmpCode(pAcno, pEmpCode)
			If Not rsOldPhoto Is Nothing AndAlso rsOldPhoto.Rows.Count > 0 Then

				If rsOldPhoto.Rows(0).IsNull("Operator") = False Then
					pOpr = CInt(rsOldPhoto.Rows(0).Item("Operator"))
				End If

				If gPassingLevel(pOpr) < gPassingLevel(pSpr) Then
					PassEmpCodeSignatures = False
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1408") & "|"
					Exit Function
				End If


				If rsOldPhoto.Rows(0).IsNull("PrevAuto") = False Then
					pPrevAuto = CInt(rsOldPhoto.Rows(0).Item("PrevAuto"))
				End If
				If intPassReject = TransactionPassRejectEnum.Pass Then

					If pOpr = pSpr Then
						strError = "Entry Operator and Authoriser can not be same|"
						Exit Function
					End If
					If pPrevAuto > 0 Then
						rsSign = db.GetRecordByAuto(pPrevAuto)
						If Not rsSign Is Nothing AndAlso rsSign.Rows.Count > 0 Then
							drSign = rsSign.Rows(0)
							dbPhoto = New dOldSignPhoto
							rsPhoto = dbPhoto.GetRecord(0)
							drPhoto = rsPhoto.NewRow
							drPhoto("AcNo") = drSign.Item("AcNo")
							drPhoto("EmpCode") = drSign.Item("EmpCode")
							drPhoto("Name") = drSign.Item("Name")
							drPhoto("BranchCode") = drSign.Item("BranchCode")
							drPhoto("Operator") = drSign.Item("Operator")
							drPhoto("Supervisor") = drSign.Item("Supervisor")
							drPhoto("NodeID") = drSign.Item("NodeID")
							drPhoto("AuthorisedDateTime") = drSign.Item("AuthorisedDateTime")
							drPhoto("EntryTime") = drSign.Item("EntryTime")
							drPhoto("AuthoNode") = drSign.Item("AuthoNode")
							drPhoto("NowDateTime") = FetchWorkingDate(drPhoto("BranchCode"))
							drPhoto("NowDateTime") = CDate(drPhoto("NowDateTime")) & " " & Now.ToString("HH:mm:ss")
							drPhoto("Sign") = drSign.Item("Sign")
							drPhoto("Photo") = drSign.Item("Photo")
							rsPhoto.Rows.Add(drPhoto)
							dbPhoto.InsertUpdateRecord(rsPhoto)
							dbPhoto = Nothing
						End If
					End If

					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then

						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", 0, pSpr, 1, CShort(pAuthoNode), 0, Val(drSign.Item("EmpCode")), Nothing)

						PassEmpCodeSignatures = True
					Else
						strError = "Error While Passing The Record|"
					End If
				ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Status") = 9
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then
						PassEmpCodeSignatures = True

						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", 0, pSpr, 0, CShort(pAuthoNode), 0, Val(drSign.Item("EmpCode")), Nothing)

						If pPrevAuto > 0 Then
							db = New dSignatures
							db.UpdateStatus(pPrevAuto, 1)
							db = Nothing
						End If
					Else
						strError = "Error While Reject The Record|"
					End If
				End If
			Else
				strError = "Record Not Found|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassEmpCodeSignatures", gModuleName)
		Finally
			If Not rsOldPhoto Is Nothing Then
				rsOldPhoto.Rows.Clear()
				rsOldPhoto.Dispose()
				rsOldPhoto = Nothing

			End If

			If Not rsSign Is Nothing Then
				rsSign.Rows.Clear()
				rsSign.Dispose()
				rsSign = Nothing

			End If

			If Not rsPhoto Is Nothing Then
				rsPhoto.Rows.Clear()
				rsPhoto.Dispose()
				rsPhoto = Nothing

			End If
		End Try
	End Function

	''' <summary>
	''' Same flow for a record keyed only by user ID. The archive row carries UserID and no account
	''' or signatory number, and change history gets 0 for the account arguments and the user ID
	''' last.
	''' </summary>
	Function PassUserId(ByVal intPassReject As TransactionPassRejectEnum, ByVal pUserID As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
		Dim drSign As DataRow
		Dim drPhoto As DataRow
		Dim rsSign As DataTable
		Dim rsPhoto As DataTable
		Dim rsOldPhoto As DataTable
		Dim db As dSignatures
		Dim dbPhoto As dOldSignPhoto
		Dim pOpr, pPrevAuto As Integer
		Try
			db = New dSignatures
			rsOldPhoto = db.GetRecordByUserID(pUserID, Nothing)
			If Not rsOldPhoto Is Nothing AndAlso rsOldPhoto.Rows.Count > 0 Then

				If rsOldPhoto.Rows(0).IsNull("Operator") = False Then
					pOpr = CInt(rsOldPhoto.Rows(0).Item("Operator"))
				End If

				If gPassingLevel(pOpr) < gPassingLevel(pSpr) Then
					PassUserId = False
					strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1408") & "|"
					Exit Function
				End If


				If rsOldPhoto.Rows(0).IsNull("PrevAuto") = False Then
					pPrevAuto = CInt(rsOldPhoto.Rows(0).Item("PrevAuto"))
				End If
				If intPassReject = TransactionPassRejectEnum.Pass Then

					If pOpr = pSpr Then
						strError = "Entry Operator and Authoriser can not be same|"
						Exit Function
					End If


					If pPrevAuto > 0 Then
						rsSign = db.GetRecordByAuto(pPrevAuto)
						If Not rsSign Is Nothing AndAlso rsSign.Rows.Count > 0 Then
							drSign = rsSign.Rows(0)
							dbPhoto = New dOldSignPhoto
							rsPhoto = dbPhoto.GetRecord(0)
							drPhoto = rsPhoto.NewRow
							drPhoto("UserID") = drSign.Item("UserID")
							drPhoto("Name") = drSign.Item("Name")
							drPhoto("BranchCode") = drSign.Item("BranchCode")
							drPhoto("Operator") = drSign.Item("Operator")
							drPhoto("Supervisor") = drSign.Item("Supervisor")
							drPhoto("NodeID") = drSign.Item("NodeID")
							drPhoto("AuthorisedDateTime") = drSign.Item("AuthorisedDateTime")
							drPhoto("EntryTime") = drSign.Item("EntryTime")
							drPhoto("AuthoNode") = drSign.Item("AuthoNode")
							drPhoto("NowDateTime") = FetchWorkingDate(drPhoto("BranchCode"))
							drPhoto("NowDateTime") = CDate(drPhoto("NowDateTime")) & " " & Now.ToString("HH:mm:ss")
							drPhoto("Sign") = drSign.Item("Sign")
							drPhoto("Photo") = drSign.Item("Photo")
							rsPhoto.Rows.Add(drPhoto)
							dbPhoto.InsertUpdateRecord(rsPhoto)
							dbPhoto = Nothing
						End If
					End If

					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then

						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", 0, pSpr, 1, CShort(pAuthoNode), 0, Val(drSign.Item("UserID") & ""), Nothing)

						PassUserId = True
					Else
						strError = "Error While Passing The Record|"
					End If
				ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

					drSign = rsOldPhoto.Rows(0)
					drSign.Item("Status") = 9
					drSign.Item("Supervisor") = pSpr
					drSign.Item("Authorised") = 1
					drSign.Item("AuthoNode") = pAuthoNode
					drSign.Item("AuthorisedDateTime") = Now
					If db.InsertUpdateRecord(rsOldPhoto) Then
						PassUserId = True

						UpdateChangeHistory(Val(drSign.Item("BranchCode") & ""), "Signatures", 0, pSpr, 0, CShort(pAuthoNode), 0, Val(drSign.Item("UserID") & ""), Nothing)

						If pPrevAuto > 0 Then
							db = New dSignatures
							db.UpdateStatus(pPrevAuto, 1)
							db = Nothing
						End If
					Else
						strError = "Error While Reject The Record|"
					End If
				End If
			Else
				strError = "Record Not Found|"
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassUserId", gModuleName)
		Finally
			If Not rsOldPhoto Is Nothing Then
				rsOldPhoto.Rows.Clear()
				rsOldPhoto.Dispose()
				rsOldPhoto = Nothing

			End If

			If Not rsSign Is Nothing Then
				rsSign.Rows.Clear()
				rsSign.Dispose()
				rsSign = Nothing

			End If

			If Not rsPhoto Is Nothing Then
				rsPhoto.Rows.Clear()
				rsPhoto.Dispose()
				rsPhoto = Nothing

			End If
		End Try
	End Function

	''' <summary>
	''' Overload by user ID; dSignatures answers the question.
	''' </summary>
	Public Function IsSignatoriesPhotoSignUnAuthorised(pUserID As Integer) As Boolean
		Try
			Dim db As New dSignatures
			IsSignatoriesPhotoSignUnAuthorised = db.IsSignatoriesPhotoSignUnAuthorised(pUserID)
			db = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsSignatoriesPhotoSignUnAuthorised", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Overload by account and employee code; here the account is a Long, while the loaders take a
	''' Double.
	''' </summary>
	Public Function IsSignatoriesPhotoSignUnAuthorised(pAcNo As Long, pEmpCode As String) As Boolean
		Try
			Dim db As New dSignatures
			IsSignatoriesPhotoSignUnAuthorised = db.IsSignatoriesPhotoSignUnAuthorised(pAcNo, pEmpCode)
			db = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsSignatoriesPhotoSignUnAuthorised", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Loads the row for one account and employee code; with no match it returns False and rsMain
	''' holds the empty result.
	''' </summary>
	Function GetRecordByEmpCode(ByVal pAcno As Double, pEmpCode As String) As Boolean
		Try
			GetRecordByEmpCode = False
			rsMain = New dSignatures().GetRecordByEmpCode(pAcno, pEmpCode)
			If rsMain.Rows.Count <> CInt(0) Then
				FillProperties()
				Return True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
		End Try
	End Function

	Function EmpSignatureExistsForAcNo(ByVal pAcNo As Long) As Boolean
		Try
			Return New dSignatures().EmpSignatureExistsForAcNo(pAcNo)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "EmpSignatureExistsForAcNo", gModuleName)
		End Try
	End Function

	''' <summary>
	''' Exceptions are rethrown before the Return, so this returns Nothing only if dSignatures
	''' itself does.
	''' </summary>
	Function GetFirstEmpPhotoSignForAcNo(ByVal pAcNo As Long) As DataTable
		Dim rsTemp As DataTable = Nothing
		Try
			rsTemp = New dSignatures().GetFirstEmpPhotoSignForAcNo(pAcNo)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetFirstEmpPhotoSignForAcNo", gModuleName)
		End Try
		Return rsTemp
	End Function

End Class
