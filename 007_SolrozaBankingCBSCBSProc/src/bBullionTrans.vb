' Holds one bullion transaction record as properties and moves it between those properties and a
' DataTable row that is fetched and saved through dBullionTrans. GetRecord loads the table into
' rsMain and copies its first row into the properties. InsertUpdateRecord copies the properties
' back into that row with FillRs, hands the table to the data layer, then re-reads the row. Zero,
' empty-string and null values are folded together in both directions, so the properties hold 0 or
' "" where the table holds DBNull. GetStockValue passes its arguments straight to the data layer
' and does not touch rsMain.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bBullionTrans : Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBullionTrans"
    Private mvarAuto As Integer        'local copy
    Private mvarTrnDate As Object        'local copy
    Private mvarBranchCode As Integer        'local copy
    Private mvarTerminalType As Short        'local copy
    Private mvarCRDR As Short
    Private mvarSDPID As String        'local copy
    Private mvarSClientId As Double   'local copy
    Private mvarOffMarket As Short        'local copy
    Private mvarSettlementDate As Object        'local copy
    Private mvarSettlementNo As String        'local copy
    Private mvarBDPId As String        'local copy
    Private mvarBClientID As Double        'local copy
    Private mvarBatchId As Double ' local copy
    Private mvarStatus As Short        'local copy
    Private mvarEntryOpr As Short        'local copy
    Private mvarEntrySpr As Short        'local copy
    Private mvarAuthorised As Short        'local copy
    Private mvarEntryNode As Short        'local copy
    Private mvarEntryDate As Object        'local copy
    Private mvarType As Short
    ''' <summary>
    ''' Table shared by the load and save methods. FillProperties and FillRs only ever read or write
    ''' Rows(0), so it must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable   'local copy
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property CRDR() As Short
        Get
            CRDR = mvarCRDR
        End Get
        Set(ByVal value As Short)
            mvarCRDR = value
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

    ''' <summary>
    ''' Backed by mvarSettlementDate and mapped to the PurchaseDate column. FillRs does not write a
    ''' non-date value here back to the row.
    ''' </summary>
    Public Property PurchaseDate() As Object
        Get
            PurchaseDate = mvarSettlementDate
        End Get
        Set(ByVal value As Object)
            mvarSettlementDate = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarBClientID and mapped to the Quantity column.
    ''' </summary>
    Public Property Qty() As Double
        Get
            Qty = mvarBClientID
        End Get
        Set(ByVal Value As Double)
            mvarBClientID = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarBatchId and mapped to the Rate column.
    ''' </summary>
    Public Property Rate() As Double
        Get
            Rate = mvarBatchId
        End Get
        Set(ByVal Value As Double)
            mvarBatchId = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Short)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal value As Short)
            mvarEntrySpr = value
        End Set
    End Property
    Public Property Type() As Short
        Get
            Type = mvarType
        End Get
        Set(ByVal value As Short)
            mvarType = value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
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

    ''' <summary>
    ''' Copies Rows(0) into the properties. DBNull becomes 0 for numbers and "" for DPID, while the
    ''' three date properties keep DBNull.Value. IIf evaluates both branches and returns Object,
    ''' which Option Strict Off converts implicitly. A value outside a property's range, such as
    ''' 40000 for a Short, raises an error that is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                CRDR = IIf(IsDBNull(.Rows(0)("CRDR")), 0, .Rows(0)("CRDR"))
                DPID = IIf(IsDBNull(.Rows(0)("DPID")), "", .Rows(0)("DPID"))
                ClientId = IIf(IsDBNull(.Rows(0)("ClientId")), 0, .Rows(0)("ClientId"))
                PurchaseDate = IIf(IsDBNull(.Rows(0)("PurchaseDate")), DBNull.Value, .Rows(0)("PurchaseDate"))
                Qty = IIf(IsDBNull(.Rows(0)("Quantity")), 0, .Rows(0)("Quantity"))
                Rate = IIf(IsDBNull(.Rows(0)("Rate")), 0, .Rows(0)("Rate"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                EntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                EntrySpr = IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, .Rows(0)("EntrySpr"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
                Type = IIf(IsDBNull(.Rows(0)("Type")), 0, .Rows(0)("Type"))
            End With
        Catch ex As Exception
            ' Each non-property method in the class wraps its error through LANVOVEXError with the
            ' method and module name and rethrows the result.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses FillProperties: zero or empty properties are stored as DBNull, so Qty = 0 writes
    ''' DBNull to Quantity and later reads back as 0. Status is written as is, so a Status of 0 is
    ''' stored as 0 rather than null. TrnDate and EntryDate are written unconverted.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("CRDR") = IIf(CRDR = 0, DBNull.Value, CRDR)
                .Rows(0)("DPID") = IIf(DPID = "", DBNull.Value, DPID)
                .Rows(0)("ClientId") = IIf(ClientId = 0, DBNull.Value, ClientId)
                .Rows(0)("Type") = IIf(Type = 0, DBNull.Value, Type)
                ' When PurchaseDate is DBNull or not a date, the column is left untouched and
                ' keeps whatever the row already held.
                If IsDate(PurchaseDate) Then
                    .Rows(0)("PurchaseDate") = PurchaseDate
                End If
                .Rows(0)("Quantity") = IIf(Qty = 0, DBNull.Value, Qty)
                ' DataRow lookup by column name ignores case unless two columns differ only in
                ' case, so "rate" reaches the Rate column that FillProperties reads.
                .Rows(0)("rate") = IIf(Rate = 0, DBNull.Value, Rate)
                .Rows(0)("Status") = Status
                .Rows(0)("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
                .Rows(0)("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("EntryDate") = EntryDate
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives a non-empty table, and the properties then
    ''' mirror its first row. On Nothing or zero rows it returns False and leaves the properties as
    ''' they were, but rsMain is still replaced by the result. The third argument passed to
    ''' dBullionTrans.GetRecord is always an empty string.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, ByVal mTrnDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim rsTemp As dBullionTrans
        Try
            rsTemp = New dBullionTrans
            rsMain = rsTemp.GetRecord(Auto, mTrnDate, "")
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' On Insert, the table is first loaded through GetRecord with Auto 0 and the current TrnDate,
    ''' and a new blank row is appended. In any other mode the rsMain already loaded is reused, so
    ''' GetRecord must have been called first. The result is whatever
    ''' dBullionTrans.InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As New dBullionTrans
        Try
            rsTemp = New dBullionTrans
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, mvarTrnDate)
                Dim rw As DataRow
                rw = rsMain.NewRow
                rsMain.Rows.Add(rw)
            End If
            FillRs()
            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
            ' Re-reads Rows(0) after the save so the properties reflect any value the data layer
            ' left in the row.
            FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the given DPID, client and type straight to the data layer, independent of this
    ''' object's properties and of rsMain.
    ''' </summary>
    Public Function GetStockValue(ByVal pDPID As String, ByVal pClientId As Double, ByVal pType As Short) As Double
        Dim rsTemp As New dBullionTrans
        Try
            rsTemp = New dBullionTrans
            GetStockValue = rsTemp.GetStockValue(pDPID, pClientId, pType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
