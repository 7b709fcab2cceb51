' Holds one security detail row (security id, base code, field number, serial number, caption and
' a text, numeric or date value) and moves it between its properties and a DataTable from
' dSecurityMastDet. GetRecord loads the table into rsMain and copies its first row into the
' properties through FillProperties. InsertUpdateRecord loads the table when needed, adds a row
' for an insert, copies the properties back through FillRs and hands the whole table to the data
' layer. Most list and serial-number methods return what a new dSecurityMastDet gives them, and
' two of them turn an empty table into Nothing.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSecurityMastDet
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

#Region " Module Constants "
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityMastDet"
#End Region
#Region " Variable Declarations "
    Private mvarSecurityBaseCode As Short
    Private mvarFieldNumber As Short
    Private mvarCaption As String
    Private mvarValueV As String
    Private mvarValueN As Decimal
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull, which FillProperties stores here when the
    ''' column is null.
    ''' </summary>
    Private mvarValueD As Object
    Private mvarStatus As Short
    Private mvarSecurityId As Short
    Private mvarSerialNumber As Short
    Public InsuranceObj As bInsuranceDetails
#End Region
#Region " Properties "
    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property
    Public Property FieldNumber() As Short
        Get
            FieldNumber = mvarFieldNumber
        End Get
        Set(ByVal Value As Short)
            mvarFieldNumber = Value
        End Set
    End Property
    Public Property SerialNumber() As Short
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal Value As Short)
            mvarSerialNumber = Value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property
    Public Property ValueV() As String
        Get
            ValueV = mvarValueV
        End Get
        Set(ByVal Value As String)
            mvarValueV = Value
        End Set
    End Property
    Public Property ValueN() As Decimal
        Get
            ValueN = mvarValueN
        End Get
        Set(ByVal Value As Decimal)
            mvarValueN = Value
        End Set
    End Property
    Public Property ValueD() As Object
        Get
            ValueD = mvarValueD
        End Get
        Set(ByVal Value As Object)
            mvarValueD = Value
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
    Public Property SecurityId() As Short
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal Value As Short)
            mvarSecurityId = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' rsMain and dr are shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; the
    ''' table loaded by GetRecord stays here so that a later update reuses its row 0.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Reads only row 0 of rsMain, so GetRecord must have found at least one row first; null
    ''' numbers become 0, null text becomes an empty string and a null date stays DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            SecurityId = IIf(IsDBNull(dr("SecurityId")), 0, dr("SecurityId"))
            SecurityBaseCode = IIf(IsDBNull(dr("SecurityBaseCode")), 0, dr("SecurityBaseCode"))
            FieldNumber = IIf(IsDBNull(dr("FieldNumber")), 0, dr("FieldNumber"))
            SerialNumber = IIf(IsDBNull(dr("SerialNumber")), 0, dr("SerialNumber"))
            Caption = IIf(IsDBNull(dr("Caption")), "", dr("Caption"))
            ValueV = IIf(IsDBNull(dr("ValueV")), "", dr("ValueV"))
            ValueN = IIf(IsDBNull(dr("ValueN")), 0, dr("ValueN"))
            ValueD = IIf(IsDBNull(dr("ValueD")), DBNull.Value, dr("ValueD"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: 0 and empty strings are written as DBNull, so a stored null reads
    ''' back as the same 0 or empty string. SecurityId and Status are written as they are, even when
    ''' 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("SecurityId") = SecurityId
            dr("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            dr("FieldNumber") = IIf(FieldNumber = 0, DBNull.Value, FieldNumber)
            dr("SerialNumber") = IIf(SerialNumber = 0, DBNull.Value, SerialNumber)
            dr("Caption") = IIf(Caption = "", DBNull.Value, Caption)
            dr("ValueV") = IIf(ValueV = "", DBNull.Value, ValueV)
            dr("ValueN") = IIf(ValueN = 0, DBNull.Value, ValueN)
            ' The date is written as DBNull whenever IsDateNull reports ValueD as empty.
            dr("ValueD") = IIf(IsDateNull(ValueD), DBNull.Value, ValueD)
            dr("Status") = Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer found a row; otherwise the function falls through to
    ''' the Boolean default False, and rsMain keeps the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pSecurityId As Integer, ByVal pSecBaseCode As Short, ByVal pFieldNumber As Short, ByVal pSerialNumber As Short) As Boolean
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            rsMain = objData.GetRecord(pSecurityId, pSecBaseCode, pFieldNumber, pSerialNumber)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim Cnt As Integer
            Dim CustId As Integer
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            Dim blnResult As Boolean
            ' The table is loaded with the current key properties when nothing has been loaded yet
            ' or when an insert is requested, so that rsMain holds a table before a row is added
            ' to it.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(SecurityId, SecurityBaseCode, FieldNumber, SerialNumber)
            End If
            ' Insert appends a blank row to rsMain; any other mode reuses row 0, so an update
            ' expects an earlier successful GetRecord.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            ' FillRs writes the property values into row 0 of rsMain before the whole table is
            ' passed to the data layer.
            FillRs()
            blnResult = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If blnResult Then

            End If
            ' The result is the data layer's Boolean, passed back unchanged.
            InsertUpdateRecord = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal pSecurityId As Short) As DataTable
        Try
            Dim rsList As DataTable = New DataTable
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            If rsList.Rows.Count <> 0 Then
                Return rsList
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Turns an empty result into Nothing, so callers must test for Nothing rather than for zero
    ''' rows.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pSecurityId As Short, ByVal pSerialNumber As Short) As DataTable
        Try
            Dim rsList As DataTable
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            rsList = objData.GetList_SerialNo(pSecurityId, pSerialNumber)
            If rsList.Rows.Count > 0 Then
                Return rsList
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table as it is, so an empty result stays an empty table, unlike in
    ''' GetList_SerialNo.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim rsList As DataTable = New DataTable
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet

            rsList = objData.GetSecurityDataListForDisplay(pAcNo, pLimitNumber)

            GetSecurityDataListForDisplay = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through as GetSecurityDataListForDisplay, whereas the overload that also takes a
    ''' serial number turns an empty result into Nothing.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Short) As DataTable
        Try
            Dim rsList As DataTable = New DataTable
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            rsList = objData.GetSecurityDataList(pSecurityId)
            GetSecurityDataList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function
    Public Function GetSecurityDataList(ByVal pSecurityId As Short, ByVal pSerialNo As Short) As DataTable
        Try
            Dim rsList As DataTable
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            rsList = objData.GetSecurityDataList(pSecurityId, pSerialNo)
            If rsList.Rows.Count > 0 Then
                Return rsList
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer and returns its number unchanged.
    ''' </summary>
    Public Function GetNextSerialNumber(ByVal pSecurityId As Short) As Integer
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dSecurityMastDet
            Return objData.GetNextSerialNumber(pSecurityId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName)
        End Try
    End Function
End Class
