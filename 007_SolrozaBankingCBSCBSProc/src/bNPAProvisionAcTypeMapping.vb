' Holds one row that maps an NPA code, account type and provision account type to a currency and
' to provision and expense account numbers. The row's values are kept as properties backed by a
' cached DataTable. GetRecord fetches rows through the data-layer class of the same name and
' copies the first row into the properties. InsertUpdateRecord writes the properties back into
' that cached table and hands the table to the data layer. Both methods share rsMain, so an update
' saves over whichever row the last GetRecord loaded.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bNPAProvisionAcTypeMapping
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bNPAProvisionAcTypeMapping"

#Region "Properites Declaration"

    Private mvarAuto As Integer

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Integer but only ever assigned through the Short setter, so the CShort in the getter
    ''' always receives a value that fits.
    ''' </summary>
    Private mvarNPACode As Integer

    Public Property NPACode() As Short
        Get
            NPACode = CShort(mvarNPACode)
        End Get
        Set(ByVal value As Short)
            mvarNPACode = value
        End Set
    End Property

    Private mvarCurrCode As String

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrCode
        End Get
        Set(ByVal value As String)
            mvarCurrCode = value
        End Set
    End Property

    Private mvarAcType As Integer

    Public Property AcType() As Integer
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal value As Integer)
            mvarAcType = value
        End Set
    End Property


    Private mvarProvisionAcType As Integer

    Public Property ProvisionAcType() As Integer
        Get
            ProvisionAcType = mvarProvisionAcType
        End Get
        Set(ByVal value As Integer)
            mvarProvisionAcType = value
        End Set
    End Property

    Private mvarNPAProvisionAcNo As Long

    Public Property NPAProvisionAcNo() As Long
        Get
            NPAProvisionAcNo = mvarNPAProvisionAcNo
        End Get
        Set(ByVal value As Long)
            mvarNPAProvisionAcNo = value
        End Set
    End Property

    Private mvarNPAExpenseAcNo As Long

    Public Property NPAExpenseAcNo() As Long
        Get
            NPAExpenseAcNo = mvarNPAExpenseAcNo
        End Get
        Set(ByVal value As Long)
            mvarNPAExpenseAcNo = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Cached result of the last data-layer fetch. FillProperties and FillRs touch only its first
    ''' row, so it must hold at least one row before either runs.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 or an empty string. DataTable
    ''' matches column names case-insensitively when no exact-case match exists, so spellings such
    ''' as "currencycode" and "NPAExpenseAcno" still resolve.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        Auto_Renamed = CInt(IIf(IsDBNull(rsTemp.Rows(0)("Auto")) = True, 0, rsTemp.Rows(0)("Auto")))
        NPACode = CShort(IIf(IsDBNull(rsTemp.Rows(0)("NPACode")) = True, 0, rsTemp.Rows(0)("NPACode")))
        CurrencyCode = CStr(IIf(IsDBNull(rsTemp.Rows(0)("currencycode")) = True, "", rsTemp.Rows(0)("currencycode")))
        AcType = CInt(IIf(IsDBNull(rsTemp.Rows(0)("AcType")) = True, 0, rsTemp.Rows(0)("AcType")))
        ProvisionAcType = CInt(IIf(IsDBNull(rsTemp.Rows(0)("ProvisionAcType")) = True, 0, rsTemp.Rows(0)("ProvisionAcType")))
        NPAProvisionAcNo = CLng(IIf(IsDBNull(rsTemp.Rows(0)("NPAProvisionAcNo")) = True, 0, rsTemp.Rows(0)("NPAProvisionAcNo")))
        NPAExpenseAcNo = CLng(IIf(IsDBNull(rsTemp.Rows(0)("NPAExpenseAcno")) = True, 0, rsTemp.Rows(0)("NPAExpenseAcno")))

        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Auto is not written here, so its value comes only from the data layer and is read back by
    ''' FillProperties after a save.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable
        rsTemp = rsMain
        rsTemp.Rows(0)("NPACode") = NPACode
        rsTemp.Rows(0)("currencycode") = CurrencyCode
        rsTemp.Rows(0)("AcType") = AcType
        rsTemp.Rows(0)("ProvisionAcType") = ProvisionAcType
        rsTemp.Rows(0)("NPAProvisionAcNo") = NPAProvisionAcNo
        rsTemp.Rows(0)("NPAExpenseAcno") = NPAExpenseAcNo

        rsTemp = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row comes back. On an empty result the function keeps
    ''' its default False, the properties keep their earlier values, and rsMain holds the empty
    ''' table. sQuery and dt pass straight through to the data layer.
    ''' </summary>
    Public Function GetRecord(ByVal npaCode As Integer, ByVal acType As Integer, ByVal provisionAcType As Integer, Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim dNPAProvisionAcTypeMapping As dNPAProvisionAcTypeMapping
            dNPAProvisionAcTypeMapping = New dNPAProvisionAcTypeMapping
            rsMain = dNPAProvisionAcTypeMapping.GetRecord(npaCode, acType, provisionAcType, sQuery, dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            dNPAProvisionAcTypeMapping = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dNPAProvisionAcTypeMapping As dNPAProvisionAcTypeMapping
        Try
            dNPAProvisionAcTypeMapping = New dNPAProvisionAcTypeMapping
            ' With no prior fetch, GetRecord with zero keys replaces rsMain with the data layer's
            ' table, so the columns FillRs writes to exist.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0, 0)
            End If
            ' The new row goes in at index 0 so that FillRs fills it, and rows loaded earlier stay
            ' behind it. In any other mode row 0, the last loaded record, is overwritten.
            If UpdateMode = EnumClass.DataUpdateEnum.INSERT Then
                Dim rsTemp As DataRow
                rsTemp = rsMain.NewRow
                rsMain.Rows.InsertAt(rsTemp, 0)
            End If
            FillRs()
            InsertUpdateRecord = dNPAProvisionAcTypeMapping.InsertUpdateRecord(rsMain)
            dNPAProvisionAcTypeMapping = Nothing
            ' After a successful save, row 0 is read back so the properties match the row as the
            ' data layer left it.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dNPAProvisionAcTypeMapping = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the three filters through unchanged; any filter left out is sent as zero.
    ''' </summary>
    Public Function GetList(Optional ByVal npaCode As Short = 0, Optional ByVal acType As Short = 0, Optional ByVal provisionAcType As Short = 0) As DataTable
        Dim ddNPAMstMapping As dNPAProvisionAcTypeMapping
        Dim rsTemp As DataTable
        Try
            ddNPAMstMapping = New dNPAProvisionAcTypeMapping
            rsTemp = ddNPAMstMapping.GetList(npaCode, acType, provisionAcType)
            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ddNPAMstMapping = Nothing
            rsTemp = Nothing
        End Try
    End Function

End Class
