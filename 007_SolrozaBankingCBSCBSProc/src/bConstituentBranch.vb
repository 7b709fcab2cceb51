' Holds one constituent branch record as a set of properties and moves it between those properties
' and the dConstituentBranch data layer. GetRecord loads a DataTable into rsMain and copies row 0
' into the properties, turning database nulls into empty strings or zeros. InsertUpdateRecord does
' the reverse: it copies the properties into row 0, turning empties and zeros back into nulls, and
' hands the table to the data layer. PassReject combines the two by reloading a record, stamping
' its authorisation fields and saving it, while the list and auto-number functions forward
' straight to the data layer. Every error is rethrown through LANVOVEXError tagged with the module
' name.
Imports System
Imports System.Data.SqlClient

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bConstituentBranch : Inherits BusinessCommon

    ''' <summary>
    ''' Module name attached to every error rethrown through LANVOVEXError, alongside the name of
    ''' the failing routine.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bConstituentBranch"

    Dim mvarCBrcode As Integer
    Dim mvarCBCode As Integer
    Dim mvarName As String
    Dim mvarAddress1 As String
    Dim mvarAddress2 As String
    Dim mvarAddress3 As String
    Dim mvarCity As String
    Dim mvarState As String
    Dim mvarPin As String
    Dim mvarPhone1 As String
    Dim mvarPhone2 As String
    Dim mvarFax As String
    Dim mvarTelex As String
    Dim mvarTelegraph As String
    Dim mvarEmail As String
    Dim mvarAlphaCode As String
    Dim mvarCityCode As Short
    Dim mvarRBIClgCode As Integer
    Dim mvarRBICode As Integer
    Dim mvarInstrumentAlpha As String
    Dim mvarInstrumentNo As String
    Dim mvarAdviceAlpha As String
    Dim mvarAdviceNo As String
    ''' <summary>
    ''' Typed as Object so it can hold either a date or DBNull.Value, which is why FillRs passes it
    ''' through GetDateForDB rather than an IIf test.
    ''' </summary>
    Dim mvarCommencementDate As Object
    Dim mvarStatus As Byte
    Dim mvarOperator As Integer
    Dim mvarAuthorised As Integer
    ''' <summary>
    ''' Also typed as Object. PassReject stores the head office working date here, and
    ''' FillProperties stores 0 here when the column is null.
    ''' </summary>
    Dim mvarAuthorisationDate As Object
    Dim mvarSupervisor As Integer
    Dim mvarIsMas As Byte
    Dim mvarMasCode As Integer
    Dim mvarKeyNo As Integer

    Dim ErrorStr As String
    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Only its first row
    ''' is ever read or written, and each GetRecord call replaces it, even with an empty table.
    ''' </summary>
    Dim rsMain As DataTable

    Public Property CBrcode() As Integer
        Get
            CBrcode = mvarCBrcode
        End Get
        Set(ByVal Value As Integer)
            mvarCBrcode = Value
        End Set
    End Property

    Public Property CBCode() As Integer
        Get
            CBCode = mvarCBCode
        End Get
        Set(ByVal Value As Integer)
            mvarCBCode = Value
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

    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            State = mvarState
        End Get
        Set(ByVal Value As String)
            mvarState = Value
        End Set
    End Property

    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property

    Public Property Phone1() As String
        Get
            Phone1 = mvarPhone1
        End Get
        Set(ByVal Value As String)
            mvarPhone1 = Value
        End Set
    End Property

    Public Property Phone2() As String
        Get
            Phone2 = mvarPhone2
        End Get
        Set(ByVal Value As String)
            mvarPhone2 = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Fax = mvarFax
        End Get
        Set(ByVal Value As String)
            mvarFax = Value
        End Set
    End Property

    Public Property Telex() As String
        Get
            Telex = mvarTelex
        End Get
        Set(ByVal Value As String)
            mvarTelex = Value
        End Set
    End Property

    Public Property Telegraph() As String
        Get
            Telegraph = mvarTelegraph
        End Get
        Set(ByVal Value As String)
            mvarTelegraph = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Email = mvarEmail
        End Get
        Set(ByVal Value As String)
            mvarEmail = Value
        End Set
    End Property

    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
        End Set
    End Property

    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property

    Public Property RBIClgCode() As Integer
        Get
            RBIClgCode = mvarRBIClgCode
        End Get
        Set(ByVal Value As Integer)
            mvarRBIClgCode = Value
        End Set
    End Property

    Public Property RBICode() As Integer
        Get
            RBICode = mvarRBICode
        End Get
        Set(ByVal Value As Integer)
            mvarRBICode = Value
        End Set
    End Property

    Public Property InstrumentAlpha() As String
        Get
            InstrumentAlpha = mvarInstrumentAlpha
        End Get
        Set(ByVal Value As String)
            mvarInstrumentAlpha = Value
        End Set
    End Property

    Public Property InstrumentNo() As String
        Get
            InstrumentNo = mvarInstrumentNo
        End Get
        Set(ByVal Value As String)
            mvarInstrumentNo = Value
        End Set
    End Property

    Public Property AdviceAlpha() As String
        Get
            AdviceAlpha = mvarAdviceAlpha
        End Get
        Set(ByVal Value As String)
            mvarAdviceAlpha = Value
        End Set
    End Property

    Public Property AdviceNo() As String
        Get
            AdviceNo = mvarAdviceNo
        End Get
        Set(ByVal Value As String)
            mvarAdviceNo = Value
        End Set
    End Property

    Public Property CommencementDate() As Object
        Get
            CommencementDate = mvarCommencementDate
        End Get
        Set(ByVal Value As Object)
            mvarCommencementDate = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets this to 1 on pass and 9 on reject, and FillRs writes a 0 here to the
    ''' database as null.
    ''' </summary>
    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarOperator and mapped to the "Operator" column, not to a column named
    ''' OperatorID.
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

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other numeric fields, a zero here is written back as 0 rather than null; KeyNo
    ''' and MasCode behave the same way.
    ''' </summary>
    Public Property IsMas() As Byte
        Get
            IsMas = mvarIsMas
        End Get
        Set(ByVal Value As Byte)
            mvarIsMas = Value
        End Set
    End Property

    Public Property KeyNo() As Integer
        Get
            KeyNo = mvarKeyNo
        End Get
        Set(ByVal Value As Integer)
            mvarKeyNo = Value
        End Set
    End Property

    Public Property MasCode() As Integer
        Get
            MasCode = mvarMasCode
        End Get
        Set(ByVal Value As Integer)
            mvarMasCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, substituting "" for null text columns and 0 for
    ''' null numeric columns. rsMain must hold at least one row: with none, Rows(0) throws and the
    ''' error is rethrown through LANVOVEXError. Each assignment converts the cell value implicitly
    ''' to the property's type, so a stored value that does not fit that type makes this routine
    ''' throw.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                CBCode = IIf(IsDBNull(.Rows(0)("CBCode")), 0, .Rows(0)("CBCode"))
                Name = IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                Address1 = IIf(IsDBNull(.Rows(0)("Address1")), "", .Rows(0)("Address1"))
                Address2 = IIf(IsDBNull(.Rows(0)("Address2")), "", .Rows(0)("Address2"))
                Address3 = IIf(IsDBNull(.Rows(0)("Address3")), "", .Rows(0)("Address3"))
                City = IIf(IsDBNull(.Rows(0)("City")), "", .Rows(0)("City"))
                State = IIf(IsDBNull(.Rows(0)("State")), "", .Rows(0)("State"))
                Pin = IIf(IsDBNull(.Rows(0)("Pin")), "", .Rows(0)("Pin"))
                Phone1 = IIf(IsDBNull(.Rows(0)("Phone1")), "", .Rows(0)("Phone1"))
                Phone2 = IIf(IsDBNull(.Rows(0)("Phone2")), "", .Rows(0)("Phone2"))
                Fax = IIf(IsDBNull(.Rows(0)("Fax")), "", .Rows(0)("Fax"))
                Telex = IIf(IsDBNull(.Rows(0)("Telex")), "", .Rows(0)("Telex"))
                Telegraph = IIf(IsDBNull(.Rows(0)("Telegraph")), "", .Rows(0)("Telegraph"))
                Email = IIf(IsDBNull(.Rows(0)("Email")), "", .Rows(0)("Email"))
                AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                CityCode = IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode"))
                RBIClgCode = IIf(IsDBNull(.Rows(0)("RBIClgCode")), 0, .Rows(0)("RBIClgCode"))
                RBICode = IIf(IsDBNull(.Rows(0)("RBICode")), 0, .Rows(0)("RBICode"))
                InstrumentAlpha = IIf(IsDBNull(.Rows(0)("InstrumentAlpha")), "", .Rows(0)("InstrumentAlpha"))
                InstrumentNo = IIf(IsDBNull(.Rows(0)("InstrumentNo")), "", .Rows(0)("InstrumentNo"))
                AdviceAlpha = IIf(IsDBNull(.Rows(0)("AdviceAlpha")), "", .Rows(0)("AdviceAlpha"))
                AdviceNo = IIf(IsDBNull(.Rows(0)("AdviceNo")), "", .Rows(0)("AdviceNo"))
                ' A null CommencementDate stays DBNull, while a null AuthorisationDate below
                ' becomes 0, so the two dates come back in different forms.
                CommencementDate = IIf(IsDBNull(.Rows(0)("CommencementDate")), DBNull.Value, .Rows(0)("CommencementDate"))
                Status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                AuthorisationDate = IIf(IsDBNull(.Rows(0)("AuthorisationDate")), 0, .Rows(0)("AuthorisationDate"))
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                IsMas = IIf(IsDBNull(.Rows(0)("IsMas")), 0, .Rows(0)("IsMas"))
                KeyNo = IIf(IsDBNull(.Rows(0)("KeyNo")), 0, .Rows(0)("KeyNo"))
                MasCode = IIf(IsDBNull(.Rows(0)("MASCode")), 0, .Rows(0)("MASCode"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub


    ''' <summary>
    ''' Inverse of FillProperties: it writes the properties into row 0 of rsMain, turning "" and 0
    ''' back into DBNull so that an unset field is stored as null. For example, a Pin of "" is
    ''' written as DBNull, a City of "Pune" is written as "Pune", and a CBCode of 0 becomes DBNull.
    ''' Row 0 must already exist, which InsertUpdateRecord arranges.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0)("CBCode") = IIf(CBCode = 0, DBNull.Value, CBCode)
                .Rows(0)("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0)("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
                .Rows(0)("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
                .Rows(0)("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
                .Rows(0)("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0)("State") = IIf(State = "", DBNull.Value, State)
                .Rows(0)("Pin") = IIf(Pin = "", DBNull.Value, Pin)
                .Rows(0)("Phone1") = IIf(Phone1 = "", DBNull.Value, Phone1)
                .Rows(0)("Phone2") = IIf(Phone2 = "", DBNull.Value, Phone2)
                .Rows(0)("Fax") = IIf(Fax = "", DBNull.Value, Fax)
                .Rows(0)("Telex") = IIf(Telex = "", DBNull.Value, Telex)
                .Rows(0)("Telegraph") = IIf(Telegraph = "", DBNull.Value, Telegraph)
                .Rows(0)("Email") = IIf(Email = "", DBNull.Value, Email)
                .Rows(0)("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
                .Rows(0)("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
                .Rows(0)("RBIClgCode") = IIf(RBIClgCode = 0, DBNull.Value, RBIClgCode)
                .Rows(0)("RBICode") = IIf(RBICode = 0, DBNull.Value, RBICode)
                .Rows(0)("InstrumentAlpha") = IIf(InstrumentAlpha = "", DBNull.Value, InstrumentAlpha)
                .Rows(0)("InstrumentNo") = IIf(InstrumentNo = "", DBNull.Value, InstrumentNo)
                .Rows(0)("AdviceAlpha") = IIf(AdviceAlpha = "", DBNull.Value, AdviceAlpha)
                .Rows(0)("AdviceNo") = IIf(AdviceNo = "", DBNull.Value, AdviceNo)
                ' Dates go through GetDateForDB instead of the IIf pattern because they are held
                ' as Object and may contain a date, DBNull or 0.
                .Rows(0)("CommencementDate") = GetDateForDB(CommencementDate)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("AuthorisationDate") = GetDateForDB(AuthorisationDate)
                .Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                ' These three keep 0 as 0 instead of null, so the IIf yields the same value on
                ' either branch.
                .Rows(0)("IsMas") = IIf(IsMas = 0, 0, IsMas)
                .Rows(0)("KeyNo") = IIf(KeyNo = 0, 0, KeyNo)
                .Rows(0)("MASCode") = IIf(MasCode = 0, 0, MasCode)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' InsertUpdateRecord calls this only after the data layer reports a successful save.
    ''' </summary>
    Private Sub SaveAll()
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False and leaves the properties untouched when no row matches. A bank code outside
    ''' the Short range throws an OverflowException in CShort, which is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal BankCode As Integer, ByVal BranchCode As Integer) As Boolean
        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            ' rsMain is overwritten before the row count is checked. A miss therefore leaves an
            ' empty table in rsMain, and a later InsertUpdateRecord with Insert appends its new
            ' row to that table.
            rsMain = mData.GetRecord(CShort(BankCode), BranchCode)
            If rsMain.Rows.Count = 0 Then
                Return False
            Else
                ' If the data layer returns several rows, only the first one reaches the
                ' properties.
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Thin pass-throughs to the data layer. mData is released in Finally, and any error is
    ''' rethrown through LANVOVEXError with this module name.
    ''' </summary>
    Public Function GetListWithAcNoBankCode() As DataTable
        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            Return mData.GetListWithAcNoBankCode()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListWithAcNoBankCode", gModuleName)
        Finally
            mData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the bank code unchanged and returns whatever table the data layer builds, without
    ''' touching rsMain or the properties.
    ''' </summary>
    Public Function GetListByConstBankCode(ByVal pConstBankCode As Integer) As DataTable
        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            Return mData.GetListByConstBankCode(pConstBankCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByConstBankCode", gModuleName)
        Finally
            mData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards to the data layer's GetListByConstBankCodeForMAS_AIMAS, whose name differs from
    ''' this one; mMAS is passed through unchanged.
    ''' </summary>
    Public Function GetListByConstBankCodeForMAS_IMAS(ByVal pConstBankCode As Integer, mMAS As Short) As DataTable
        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            Return mData.GetListByConstBankCodeForMAS_AIMAS(pConstBankCode, mMAS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByConstBankCodeForMAS_IMAS", gModuleName)
        Finally
            mData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. For Update, rsMain must already hold the row loaded by an
    ''' earlier GetRecord; for Insert, a new row is appended before the values are copied in.
    ''' Returns the data layer's result, and UpdateMode is only read even though it is ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            ' When nothing has been loaded yet, GetRecord(0, 0) gives rsMain the data layer's
            ' table and its Boolean result is ignored. The New DataTable is replaced by that call.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If

            ' FillRs fills only row 0, so an inserted record receives the property values only
            ' when rsMain held no rows before this append, as after a GetRecord that found
            ' nothing.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim mrow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(mrow)
            End If

            Call FillRs()
            ' The return value comes directly from the data layer, so a False from the save skips
            ' SaveAll and is returned as it is.
            InsertUpdateRecord = mData.InsertUpdateRecord(rsMain)
            ' The reference is also cleared in Finally, so it is released whether or not the save
            ' throws.
            mData = Nothing

            If InsertUpdateRecord = True Then
                Call SaveAll()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            mData = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Authorises or rejects a pending branch record. It reloads the record, stamps it with
    ''' supervisor pnSpr, the head office working date and Authorised = 1, then saves with Status 1
    ''' for Pass or 9 for Reject. It returns False when the record is not found, when the save
    ''' returns False, or when the enum value is neither Pass nor Reject, in which case nothing is
    ''' saved.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnBankCode As Short, ByVal pnBranchCode As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        'this function will do passing Operation of data

        Dim lNowDate As Object
        Try
            ' Read once, before the lookup, and later stored as AuthorisationDate.
            lNowDate = gWorkingDateOfHO()
            PassReject = False
            ' pnBankCode is widened to Integer for GetRecord, which narrows it back with CShort.
            ' GetRecord also refills every property from the database, so anything set on this
            ' object before the call is overwritten.
            If GetRecord(pnBankCode, pnBranchCode) = True Then
                Me.Authorised = 1
                Me.Supervisor = pnSpr
                Me.AuthorisationDate = lNowDate
                ' Status 1 is the pass value, and the Reject branch overwrites it with 9 before
                ' saving. For example, a Reject with pnSpr 5 saves Authorised 1, Supervisor 5 and
                ' Status 9.
                Me.Status = 1
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    Me.Status = 9
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's next number unchanged; errors are tagged "AutoNo" rather than with
    ''' the method name.
    ''' </summary>
    Public Function GetAutoNo() As Integer

        Dim mData As dConstituentBranch
        Try
            mData = New dConstituentBranch
            Return mData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            mData = Nothing
        End Try

    End Function

End Class
