' Maintains the RTGS parameter set, where only rows with Status 0 count as current. GetRecord
' returns those rows with the name of the other-customer GL account, and InsertUpdateRecord saves
' the caller's edits to that table. DeleteRecord retires every current row by setting Status to 9,
' and getPararentAccount reads the parent bank account number from a current row. Every reader
' filters on Status 0, so rows retired by DeleteRecord drop out of all later reads.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Data
Imports System.Data.OracleClient
Public Class dRTGSParameter
    Inherits DataCommon

    Private Const TableName As String = "RTGSPARAMETER"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRTGSParameter"

    Private Const vcBillsCtrlTable As String = "BillsControl"
    Public Function GetRecord() As DataTable
        Dim sQuery As String = ""


        Try


            ' The inner join drops any current parameter row whose OtherCustGLAcNo has no matching
            ' account, so such a row is not returned for editing.
            sQuery = "Select r.*,a.Name as OtherCustGLAcName from RTGSPARAMETER r " & _
                     " inner join accounts a on a.Acno = r.OtherCustGLAcNo " & _
                     " where r.Status = 0"
            Return OpenDataTable(sQuery, TableName, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean


        Try
            
            If dt.Rows.Count <> 0 Then
                ' On Oracle each added row gets a new Auto value from SEQ_RTGSPARAMETER.
                ' On other databases Auto is left as set.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    For Each dtRow As DataRow In dt.Rows
                        If dtRow.RowState = DataRowState.Added Then
                            dtRow("Auto") = GetNextSequenceValue("SEQ_RTGSPARAMETER")
                        End If
                    Next
                End If
            End If

            Return UpdateDataTable(dt, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord() As Integer
        Dim sQuery As String = ""
        Try
            ' This marks every Status 0 row, not a single one, and leaves the rows in the table.
            sQuery = "Update RTGSPARAMETER set Status = 9 where Status = 0"
            Return ExecuteQuery(sQuery, True, 180)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function getPararentAccount() As Long
        Dim sQuery As String
        Dim res As Object
        Try
            ' The null wrapper turns a missing ParentBankAcNo into 0, and the check below maps a
            ' Nothing or DBNull scalar, as when no current row exists, to 0 as well.
            sQuery = "select " & GetIsNullForSQL() & "(ParentBankAcNo,0) from " & _
                     " RTGSParameter where status =0"
            res = ExecuteScalar(sQuery, True)
            If res Is Nothing Or IsDBNull(res) Then
                getPararentAccount = 0
            Else
                getPararentAccount = res
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getPararentAccount", gModuleName, True)
        End Try
    End Function


End Class
