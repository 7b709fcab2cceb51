' Loads one scheme row from CBSData.dMFScheme into the properties, and writes the properties back
' to it. GetRecord puts the returned table in rsMain, copies row 0 into the properties through
' FillProperties, then fills AcName. InsertUpdateRecord makes sure rsMain has a row, copies the
' properties into row 0 through FillRs, and saves the table. rsMain and dr are shared across these
' calls, so the fill methods depend on a table already being loaded. Option Strict Off lets the
' Object results of IIf be assigned to the typed properties.
Option Strict Off
Option Explicit On

Public Class bMFScheme
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMFScheme"


    Private mvarCode As Integer 'local copy

    Private mvarDescriptioin As String 'local copy

    Private mvarShortName As String 'local copy

    Private mvarAcno As Double 'local copy

    Private mvarMinPrinAmt As Decimal 'local copy

    Private mvarMaxPrinAmt As Decimal 'local copy

    Private mvarPrinInMultiple As Decimal 'local copy

    Private mvarFaceValue As Decimal 'local copy

    Private mvarsubtype As Decimal 'local copy

    ''' <summary>
    ''' Typed as Object so it can hold either a database date or the #12:00:00 AM# default that
    ''' FillProperties and FillRs use in place of null.
    ''' </summary>
    Private mvarStartDate As Object 'local copy

    Private mvarExpiryDate As Object 'local copy

    Private mvarUserId As Integer 'local copy

    Private mvarStatus As Short 'local copy

    Private mvarAuthorised As Short 'local copy

    ''' <summary>
    ''' Has no setter; only FillOtherProperties sets it, from the account number.
    ''' </summary>
    Private mvarAcName As String

    Private mvarCurrentValue As Decimal

    Public ReadOnly Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property


    Public Property Descriptioin() As String
        Get
            Descriptioin = mvarDescriptioin
        End Get
        Set(ByVal Value As String)
            mvarDescriptioin = Value
        End Set
    End Property


    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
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


    Public Property MinPrinAmt() As Decimal
        Get
            MinPrinAmt = mvarMinPrinAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinPrinAmt = Value
        End Set
    End Property


    Public Property MaxPrinAmt() As Decimal
        Get
            MaxPrinAmt = mvarMaxPrinAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxPrinAmt = Value
        End Set
    End Property


    Public Property PrinInMultiple() As Decimal
        Get
            PrinInMultiple = mvarPrinInMultiple
        End Get
        Set(ByVal Value As Decimal)
            mvarPrinInMultiple = Value
        End Set
    End Property


    Public Property FaceValue() As Decimal
        Get
            FaceValue = mvarFaceValue
        End Get
        Set(ByVal Value As Decimal)
            mvarFaceValue = Value
        End Set
    End Property

    Public Property CurrentValue() As Decimal
        Get
            Return mvarCurrentValue
        End Get
        Set(ByVal value As Decimal)
            mvarCurrentValue = value
        End Set
    End Property

    Public Property subtype() As Decimal
        Get
            subtype = mvarsubtype
        End Get
        Set(ByVal Value As Decimal)
            mvarsubtype = Value
        End Set
    End Property


    Public Property StartDate() As Object
        Get
            StartDate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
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


    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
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


    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Table from the most recent GetRecord call; every fill method works only on Rows(0).
    ''' </summary>
    Dim rsMain As DataTable

    Dim dr As DataRow

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0, "" or #12:00:00 AM#. It needs
    ''' rsMain to have at least one row; otherwise the index error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Code = IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code"))
            Descriptioin = IIf(IsDBNull(rsMain.Rows(0)("Descriptioin")), "", rsMain.Rows(0)("Descriptioin"))
            ShortName = IIf(IsDBNull(rsMain.Rows(0)("ShortName")), "", rsMain.Rows(0)("ShortName"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            MinPrinAmt = IIf(IsDBNull(rsMain.Rows(0)("MinPrinAmt")), 0, rsMain.Rows(0)("MinPrinAmt"))
            MaxPrinAmt = IIf(IsDBNull(rsMain.Rows(0)("MaxPrinAmt")), 0, rsMain.Rows(0)("MaxPrinAmt"))
            PrinInMultiple = IIf(IsDBNull(rsMain.Rows(0)("PrinInMultiple")), 0, rsMain.Rows(0)("PrinInMultiple"))
            FaceValue = IIf(IsDBNull(rsMain.Rows(0)("FaceValue")), 0, rsMain.Rows(0)("FaceValue"))
            subtype = IIf(IsDBNull(rsMain.Rows(0)("subtype")), 0, rsMain.Rows(0)("subtype"))
            StartDate = IIf(IsDBNull(rsMain.Rows(0)("StartDate")), #12:00:00 AM#, rsMain.Rows(0)("StartDate"))
            ExpiryDate = IIf(IsDBNull(rsMain.Rows(0)("ExpiryDate")), #12:00:00 AM#, rsMain.Rows(0)("ExpiryDate"))
            UserId = IIf(IsDBNull(rsMain.Rows(0)("UserId")), 0, rsMain.Rows(0)("UserId"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
            CurrentValue = IIf(IsDBNull(rsMain.Rows(0)("CurrentValue")), 0, rsMain.Rows(0)("CurrentValue"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties for row 0. Zero, "" and the default date become DBNull, so a column
    ''' read as null round-trips as null. A real value of 0 is also written as null: for example,
    ''' MinPrinAmt 0 is stored as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Code is never written here, so the key column of the row is left as it is.
            dr = rsMain.Rows(0)
            dr.Item("Descriptioin") = IIf(Descriptioin = "", DBNull.Value, Descriptioin)
            dr.Item("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("MinPrinAmt") = IIf(MinPrinAmt = 0, DBNull.Value, MinPrinAmt)
            dr.Item("MaxPrinAmt") = IIf(MaxPrinAmt = 0, DBNull.Value, MaxPrinAmt)
            dr.Item("PrinInMultiple") = IIf(PrinInMultiple = 0, DBNull.Value, PrinInMultiple)
            dr.Item("FaceValue") = IIf(FaceValue = 0, DBNull.Value, FaceValue)
            dr.Item("subtype") = IIf(subtype = 0, DBNull.Value, subtype)
            dr.Item("StartDate") = IIf(StartDate = #12:00:00 AM#, DBNull.Value, StartDate)
            dr.Item("ExpiryDate") = IIf(ExpiryDate = #12:00:00 AM#, DBNull.Value, ExpiryDate)
            dr.Item("UserId") = IIf(UserId = 0, DBNull.Value, UserId)
            ' These three columns are written as they stand, so a 0 is stored as 0 rather than as
            ' null.
            dr.Item("Status") = Status
            dr.Item("Authorised") = Authorised
            dr.Item("CurrentValue") = CurrentValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. On an empty result rsMain is
    ''' still replaced, but the properties keep their earlier values and the function returns False.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim dMFScheme As CBSData.dMFScheme
        Try
            dMFScheme = New CBSData.dMFScheme
            rsMain = dMFScheme.GetRecord(pCode, "")
            ' With Option Strict Off, a non-zero row count is taken as True.
            If rsMain.Rows.Count Then
                FillProperties()
                ' Must run after FillProperties because it reads mvarAcno, which FillProperties
                ' has just set.
                FillOtherProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dMFScheme = Nothing
        End Try
    End Function
    Private Sub FillOtherProperties()
        Try
            ' When Acno is 0 the lookup is skipped and the name is empty.
            mvarAcName = IIf(mvarAcno = 0, "", GetAcNameForAcNo(mvarAcno))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' UpdateMode is only read here, even though it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dMFScheme As CBSData.dMFScheme
        Try
            dMFScheme = New CBSData.dMFScheme
            ' A new row is needed when nothing is loaded, when the loaded table is empty, or in
            ' duplicate mode, so the save does not overwrite the loaded row in place.
            If (rsMain Is Nothing) OrElse (rsMain.Rows.Count = 0) OrElse (UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.enuDuplicateData) Then

                ' Reloads rsMain through GetRecord(0) so a table with the data layer's columns
                ' exists before a blank row is added. FillRs then writes to Rows(0), which is the
                ' added row when GetRecord(0) returned no rows.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The result of the save comes straight from the data layer.
            InsertUpdateRecord = dMFScheme.InsertUpdateRecord(rsMain)
            dMFScheme = Nothing
            If InsertUpdateRecord Then
                ' After a successful save the properties are read back from row 0, with nulls
                ' turned into defaults again. FillOtherProperties is not called, so AcName is not
                ' refreshed here.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dMFScheme = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list unchanged; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dMFScheme As CBSData.dMFScheme
        Try
            dMFScheme = New CBSData.dMFScheme
            GetList = dMFScheme.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dMFScheme = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The same as GetList, but the subtype filter is passed to the data layer as an Integer, while
    ''' the subtype property is a Decimal.
    ''' </summary>
    Public Function GetList(ByVal pSubtype As Integer) As DataTable
        Dim dMFScheme As CBSData.dMFScheme
        Try
            dMFScheme = New CBSData.dMFScheme
            GetList = dMFScheme.GetList(pSubtype)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dMFScheme = Nothing
        End Try
    End Function
End Class
