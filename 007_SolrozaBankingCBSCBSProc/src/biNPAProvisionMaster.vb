' Maps one row of a provision table to typed properties and back, using the data class
' diNPAProvisionMaster for reading and writing. GetRecord loads the row into rsMain and copies it
' into the properties through FillProperties. InsertUpdateRecord copies the properties back into
' rsMain through FillRs and passes the table to the data class. When that save succeeds, it
' re-reads the row into the properties. All of these methods share rsMain, and they only ever
' touch its first row.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSTypes
Imports Solroza.Banking.CBS.Enums


''' This Class Is Used To Code The Business LogicRelated To iNPAProvisionMaster
''' Tabels .The class inherits from the class BusinessCommon
Public Class biNPAProvisionMaster
    Inherits BusinessCommon


    ''' <summary>
    ''' Holds one provision row of a non-performing loan account. GetRecord loads it by its Auto
    ''' number and InsertUpdateRecord saves it through diNPAProvisionMaster. Errors from both are
    ''' wrapped by LANVOVEXError with the method and module name.
    ''' </summary>
    Private Const gModuleName As String = "biNPAProvisionMaster"
    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarDateofCalculation As Date 'local copy
    Private mvarNPACode As Short 'local copy
    Private mvarNpaNature As Short 'local copy
    Private mvarBaseAmount As Decimal 'local copy
    Private mvarProvisionRate As Decimal 'local copy
    Private mvarProvision As Decimal 'local copy
    Private mvarGlPlAcRef As Double 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarReversAmount As Decimal 'local copy
    Private mvarLastDateofRevers As Date 'local copy
    Private mvarNetAmount As Decimal 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarIsReversed As Short 'local copy
    Private mvarToGenerateVoucher As Short 'local copy
    Private mvarNPASubCode As Short 'local copy
    ''' <summary>
    ''' This table is shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs, and
    ''' Rows(0) is the record they work on. It stays Nothing until GetRecord or InsertUpdateRecord
    ''' assigns it, and a Modify save depends on it having been filled by an earlier GetRecord.
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoNumber() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property DateofCalculation() As Date
        Get
            Return mvarDateofCalculation
        End Get
        Set(ByVal value As Date)
            mvarDateofCalculation = value
        End Set
    End Property

    Public Property NPACode() As Short
        Get
            Return mvarNPACode
        End Get
        Set(ByVal value As Short)
            mvarNPACode = value
        End Set
    End Property

    Public Property NpaNature() As Short
        Get
            Return mvarNpaNature
        End Get
        Set(ByVal value As Short)
            mvarNpaNature = value
        End Set
    End Property

    Public Property BaseAmount() As Decimal
        Get
            Return mvarBaseAmount
        End Get
        Set(ByVal value As Decimal)
            mvarBaseAmount = value
        End Set
    End Property

    Public Property ProvisionRate() As Decimal
        Get
            Return mvarProvisionRate
        End Get
        Set(ByVal value As Decimal)
            mvarProvisionRate = value
        End Set
    End Property

    Public Property Provision() As Decimal
        Get
            Return mvarProvision
        End Get
        Set(ByVal value As Decimal)
            mvarProvision = value
        End Set
    End Property

    Public Property GlPlAcRef() As Double
        Get
            Return mvarGlPlAcRef
        End Get
        Set(ByVal value As Double)
            mvarGlPlAcRef = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property ReversAmount() As Decimal
        Get
            Return mvarReversAmount
        End Get
        Set(ByVal value As Decimal)
            mvarReversAmount = value
        End Set
    End Property

    Public Property LastDateofRevers() As Date
        Get
            Return mvarLastDateofRevers
        End Get
        Set(ByVal value As Date)
            mvarLastDateofRevers = value
        End Set
    End Property

    Public Property NetAmount() As Decimal
        Get
            Return mvarNetAmount
        End Get
        Set(ByVal value As Decimal)
            mvarNetAmount = value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property IsReversed() As Short
        Get
            Return mvarIsReversed
        End Get
        Set(ByVal value As Short)
            mvarIsReversed = value
        End Set
    End Property

    Public Property ToGenerateVoucher() As Short
        Get
            Return mvarToGenerateVoucher
        End Get
        Set(ByVal value As Short)
            mvarToGenerateVoucher = value
        End Set
    End Property

    Public Property NPASubCode() As Short
        Get
            Return mvarNPASubCode
        End Get
        Set(ByVal value As Short)
            mvarNPASubCode = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the columns of Rows(0) into the properties and turns DBNull into 0, or into #12:00:00
    ''' AM# for dates, so no property is ever left unset. The caller must make sure rsMain has at
    ''' least one row, because Rows(0) throws on an empty table.
    ''' </summary>
    Private Sub FillProperties()
        'Purpose : Fill The Property Variables From The Database Table Values

        With rsMain
            ' Auto is read here, but FillRs never writes it back, so setting AutoNumber has no
            ' effect on what gets saved.
            AutoNumber = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
            Acno = CDbl(IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno")))
            ' The date #12:00:00 AM# stands for a missing date, and FillRs treats that same value
            ' as a null, so the two methods stay consistent with each other.
            DateofCalculation = CDate(IIf(IsDBNull(.Rows(0).Item("DateofCalculation")), #12:00:00 AM#, .Rows(0).Item("DateofCalculation")))
            NPACode = CShort(IIf(IsDBNull(.Rows(0).Item("NpaCode")), 0, .Rows(0).Item("NpaCode")))
            NpaNature = CShort(IIf(IsDBNull(.Rows(0).Item("NpaNature")), 0, .Rows(0).Item("NpaNature")))
            BaseAmount = CDec(IIf(IsDBNull(.Rows(0).Item("BaseAmount")), 0, .Rows(0).Item("BaseAmount")))
            ProvisionRate = CDec(IIf(IsDBNull(.Rows(0).Item("ProvisionRate")), 0, .Rows(0).Item("ProvisionRate")))
            Provision = CDec(IIf(IsDBNull(.Rows(0).Item("Provision")), 0, .Rows(0).Item("Provision")))
            GlPlAcRef = CDbl(IIf(IsDBNull(.Rows(0).Item("GlPlAcRef")), 0, .Rows(0).Item("GlPlAcRef")))
            Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
            ReversAmount = CDec(IIf(IsDBNull(.Rows(0).Item("ReversAmount")), 0, .Rows(0).Item("ReversAmount")))
            LastDateofRevers = CDate(IIf(IsDBNull(.Rows(0).Item("LastDateofRevers")), #12:00:00 AM#, .Rows(0).Item("LastDateofRevers")))
            NetAmount = CDec(IIf(IsDBNull(.Rows(0).Item("NetAmount")), 0, .Rows(0).Item("NetAmount")))
            OperatorID = CInt(IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator")))
            Supervisor = CInt(IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor")))
            ' These three fields are set directly rather than through their properties, which
            ' behaves the same because the setters only store the value.
            mvarIsReversed = CShort(IIf(IsDBNull(.Rows(0).Item("IsReversed")), 0, .Rows(0).Item("IsReversed")))
            mvarToGenerateVoucher = CShort(IIf(IsDBNull(.Rows(0).Item("ToGenerateVoucher")), 0, .Rows(0).Item("ToGenerateVoucher")))
            mvarNPASubCode = CShort(IIf(IsDBNull(.Rows(0).Item("NPASubCode")), 0, .Rows(0).Item("NPASubCode")))

        End With
    End Sub

    ''' <summary>
    ''' This is the reverse of FillProperties and writes every column except Auto into Rows(0). Most
    ''' values that are 0 or equal to the empty date are stored as DBNull, so for example a
    ''' Provision of 0 is saved as DBNull and comes back as 0 on the next load.
    ''' </summary>
    Private Sub FillRs()
        'Purpose : Update The Database Table Values From The Property Variables

        With rsMain
            ' Because of this mapping, a real value of 0 can never be stored in these columns, and
            ' it is saved as null instead.
            .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            .Rows(0).Item("DateofCalculation") = IIf(DateofCalculation = #12:00:00 AM#, DBNull.Value, DateofCalculation)
            .Rows(0).Item("NpaCode") = IIf(NPACode = 0, DBNull.Value, NPACode)
            .Rows(0).Item("NpaNature") = IIf(NpaNature = 0, DBNull.Value, NpaNature)
            .Rows(0).Item("BaseAmount") = IIf(BaseAmount = 0, DBNull.Value, BaseAmount)
            .Rows(0).Item("ProvisionRate") = IIf(ProvisionRate = 0, DBNull.Value, ProvisionRate)
            .Rows(0).Item("Provision") = IIf(Provision = 0, DBNull.Value, Provision)
            .Rows(0).Item("GlPlAcRef") = IIf(GlPlAcRef = 0, DBNull.Value, GlPlAcRef)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("ReversAmount") = IIf(ReversAmount = 0, DBNull.Value, ReversAmount)
            .Rows(0).Item("LastDateofRevers") = IIf(LastDateofRevers = #12:00:00 AM#, DBNull.Value, LastDateofRevers)
            .Rows(0).Item("NetAmount") = IIf(NetAmount = 0, DBNull.Value, NetAmount)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' Unlike the columns above, these three values are written as they are, so a 0 here is
            ' stored as 0 and not as DBNull.
            .Rows(0).Item("IsReversed") = mvarIsReversed
            .Rows(0).Item("ToGenerateVoucher") = mvarToGenerateVoucher
            .Rows(0).Item("NPASubCode") = mvarNPASubCode
        End With

    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data class returns for pAuto. If there is at least one
    ''' row, it fills the properties from the first row and returns True; otherwise it returns False
    ''' and leaves the properties unchanged. Any exception is wrapped by LANVOVEXError.
    ''' </summary>
    Public function GetRecord( byval pAuto As Integer ) As Boolean

        '**************************************************************
        'Purpose     : Get The Record Values From The Database Table
        '**************************************************************


        Try
            Dim obj As New diNPAProvisionMaster

            ' rsMain is replaced even when the result is empty, so a later Modify save will work
            ' on this table rather than on the one loaded before.
            rsMain = obj.GetRecord(pAuto, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                obj = Nothing
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode decides between inserting a new row and saving the row already in rsMain. The
    ''' return value is whatever the data class reports, and it is True only when the save
    ''' succeeded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
    '**************************************************************
    'Purpose     : Update Record
    'Parameters  : UpdateMode - 0=Modify, 1=Insert
    '**************************************************************

        Try
    Dim obj As New diNPAProvisionMaster
    Dim ret As Boolean
            ' For an insert, or when nothing has been loaded yet, the table is rebuilt by asking
            ' the data class for the record with key 0. That call gives rsMain its columns, and
            ' the True or False result is not checked.
            If (rsMain Is Nothing) Or (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                rsMain = New DataTable
    ' If key 0 does have a row, FillProperties overwrites the caller's property values with it
    ' before FillRs runs, so any values set before this save would be lost.
    GetRecord(0)
            End If
    ' An insert appends a blank row. FillRs writes into Rows(0), so this new row is only the one
    ' written when the table returned for key 0 was empty.
    If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
        Dim dr As DataRow
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

    ' The properties are pushed into the row just before the call to the data class, so anything
    ' set after the last load is included in the save.
    FillRs()
    ret = obj.InsertUpdateRecord(rsMain)
    obj = Nothing
    ' After a successful save, the properties are refreshed from Rows(0), so they match the row
    ' exactly as the data class left it.
    If ret Then FillProperties()
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function


End Class
