' Reads and saves dated bullion rates, one row per bullion type and rate date, and reads the
' bullion categories for a type. GetRecord serves editing a single date's rate, and
' InsertUpdateRecord writes the table back. GetRecordForSec finds the rate in force on a given
' date, and the two DayBegin methods return the latest rates. Where only the table's shape is
' wanted, the query uses WHERE 1=2.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dBullionRates
    Inherits DataCommon
    Private Const TableName As String = "BullionRates"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBullionRates"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByVal pBullionType As Short, ByVal pRateDate As Date) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try

            ' Date.MinValue means no date was chosen. WHERE 1=2 returns no rows but keeps the
            ' columns, so a caller can add a new rate row to the empty table.
            If pRateDate = Date.MinValue Then
                sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionRates WHERE 1=2 "
            Else
                sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionRates WHERE BullionType=" & pBullionType & " AND RateDate='" & GetDateStringForSQL(pRateDate, False) & "' "
            End If
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRetValue As Boolean = False
        Try

            blnRetValue = UpdateDataTable(dt, True)
            Return blnRetValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''########################################################
    ''For Day End
    Public Function GetRecordForDayBegin(ByVal pBullionType As Short) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' Returns all rates for the type, newest date first, so row 0 holds the latest rate.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionRates WHERE BullionType=" & pBullionType & " ORDER BY RateDate DESC "
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordForSec(ByVal pBullionType As Short, ByVal pRateDate As Date, Optional ByVal pBullionCategory As Short = 0) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        '28-Jul-2008
        Dim sTemp As String
        Try
            ' When no category is passed, sTemp is never set. Concatenating an unset string adds
            ' nothing, so rates of every category are searched.
            If pBullionCategory > 0 Then
                sTemp = " and BooleanCategory=" & pBullionCategory
            End If
            If pRateDate = Date.MinValue Then
                sSql = " SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionRates WHERE 1=2 "
            Else
                ' Both forms return the latest rate on or before pRateDate. Oracle applies ROWNUM
                ' before ORDER BY, so the sort sits in an inner query and ROWNUM < 2 takes its
                ' first row; SQL Server uses TOP 1 with the sort directly. For example, rates
                ' dated the 1st, 5th and 9th, asked for the 7th, return the row for the 5th.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                                                     " From (Select  * from BullionRates  where bulliontype = " & pBullionType & _
                                                    " and ratedate <='" & GetDateStringForSQL(pRateDate, False) & "' " & sTemp & _
                                                    " order by RateDate desc) where RowNum < 2 "
                Else
                    sSql = "select top 1 " & dbHelper.GetFieldNames(TableName) & _
                            " from BullionRates where bulliontype = " & pBullionType & " and ratedate <='" & pRateDate.ToString(SQLDATEFORMAT(False)) & "' " & sTemp & " order by ratedate desc "
                End If
            End If
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForSec", gModuleName, True)
        End Try
    End Function
    Public Function GetBullionCategoryList(ByVal pBullionType As Short) As DataTable
        Dim dt As DataTable
        Dim sSql As String
        Try
            sSql = "select " & dbHelper.GetFieldNames("BullionCategories") & " from BullionCategories where bulliontype = " & pBullionType
            dt = OpenDataTable(sSql, "BullionCategories", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBullionCategoryList", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordListForDayBegin() As DataTable
        Dim dt As DataTable
        Dim sSql As String
        Try
            ' Returns each bullion type's row on the newest RateDate found in the whole table. A
            ' type with no rate on that date is left out.
            sSql = "select " & dbHelper.GetFieldNames(TableName) & " from BullionRates where RateDate=(Select Max(RateDate) From BullionRates) "
            dt = OpenDataTable(sSql, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordListForDayBegin", gModuleName, True)
        End Try
    End Function
End Class
