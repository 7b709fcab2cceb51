' Holds one legacy balance record, keyed by account number and branch, as typed properties, and
' moves it to and from a DataTable that dLegacyBalance supplies and persists. GetRecord loads the
' table into rsMain and copies its first row into the properties through FillProperties.
' InsertUpdateRecord copies the properties back into a row through FillRs and hands the whole
' table to dLegacyBalance to save. Because rsMain is shared, an update needs a successful
' GetRecord first, while an insert builds its own table. The two list functions pass straight
' through to dLegacyBalance and leave rsMain alone.
#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
#End Region

#Region "bLegacyBalance"
Public Class bLegacyBalance
    Inherits BusinessCommon

#Region "Private Members"

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLegacyBalance"
    ''' <summary>
    ''' Table returned by the most recent GetRecord call; FillProperties reads its first row and
    ''' FillRs writes into its first row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row last appended by InsertUpdateRecord or last filled by FillRs.
    ''' </summary>
    Private dr As DataRow

#End Region

#Region "Public Properties"

    Private mVarAuto As Long
    Private mVarBranchCode As Integer
    Private mVarAcno As Double
    ''' <summary>
    ''' Fields declared without a type are Object, so a DBNull read from the row is kept as it is
    ''' rather than converted.
    ''' </summary>
    Private mVarBalanceDate
    Private mVarSystemBalance As Decimal
    Private mVarBalance As Decimal
    Private mVarParticulars As String
    Private mVarParticulars1 As String
    Private mVarLastTrnDate
    Private mVarPhoto As Boolean
    Private mVarSign As Boolean
    Private mVarPhotoSign As Boolean
    Private mVarName As Boolean
    Private mVarJointGuardian As Boolean
    Private mVarAcClose As Boolean
    Private mVarFreez As Boolean
    Private mVarOpr As String
    Private mVarSpr As String
    Private mVarEntryDate
    Private mVarEntryTime
    Private mVarEntryNode As Integer
    Private mVarAuthoDateTime
    Private mVarAuthoNode As Integer
    Private mVarAuthorised As Integer

    '=========================[bLegacyBalance]================================

    Public Property Auto() As Long
        Get
            Auto = mVarAuto
        End Get
        Set(ByVal Value As Long)
            mVarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mVarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mVarBranchCode = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mVarAcno
        End Get
        Set(ByVal Value As Double)
            mVarAcno = Value
        End Set
    End Property

    Public Property BalanceDate() As Object
        Get
            BalanceDate = mVarBalanceDate
        End Get
        Set(ByVal Value As Object)
            mVarBalanceDate = Value
        End Set
    End Property

    Public Property SystemBalance() As Decimal
        Get
            SystemBalance = mVarSystemBalance
        End Get
        Set(ByVal Value As Decimal)
            mVarSystemBalance = Value
        End Set
    End Property

    Public Property Balance() As Decimal
        Get
            Balance = mVarBalance
        End Get
        Set(ByVal Value As Decimal)
            mVarBalance = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mVarParticulars
        End Get
        Set(ByVal Value As String)
            mVarParticulars = Value
        End Set
    End Property

    Public Property LastTrnDate() As Object
        Get
            LastTrnDate = mVarLastTrnDate
        End Get
        Set(ByVal Value As Object)
            mVarLastTrnDate = Value
        End Set
    End Property

    Public Property Photo() As Boolean
        Get
            Photo = mVarPhoto
        End Get
        Set(ByVal Value As Boolean)
            mVarPhoto = Value
        End Set
    End Property

    Public Property Signature() As Boolean
        Get
            Signature = mVarSign
        End Get
        Set(ByVal Value As Boolean)
            mVarSign = Value
        End Set
    End Property

    Public Property PhotoSign() As Boolean
        Get
            PhotoSign = mVarPhotoSign
        End Get
        Set(ByVal Value As Boolean)
            mVarPhotoSign = Value
        End Set
    End Property

    Public Property Name() As Boolean
        Get
            Name = mVarName
        End Get
        Set(ByVal Value As Boolean)
            mVarName = Value
        End Set
    End Property

    Public Property JointGuardian() As Boolean
        Get
            JointGuardian = mVarJointGuardian
        End Get
        Set(ByVal Value As Boolean)
            mVarJointGuardian = Value
        End Set
    End Property

    Public Property AcClose() As Boolean
        Get
            AcClose = mVarAcClose
        End Get
        Set(ByVal Value As Boolean)
            mVarAcClose = Value
        End Set
    End Property

    Public Property Freez() As Boolean
        Get
            Freez = mVarFreez
        End Get
        Set(ByVal Value As Boolean)
            mVarFreez = Value
        End Set
    End Property

    Public Property Opr() As String
        Get
            Opr = mVarOpr
        End Get
        Set(ByVal Value As String)
            mVarOpr = Value
        End Set
    End Property

    Public Property Spr() As String
        Get
            Spr = mVarSpr
        End Get
        Set(ByVal Value As String)
            mVarSpr = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mVarEntryDate
        End Get
        Set(ByVal Value As Object)
            mVarEntryDate = Value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mVarEntryTime
        End Get
        Set(ByVal Value As Object)
            mVarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mVarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mVarEntryNode = Value
        End Set
    End Property

    Public Property AuthoDateTime() As Object
        Get
            AuthoDateTime = mVarAuthoDateTime
        End Get
        Set(ByVal Value As Object)
            mVarAuthoDateTime = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mVarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mVarAuthoNode = Value
        End Set
    End Property

    Public Property Authorised() As Integer
        Get
            Authorised = mVarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mVarAuthorised = Value
        End Set
    End Property

    Public Property Particulars1() As String
        Get
            Particulars1 = mVarParticulars1
        End Get
        Set(ByVal Value As String)
            mVarParticulars1 = Value
        End Set
    End Property

    '============================================================================

