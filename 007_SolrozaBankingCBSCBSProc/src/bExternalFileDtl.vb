' Keeps one external file detail row in rsMain and mirrors its columns in typed properties, which
' GetRecord fills and InsertUpdateRecord writes back. Reads turn database NULLs into 0, "" or the
' GetDateFromDB result. Writes turn 0 and "" back into DBNull, so such values survive a load and
' save. Updating needs a prior successful GetRecord, because FillRs writes into row 0 of rsMain.
' The list, authorise and reject calls ignore rsMain and only pass their arguments to a new
' dExternalFileDtl. Option Strict Off lets the Object results of IIf and the DataRow values
' convert to each property's type on assignment.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Holds one detail row of an imported external file, keyed by branch, header and SrNo, and
''' forwards listing, authorising and rejecting of unauthorised rows to dExternalFileDtl. Errors
''' from every method are rethrown through LANVOVEXError with the method name and module.
''' </summary>
Public Class bExternalFileDtl
    Inherits BusinessCommon
    'local variable(s) to hold property value(s)
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bExternalFileDtl"   'ver 2.6
    Dim mvarExtFileHdrAuto As Integer 'local copy
    Dim mvarBranchCode As Integer 'local copy
    Dim mvarSrNo As Integer 'local copy
    Dim mvarAcNo As Double 'local copy
    Dim mvarValueDate As Date 'local copy
    Dim mvarAmount As Decimal 'local copy
    Dim mvarRefNo As String 'local copy
    Dim mvarPartyName As String 'local copy
    Dim mvarParticulars As String 'local copy
    Dim mvarLocationID As String 'local copy
    Dim mvarCurrencyCode As String  'local copy
    Dim mvarImportDate As Date 'local copy
    Dim mvarAuthorised As Short 'local copy
    Dim mvarStatus As Short 'local copy
    Dim mvarOperator As Integer 'local copy
    Dim mvarSupervisor As Integer 'local copy
    Dim mvarParticularLoc As String 'local copy
    Dim mvarTDBatchNumber As Integer 'local copy

    ''' <summary>
    ''' Holds the DataTable from the last dExternalFileDtl.GetRecord call, and FillProperties and
    ''' FillRs only use its first row. As a new empty table it has no rows, so an update before any
    ''' GetRecord fails on Rows(0) and is rethrown through LANVOVEXError.
    ''' </summary>
    Private rsMain As New DataTable


    Public Property ExtFileHdrAuto() As Integer
        Get
            ExtFileHdrAuto = mvarExtFileHdrAuto
        End Get
        Set(ByVal Value As Integer)
            mvarExtFileHdrAuto = Value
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

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property ValueDate() As Date
        Get
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Date)
            mvarValueDate = Value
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
    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property

    Public Property PartyName() As String
        Get
            PartyName = mvarPartyName
        End Get
        Set(ByVal Value As String)
            mvarPartyName = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property LocationID() As String
        Get
            LocationID = mvarLocationID
        End Get
        Set(ByVal Value As String)
            mvarLocationID = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property ParticularLoc() As String
        Get
            ParticularLoc = mvarParticularLoc
        End Get
        Set(ByVal Value As String)
            mvarParticularLoc = Value
        End Set
    End Property


    Public Property ImportDate() As Date
        Get
            ImportDate = mvarImportDate
        End Get
        Set(ByVal Value As Date)
            mvarImportDate = Value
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

    ''' <summary>
    ''' Backs the "Operator" column, not a column named Operator_Renamed, as the mapping in
    ''' FillProperties and FillRs shows.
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

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and needs at least one row. Each IIf call reads
    ''' the column in both branches before choosing, so NULL Acno gives AcNo 0 and NULL RefNo gives
    ''' "".
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ExtFileHdrAuto = IIf(IsDBNull(.Rows(0)("ExtFileHdrAuto")), 0, .Rows(0)("ExtFileHdrAuto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                SrNo = IIf(IsDBNull(.Rows(0)("SrNo")), 0, .Rows(0)("SrNo"))

                ' The column is spelled "Acno" here and in FillRs, while the property is AcNo.
                AcNo = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                ' Both date columns go through GetDateFromDB instead of IIf, so any NULL handling
                ' for dates is left to that helper.
                ValueDate = GetDateFromDB(.Rows(0)("ValueDate"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                RefNo = IIf(IsDBNull(.Rows(0)("RefNo")), "", .Rows(0)("RefNo"))
                PartyName = IIf(IsDBNull(.Rows(0)("PartyName")), "", .Rows(0)("PartyName"))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                LocationID = IIf(IsDBNull(.Rows(0)("LocationID")), "", .Rows(0)("LocationID"))

                CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                ImportDate = GetDateFromDB(.Rows(0)("ImportDate"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                ParticularLoc = IIf(IsDBNull(.Rows(0)("ParticularLoc")), "", .Rows(0)("ParticularLoc"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0)("TDBatchNumber")), 0, .Rows(0)("TDBatchNumber"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)                'ver 2.6
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, reversing FillProperties: a property of 0 or ""
    ''' becomes DBNull. For example, Supervisor 0 is stored as NULL and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("ExtFileHdrAuto") = IIf(ExtFileHdrAuto = 0, DBNull.Value, ExtFileHdrAuto)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' SrNo is not written, so the row keeps the SrNo it had when it was loaded or
                ' created.
                .Rows(0)("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0)("ValueDate") = GetDateForDB(ValueDate)
                ' Amount, Authorised and Status are written as they are, so a zero stays a stored
                ' 0 instead of NULL, unlike the other numeric columns.
                .Rows(0)("Amount") = Amount
                .Rows(0)("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
                .Rows(0)("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
                .Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                .Rows(0)("LocationID") = IIf(LocationID = "", DBNull.Value, LocationID)

                .Rows(0)("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
                .Rows(0)("ImportDate") = GetDateForDB(ImportDate)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("ParticularLoc") = IIf(ParticularLoc = "", DBNull.Value, ParticularLoc)
                .Rows(0)("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)                'ver 2.6
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the branch, header and SrNo. It fills the
    ''' properties and returns True only when a row came back. With no rows it reaches End Function
    ''' and returns the Boolean default False, leaving the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pExtFileHdrAuto As Integer, ByVal pSrNo As Integer) As Boolean  'ver 2.6
        Dim objData As dExternalFileDtl
        Try
            objData = New dExternalFileDtl
            rsMain = objData.GetRecord(pBranchCode, pExtFileHdrAuto, pSrNo)
            ' Rows.Count is used as a Boolean here, so any nonzero count counts as True.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)                'ver 2.6
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the properties into rsMain and hands the whole table to
    ''' dExternalFileDtl.InsertUpdateRecord, returning that call's result. For Insert it first loads
    ''' a fresh table and adds an empty row. For any other mode it reuses the row from the last
    ''' GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean  'ver 2.6
        Dim objData As New dExternalFileDtl
        Try
            objData = New dExternalFileDtl
            ' Insert always reloads the table, so a row kept from a previous GetRecord is never
            ' reused for an insert.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Looks up SrNo 0 under the current branch and header, and the new row below is
                ' built from the returned table's columns. If this lookup returns a row,
                ' FillProperties replaces the current property values before FillRs copies them.
                GetRecord(mvarBranchCode, mvarExtFileHdrAuto, 0)
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' NewRow only creates a row with the table's columns, so the row must be added
                ' before FillRs can reach it as Rows(0).
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            Dim returnValue As Boolean
            returnValue = objData.InsertUpdateRecord(rsMain)
            ' Reads row 0 again after saving, so the properties pick up any values the data layer
            ' left in the row.
            FillProperties()
            objData = Nothing
            Return returnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)                'ver 2.6
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given header and branch without touching rsMain or
    ''' the properties. The arguments go in header, branch order, the reverse of GetRecord.
    ''' </summary>
    Public Function GetRSUnAutho(ByVal pExtFileHdrAuto As Integer, ByVal pBranchCode As Integer) As DataTable
        Dim objData As dExternalFileDtl
        Try
            objData = New dExternalFileDtl
            Return objData.GetRSUnAutho(pExtFileHdrAuto, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", g_modName)                  'ver 2.6
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Forwards pSpr, header and branch to dExternalFileDtl.UpdateUnAutho and returns its result.
    ''' The method works on stored rows, so it needs no GetRecord call first.
    ''' </summary>
    Public Function UpdateUnAutho(ByVal pSpr As Short, ByVal pHdrAuto As Integer, ByVal pBranchCode As Integer) As Boolean
        Dim objData As dExternalFileDtl
        Try
            objData = New dExternalFileDtl
            Return objData.UpdateUnAutho(pSpr, pHdrAuto, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAutho", g_modName)                   'ver 2.6
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards to dExternalFileDtl.RejectRecords. pBranchCode is a Short here, while the other
    ''' methods take an Integer, so a branch code above 32767 cannot be passed in.
    ''' </summary>
    Public Function RejectRecords(ByVal pSpr As Short, ByVal pHdrAuto As Integer, ByVal pBranchCode As Short) As Boolean
        Dim objData As dExternalFileDtl
        Try
            objData = New dExternalFileDtl
            Return objData.RejectRecords(pSpr, pHdrAuto, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecords", g_modName)              'ver 2.6
        Finally
            objData = Nothing
        End Try
    End Function


End Class
