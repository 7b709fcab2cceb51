' Reads and saves rows of the GPRSCreditCardTrn table through the inherited OpenDataTable and
' UpdateDataTable helpers. InsertUpdateRecord numbers added rows from GetNextAutoNo before saving.
' GetLastTenTransactionList builds one query per database type, so the newest transactions of a
' card can be filtered by direction and billing state.
#Region " Options "
Option Explicit On
Option Strict On
#End Region

#Region " dCreditCardMaster "
Public Class dGPRSCreditCardTrn : Inherits DataCommon

#Region " Data Members "

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGPRSCreditCardTrn"
    Private Const TableName As String = "GPRSCreditCardTrn"

#End Region

#Region " Public Function GetRecord "

    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable

        Try
            Dim sSelect As String

            sSelect = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAutoNo

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

#End Region

#Region " Public Function InsertUpdateRecord "

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAutoCode As Integer

            ' Keys are handed out consecutively from this one value. For example, with a start of
            ' 900 and three added rows, the rows get 900, 901 and 902. Rows that are not Added
            ' keep their Auto.
            nAutoCode = GetNextAutoNo(TableName)

            Dim theRow As DataRow

            For Each theRow In dt.Rows
                If theRow.RowState = DataRowState.Added Then
                    theRow("Auto") = nAutoCode
                    nAutoCode = nAutoCode + 1
                End If
            Next

            Dim bResult As Boolean
            bResult = UpdateDataTable(dt)
            Return bResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function

#End Region

#Region " Public Function GetLastTenTransactionList "

    ''' <summary>
    ''' pNoOfTrn caps the row count and defaults to 10. Newest means highest Auto first.
    ''' </summary>
    Public Function GetLastTenTransactionList(ByVal pCardNo As Decimal, _
                                              ByVal pBilledUnBilled As Short, _
                                              ByVal pCrDr As Short, _
                                              Optional ByVal pNoOfTrn As Long = 10) As DataTable
        Try
            Dim sSelect As String

            ' Oracle has no TOP, so its query is built without a limit here and wrapped with a
            ' RowNum filter after the ORDER BY is appended.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSelect = "Select auto,trndate,Amount,Particulars,POSNO,billed,CRDR From GPRSCreditCardTrn " & _
                " where CardNumber = " & pCardNo
            Else
                sSelect = "Select Top " & pNoOfTrn & " auto,trndate,Amount,Particulars,POSNO,billed,CRDR From GPRSCreditCardTrn " & _
                " where CardNumber = " & pCardNo
            End If

            ' Only 1 or 2 restrict by CrDr. Any other value, such as 0, returns both directions.
            If pCrDr = 1 Then
                sSelect = sSelect & " and CrDr = 1"
            ElseIf pCrDr = 2 Then
                sSelect = sSelect & " and CrDr = 2"
            End If

            ' 1 keeps billed rows and 2 keeps unbilled ones, with a NULL billed counted as
            ' unbilled through the database's null-replacement function. Any other value applies
            ' no billing filter.
            If pBilledUnBilled = 1 Then
                sSelect = sSelect & " and " & GetIsNullForSQL() & "(billed,0) = 1"
            ElseIf pBilledUnBilled = 2 Then
                sSelect = sSelect & " and " & GetIsNullForSQL() & "(billed,0) = 0"
            End If

            sSelect = sSelect & " Order by Auto Desc"
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' RowNum is assigned before ORDER BY at the same query level, so the limit is
                ' applied outside the ordered subquery. That way the cap keeps the highest Auto
                ' values, not arbitrary rows.
                sSelect = "Select * From (" & sSelect & ") where RowNum <= " & pNoOfTrn
            End If

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastTenTransactionList", gModuleName)

        End Try

    End Function

#End Region

End Class

#End Region
