' Loads, edits and saves a customer's photo and signature record. Its values are held in
' properties and in rsMain, a one-row DataTable that every method shares. GetRecord fetches the
' table through dCustomerSignatures, and FillProperties copies row 0 into the properties.
' InsertUpdateRecord copies the properties back with FillRs, stamps entry or authorisation details
' and hands the table to the data layer. IsValid checks the customer and finishes by loading any
' existing record. Failures are rethrown through LANVOVEXError with the method name and g_modName.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Business object for one customer's photo and signature. Every read and write goes through row 0
''' of rsMain, so GetRecord or InsertUpdateRecord must have filled that table before the row-level
''' helpers run.
''' </summary>
Public Class bCustomerSignatures
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every Catch block, so errors can be traced to this
    ''' class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustoemerSignatures"
    Private mvarCustNo As Int32
    ''' <summary>
    ''' Raw image bytes as stored in the photo column. Nothing here stands for a database null.
    ''' </summary>
    Private mvarPhoto() As Byte
    Private mvarSign() As Byte
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    ''' <summary>
    ''' Number of characters FillRsWithImages copies per AppendChunk call.
    ''' </summary>
    Const conChunkSize As Short = 5000
    ''' <summary>
    ''' Working table shared by all methods. GetRecord replaces it, and InsertUpdateRecord may
    ''' rebuild it. Every method reads or writes only its first row.
    ''' </summary>
    Dim rsMain As DataTable = New DataTable
    ''' <summary>
    ''' ErrorStr holds the message from the last failed IsValid check. CustomerName is set by
    ''' IsValid once the customer lookup succeeds.
    ''' </summary>
    Public ErrorStr, CustomerName As String
    Private mvarEntryNode As Int32
    Private mvarAuthoNode As Int32
    Private mvarEntryTime As DateTime
    Private mvarAuthorisedDateTime As DateTime
    Public PhotoFilePath As String
    Public SignFilePath As String
    Public mvarPhotoText As String
    Public mvarSignText As String

    Public Property PhotoText() As String
        Get
            PhotoText = mvarPhotoText
        End Get
        Set(ByVal pValue As String)
            mvarPhotoText = pValue
        End Set
    End Property

    Public Property SignText() As String
        Get
            SignText = mvarSignText
        End Get
        Set(ByVal pValue As String)
            mvarSignText = pValue
        End Set
    End Property

    Public Property CustNo() As Int32
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Int32)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Photo() As Byte()
        Get
            Photo = mvarPhoto
        End Get
        Set(ByVal Value As Byte())
            mvarPhoto = Value
        End Set
    End Property

    Public Property Sign() As Byte()
        Get
            Sign = mvarSign
        End Get
        Set(ByVal Value As Byte())
            mvarSign = Value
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Int32
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthoNode() As Int32
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Int32)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property EntryTime() As DateTime
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As DateTime)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property AuthorisedDateTime() As DateTime
        Get
            AuthorisedDateTime = mvarAuthorisedDateTime
        End Get
        Set(ByVal Value As DateTime)
            mvarAuthorisedDateTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0, null text becomes
    ''' an empty string and null image columns become Nothing. This makes a null read back the same
    ''' as the 0 that FillRs writes as null, so a load and save keep the same value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                'Read All Values from Data Class to Business Class Properties
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                If Not IsDBNull(rsMain.Rows(0)("sign")) Then
                    mvarSign = CType(Me.rsMain.Rows(0)("sign"), Byte())
                Else
                    mvarSign = Nothing
                End If
                If Not IsDBNull(rsMain.Rows(0)("photo")) Then
                    mvarPhoto = CType(Me.rsMain.Rows(0)("photo"), Byte())
                Else
                    mvarPhoto = Nothing
                End If
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
                AuthorisedDateTime = GetDateFromDB(.Rows(0).Item("AuthorisedDateTime"))
                ' The column is spelled PhotText here and in FillRs. The two names must change
                ' together.
                PhotoText = IIf(IsDBNull(.Rows(0).Item("PhotText")), "", .Rows(0).Item("PhotText"))
                SignText = IIf(IsDBNull(.Rows(0).Item("SignText")), "", .Rows(0).Item("SignText"))
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillProperties", g_modName)
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. A zero numeric
    ''' property is stored as DBNull. For example, Status = 0 is saved as null and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
                If IsNothing(mvarPhoto) Then
                    .Rows(0)("photo") = DBNull.Value
                Else
                    .Rows(0)("photo") = mvarPhoto
                End If

                If IsNothing(mvarSign) Then
                    .Rows(0)("Sign") = DBNull.Value
                Else
                    .Rows(0)("Sign") = mvarSign
                End If

                .Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                ' EntryNode, AuthoNode and both dates are refreshed from the row's own values, not
                ' from the properties. InsertUpdateRecord sets the node and time columns
                ' explicitly afterwards.
                .Rows(0).Item("EntryNode") = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                .Rows(0).Item("AuthoNode") = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                .Rows(0).Item("EntryTime") = GetDateForDB(.Rows(0).Item("EntryTime"))
                .Rows(0).Item("AuthorisedDateTime") = GetDateForDB(.Rows(0).Item("AuthorisedDateTime"))
                ' A record that is not yet authorised and has no EntryTime property value gets the
                ' current time as its entry time.
                If Authorised = 0 AndAlso IsDateNull(EntryTime) Then
                    .Rows(0).Item("EntryTime") = Now
                End If
                ' Authorised = 1 stamps the authorisation time each time the row is saved.
                If Authorised = 1 Then
                    .Rows(0).Item("AuthorisedDateTime") = Now
                End If
                .Rows(0).Item("PhotText") = IIf(IsDBNull(PhotoText), "", PhotoText)
                .Rows(0).Item("SignText") = IIf(IsDBNull(SignText), "", SignText)

            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for pCustNo into rsMain, passing dt on to the data layer. It returns True
    ''' and fills the properties only when at least one row comes back. On an empty result rsMain is
    ''' still replaced, but the properties keep their old values.
    ''' </summary>
    Public Function GetRecord(pCustNo As Int32, Optional dt As DataTable = Nothing) As Boolean
        Dim GetRecordRet As Boolean

        Dim oDatCustomerSignatures As dCustomerSignatures = New dCustomerSignatures
        Try

            oDatCustomerSignatures = New dCustomerSignatures
            rsMain = oDatCustomerSignatures.GetRecord(pCustNo, "", dt)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordRet = True
                Return GetRecordRet
            End If
            oDatCustomerSignatures = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", g_modName)
        End Try
        Return GetRecordRet
    End Function

    ''' <summary>
    ''' Saves the current properties. Insert mode, or a missing table, rebuilds rsMain by calling
    ''' GetRecord with customer 0 and adding a fresh row, so the columns come from the data layer.
    ''' Then FillRs runs, and the node and time columns are overwritten for the authorisation and
    ''' insert cases. The data layer's result is returned. UpdateMode is taken ByRef but is only
    ''' read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim oDatCustomerSignatures As dCustomerSignatures = New dCustomerSignatures

        Try

            oDatCustomerSignatures = New dCustomerSignatures
            ' Or evaluates both sides. The rsMain Is Nothing test and the mode test are combined,
            ' and either one forces a rebuild.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, Nothing)
                Dim R1 As DataRow = rsMain.NewRow
                rsMain.Rows.Add(R1)
            End If

            Call FillRs()
            ' These writes come after FillRs on purpose, because FillRs only copies AuthoNode from
            ' the row itself. This is where the AuthoNode property reaches the row.
            If mvarAuthorised = 1 Then
                rsMain.Rows(0)("AuthoNode") = mvarAuthoNode
                rsMain.Rows(0)("AuthorisedDateTime") = Now
            End If
            ' The EntryNode property reaches the row only on insert. Updates keep the stored
            ' value.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows(0)("EntryNode") = EntryNode
                rsMain.Rows(0)("EntryTime") = Now
            End If
            InsertUpdateRecord = oDatCustomerSignatures.InsertUpdateRecord(rsMain)
            Exit Function
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", g_modName)
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Splits the image, taken as a string, into pieces of conChunkSize characters and appends each
    ''' to the sign column (ImageType 1) or the photo column (ImageType 2). Other types do nothing.
    ''' For example, a length of 12000 gives pieces starting at characters 1, 5001 and 10001, and
    ''' the last piece holds 2000 characters.
    ''' </summary>
    Private Sub FillRsWithImages(ByRef myImage As Object, ByVal ImageType As Short)
        Try
            Dim sp As Integer = 0
            Dim l As Integer
            Dim b As Object
            ' Null or Nothing input leaves the row untouched.
            If IsDBNull(myImage) Or IsNothing(myImage) Then Exit Sub
            l = Len(myImage)

            While sp < l

                ' Mid is 1-based, so the offset sp is shifted by one.
                b = Mid(CStr(myImage), sp + 1, conChunkSize)
                sp += conChunkSize
                If ImageType = 1 Then
                    rsMain.Rows(0)("sign").AppendChunk(b)
                ElseIf ImageType = 2 Then
                    rsMain.Rows(0)("photo").AppendChunk(b)
                End If
            End While
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillRsWithImages", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the stored sign (ImageType 1) or photo (ImageType 2) bytes into an Image through a
    ''' MemoryStream. A null sign sets myImage to Nothing. A null photo returns without changing
    ''' myImage.
    ''' </summary>
    Private Sub FillImageFromRS(ByRef myImage As Image, ByVal ImageType As Short)
        Try
            If ImageType = 1 Then
                If IsDBNull(rsMain.Rows(0)("sign")) Then
                    myImage = Nothing
                    Exit Sub
                End If
                Dim bytes() As Byte = CType(rsMain.Rows(0)("sign"), Byte())
                Dim memoryStream As New System.IO.MemoryStream(bytes)
                myImage = Image.FromStream(memoryStream)
            ElseIf ImageType = 2 Then

                If IsDBNull(rsMain.Rows(0)("photo")) Then
                    Exit Sub
                End If
                Dim bytes() As Byte = CType(rsMain.Rows(0)("photo"), Byte())
                Dim memoryStream As New System.IO.MemoryStream(bytes)
                myImage = Image.FromStream(memoryStream)
            End If


        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillImageFromRS", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the record on to the data layer with the current Supervisor and AuthoNode. Both
    ''' properties must be set before calling. It returns True unless the data layer throws.
    ''' </summary>
    Public Function Pass(pCustNo As Int32) As Boolean
        Try
            Dim objDatCustomerSignatures As New dCustomerSignatures
            objDatCustomerSignatures.Pass(pCustNo, Supervisor, AuthoNode)
            Return True
        Catch myError As Exception
            Throw LANVOVEXError(myError, "Pass", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks the customer in a fixed order and stops at the first failure, setting ErrorStr and
    ''' returning False. The checks are: number zero, an unauthorised history entry already pending,
    ''' IsValidCustomer rejection, then internal-account and bank-customer types. When every check
    ''' passes, the existing signature record is loaded into this object and True is returned.
    ''' </summary>
    Public Function IsValid(pCustNo As Int32) As Boolean

        Dim objBusCustomer As bCustomer = New bCustomer
        Dim dCustSignData As dCustSignHistory = New dCustSignHistory
        Try
            IsValid = True
            If pCustNo = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0117")
                IsValid = False
                Exit Function
            End If

            dCustSignData = New dCustSignHistory
            ''Checking whether one more entry to be autho exists
            If dCustSignData.CheckUnAuthoEntryExists(pCustNo) = True Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0118") & "|"
                IsValid = False
                Exit Function

            End If

            objBusCustomer = New bCustomer
            If objBusCustomer.IsValidCustomer(pCustNo, 11, Nothing, False, False) = False Then
                ErrorStr = objBusCustomer.ErrorStr
                IsValid = False
                Exit Function
            End If
            ' CustomerName is set before the type checks, so it is filled even when the customer
            ' type is rejected later.
            Me.CustomerName = Trim(objBusCustomer.Name)

            'Check Type
            If objBusCustomer.CustomerBaseType = EnumClass.CustomerTypesEnum.Internal_Accounts Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0119") & "|"
                IsValid = False
                Exit Function
            End If

            If objBusCustomer.CustomerBaseType = EnumClass.CustomerTypesEnum.Bank_Customer Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0120") & "|"
                IsValid = False
                Exit Function
            End If

            ' The True or False result from GetRecord is ignored. A customer with no stored record
            ' still passes validation.
            GetRecord(pCustNo)
            Exit Function
        Catch myError As Exception
            Throw LANVOVEXError(myError, "Pass", g_modName)
        End Try
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Thin wrapper that returns the data layer's answer. blnIsAcNo is passed through and tells
    ''' that call how to read CustAcNo.
    ''' </summary>
    Public Function IsPhotoSignUnAuthorised(ByVal CustAcNo As Long, ByVal blnIsAcNo As Boolean) As Boolean
        Try
            Dim oDatCustomerSignatures As New dCustomerSignatures
            IsPhotoSignUnAuthorised = oDatCustomerSignatures.IsPhotoSignUnAuthorised(CustAcNo, blnIsAcNo)
            oDatCustomerSignatures = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "IsPhotoSignUnAuthorised", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same wrapper as above, for one signatory number of an account.
    ''' </summary>
    Public Function IsSignatoriesPhotoSignUnAuthorised(ByVal CustAcNo As Long, ByVal pSignatoriesNo As Int32) As Boolean
        Try
            Dim oDatCustomerSignatures As New dCustomerSignatures
            IsSignatoriesPhotoSignUnAuthorised = oDatCustomerSignatures.IsSignatoriesPhotoSignUnAuthorised(CustAcNo, pSignatoriesNo)
            oDatCustomerSignatures = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "IsSignatoriesPhotoSignUnAuthorised", g_modName)
        End Try
    End Function


End Class
