Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility


''' <summary>
''' Data access for the Holiday table. The row with code 999 is kept out of both the list and
''' the next-code calculation.
''' </summary>
Public Class dHoliday
    Inherits DataCommon

#Region " Member Variables"

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHoliday"
    Protected Const TableName As String = "Holiday"

#End Region

#Region " Public functions to Get and Insert records"

    ''' <summary>
    ''' Gets a particular record of the table Holiday as per the given condition.
    ''' </summary>
    ''' <param name="Code">A PrimaryKey field of type short.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal Code As Short, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String

        Try

            ' When sQuery is supplied, it is used as the whole query and Code is ignored.
            If IsNothing(sQuery) Then
                strSQLQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & Code
            Else
                strSQLQuery = sQuery
            End If
            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' Inserts or updates record(s) in the table(s) Holiday.
    ''' </summary>
    ''' <param name="rs">A datatable that is to be inserted or updated.</param>
    ''' <returns>On success the function returns a True after successful insert or update or false.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim lngNextAutoNo As Double
        Dim drRow As DataRow
        Dim blnRetValue As Boolean

        Try

            ' The next code is read once, before the loop, and then incremented for each added
            ' row. With existing codes 1 to 7 (plus 999), two new rows get 8 and 9. Modified
            ' rows keep their code.
            lngNextAutoNo = GetNextHolidayCode()
            For Each drRow In rs.Rows
                If drRow.RowState = DataRowState.Added Then
                    drRow("Code") = lngNextAutoNo : lngNextAutoNo += 1
                End If
            Next

            blnRetValue = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnRetValue
    End Function

#End Region

#Region " Other LPO Functions..."

    Public Function GetList() As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String

        Try
            ' Code 999 is excluded here, matching GetNextHolidayCode.
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " where code<>999 order by code"
            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

        Return rs

    End Function

#End Region

#Region " Utility functions... "

    ''' <summary>
    ''' Gets the next available holiday code.
    ''' </summary>
    ''' <returns>On success function returns an integer containing the next available code, else throws an Exception.</returns>
    Public Function GetNextHolidayCode() As Integer

        Dim rsAuto As DataTable

        Try
            ' max(code)+1 is null when no row other than 999 exists. The null is mapped to 1
            ' below, as is an empty result.
            rsAuto = OpenDataTable("select max(code)+ 1 as NewValue from Holiday where code<>999", "", True)
            If rsAuto.Rows.Count <> 0 Then
                GetNextHolidayCode = IIf(IsDBNull(rsAuto.Rows(0).Item(0)), 1, rsAuto.Rows(0).Item(0))

            Else
                GetNextHolidayCode = 1
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextHolidayCode", gModuleName, True)
        End Try

    End Function
#End Region

End Class

'-------------------------------------------------------------------- 
