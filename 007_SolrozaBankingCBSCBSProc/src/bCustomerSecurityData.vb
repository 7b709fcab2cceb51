' Holds one security data field of a customer's security credit line as typed properties and moves
' it to and from a DataTable supplied or saved by dCustomerSecurityData. GetRecord loads rsMain
' and copies row 0 into the properties. Callers then change properties and call
' InsertUpdateRecord, which copies them back into row 0 through FillRs and passes the table to the
' data layer. Most list methods are stateless pass-throughs that return Nothing for an empty
' result. Every method wraps any failure with LANVOVEXError, tagged with g_modName and its own
' label, and rethrows it.
Option Strict Off
Option Explicit On

Public Class bCustomerSecurityData
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError by every method here, together with the method's label.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustomerSecurityLine"

    '-------------------------------------------------------------------------------------------
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarSecurityCrLineNo As Short 'local copy
    Private mvarSerialNumber As Short 'Local Copy
    Private mvarSecurityBaseCode As Short 'local copy
    Private mvarSecurityCode As Short 'local copy
    Private mvarFieldNumber As Short 'local copy
    Private mvarCaption As String 'local copy
    Private mvarValueV As String 'local copy
    ''' <summary>
    ''' Zero and null are the same value here: FillRs writes 0 as DBNull, and FillProperties reads
    ''' DBNull back as 0.
    ''' </summary>
    Private mvarValueN As Decimal 'local copy
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value, which FillProperties stores for a null date
    ''' column. FillRs sends both DBNull and Nothing to the database as null.
    ''' </summary>
    Private mvarValueD As Object 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarSecurityType As Short 'local copy

    '-------------------------------------------------------------------------------------------

    Private rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property SecurityCrLineNo() As Short
        Get
            SecurityCrLineNo = mvarSecurityCrLineNo
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCrLineNo = Value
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

    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCode = Value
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

    Public Property SecurityType() As Short
        Get
            SecurityType = mvarSecurityType
        End Get
        Set(ByVal Value As Short)
            mvarSecurityType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. It assumes the table has at least one row, which
    ''' GetRecord checks before calling it, and every column named here must exist in the table or
    ''' the lookup throws.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Null columns become 0 or "" so the typed properties never hold DBNull. With
                ' Option Strict Off the column value is converted at run time, so a value outside
                ' the Short range for a Short property throws and is rethrown through LANVOVEXError.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                SecurityCrLineNo = IIf(IsDBNull(.Rows(0).Item("SecurityCrLineNo")), 0, .Rows(0).Item("SecurityCrLineNo"))
                SerialNumber = IIf(IsDBNull(.Rows(0).Item("SerialNumber")), 0, .Rows(0).Item("SerialNumber"))
                SecurityBaseCode = IIf(IsDBNull(.Rows(0).Item("SecurityBaseCode")), 0, .Rows(0).Item("SecurityBaseCode"))
                SecurityCode = IIf(IsDBNull(.Rows(0).Item("SecurityCode")), 0, .Rows(0).Item("SecurityCode"))
                FieldNumber = IIf(IsDBNull(.Rows(0).Item("FieldNumber")), 0, .Rows(0).Item("FieldNumber"))
                Caption = IIf(IsDBNull(.Rows(0).Item("Caption")), "", .Rows(0).Item("Caption"))
                ValueV = IIf(IsDBNull(.Rows(0).Item("ValueV")), "", .Rows(0).Item("ValueV"))
                ValueN = IIf(IsDBNull(.Rows(0).Item("ValueN")), 0, .Rows(0).Item("ValueN"))
                ' Unlike the other columns, a null date stays DBNull.Value instead of becoming a
                ' default, so callers must test ValueD with IsDBNull before converting it.
                ValueD = IIf(IsDBNull(.Rows(0).Item("ValueD")), DBNull.Value, .Rows(0).Item("ValueD"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                SecurityType = IIf(IsDBNull(.Rows(0).Item("SecurityType")), 0, .Rows(0).Item("SecurityType"))
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain, which must already
    ''' exist. Being private, it is called only from InsertUpdateRecord, after a load or an added
    ''' row.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("CustNo") = CustNo
                .Rows(0).Item("SecurityCrLineNo") = SecurityCrLineNo
                .Rows(0).Item("SerialNumber") = SerialNumber
                ' Zero codes, empty strings and zero amounts are stored as null. For example,
                ' SecurityCode 0 goes out as DBNull, and FillProperties turns it back into 0 on
                ' the next load. The key columns above, and FieldNumber, Status and SecurityType,
                ' keep a literal 0.
                .Rows(0).Item("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
                .Rows(0).Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
                .Rows(0).Item("FieldNumber") = FieldNumber
                .Rows(0).Item("Caption") = IIf(Caption = "", DBNull.Value, Caption)
                .Rows(0).Item("ValueV") = IIf(ValueV = "", DBNull.Value, ValueV)
                .Rows(0).Item("ValueN") = IIf(ValueN = 0, DBNull.Value, ValueN)
                ' IsNothing is False for DBNull.Value, but that value is written as null anyway,
                ' so a ValueD never set (Nothing) and one read as null both end up null.
                .Rows(0).Item("ValueD") = IIf(IsNothing(ValueD), DBNull.Value, ValueD)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("SecurityType") = SecurityType
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the matching row into rsMain and fills the properties. Returns True on a hit and the
    ''' Boolean default False when no row comes back; in that case the properties are unchanged, but
    ''' rsMain is replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(pCustNo As Integer, pSecLineNo As Short, pSrNo As Short, pFldNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsMain = rsData.GetRecord(pCustNo, pSecLineNo, pSrNo, pFldNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            rsData = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. Update mode expects rsMain to hold the row from an earlier
    ''' successful GetRecord, since FillRs writes to Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            ' Insert mode refetches with serial and field 0, so rsMain becomes a table with the
            ' data layer's column layout; NewRow below then builds a row with those columns.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(CustNo, SecurityCrLineNo, 0, 0, Nothing)
            End If
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The new row is appended to the table. FillRs fills Rows(0), which is this row
                ' when the refetch returned no rows.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' The result is the data layer's success flag for the table as submitted.
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            rsData = Nothing
            If InsertUpdateRecord Then
            End If
            Exit Function
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list for the customer and security line, or Nothing instead of an
    ''' empty table, so callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetList(pCustNo As Integer, pSecLineNo As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetList(pCustNo, pSecLineNo)
            If rsLocal.Rows.Count <> 0 Then
                GetList = rsLocal
                Exit Function
            End If
            GetList = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetList, narrowed by serial number.
    ''' </summary>
    Public Function GetList_SerialNo(pCustNo As Integer, pSecLineNo As Short, pSerialNumber As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetList_SerialNo(pCustNo, pSecLineNo, pSerialNumber)
            If rsLocal.Rows.Count <> 0 Then
                GetList_SerialNo = rsLocal
                Exit Function
            End If
            GetList_SerialNo = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList_SerialNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Display list for the customer and security line; an empty result becomes Nothing.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(pCustNo As Integer, pSecLineNo As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetSecurityDataListForDisplay(pCustNo, pSecLineNo)
            If rsLocal.Rows.Count <> 0 Then
                GetSecurityDataListForDisplay = rsLocal
                Exit Function
            End If
            GetSecurityDataListForDisplay = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetSecurityDataListForDisplay", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Calls the data layer's ForAdd variant, with the same empty-to-Nothing rule.
    ''' </summary>
    Public Function GetSecurityDataListForDisplayAdd(pCustNo As Integer, pSecLineNo As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetSecurityDataListForDisplayForAdd(pCustNo, pSecLineNo)
            If rsLocal.Rows.Count <> 0 Then
                GetSecurityDataListForDisplayAdd = rsLocal
                Exit Function
            End If
            GetSecurityDataListForDisplayAdd = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetSecurityDataListForDisplayForAdd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Serial-specific list, with an empty result returned as Nothing.
    ''' </summary>
    Public Function GetSecurityDataList(pCustNo As Integer, pSecLineNo As Short, pSerialNo As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetSecurityDataList(pCustNo, pSecLineNo, pSerialNo)
            If rsLocal.Rows.Count <> 0 Then
                GetSecurityDataList = rsLocal
                Exit Function
            End If
            GetSecurityDataList = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetSecurityDataList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table as it is, without the empty-to-Nothing step the other list
    ''' methods apply, so an empty table reaches the caller unchanged.
    ''' </summary>
    Public Function GetSecurityDataListForLien(pCustNo As Integer, pSecLineNo As Short, pSerialNo As Short) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Try
            Return rsData.GetSecurityDataListForLien(pCustNo, pSecLineNo, pSerialNo)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetSecurityDataList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Takes only the customer number, with no security line filter, and returns Nothing when the
    ''' result is empty.
    ''' </summary>
    Public Function GetSecurityDataListForDisplayForBG(pCustNo As Integer) As DataTable
        Dim rsData As New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
        Dim rsLocal As New DataTable
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dCustomerSecurityData
            rsLocal = rsData.GetSecurityDataListForDisplayForBG(pCustNo)
            If rsLocal.Rows.Count <> 0 Then
                GetSecurityDataListForDisplayForBG = rsLocal
                Exit Function
            End If
            GetSecurityDataListForDisplayForBG = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetSecurityDataListForDisplayForBG", g_modName)
        End Try
    End Function

End Class
