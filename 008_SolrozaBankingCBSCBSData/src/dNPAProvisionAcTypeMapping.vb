' Reads and saves rows of npaprovisionacctl, each pairing an NPA code and an account type with a
' provision account type. GetRecord fetches one pairing by its three keys, InsertUpdateRecord
' numbers new rows before saving the whole table, and GetList returns pairings with the alphacodes
' of both account types.
Option Strict On
Option Explicit On 

Imports Solroza.Banking.CBS.iCBSEnums.GeneralEnums


Public Class dNPAProvisionAcTypeMapping
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPAProvisionAcTypeMapping"
    Protected Const TableName As String = "npaprovisionacctl"

    Public Function GetRecord(ByVal npaCode As Integer, ByVal acType As Integer, ByVal provisionAcType As Integer _
        , Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim SSQL As String

            ' A supplied query is used only if it holds more than whitespace; Nothing or a blank
            ' string falls back to the three-key select.
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                SSQL = dbHelper.GetSelectQuery(TableName) _
                    & " where NpaCode = " & npaCode & " and Actype= " & acType _
                    & " And ProvisionAcType = " & provisionAcType
            Else
                SSQL = sQuery
            End If

            Return OpenDataTable(SSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iAuto As Integer
            ' Numbers are handed out in row order from one starting value, so with a start of 10
            ' and two added rows those rows get 10 and 11, while modified or deleted rows keep
            ' their existing auto.
            iAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(Optional ByVal npaCode As Short = 0, Optional ByVal acType As Short = 0, Optional ByVal provisionAcType As Short = 0) As System.Data.DataTable
        Dim SSQL As String = ""
        Try
            ' AccountType is joined twice, once for AcType and once for ProvisionAcType, each also
            ' matched on currency code, so a pairing lacking either account type in its currency
            ' is left out.
            SSQL = " select  AT1.AlphaCode AcTypeDescr,AT2.AlphaCode ProvisionAcTypeDescr,NP.* " & _
                   "from npaprovisionacctl NP, AccountType AT1,AccountType AT2 " & _
                   " where NP.CurrencyCode = AT1.CurrencyCode And NP.AcType = AT1.Code " & _
                   " and NP.CurrencyCode = AT2.CurrencyCode and NP.ProvisionAcType = AT2.Code "
            ' The key filter is added only when all three arguments are nonzero; if any one is 0
            ' every pairing is returned, ordered by auto.
            If npaCode <> 0 AndAlso acType <> 0 AndAlso provisionAcType <> 0 Then
                SSQL = SSQL & " and NP.NPACode=" & npaCode _
                    & " and NP.Actype= " & acType _
                    & " And NP.ProvisionAcType = " & provisionAcType
            End If
            SSQL = SSQL & " order by NP.auto"
            Return OpenDataTable(SSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
        End Try
    End Function

End Class
