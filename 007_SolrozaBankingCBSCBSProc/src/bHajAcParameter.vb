' Loads, edits and saves a single Haj account parameter record, and looks up account names, with
' dHajAcParameter doing the database work. GetRecord fills the shared rsMain table and copies its
' first row into the three properties. Callers then change the properties and call
' InsertUpdateRecord, which copies them back through FillRs and hands the whole table to the data
' layer. The two Check functions run their own lookups on a local table and return the account
' name through their ByRef argument.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bHajAcParameter
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bHajAcParameter"

    ''' <summary>
    ''' Table from the last GetRecord. FillProperties, FillRs and InsertUpdateRecord all read or
    ''' write its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Private mvarHajAcno As Double
    Private mvarBankAcno As Double
    Private mvarCurrency As String

    Public Property HajAcno() As Double
        Get
            Return mvarHajAcno
        End Get
        Set(value As Double)
            mvarHajAcno = value
        End Set
    End Property

    Public Property BankAcno() As Double
        Get
            Return mvarBankAcno
        End Get
        Set(value As Double)
            mvarBankAcno = value
        End Set
    End Property

    Public Property Currency() As String
        Get
            Return mvarCurrency
        End Get
        Set(value As String)
            mvarCurrency = value
        End Set
    End Property

    Private Sub FillProperties()
        Dim rs As DataTable
        rs = rsMain

        ' Null columns become 0 or an empty string, so a record with no bank fee account reads
        ' back as BankAcno 0. GetRecord calls this only after seeing at least one row.
        HajAcno = IIf(IsDBNull(rs.Rows(0).Item("HajAcno")), 0, rs.Rows(0).Item("HajAcno"))
        BankAcno = IIf(IsDBNull(rs.Rows(0).Item("BankFeeAcNo")), 0, rs.Rows(0).Item("BankFeeAcNo"))
        Currency = IIf(IsDBNull(rs.Rows(0).Item("CurrencyCode")), "", rs.Rows(0).Item("CurrencyCode"))
        rs = Nothing

    End Sub

    'To fill recordset with property
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' BankAcno goes into the BankFeeAcNo column, and 0 is written as 0 rather than as
            ' null.
            dr.Item("HajAcno") = HajAcno
            dr.Item("BankFeeAcNo") = BankAcno
            ' Reverses the empty-string mapping of FillProperties, so a Currency of "" is saved as
            ' DBNull.
            dr.Item("CurrencyCode") = IIf(Currency = "", DBNull.Value, Currency)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    '    'To get values for single record depending on pcode
    '    'pcode - is the primary key of table
    Public Function GetRecord(ByVal pCode As String) As Boolean
        Dim d As dHajAcParameter
        Try
            d = New dHajAcParameter
            rsMain = d.GetRecord(pCode)

            ' With no rows the properties keep their earlier values, rsMain holds the empty table,
            ' and the function returns the default False.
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

    '    'To Insert new record or Update Existing record
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim d As dHajAcParameter
        Try
            d = New dHajAcParameter
            ' Without this branch, FillRs overwrites the first row of the table from the last
            ' GetRecord.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord("")
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            InsertUpdateRecord = d.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    Public Function CheckHajAcNo(ByVal AcNo As Double, ByVal CurrencyCode As String, ByRef AcName As String) As Boolean

        Dim rsMain As New DataTable
        Dim d As dHajAcParameter

        Try
            d = New dHajAcParameter
            ' The local rsMain hides the field, so this lookup leaves the loaded record untouched.
            rsMain = d.CheckHajAcNo(AcNo, CurrencyCode)

            If rsMain.Rows.Count > 0 Then
                ' The first column of the first row is taken as the account name. When nothing
                ' matches, AcName is left as the caller passed it.
                AcName = rsMain.Rows(0)(0)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckHajAcNo", g_modName)
        Finally
            d = Nothing
        End Try
    End Function

    Public Function CheckBankHajAcNo(ByVal AcNo As Double, ByVal CurrencyCode As String, ByRef AcName As String) As Boolean

        Dim rsMain As New DataTable
        Dim d As dHajAcParameter

        Try
            d = New dHajAcParameter
            rsMain = d.CheckBankHajAcNo(AcNo, CurrencyCode)

            If rsMain.Rows.Count > 0 Then
                AcName = rsMain.Rows(0)(0)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBankHajAcNo", g_modName)
        Finally
            d = Nothing
        End Try
    End Function
End Class
