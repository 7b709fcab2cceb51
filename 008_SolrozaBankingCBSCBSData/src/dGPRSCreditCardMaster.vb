' Reads and saves rows of the GPRSCreditCardMaster table by building SQL text and passing it to
' the inherited OpenDataTable and UpdateDataTable helpers. Cards can be looked up by Auto key, by
' card number, or listed per customer with the GL account of their currency. The view lookup also
' totals billed credit and debit transactions from GPRSCreditCardTrn. New rows get their Auto keys
' in InsertUpdateRecord before saving, and every method rethrows failures through LANVOVEXError
' tagged with its own name and gModuleName.
#Region " Options "
Option Explicit On
Option Strict On
#End Region

Imports Solroza.Banking.CBS.Enums

#Region " dCreditCardMaster "
Public Class dGPRSCreditCardMaster : Inherits DataCommon

#Region " Data Members "

    ''' <summary>
    ''' Passed to LANVOVEXError so that a rethrown error names this class as its source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGPRSCreditCardMaster"
    Private Const TableName As String = "GPRSCreditCardMaster"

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

#Region " Public Function GetRecordByCardNumberForView "

    Public Function GetRecordByCardNumberForView(ByVal pCardNumber As Decimal) As DataTable

        Try
            Dim sSelect As String

            ' Each correlated subquery sums only billed transactions of the outer card, with CrDr
            ' 1 giving CrOutstanding and CrDr 2 giving DrOutstanding. The alias M is what ties the
            ' subqueries to the outer row. SUM over no matching rows yields NULL, not 0, so a card
            ' with no billed credits shows a NULL CrOutstanding.
            sSelect = "Select " & dbHelper.GetFieldNames(TableName, "M") & " , (Select SUM(Amount) from GPRSCreditCardTrn where CrDr = 1 and CardNumber=M.CardNumber and billed = 1) CrOutstanding , (Select SUM(Amount) from GPRSCreditCardTrn where CrDr = 2 and CardNumber=M.CardNumber and billed = 1) DrOutstanding " & _
                        " From GPRSCreditCardMaster M where M.CardNumber = " & pCardNumber

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCardNumberForView", gModuleName)

        End Try

    End Function


    Public Function GetRecordByCardNumber(ByVal pCardNumber As Decimal) As DataTable

        Try
            Dim sSelect As String

            sSelect = dbHelper.GetSelectQuery(TableName) & " where CardNumber = " & pCardNumber

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCardNumber", gModuleName)

        End Try

    End Function

#End Region

#Region " Public Function InsertUpdateRecord "

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAutoCode As Integer

            ' The next free Auto is read once, and only rows in the Added state consume numbers,
            ' in table order. For example, with a start of 500 and rows Added, Modified, Added,
            ' the new rows get 500 and 501, and the modified row keeps its key.
            nAutoCode = GetNextAutoNo(TableName)

            Dim theRow As DataRow

            For Each theRow In dt.Rows
                If theRow.RowState = DataRowState.Added Then
                    theRow("Auto") = nAutoCode
                    nAutoCode = nAutoCode + 1
                End If
            Next

            Dim bResult As Boolean
            ' All pending inserts, updates and deletes in dt are saved in one call, and its
            ' Boolean is returned unchanged.
            bResult = UpdateDataTable(dt)
            Return bResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function

#End Region

#Region " Public Function GetCardNoList "

    Public Function GetCardNoList(ByVal pCustNo As Integer) As DataTable
        Try
            Dim sSelect As String

            ' The inner join on currency code leaves out any card whose Currency has no row in the
            ' currency table. CardGLAcNo comes from that currency row, not from the card.
            sSelect = "Select g.CardNumber,g.Currency,c.CardGLAcNo From GPRSCreditCardMaster g, currency c where g.currency=c.code and g.CustNo = " & pCustNo

            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCardNoList", gModuleName)

        End Try

    End Function

#End Region


End Class

#End Region
