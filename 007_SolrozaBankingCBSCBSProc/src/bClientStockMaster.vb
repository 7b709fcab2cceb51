' Holds one client stock holding record as properties and moves it between those properties and a
' DataTable supplied by dClientStockMaster. GetRecord and GetRecordByScriptCode store the returned
' table in rsMain and copy its first row into the properties. InsertUpdateRecord writes the
' properties back into that row, hands the table to the data class, then reads the row back into
' the properties. GetList and GetClientStockList pass their arguments straight to the data class
' and return its table without touching rsMain. Errors raised inside each method's Try block are
' rethrown through LANVOVEXError with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bClientStockMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' This name is passed to LANVOVEXError, so wrapped errors name this class as their source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClientStockMaster"

    Private mvarAuto As Double
    Private mvarTerminalType As Integer
    Private mvarBranchcode As Long
    Private mvarDPID As String
    Private mvarClientId As Double
    Private mvarExchange As Integer
    Private mvarScriptCode As String
    Private mvarISINNo As String
    Private mvarNoOFShares As Double
    Private mvarStatus As Integer
    Private mvarEntryOpr As Integer
    Private mvarEntrySpr As Integer
    Private mvarEntryDate As Object
    Private mvarAuthorised As Integer
    Private mvarEntryNode As Integer
    Private mvarLockedIn As Short
    Private mvarLockedPeriod As Short
    Private mvarLockedFromDate As Object
    Private mvarLockReleaseDate As Object
    Private mvarCorrOpr As Integer
    Private mvarCorrSpr As Integer
    Private mvarCorrAuthorised As Short
    Private mvarCorrNode As Integer
    Private mvarInvestmentDate As Object
    Private mvarStockType As Integer
    Private mvarFolioNo As String

    Private mvarRate As Double

    ''' <summary>
    ''' Table shared by the load and save methods. FillProperties and FillRs only ever read or write
    ''' Rows(0), so the record must sit in the first row before either runs.
    ''' </summary>
    Private rsMain As System.Data.DataTable

    ''' <summary>
    ''' Maps to the "Auto" column. A value of 0 is written as DBNull and a DBNull is read back as 0,
    ''' so 0 and null cannot be told apart here.
    ''' </summary>
    Public Property Auto_Renamed() As Double
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Short over an Integer field. FillProperties assigns the column value through this
    ''' setter, so a stored value outside the Short range raises an overflow that surfaces as a
    ''' LANVOVEXError.
    ''' </summary>
    Public Property TerminalType() As Short
        Get
            TerminalType = mvarTerminalType
        End Get
        Set
            mvarTerminalType = Value
        End Set
    End Property


    ''' <summary>
    ''' Exposed as Integer over a Long field, so values loaded through this setter are limited to
    ''' the Integer range.
    ''' </summary>
    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchcode
        End Get
        Set
            mvarBranchcode = Value
        End Set
    End Property

    Public Property DPID() As String
        Get
            DPID = mvarDPID
        End Get
        Set
            mvarDPID = Value
        End Set
    End Property

    Public Property ClientId() As Double
        Get
            ClientId = mvarClientId
        End Get
        Set
            mvarClientId = Value
        End Set
    End Property

    Public Property Exchange() As Short
        Get
            Exchange = mvarExchange
        End Get
        Set
            mvarExchange = Value
        End Set
    End Property

    Public Property ScriptCode() As String
        Get
            ScriptCode = mvarScriptCode
        End Get
        Set
            mvarScriptCode = Value
        End Set
    End Property

    Public Property ISINNo() As String
        Get
            ISINNo = mvarISINNo
        End Get
        Set
            mvarISINNo = Value
        End Set
    End Property

    Public Property NoOFShares() As Double
        Get
            NoOFShares = mvarNoOFShares
        End Get
        Set
            mvarNoOFShares = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most numeric properties, FillRs writes this one even when it is 0, so 0 is stored as
    ''' 0 rather than DBNull.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set
            mvarEntrySpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value. FillProperties keeps a null date as DBNull, and
    ''' FillRs copies this value to the row unchanged.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set
            mvarEntryDate = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set
            mvarAuthorised = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Like Status, FillRs writes this even when it is 0, so a 0 is stored as 0 rather than mapped
    ''' to DBNull.
    ''' </summary>
    Public Property LockedIn() As Short
        Get
            LockedIn = mvarLockedIn
        End Get
        Set
            mvarLockedIn = Value
        End Set
    End Property

    Public Property LockedPeriod() As Short
        Get
            LockedPeriod = mvarLockedPeriod
        End Get
        Set
            mvarLockedPeriod = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes this only when IsDate accepts it. A DBNull or non-date value leaves the row's
    ''' existing cell untouched.
    ''' </summary>
    Public Property LockedFromDate() As Object
        Get
            LockedFromDate = mvarLockedFromDate
        End Get
        Set
            mvarLockedFromDate = Value
        End Set
    End Property

    Public Property LockReleaseDate() As Object
        Get
            LockReleaseDate = mvarLockReleaseDate
        End Get
        Set
            mvarLockReleaseDate = Value
        End Set
    End Property

    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set
            mvarCorrOpr = Value
        End Set
    End Property

    Public Property CorrSpr() As Integer
        Get
            CorrSpr = mvarCorrSpr
        End Get
        Set
            mvarCorrSpr = Value
        End Set
    End Property

    Public Property CorrAuthorised() As Short
        Get
            CorrAuthorised = mvarCorrAuthorised
        End Get
        Set
            mvarCorrAuthorised = Value
        End Set
    End Property

    Public Property CorrNode() As Integer
        Get
            CorrNode = mvarCorrNode
        End Get
        Set
            mvarCorrNode = Value
        End Set
    End Property

    Public Property StockType() As Integer
        Get
            StockType = mvarStockType
        End Get
        Set
            mvarStockType = Value
        End Set
    End Property

    Public Property InvestmentDate() As Object
        Get
            InvestmentDate = mvarInvestmentDate
        End Get
        Set
            mvarInvestmentDate = Value
        End Set
    End Property

    Public Property FolioNo() As String
        Get
            FolioNo = mvarFolioNo
        End Get
        Set
            mvarFolioNo = Value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Double)
            mvarRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties. A null number becomes 0, a null string becomes "", and a
    ''' null date stays DBNull.Value. The table must hold at least one row; otherwise the row access
    ''' throws, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' Each IIf evaluates both branches, which is harmless here because both read the
                ' same cell. Under Option Strict Off the chosen Object is converted by the
                ' property's setter, e.g. a ClientId cell of 1234 becomes 1234.0 as a Double.
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Branchcode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                TerminalType = IIf(IsDBNull(.Rows(0).Item("TerminalType")), 0, .Rows(0).Item("TerminalType"))
                DPID = IIf(IsDBNull(.Rows(0).Item("DPID")), "", .Rows(0).Item("DPID"))
                ClientId = IIf(IsDBNull(.Rows(0).Item("ClientId")), 0, .Rows(0).Item("ClientId"))
                Exchange = IIf(IsDBNull(.Rows(0).Item("Exchange")), 0, .Rows(0).Item("Exchange"))
                ScriptCode = IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode"))
                ISINNo = IIf(IsDBNull(.Rows(0).Item("ISINNo")), "", .Rows(0).Item("ISINNo"))
                NoOFShares = IIf(IsDBNull(.Rows(0).Item("NoOFShares")), 0, .Rows(0).Item("NoOFShares"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
                EntrySpr = IIf(IsDBNull(.Rows(0).Item("EntrySpr")), 0, .Rows(0).Item("EntrySpr"))
                ' Null dates stay DBNull.Value instead of becoming 0 or "", so FillRs can write
                ' them back as null.
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), System.DBNull.Value, .Rows(0).Item("EntryDate"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                LockedIn = IIf(IsDBNull(.Rows(0).Item("LockedIn")), 0, .Rows(0).Item("LockedIn"))
                LockedPeriod = IIf(IsDBNull(.Rows(0).Item("LockedPeriod")), 0, .Rows(0).Item("LockedPeriod"))
                LockedFromDate = IIf(IsDBNull(.Rows(0).Item("LockedFromDate")), System.DBNull.Value, .Rows(0).Item("LockedFromDate"))
                LockReleaseDate = IIf(IsDBNull(.Rows(0).Item("LockReleaseDate")), System.DBNull.Value, .Rows(0).Item("LockReleaseDate"))
                InvestmentDate = IIf(IsDBNull(.Rows(0).Item("InvestmentDate")), System.DBNull.Value, .Rows(0).Item("InvestmentDate"))
                StockType = IIf(IsDBNull(.Rows(0).Item("StockType")), 0, .Rows(0).Item("StockType"))
                FolioNo = IIf(IsDBNull(.Rows(0).Item("FolioNo")), "", .Rows(0).Item("FolioNo"))
                CorrOpr = IIf(IsDBNull(.Rows(0).Item("CorrOpr")), 0, .Rows(0).Item("CorrOpr"))
                CorrSpr = IIf(IsDBNull(.Rows(0).Item("CorrSpr")), 0, .Rows(0).Item("CorrSpr"))
                CorrAuthorised = IIf(IsDBNull(.Rows(0).Item("CorrAuthorised")), 0, .Rows(0).Item("CorrAuthorised"))
                CorrNode = IIf(IsDBNull(.Rows(0).Item("CorrNode")), 0, .Rows(0).Item("CorrNode"))
                Rate = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))
            End With

        Catch ex As Exception
            ' An empty rsMain, a missing column or a failed conversion all end up here and are
            ' wrapped with this method's name.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into rsMain row 0, mirroring FillProperties: numeric 0 and empty
    ''' strings become DBNull, so a ClientId of 0 is stored as null and reads back as 0. Status,
    ''' LockedIn and EntryDate are written as they are, and the three other dates are written only
    ''' when they pass IsDate. Requires rsMain to hold at least one row.
    ''' </summary>
    Private Sub FillRs()
        Try


            With rsMain

                .Rows(0).Item("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
                .Rows(0).Item("TerminalType") = IIf(TerminalType = 0, System.DBNull.Value, TerminalType)
                ' DataTable column lookup ignores case when there is no exact match, so
                ' "Branchcode" here and "rate" below reach the same columns that FillProperties
                ' reads as "BranchCode" and "Rate".
                .Rows(0).Item("Branchcode") = IIf(Branchcode = 0, System.DBNull.Value, Branchcode)
                .Rows(0).Item("DPID") = IIf(DPID = "", System.DBNull.Value, DPID)
                .Rows(0).Item("ClientId") = IIf(ClientId = 0, System.DBNull.Value, ClientId)
                .Rows(0).Item("Exchange") = IIf(Exchange = 0, System.DBNull.Value, Exchange)
                .Rows(0).Item("ScriptCode") = IIf(ScriptCode = "", System.DBNull.Value, ScriptCode)
                .Rows(0).Item("ISINNo") = IIf(ISINNo = "", System.DBNull.Value, ISINNo)
                .Rows(0).Item("NoOFShares") = IIf(NoOFShares = 0, System.DBNull.Value, NoOFShares)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("EntryOpr") = IIf(EntryOpr = 0, System.DBNull.Value, EntryOpr)
                .Rows(0).Item("EntrySpr") = IIf(EntrySpr = 0, System.DBNull.Value, EntrySpr)
                .Rows(0).Item("EntryDate") = EntryDate
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                .Rows(0).Item("LockedIn") = LockedIn
                .Rows(0).Item("LockedPeriod") = IIf(LockedPeriod = 0, System.DBNull.Value, LockedPeriod)
                ' IsDate(DBNull.Value) is False, so a cleared date keeps the loaded value on an
                ' existing row and the column's default on a newly added row.
                If IsDate(LockedFromDate) Then .Rows(0).Item("LockedFromDate") = LockedFromDate
                If IsDate(LockReleaseDate) Then .Rows(0).Item("LockReleaseDate") = LockReleaseDate
                If IsDate(InvestmentDate) Then .Rows(0).Item("InvestmentDate") = InvestmentDate
                .Rows(0).Item("StockType") = IIf(StockType = 0, System.DBNull.Value, StockType)
                .Rows(0).Item("FolioNo") = IIf(FolioNo = "", System.DBNull.Value, FolioNo)
                .Rows(0).Item("CorrOpr") = IIf(CorrOpr = 0, System.DBNull.Value, CorrOpr)
                .Rows(0).Item("CorrSpr") = IIf(CorrSpr = 0, System.DBNull.Value, CorrSpr)
                .Rows(0).Item("CorrAuthorised") = IIf(CorrAuthorised = 0, System.DBNull.Value, CorrAuthorised)
                .Rows(0).Item("CorrNode") = IIf(CorrNode = 0, System.DBNull.Value, CorrNode)
                .Rows(0).Item("rate") = IIf(Rate = 0, System.DBNull.Value, Rate)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Pass-through to the data class. The result is returned as-is and neither rsMain nor the
    ''' properties change.
    ''' </summary>
    Public Function GetList(ByVal mTerminalType As Integer, ByVal mDPId As String, ByVal mClientId As Double) As DataTable
        Dim rsData As DataTable
        Dim rsData1 As DataTable = New DataTable
        Dim iDataClass As dClientStockMaster

        Try
            iDataClass = New dClientStockMaster

            rsData = iDataClass.GetList(mTerminalType, mDPId, mClientId)
            GetList = rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsData1 = Nothing
            iDataClass = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data class returns a table with at least one row. rsMain is
    ''' replaced by whatever comes back even when the result is False, and the properties then keep
    ''' their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try


            Dim iDataClass As dClientStockMaster = New dClientStockMaster

            iDataClass = New dClientStockMaster
            ' The empty string is passed as the data class's second argument unchanged.
            rsMain = iDataClass.GetRecord(Auto, "")
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            iDataClass = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same load pattern as GetRecord, keyed by terminal type, DP id, client id and script code. On
    ''' success the first matching row fills the properties.
    ''' </summary>
    Public Function GetRecordByScriptCode(ByVal mTerminalType As Integer, ByVal mDPId As String, ByVal mClientId As Double, ByVal mScriptCode As String) As Boolean
        Try

            Dim iDataClass As dClientStockMaster = New dClientStockMaster

            iDataClass = New dClientStockMaster
            rsMain = iDataClass.GetRecordByScriptCode(mTerminalType, mDPId, mClientId, mScriptCode)
            GetRecordByScriptCode = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordByScriptCode = True
                End If
            End If
            iDataClass = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScriptCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For Insert, it fetches the key-0 record to obtain a table whose columns the new row takes,
    ''' appends a blank row, then writes the properties. For other modes, rsMain must already hold a
    ''' record loaded by GetRecord or GetRecordByScriptCode. Returns the data class's result, then
    ''' reloads the properties from row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim iDataClass As dClientStockMaster = New dClientStockMaster

        Try
            Dim OK As Boolean

            iDataClass = New dClientStockMaster

            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New System.Data.DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord replaces rsMain with the data class's table for key 0. If that table
                ' has rows, FillProperties overwrites the caller's property values from its first
                ' row, and FillRs later writes Rows(0). The appended row therefore receives the
                ' values only when this lookup comes back empty.
                GetRecord(0)
                Dim rowNew As DataRow
                rowNew = rsMain.NewRow
                rsMain.Rows.Add(rowNew)
            End If

            ' The row must be filled before the save, because the data class receives only the
            ' table, not the properties.
            FillRs()
            OK = iDataClass.InsertUpdateRecord(rsMain)

            ' Reads row 0 back, so the properties show what the data class left in that row, and
            ' numbers written as DBNull come back as 0.
            FillProperties()

            iDataClass = Nothing

            InsertUpdateRecord = OK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through listing by DP id and client id. Like GetList, it leaves rsMain and the
    ''' properties untouched.
    ''' </summary>
    Function GetClientStockList(ByVal pDPID As String, ByVal pClientID As Long) As DataTable
        Dim rsTrns As DataTable = Nothing
        Try
            rsTrns = New dClientStockMaster().GetClientStockList(pDPID, pClientID)
            Return rsTrns
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientStockList", gModuleName)
        End Try
    End Function
End Class
