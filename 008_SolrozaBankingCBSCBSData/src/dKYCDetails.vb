' Reads and saves KYCDetails rows by customer code, and hands out the next customer number not yet
' used in the customer table. GetNextCustomerNo draws from the CustomerNo running-number series
' and asks CustIDExists about each number until one is free. Failures are passed to LANVOVEXError,
' and the result is thrown.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dKYCDetails
    Inherits DataCommon
    Private Const TableName As String = "KYCDetails"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dKYCDetails"
    Public Function GetRecord(ByVal CustomerCode As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            ' A blank or whitespace-only sQuery is replaced by the built query. Because sQuery is
            ' ByRef, the caller gets that SQL back.
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where code = " & CustomerCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRetVal As Boolean = False

        Try
            ' No key values are set here, so rows are saved as the caller built them. A False
            ' result can come only from UpdateDataTable.
            blnRetVal = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnRetVal
    End Function
    Public Function GetNextCustomerNo() As Integer
        Dim lngRetVal As Long
        Dim intCustID As Long
        Dim rsget As New DataTable
        Dim runNum As Long
        Dim blnFlag As Boolean
        Dim lngLastCode As Long = 0
        blnFlag = True
        Try
            While blnFlag = True
                ' A new dRunningNumbers is made on each pass. The loop has no limit and ends only
                ' when CustIDExists returns False.
                runNum = (New dRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.CustomerNo)
                intCustID = runNum
                blnFlag = CustIDExists(intCustID)
            End While
            ' Returns the first free number. Example: if 500 is the first number
            ' with no customer, 500 is returned.
            lngRetVal = intCustID
            lngLastCode = lngRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCustomerNo", gModuleName, True)
        End Try
        Return lngLastCode
    End Function
    Private Function CustIDExists(ByVal intCustID As Long) As Boolean
        Dim rs As New DataTable
        Dim strSql As String
        Try
            ' Looks in the customer table, not in KYCDetails, and treats any row with this code as
            ' taken.
            strSql = "select code from customer where code = " & intCustID
            rs = OpenDataTable(strSql, TableName, True)
            If rs.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustIDExists", gModuleName, True)
        End Try
    End Function
End Class
