' Reads and maintains menu definitions in MenuList_Net and their per-language names and alpha
' codes in MenuFunctionNames, through the query helpers inherited from CBSData.DataCommon.
' GetAllMenus and GetMenus join each menu to its EN-US name row and, when the thread's current
' culture is not en-US, to a row in that language, falling back to the English name when no
' translation exists. GetAllMenus also filters by user and location rights and prunes orphaned
' children with the recursive ParentExists, which relies on the Code primary key it sets. The
' alpha-code methods read, check and write MenuFunctionNames directly, and every public method
' wraps failures with LANVOVEXError and rethrows.
Option Strict On
Option Explicit On


Imports Solroza.Banking.CBS.Enums

Public Class dMenuList
    Inherits CBSData.DataCommon
    '**************************************************************
    'Specify the name of this module.
    '**************************************************************
    Protected Const gModuleName As String = "CBSData.dMenuList"

    '**************************************************************
    'Specify the name of the Table / View.
    '**************************************************************
    Protected Const TableName As String = "MenuList_Net"

    Function GetAllMenus(ByVal iUserLevel As Integer, ByVal pBrType As Enums.EnumClass.BranchTypeEnum, _
                         Optional ByVal blnSystemLock As Boolean = False) As DataTable
        Dim sSql As String
        Dim sLang As String = ""

        Dim rs As DataTable
        Dim StrCode As String
        Dim sFuncName As String
        Dim ParentCode As Integer

        Try
            sSql = String.Empty
            ' The language comes from the calling thread's culture, so the same call can return
            ' different names on different threads; it is compared upper-cased, e.g. "fr-FR"
            ' becomes "FR-FR".
            Dim cultureForSql As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            sLang = cultureForSql.TextInfo.CultureName
            If sLang.Trim.ToUpper = "EN-US" Then
                sFuncName = " b.FunctionName "
            Else
                ' Outside en-US the translated name from alias c is used when present and the
                ' EN-US name from b otherwise.
                sFuncName = " " & GetIsNullForSQL() & "(c.FunctionName,b.FunctionName) "
            End If
            sSql &= " SELECT a.Code," & sFuncName & " AS FunctionName,b.AlphaCode,a.ParentCode, "
            sSql &= " a.MenuLevel,a.IsTitle,a.MenuLink,a.MenuMsg,a.UserRights,a.TermRights,a.ProgID,a.AllowedByBank,"
            sSql &= " a.AllowOtherBranchDefault,a.AllowOtherBranch,a.AllowOffLineDefault,a.AllowOffiline,a.LocationRights,a.MenuType,a.ReportServerRights,a.MenuOrder "
            ' Because this is an inner join to the EN-US row, a menu with no English name entry is
            ' left out entirely.
            sSql &= " FROM Menulist_Net a INNER JOIN MenufunctionNames b ON a.Code=b.Code AND UPPER(b.LangId)='EN-US' "
            ' The rights tests are appended to the inner join's ON clause, which filters like a
            ' WHERE would, and must come before the LEFT JOIN text added below; pBrType's enum
            ' value is a 1-based position in LocationRights just as the level is in UserRights,
            ' and a level of zero or less skips both tests.
            If iUserLevel > 0 Then
                '-- Locaitonrights is a bitmap to address different Branch /HO / SHO
                sSql &= " AND " & GetSubStringForSQL() & "(a.UserRights," & iUserLevel & ",1)='1' AND " & GetSubStringForSQL() & "(a.LocationRights," & pBrType & ",1)='1' "
            End If
            If sLang.Trim.ToUpper <> "EN-US" Then
                ' With no row in this language, c stays null and the fallback to the English name
                ' applies.
                sSql &= " LEFT OUTER JOIN MenufunctionNames c ON b.Code=c.Code AND UPPER(c.LangID)='" & sLang.Trim.ToUpper & "' "
            End If
            ' A menu without MenuOrder sorts by its own code, e.g. code 30 with no MenuOrder falls
            ' between orders 25 and 35; Code breaks ties.
            sSql &= " ORDER BY " & GetIsNullForSQL() & "(a.MenuOrder,a.code),a.Code "

            rs = OpenDataTable(sSql, TableName, True)
            ' The primary key on Code is what lets ParentExists use Rows.Find; duplicate codes in
            ' the result would make this assignment fail.
            rs.PrimaryKey = New DataColumn() {rs.Columns("Code")}

            ' Synch needed for Online / Offline Editing
            '-- The following is the list of menu items
            '7 - EOD,8 - Set Cash Balance,9 - Reconcillation,10 - Logout / Terminal Lock,12 - Sanction Off-Line Transactions, 
            If blnSystemLock Then
                ' Both ends carry commas so that IndexOf matches whole codes only: code 1 looks
                ' for ",1,", which is not inside ",10," or ",12,", so that row is deleted.
                StrCode = ",7,8,9,10,12,"

                ' Delete those Teller Menu Items which Branch Opts for Online Editing (not listed above)
                Dim rrow As DataRow
                For Each rrow In rs.Select("ParentCode = 0")
                    If StrCode.IndexOf("," & rrow.Item("Code").ToString & ",") < 0 Then
                        rrow.Delete()
                    End If
                Next
                ' Accepting the deletions removes those rows so the Find calls below treat their
                ' children as orphans.
                rs.AcceptChanges()
            End If

            'Now we have to delete all the child whose parents does not exists any longer
            Dim ParentRow As DataRow

            'select all child menus
            For Each ParentRow In rs.Select("ParentCode > 0")
                ' Select returns a fixed array, so deleting inside this loop is safe for the
                ' iteration; since ParentExists walks the full ancestor chain, the visiting order
                ' does not change which rows are removed.
                If ParentRow.IsNull("ParentCode") Then
                    ParentCode = 0
                Else
                    ParentCode = CInt(ParentRow.Item("ParentCode"))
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
            ' The column list comes from dbHelper.GetFieldNames for this table; an unknown MenuID
            ' yields an empty table.
            Return OpenDataTable("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM MenuList_Net WHERE Code=" & MenuID, TableName, True)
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
            ' The result is True only when a row with this progid has '1' at position pUserLvl of
            ' userrights; the initial True is overwritten on every path that does not throw.
            sSql = "select code from MenuList_Net where progid=" & pProgId & " and substring(userrights," & pUserLvl & ",1)='1'"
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
            ' Only codes are fetched; the table is stored in the ByRef rs and also returned as
            ' Object.
            sSql = "select code from MenuList_Net where substring(userrights," & pUserLevel & ",1)='1' order by code"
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
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from MenuList_Net where code=" & pCode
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
            ' Added rows are numbered consecutively from the value GetNextCodeNo returns, e.g. 41
            ' then 42 for two new rows; rows in other states keep their codes.
            dblNextVal = GetNextCodeNo(TableName)
            For Each drow In rs.Rows
                If drow.RowState = DataRowState.Added Then
                    drow("Code") = dblNextVal
                    dblNextVal = dblNextVal + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetAllMenus, this applies no rights filter, no pruning and no primary key; it returns
    ''' every menu whose MenuType, with null counted as 0, equals pMenuType, with names and order
    ''' built the same way.
    ''' </summary>
    Function GetMenus(ByVal pMenuType As Short) As DataTable
        Dim sSql As String
        Dim sLang As String = ""

        Dim rs As DataTable = Nothing
        Dim sFuncName As String

        Try
            sSql = String.Empty
            Dim cultureForSql As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            sLang = cultureForSql.TextInfo.CultureName
            If sLang.Trim.ToUpper = "EN-US" Then
                sFuncName = " b.FunctionName "
            Else
                sFuncName = " " & GetIsNullForSQL() & "(c.FunctionName,b.FunctionName) "
            End If
            sSql &= " SELECT a.Code," & sFuncName & " AS FunctionName,b.AlphaCode,a.ParentCode, "
            sSql &= " a.MenuLevel,a.IsTitle,a.MenuLink,a.MenuMsg,a.UserRights,a.TermRights,a.ProgID,a.AllowedByBank,"
            sSql &= " a.AllowOtherBranchDefault,a.AllowOtherBranch,a.AllowOffLineDefault,a.AllowOffiline,a.LocationRights,a.MenuType,a.ReportServerRights,a.MenuOrder "
            sSql &= " FROM Menulist_Net a INNER JOIN MenufunctionNames b ON a.Code=b.Code AND UPPER(b.LangId)='EN-US' AND " & GetIsNullForSQL() & "(a.MenuType,0)=" & pMenuType
            If sLang.Trim.ToUpper <> "EN-US" Then
                sSql &= " LEFT OUTER JOIN MenufunctionNames c ON b.Code=c.Code AND UPPER(c.LangID)='" & sLang.Trim.ToUpper & "' "
            End If
            sSql &= " ORDER BY " & GetIsNullForSQL() & "(a.MenuOrder,a.code),a.Code "

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenus", gModuleName, True)
        End Try
        Return rs

    End Function

    'To check if parent menu exists or not
    Private Function ParentExists(ByVal ParentCode As Integer, ByVal dt As DataTable) As Boolean
        Dim row As DataRow

        ' Zero or less marks a top-level item and ends the walk with True; a missing row anywhere
        ' up the chain gives False, e.g. 15 to 5 to 0 succeeds only while row 5 is still in the
        ' table.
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

    Function GetAlphacCode(ByVal pMenuID As Long) As String
        Dim rs As DataTable
        Dim rsLang As DataView
        Dim strAlphaCode As String = ""
        Dim dr As DataRow
        Try
            ' Language ids are upper-cased in the query so the filter below matches stored ids of
            ' any case.
            rs = OpenDataTable("SELECT UPPER(LangId) as LangId,AlphaCode FROM MenuFunctionNames WHERE Code=" & pMenuID, "", True)
            rsLang = rs.DefaultView
            ' RowFilter changes only the default view; the loop below still walks every row of rs,
            ' including a blank EN-US row.
            rsLang.RowFilter = "LangId='EN-US'"
            ' The EN-US alpha code wins when non-blank; otherwise the first non-blank code in
            ' returned row order is used, and an empty string is returned when none exists.
            If rsLang.Count > 0 AndAlso rsLang(0)("AlphaCode").ToString.Trim <> "" Then
                strAlphaCode = rsLang(0)("AlphaCode").ToString.Trim
            Else
                For Each dr In rs.Rows
                    If dr("AlphaCode").ToString.Trim <> "" Then
                        strAlphaCode = dr("AlphaCode").ToString.Trim
                        Exit For
                    End If
                Next
            End If

            Return strAlphaCode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlphacCode", gModuleName, True)
        End Try
    End Function


    Function CheckDuplicateAlphaCode(ByVal pMenuId As Integer, ByVal pAlphaCode As String) As Boolean
        Try
            ' Appending an empty string turns Nothing into text, and upper-casing matches the
            ' UPPER(AlphaCode) comparison so the check ignores case; a blank code is never
            ' reported as a duplicate.
            pAlphaCode = (pAlphaCode & "").Trim.ToUpper
            If pAlphaCode = "" Then
                Return False
            End If

            ' Rows of the menu itself are excluded by Code<>pMenuId, so keeping a menu's own code
            ' is not a duplicate; single quotes are doubled for the SQL literal.
            Dim TotalCount As Object = Me.ExecuteScalar("SELECT Count(*) FROM MenuFunctionNames WHERE UPPER(AlphaCode)='" & pAlphaCode.Replace("'", "''") & "' and Code<>" & pMenuId, True)


            'Check the TotalCount for nothing value      
            If TotalCount IsNot Nothing Then
                'Check the TotalCount for DBnull     
                If IsDBNull(TotalCount) = True Then
                    ' Nothing, DBNull and a zero count all end at BlockReturnFalse, while any
                    ' positive count returns True.
                    GoTo BlockReturnFalse
                End If

                'Match the TotalCount value.
                If CInt(TotalCount) = 0 Then
                    GoTo BlockReturnFalse
                Else
                    Return True
                End If
            Else
BlockReturnFalse:
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateAlphaCode", gModuleName, True)
        End Try
    End Function

    Function UpdateAlphaCode(ByVal pMenuID As Long, ByVal pAlphaCode As String, ByVal pFunctionName As String) As Boolean
        Dim holdCount As Integer
        Try
            ' The alpha code is stored upper-cased, matching how CheckDuplicateAlphaCode compares
            ' codes.
            pAlphaCode = (pAlphaCode & "").Trim.ToUpper
            pFunctionName = (pFunctionName & "").Trim
            Const TimeOut As Short = 180
            ' The update touches every language row with this Code, so all languages share one
            ' alpha code; the same TimeOut is passed for both statements.
            holdCount = ExecuteQuery("Update MenuFunctionNames Set AlphaCode='" & pAlphaCode.Replace("'", "''") & "' WHERE Code=" & pMenuID, True, TimeOut)

            ' When no name row exists for the menu at all, an EN-US row carrying pFunctionName is
            ' inserted, which is the row the EN-US inner join in GetAllMenus needs.
            If holdCount = 0 Then
                holdCount = ExecuteQuery("Insert Into MenuFunctionNames (LangId,Code,FunctionName,AlphaCode)  Values ('EN-US'," & pMenuID & ",'" & pFunctionName.Replace("'", "''") & "','" & pAlphaCode.Replace("'", "''") & "'" & ")", True, TimeOut)
            End If
            ' True is returned whenever neither statement throws, whether a row was updated or
            ' inserted.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAlphaCode", gModuleName, True)
        End Try
    End Function
End Class
