' Reads and saves rows of the CPCSParameters table through helpers inherited from DataCommon. Both
' reads leave out rows whose Status is 9, passing Status through GetIsNullForSQL with 0 as its
' default. Every method catches any error, wraps it with LANVOVEXError using the method name and
' gModuleName, and throws the result.
Imports System.Data
Imports System.Data.OracleClient
Public Class dCPCSParameters
    Inherits DataCommon
    ''' <summary>
    ''' Used both to build each SELECT and as the name given to the returned DataTable.
    ''' </summary>
    Const TableName As String = "CPCSParameters"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCPCSParameters"

#Region " Methods "
#Region " Select Methods "
    ''' <summary>
    ''' Looks up parameter rows for one account type and currency.
    ''' </summary>
    Public Function GetRecord(ByVal pAcType As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim dtRecord As DataTable = Nothing
        Try
            ' The currency is trimmed and matched without regard to case, and single quotes are
            ' doubled. A Nothing currency fails here and is rethrown through LANVOVEXError.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE AcType=" & pAcType & " AND UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' AND " & _
                    GetIsNullForSQL() & "(Status,0) <> 9"
            dtRecord = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
        Return dtRecord

    End Function
    Public Function GetList() As DataTable
        Dim dtList As DataTable = Nothing
        Try
            ' Sorting by AcType and then CurrencyCode groups each account type's currencies
            ' together.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE " & _
                    GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY AcType,CurrencyCode"
            dtList = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)
        End Try
        Return dtList
    End Function
#End Region
#Region " Insert, Update Methods "
    ''' <summary>
    ''' Returns whatever UpdateDataTable reports for the whole table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lRetVal As Boolean = False
        Try
            ' Rows are saved as given, and no key is assigned here.
            lRetVal = UpdateDataTable(dt, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return lRetVal
    End Function
#End Region
#End Region
End Class
