' Loads and saves SecuritySubDetails rows, addressed by security id and SrNo, through the
' inherited DataCommon helpers, rethrowing any failure as the result of LANVOVEXError with
' gModuleName.
Imports System.Data
Public Class dSecuritySubDetails : Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecuritySubDetails"
    Protected Const TableName As String = "SecuritySubDetails"

    ''' <summary>
    ''' With sQuery left as Nothing, filters on security id and SrNo, for example SecurityId =5 and
    ''' SrNo=2. Otherwise, sQuery runs as given and both ids are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pSecurityID As Integer, _
                             ByVal pSerialNo As Short, _
                             Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim Sql As String = ""
        Try
            If IsNothing(sQuery) = True Then
                Sql = "Select * from SecuritySubDetails " & _
                         " Where SecurityId =" & pSecurityID & _
                         " and SrNo=" & CShort(pSerialNo)
            Else
                Sql = sQuery
            End If

            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Passes the caller's DataTable to the inherited UpdateDataTable and returns its result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of one security's sub-detail rows, ordered by SrNo.
    ''' </summary>
    Public Function GetListForDisplay(ByVal pSecurityId As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "select * from SecuritySubDetails " & _
                "Where SecurityId =" & pSecurityId & _
                " Order By SrNo"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDisplay", gModuleName, True)
        End Try
    End Function
End Class
