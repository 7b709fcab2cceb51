' Provides the data access for BalanceSheetHeadEntry, the top-level balance sheet heads, each
' carrying a BalanceSheetType and ordered by IndexId. Code is numbered across the whole table,
' while IndexId is numbered separately within each BalanceSheetType. InsertUpdateRecord takes both
' next values from GetNextCode and GetNextIndex and stamps them on added rows before
' UpdateDataTable saves the table. Lists can be filtered by one balance sheet type or by an
' inclusive range of types. DeleteGroup and RemoveAllIndex act on a single head by Code through
' direct SQL.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dBalanceSheetHeadEntry
    Inherits DataCommon
    Private Const TableName As String = "BalanceSheetHeadEntry"

    Private Const gModuleName As String = _
        "Solroza.Banking.CBS.CBSData." & "dBalanceSheetHeadEntry"
    ''' <summary>
    ''' This selects the single head whose Code equals pCode.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Long, Optional ByVal sQuery As String = "") As DataTable
        Try

            sQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Code comes from the table-wide maximum, so new heads get codes unique across all
            ' balance sheet types.
            Dim nextCode As Long = GetNextCode()
            ' The IndexId sequence is taken from the first row's BalanceSheetType; a deleted first
            ' row must be read through its Original version or the access would throw.
            Dim nextIndex As Long = GetNextIndex(If(dt.Rows(0).RowState = DataRowState.Deleted, dt.Rows(0)("BalanceSheetType", DataRowVersion.Original), dt.Rows(0)("BalanceSheetType")))

            ' If the maximum Code is 12 and the type's maximum IndexId is 4, two added rows get
            ' Codes 13 and 14 and IndexIds 5 and 6.
            For Each Row As DataRow In dt.Rows
                If Row.RowState = DataRowState.Added Then
                    Row("Code") = nextCode
                    Row("IndexId") = nextIndex
                    nextCode = nextCode + 1
                    nextIndex = nextIndex + 1
                End If
            Next

            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Passing BalanceSheetEnum.Zero skips the type filter, so every head is returned ordered by
    ''' IndexID.
    ''' </summary>
    Public Function GetList(ByVal enBSType As EnumClass.BalanceSheetEnum) As DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery("BalanceSheetHeadEntry ")
            If Not (IsNothing(enBSType)) Then
                If (enBSType <> EnumClass.BalanceSheetEnum.Zero) Then
                    strQuery = strQuery & " where BalanceSheetType = " & enBSType
                End If
            End If

            strQuery = strQuery & " order by IndexID"
            Return (OpenDataTable(strQuery, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The BETWEEN filter is inclusive and is applied only when both bounds are non-Zero. If either
    ''' bound is Zero, all heads are returned.
    ''' </summary>
    Public Function GetListFromTo(ByVal sEnBSType As EnumClass.BalanceSheetEnum, ByVal eEnBSType As EnumClass.BalanceSheetEnum) As DataTable
        Try
            Dim strQuery As String
            strQuery = dbHelper.GetSelectQuery("BalanceSheetHeadEntry ")
            If Not (sEnBSType = EnumClass.BalanceSheetEnum.Zero) And Not (eEnBSType = EnumClass.BalanceSheetEnum.Zero) Then
                strQuery = strQuery & " Where BalanceSheetType Between " & sEnBSType & " And " & eEnBSType
            End If

            strQuery = strQuery & " order by IndexID"
            Return (OpenDataTable(strQuery, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' This returns MAX(Code)+1 over the whole table, or 1 when the table is empty and MAX yields
    ''' NULL.
    ''' </summary>
    Public Function GetNextCode() As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(Code)+ 1 as NewValue from BalanceSheetHeadEntry", TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                Return CType(IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0)), Long)
            Else
                Return 1
            End If

        Catch ex As Exception
            GetNextCode = 0
            Throw (LANVOVEXError(ex, "GetNextCode", gModuleName, True))
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Indexes are counted per balance sheet type. A type with no rows, or only NULL IndexIds,
    ''' starts at 1.
    ''' </summary>
    Public Function GetNextIndex(ByVal pBalanceSheetType As Long) As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(IndexId)+ 1 as NewValue from BalanceSheetHeadEntry Where BalanceSheetType = " & pBalanceSheetType, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                Return CType(IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0)), Long)
            Else
                Return 1
            End If

        Catch ex As Exception
            GetNextIndex = 0
            Throw (LANVOVEXError(ex, "GetNextIndex", gModuleName, True))
        Finally
            dt = Nothing

        End Try
    End Function

    ''' <summary>
    ''' This removes only the head row with that Code. The statement itself touches no sub-group
    ''' rows that refer to it.
    ''' </summary>
    Public Function DeleteGroup(ByVal pGroupCode As Integer) As Boolean
        Try
            Dim strQuery As String = "delete from BalanceSheetHeadEntry where Code = " & pGroupCode
            ExecuteQuery(strQuery, True, 180)
            DeleteGroup = True
        Catch ex As Exception
            DeleteGroup = False
            Throw LANVOVEXError(ex, "DeleteGroup", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This clears the IndexId of the one head with this Code. If that head held its type's highest
    ''' IndexId, the next GetNextIndex falls back to the next-highest value plus one.
    ''' </summary>
    Public Function RemoveAllIndex(ByVal pGroupCode As Integer) As Boolean
        Try
            Dim strQuery As String = "Update BalanceSheetHeadEntry Set IndexId = Null where Code = " & pGroupCode
            ExecuteQuery(strQuery, True, 180)
            RemoveAllIndex = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName, True)
        End Try
    End Function
End Class
