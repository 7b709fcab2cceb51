' Serves the OLTASMinorHead lookup table: GetRecord fetches one code, GetList lists the codes,
' AutoNo proposes the next code for a new row, and InsertUpdateRecord saves a DataTable the caller
' has edited. AutoNo looks only at rows whose langid matches the current thread's UI culture name,
' so the next code follows the highest code of that language. Each failure is wrapped by
' LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On
Public Class dOLTASMinorHead
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOLTASMinorHead"
    Protected Const TableName As String = "OLTASMinorHead"
    Public Function GetRecord(ByVal pCode As Int16, Optional ByRef sQuery As System.Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from OLTASMinorHead where code = " & pCode
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim rs As New DataTable
        Dim sSql As String = ""
        Dim lcID As String = System.String.Empty
        Try
            Dim _cInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The culture name, such as en-US, is upper-cased below and compared with
            ' UPPER(langid), so the language match ignores case.
            sSql = _cInfo.TextInfo.CultureName
            Dim sSQl1 As String = "Select max(Code) as Code from OLTASMinorHead where UPPER(langid) = '" & sSql.ToUpper & "'"
            rs = OpenDataTable(sSQl1, TableName, True)
            If rs.Rows.Count > 0 Then
                ' MAX without GROUP BY returns one row even when the language has no rows, holding
                ' DBNull, which gives 1; otherwise it is the highest code plus one, so 14 gives
                ' 15.
                Return IIf(IsDBNull(rs.Rows(0).Item("Code")), 0, (rs.Rows(0).Item("Code"))) + 1
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByVal pOrder As Enums.EnumClass.myListOptions) As DataTable
        Try
            Dim sSql As String
            Dim sdOrder As String
            Dim sWhere As String
            Dim sDelTable As String
            sSql = ""
            sdOrder = ""
            sWhere = ""
            sDelTable = ""
            ' byCode returns only the code column, while ByDescr and All also return descr and
            ' istds; both lists are ordered by code.
            If pOrder = Enums.EnumClass.myListOptions.byCode Then
                sSql = "select m.code from OLTASMinorHead m order by m.code"
            ElseIf pOrder = Enums.EnumClass.myListOptions.ByDescr Or pOrder = Enums.EnumClass.myListOptions.All Then
                sSql = "select m.code ,m.descr,m.istds from OLTASMinorHead m  order by m.code"
            End If

            GetList = OpenDataTable(sSql, TableName, True)
            DropTableExist(sDelTable, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
