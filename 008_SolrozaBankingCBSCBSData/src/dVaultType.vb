' Reads and saves vault types, stored as one row per VaultType and LangID so that each type can
' have a description per language, with the en-US rows as the base set. Reads take the current UI
' culture's name from the thread and fall back to the en-US row where a type has no row in that
' language. InsertUpdateRecord either numbers brand-new types or stamps an existing type number on
' every row, depending on pEnUS. BaseType groups the types: GetBaseTypeWiseVaultType filters on it
' and GetListDescr turns it into a name.
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization
Imports System.Resources
Imports System.Threading

Public Class dVaultType
    Inherits DataCommon

#Region "Class Level Variables & Constants"

    Private Const TableName As String = "VaultType"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVaultType"

#End Region


    Public Function GetRecord(ByVal pVaultType As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' There is no LangID filter, so every language row of the type comes back.
            Dim sQuery As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE VaultType={1} ", TableName, pVaultType)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable, ByVal pEnUS As Integer, ByVal pVaultType As Integer) As Boolean
        Dim nextCode As Long
        Dim bResult As Boolean = False

        Try
            ' With pEnUS 0, each Added row gets a new number from GetNextAutoNo on the VaultType
            ' column, counting on per row. Otherwise every row, whatever its state, gets
            ' pVaultType, so all rows in the table carry the same type number.
            If pEnUS = 0 Then
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        If nextCode = 0 Then
                            nextCode = GetNextAutoNo(TableName, TableName)
                        End If
                        dr(TableName) = nextCode
                        nextCode = nextCode + 1
                    End If
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    dr(TableName) = pVaultType
                Next
            End If

            bResult = UpdateDataTable(dt)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByRef pListOption As EnumClass.myListOptions) As DataTable
        Dim dt As DataTable
        Dim sSql As String = ""
        Dim AppLangID As String = ""
        Dim sField As String = String.Empty
        Dim sTable As String = String.Empty
        Dim objLocalFormat As CultureInfo
        Try
            objLocalFormat = Thread.CurrentThread.CurrentUICulture
            AppLangID = objLocalFormat.TextInfo.CultureName
            ' An option not handled here leaves dt as Nothing, which is what the caller gets back.
            If pListOption = EnumClass.myListOptions.ListINIDWise Then
                sSql = "SELECT VaultType FROM VaultType WHERE upper(LangID) ='EN-US' ORDER BY VaultType "
                dt = OpenDataTable(sSql)
            ElseIf pListOption = EnumClass.myListOptions.ListDescrWithINID Then
                ' The self-join picks the current-language description when one exists and the
                ' en-US description otherwise. Type ids and BaseType always come from the en-US
                ' row.
                sField = "a.VaultType,a.BaseType, " & GetIsNullForSQL() & "(b.Description,a.Description) AS Description "
                sSql = "SELECT " & sField & " FROM VaultType a LEFT OUTER JOIN VaultType b ON a.VaultType=b.VaultType AND b.LangID='" & AppLangID & "' " & _
                        " WHERE upper(a.LangID) ='EN-US' ORDER BY a.VaultType"
                dt = OpenDataTable(sSql)
            ElseIf pListOption = EnumClass.myListOptions.ListLangId Then
                ' The UNION returns the current-language rows plus the en-US rows of types that
                ' have none. For example, with fr-FR a type with a French row shows that row,
                ' while a type with only an en-US row shows the English one. Unlike the en-US
                ' test, LangID is compared to the culture name without upper-casing.
                sSql = dbHelper.GetSelectQuery(TableName) & " WHERE LangID='" & AppLangID & "' " & _
                      " UNION " & dbHelper.GetSelectQuery(TableName) & " WHERE upper(LangID) ='EN-US' AND VaultType NOT IN (SELECT VaultType FROM VaultType WHERE LangID='" & AppLangID & "') " & _
                       " ORDER BY VaultType "
                dt = OpenDataTable(sSql)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' LangID is upper-cased before the comparison, so stored rows match whatever case their en-US
    ''' LangID uses.
    ''' </summary>
    Public Function GetRecordEnUS(ByVal pVaultType As Short) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE VaultType = " & pVaultType & " AND upper(LangID) ='EN-US'"
            GetRecordEnUS = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordEnUS", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' No language filter is applied, so a type with several language rows appears once per
    ''' language.
    ''' </summary>
    Public Function GetBaseTypeWiseVaultType(ByVal pBaseVault As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sQuery As String = String.Format("SELECT vaultType,Description  FROM {0} WHERE BaseType = " & pBaseVault & "  ORDER BY vaultType", TableName)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWiseVaultType", gModuleName)
        End Try
        Return dt
    End Function
    Public Function GetListDescr() As DataTable
        Dim dt As DataTable = Nothing
        Dim AppLangID As String = ""
        Dim objLocalFormat As CultureInfo
        Try


            objLocalFormat = Thread.CurrentThread.CurrentUICulture
            AppLangID = objLocalFormat.TextInfo.CultureName

            ' Both halves of the UNION compare upper-cased LangID, so the culture name matches
            ' regardless of case. BaseType 1 to 6 becomes a name, and any other value becomes
            ' null.
            Dim sQuery As String = " SELECT t.VaultType, t.Description,  case when t.BaseType =1 then 'InCirculation'  " & _
                  "  when t.BaseType =2 then 'Storage'" & _
                  " when t.BaseType =3 then 'NewNotes'  " & _
                  "  when t.BaseType =4 then 'Destruction'" & _
                  " when t.BaseType =5 then 'FederalReserve'  " & _
                  "  when t.BaseType =6 then 'MixedNotes' end as BaseType  " & _
                  " FROM VaultType t where Upper(t.LangID) = '" & AppLangID.ToUpper & "'  " & _
                  " UNION" & _
                  " SELECT t.VaultType, t.Description, " & _
                  " case when t.BaseType =1 then 'InCirculation'   " & _
                  " when t.BaseType =2 then 'Storage'" & _
                  " when t.BaseType =3 then 'NewNotes'   " & _
                  " when t.BaseType =4 then 'Destruction'" & _
                  " when t.BaseType =5 then 'FederalReserve'   " & _
                  " when t.BaseType =6 then 'MixedNotes' end as BaseType  " & _
                  " FROM VaultType t where upper(t.LangID) ='EN-US' AND t.VaultType NOT IN(SELECT VaultType FROM VaultType WHERE Upper(LangID)='" & AppLangID.ToUpper & "') " & _
                  " Order By " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " VaultType ", " t.VaultType ")

            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListDescr", gModuleName)
        End Try
        Return dt
    End Function
End Class
