' Holds one currency rate pattern mapping record, found by Type and RefNo, as properties backed by
' the DataTable dtMain. GetRecord loads dtMain from dCurrencyRatePatternMapping and copies its
' first row into the fields with FillProperties; it also takes RefName and the detail table from
' the data object. InsertUpdateRecord fills a new row or the loaded row with FillRs and sends all
' of dtMain back. Zero and DBNull stand for each other across the two copies, so an empty column
' becomes 0 and is written back as DBNull. GetPatternData and GetCashierData are lookups passed
' straight to the data object.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Web.HttpContext
Public Class bCurrencyRatePatternMapping
    Inherits BusinessCommon
    Private Const TableName As String = "FCurrencyRatePatternMapping"
    Private Const gModuleName As String = "Currency Rate Pattern Mapping"
    ''' <summary>
    ''' Starts as an empty table with no columns and gains the record's columns only when GetRecord
    ''' loads it. An insert before any GetRecord therefore fails when FillRs sets the first column.
    ''' </summary>
    Private dtMain As New DataTable
    Private _AutoId As Integer
    Private _Type As Integer
    Private _RefNo As Long
    Private _RefName As String
    Private _PatternCode As Integer
    Private _PatternName As String
    Private _Status As Integer
    Private _AuthoInd As Integer
    Private _OprUserId As Integer
    ''' <summary>
    ''' Untyped so it can hold either a date from the table or the empty string that FillProperties
    ''' uses for DBNull.
    ''' </summary>
    Private _OprRunDate
    Private _TerminalId As Integer
    Private _SupUserID As Integer
    Private _SupRunDate
    Private _AuthoTerminalId As Integer
    Private _dtDetail As DataTable
    Public pErrorMessage As String
    ''' <summary>
    ''' Set only by GetRecord from the data object's detail table, and cleared to Nothing when no
    ''' record is found.
    ''' </summary>
    Public Property dtDetail() As DataTable
        Get
            Return _dtDetail
        End Get
        Set(ByVal value As DataTable)
            _dtDetail = value
        End Set
    End Property
    Public Property AutoId() As Integer
        Get
            Return _AutoId
        End Get
        Set(ByVal value As Integer)
            _AutoId = value
        End Set
    End Property
    Public Property Type() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal value As Integer)
            _Type = value
        End Set
    End Property
    Public Property RefNo() As Long
        Get
            Return _RefNo
        End Get
        Set(ByVal value As Long)
            _RefNo = value
        End Set
    End Property
    Public Property RefName() As String
        Get
            Return _RefName
        End Get
        Set(ByVal value As String)
            _RefName = value
        End Set
    End Property
    Public Property PatternCode() As Integer
        Get
            Return _PatternCode
        End Get
        Set(ByVal value As Integer)
            _PatternCode = value
        End Set
    End Property
    Public Property PatternName() As String
        Get
            Return _PatternName
        End Get
        Set(ByVal value As String)
            _PatternName = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return _Status
        End Get
        Set(ByVal value As Integer)
            _Status = value
        End Set
    End Property
    Public Property AuthoInd() As Integer
        Get
            Return _AuthoInd
        End Get
        Set(ByVal value As Integer)
            _AuthoInd = value
        End Set
    End Property
    Public Property OprUserId() As Integer
        Get
            Return _OprUserId
        End Get
        Set(ByVal value As Integer)
            _OprUserId = value
        End Set
    End Property
    Public Property OprRunDate()
        Get
            Return _OprRunDate
        End Get
        Set(ByVal value)
            _OprRunDate = value
        End Set
    End Property
    Public Property TerminalId() As Integer
        Get
            Return _TerminalId
        End Get
        Set(ByVal value As Integer)
            _TerminalId = value
        End Set
    End Property
    Public Property SupUserID() As Integer
        Get
            Return _SupUserID
        End Get
        Set(ByVal value As Integer)
            _SupUserID = value
        End Set
    End Property
    Public Property SupRunDate()
        Get
            Return _SupRunDate
        End Get
        Set(ByVal value)
            _SupRunDate = value
        End Set
    End Property
    Public Property AuthoTerminalId() As Integer
        Get
            Return _AuthoTerminalId
        End Get
        Set(ByVal value As Integer)
            _AuthoTerminalId = value
        End Set
    End Property
    ''' <summary>
    ''' IsNumeric is False for DBNull and for non-numeric text, so either becomes 0. The two date
    ''' columns use an empty string for DBNull instead. RefName and PatternName are not read here.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With dtMain
                _Type = IIf(IsNumeric(.Rows(0).Item("Type")) = False, 0, .Rows(0).Item("Type"))
                _AutoId = IIf(IsNumeric(.Rows(0).Item("AutoId")) = False, 0, .Rows(0).Item("AutoId"))
                _RefNo = IIf(IsNumeric(.Rows(0).Item("RefNo")) = False, 0, .Rows(0).Item("RefNo"))
                _PatternCode = IIf(IsNumeric(.Rows(0).Item("PatternCode")) = False, 0, .Rows(0).Item("PatternCode"))
                _Status = IIf(IsNumeric(.Rows(0).Item("Status")) = False, 0, .Rows(0).Item("Status"))
                _AuthoInd = IIf(IsNumeric(.Rows(0).Item("AuthoInd")) = False, 0, .Rows(0).Item("AuthoInd"))
                _OprUserId = IIf(IsNumeric(.Rows(0).Item("OprUserId")) = False, 0, .Rows(0).Item("OprUserId"))
                _OprRunDate = IIf(IsDBNull(.Rows(0).Item("OprRunDate")), "", .Rows(0).Item("OprRunDate"))
                _TerminalId = IIf(IsNumeric(.Rows(0).Item("TerminalId")) = False, 0, .Rows(0).Item("TerminalId"))
                _SupUserID = IIf(IsNumeric(.Rows(0).Item("SupUserID")) = False, 0, .Rows(0).Item("SupUserID"))
                _SupRunDate = IIf(IsDBNull(.Rows(0).Item("SupRunDate")), "", .Rows(0).Item("SupRunDate"))
                ' The column is named AuthTerminalId while the field is _AuthoTerminalId; FillRs
                ' writes to the same column name.
                _AuthoTerminalId = IIf(IsNumeric(.Rows(0).Item("AuthTerminalId")) = False, 0, .Rows(0).Item("AuthTerminalId"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Every zero numeric field is written as DBNull, so a Status of 0 is stored as DBNull rather
    ''' than 0. A date field that IsDate rejects, such as the empty string set by FillProperties, is
    ''' also written as DBNull.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)
        Try
            dr.Item("Type") = IIf(_Type = 0, DBNull.Value, _Type)
            dr.Item("AutoId") = IIf(_AutoId = 0, DBNull.Value, _AutoId)
            dr.Item("RefNo") = IIf(_RefNo = 0, DBNull.Value, _RefNo)
            dr.Item("PatternCode") = IIf(_PatternCode = 0, DBNull.Value, _PatternCode)
            dr.Item("Status") = IIf(_Status = 0, DBNull.Value, _Status)
            dr.Item("AuthoInd") = IIf(_AuthoInd = 0, DBNull.Value, _AuthoInd)
            dr.Item("OprUserId") = IIf(_OprUserId = 0, DBNull.Value, _OprUserId)
            dr.Item("OprRunDate") = IIf(IsDate(_OprRunDate) = False, DBNull.Value, _OprRunDate)
            dr.Item("TerminalId") = IIf(_TerminalId = 0, DBNull.Value, _TerminalId)
            dr.Item("SupUserID") = IIf(_SupUserID = 0, DBNull.Value, _SupUserID)
            dr.Item("SupRunDate") = IIf(IsDate(_SupRunDate) = False, DBNull.Value, _SupRunDate)
            dr.Item("AuthTerminalId") = IIf(_AuthoTerminalId = 0, DBNull.Value, _AuthoTerminalId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lCurrencyData As New dCurrencyRatePatternMapping
        Dim dr As DataRow
        Dim lResult As Boolean
        Try
            dr = Nothing
            ' Insert builds a row from dtMain's schema. Any row already loaded stays in the table
            ' and is sent along with it.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                dr = dtMain.NewRow
            Else
                ' If no row is loaded, this throws, and the error comes back wrapped by LANVOVEXError.
                dr = dtMain.Rows(0)
            End If
            FillRs(dr)
            ' The new row is filled before it is added, so it joins dtMain already holding its
            ' values.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then dtMain.Rows.Add(dr)
            lCurrencyData = New dCurrencyRatePatternMapping
            ' The whole table is passed, not just dr, and the Boolean result comes straight from
            ' the data object.
            lResult = lCurrencyData.InsertUpdateRecord(dtMain)
            Return lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lCurrencyData = Nothing
        End Try
    End Function
    Public Function GetRecord(ByVal pType As Integer, ByVal pRefNo As Long) As Boolean
        Dim lCurrencyData As New dCurrencyRatePatternMapping
        Try
            lCurrencyData = New dCurrencyRatePatternMapping
            dtMain = lCurrencyData.GetRecord(pType, pRefNo)
            ' A Nothing result and an empty table are both treated as not found.
            If dtMain IsNot Nothing AndAlso dtMain.Rows.Count > 0 Then
                FillProperties()
                ' RefName and the detail table come from the data object's own properties after
                ' its GetRecord call, not from dtMain.
                RefName = lCurrencyData.RefName
                dtDetail = lCurrencyData.dtdetail
                Return True
            Else
                ' On a miss only RefName and dtDetail are cleared. The other properties keep their
                ' earlier values, and dtMain keeps whatever the data object returned.
                RefName = ""
                dtDetail = Nothing
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lCurrencyData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's pattern table unchanged.
    ''' </summary>
    Public Function GetPatternData() As DataTable
        Dim lCurrencyData As New dCurrencyRatePatternMapping
        Try
            lCurrencyData = New dCurrencyRatePatternMapping
            Return lCurrencyData.GetPatternData()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternData", gModuleName)
        Finally
            lCurrencyData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pBranchCode is forwarded as given, and the returned table is not checked for Nothing or for
    ''' rows.
    ''' </summary>
    Public Function GetCashierData(ByVal pBranchCode As Integer) As DataTable
        Dim lCurrencyData As New dCurrencyRatePatternMapping
        Try
            lCurrencyData = New dCurrencyRatePatternMapping
            Return lCurrencyData.GetCashierData(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierData", gModuleName)
        Finally
            lCurrencyData = Nothing
        End Try
    End Function
End Class
