' Holds one mutual fund transaction as properties and moves it to and from a DataTable supplied by
' dMutualFundTrans. GetRecord fetches the table into rsMain and copies its first row into the
' backing fields through FillProperties. InsertUpdateRecord runs the reverse path: FillRs writes
' the fields into row 0, the data layer saves the table, and FillProperties reads the row back.
' rsMain is the state shared by these calls, so an update needs an earlier GetRecord that found a
' row, while an insert builds its own row. Every failure is rethrown through LANVOVEXError with
' the method name and gModuleName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bMutualFundTrans
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so a wrapped error names this class as its
    ''' source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMutualFundTrans"


    ''' <summary>
    ''' Backing fields for the properties below; for most of them FillRs treats zero or an empty
    ''' string as no value and stores DBNull.
    ''' </summary>
    Private mvarAuto As Int32       'local copy
    ''' <summary>
    ''' The date fields are Object so they can hold DBNull.Value as well as a date.
    ''' </summary>
    Private mvarTrnDate As Object       'local copy
    Private mvarBranchCode As Int32     'local copy
    Private mvarTerminalType As Int16     'local copy
    Private mvarCRDR As Int16           'local copy
    Private mvarSDPID As String      'local copy
    Private mvarSClientId As Double          'local copy
    Private mvarOffMarket As Int16       'local copy
    Private mvarSettlementDate As Object    'local copy
    Private mvarSettlementNo As String   'local copy
    Private mvarFund As Int32       'local copy
    Private mvarScheme As Int32         'local copy
    Private mvarStatus As Int16          'local copy
    Private mvarEntryOpr As Int16      'local copy
    Private mvarEntrySpr As Int16      'local copy
    Private mvarAuthorised As Int16      'local copy
    Private mvarEntryNode As Int16    'local copy
    Private mvarEntryDate As Object       'local copy
    Private mvarParticulars As String
    Private mvarAmount As Double 'local copy
    Private mvarOrgDate As Object
    Private mvarRate As Double 'local copy
    Private mvarUnits As Double 'local copy
    Private mvarSUnits As Double

    ''' <summary>
    ''' Table last returned by the data layer; only row 0 is ever read or written, and it stays set
    ''' between calls so a save can reuse the row that was loaded.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Maps to the column "Auto"; a value of 0 is written to the table as DBNull.
    ''' </summary>
    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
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

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Fund() As Int32
        Get
            Fund = mvarFund
        End Get
        Set(ByVal Value As Int32)
            mvarFund = Value
        End Set
    End Property

    Public Property Scheme() As Int32
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal Value As Int32)
            mvarScheme = Value
        End Set
    End Property

    Public Property CRDR() As Int16
        Get
            CRDR = mvarCRDR
        End Get
        Set(ByVal Value As Int16)
            mvarCRDR = Value
        End Set
    End Property

    Public Property DPID() As String
        Get
            DPID = mvarSDPID
        End Get
        Set(ByVal Value As String)
            mvarSDPID = Value
        End Set
    End Property

    Public Property ClientId() As Double
        Get
            ClientId = mvarSClientId
        End Get
        Set(ByVal Value As Double)
            mvarSClientId = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Double)
            mvarAmount = Value
        End Set
    End Property


    Public Property OffMarket() As Int16
        Get
            OffMarket = mvarOffMarket
        End Get
        Set(ByVal Value As Int16)
            mvarOffMarket = Value
        End Set
    End Property

    Public Property SettlementDate() As Object
        Get
            SettlementDate = mvarSettlementDate
        End Get
        Set(ByVal Value As Object)
            mvarSettlementDate = Value
        End Set
    End Property

    Public Property SettlementNo() As String
        Get
            SettlementNo = mvarSettlementNo
        End Get
        Set(ByVal Value As String)
            mvarSettlementNo = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryOpr() As Int16
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Int16)
            mvarEntryOpr = Value
        End Set
    End Property


    Public Property EntrySpr() As Int16
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Int16)
            mvarEntrySpr = Value
        End Set
    End Property


    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property EntryNode() As Int16
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int16)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property OrgDate() As Object
        Get
            OrgDate = mvarOrgDate
        End Get
        Set(ByVal Value As Object)
            mvarOrgDate = Value
        End Set
    End Property

    Public Property Units() As Double
        Get
            Units = mvarUnits
        End Get
        Set(ByVal Value As Double)
            mvarUnits = Value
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
    Public Property SUnits() As Double
        Get
            SUnits = mvarSUnits
        End Get
        Set(ByVal Value As Double)
            mvarSUnits = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties; rsMain must hold at least one row, or the row
    ''' access throws and is rewrapped.
    ''' </summary>
    Private Sub FillProperties()
        Dim rTable As DataTable
        Try
            rTable = rsMain
            ' Numeric columns that are null become 0 and text columns become "", so FillRs can
            ' turn them back into DBNull; for example, a null Fund reads as 0 and is saved as null
            ' again.
            Auto_Renamed = IIf(IsDBNull(rTable.Rows(0)("Auto")) = True, 0, rTable.Rows(0)("Auto"))
            ' Date columns keep DBNull.Value rather than a default date, so an empty date stays
            ' empty through a round trip.
            TrnDate = IIf(IsDBNull(rTable.Rows(0)("TrnDate")) = True, DBNull.Value, rTable.Rows(0)("TrnDate"))
            BranchCode = IIf(IsDBNull(rTable.Rows(0)("BranchCode")) = True, 0, rTable.Rows(0)("BranchCode"))
            CRDR = IIf(IsDBNull(rTable.Rows(0)("CRDR")) = True, 0, rTable.Rows(0)("CRDR"))
            DPID = IIf(IsDBNull(rTable.Rows(0)("DPID")) = True, "", rTable.Rows(0)("DPID"))
            ClientId = IIf(IsDBNull(rTable.Rows(0)("ClientId")) = True, 0, rTable.Rows(0)("ClientId"))
            OffMarket = IIf(IsDBNull(rTable.Rows(0)("OffMarket")) = True, 0, rTable.Rows(0)("OffMarket"))
            SettlementDate = IIf(IsDBNull(rTable.Rows(0)("SettlementDate")) = True, DBNull.Value, rTable.Rows(0)("SettlementDate"))
            SettlementNo = IIf(IsDBNull(rTable.Rows(0)("SettlementNo")) = True, "", rTable.Rows(0)("SettlementNo"))
            Fund = IIf(IsDBNull(rTable.Rows(0)("Fund")) = True, 0, rTable.Rows(0)("Fund"))
            Scheme = IIf(IsDBNull(rTable.Rows(0)("Scheme")) = True, 0, rTable.Rows(0)("Scheme"))
            Status = IIf(IsDBNull(rTable.Rows(0)("Status")) = True, 0, rTable.Rows(0)("Status"))
            Amount = IIf(IsDBNull(rTable.Rows(0)("Amount")) = True, 0, rTable.Rows(0)("Amount"))
            EntryOpr = IIf(IsDBNull(rTable.Rows(0)("EntryOpr")) = True, 0, rTable.Rows(0)("EntryOpr"))
            EntrySpr = IIf(IsDBNull(rTable.Rows(0)("EntrySpr")) = True, 0, rTable.Rows(0)("EntrySpr"))
            Authorised = IIf(IsDBNull(rTable.Rows(0)("Authorised")) = True, 0, rTable.Rows(0)("Authorised"))
            EntryNode = IIf(IsDBNull(rTable.Rows(0)("EntryNode")) = True, 0, rTable.Rows(0)("EntryNode"))
            EntryDate = IIf(IsDBNull(rTable.Rows(0)("EntryDate")) = True, DBNull.Value, rTable.Rows(0)("EntryDate"))
            OrgDate = IIf(IsDBNull(rTable.Rows(0)("OrgDate")) = True, DBNull.Value, rTable.Rows(0)("OrgDate"))
            Units = IIf(IsDBNull(rTable.Rows(0)("Units")) = True, 0, rTable.Rows(0)("Units"))
            Rate = IIf(IsDBNull(rTable.Rows(0)("Rate")) = True, 0, rTable.Rows(0)("Rate"))
            SUnits = IIf(IsDBNull(rTable.Rows(0)("SUnits")) = True, 0, rTable.Rows(0)("SUnits"))
            ' Drops only the local reference; rsMain still holds the table.
            rTable = Nothing
        Catch e As Exception
            Throw LANVOVEXError(e, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: writes each property into row 0 of rsMain, which must already
    ''' exist before this is called.
    ''' </summary>
    Private Sub FillRs()
        Dim rTable As DataTable
        Try
            rTable = rsMain
            ' Zero is stored as DBNull; for example, a BranchCode of 15 is stored as 15 but 0
            ' becomes null.
            rTable.Rows(0)("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            ' TrnDate and EntryDate are written as they stand, so DBNull or a date set by the
            ' caller goes straight into the column.
            rTable.Rows(0)("TrnDate") = TrnDate
            rTable.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            rTable.Rows(0)("CRDR") = IIf(CRDR = 0, DBNull.Value, CRDR)
            rTable.Rows(0)("DPID") = IIf(DPID = "", DBNull.Value, DPID)
            rTable.Rows(0)("ClientId") = IIf(ClientId = 0, DBNull.Value, ClientId)
            rTable.Rows(0)("OffMarket") = IIf(OffMarket = 0, DBNull.Value, OffMarket)
            ' SettlementDate is written only when it is a valid date; otherwise the column keeps
            ' whatever value the row already held.
            If IsDate(SettlementDate) = True Then
                rTable.Rows(0)("SettlementDate") = SettlementDate
            End If
            rTable.Rows(0)("SettlementNo") = IIf(SettlementNo = "", DBNull.Value, SettlementNo)
            rTable.Rows(0)("Fund") = IIf(Fund = 0, DBNull.Value, Fund)
            rTable.Rows(0)("Scheme") = IIf(Scheme = 0, DBNull.Value, Scheme)
            ' Status, Amount, Units, Rate and SUnits skip the zero test, so 0 is stored as 0, and
            ' a null read earlier comes back as 0 instead of null.
            rTable.Rows(0)("Status") = Status
            rTable.Rows(0)("Amount") = Amount
            rTable.Rows(0)("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
            rTable.Rows(0)("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
            rTable.Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            rTable.Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            rTable.Rows(0)("EntryDate") = EntryDate
            ' Unlike the other dates, OrgDate is converted through GetDateForDB before it is
            ' stored.
            rTable.Rows(0)("OrgDate") = GetDateForDB(OrgDate)
            rTable.Rows(0)("Units") = Units
            rTable.Rows(0)("Rate") = Rate
            rTable.Rows(0)("SUnits") = SUnits
            rTable = Nothing
        Catch e As Exception
            Throw LANVOVEXError(e, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the given key and transaction date into rsMain and the properties, and
    ''' returns True only when a row came back.
    ''' </summary>
    Public Function GetRecord(ByVal [Auto] As Int32, ByVal mTrnDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim rsData As dMutualFundTrans
        Dim lRecordExist As Boolean
        Try
            rsData = New dMutualFundTrans
            ' rsMain is replaced even when the result is empty, so a failed lookup also discards
            ' the row an earlier call had loaded.
            rsMain = rsData.GetRecord([Auto], mTrnDate, "")
            lRecordExist = False
            ' When no row is found the properties keep their earlier values and only the return
            ' value shows the miss.
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                lRecordExist = True
            End If
            rsData = Nothing
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecord", gModuleName)
        End Try
        Return lRecordExist
    End Function

    ''' <summary>
    ''' Saves the current properties; in insert mode a new row is built, otherwise the row loaded by
    ''' GetRecord is overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim rsData As dMutualFundTrans
        Dim NewRow As DataRow
        Dim lResult As Boolean
        Try
            rsData = New dMutualFundTrans
            ''If rsMain is Nothing, Recreate Structure
            If UpdateMode = EnumClass.DataUpdateEnum.Insert And rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain with key 0 to get a table of the right structure; this relies on
                ' key 0 matching no row, since a returned row would run FillProperties and
                ' overwrite the caller's values before FillRs reads them.
                GetRecord(0, mvarTrnDate)
                ' The added row becomes row 0 only while the table is otherwise empty, and row 0
                ' is the one that FillRs writes.
                NewRow = rsMain.NewRow
                rsMain.Rows.Add(NewRow)
            End If
            FillRs()
            ' The whole table goes to the data layer, and its Boolean result is what this method
            ' returns.
            lResult = rsData.InsertUpdateRecord(rsMain)
            ' Rereads row 0 after the save so the properties reflect any values the data layer set
            ' in the row.
            FillProperties()
            rsData = Nothing
            Return lResult
        Catch e As Exception
            Throw LANVOVEXError(e, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Passes the filters straight to the data layer, with pAuthorised defaulting to 1 and pStatus
    ''' to 0, and returns its table as is.
    ''' </summary>
    Public Function GetAvailableFundForSell(ByVal pDPID As String, ByVal pClientId As Double, ByVal pFundCode As Integer, ByVal pSchemeCode As Integer, Optional ByVal pAuthorised As Integer = 1, Optional ByVal pStatus As Integer = 0) As DataTable
        Dim rData As dMutualFundTrans
        Dim rstemp As DataTable
        Try
            rData = New dMutualFundTrans
            ' The result is kept in a local variable and never assigned to rsMain, so this query
            ' leaves the loaded record and its properties unchanged.
            rstemp = rData.GetAvailableFundForSell(pDPID, pClientId, pFundCode, pSchemeCode, pAuthorised, pStatus)
            Return rstemp
        Catch e As Exception
            Throw LANVOVEXError(e, "GetAvailableFundForSell", gModuleName)
        End Try
    End Function

End Class
