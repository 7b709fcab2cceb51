' Business object for one spouse or relative record of a customer, holding each column in a
' private field exposed through a property. GetRecord loads a single row through dCustomerSpoues
' into rsMain and copies it into the properties with FillProperties; InsertUpdateRecord copies the
' properties back into a row with FillRs and hands the whole table to the data layer. rsMain is
' the state these calls share, so an update expects the target row to have been loaded by
' GetRecord first. PassReject relies on that order: it reloads the record, sets the authorisation
' fields, then saves in update mode. Every failure is rethrown through LANVOVEXError, tagged with
' the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bCustomerSpouse
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed as the module name to LANVOVEXError in every catch block of the class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustomerSpouse"

    'Data Declairation for Class
    Public ErrorStr As String

    'Fields of Class
    Private mvarCustNo As Integer
    Private mvarCustId As Integer
    Private mvarSpouseCode As Short
    Private mvarBranchCode As Integer
    Private mvarSpouseName As String
    Private mvarRelation As Short
    ''' <summary>
    ''' Declared as Object so it can hold DBNull as well as a date, which FillProperties and FillRs
    ''' both depend on.
    ''' </summary>
    Private mvarDateofBirth As Object
    Private mvarOccupation As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short


    'Recordset Declairation for class
    Private rsMain As New DataTable
    '-------------------------------------Properties Declairation---------------------------------------

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property CustId() As Integer
        Get
            CustId = mvarCustId
        End Get
        Set(ByVal Value As Integer)
            mvarCustId = Value
        End Set
    End Property

    Public Property SpouseCode() As Short
        Get
            SpouseCode = mvarSpouseCode
        End Get
        Set(ByVal Value As Short)
            mvarSpouseCode = Value
        End Set
    End Property

    Public Property SpouseName() As String
        Get
            SpouseName = mvarSpouseName
        End Get
        Set(ByVal Value As String)
            mvarSpouseName = Value
        End Set
    End Property

    Public Property Relation() As Short
        Get
            Relation = mvarRelation
        End Get
        Set(ByVal Value As Short)
            mvarRelation = Value
        End Set
    End Property

    Public Property DateofBirth() As Object
        Get
            DateofBirth = mvarDateofBirth
        End Get
        Set(ByVal Value As Object)
            mvarDateofBirth = Value
        End Set
    End Property


    Public Property Occupation() As Short
        Get
            Occupation = mvarOccupation
        End Get
        Set(ByVal Value As Short)
            mvarOccupation = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the "Operator" column; PassReject compares it with the authorising supervisor.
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    '-------------------------------------End Of Properties Declairation---------------------------------------


    'Private   functions and sub

    Private Sub FillProperties()
        '********************************************************************************
        'Purpose:   This function loads the records in the class properties().
        'Inputs:    None.
        'Outputs:   Returns false if error occured, true otherwise.
        'Date:      07/08/2001
        'Change:
        '********************************************************************************
        Try
            With rsMain
                ' Only the first row is read, so the caller must ensure rsMain holds a row; null
                ' columns become 0 or an empty string, which FillRs turns back into DBNull for
                ' most fields.
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo"))
                SpouseCode = IIf(IsDBNull(.Rows(0)("SpouseCode")), 0, .Rows(0)("SpouseCode"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                SpouseName = IIf(IsDBNull(.Rows(0)("SpouseName")), "", .Rows(0)("SpouseName"))
                CustId = IIf(IsDBNull(.Rows(0)("CustId")), 0, .Rows(0)("CustId"))
                Relation = IIf(IsDBNull(.Rows(0)("Relation")), 0, .Rows(0)("Relation"))
                ' A null birth date stays DBNull instead of a default value, so FillRs can write
                ' it back as null unchanged.
                DateofBirth = IIf(IsDBNull(.Rows(0)("DateofBirth")), DBNull.Value, .Rows(0)("DateofBirth"))
                Occupation = IIf(IsDBNull(.Rows(0)("Occupation")), 0, .Rows(0)("Occupation"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Inverse of FillProperties: zero or empty values of CustNo, SpouseName, Relation, Occupation,
    ''' Operator and Supervisor are stored as DBNull, while SpouseCode, BranchCode, Authorised and
    ''' Status are written as they are.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)
        Try
            dr("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            dr("SpouseCode") = SpouseCode
            dr("SpouseName") = IIf(SpouseName = "", DBNull.Value, SpouseName)
            ' CustId is written as a number even when it is zero, unlike CustNo.
            dr("CustId") = IIf(CustId = 0, 0, CustId)
            dr("BranchCode") = BranchCode
            dr("Relation") = IIf(Relation = 0, DBNull.Value, Relation)
            ' Any value that does not parse as a date, such as an empty string or DBNull, is
            ' replaced by DBNull; the property itself is overwritten too, not just the column.
            If IsNothing(DateofBirth) Or Not IsDate(DateofBirth) Then
                DateofBirth = DBNull.Value
            End If
            dr("DateofBirth") = DateofBirth
            dr("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            dr("Status") = Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    '------------------------------------------Public Functions-----------------------------------------------------

    Public Function GetRecord(ByVal lgCustNo As Integer, ByVal intSpouseCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        '********************************************************************************
        'Purpose:   This function loads the records in the class properties() on the basis
        '           of key as lng Customere Id.
        'Inputs:    lgCustId.
        'Outputs:   Returns false if error occured,no data record found or more than
        '           one record found, true otherwise.
        'Date:      20/08/2001
        'Change:
        '********************************************************************************

        Dim ds As New dCustomerSpoues
        ' Returns True only when exactly one row comes back; zero or several rows leave the
        ' properties untouched and return the default False. dt is passed through to the data
        ' layer as is.
        Try
            ds = New dCustomerSpoues
            rsMain = ds.GetRecord(lgCustNo, intSpouseCode, "", dt)
            If rsMain.Rows.Count = 1 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Insert builds a new row in a freshly loaded table; any other mode edits the row already in
    ''' rsMain, so a GetRecord for that key must have succeeded before an update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        '********************************************************************************
        'Purpose:   This function inserts the records into data/updates records.
        'Inputs:    Update Mode.
        'Outputs:   Returns false if error occured, true otherwise.
        'Date:      20/08/2001
        'Change:
        '********************************************************************************

        Dim ds As New dCustomerSpoues
        Dim bSuccess As Boolean
        Dim dr As DataRow = Nothing

        Try

            ds = New dCustomerSpoues

            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then 'New Record
                rsMain = New DataTable
                ' Refills rsMain from the data layer so that NewRow gets that table's columns; the
                ' caller's property values survive unless this lookup happens to find exactly one
                ' row.
                GetRecord(0, 0)
                ' Any SpouseCode set by the caller is replaced on insert; Abs makes a negative
                ' result positive, e.g. -5 becomes 5.
                SpouseCode = System.Math.Abs(GetNextSpCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
            Else
                ' Update changes the first row of rsMain in place; an empty table here throws and
                ' is rethrown through the catch block.
                dr = rsMain.Rows(0)
            End If
            FillRs(dr)
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Only an inserted row needs adding; in update mode the row already belongs to
                ' rsMain.
                rsMain.Rows.Add(dr)
            End If


            ' The whole table is handed over, and the data layer decides how to save the added or
            ' changed row.
            bSuccess = ds.InsertUpdateRecord(rsMain)
            ds = Nothing

            ' On failure control jumps past the assignment, so the function returns the default
            ' False without throwing.
            If Not bSuccess Then GoTo ErrHandler

            InsertUpdateRecord = bSuccess

            Exit Function
ErrHandler:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing instead of an empty table when no rows are pending; a nonzero row count is
    ''' coerced to True under Option Strict Off.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer) As DataTable
        '********************************************************************************
        'Purpose:   This Function gets the list for Transaction Authorisation.
        'Inputs:    lgBranchId.
        'Outputs:   Returns false if error occured.
        'Date:      20/08/2001
        'Change:
        '********************************************************************************
        Dim ds As New dCustomerSpoues
        Dim rsCust As New DataTable

        Try
            ds = New dCustomerSpoues
            rsCust = ds.GetListForAuthorisation(lgBranchId)
            If rsCust.Rows.Count Then
                GetListForAuthorisation = rsCust
                Exit Function
            Else
                GetListForAuthorisation = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        End Try
    End Function

    '-----------------------------------End Of Public Functions-----------------------------------------------------
    Public Function PassReject(ByVal lgCustNo As Integer, ByVal intSpCode As Short, ByVal lgSpr As Integer, ByVal intPassRej As EnumClass.TransactionPassRejectEnum) As Boolean
        ' Returns False when the record cannot be loaded; otherwise both pass and reject mark it
        ' as authorised by lgSpr and save through update mode, which works because GetRecord has
        ' just loaded rsMain.
        Try
            PassReject = False

            If GetRecord(lgCustNo, intSpCode) Then
                ' The same-operator check applies only to a pass, so the entry operator may still
                ' reject their own record.
                If (intPassRej = EnumClass.TransactionPassRejectEnum.Pass) AndAlso (Operator_Renamed = lgSpr) Then
                    ErrorStr = "Entry Operator and Authorision operator can not be same"
                    PassReject = False
                    Exit Function
                End If
                Authorised = EnumClass.AuthorisedEnum.Authorised
                Supervisor = lgSpr

                If intPassRej = EnumClass.TransactionPassRejectEnum.Reject Then
                    ' A rejected record keeps its authorised flag and gets status 9 in addition.
                    Status = 9
                End If
                PassReject = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the duplicate-relation check to the data layer and returns its answer unchanged.
    ''' </summary>
    Public Function ChkExistRel(ByVal CustNo As Long, ByVal CustId As Long, ByVal ReL As Integer) As Boolean
        Try
            Dim ds As New dCustomerSpoues
            ChkExistRel = ds.ChkExistRel(CustNo, CustId, ReL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkExistRel", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Fetches the next spouse code from the data layer; InsertUpdateRecord stores its absolute
    ''' value on insert.
    ''' </summary>
    Public Function GetNextSpCode() As Integer
        Try
            Dim ds As New dCustomerSpoues
            GetNextSpCode = ds.GetNextSpCode()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkExistRel", g_modName)
        End Try
    End Function
End Class
