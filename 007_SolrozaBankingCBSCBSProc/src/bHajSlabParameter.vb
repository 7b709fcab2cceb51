' Maintains Haj slab parameters, each keyed by a currency code and a Haj type and holding an
' amount, a bank fee, and a start and end date, with dHajSlabParameter doing the database work.
' GetRecord loads the matching rows into the shared rsMain table and copies the first row into the
' properties. InsertUpdateRecord and DeleteRecord change that table and pass it back to the data
' layer's InsertUpdateRecord. The two GetList overloads return the data layer's tables as they
' come, one of them also taking a date.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bHajSlabParameter
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bHajSlabParameter"

    Private rsMain As DataTable
    Private dr As DataRow

    Private mvarCurrency As String
    Private mvarHajType As String
    Private mvarHajAmount As Double
    Private mvarBankFee As Double
    ''' <summary>
    ''' These are held as Object so that a missing date can stay DBNull.Value instead of becoming a
    ''' default Date. FillRs passes them through GetDateForDB before storing them.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object

    Public Property Currency() As String
        Get
            Return mvarCurrency
        End Get
        Set(value As String)
            mvarCurrency = value
        End Set
    End Property

    Public Property HajType() As String
        Get
            Return mvarHajType
        End Get
        Set(value As String)
            mvarHajType = value
        End Set
    End Property

    Public Property HajAmount() As Double
        Get
            Return mvarHajAmount
        End Get
        Set(Value As Double)
            mvarHajAmount = Value
        End Set
    End Property

    Public Property BankFee() As Double
        Get
            Return mvarBankFee
        End Get
        Set(Value As Double)
            mvarBankFee = Value
        End Set
    End Property

    Public Property StartDate() As Object
        Get
            Return mvarStartDate
        End Get
        Set(Value As Object)
            mvarStartDate = Value
        End Set
    End Property


    Public Property EndDate() As Object
        Get
            Return mvarEndDate
        End Get
        Set(Value As Object)
            mvarEndDate = Value
        End Set
    End Property

    Private Sub FillProperties()
        Dim rs As DataTable
        rs = rsMain

        Currency = IIf(IsDBNull(rs.Rows(0).Item("CurrencyCode")), "", rs.Rows(0).Item("CurrencyCode"))
        ' Null numbers read back as 0 and null text as "", while null dates stay DBNull.Value. For
        ' example, a row with no BankFee and no EndDate gives BankFee 0 and EndDate DBNull.Value.
        BankFee = IIf(IsDBNull(rs.Rows(0).Item("BankFee")), 0, rs.Rows(0).Item("BankFee"))
        HajAmount = IIf(IsDBNull(rs.Rows(0).Item("HajAmount")), 0, rs.Rows(0).Item("HajAmount"))
        Currency = IIf(IsDBNull(rs.Rows(0).Item("CurrencyCode")), "", rs.Rows(0).Item("CurrencyCode"))
        HajType = IIf(IsDBNull(rs.Rows(0).Item("HajType")), "", rs.Rows(0).Item("HajType"))
        StartDate = IIf(IsDBNull(rs.Rows(0).Item("StartDate")), DBNull.Value, rs.Rows(0).Item("StartDate"))
        EndDate = IIf(IsDBNull(rs.Rows(0).Item("EndDate")), DBNull.Value, rs.Rows(0).Item("EndDate"))
        rs = Nothing

    End Sub

    'To fill recordset with property
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' An empty Currency or HajType is written as DBNull, undoing the "" mapping of
            ' FillProperties. The amount and fee are written as given, so 0 stays 0.
            dr.Item("CurrencyCode") = IIf(Currency = "", DBNull.Value, Currency)
            dr.Item("HajType") = IIf(HajType = "", DBNull.Value, HajType)
            dr.Item("HajAmount") = HajAmount
            dr.Item("BankFee") = BankFee
            dr.Item("StartDate") = GetDateForDB(StartDate)
            dr.Item("EndDate") = GetDateForDB(EndDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    'To get values for single record depending on pcode
    'pcode - is the primary key of table
    Public Function GetRecord(ByVal CurrencyCode As String, ByVal pCode As String) As Boolean
        Dim d As dHajSlabParameter
        Try
            d = New dHajSlabParameter
            ' InsertUpdateRecord passes HajType as this second key. With no rows, the properties
            ' keep their old values and the function returns the default False.
            rsMain = d.GetRecord(CurrencyCode, pCode)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    'To Insert new record or Update Existing record
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Try
            Dim d As New dHajSlabParameter
            ' Currency and HajType must be set before an insert, because they decide which
            ' existing slab, if any, is loaded and then overwritten.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' A row is appended only when no slab exists yet for this currency and type.
                ' Otherwise FillRs, which always writes Rows(0), puts the entered values into
                ' the existing row.
                rsMain = d.GetRecord(Currency, HajType)
                If rsMain.Rows.Count = 0 Then
                    dr = rsMain.NewRow
                    rsMain.Rows.Add(dr)
                End If
            End If

            FillRs()

            InsertUpdateRecord = d.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Try

            Dim d As New dHajSlabParameter
            Dim rsMain As DataTable
            ' The local rsMain hides the field, so listing does not disturb a loaded record.
            rsMain = d.GetList(CurrencyCode)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function GetList(ByVal CurrencyCode As String, ByVal WDate As Date) As DataTable
        Try

            Dim d As New dHajSlabParameter
            Dim rsMain As DataTable
            ' Same pass-through as the one-argument overload, with WDate handed on to the data
            ' layer.
            rsMain = d.GetList(CurrencyCode, WDate)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal CurrencyCode As String, ByVal pCode As String) As Boolean
        Try
            Dim d As New dHajSlabParameter

            ' The slab must exist: with an empty result Rows(0) fails and the error is
            ' rethrown through LANVOVEXError.
            GetRecord(CurrencyCode, pCode)
            dr = rsMain.Rows(0)
            ' Delete only marks the row as deleted. The table holding that row is then sent
            ' through the same InsertUpdateRecord used for saving. GetRecord has also refilled the
            ' properties from the slab being removed.
            dr.Delete()


            DeleteRecord = d.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        End Try

    End Function

End Class
