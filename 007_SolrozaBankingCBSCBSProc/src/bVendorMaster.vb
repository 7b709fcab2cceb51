' Holds one vendor master record as properties and moves it between those properties and a
' DataTable that dVendorMaster supplies and saves. GetRecord asks dVendorMaster for rows by key
' and copies the first row into the properties, turning database nulls into 0 or empty strings.
' InsertUpdateRecord goes the other way. For an insert it fetches a table through GetRecord(0) and
' appends a blank row, then FillRs writes the properties into the table's last row, turning 0 and
' empty strings back into nulls, and the table is handed to dVendorMaster. The rsMain table is
' shared state, so an update needs a GetRecord call on the same instance first.
Imports System.EventArgs
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bVendorMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError, so errors raised here say which class they came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bVendorMaster"

    'Local variable(s) to hold property value(s)
    Private mvarCode As Integer 'local copy
    Private mvarSelfBankAcNo As Long 'local copy
    Private mvarOtherBankAcNo As String 'local copy
    Private mvarOtherBankAcDetail As String 'local copy
    Private mvarName As String 'local copy
    Private mvarVendorAddress1 As String 'local copy
    Private mvarVendorAddress2 As String 'local copy
    Private mvarVendorAddress3 As String 'local copy
    Private mvarVendorCity As String 'local copy
    Private mvarVendorPin As String 'local copy
    Private mvarPhone1 As String 'local copy
    Private mvarPhone2 As String 'local copy
    Private mvarContactPerson As String 'local copy
    Private mvarWithholdingChgPerc As Decimal 'local copy
    Private mvarEntyOpr As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarEntryDate As Date 'local copy
    Private mvarEntrytime As Date 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarDefaultTaxPattern As String 'local copy
    ''' <summary>
    ''' Table last returned by dVendorMaster.GetRecord. FillProperties reads its first row and
    ''' FillRs writes its last row. It stays Nothing until GetRecord runs, so FillRs fails on a
    ''' fresh instance that has not loaded a record.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into. InsertUpdateRecord sets it when it adds a new row, and FillRs
    ''' resets it to the table's last row in every case.
    ''' </summary>
    Private dr As DataRow
    'property declarations
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property SelfBankAcNo() As Long
        Get
            SelfBankAcNo = mvarSelfBankAcNo
        End Get
        Set(ByVal Value As Long)
            mvarSelfBankAcNo = Value
        End Set
    End Property
    Public Property OtherBankAcNo() As String
        Get
            OtherBankAcNo = mvarOtherBankAcNo
        End Get
        Set(ByVal Value As String)
            mvarOtherBankAcNo = Value
        End Set
    End Property
    Public Property OtherBankAcDetail() As String
        Get
            OtherBankAcDetail = mvarOtherBankAcDetail
        End Get
        Set(ByVal Value As String)
            mvarOtherBankAcDetail = Value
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
    Public Property VendorAddress1() As String
        Get
            VendorAddress1 = mvarVendorAddress1
        End Get
        Set(ByVal Value As String)
            mvarVendorAddress1 = Value
        End Set
    End Property
    Public Property VendorAddress2() As String
        Get
            VendorAddress2 = mvarVendorAddress2
        End Get
        Set(ByVal Value As String)
            mvarVendorAddress2 = Value
        End Set
    End Property
    Public Property VendorAddress3() As String
        Get
            VendorAddress3 = mvarVendorAddress3
        End Get
        Set(ByVal Value As String)
            mvarVendorAddress3 = Value
        End Set
    End Property
    Public Property VendorCity() As String
        Get
            VendorCity = mvarVendorCity
        End Get
        Set(ByVal Value As String)
            mvarVendorCity = Value
        End Set
    End Property
    Public Property VendorPin() As String
        Get
            VendorPin = mvarVendorPin
        End Get
        Set(ByVal Value As String)
            mvarVendorPin = Value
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
    Public Property ContactPerson() As String
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As String)
            mvarContactPerson = Value
        End Set
    End Property
    ''' <summary>
    ''' A value of 0 is saved as a database null by FillRs and read back as 0 by FillProperties, so
    ''' 0 and null cannot be told apart after a round trip.
    ''' </summary>
    Public Property WithholdingChgPerc() As Decimal
        Get
            WithholdingChgPerc = mvarWithholdingChgPerc
        End Get
        Set(ByVal Value As Decimal)
            mvarWithholdingChgPerc = Value
        End Set
    End Property
    Public Property EntyOpr() As Integer
        Get
            EntyOpr = mvarEntyOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntyOpr = Value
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
    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property Entrytime() As Date
        Get
            Entrytime = mvarEntrytime
        End Get
        Set(ByVal Value As Date)
            mvarEntrytime = Value
        End Set
    End Property
    ''' <summary>
    ''' As with the other numeric fields, Status 0 is written as null, so a stored status can never
    ''' be an actual 0.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property DefaultTaxPattern() As String
        Get
            DefaultTaxPattern = mvarDefaultTaxPattern
        End Get
        Set(ByVal Value As String)
            mvarDefaultTaxPattern = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. The caller must make sure the table has at least
    ''' one row, as GetRecord does, or the Rows(0) access throws and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With Me
                ' IIf evaluates both branches before choosing, and its Object result is converted
                ' to the property type on assignment. So a null Code becomes 0 and a stored 42
                ' stays 42.
                .Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
                .SelfBankAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("SelfBankAcNo")), 0, rsMain.Rows(0).Item("SelfBankAcNo"))
                .OtherBankAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("OtherBankAcNo")), "", rsMain.Rows(0).Item("OtherBankAcNo"))
                .OtherBankAcDetail = IIf(IsDBNull(rsMain.Rows(0).Item("OtherBankAcDetail")), "", rsMain.Rows(0).Item("OtherBankAcDetail"))
                .Name = IIf(IsDBNull(rsMain.Rows(0).Item("Name")), "", rsMain.Rows(0).Item("Name"))
                .VendorAddress1 = IIf(IsDBNull(rsMain.Rows(0).Item("VendorAddress1")), "", rsMain.Rows(0).Item("VendorAddress1"))
                .VendorAddress2 = IIf(IsDBNull(rsMain.Rows(0).Item("VendorAddress2")), "", rsMain.Rows(0).Item("VendorAddress2"))
                .VendorAddress3 = IIf(IsDBNull(rsMain.Rows(0).Item("VendorAddress3")), "", rsMain.Rows(0).Item("VendorAddress3"))
                .VendorCity = IIf(IsDBNull(rsMain.Rows(0).Item("VendorCity")), "", rsMain.Rows(0).Item("VendorCity"))
                .VendorPin = IIf(IsDBNull(rsMain.Rows(0).Item("VendorPin")), "", rsMain.Rows(0).Item("VendorPin"))
                .Phone1 = IIf(IsDBNull(rsMain.Rows(0).Item("Phone1")), "", rsMain.Rows(0).Item("Phone1"))
                .Phone2 = IIf(IsDBNull(rsMain.Rows(0).Item("Phone2")), "", rsMain.Rows(0).Item("Phone2"))
                .ContactPerson = IIf(IsDBNull(rsMain.Rows(0).Item("ContactPerson")), "", rsMain.Rows(0).Item("ContactPerson"))
                .WithholdingChgPerc = IIf(IsDBNull(rsMain.Rows(0).Item("WithholdingChgPerc")), 0, rsMain.Rows(0).Item("WithholdingChgPerc"))
                .EntyOpr = IIf(IsDBNull(rsMain.Rows(0).Item("EntyOpr")), 0, rsMain.Rows(0).Item("EntyOpr"))
                .EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
                ' Dates go through GetDateFromDB rather than the IsDBNull pattern, so null
                ' handling for dates is decided there and not here.
                .EntryDate = GetDateFromDB(rsMain.Rows(0).Item("EntryDate"))
                .Entrytime = GetDateFromDB(rsMain.Rows(0).Item("Entrytime"))
                .Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
                .DefaultTaxPattern = IIf(IsDBNull(rsMain.Rows(0).Item("DefaultTaxPattern")), "", rsMain.Rows(0).Item("DefaultTaxPattern"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into the last row of rsMain, mirroring FillProperties. Zero numbers
    ''' and empty strings become DBNull.Value, so an empty Name is stored as null rather than as an
    ''' empty string.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' After an insert the last row is the one just added. On an update it is the last row
            ' loaded by GetRecord, normally the only one.
            dr = rsMain.Rows(rsMain.Rows.Count - 1)
            With Me
                ' On an insert Code is normally still 0 unless the caller set it, so the key
                ' column is written as null. Any key generation is left to the data layer.
                dr("Code") = IIf(.Code = 0, System.DBNull.Value, .Code)
                dr("SelfBankAcNo") = IIf(.SelfBankAcNo = 0, System.DBNull.Value, .SelfBankAcNo)
                dr("OtherBankAcNo") = IIf(.OtherBankAcNo = "", System.DBNull.Value, .OtherBankAcNo)
                dr("OtherBankAcDetail") = IIf(.OtherBankAcDetail = "", System.DBNull.Value, .OtherBankAcDetail)
                dr("Name") = IIf(.Name = "", System.DBNull.Value, .Name)
                dr("VendorAddress1") = IIf(.VendorAddress1 = "", System.DBNull.Value, .VendorAddress1)
                dr("VendorAddress2") = IIf(.VendorAddress2 = "", System.DBNull.Value, .VendorAddress2)
                dr("VendorAddress3") = IIf(.VendorAddress3 = "", System.DBNull.Value, .VendorAddress3)
                dr("VendorCity") = IIf(.VendorCity = "", System.DBNull.Value, .VendorCity)
                dr("VendorPin") = IIf(.VendorPin = "", System.DBNull.Value, .VendorPin)
                dr("Phone1") = IIf(.Phone1 = "", System.DBNull.Value, .Phone1)
                dr("Phone2") = IIf(.Phone2 = "", System.DBNull.Value, .Phone2)
                dr("ContactPerson") = IIf(.ContactPerson = "", System.DBNull.Value, .ContactPerson)
                ' For example, a rate of 2.5 is stored as 2.5, while 0 is stored as null.
                dr("WithholdingChgPerc") = IIf(.WithholdingChgPerc = 0, System.DBNull.Value, .WithholdingChgPerc)
                dr("EntyOpr") = IIf(.EntyOpr = 0, System.DBNull.Value, .EntyOpr)
                dr("EntryNode") = IIf(.EntryNode = 0, System.DBNull.Value, .EntryNode)
                ' GetDateForDB decides how an unset Date (its default value) is stored.
                dr("EntryDate") = GetDateForDB(.EntryDate)
                dr("Entrytime") = GetDateForDB(.Entrytime)
                dr("Status") = IIf(.Status = 0, System.DBNull.Value, .Status)
                dr("DefaultTaxPattern") = IIf(.DefaultTaxPattern = "", System.DBNull.Value, .DefaultTaxPattern)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the key matched at least one row and the properties were filled. With
    ''' no rows the function exits and returns the default False, leaving the properties unchanged.
    ''' In both cases rsMain now holds the returned table.
    ''' </summary>
    Public Function GetRecord(ByVal pGLPLAcNo As Double) As Boolean
        Dim objData As dVendorMaster
        Try
            objData = New dVendorMaster

            ' The key is passed through unchanged. rsMain is replaced even when the result is
            ' empty, which InsertUpdateRecord relies on to get a table with the right columns.
            rsMain = objData.GetRecord(pGLPLAcNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                ' Leaving without assigning GetRecord yields False.
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values and returns whatever dVendorMaster.InsertUpdateRecord
    ''' returns. UpdateMode is passed ByRef but is only read. Any mode other than Insert skips the
    ''' new-row step and writes into the table already loaded by GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As dVendorMaster
        Try
            objData = New dVendorMaster
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain so the new row gets the table's column layout. The Boolean result
                ' is ignored because only the table is wanted here.
                Call GetRecord(0)
                ' NewRow takes the table's columns. The row must be added to the table before
                ' FillRs, which finds its target as the last row.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Must run after the row is in place, otherwise an insert would overwrite the last
            ' loaded row instead.
            Call FillRs()

            ' The whole table is passed, not just the row, so any other rows in rsMain go to the
            ' data layer too.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
#Region "  Repetative Code "
    ''' <summary>
    ''' Only calls the BusinessCommon constructor. rsMain stays Nothing until GetRecord runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
End Class
