''' <summary>
''' Serves MinorHead rows: one row by code, the full list ordered by code, or only the codes a
''' challan permits, which are read from GovtChallanMaster.MinorHeadAllowed. Queries are built as
''' SQL text using the MinorHead column list from dbHelper.GetFieldNames and run through the
''' inherited OpenDataTable. Edited tables go back through UpdateDataTable. Exceptions are wrapped
''' with LANVOVEXError and rethrown.
''' </summary>
Public Class dMinorHead
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMinorHead"
    Protected Const TableName As String = "dMinorHead"

    Public Function GetRecord(ByRef pCode As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' An sQuery explicitly passed as Nothing raises NullReferenceException on Trim; that
            ' exception is wrapped and rethrown. pCode is ByRef but is never changed.
            If sQuery.Trim = "" Then
                '************* Code to generate query string start 
                sSQL = "Select " & dbHelper.GetFieldNames("MinorHead") & " from MinorHead where Code = " & pCode
            Else
                ' A non-blank sQuery runs as given and pCode is ignored.
                sSQL = sQuery
            End If
            '************* Code to generate query string stop 

            Return OpenDataTable(sSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            sSql = "Select " & dbHelper.GetFieldNames("MinorHead") & " From MinorHead order by code"
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListByChallano(ByVal intChallanNo As Short) As DataTable
        Dim rs As New DataTable
        Dim strMinorHead As String
        Dim sSql As String
        Try
            ' Only the first column of the first row is used, even if several challan rows match.
            rs = OpenDataTable("select MinorHeadAllowed from GovtChallanMaster where challanno  =" & intChallanNo, "", True)
            If rs.Rows.Count > 0 Then
                ' Convert.ToString turns a DBNull value into an empty string, so a NULL
                ' MinorHeadAllowed takes the blank branch below.
                strMinorHead = Convert.ToString(rs.Rows(0)(0))
            Else
                strMinorHead = ""
            End If
            If Trim(strMinorHead) = "" Then
                ' The condition 1=2 is never true, so a challan with no allowed heads returns an
                ' empty table with the MinorHead columns instead of an error.
                sSql = "Select " & dbHelper.GetFieldNames("MinorHead") & " From MinorHead where  1=2"
            Else
                ' MinorHeadAllowed is spliced into the IN list unchanged, so it must hold
                ' comma-separated codes; for example, "101,102" becomes "code in(101,102)".
                sSql = "Select " & dbHelper.GetFieldNames("MinorHead") & " From MinorHead  where code in(" & strMinorHead & ") order by code"
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByChallano", gModuleName, True)
        End Try
    End Function
End Class
