' Holds the key record of one locker for a party, keyed by branch and locker type, and moves it
' between a data-layer table and typed properties. GetRecord asks CBSData.dLockerKey for matching
' rows, keeps the table in rsMain and copies its first row into the properties. InsertUpdateRecord
' writes the properties back into that table with FillRs and passes it to the data layer. GetList
' returns the data layer's table for a branch and locker type without touching rsMain or the
' properties. Every public method wraps failures with LANVOVEXError and rethrows them.
Imports Solroza.Banking.CBS
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Public Class bLockerKey
    Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerKey"
    ''' <summary>
    ''' Stored as a Short in mvarStatus; by declaration order, eFree is 0, eGivenToParty is 1 and
    ''' eDisContinued is 2.
    ''' </summary>
    Public Enum eLockerKeyStatus
        eFree
        eGivenToParty
        eDisContinued
    End Enum
    ' Local copies for properties
    Private mvarBranchCode As Integer
    Private mvarPartyKey As Integer
    Private mvarBankKey As Integer
    Private mvarDescription As String
    Private mvarLockerType As String
    Private mvarLockerNumber As Integer
    Private mvarLockerAccount As Double
    Private mvarLockerDate As Object
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarAutoNo As Integer

    ''' <summary>
    ''' Table from the last GetRecord, shared by FillProperties, FillRs and InsertUpdateRecord; it
    ''' is Nothing until the first fetch.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property PartyKey() As Integer
        Get
            PartyKey = mvarPartyKey
        End Get
        Set(ByVal Value As Integer)
            mvarPartyKey = Value
        End Set
    End Property
    Public Property BankKey() As Integer
        Get
            BankKey = mvarBankKey
        End Get
        Set(ByVal Value As Integer)
            mvarBankKey = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property LockerType() As String
        Get
            LockerType = mvarLockerType
        End Get
        Set(ByVal Value As String)
            mvarLockerType = Value
        End Set
    End Property
    Public Property LockerNumber() As Integer
        Get
            LockerNumber = mvarLockerNumber
        End Get
        Set(ByVal Value As Integer)
            mvarLockerNumber = Value
        End Set
    End Property
    Public Property LockerAccount() As Double
        Get
            LockerAccount = mvarLockerAccount
        End Get
        Set(ByVal Value As Double)
            mvarLockerAccount = Value
        End Set
    End Property
    Public Property LockerDate() As Object
        Get
            LockerDate = mvarLockerDate
        End Get
        Set(ByVal Value As Object)
            mvarLockerDate = Value
        End Set
    End Property
    ''' <summary>
    ''' The enum is converted to and from the Short field, so a stored Status outside 0 to 2 still
    ''' reads back, as an unnamed enum value.
    ''' </summary>
    Public Property Status() As eLockerKeyStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As eLockerKeyStatus)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to the Operator column in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning nulls into 0 or an empty string, while
    ''' LockerDate keeps DBNull.Value. Auto is copied without a null check and FillRs never writes
    ''' it back, so AutoNo only reflects what the database supplied.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            PartyKey = IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey"))
            BankKey = IIf(IsDBNull(rsMain.Rows(0).Item("BankKey")), 0, rsMain.Rows(0).Item("BankKey"))
            Description = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description"))
            LockerType = IIf(IsDBNull(rsMain.Rows(0).Item("LockerType")), "", rsMain.Rows(0).Item("LockerType"))
            LockerNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LockerNumber")), 0, rsMain.Rows(0).Item("LockerNumber"))
            LockerAccount = IIf(IsDBNull(rsMain.Rows(0).Item("LockerAccount")), 0, rsMain.Rows(0).Item("LockerAccount"))
            LockerDate = IIf(IsDBNull(rsMain.Rows(0).Item("LockerDate")), System.DBNull.Value, rsMain.Rows(0).Item("LockerDate"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            AutoNo = rsMain.Rows(0).Item("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, storing zeros and empty strings as nulls. Status
    ''' and Authorised are written as they are, so eFree and an Authorised of 0 are kept as 0 rather
    ''' than null.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("PartyKey") = IIf(PartyKey = 0, DBNull.Value, PartyKey)
            dr("BankKey") = IIf(BankKey = 0, DBNull.Value, BankKey)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)
            dr("LockerType") = IIf(LockerType = "", DBNull.Value, LockerType)
            dr("LockerNumber") = IIf(LockerNumber = 0, DBNull.Value, LockerNumber)
            dr("LockerAccount") = IIf(LockerAccount = 0, DBNull.Value, LockerAccount)
            ' Only a value that IsDate accepts is stored. DBNull.Value, as left by FillProperties,
            ' and a date never set both become null.
            dr("LockerDate") = IIf(IsDate(LockerDate), LockerDate, DBNull.Value)
            dr("Status") = Status
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one row matches, because the Integer row count converts to True
    ''' when it is nonzero; otherwise the function's default False is returned. The fetched table
    ''' replaces rsMain even when it is empty.
    ''' </summary>
    Public Function GetRecord(ByRef pBranchCode As Integer, ByRef pPartyKey As Integer, ByVal pLockerType As String) As Boolean
        Dim db As CBSData.dLockerKey = Nothing
        Try
            db = New CBSData.dLockerKey
            rsMain = db.GetRecord(pBranchCode, pPartyKey, pLockerType)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's result without reloading the properties, and leaves UpdateMode as
    ''' it was given.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        'INSERT/UPDATE MODE TO BE USED FOR WRITING RECORDS TO DATABASE

        Dim db As CBSData.dLockerKey = Nothing
        Try
            db = New CBSData.dLockerKey
            'INSERT MODE
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0, "")
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' In Update mode the table from the last GetRecord is reused, so a GetRecord that
            ' found a row on this instance must come first. With an empty table, Rows(0) fails and
            ' the error is wrapped.
            FillRs()
            InsertUpdateRecord = db.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does not read or change rsMain or the properties, so it can be called between GetRecord and
    ''' InsertUpdateRecord without affecting the save.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Integer, ByVal pLockerType As String) As DataTable
        Dim db As CBSData.dLockerKey = Nothing
        Try
            db = New CBSData.dLockerKey
            Return db.GetList(pBranchCode, pLockerType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            db = Nothing
        End Try
    End Function
End Class
