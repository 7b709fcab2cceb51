''' <summary>
''' Reads and saves rows of the PPFMaster table through the DataCommon helpers. GetRecord fetches
''' one account by number, InsertUpdateRecord passes an edited DataTable to UpdateDataTable, and
''' GetRecordsForYearEndProcess selects the accounts for year-end work. Every method rethrows
''' failures wrapped by LANVOVEXError with its own name and the module name.
''' </summary>
Public Class dPPFMaster
    Inherits DataCommon
#Region " Routine declarations "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPPFMaster"
#End Region
#Region " Table information "
    Protected Const TableName As String = "PPFMaster"
#End Region
#Region " Field delimiters "
#End Region
#Region " Routine definitions "

    'Description:   Returns a  records By AcNo from the PPF Master table
    Public Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsSQL As String
            If IsNothing(sQuery) Then
                lsSQL = "Select " & dbHelper.GetFieldNames(TableName) & " From PPFMaster Where Acno = " & pAcno
            Else
                ' A caller-supplied query is run exactly as given, and pAcno is then ignored.
                lsSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lsSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    'Description:   This function is used for updating .
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordsForYearEndProcess() As DataTable
        GetRecordsForYearEndProcess = Nothing
        Try
            Dim sqlstr As String

            ' Keeps only PPF rows whose ACCOUNTS entry has Authorised = 0 and a Status of 1. A
            ' null Status is first replaced by 0, so it never matches.
            sqlstr = "SELECT p.* FROM PPFMaster p, ACCOUNTS a WHERE a.AcNo=p.AcNo AND a.Authorised=0 AND " & GetIsNullForSQL() & "(a.Status,0)=1"

            GetRecordsForYearEndProcess = OpenDataTable(sqlstr, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForYearEndProcess", gModuleName)
        End Try
    End Function
#End Region
End Class
