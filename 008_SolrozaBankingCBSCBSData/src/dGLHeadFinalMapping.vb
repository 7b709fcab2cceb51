' Reads and writes GLHeadFinalMapping, which links a general-ledger account number (GLAcno) to a
' FinalGroupCode and SubGroupCode, and builds the account pick lists used to make those links.
' Reads build SQL text and pass it to OpenDataTable inherited from DataCommon; the delete goes
' through ExecuteQuery, and saves go through UpdateDataTable using whatever row states the
' caller's DataTable carries. The pick lists join Accounts with GLPL and mark each account
' Selected 0 or 1 depending on whether it is already mapped. Each method rethrows failures through
' basGen.LANVOVEXError with a method name and gModuleName.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums


Public Class dGLHeadFinalMapping
    Inherits DataCommon

#Region " Private constants..."

    ''' <summary>
    ''' Used both as the FROM target and as the name given to the DataTable that OpenDataTable
    ''' returns.
    ''' </summary>
    Private Const TableName As String = "GLHeadFinalMapping"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLHeadFinalMapping"

#End Region

#Region " Public functions to Get and Insert records..."

    ''' <summary>
    ''' Get a particular record of the table GLHeadFinalMapping as per the given condition.
    ''' </summary>
    ''' <param name="pAcno">A table field of type long.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal pAcno As Long) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' The column list comes from dbHelper.GetFieldNames for this table, and pAcno is
            ' formatted into {1} as a bare number compared with GLAcno.
            strSQLQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE GLAcno={1} ", TableName, pAcno)

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

        Return rs

    End Function

    ''' <summary>
    ''' Inserts or updates table(s) DataTable GLHeadFinalMapping.
    ''' </summary>
    ''' <param name="dt">A DataTable that is to be inserted or updated.</param>
    ''' <returns>On success the function returns a True after successful insert or update or false.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim blnRetValue As Boolean = False

        Try

            ' No key is assigned here, unlike the other data classes in this document, so added
            ' rows are saved with the GLAcno the caller put on them.
            blnRetValue = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

        Return blnRetValue

    End Function

#End Region

#Region " LPO Functions"

    Public Function GetList() As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' This has a fixed column list with no filter and no ORDER BY, so every mapping row
            ' comes back in whatever order the database returns it.
            strSQLQuery = " SELECT GLAcNo, FinalGroupCode, SubGroupCode, Status FROM GLHeadFinalMapping"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try

        Return rs

    End Function

    Public Function ExecuteDelQuery(ByVal pFinalGroupCode As Integer, ByVal pSubGroupCode As Integer, ByVal pGroupID As Integer) As Integer

        Try
            ' A row is removed only when its SubGroupCode also appears in BalanceSheetFinalGroup
            ' under pGroupID, so a final/sub group pair outside that group deletes nothing. The
            ' Integer returned is whatever ExecuteQuery returns, assigned through the function
            ' name.
            ExecuteDelQuery = ExecuteQuery("Delete From GLheadFinalMapping where finalgroupcode = " & pFinalGroupCode & " And SubGroupCode =" & pSubGroupCode & " and SubGroupCode in (Select SubGroupCode From BalanceSheetFinalGroup where GroupId = " & pGroupID & ")", True, 180)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    Public Function GetListHeadAcNo(ByVal pType As Integer, ByVal HavingAcBal As Boolean) As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String = ""

        Try

            ' This lists accounts of type pType with basetype 1 that have a GLPL row and are not
            ' yet in GlHeadFinalMapping. Selected is the constant 0, so every row comes back
            ' unticked.
            strSQLQuery = " Select 0 as Selected, a.Acno , a.Name, A.CurrencyCode, G.ClearBalance " & _
                            " from Accounts a,GLPL G where a.basetype  = 1  " & _
                            " and a.acno = g.acno and a.Actype = " & pType & " and a.acno not in (select glAcno from GlHeadFinalMapping) "

            If HavingAcBal Then
                ' A NULL balance counts as 0 here, so only strictly positive clear balances are
                ' kept.
                strSQLQuery = strSQLQuery & " And IsNull(G.ClearBalance,0) > 0 "
            End If

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListHeadACNo", gModuleName, True)

        End Try

        GetListHeadAcNo = rs

    End Function

    Public Function GetListHead(ByVal pType As Integer, ByVal pFinalGroupCode As Integer, ByVal pSubGroupCode As Integer, _
                                  ByVal HavingAcBal As Boolean) As DataTable
        Dim rs As DataTable
        Dim strSQLQuery As String = ""
        Try

            ' This is the first half of the union: unmapped accounts of type pType, flagged
            ' Selected 0.
            strSQLQuery = " Select 0 as Selected, a.Acno , a.Name, A.CurrencyCode, G.ClearBalance " & _
                            " from Accounts a,GLPL G where a.basetype  = 1  " & _
                            " and a.acno = g.acno and a.Actype = " & pType & " and a.acno not in (select glAcno from GlHeadFinalMapping ) "

            If HavingAcBal Then
                ' This balance filter is <> 0, so negative balances are kept as well. The
                ' NULL-replacing function name comes from GetIsNullForSQL so that it matches the
                ' database in use.
                strSQLQuery = strSQLQuery & " And " & GetIsNullForSQL() & "(G.ClearBalance,0) <> 0 "

            End If

            ' The second half lists accounts of the same type already mapped to exactly
            ' pFinalGroupCode and pSubGroupCode, flagged Selected 1. Accounts mapped to any other
            ' pair appear in neither half. For example, account 1001 mapped to (2,5) comes back
            ' Selected 1 for a call with (2,5) and is absent for a call with (3,1).
            strSQLQuery = strSQLQuery & " union all " & _
                           " Select 1 as Selected, a.Acno, a.Name, A.CurrencyCode, G.ClearBalance " & _
                           " from Accounts a,GLPL G where a.basetype  = 1  " & _
                           " and a.acno = g.acno and a.Actype = " & pType & _
                           " and a.acno in (select glAcno from GlHeadFinalMapping  where FinalGroupCode = " & pFinalGroupCode & " and SubGroupCode = " & pSubGroupCode & " ) "

            If HavingAcBal Then
                ' A WHERE condition applies only to its own SELECT in a UNION, so the balance
                ' filter must be repeated here or mapped accounts would ignore HavingAcBal.
                strSQLQuery = strSQLQuery & " And " & GetIsNullForSQL() & "(G.ClearBalance,0) <> 0 "

            End If

            ' ORDER BY on a UNION applies to the combined result. The SQL Server branch uses the
            ' bare column name acno, while the other branch keeps the a. prefix. Sorting Selected
            ' descending puts mapped accounts (1) before unmapped ones (0), each group ordered by
            ' account number.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strSQLQuery = strSQLQuery & " order by selected desc,acno "
            Else
                strSQLQuery = strSQLQuery & " order by selected desc,a.acno "
            End If

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListHead", gModuleName, True)

        End Try

        Return rs

    End Function

    Public Function GetListFromTo(ByVal sEnBSType As Solroza.Banking.CBS.Enums.EnumClass.BalanceSheetEnum, ByVal eEnBSType As Solroza.Banking.CBS.Enums.EnumClass.BalanceSheetEnum) As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String

        Try

            ' This reads BalanceSheetHeadEntry, not this class's table.
            strSQLQuery = dbHelper.GetSelectQuery("BalanceSheetHeadEntry ")
            ' The range filter applies only when both bounds are nonzero; if either is 0, every
            ' row is returned. BETWEEN is inclusive, so enum values 1 and 3 select types 1, 2 and
            ' 3.
            If sEnBSType <> 0 And eEnBSType <> 0 Then
                strSQLQuery = strSQLQuery & " Where BalanceSheetType Between " & sEnBSType & " And " & eEnBSType
            End If
            strSQLQuery = strSQLQuery & " order by IndexID"

            ' The result is always ordered by IndexID, whether or not the range filter was added.
            rs = OpenDataTable(strSQLQuery, "BalanceSheetHeadEntry", True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try

        Return rs

    End Function


#End Region

End Class

'--------------------------------------------------------------------
