' Supplies the menu tree from RM_menulist_net together with per-language names and short alpha
' codes from RM_MenufunctionNames. Access is controlled by flag strings: a menu is open to user
' level N when character N of UserRights is '1', and to a branch type when the matching character
' of LocationRights is '1'. These checks use the SQL substring function from GetSubStringForSQL.
' GetAllMenus joins names for the current thread culture with an English fallback, then drops rows
' whose chain of parents is broken, using the recursive ParentExists. Other methods read menus,
' check rights for a program ID, number new rows before saving, and read or upsert alpha codes.
#Region "Imports"
Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Utility
#End Region

Public Class dRM_menulist_net
    Inherits DataCommon

#Region "Data Handler for Table"

    ''' <summary>
    ''' Module name passed to LANVOVEXError when an error is rethrown.
    ''' </summary>
    Protected Const gModuleName As String = "CBSData.dRM_menulist_net"
    Protected Const TableName As String = "RM_menulist_net"

#End Region

#Region "Methods"

    ''' <summary>
    ''' An iUserLevel of zero or less skips the rights filter and returns every menu.
    ''' </summary>
    Public Function GetAllMenus(ByVal iUserLevel As Integer, ByVal pBrType As EnumClass.BranchTypeEnum, Optional ByVal blnSystemLock As Boolean = False) As DataTable
        Dim ci As CultureInfo
        Dim culturename As String = ""
        Dim ArrDeletedRows() As DataRow
        Try
            Dim iParentCode As Integer
            Dim strFunctionName As String
            Dim strQuery As String
            strQuery = String.Empty
            ci = Thread.CurrentThread.CurrentCulture
            culturename = ci.TextInfo.CultureName

            ' For en-US only the English name from alias b is used. Other cultures try c (the
            ' current language), then b (English), then the menu table's own FunctionName, by
            ' nesting the null-replacement function from GetIsNullForSQL.
            If culturename.Trim().ToUpper() = "EN-US" Then
                strFunctionName = " b.FunctionName "
            Else
                strFunctionName = " " & GetIsNullForSQL() & "(" & GetIsNullForSQL() & "(c.FunctionName,b.FunctionName),a.FunctionName) "
            End If

            strQuery += " SELECT a.Code," & strFunctionName & " AS FunctionName,b.AlphaCode,a.ParentCode, "
            strQuery += " a.MenuLevel,a.IsTitle,a.MenuLink,a.MenuMsg,a.UserRights,a.TermRights,a.ProgID,a.AllowedByBank,"
            strQuery += " a.AllowOtherBranchDefault,a.AllowOtherBranch,a.AllowOffLineDefault,a.AllowOffiline,a.LocationRights,a.MenuType,a.ReportServerRights "
            ' The language test sits in the ON clause, so a menu with no English row still
            ' appears, with a NULL name from b.
            strQuery += " FROM RM_Menulist_Net a LEFT OUTER JOIN RM_MenufunctionNames b ON a.Code=b.Code AND UPPER(b.LangId)='EN-US' "
            If culturename.Trim().ToUpper() <> "EN-US" Then
                ' The culture name is embedded upper-cased; for example, "fr-FR" becomes 'FR-FR'.
                strQuery += " LEFT OUTER JOIN RM_MenufunctionNames c ON a.Code=c.Code AND UPPER(c.LangID)='" & culturename.Trim().ToUpper() & "' "
            End If

            If iUserLevel > 0 Then
                ' Example: iUserLevel 3 and a branch type with value 2 require character 3 of
                ' UserRights and character 2 of LocationRights to be '1'. SQL substring positions
                ' start at 1.
                strQuery &= " WHERE " & GetSubStringForSQL() & "(a.UserRights," & iUserLevel & ",1)='1' AND " & GetSubStringForSQL() & "(a.LocationRights," & CType(pBrType, Integer) & ",1)='1' "
            End If

            strQuery &= " ORDER BY a.Code "

            Dim dt As DataTable = OpenDataTable(strQuery, TableName, True)
            ' The key on Code lets ParentExists use Rows.Find. Duplicate Code values would make
            ' this assignment throw.
            dt.PrimaryKey = New DataColumn() {dt.Columns("Code")}

            ' Only child rows are checked; root rows always stay.
            ArrDeletedRows = dt.Select("ParentCode > 0")
            For Each dr As DataRow In ArrDeletedRows
                If dr.IsNull("ParentCode") Then
                    iParentCode = 0
                Else
                    iParentCode = dr("ParentCode")
                End If
                ' Select returns an array snapshot, so marking rows deleted inside the loop does
                ' not disturb the iteration.
                If Not ParentExists(iParentCode, dt) Then dr.Delete()
            Next

            ' AcceptChanges removes the rows marked deleted. For example, a child whose parent
            ' lacked the user's rights is dropped along with it.
            dt.AcceptChanges()
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllMenus", gModuleName, True)
        End Try

    End Function

    Public Function GetMenu(ByVal MenuID As Long) As DataTable
        Try
            Return Me.OpenDataTable("SELECT * FROM RM_menulist_net WHERE Code=" & MenuID, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", gModuleName, True)
        End Try

    End Function
    Public Function GetMenuByParentID(ByVal ParentCode As Long) As DataTable
        Try
            Return Me.OpenDataTable("SELECT * FROM RM_menulist_net WHERE ParentCode=" & ParentCode, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", gModuleName, True)
        End Try

    End Function

    Public Function IsFunctionAllow(ByVal pUserLvl As Short, ByVal pProgId As Integer) As Boolean
        Try
            Dim rs As DataTable
            Dim sSql As String
            IsFunctionAllow = True

            ' The function is allowed when at least one menu with this program ID grants character
            ' pUserLvl of userrights.
            sSql = "select code from RM_menulist_net where progid=" & pProgId & " and " & GetSubStringForSQL() & "(userrights," & pUserLvl & ",1)='1'"
            rs = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count <= 0 Then
                IsFunctionAllow = False
                Exit Function
            Else
                IsFunctionAllow = True
            End If

            rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFunctionAllow", gModuleName, True)
        End Try
    End Function

    Public Function GetRsForMenuEn_Disable(ByRef rs As DataTable, _
            ByVal pUserLevel As Short, ByVal pMenuType As Short) As Object
        Try
            Dim SQL As String
            ' The codes open to this user level are both stored in the ByRef rs and returned.
            SQL = "select code from RM_menulist_net where " & GetSubStringForSQL() & "(userrights," & pUserLevel & ",1)='1' order by code"
            rs = OpenDataTable(SQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForMenuEn_Disable", gModuleName, True)
        End Try

    End Function

    Public Function GetRecord(ByVal pCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            '************* Code to generate query string start 
            Dim sSql As String

            If IsNothing(sQuery) Then
                ' With no sQuery, the row is selected by code. A supplied sQuery runs verbatim and
                ' pCode is ignored.
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from RM_menulist_net where code=" & pCode
            Else
                sSql = CType(sQuery, String)
            End If
            '************* Code to generate query string stop 
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nCodeNo As Double
            Dim nRow As DataRow
            ' GetNextCodeNo is called once, and added rows are numbered consecutively from its
            ' result. For example, 500 with three added rows gives 500, 501 and 502. Modified and
            ' deleted rows keep their Code.
            nCodeNo = GetNextCodeNo(TableName)
            For Each nRow In rs.Rows
                If nRow.RowState = DataRowState.Added Then
                    nRow("Code") = nCodeNo
                    nCodeNo = nCodeNo + 1
                End If
            Next

            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Walks up the parent chain recursively. It returns True on reaching a ParentCode of zero or
    ''' less, and False as soon as an ancestor is missing from dt. Parent links must not form a
    ''' cycle, because nothing else stops the recursion.
    ''' </summary>
    Private Function ParentExists(ByVal ParentCode As Integer, ByVal dt As DataTable) As Boolean
        If ParentCode <= 0 Then Return True
        Dim drMenu As DataRow = dt.Rows.Find(ParentCode)

        If IsNothing(drMenu) Then
            Return False
        Else
            If drMenu.IsNull("ParentCode") Then
                ParentCode = 0
            Else
                ParentCode = drMenu("ParentCode")
            End If
            Return ParentExists(ParentCode, dt)
        End If
    End Function

    Public Function GetAlphacCode(pMenuID As Long) As String
        Dim dt As DataTable
        Dim tmpDv As DataView
        Dim tmpAlphaCode As String = ""
        Dim dr As DataRow
        Try
            ' LangId is upper-cased in SQL so the 'EN-US' filter matches however the language is
            ' stored.
            dt = OpenDataTable("SELECT UPPER(LangId) as LangId,AlphaCode FROM RM_MenuFunctionNames WHERE Code=" & pMenuID, "", True)
            tmpDv = dt.DefaultView
            tmpDv.RowFilter = "LangId='EN-US'"
            ' A non-blank English alpha code is preferred. Otherwise the first non-blank code in
            ' any language is used, or "" if there is none.
            If tmpDv.Count > 0 AndAlso tmpDv(0)("AlphaCode").ToString().Trim() <> "" Then
                tmpAlphaCode = tmpDv(0)("AlphaCode").ToString().Trim()
            Else
                For Each dr In dt.Rows
                    If dr("AlphaCode").ToString().Trim() <> "" Then
                        tmpAlphaCode = dr("AlphaCode").ToString().Trim()
                        Exit For
                    End If
                Next
            End If
            Return tmpAlphaCode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlphacCode", gModuleName, True)
        End Try
    End Function

    Public Function CheckDuplicateAlphaCode(pMenuId As Integer, pAlphaCode As String) As Boolean
        Try
            ' Concatenating with "" turns Nothing into "", so Trim cannot throw.
            pAlphaCode = String.Concat(pAlphaCode, "").Trim().ToUpper()
            ' A blank alpha code never counts as a duplicate.
            If pAlphaCode = "" Then Return False
            ' The menu itself is excluded, so saving its own existing code again is not a
            ' duplicate. The comparison ignores case.
            Dim obj As Object = Me.ExecuteScalar("SELECT Count(*) FROM RM_MenuFunctionNames WHERE UPPER(AlphaCode)='" & pAlphaCode.Replace("'", "''") & "' and Code<>" & pMenuId, True)
            If obj Is Nothing OrElse IsDBNull(obj) OrElse CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateAlphaCode", gModuleName, True)
        End Try
    End Function

    Public Function UpdateAlphaCode(pMenuID As Long, pAlphaCode As String, pFunctionName As String) As Boolean
        Try
            pAlphaCode = String.Concat(pAlphaCode, "").Trim().ToUpper()
            pFunctionName = String.Concat(pFunctionName, "").Trim()
            ' Sets AlphaCode on every language row of the menu. Only when no row was updated is an
            ' English row inserted, using the given function name.
            Dim iReturnValue As Integer = ExecuteQuery("Update RM_MenuFunctionNames Set AlphaCode='" & pAlphaCode.Replace("'", "''") & "' WHERE Code=" & pMenuID, True, 180)
            If iReturnValue = 0 Then
                iReturnValue = ExecuteQuery("Insert Into RM_MenuFunctionNames (LangId,Code,FunctionName,AlphaCode)  Values ('EN-US'," & pMenuID & ",'" & pFunctionName.Replace("'", "''") & "','" & pAlphaCode.Replace("'", "''") & "'" & ")", True, 180)
            End If
            ' Returns True whatever the insert returned.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAlphaCode", gModuleName, True)
        End Try
    End Function
#End Region

End Class
