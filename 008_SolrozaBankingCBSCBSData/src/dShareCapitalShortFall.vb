Option Strict Off
Option Explicit On 
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient


Public Class dShareCapitalShortFall
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dShareCapitalShortFall"
    Protected Const TableName As String = "ShareCapitalShortFall"

    'GetRecord Function for Retriving Single Information about Corresponding Pattern No and Limit range
    'Signature GetRecord(ByRef mPatternNo As Short, ByRef mLimitFrom As Double, ByRef mLimitTo As Double) as Datatable
    'or Pass Optional sQuery
    Public Function GetRecord(ByRef mPatternNo As Short, ByRef mLimitFrom As Double, ByRef mLimitTo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQLSt As String
        Try
            If IsNothing(sQuery) Then
                ' LimitFrom and LimitTo must match exactly. To find the slab that holds an amount,
                ' use GetRecordByAmtCond.
                sSQLSt = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareCapitalShortFall where PatternNo = " & mPatternNo & " and LimitFrom=" & mLimitFrom & " and limitto=" & mLimitTo
            Else
                sSQLSt = sQuery
            End If
            GetRecord = OpenDataTable(sSQLSt, TableName, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    'Insert Update Delete Function for data Manipulation using DataTable
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblCode As Long = 0
        Try
            ' Every row is checked. On Oracle, each added row gets its Auto from the
            ' SEQ_ShareCapitalShortFall sequence. Other rows, and rows on other
            ' database types, keep whatever Auto they hold. An empty table skips the sequence
            ' call.
            If rs.Rows.Count <> 0 Then
                'If Insertion use sequence function for getting Auto
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    For Each dr As DataRow In rs.Rows
                        If dr.RowState = DataRowState.Added Then
                            dblCode = GetNextSequenceValue("SEQ_ShareCapitalShortFall")
                            dr.Item("Auto") = dblCode
                        End If
                    Next
                End If
            End If

            'Call the DataAccess UpdateDataTable for Insertion or Deletion
            InsertUpdateRecord = UpdateDataTable(rs, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    'GetList Function for Retriving all Share Capital
    'Signature GetList() as Datatable
    Public Function GetList() As DataTable
        Dim sSQLSt As String
        Try
            ' Sorted by PatternNo only, so slabs within a pattern come in no set order.
            sSQLSt = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareCapitalShortFall order by PatternNo"
            GetList = OpenDataTable(sSQLSt, TableName, True)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListByPatternNo(ByVal mPatternNo As Short) As DataTable
        Dim sSQLSt As String
        Try
            sSQLSt = "select " & dbHelper.GetFieldNames(TableName) & " from ShareCapitalShortFall where patternno=" & mPatternNo
            GetListByPatternNo = OpenDataTable(sSQLSt, TableName, True)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByPatternNo", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAmtCond(ByVal mPatternNo As Short, ByVal crAmount As Decimal) As DataTable
        Dim sSQLSt As String
        Try
            ' BETWEEN includes both ends, so an amount equal to a bound shared by two slabs of the
            ' pattern returns both rows. For example, 5000 matches both 0 to 5000 and 5000 to
            ' 10000. An amount in no slab gives an empty table.
            sSQLSt = "select " & dbHelper.GetFieldNames(TableName) & " from ShareCapitalShortFall where patternno=" & mPatternNo & " and " & crAmount & " between limitfrom and limitto "
            GetRecordByAmtCond = OpenDataTable(sSQLSt, TableName, True)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAmtCond", gModuleName, True)
        End Try
    End Function
End Class
