' Holds one consortium loan detail record (lending bank, its address and contact, amount given and
' status fields) in properties, and moves it to and from the first row of a DataTable supplied by
' the dConsortiumLoanDtl data class. GetRecord fetches a row by key into rsMain and copies it into
' the properties through FillProperties. InsertUpdateRecord runs the reverse path: FillRs writes
' the properties into that row, the data class saves the table, and FillProperties reads the row
' back. Because rsMain is shared by all three, the fill methods work only after a fetch has left a
' row in it. GetList returns a per-account table straight from the data class, and every failure
' is rethrown through LANVOVEXError with the method name.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bConsortiumLoanDtl
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so a wrapped error names this class
    ''' and the failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bConsortiumLoanDtl"

    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarBankName As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarCity As String
    Private mvarPinCode As String
    Private mvarContactPerson As String
    Private mvaremailid As String
    Private mvarContactNo As String
    ''' <summary>
    ''' Stored as Decimal but exposed through LoanGiven as Double, so each get and set converts
    ''' between the two types.
    ''' </summary>
    Private mvarLoanGiven As Decimal
    Private mvarOpr As Short
    Private mvarEntryNode As Integer
    Private mvarSpr As Short
    Private mvarAuthoNode As Integer
    Private mvarstatus As Short
    Private mvarauthorised As Short
    ''' <summary>
    ''' GetRecord sets this to "Record Not Found" when its fetch returns no rows, and
    ''' InsertUpdateRecord clears it at the start; no other shown code writes it.
    ''' </summary>
    Public message As String
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Table from the last GetRecord. FillProperties and FillRs read and write only Rows(0), so any
    ''' further rows are ignored, and it stays Nothing until GetRecord or InsertUpdateRecord assigns
    ''' it.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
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
    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property
    Public Property PinCode() As String
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As String)
            mvarPinCode = Value
        End Set
    End Property
    Public Property ContactPerson() As String
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As String)
            mvarContactPerson = Value
        End Set
    End Property
    Public Property emailid() As String
        Get
            emailid = mvaremailid
        End Get
        Set(ByVal Value As String)
            mvaremailid = Value
        End Set
    End Property
    Public Property ContactNo() As String
        Get
            ContactNo = mvarContactNo
        End Get
        Set(ByVal Value As String)
            mvarContactNo = Value
        End Set
    End Property
    Public Property LoanGiven() As Double
        Get
            LoanGiven = mvarLoanGiven
        End Get
        Set(ByVal Value As Double)
            mvarLoanGiven = Value
        End Set
    End Property
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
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
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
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
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property
    Public Property authorised() As Short
        Get
            authorised = mvarauthorised
        End Get
        Set(ByVal Value As Short)
            mvarauthorised = Value
        End Set
    End Property
    ''' <summary>
    ''' Requires rsMain to hold at least one row; callers reach this only after a row count
    ''' check or a save. For the text columns, LoanGiven, Spr and AuthoNode, DBNull becomes an
    ''' empty string or 0, which FillRs turns back into DBNull, so a load and save keeps those
    ''' nulls. A missing column throws, wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, so each column is read twice. Its Object result is
                ' then converted implicitly to the property's type, so a DBNull Auto becomes 0.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("acno")) = True, 0, .Rows(0).Item("acno"))
                BankName = IIf(IsDBNull(.Rows(0).Item("BankName")) = True, "", .Rows(0).Item("BankName"))
                Address1 = IIf(IsDBNull(.Rows(0).Item("Address1")) = True, "", .Rows(0).Item("Address1"))
                Address2 = IIf(IsDBNull(.Rows(0).Item("Address2")) = True, "", .Rows(0).Item("Address2"))
                City = IIf(IsDBNull(.Rows(0).Item("City")) = True, "", .Rows(0).Item("City"))
                PinCode = IIf(IsDBNull(.Rows(0).Item("Pincode")) = True, "", .Rows(0).Item("Pincode"))
                ContactPerson = IIf(IsDBNull(.Rows(0).Item("ContactPerson")) = True, "", .Rows(0).Item("ContactPerson"))
                emailid = IIf(IsDBNull(.Rows(0).Item("emailid")) = True, "", .Rows(0).Item("emailid"))
                ContactNo = IIf(IsDBNull(.Rows(0).Item("ContactNo")) = True, "", .Rows(0).Item("ContactNo"))
                LoanGiven = IIf(IsDBNull(.Rows(0).Item("LoanGiven")) = True, 0, .Rows(0).Item("LoanGiven"))
                Opr = IIf(IsDBNull(.Rows(0).Item("Opr")) = True, 0, .Rows(0).Item("Opr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")) = True, 0, .Rows(0).Item("EntryNode"))
                Spr = IIf(IsDBNull(.Rows(0).Item("Spr")) = True, 0, .Rows(0).Item("Spr"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")) = True, 0, .Rows(0).Item("AuthoNode"))
                ' For status and authorised, as for AcNo, Opr and EntryNode, DBNull becomes 0 and
                ' FillRs writes back the 0 rather than DBNull. A null status therefore reads as 0
                ' and is saved as 0 after a load and save.
                status = IIf(IsDBNull(.Rows(0).Item("status")) = True, 0, .Rows(0).Item("status"))
                authorised = IIf(IsDBNull(.Rows(0).Item("authorised")) = True, 0, .Rows(0).Item("authorised"))


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the properties into Rows(0) of rsMain without writing Auto, so the saved key is
    ''' whatever that row already holds; in update mode that is the row GetRecord loaded. A missing
    ''' row or column throws, wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' "AcNo" here and "acno" in FillProperties reach the same column, because
                ' DataTable column lookup by name falls back to a case-insensitive match.
                .Rows(0).Item("AcNo") = AcNo
                .Rows(0).Item("authorised") = authorised
                .Rows(0).Item("BankName") = IIf(BankName = "", DBNull.Value, BankName)
                .Rows(0).Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
                .Rows(0).Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
                .Rows(0).Item("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0).Item("Pincode") = IIf(PinCode = "", DBNull.Value, PinCode)
                .Rows(0).Item("ContactPerson") = IIf(ContactPerson = "", DBNull.Value, ContactPerson)
                .Rows(0).Item("emailid") = IIf(emailid = "", DBNull.Value, emailid)
                .Rows(0).Item("ContactNo") = IIf(ContactNo = "", DBNull.Value, ContactNo)
                ' A LoanGiven of exactly 0 is stored as DBNull, so a zero amount and an empty one
                ' save the same way and both reload as 0.
                .Rows(0).Item("LoanGiven") = IIf(LoanGiven = 0, DBNull.Value, LoanGiven)
                .Rows(0).Item("Opr") = Opr
                .Rows(0).Item("EntryNode") = EntryNode
                ' Spr and AuthoNode turn 0 into DBNull, unlike Opr and EntryNode, which are
                ' written as 0.
                .Rows(0).Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Rows(0).Item("status") = status

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The Auto parameter shadows the Auto property inside this method. rsMain is replaced by the
    ''' fetched table even when it is empty; in that case the properties keep their earlier values
    ''' and False is returned.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer) As Boolean
        Dim objData As dConsortiumLoanDtl
        Try
            objData = New dConsortiumLoanDtl
            rsMain = objData.GetRecord(Auto, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            Else
                message = "Record Not Found"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves rsMain through the data layer, then reloads the properties from Rows(0), so values
    ''' the save leaves in that row, such as Auto, reach the caller. Returns the data layer's
    ''' result; failures throw wrapped in LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim isSuccess As Boolean
        Dim lrow As DataRow
        message = ""
        Dim objData As dConsortiumLoanDtl
        Try
            objData = New dConsortiumLoanDtl
            ' A new DataTable has no columns or rows, so in update mode rsMain must already
            ' hold the row to save, as loaded by GetRecord.
            If rsMain Is Nothing Then rsMain = New DataTable
            ' In insert mode rsMain becomes the table GetRecord returns for key 0, and a
            ' blank row is appended. FillRs fills Rows(0), which is that new row only when the
            ' fetched table was empty.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                lrow = rsMain.NewRow
                rsMain.Rows.Add(lrow)
            End If
            FillRs()
            ' FillProperties runs on the next line whatever this returns. A save that returns
            ' False without throwing still reloads the properties from the row FillRs just wrote.
            isSuccess = objData.InsertUpdateRecord(rsMain)
            FillProperties()
            objData = Nothing
            Return isSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the account number to the data class and returns its table as is, without touching
    ''' rsMain or the properties.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double) As DataTable
        Dim objData As New dConsortiumLoanDtl
        Try
            Return objData.GetList(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
