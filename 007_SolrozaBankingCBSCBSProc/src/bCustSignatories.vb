' Keeps one signatory record (branch, customer number, name, designation, limit, dates, status) in
' properties and moves it to and from row 0 of a DataTable from dCustSignatories. GetRecord loads
' the table and copies row 0 into the properties. InsertUpdateRecord copies the properties back,
' saves the table, then reloads the properties from row 0. rsMain and the dr field are shared by
' these methods, and FillProperties and FillRs each reset dr to row 0 first. The remaining public
' methods pass their arguments to the data layer and rethrow failures through LANVOVEXError.
Imports System
Imports System.Linq
Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic

Partial Public Class bCustSignatories
    Inherits BusinessCommon
    Private Const gModuleName As String = "bCustSignatories"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarCustNo As Double
    Private mvarName As String
    Private mvarDesignation As String
    Private mvarLimit As Decimal
    Private mvarDepositNumber As Int16
    ''' <summary>
    ''' Held as Object so it can carry DBNull, because FillProperties copies both date columns
    ''' without mapping null to a value.
    ''' </summary>
    Private mvarExpiryDate As Object
    Private mvarStatus As Int16
    Private mvarEffectiveDate As Object

    Private rsMain As DataTable
    ''' <summary>
    ''' Row being read or written, set to row 0 at the start of FillProperties and FillRs.
    ''' </summary>
    Private dr As DataRow

    Public Property AutoID() As Int32
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal value As Int32)
            mvarAuto = value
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

    Public Property CustNo() As Double
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Double)
            mvarCustNo = Value
        End Set
    End Property

    Public Property DepositNumber() As Int16
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Int16)
            mvarDepositNumber = Value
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

    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)
            mvarDesignation = Value
        End Set
    End Property

    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value
        End Set
    End Property

    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps DBNull to 0 or an empty string for every field except the two dates. rsMain needs at
    ''' least one row, or Rows(0) throws and the error is rethrown under the name FillProperties.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            Me.AutoID = VB.IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            Me.BranchCode = VB.IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Me.CustNo = VB.IIf(IsDBNull(dr("CustNo")), 0, dr("CustNo"))
            Me.DepositNumber = VB.IIf(IsDBNull(dr("depositnumber")), 0, dr("depositnumber"))
            Me.Name = VB.IIf(IsDBNull(dr("Name")), "", dr("Name"))
            Me.Designation = VB.IIf(IsDBNull(dr("Designation")), "", dr("Designation"))
            Me.Limit = VB.IIf(IsDBNull(dr("Limit")), 0, dr("Limit"))
            ' Copied raw, so a null date reaches the caller as DBNull.Value rather than a default
            ' date.
            Me.EffectiveDate = dr("EffectiveDate")
            Me.ExpiryDate = dr("ExpiryDate")
            Me.Status = VB.IIf(IsDBNull(dr("Status")), 0, dr("Status"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Auto is never written. BranchCode, CustNo and Limit become DBNull at 0, but depositnumber
    ''' and Status are stored as they are, so a Status of 0 is saved as 0, not null.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = VB.IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
            dr("CustNo") = VB.IIf(Me.CustNo = 0, DBNull.Value, Me.CustNo)
            dr("depositnumber") = (Me.DepositNumber)
            ' In VB a Nothing string compares equal to an empty string, so both an unset and an
            ' empty Name are stored as DBNull.
            dr("Name") = VB.IIf(Me.Name = "", DBNull.Value, Me.Name)
            dr("Designation") = VB.IIf(Me.Designation = "", DBNull.Value, Me.Designation)
            dr("Limit") = VB.IIf(Me.Limit = 0, DBNull.Value, Me.Limit)
            dr("EffectiveDate") = Me.FormatDateForDB(Me.EffectiveDate)
            dr("ExpiryDate") = Me.FormatDateForDB(Me.ExpiryDate)
            dr("Status") = Me.Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only if a row is found. Otherwise the result stays False and the properties are
    ''' left unchanged, though rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, ByVal CustNo As Integer) As Boolean
        Try
            rsMain = (New dCustSignatories).GetRecord(pBranchCode, RecordNumber, CustNo, Nothing)
            If Not (rsMain.Rows.Count = 0) Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the whole rsMain table and returns the data layer's result. Afterwards FillProperties
    ''' rereads row 0, so the properties match that row after the save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim pRetVal As Boolean
            Dim ObjCustSignatories As New dCustSignatories

            ' For an insert, or when nothing is loaded yet, the table is fetched again with the
            ' current BranchCode and zero record and customer numbers.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Me.GetRecord(Me.mvarBranchCode, 0, 0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            Call FillRs()
            pRetVal = ObjCustSignatories.InsertUpdateRecord(rsMain)
            Call FillProperties()
            ObjCustSignatories = Nothing
            If pRetVal = True Then
            End If
            InsertUpdateRecord = pRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' SerialNumber is optional and ByRef: when omitted or Nothing it becomes 0, and that 0 is
    ''' written back to the caller's variable. CShort then converts it, so "3" becomes 3, while a
    ''' value above 32767 overflows and is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal CustNumber As Double, Optional ByRef SerialNumber As Object = Nothing) As DataTable
        Try
            If IsNothing(SerialNumber) Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If
            GetList = (New dCustSignatories).GetList(CustNumber, CShort(SerialNumber))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Handles SerialNumber the same way as GetList before asking the data layer to remove contents
    ''' for the customer number.
    ''' </summary>
    Public Function RemoveContents(ByVal CustNumber As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        Dim ObjtCustSignatories As dCustSignatories
        Try
            If IsNothing(SerialNumber) Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If
            ObjtCustSignatories = New dCustSignatories
            RemoveContents = ObjtCustSignatories.RemoveContents(CustNumber, CShort(SerialNumber))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        Finally
            ObjtCustSignatories = Nothing
        End Try
    End Function

    ''' <summary>
    ''' From here on each method creates a dCustSignatories and returns its result unchanged.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal CustNo As Integer) As Boolean
        Try
            DeleteRecord = (New dCustSignatories).DeleteRecord(pBranchCode, CustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function AuthorisedRecord(ByVal CustNo As Integer) As Boolean
        Try
            AuthorisedRecord = (New dCustSignatories).AuthorisedRecord(CustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthorisedRecord", gModuleName)
        End Try
    End Function

    Public Function RejectRecord(ByVal CustNo As Integer) As Boolean
        Try
            RejectRecord = (New dCustSignatories).RejectRecord(CustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function

    Public Function CheckRemaingAuth(ByVal CustNo As Integer) As Boolean
        Try
            CheckRemaingAuth = (New dCustSignatories).CheckRemaingAuth(CustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function

    Public Function GetCustoemrTypeFromAcNo(ByVal AcNo As Long) As Integer
        Try
            GetCustoemrTypeFromAcNo = (New dCustSignatories).GetCustoemrTypeFromAcNo(AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function

    Public Function GetCustoemrSignatoriesFromAcNo(ByVal AcNo As Long) As DataTable
        Try
            GetCustoemrSignatoriesFromAcNo = (New dCustSignatories).GetCustoemrSignatoriesFromAcNo(AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function
End Class