#End Region

#Region "FillProperties"

    ''' <summary>
    ''' Precondition: rsMain holds at least one row, which GetRecord checks before calling. Nullable
    ''' columns fall back to 0, "" or False when DBNull. Auto, BranchCode and Acno are converted
    ''' with no DBNull check, so a null in those columns throws here, and GetRecord wraps the error.
    ''' The date and time columns are copied as raw objects.
    ''' </summary>
    Private Sub FillProperties()

        With rsMain
            ' Auto, BranchCode and Acno have no DBNull check, so a null in any of them raises
            ' InvalidCastException instead of a default value.
            Auto = CLng(.Rows(0)("Auto"))
            BranchCode = CInt(.Rows(0)("BranchCode"))
            Acno = CDbl(.Rows(0)("Acno"))
            BalanceDate = .Rows(0)("BalanceDate")
            ' IIf evaluates both branches, which is harmless here because indexing a DBNull column
            ' does not throw. The 0 default makes a stored NULL read back as 0.
            SystemBalance = CDec(IIf(IsDBNull(.Rows(0)("SystemBalance")), 0, .Rows(0)("SystemBalance")))
            Balance = CDec(IIf(IsDBNull(.Rows(0)("Balance")), 0, .Rows(0)("Balance")))
            Particulars = CStr(IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars")))
            Particulars1 = CStr(IIf(IsDBNull(.Rows(0)("Particulars1")), "", .Rows(0)("Particulars1")))
            LastTrnDate = .Rows(0)("LastTrnDate")
            Photo = CBool(IIf(IsDBNull(.Rows(0)("Photo")), False, .Rows(0)("Photo")))
            Signature = CBool(IIf(IsDBNull(.Rows(0)("Signature")), False, .Rows(0)("Signature")))
            PhotoSign = CBool(IIf(IsDBNull(.Rows(0)("PhotoSign")), False, .Rows(0)("PhotoSign")))
            Name = CBool(IIf(IsDBNull(.Rows(0)("Name")), False, .Rows(0)("Name")))
            JointGuardian = CBool(IIf(IsDBNull(.Rows(0)("JointGuardian")), False, .Rows(0)("JointGuardian")))
            AcClose = CBool(IIf(IsDBNull(.Rows(0)("AcClose")), False, .Rows(0)("AcClose")))
            Freez = CBool(IIf(IsDBNull(.Rows(0)("Freez")), False, .Rows(0)("Freez")))
            Opr = CStr(IIf(IsDBNull(.Rows(0)("Opr")), "", .Rows(0)("Opr")))
            Spr = CStr(IIf(IsDBNull(.Rows(0)("Spr")), "", .Rows(0)("Spr")))
            EntryDate = .Rows(0)("EntryDate")
            EntryTime = .Rows(0)("EntryTime")
            EntryNode = CInt(IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")))
            AuthoDateTime = .Rows(0)("AuthoDateTime")
            AuthoNode = CInt(IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode")))
            Authorised = CInt(IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")))
        End With

    End Sub

#End Region

#Region "FillRs"

    ''' <summary>
    ''' Mirror of FillProperties that always writes to row 0 of rsMain. Zero numbers and empty
    ''' strings are stored as DBNull, so values round-trip: a Balance of 0 is written as NULL and
    ''' read back as 0. Boolean flags are written directly and are never null.
    ''' </summary>
    Private Sub FillRs()

        Try

            ' In insert mode the new row is appended at the end of the table, so it is row 0 only
            ' when the table was empty before the append.
            dr = rsMain.Rows(0)
            dr("Auto") = Auto

            dr("Acno") = Acno
            dr("BranchCode") = BranchCode
            ' Unlike the other date fields, BalanceDate is written without a Nothing check.
            dr("BalanceDate") = BalanceDate
            dr("SystemBalance") = IIf(SystemBalance = 0, DBNull.Value, SystemBalance)
            dr("Balance") = IIf(Balance = 0, DBNull.Value, Balance)
            dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr("Particulars1") = IIf(Particulars1 = "", DBNull.Value, Particulars1)
            ' Only Nothing is mapped to DBNull. A date that was read as DBNull is already DBNull
            ' and is written back unchanged.
            dr("LastTrnDate") = IIf(IsNothing(LastTrnDate), DBNull.Value, LastTrnDate)
            dr("Photo") = Photo
            dr("Signature") = Signature
            dr("PhotoSign") = PhotoSign
            dr("Name") = Name
            dr("JointGuardian") = JointGuardian
            dr("AcClose") = AcClose
            dr("Freez") = Freez
            dr("Opr") = IIf(Opr = "", DBNull.Value, Opr)
            dr("Spr") = IIf(Spr = "", DBNull.Value, Spr)
            dr("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
            dr("EntryTime") = IIf(IsNothing(EntryTime), DBNull.Value, EntryTime)
            ' A node or authorisation value of 0 cannot be told apart from a missing one, because
            ' both are stored as DBNull.
            dr("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr("AuthoDateTime") = IIf(IsNothing(AuthoDateTime), DBNull.Value, AuthoDateTime)
            dr("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            dr("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

#End Region

#Region "GetRecord"

    ''' <summary>
    ''' The GetRecord method to get single record access for the dLegacyBalance
    ''' </summary>
    ''' <param name="pAcno"></param>
    ''' <param name="pBranchCode"></param>
    ''' <returns>Boolean</returns>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pBranchCode As Integer) As Boolean
        Const mProcName As String = "GetRecord"
        Dim dbRecord As dLegacyBalance

        Try

            dbRecord = New dLegacyBalance
            ' rsMain is replaced on every call, so a later InsertUpdateRecord works on this table.
            rsMain = dbRecord.GetRecord(pAcno, pBranchCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            ' All errors, including conversion failures in FillProperties, are passed to
            ' LANVOVEXError with the procedure and module names, and its result is thrown.
            Throw LANVOVEXError(ex, mProcName, g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function

#End Region

#Region "InsertUpdateRecord"

    ''' <summary>
    ''' The InsertUpdateRecord method will Insert/Update single record access for the dLegacyBalance
    ''' </summary>
    ''' <param name="UpdateMode"></param>
    ''' <returns>Boolean</returns>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Const mProcName As String = "InsertUpdateRecord"
        Dim dbRecord As dLegacyBalance
        Dim ret As Boolean

        Try
            dbRecord = New dLegacyBalance

            ' If GetRecord was never called, rsMain is Nothing, so even Update mode takes the
            ' insert path and appends a new row. VB Or evaluates both operands, which is harmless
            ' here.
            If (rsMain Is Nothing) Or (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                ' Nothing converts to 0 for both the Double and the Integer parameter, so this
                ' asks for account 0 in branch 0. The returned table gives the column layout that
                ' NewRow copies.
                GetRecord(Nothing, Nothing)
                ' NewRow only builds a row from the table schema, and Rows.Add attaches it so the
                ' data layer sees it as an added row.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            ' Must run after the table is ready, because it writes into rsMain.Rows(0).
            FillRs()
            ' The whole table is passed, not just the row, so any other rows already in rsMain go
            ' to the data layer as well.
            ret = dbRecord.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function

#End Region

#Region "GetListForAuthorisation"

    ''' <summary>
    ''' Returns the data layer's table for the branch directly. It does not touch rsMain or the
    ''' properties, so it can be called in any order with the other methods.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Const mProcName As String = "GetListForAuthorisation"
        Dim dbRecord As dLegacyBalance

        Try

            dbRecord = New dLegacyBalance
            GetListForAuthorisation = dbRecord.GetListForAuthorisation(pBranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function

#End Region

#Region "GetListForExport"

    ''' <summary>
    ''' The GetListForExport method to get list of record for export for the dLegacyBalance
    ''' </summary>
    ''' <param name="pBranchCode"></param>
    ''' <param name="pDate"></param>
    ''' <returns>DataTable</returns>
    Public Function GetListForExport(ByVal pBranchCode As Integer, ByVal pDate As Object) As DataTable
        Const mProcName As String = "GetListForExport"
        Dim dbRecord As dLegacyBalance

        Try

            dbRecord = New dLegacyBalance
            GetListForExport = dbRecord.GetListForExport(pBranchCode, pDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, g_modName)
        Finally
            ' Clearing the local reference only drops this variable. The object is not disposed
            ' here.
            dbRecord = Nothing
        End Try
    End Function

#End Region
End Class
#End Region
