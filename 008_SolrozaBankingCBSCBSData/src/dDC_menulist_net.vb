' Reads and saves menu rows of the DC_menulist_net table through the query helpers inherited from
' CBSData.DataCommon, and every public method wraps a failure with LANVOVEXError before rethrowing
' it. GetAllMenus is the main path: it loads the rows a user level may see and keys the table on
' Code. It can optionally keep only a fixed set of top-level items, then prunes every row whose
' ancestor chain no longer reaches a top-level item, using the recursive ParentExists. The other
' methods are single queries, or a save that numbers new rows before writing them.
Option Strict On
Option Explicit On


Imports Solroza.Banking.CBS.Enums

Public Class dDC_menulist_net
    Inherits CBSData.DataCommon
    '**************************************************************
    'Specify the name of this module.
    '**************************************************************
    Protected Const gModuleName As String = "CBSData.dMenuList"

    '**************************************************************
    'Specify the name of the Table / View.
    '**************************************************************
    Protected Const TableName As String = "DC_menulist_net"

    ''' <summary>
    ''' AlphaCode, TermRights, ProgID, the Allow flags, LocationRights, MenuType and
    ''' ReportServerRights come back from the select as constant '' or 0, so every row carries the
    ''' same values there whatever is stored.
    ''' </summary>
    Function GetAllMenus(ByVal iUserLevel As Integer, ByVal pBrType As Enums.EnumClass.BranchTypeEnum, _
                         Optional ByVal blnSystemLock As Boolean = False) As DataTable
        Dim sSql As String

        Dim rs As DataTable
        Dim StrCode As String
        Dim sFuncName As String
        Dim ParentCode As Integer

        Try
            sSql = String.Empty

            sFuncName = " a.FunctionName "
            sSql &= " SELECT a.Code," & sFuncName & " AS FunctionName,'' as AlphaCode,a.ParentCode, "
            sSql &= " a.MenuLevel,a.IsTitle,a.MenuLink,a.MenuMsg,a.UserRights,'' as TermRights,0 as ProgID,0 as AllowedByBank,"
            sSql &= " 0 as AllowOtherBranchDefault,0 as AllowOtherBranch,0 as AllowOffLineDefault,0 as AllowOffiline, '' as LocationRights,0 as MenuType,'' as ReportServerRights "
            sSql &= " FROM DC_menulist_net a "
            ' A level of zero or less skips the rights filter and returns all rows; otherwise the
            ' character at 1-based position iUserLevel of UserRights must be '1', e.g. level 3
            ' keeps a row whose UserRights is "0010".
            If iUserLevel > 0 Then
                sSql &= " where  " & GetSubStringForSQL() & "(a.UserRights," & iUserLevel & ",1)='1' "
            End If
            sSql &= " ORDER BY a.Code "

            rs = OpenDataTable(sSql, TableName, True)
            ' The primary key on Code is what lets ParentExists use Rows.Find; setting it fails if
            ' the query returns duplicate codes.
            rs.PrimaryKey = New DataColumn() {rs.Columns("Code")}

            ' Synch needed for Online / Offline Editing
            '-- The following is the list of menu items
            '7 - EOD,8 - Set Cash Balance,9 - Reconcillation,10 - Logout / Terminal Lock,12 - Sanction Off-Line Transactions, 
            If blnSystemLock Then
                ' Both ends carry commas so that IndexOf matches whole codes only: code 1 looks
                ' for ",1,", which is not found inside ",10," or ",12,", so that row is deleted.
                StrCode = ",7,8,9,10,12,"

                ' Delete those Teller Menu Items which Branch Opts for Online Editing (not listed above)
                Dim rrow As DataRow
                For Each rrow In rs.Select("ParentCode = 0")
                    If StrCode.IndexOf("," & rrow.Item("Code").ToString & ",") < 0 Then
                        rrow.Delete()
                    End If
                Next
                ' Accepting the deletions removes those rows, so the Find calls below no longer
                ' see them and their children count as orphans.
                rs.AcceptChanges()
            End If

            'Now we have to delete all the child whose parents does not exists any longer
            Dim ParentRow As DataRow

            'select all child menus
            For Each ParentRow In rs.Select("ParentCode > 0")
                ' Select returns a fixed array, so deleting rows inside this loop does not disturb
                ' the iteration; because ParentExists walks the whole ancestor chain, a grandchild
                ' whose top-level ancestor was removed is deleted even if its direct parent has
                ' not been visited yet.
                If ParentRow.IsNull("ParentCode") Then
                    ParentCode = 0
                Else
                    ParentCode = CType(ParentRow.Item("ParentCode"), Integer)
                End If

                'check if parents exists or not else delete the child also
                If ParentExists(ParentCode, rs) = False Then
                    ParentRow.Delete()
                End If
            Next

            rs.AcceptChanges()
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllMenus", gModuleName, True)
        End Try
    End Function


    Function GetMenu(ByVal MenuID As Long) As DataTable
        Try
            ' Returns every column of the row whose Code equals MenuID, or an empty table when
            ' none matches.
            Return OpenDataTable("SELECT * FROM DC_menulist_net WHERE Code=" & MenuID, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", gModuleName, True)
        End Try
    End Function
    Function GetMenuByParentID(ByVal ParentCode As Long) As DataTable
        Try
            ' Only direct children are returned; deeper descendants need further calls.
            Return OpenDataTable("SELECT * FROM DC_menulist_net WHERE ParentCode=" & ParentCode, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", gModuleName, True)
        End Try
    End Function
    Function IsFunctionAllow(ByVal pUserLvl As Short, ByVal pProgId As Integer) As Boolean
        Dim rs As DataTable
        Dim sSql As String
        'return TRUE If INACTIVE
        Try
            IsFunctionAllow = True
            ' The result is True only when some row with this progid has '1' at position pUserLvl
            ' of userrights; the True set just above is overwritten on every path that does not
            ' throw.
            sSql = "select code from DC_menulist_net where progid=" & pProgId & " and substring(userrights," & pUserLvl & ",1)='1'"
            rs = OpenDataTable(sSql, TableName, True)

            If rs.Rows.Count <= 0 Then
                IsFunctionAllow = False
            Else
                IsFunctionAllow = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFunctionAllow", gModuleName, True)

        End Try
    End Function

    Function GetRsForMenuEn_Disable(ByRef rs As DataTable, ByVal pUserLevel As Short, ByVal pMenuType As Short) As Object
        'BrType=Branch Type , USER LEVEL=USER LEVEL, MenuType=1 for H.O & 2 for Branch Menu
        Try
            Dim sSql As String
            ' Only the code column is fetched; the table is both stored in the ByRef rs and
            ' returned as Object.
            sSql = "select code from DC_menulist_net where substring(userrights," & pUserLevel & ",1)='1' order by code"
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForMenuEn_Disable", gModuleName, True)
        End Try
    End Function

    Function GetRecord(ByVal pCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            ' A supplied sQuery replaces the whole statement, so pCode is then ignored.
            If IsNothing(sQuery) Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from DC_menulist_net where code=" & pCode
            Else
                sSql = CStr(sQuery)
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblNextVal As Double
        Dim drow As DataRow
        Try
            ' New rows get consecutive codes starting at the value from GetNextCodeNo: if it
            ' returns 41 and two rows were added, they get 41 and 42, while rows in any other
            ' state keep their codes.
            dblNextVal = GetNextCodeNo(TableName)
            For Each drow In rs.Rows
                If drow.RowState = DataRowState.Added Then
                    drow("Code") = dblNextVal
                    dblNextVal = dblNextVal + 1
                End If
            Next
            ' The return value is whatever UpdateDataTable reports for the save.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    'To check if parent menu exists or not
    Private Function ParentExists(ByVal ParentCode As Integer, ByVal dt As DataTable) As Boolean
        Dim row As DataRow

        ' Zero or less marks a top-level item and ends the walk with success; e.g. for a row whose
        ' chain is 15 to 5 to 0, Find(5) succeeds and its ParentCode of 0 returns True, but if row
        ' 5 was removed Find returns Nothing and the answer is False.
        If ParentCode <= 0 Then Return True

        'Code column is the primary key, so the Find method is used instead of Select.
        row = dt.Rows.Find(ParentCode)

        If IsNothing(row) Then Return False
        If row.IsNull("ParentCode") Then
            ParentCode = 0
        Else
            ParentCode = CType(row.Item("ParentCode"), Integer)
        End If

        Return ParentExists(ParentCode, dt)
    End Function

   
End Class
