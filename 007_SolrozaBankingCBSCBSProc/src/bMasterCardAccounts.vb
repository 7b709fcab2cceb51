' Holds one card-account record keyed by BIN series and moves it between its fields and row 0 of a
' DataTable from dMasterCardAccounts. GetRecord loads by BIN series and fills the fields.
' InsertUpdateRecord writes the fields back into row 0, passes the table to the data layer, then
' reloads the fields from it. rsMain is shared between these calls, so an update works on the
' table loaded by the last GetRecord. GetList returns the data layer's list without touching
' rsMain.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bMasterCardAccounts
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMasterCardAccounts"

#Region "Class Properties"
    Private mvarBinSeries As String
    ''' <summary>
    ''' Read from and written to the currencycode column, not a column named after the property.
    ''' </summary>
    Private mvarCurrencyType As String
    Private mvarAccountCode As Double
    Private mvarProductName As String
    Private mvarCardType As Integer

#End Region

#Region "Class Property procedures"

    Public Property BinSeries() As String
        Get
            BinSeries = mvarBinSeries
        End Get
        Set(ByVal Value As String)
            mvarBinSeries = Value
        End Set
    End Property

    Public Property AccountCode() As Double
        Get
            AccountCode = mvarAccountCode
        End Get
        Set(ByVal Value As Double)
            mvarAccountCode = Value
        End Set
    End Property

    Public Property CurrencyType() As String
        Get
            CurrencyType = mvarCurrencyType
        End Get
        Set(ByVal Value As String)
            mvarCurrencyType = Value
        End Set
    End Property


    Public Property ProductName() As String
        Get
            ProductName = mvarProductName
        End Get
        Set(ByVal Value As String)
            mvarProductName = Value
        End Set
    End Property


    Public Property CardType() As Integer
        Get
            CardType = mvarCardType
        End Get
        Set(ByVal Value As Integer)
            mvarCardType = Value
        End Set
    End Property


#End Region
    ''' <summary>
    ''' Table from the last GetRecord; both fill routines use only Rows(0).
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Sets the backing fields directly, mapping NULL to "" for text and 0 for the numeric columns.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mvarBinSeries = IIf(IsDBNull(.Rows(0)("binseries")) = True, "", .Rows(0)("binseries"))
                mvarCurrencyType = IIf(IsDBNull(.Rows(0)("currencycode")) = True, "", .Rows(0)("currencycode"))
                mvarAccountCode = IIf(IsDBNull(.Rows(0)("accountcode")) = True, 0, .Rows(0)("accountcode"))
                mvarProductName = IIf(IsDBNull(.Rows(0)("productname")) = True, "", .Rows(0)("productname"))
                mvarCardType = IIf(IsDBNull(.Rows(0)("cardtype")) = True, 0, .Rows(0)("cardtype"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the read side, values are written as they are, so "" stays an empty string and 0
    ''' stays 0 rather than becoming NULL; a NULL read as "" is therefore saved back as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("binseries") = mvarBinSeries
                .Rows(0)("currencycode") = mvarCurrencyType
                .Rows(0)("accountcode") = mvarAccountCode
                .Rows(0)("productname") = mvarProductName
                .Rows(0)("cardtype") = mvarCardType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the data layer gives Nothing or an empty table, leaving the fields at
    ''' their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pBinSeries As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        GetRecord = False
        Try
            Dim clsdmastercardaccounts As New dMasterCardAccounts
            rsMain = clsdmastercardaccounts.GetRecord(pBinSeries)
            If rsMain Is Nothing Then Return False
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            clsdmastercardaccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim clsdmastercardaccounts As New dMasterCardAccounts
            ' Only insert builds a table: GetRecord("") replaces rsMain with the table returned
            ' for an empty BIN series and a new row is appended. Update mode writes into row 0 of
            ' the table from the last GetRecord, and fails through the Catch if none was loaded.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
                Call GetRecord("")
                Dim rsRow As DataRow
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            End If
            FillRs()

            ' The data layer's result is returned after the fields are reloaded from row 0.
            InsertUpdateRecord = clsdmastercardaccounts.InsertUpdateRecord(rsMain)
            'Similarly  Assign back the values in variables
            Call FillProperties()
            clsdmastercardaccounts = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList() As DataTable
        Dim rsList As DataTable
        Dim clsDs As dMasterCardAccounts

        Try
            clsDs = New dMasterCardAccounts
            rsList = clsDs.GetList
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Clearing rsList here does not affect the caller, because Return has already handed
            ' over the table reference.
            rsList = Nothing
            clsDs = Nothing
        End Try
    End Function
End Class
