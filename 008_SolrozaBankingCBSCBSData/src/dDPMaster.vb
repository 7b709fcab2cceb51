' Maintains the DPMaster table of depository participants. It reads one participant by DPID or a
' list filtered by status and type, saves edited DataTables, marks participants deleted by setting
' status to 9, and hands out client numbers from the LastClientId counter. Each failure is
' rethrown through LANVOVEXError with gModuleName.
Imports Solroza.Banking.CBS.Enums

Public Class dDPMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDPMaster"
    Private Const TableName As String = "DPMaster"

    Public Function GetRecord(ByVal pDPID As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim subquery As String
            ' With no sQuery, the row is looked up by DPID with its quotes doubled. Any sQuery
            ' passed is converted to a string and run as is.
            If IsNothing(sQuery) Then
                subquery = GetSelectQuery(TableName) + " where  DPID = '" + Replace(pDPID, "'", "''") + "'"
            Else
                subquery = CStr(sQuery)
            End If

            Return OpenDataTable(subquery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(Optional ByVal mDpType As Int16 = 0) As DataTable
        Dim subquery As String
        Try
            ' A type of 0, the default, lists participants of every type. Both branches keep only
            ' rows whose status is 0 or null.
            If mDpType = 0 Then
                subquery = GetSelectQuery(TableName) + " where  " + GetIsNullForSQL() + "(status,0) = 0 "
            Else
                subquery = GetSelectQuery(TableName) + " where  " + GetIsNullForSQL() + "(status,0) = 0 and dptype = " + CStr(mDpType)
            End If
            Return OpenDataTable(subquery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pDPID As String) As Boolean
        Try
            ' Deletion only sets status to 9, which GetList then excludes. True is returned even
            ' when no row has that DPID.
            Dim querysql As String = "update DPMaster set status = 9 where DPID = '" + Replace(pDPID, "'", "''") + "'"
            ExecuteQuery(querysql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function GetLastNo(pDPID As String) As Integer
        Dim nValue As Integer
        Try
            ' Reads the counter with null as 0, stores one more, and returns the value read. A
            ' stored 41 returns 41 and leaves 42.
            nValue = CInt(ExecuteScalar("Select " + GetIsNullForSQL() + "(LastClientId,0) From DPMaster where DPID = '" + Replace(pDPID, "'", "''") + "'"))
            ExecuteQuery("Update DPMaster set LastClientId = " + CStr(nValue + 1) + " where dpid = '" + Replace(pDPID, "'", "''") + "'")
            Return nValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastNo", gModuleName)
        End Try

    End Function

End Class
