' Reads and saves a customer's saved favourites in the GPRSFavourites table, keyed by Code.
' InsertUpdateRecord numbers new rows from GetNextCodeNo. GetCustomerFavouriteList lists a
' customer's entries, optionally for one function. ExistsInFavourites counts matching rows,
' checking each caller-supplied column name against the table's schema before it goes into the
' WHERE clause.
#Region " Options "
Option Explicit On
#End Region

Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

#Region " dFavourites "
Public Class dGPRSFavourites : Inherits DataCommon

#Region " Data Members "

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGPRSFavourites"
    Private Const TableName As String = "GPRSFavourites"

#End Region

#Region " Public Function GetRecord "

    Public Function GetRecord(ByVal pCode As Long) As DataTable

        Try
            Dim sSelect As String

            sSelect = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode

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

            ' Codes are assigned consecutively to Added rows only. For example, a start of 40 with
            ' two new rows gives 40 and 41.
            nAutoCode = GetNextCodeNo(TableName)

            Dim theRow As DataRow

            For Each theRow In dt.Rows
                If theRow.RowState = DataRowState.Added Then
                    theRow("Code") = nAutoCode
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

#Region " Public Function GetCustomerFavouriteList "
    '-- Fetches list of Favourite Accounts for a perticular Customer.
    Public Function GetCustomerFavouriteList(ByVal pCustId As Integer, ByVal pFunction As GPRSFunctionId) As DataTable
        Try
            Dim sSelect As String

            sSelect = dbHelper.GetSelectQuery(TableName) & " where CustId = " & pCustId
            ' A function id of 0 or less leaves the function filter off, so all of the customer's
            ' favourites are returned.
            If CInt(pFunction) > 0 Then
                sSelect &= " And FunctionId = " & CInt(pFunction)
            End If
            ' Descending Code puts the most recently numbered favourites first.
            sSelect = sSelect & " Order by Code Desc"
            Return OpenDataTable(sSelect, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerFavouriteList", gModuleName)

        End Try

    End Function

#End Region

#Region " Public Function ExistsInFavourites "
    ''' <summary>
    ''' Each myArray item must be a two-element String array of column name and value. Items of any
    ''' other length are skipped, and an item of another type fails the CType and is rethrown
    ''' through the Catch.
    ''' </summary>
    Public Function ExistsInFavourites(ByVal pCustId As Integer, _
                                       ByVal myArray As ArrayList) As Boolean
        Try
            Dim nVal As Object
            Dim sbSqlString As New StringBuilder
            sbSqlString.Append("Select Count(*) From GPRSFavourites where CustId = " & pCustId)

            If Not myArray Is Nothing AndAlso myArray.Count > 0 Then
                Dim strArray() As String
                Dim iLoop As Integer
                ' The 1 = 0 condition returns no rows, only the table's columns, which serve as
                ' the list of allowed names.
                Dim dtColumns As DataTable = OpenDataTable(dbHelper.GetSelectQuery(TableName) & " where 1 = 0", TableName)
                For iLoop = 0 To myArray.Count - 1
                    strArray = CType(myArray.Item(iLoop), String())
                    If strArray.Length = 2 Then
                        Dim sColumn As String = If(strArray(0), "").Trim()
                        ' An unknown or blank name raises ArgumentException, which the Catch below
                        ' rewraps with LANVOVEXError.
                        If Not dtColumns.Columns.Contains(sColumn) Then
                            Throw New ArgumentException("Unknown column name.", "myArray")
                        End If
                        ' The schema's own spelling of the column is inserted, not the caller's
                        ' text. The value is quoted as text with single quotes doubled. For
                        ' example, {"Name","O'Neil"} adds: and Name = 'O''Neil'.
                        sbSqlString.Append(" and " & dtColumns.Columns(sColumn).ColumnName & " = '" & Replace(strArray(1), "'", "''") & "' ")
                    End If
                Next
            End If

            nVal = ExecuteScalar(sbSqlString.ToString())
            ' A DBNull or zero count gives False, and any positive count gives True.
            If Not IsDBNull(nVal) AndAlso nVal > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExistsInFavourites", gModuleName)

        End Try

    End Function

#End Region

End Class

#End Region
