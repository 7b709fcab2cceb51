' Holds one inward cheque detail record as a set of properties and moves it to and from the
' database through CBSData.dIWChqDetails. GetRecord loads a table into rsMain, and FillProperties
' copies its first row into the fields. InsertUpdateRecord does the reverse: FillRs writes the
' fields back into that row, and the data layer saves the table. Because rsMain is shared, an
' update needs an earlier successful GetRecord on the same instance, while an insert builds a
' fresh row itself. PassReject adds an authorisation step on top of these calls, and the list and
' mark functions pass straight through to the data layer.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums

Public Class bIWChqDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, so wrapped exceptions carry the class they
    ''' came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIWChqDetails"
    ''' <summary>
    ''' The mvar fields are the backing store for the public properties of the same names.
    ''' FillProperties fills them from the database row and FillRs copies them back into it.
    ''' </summary>
    Dim mvarAuto As Integer
    ''' <summary>
    ''' The date fields are typed Object so they can hold DBNull.Value as well as a date.
    ''' FillProperties stores DBNull.Value here for a null column, and FillRs writes the value back
    ''' unchanged.
    ''' </summary>
    Dim mvarTrnDate As Object
    Dim mvarBranchCode As Integer
    Dim mvarBCBCode As String
    Dim mvarBankCode As Short
    Dim mvarCityCode As Short
    Dim mvarBrCode As String
    Dim mvarBrAlphaCode As String
    Dim mvarChqNo As Integer
    Dim mvarChqDate As Object
    Dim mvarRBIClgCode As Short
    Dim mvarAmount As Decimal
    Dim mvarFrontImgSize As Integer
    Dim mvarFrontImgDate As Object
    Dim mvarFrontImgFileName As String
    Dim mvarVarified As Short
    Dim mvarImportedByRBI As Short
    Dim mvarImportedDateRBI As Object
    Dim mvarExported As Short
    Dim mvarExportDate As Object
    Dim mvarExportBy As Short
    Dim mvarStatus As Short
    Dim mvarReturned As Short
    Dim mvarReturnDate As Object
    Dim mvarReturnReason As Short
    Dim mvarReturnReasonDesc As String
    Dim mvarBookingBCBCode As String
    Dim mvarAuthorised As Short
    Dim mvarAuthoDate As Object
    Dim mvarExportedToRBI As Short
    Dim mvarExportToRBIDate As Object
    Dim mvarExportToRBIBy As Short
    ''' <summary>
    ''' The account number is a Double. Zero means no account: GetRecord skips the name lookup for
    ''' it, and FillRs stores it as null.
    ''' </summary>
    Dim mvarAcno As Double
    ''' <summary>
    ''' Opr and Spr are compared in PassReject. A record whose Opr equals the Spr passed in cannot
    ''' be passed or rejected.
    ''' </summary>
    Dim mvarOpr As Integer
    Dim mvarSpr As Integer
    Dim mvarImportedBy As Short
    Dim mvarImportedDate As Object

    ''' <summary>
    ''' Maps to the database column "Auto". It is read in FillProperties but never written back by
    ''' FillRs.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property BCBCode() As String
        Get
            BCBCode = mvarBCBCode
        End Get
        Set(ByVal Value As String)
            mvarBCBCode = Value
        End Set
    End Property

    Public Property BankCode() As Short
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Short)
            mvarBankCode = Value
        End Set
    End Property

    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property

    Public Property BrCode() As String
        Get
            BrCode = mvarBrCode
        End Get
        Set(ByVal Value As String)
            mvarBrCode = Value
        End Set
    End Property

    Public Property BrAlphaCode() As String
        Get
            BrAlphaCode = mvarBrAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarBrAlphaCode = Value
        End Set
    End Property

    Public Property ChqNo() As Integer
        Get
            ChqNo = mvarChqNo
        End Get
        Set(ByVal Value As Integer)
            mvarChqNo = Value
        End Set
    End Property

    Public Property ChqDate() As Object
        Get
            ChqDate = mvarChqDate
        End Get
        Set(ByVal Value As Object)
            mvarChqDate = Value
        End Set
    End Property

    Public Property RBIClgCode() As Short
        Get
            RBIClgCode = mvarRBIClgCode
        End Get
        Set(ByVal Value As Short)
            mvarRBIClgCode = Value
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

    Public Property FrontImgSize() As Integer
        Get
            FrontImgSize = mvarFrontImgSize
        End Get
        Set(ByVal Value As Integer)
            mvarFrontImgSize = Value
        End Set
    End Property

    Public Property FrontImgDate() As Object
        Get
            FrontImgDate = mvarFrontImgDate
        End Get
        Set(ByVal Value As Object)
            mvarFrontImgDate = Value
        End Set
    End Property

    Public Property FrontImgFileName() As String
        Get
            FrontImgFileName = mvarFrontImgFileName
        End Get
        Set(ByVal Value As String)
            mvarFrontImgFileName = Value
        End Set
    End Property

    Public Property Varified() As Short
        Get
            Varified = mvarVarified
        End Get
        Set(ByVal Value As Short)
            mvarVarified = Value
        End Set
    End Property

    Public Property ImportedByRBI() As Short
        Get
            ImportedByRBI = mvarImportedByRBI
        End Get
        Set(ByVal Value As Short)
            mvarImportedByRBI = Value
        End Set
    End Property

    Public Property ImportedDateRBI() As Object
        Get
            ImportedDateRBI = mvarImportedDateRBI
        End Get
        Set(ByVal Value As Object)
            mvarImportedDateRBI = Value
        End Set
    End Property

    Public Property Exported() As Short
        Get
            Exported = mvarExported
        End Get
        Set(ByVal Value As Short)
            mvarExported = Value
        End Set
    End Property

    Public Property ExportDate() As Object
        Get
            ExportDate = mvarExportDate
        End Get
        Set(ByVal Value As Object)
            mvarExportDate = Value
        End Set
    End Property

    Public Property ExportBy() As Short
        Get
            ExportBy = mvarExportBy
        End Get
        Set(ByVal Value As Short)
            mvarExportBy = Value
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

    Public Property Returned() As Short
        Get
            Returned = mvarReturned
        End Get
        Set(ByVal Value As Short)
            mvarReturned = Value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarReturnDate
        End Get
        Set(ByVal Value As Object)
            mvarReturnDate = Value
        End Set
    End Property

    Public Property ReturnReason() As Short
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal Value As Short)
            mvarReturnReason = Value
        End Set
    End Property

    Public Property ReturnReasonDesc() As String
        Get
            ReturnReasonDesc = mvarReturnReasonDesc
        End Get
        Set(ByVal Value As String)
            mvarReturnReasonDesc = Value
        End Set
    End Property

    Public Property BookingBCBCode() As String
        Get
            BookingBCBCode = mvarBookingBCBCode
        End Get
        Set(ByVal Value As String)
            mvarBookingBCBCode = Value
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

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    Public Property ExportedToRBI() As Short
        Get
            ExportedToRBI = mvarExportedToRBI
        End Get
        Set(ByVal Value As Short)
            mvarExportedToRBI = Value
        End Set
    End Property

    Public Property ExportToRBIDate() As Object
        Get
            ExportToRBIDate = mvarExportToRBIDate
        End Get
        Set(ByVal Value As Object)
            mvarExportToRBIDate = Value
        End Set
    End Property

    Public Property ExportToRBIBy() As Short
        Get
            ExportToRBIBy = mvarExportToRBIBy
        End Get
        Set(ByVal Value As Short)
            mvarExportToRBIBy = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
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

    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Integer)
            mvarSpr = Value
        End Set
    End Property

    Public Property ImportedBy() As Short
        Get
            ImportedBy = mvarImportedBy
        End Get
        Set(ByVal Value As Short)
            mvarImportedBy = Value
        End Set
    End Property

    Public Property ImportedDate() As Object
        Get
            ImportedDate = mvarImportedDate
        End Get
        Set(ByVal Value As Object)
            mvarImportedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Display-only values filled by the account lookup in GetRecord. They are not cleared when
    ''' Acno is zero, so they can still hold an earlier record's name and currency.
    ''' </summary>
    Public DispAcnoName As String
    Public DispAcCurrency As String
    ''' <summary>
    ''' Set by PassReject when it refuses a record. The message is followed by a "|" separator.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table returned by the last GetRecord. Only Rows(0) is ever read or written, so the instance
    ''' works with a single record at a time.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, turning nulls into 0 for numbers, "" for
    ''' strings and DBNull.Value for dates. For example, a null BankCode loads as 0, and FillRs
    ''' later turns that 0 back into null. If rsMain has no rows, the index fails, and the error is
    ''' rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try

            ' IIf evaluates both branches, so the column is always read. Only the choice of result
            ' depends on the IsDBNull test.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))

            BCBCode = IIf(IsDBNull(rsMain.Rows(0).Item("BCBCode")), "", rsMain.Rows(0).Item("BCBCode"))
            BankCode = IIf(IsDBNull(rsMain.Rows(0).Item("BankCode")), 0, rsMain.Rows(0).Item("BankCode"))
            CityCode = IIf(IsDBNull(rsMain.Rows(0).Item("CityCode")), 0, rsMain.Rows(0).Item("CityCode"))
            BrCode = IIf(IsDBNull(rsMain.Rows(0).Item("BrCode")), "", rsMain.Rows(0).Item("BrCode"))
            BrAlphaCode = IIf(IsDBNull(rsMain.Rows(0).Item("BrAlphaCode")), "", rsMain.Rows(0).Item("BrAlphaCode"))
            ChqNo = IIf(IsDBNull(rsMain.Rows(0).Item("ChqNo")), 0, rsMain.Rows(0).Item("ChqNo"))
            ChqDate = IIf(IsDBNull(rsMain.Rows(0).Item("ChqDate")), DBNull.Value, rsMain.Rows(0).Item("ChqDate"))
            RBIClgCode = IIf(IsDBNull(rsMain.Rows(0).Item("RBIClgCode")), 0, rsMain.Rows(0).Item("RBIClgCode"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            FrontImgSize = IIf(IsDBNull(rsMain.Rows(0).Item("FrontImgSize")), 0, rsMain.Rows(0).Item("FrontImgSize"))
            FrontImgDate = IIf(IsDBNull(rsMain.Rows(0).Item("FrontImgDate")), DBNull.Value, rsMain.Rows(0).Item("FrontImgDate"))
            FrontImgFileName = IIf(IsDBNull(rsMain.Rows(0).Item("FrontImgFileName")), "", rsMain.Rows(0).Item("FrontImgFileName"))
            Varified = IIf(IsDBNull(rsMain.Rows(0).Item("Varified")), 0, rsMain.Rows(0).Item("Varified"))
            ImportedByRBI = IIf(IsDBNull(rsMain.Rows(0).Item("ImportedByRBI")), 0, rsMain.Rows(0).Item("ImportedByRBI"))
            ImportedDateRBI = IIf(IsDBNull(rsMain.Rows(0).Item("ImportedDateRBI")), DBNull.Value, rsMain.Rows(0).Item("ImportedDateRBI"))
            Exported = IIf(IsDBNull(rsMain.Rows(0).Item("Exported")), 0, rsMain.Rows(0).Item("Exported"))
            ExportDate = IIf(IsDBNull(rsMain.Rows(0).Item("ExportDate")), DBNull.Value, rsMain.Rows(0).Item("ExportDate"))
            ExportBy = IIf(IsDBNull(rsMain.Rows(0).Item("ExportBy")), 0, rsMain.Rows(0).Item("ExportBy"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Returned = IIf(IsDBNull(rsMain.Rows(0).Item("Returned")), 0, rsMain.Rows(0).Item("Returned"))
            ReturnDate = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnDate")), DBNull.Value, rsMain.Rows(0).Item("ReturnDate"))
            ReturnReason = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnReason")), 0, rsMain.Rows(0).Item("ReturnReason"))
            ReturnReasonDesc = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnReasonDesc")), "", rsMain.Rows(0).Item("ReturnReasonDesc"))

            BookingBCBCode = IIf(IsDBNull(rsMain.Rows(0).Item("BookingBCBCode")), "", rsMain.Rows(0).Item("BookingBCBCode"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            AuthoDate = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoDate")), DBNull.Value, rsMain.Rows(0).Item("AuthoDate"))
            ExportedToRBI = IIf(IsDBNull(rsMain.Rows(0).Item("ExportedToRBI")), 0, rsMain.Rows(0).Item("ExportedToRBI"))
            ExportToRBIDate = IIf(IsDBNull(rsMain.Rows(0).Item("ExportToRBIDate")), DBNull.Value, rsMain.Rows(0).Item("ExportToRBIDate"))
            ExportToRBIBy = IIf(IsDBNull(rsMain.Rows(0).Item("ExportToRBIBy")), 0, rsMain.Rows(0).Item("ExportToRBIBy"))
            Opr = IIf(IsDBNull(rsMain.Rows(0).Item("Opr")), 0, rsMain.Rows(0).Item("Opr"))
            Spr = IIf(IsDBNull(rsMain.Rows(0).Item("Spr")), 0, rsMain.Rows(0).Item("Spr"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            ImportedBy = IIf(IsDBNull(rsMain.Rows(0).Item("ImportedBy")), 0, rsMain.Rows(0).Item("ImportedBy"))
            ' Copied without a null test because the property is Object and can hold DBNull.Value
            ' directly.
            ImportedDate = rsMain.Rows(0).Item("ImportedDate")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0) of rsMain, the same row FillProperties reads. Numeric
    ''' zeros and empty strings are stored as null, so the two methods round-trip a null column as 0
    ''' or "" in memory. rsMain must already hold at least one row before this runs.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' Date properties are written as they are, so a DBNull.Value loaded earlier is saved
            ' back as null.
            dr.Item("TrnDate") = TrnDate
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("BCBCode") = IIf(BCBCode = "", DBNull.Value, BCBCode)
            dr.Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
            dr.Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
            dr.Item("BrCode") = IIf(BrCode = "", DBNull.Value, BrCode)
            dr.Item("BrAlphaCode") = IIf(BrAlphaCode = "", DBNull.Value, BrAlphaCode)
            dr.Item("ChqNo") = IIf(ChqNo = 0, DBNull.Value, ChqNo)
            dr.Item("ChqDate") = ChqDate
            dr.Item("RBIClgCode") = IIf(RBIClgCode = 0, DBNull.Value, RBIClgCode)
            dr.Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            dr.Item("FrontImgSize") = IIf(FrontImgSize = 0, DBNull.Value, FrontImgSize)
            dr.Item("FrontImgDate") = FrontImgDate
            dr.Item("FrontImgFileName") = IIf(FrontImgFileName = "", DBNull.Value, FrontImgFileName)
            dr.Item("Varified") = IIf(Varified = 0, DBNull.Value, Varified)
            dr.Item("ImportedByRBI") = IIf(ImportedByRBI = 0, DBNull.Value, ImportedByRBI)
            dr.Item("ImportedDateRBI") = ImportedDateRBI
            dr.Item("Exported") = IIf(Exported = 0, DBNull.Value, Exported)
            dr.Item("ExportDate") = ExportDate
            dr.Item("ExportBy") = IIf(ExportBy = 0, DBNull.Value, ExportBy)
            ' Unlike most numeric columns, Status and Returned are always written as numbers. A
            ' zero is stored as 0, not null, so a record that loaded with a null Status saves with
            ' 0.
            dr.Item("Status") = IIf(Status = 0, 0, Status)
            dr.Item("Returned") = IIf(Returned = 0, 0, Returned)
            dr.Item("ReturnDate") = ReturnDate
            dr.Item("ReturnReason") = IIf(ReturnReason = 0, DBNull.Value, ReturnReason)
            dr.Item("ReturnReasonDesc") = IIf(ReturnReasonDesc = "", DBNull.Value, ReturnReasonDesc)

            dr.Item("BookingBCBCode") = IIf(BookingBCBCode = "", DBNull.Value, BookingBCBCode)
            dr.Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            dr.Item("AuthoDate") = AuthoDate

            dr.Item("ExportedToRBI") = IIf(ExportedToRBI = 0, DBNull.Value, ExportedToRBI)
            dr.Item("ExportToRBIDate") = ExportToRBIDate
            dr.Item("ExportToRBIBy") = IIf(ExportToRBIBy = 0, DBNull.Value, ExportToRBIBy)
            ' The last five columns are written from the backing fields directly. Zero still
            ' becomes null, as for the property-based columns above.
            dr.Item("Acno") = IIf(mvarAcno = 0, DBNull.Value, mvarAcno)
            dr.Item("Opr") = IIf(mvarOpr = 0, DBNull.Value, mvarOpr)
            dr.Item("Spr") = IIf(mvarSpr = 0, DBNull.Value, mvarSpr)
            dr.Item("ImportedBy") = IIf(mvarImportedBy = 0, DBNull.Value, mvarImportedBy)
            dr.Item("ImportedDate") = mvarImportedDate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record that matches the three key values. On a hit it fills the properties and,
    ''' when there is an account number, looks up its display name and currency. On a miss it
    ''' returns False and leaves the properties unchanged. rsMain is still replaced by the empty
    ''' table, so a later update on this instance fails in FillRs.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer,
                              ByVal pTrnDate As Object,
                              ByVal pBranchCode As Integer) As Boolean
        Dim objAcc As bAccounts
        Dim dData As CBSData.dIWChqDetails
        Try
            dData = New CBSData.dIWChqDetails
            rsMain = dData.GetRecord(pAuto, pTrnDate, pBranchCode, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                ' Acno is zero when the column was null, and the account lookup is skipped in that
                ' case.
                If mvarAcno > 0 Then
                    objAcc = New bAccounts
                    ' Fills DispAcnoName and DispAcCurrency for display. The empty string is
                    ' passed as the second argument as it stands.
                    objAcc.GetAcAlpha_Name_Currency(mvarAcno, "", DispAcnoName, DispAcCurrency)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objAcc = Nothing
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. For an insert, or when nothing has been loaded yet, it first
    ''' builds a new row. Otherwise it overwrites the row loaded by the last GetRecord. The Boolean
    ''' result of the data layer is returned as the outcome. UpdateMode is only read here, even
    ''' though it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dData As CBSData.dIWChqDetails
        Try
            dData = New CBSData.dIWChqDetails
            ' Or does not short-circuit, but both tests are safe to evaluate, so there is no
            ' hazard when rsMain is Nothing.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Loads with Auto 0 only to obtain the table layout in rsMain. This relies on no
                ' row matching Auto 0. If a row did match, FillProperties would overwrite the
                ' caller's values, and the new row would not be Rows(0), which is the row FillRs
                ' writes.
                GetRecord(0, mvarTrnDate, mvarBranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' For an update, this writes into the row GetRecord loaded. For an insert, it writes
            ' into the empty row just added.
            FillRs()
            InsertUpdateRecord = dData.InsertUpdateRecord(rsMain)
            ' After a successful save, the properties are reloaded from the saved row, so they
            ' match what the table now holds.
            If InsertUpdateRecord Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises a record as passed or rejected by a supervisor, using the pSpr argument as the
    ''' supervisor. It returns False without a message when the record is not found. It also returns
    ''' False and sets ErrorStr when the supervisor is the record's own operator. For example, a
    ''' record with Opr 12 and pSpr 12 is refused. With pSpr 15 on a Reject, the method sets Spr to
    ''' 15, Authorised to 1 and Status to 9, then saves.
    ''' </summary>
    Public Function PassReject(ByVal pPassTrn As EnumClass.TransactionPassRejectEnum, _
                               ByVal pAuto As Integer, _
                               ByVal pTrnDate As Object, _
                               ByVal pBranchCode As Integer, _
                               ByVal pSpr As Integer, _
                               ByVal pAuthoNode As Integer) As Boolean
        Try
            If GetRecord(pAuto, pTrnDate, pBranchCode) = True Then
                ' A supervisor cannot authorise their own entry. The check uses Opr as loaded from
                ' the database, which is 0 when that column is null.
                If mvarOpr = pSpr Then
                    PassReject = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0293") + "|"
                    Exit Function
                End If
                mvarSpr = pSpr
                mvarAuthorised = 1
                ' Only a reject changes Status. A pass keeps the Status that was loaded.
                If pPassTrn = EnumClass.TransactionPassRejectEnum.Reject Then mvarStatus = 9
                ' AuthoriseRecord is not Insert, and rsMain was just loaded, so the save writes
                ' these changes onto the existing row.
                PassReject = Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.AuthoriseRecord)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the branch. Clearing rs in Finally drops only the local
    ''' reference, not the table already assigned as the result.
    ''' </summary>
    Function GetListForBranch(ByVal pBranchID As Integer) As DataTable
        Dim dData As CBSData.dIWChqDetails
        Dim rs As DataTable
        Try
            dData = New CBSData.dIWChqDetails
            rs = dData.GetListForBranch(pBranchID)
            GetListForBranch = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBranch", g_modName)
        Finally
            rs = Nothing
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, marking operator, marking date and transaction date straight to the data
    ''' layer and returns its result. No properties or rsMain state are involved.
    ''' </summary>
    Function MarkRecdByBranch(ByVal pBranchCode As Integer, _
                              ByVal pMarkOpr As Short, _
                              ByVal pMarkDate As Object, _
                              ByVal pTrnDate As Object) As Boolean
        Dim dData As New CBSData.dIWChqDetails
        Try
            MarkRecdByBranch = dData.MarkRecdByBranch(pBranchCode, pMarkOpr, pMarkDate, pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRecdByBranch", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list for the branch and transaction date. As in GetListForBranch,
    ''' clearing rs afterwards does not affect the returned table.
    ''' </summary>
    Function GetListForAuthoriseByBranch(ByVal pBranchID As Integer, _
                                         ByVal pTrnDate As Object) As DataTable
        Dim dData As New CBSData.dIWChqDetails
        Dim rs As DataTable
        Try
            rs = dData.GetListForAuthoriseByBranch(pBranchID, pTrnDate)
            GetListForAuthoriseByBranch = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthoriseByBranch", g_modName)
        Finally
            rs = Nothing
            dData = Nothing
        End Try
    End Function

End Class
