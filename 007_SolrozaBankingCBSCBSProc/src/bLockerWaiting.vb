' Holds one locker waiting-list entry as a set of properties and moves it to and from a DataTable
' supplied by dLockerWaiting. GetRecord loads the table for a branch code and Auto number. When a
' row comes back, FillProperties copies its first row into the properties. InsertUpdateRecord goes
' the other way: it makes sure rsMain has a row, copies the properties back with FillRs and passes
' the whole table to dLockerWaiting to save. rsMain is the state the two calls share, so an update
' made after GetRecord writes into the row that was read.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Public Class bLockerWaiting
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError, so that wrapped exceptions name this class as their
    ''' source.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerWaiting"
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Backs Auto_Renamed, which maps to the table column named Auto; together with the branch code
    ''' it is the key that GetRecord looks up.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarEnterDate As Date
    ''' <summary>
    ''' Holds 1 or 0, because FillProperties derives it by comparing the column with True.
    ''' </summary>
    Private mvarIsCustomer As Int16
    Private mvarTypeOfLocker As String
    Private mvarrequireUpTo As Date
    Private mvarAllocationStatus As Int16
    Private mvarCustNo As Integer
    Private mvarName As String
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarAdd3 As String
    Private mvarCityCode As Integer
    Private mvarPin As String
    Private mvarMobile As String
    Private mvarrPhone As String
    Private mvaroPhone As String
    Private mvarfax As String
    Private mvareMail As String
    Private mvarallocateOn As Date
    Private mvarLockerAcNo As Integer


    ''' <summary>
    ''' Table last returned by dLockerWaiting. Only its first row is ever read or written, and it
    ''' stays Nothing until GetRecord or InsertUpdateRecord runs.
    ''' </summary>
    Private rsMain As DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes the Auto column value, which is the second key passed to GetRecord.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property


    Public Property EnterDate() As Date
        Get
            EnterDate = mvarEnterDate
        End Get
        Set(ByVal value As Date)
            mvarEnterDate = value
        End Set
    End Property


    Public Property IsCustomer() As Int16
        Get
            IsCustomer = mvarIsCustomer
        End Get
        Set(ByVal value As Int16)
            mvarIsCustomer = value
        End Set
    End Property


    Public Property TypeOfLocker() As String
        Get
            TypeOfLocker = mvarTypeOfLocker
        End Get
        Set(ByVal value As String)
            mvarTypeOfLocker = value
        End Set
    End Property


    Public Property requireUpTo() As Date
        Get
            requireUpTo = mvarrequireUpTo
        End Get
        Set(ByVal value As Date)
            mvarrequireUpTo = value
        End Set
    End Property


    Public Property AllocationStatus() As Int16
        Get
            AllocationStatus = mvarAllocationStatus
        End Get
        Set(ByVal value As Int16)
            mvarAllocationStatus = value
        End Set
    End Property


    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property


    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property


    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property


    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property


    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal value As String)
            mvarAdd3 = value
        End Set
    End Property


    Public Property CityCode() As Integer
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal value As Integer)
            mvarCityCode = value
        End Set
    End Property


    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal value As String)
            mvarPin = value
        End Set
    End Property


    Public Property Mobile() As String
        Get
            Mobile = mvarMobile
        End Get
        Set(ByVal value As String)
            mvarMobile = value
        End Set
    End Property


    Public Property rPhone() As String
        Get
            rPhone = mvarrPhone
        End Get
        Set(ByVal value As String)
            mvarrPhone = value
        End Set
    End Property


    Public Property oPhone() As String
        Get
            oPhone = mvaroPhone
        End Get
        Set(ByVal value As String)
            mvaroPhone = value
        End Set
    End Property


    Public Property fax() As String
        Get
            fax = mvarfax
        End Get
        Set(ByVal value As String)
            mvarfax = value
        End Set
    End Property


    Public Property eMail() As String
        Get
            eMail = mvareMail
        End Get
        Set(ByVal value As String)
            mvareMail = value
        End Set
    End Property


    Public Property allocateOn() As Date
        Get
            allocateOn = mvarallocateOn
        End Get
        Set(ByVal value As Date)
            mvarallocateOn = value
        End Set
    End Property


    Public Property LockerAcNo() As Integer
        Get
            LockerAcNo = mvarLockerAcNo
        End Get
        Set(ByVal value As Integer)
            mvarLockerAcNo = value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numbers become 0 and null strings become
    ''' empty, so a missing CustNo reads as 0, and dates go through GetDateFromDB. It needs at least
    ''' one row, which GetRecord checks before calling it.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            EnterDate = GetDateFromDB(.Rows(0).Item("EnterDate"))
            ' A column value equal to True gives 1, and any other value gives 0.
            IsCustomer = IIf(.Rows(0).Item("IsCustomer") = True, 1, 0)
            TypeOfLocker = IIf(IsDBNull(.Rows(0).Item("TypeOfLocker")), "", .Rows(0).Item("TypeOfLocker"))
            requireUpTo = GetDateFromDB(.Rows(0).Item("requireUpTo"))
            AllocationStatus = IIf(IsDBNull(.Rows(0).Item("AllocationStatus")), 0, .Rows(0).Item("AllocationStatus"))
            CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
            Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
            Add1 = IIf(IsDBNull(.Rows(0).Item("Add1")), "", .Rows(0).Item("Add1"))
            Add2 = IIf(IsDBNull(.Rows(0).Item("Add2")), "", .Rows(0).Item("Add2"))
            Add3 = IIf(IsDBNull(.Rows(0).Item("Add3")), "", .Rows(0).Item("Add3"))
            CityCode = IIf(IsDBNull(.Rows(0).Item("CityCode")), 0, .Rows(0).Item("CityCode"))
            Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
            Mobile = IIf(IsDBNull(.Rows(0).Item("Mobile")), "", .Rows(0).Item("Mobile"))
            rPhone = IIf(IsDBNull(.Rows(0).Item("rPhone")), "", .Rows(0).Item("rPhone"))
            oPhone = IIf(IsDBNull(.Rows(0).Item("oPhone")), "", .Rows(0).Item("oPhone"))
            fax = IIf(IsDBNull(.Rows(0).Item("fax")), "", .Rows(0).Item("fax"))
            eMail = IIf(IsDBNull(.Rows(0).Item("eMail")), "", .Rows(0).Item("eMail"))
            allocateOn = GetDateFromDB(.Rows(0).Item("allocateOn"))
            LockerAcNo = IIf(IsDBNull(.Rows(0).Item("LockerAcNo")), 0, .Rows(0).Item("LockerAcNo"))
        End With
    End Sub

    ''' <summary>
    ''' Reverses FillProperties by writing the properties into row 0. Zeros and empty strings are
    ''' turned back into DBNull, so a value read as null is saved as null again. For example, a
    ''' CustNo read as DBNull becomes 0 in FillProperties and is written back here as DBNull; a real
    ''' CustNo of 0 is likewise stored as null.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0).Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            .Rows(0).Item("EnterDate") = GetDateForDB(EnterDate)
            ' IsCustomer, TypeOfLocker and AllocationStatus are written as they stand. An empty
            ' TypeOfLocker is therefore stored as an empty string, not as DBNull.
            .Rows(0).Item("IsCustomer") = IsCustomer
            .Rows(0).Item("TypeOfLocker") = TypeOfLocker
            .Rows(0).Item("requireUpTo") = GetDateForDB(requireUpTo)
            .Rows(0).Item("AllocationStatus") = AllocationStatus
            .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            .Rows(0).Item("Add1") = IIf(Add1 = "", DBNull.Value, Add1)
            .Rows(0).Item("Add2") = IIf(Add2 = "", DBNull.Value, Add2)
            .Rows(0).Item("Add3") = IIf(Add3 = "", DBNull.Value, Add3)
            .Rows(0).Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
            .Rows(0).Item("Pin") = IIf(Pin = "", DBNull.Value, Pin)
            .Rows(0).Item("Mobile") = IIf(Mobile = "", DBNull.Value, Mobile)
            .Rows(0).Item("rPhone") = IIf(rPhone = "", DBNull.Value, rPhone)
            .Rows(0).Item("oPhone") = IIf(oPhone = "", DBNull.Value, oPhone)
            .Rows(0).Item("fax") = IIf(fax = "", DBNull.Value, fax)
            .Rows(0).Item("eMail") = IIf(eMail = "", DBNull.Value, eMail)
            .Rows(0).Item("allocateOn") = GetDateForDB(allocateOn)
            .Rows(0).Item("LockerAcNo") = IIf(LockerAcNo = 0, DBNull.Value, LockerAcNo)
        End With
    End Sub

    ''' <summary>
    ''' Loads the entry keyed by branch code and Auto number. Returns True only when a row is found.
    ''' With no row the function exits with its default False and leaves the properties unchanged,
    ''' although rsMain then holds the empty table. Errors are rethrown, wrapped by LANVOVEXError
    ''' with this method's name.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAuto As Integer) As Boolean
        Dim obj As dLockerWaiting
        Try
            obj = New dLockerWaiting
            rsMain = obj.GetRecord(pBranchCode, pAuto, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Drops the reference to the data-access object whether the lookup succeeded or
            ' failed.
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through dLockerWaiting and returns that call's result. For an
    ''' insert, or when nothing has been loaded yet, the table comes from GetRecord(0, 0) and a
    ''' fresh row is appended. Otherwise the row loaded by an earlier GetRecord is overwritten.
    ''' UpdateMode is only read here, never changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim row As DataRow
        Dim obj As dLockerWaiting
        Try
            obj = New dLockerWaiting

            ' Or evaluates both sides, and either condition on its own leads to building a new
            ' row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Loads a table with the columns that FillRs writes. Because FillRs always fills
                ' row 0, the appended row is the one saved only when this lookup returns no rows.
                GetRecord(0, 0)
                row = rsMain.NewRow
                rsMain.Rows.Add(row)
            End If

            FillRs()
            ' The whole table, not only the changed row, is handed to dLockerWaiting to persist.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' Drops the data-access object reference on both success and failure.
            obj = Nothing
        End Try
    End Function

End Class
