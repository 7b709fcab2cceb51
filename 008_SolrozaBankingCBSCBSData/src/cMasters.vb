' Data access for the collection-agent city map and the collection-agent account mapping tables,
' both built on DataCommon. Reads compose SQL and return DataTables from OpenDataTable; saves hand
' the caller's table to UpdateDataTable. New keys come from max-plus-one queries (agent code,
' batch id) or, for mapping rows, from GetNextAutoNo. Both pending-authorisation lists apply one
' rule: if the branch enables department-wise authorisation, only rows entered by users of the
' requester's department are shown.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient


Public Class dCMSCollAgentCityMap
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCMSCollAgentCityMap"
    Private Const TableName As String = "CMSCollAgentCityMap"

    ''' <summary>
    ''' When sQuery is given, that text runs as is and pAgentCode is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAgentCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where  CollectionAgentCode = " & pAgentCode
            Else
                strSQL = sQuery
            End If
            GetRecord = Me.OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' No key is filled in here; CollectionAgentCode must already be set, for example from
    ''' GetAutoNo.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = Me.UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The coalesced maximum is 0 on an empty table, so the first code is 1; with a maximum of 7
    ''' the result is 8.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Try
            Dim sQuery As String = ""
            Dim ds As DataTable
            ds = New DataTable

            sQuery = " select " & Me.GetIsNullForSQL & "(max(CollectionAgentCode),0)+1 as CollectionAgentCode from CMSCollAgentCityMap "

            ds = Me.OpenDataTable(sQuery, TableName, True)
            GetAutoNo = CInt(Val(ds.Rows(0).Item("CollectionAgentCode")))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try

    End Function
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where " & Me.GetIsNullForSQL + "(status,0) = 0 "
            GetList = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Soft delete: the row stays with Status 9, which GetList's Status 0 filter leaves out.
    ''' Returns True whether or not the code existed.
    ''' </summary>
    Public Function DeleteRecord(ByVal pAgentCode As Integer) As Boolean
        Try
            Dim sQuery As String
            sQuery = "update CMSCollAgentCityMap set status = 9 where CollectionAgentCode = " & pAgentCode & " "
            Me.ExecuteQuery(sQuery, True, 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows whose Authorised is 0 or null, with the operator's AlphaCode, which is null when
    ''' no user matches. Row 0 of the branch record is read directly, so the branch must exist. When
    ''' it has UserDeptWiseAutho = 1, user pSpr's department is looked up. A positive value limits
    ''' the list to that department, and 0, including a null department, returns an empty table.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim deptWise As Integer
        Dim objBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim whereClause As String = ""
        Try
            dt = objBranchMaster.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) AndAlso dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                deptWise = Me.ExecuteScalar("select " + Me.GetIsNullForSQL + "(userdeptcode,0) from users where code=" & pSpr, True)
                If deptWise > 0 Then whereClause = " and u.userdeptcode=" & deptWise & " "
                If deptWise <= 0 Then Return New DataTable
            End If
            sQuery = "select c.CollectionAgentCode,c.CityCode ,u.AlphaCode as Opr,c.EntryNode ," + Me.GetIsNullForSQL + "(c.Status,0) as status " & _
                    " from CMSCollAgentCityMap c LEFT OUTER JOIN Users u ON c.Operator = u.Code " & _
                    "    Where " + Me.GetIsNullForSQL + "(c.Authorised, 0) = 0 " & whereClause

            GetListAuthorised = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try
    End Function
End Class
Public Class dCMSCollAgentMapping
    Inherits DataCommon
    Private Const TableName As String = "CMSCollAgentMapping"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCMSCollAgentMapping"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            GetRecord = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The first added row triggers one GetNextAutoNo call, and later added rows count up from it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Integer
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If lAuto = 0 Then lAuto = GetNextAutoNo(TableName)
                    dr.Item("Auto") = lAuto
                    lAuto = lAuto + 1
                End If
            Next
            InsertUpdateRecord = Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A pBatchId of 0 or less drops the batch filter, returning every batch with the agent's
    ''' customer name.
    ''' </summary>
    Public Function GetList(ByVal pBatchId As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = "select A.CBSAcNo as AcNo, A.*,C.Name from CMSCollAgentMst M, Customer C, CMSCollAgentMapping A" & _
                " where C.Code = M.CustomerNumber And M.CollectionAgentCode = A.CollectionAgentCode"
            If pBatchId > 0 Then sQuery = sQuery & " and BatchId=" & pBatchId
            sQuery = sQuery & " Order By Auto"
            GetList = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' max(BatchId)+1 is null on an empty table, which IIf turns into 1.
    ''' </summary>
    Public Function GetNextBatchId() As Integer
        Dim ds As DataTable
        Try
            ds = OpenDataTable("select max(BatchId)+ 1 as NewValue from CMSCollAgentMapping", TableName, True)
            If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                GetNextBatchId = CInt(IIf(IsDBNull(ds.Rows(0).Item(0)), 1, ds.Rows(0).Item(0)))
            Else
                GetNextBatchId = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName, True)
        Finally
            ds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Val reads leading digits only: "12ab" gives 12 and "abc" gives 0. Mappings with Status 9 are
    ''' left out.
    ''' </summary>
    Public Function GetAgentMappingList(ByVal pAgentCode As String) As DataTable
        Try
            Dim sQuery As String
            sQuery = "select A.AcNo, A.Name from CMSCollAgentMapping C, Accounts A where C.CBSAcNo = A.AcNo and " + Me.GetIsNullForSQL + "(C.Status,0) <> 9 and C.CollectionAgentCode=" & Val(pAgentCode)
            GetAgentMappingList = Me.OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Groups pending mappings (Authorised 0 or null, Status not 9) with TotalAc counting rows per
    ''' group. Because EntryNode and operator are grouping keys, one batch can appear on several
    ''' lines. The department rule matches GetListAuthorised.
    ''' </summary>
    Public Function GetUnAuthoMappingList(ByVal pBranchId As Integer, ByVal pSpr As Integer) As DataTable
        Dim dt As New DataTable
        Dim deptWise As Integer
        Dim objBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim whereClause As String = ""
        Try
            dt = objBranchMaster.GetRecord(pBranchId, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) AndAlso dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                deptWise = Me.ExecuteScalar("select " + Me.GetIsNullForSQL + "(userdeptcode,0) from users where code=" & pSpr, True)
                If deptWise > 0 Then whereClause = " and u.userdeptcode=" & deptWise & " "
                If deptWise <= 0 Then Return New DataTable
            End If
            sQuery = "select A.BatchId,Count(A.BatchId) as TotalAc, A.CollectionAgentCode as CollAgent,C.Name as AgentName, U.Alphacode as Opr, A.EntryNode " & _
                " from CMSCollAgentMst M, Customer C, CMSCollAgentMapping A left outer join Users U on A.Operator=U.Code " & _
                " where C.Code = M.CustomerNumber And M.CollectionAgentCode = A.CollectionAgentCode  and " + Me.GetIsNullForSQL + "(A.Authorised,0) = 0 " & whereClause & _
                "and " + Me.GetIsNullForSQL + "(a.status,0) <> 9  Group by A.BatchId, A.EntryNode,A.CollectionAgentCode,C.Name,U.Alphacode Order by A.BatchId"
            GetUnAuthoMappingList = Me.OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentMappingList", gModuleName, True)
        End Try
    End Function
End Class
