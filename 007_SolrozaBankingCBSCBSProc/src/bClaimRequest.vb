' Holds one claim request as a set of property fields and moves them to and from the first row of
' the DataTable rsMain, which a dClaimRequest data object fills and saves. GetRecord and
' GetRecordbyDailyAuto load rsMain and copy its first row into the fields through FillProperties.
' InsertUpdateRecord goes the other way: FillRs writes the fields into the row, and the table is
' handed back to the data layer. An update therefore needs a successful load first, while an
' insert fetches its own table. The loading, saving and listing methods rethrow any failure
' wrapped by basGen.LANVOVEXError with g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSConstants

Public Class bClaimRequest
    Inherits BusinessCommon

    '*************************************************************************************
    'Name       :   bClaimRequest.cls
    'Purpose    :   This file contains the business logic for the Claim Awards
    'Date       :   12/10/2012
    'Changes    :

    'Modification History---------------------------

    '******************************************************************************

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bClaimRequest"

    '******************************************************************************

    '''Public properties of the Class
    Private mvarAuto As Long
    Private mvarPolicyNumber As Long
    Private mvarClaimNumber As Long
    ''' <summary>
    ''' ClaimDate is held as Object so it can carry DBNull.Value as well as a date, which
    ''' FillProperties stores when the column is null.
    ''' </summary>
    Private mvarClaimDate As Object
    Private mvarAmount As Decimal
    Private mvarClaimantName As String
    ''' <summary>
    ''' The account number is held as a Double, and FillRs writes it to the row as a Double.
    ''' </summary>
    Private mvarDebitAccountNo As Double
    ''' <summary>
    ''' Reached through a Double property, so any value assigned is narrowed to Byte; anything
    ''' outside 0 to 255 raises an overflow on assignment.
    ''' </summary>
    Private mvarModeofPayment As Byte
    Private mvarIsProcess As Byte
    ''' <summary>
    ''' ProcessDate is held as Object for the same DBNull reason as ClaimDate.
    ''' </summary>
    Private mvarProcessDate As Object
    Private mvarStatus As Byte
    Private mvarDailyAuto As Long
    Private mvarBranchCode As Long
    Private mvarRemarks As String
    Private mvarInsuranceType As Byte

    ''' <summary>
    ''' State shared by all the record methods: the Get methods replace it, FillProperties reads
    ''' Rows(0) and FillRs writes Rows(0), so it must hold at least one row before either runs. It
    ''' starts as an empty table, not Nothing.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' The row InsertUpdateRecord picks: a newly appended row on insert, otherwise row 0. FillRs
    ''' writes Rows(0), not dr.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    '''  Public properties of the Class.
    ''' </summary>
    ''' <value>Account Autoinc</value>
    ''' <returns>A Number</returns>
    ''' <remarks></remarks>
    Public Property auto() As Long
        Get
            auto = mvarAuto
        End Get
        Set(ByVal value As Long)
            mvarAuto = value
        End Set
    End Property

    Public Property InsuranceType() As Byte
        Get
            Return mvarInsuranceType
        End Get
        Set(ByVal value As Byte)
            mvarInsuranceType = value
        End Set
    End Property


    Public Property ClaimNumber() As Long
        Get
            ClaimNumber = mvarClaimNumber
        End Get
        Set(ByVal Value As Long)
            mvarClaimNumber = Value
        End Set
    End Property

    Public Property PolicyNumber() As Long
        Get
            PolicyNumber = mvarPolicyNumber
        End Get
        Set(ByVal Value As Long)
            mvarPolicyNumber = Value
        End Set
    End Property

    Public Property ClaimDate() As Object
        Get
            ClaimDate = mvarClaimDate
        End Get
        Set(ByVal Value As Object)
            mvarClaimDate = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property ClaimantName() As String
        Get
            ClaimantName = mvarClaimantName
        End Get
        Set(ByVal Value As String)
            mvarClaimantName = Value
        End Set
    End Property

    Public Property DebitAccountNo() As Double
        Get
            DebitAccountNo = mvarDebitAccountNo
        End Get
        Set(ByVal Value As Double)
            mvarDebitAccountNo = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter widens the stored Byte and the setter narrows the Double back, so a value like
    ''' 2.6 is stored as 3.
    ''' </summary>
    Public Property ModeofPayment() As Double
        Get
            ModeofPayment = mvarModeofPayment
        End Get
        Set(ByVal Value As Double)
            mvarModeofPayment = Value
        End Set
    End Property

    Public Property IsProcess() As Byte
        Get
            IsProcess = mvarIsProcess
        End Get
        Set(ByVal Value As Byte)
            mvarIsProcess = Value
        End Set
    End Property

    Public Property ProcessDate() As Object
        Get
            ProcessDate = mvarProcessDate
        End Get
        Set(ByVal Value As Object)
            mvarProcessDate = Value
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

    Public Property DailyAuto() As Long
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Long)
            mvarDailyAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Long
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Long)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the values to the public properties of the object from the record set.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillProperties()
        'To force the values to be stored in the object variables.
        Dim r As DataTable
        Dim sFnName As String = "FillProperties"

        Try

            r = rsMain
            ' Each null column maps to 0, "" or DBNull.Value, and the chosen Object is converted
            ' implicitly to the property's type. An empty table makes Rows(0) throw, and that
            ' error comes back wrapped.
            auto = IIf(IsDBNull(r.Rows(0)("Auto")), 0, r.Rows(0)("Auto"))
            PolicyNumber = IIf(IsDBNull(r.Rows(0)("PolicyNumber")), 0, r.Rows(0)("PolicyNumber"))
            ClaimNumber = IIf(IsDBNull(r.Rows(0)("ClaimNumber")), 0, r.Rows(0)("ClaimNumber"))
            ClaimDate = IIf(IsDBNull(r.Rows(0)("ClaimDate")), DBNull.Value, r.Rows(0)("ClaimDate"))
            Amount = IIf(IsDBNull(r.Rows(0)("Amount")), 0, r.Rows(0)("Amount"))
            ClaimantName = IIf(IsDBNull(r.Rows(0)("ClaimantName")), "", r.Rows(0)("ClaimantName"))
            DebitAccountNo = IIf(IsDBNull(r.Rows(0)("DebitAccountNo")), 0, r.Rows(0)("DebitAccountNo"))
            ModeofPayment = IIf(IsDBNull(r.Rows(0)("ModeofPayment")), 0, r.Rows(0)("ModeofPayment"))
            IsProcess = IIf(IsDBNull(r.Rows(0)("IsProcess")), 0, r.Rows(0)("IsProcess"))
            ProcessDate = IIf(IsDBNull(r.Rows(0)("ProcessDate")), DBNull.Value, r.Rows(0)("ProcessDate"))
            Status = IIf(IsDBNull(r.Rows(0)("Status")), 0, r.Rows(0)("Status"))
            DailyAuto = IIf(IsDBNull(r.Rows(0)("DailyAuto")), 0, r.Rows(0)("DailyAuto"))
            BranchCode = IIf(IsDBNull(r.Rows(0)("BranchCode")), 0, r.Rows(0)("BranchCode"))
            Remarks = IIf(IsDBNull(r.Rows(0)("Remarks")), "", r.Rows(0)("Remarks"))
            InsuranceType = IIf(IsDBNull(r.Rows(0)("InsuranceType")), 0, r.Rows(0)("InsuranceType"))


            ' Clears only the local alias; rsMain keeps the table for a later FillRs.
            r = Nothing
            Exit Sub
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' A Private subroutine which maps the objects property value with the corresponding field
    ''' value in the table by making use of the DataTable.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillRs()
        Dim r As DataTable
        Dim sFnName As String = "FillRs"

        Try
            r = rsMain
            ' Auto is not written here, so the row keeps whatever Auto value it already held.
            r.Rows(0)("ClaimNumber") = ClaimNumber
            r.Rows(0)("PolicyNumber") = PolicyNumber
            ' Both date columns go through FormatDateForDB, while the other columns take the
            ' property values as they are.
            r.Rows(0)("ClaimDate") = FormatDateForDB(ClaimDate)
            r.Rows(0)("Amount") = Amount
            r.Rows(0)("ClaimantName") = ClaimantName
            r.Rows(0)("DebitAccountNo") = DebitAccountNo
            r.Rows(0)("ModeofPayment") = ModeofPayment
            r.Rows(0)("IsProcess") = IsProcess
            r.Rows(0)("ProcessDate") = FormatDateForDB(ProcessDate)
            r.Rows(0)("Status") = Status
            r.Rows(0)("DailyAuto") = DailyAuto
            r.Rows(0)("BranchCode") = BranchCode
            r.Rows(0)("Remarks") = Remarks
            r.Rows(0)("InsuranceType") = InsuranceType

            r = Nothing
            Exit Sub
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Gets the corresponding record from the table based on the primary keys.
    ''' </summary>
    ''' <returns>The resultset is returned</returns>
    ''' <remarks></remarks>
    Public Function GetRecord(ByVal lngPolicyNumber As Long, ByVal dtClaimDate As DateTime, ByVal lngClaimNumber As Long, Optional ByVal lngAuto As Long = 0, Optional ByRef sQuery As Object = Nothing) As Boolean
        ' Returns True only when the data layer finds rows, then fills the properties. With no
        ' match, rsMain is replaced by the empty result, the properties keep their old values and
        ' the function returns its default False. sQuery is passed by reference straight to the
        ' data layer.
        Dim objData As New dClaimRequest
        Try
            objData = New dClaimRequest
            rsMain = objData.GetRecord(lngPolicyNumber, dtClaimDate, lngClaimNumber, lngAuto, sQuery)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetRecord but finds the record by daily auto number, transaction date and branch.
    ''' Its errors are labelled "GetRecord".
    ''' </summary>
    Public Function GetRecordbyDailyAuto(ByVal lngDailyAuto As Long, ByVal dtTrndate As DateTime, ByVal intBranchcode As Integer) As Boolean

        Dim objData As New dClaimRequest
        Try
            objData = New dClaimRequest
            rsMain = objData.GetRecordbyDailyAuto(lngDailyAuto, dtTrndate, intBranchcode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates a record in the table
    ''' </summary>
    ''' <returns>Boolean status for the processing</returns>
    ''' <remarks></remarks>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New dClaimRequest
        Dim blnStatus As Boolean
        Dim sFnName As String = "InsertUpdateRecord"

        Try
            objData = New dClaimRequest()

            ' On insert, or when no table is held, a table shaped for this record is fetched with
            ' zero policy, claim and auto keys and the current ClaimDate. A DBNull ClaimDate
            ' cannot convert to DateTime and throws. If that lookup finds any row, GetRecord runs
            ' FillProperties and overwrites this object's values before FillRs copies them back.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, ClaimDate, 0, 0, Nothing)
            End If

            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                ' Update mode relies on the row left by an earlier Get call. On the initial empty
                ' table Rows(0) throws.
                dr = rsMain.Rows(0)
            End If

            ' Copies the current property values into Rows(0) just before the table is passed to
            ' the data layer.
            FillRs()

            ' Returns the data layer's status; failures from any step come back wrapped by
            ' LANVOVEXError.
            blnStatus = objData.InsertUpdateRecord(rsMain)

            objData = Nothing

            Return blnStatus
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Passes the date straight to the data layer and returns its table unchanged, without touching
    ''' rsMain or the properties.
    ''' </summary>
    Public Function getListOfClaimPayorderIssue(ByVal dtRecDate As DateTime) As DataTable
        Dim objData As New dClaimRequest
        Try
            objData = New dClaimRequest
            getListOfClaimPayorderIssue = objData.getListOfClaimPayorderIssue(dtRecDate)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getListOfClaimPayorderIssue", g_modName)
        End Try
    End Function

End Class
