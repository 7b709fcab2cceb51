' Reads and writes rows of the CustomerFreez, customer and customerwaiting tables through the
' inherited DataCommon helpers OpenDataTable, UpdateDataTable and ExecuteQuery. Queries are built
' as SQL strings, with separate Oracle and non-Oracle branches wherever null handling, row
' limiting or trimming differ between the two dialects. Every method turns a failure into the
' exception returned by LANVOVEXError, tagged with the method name and this module name.
Option Explicit On
Option Strict On

Imports Solroza.Banking.CBS.Enums

Public Class dCustomerFreez
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Const TableName As String = "CustomerFreez"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerFreez"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim sQry As String
            sQry = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo
            Return Me.OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives each newly added row an Auto value before saving, while modified or deleted rows keep
    ''' theirs. For example, if GetNextAutoNo returns 50, three added rows get 50, 51 and 52.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bSuccess As Boolean
        Dim nNextNo As Integer
        Try
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' nNextNo starts at 0, so the next number is fetched only for the first added
                    ' row, and later rows count up from it.
                    If nNextNo = 0 Then
                        nNextNo = Me.GetNextAutoNo(TableName)
                    End If
                    dr("Auto") = nNextNo
                    nNextNo += 1
                End If
            Next
            bSuccess = Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns at most the two rows with the highest Auto for the customer, leaving out rows whose
    ''' status is 9 and counting a null status as 0.
    ''' </summary>
    Public Function GetRecordByCustNo(ByVal pCustNo As Integer) As DataTable
        Try
            Dim sQuery As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' In Oracle, rownum is applied before order by, so the sorted subquery is needed
                ' for the limit to keep the two highest Auto values.
                sQuery = "Select * From (Select " & dbHelper.GetFieldNames(TableName) & " From CustomerFreez where CustNo= " & pCustNo & " and NVL(status,0)<>9 order by auto desc) where rownum <= 2"
            Else
                sQuery = "Select top 2 " & dbHelper.GetFieldNames(TableName) & " From CustomerFreez where CustNo= " & pCustNo & " and IsNull(status,0)<>9 order by auto desc"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Address joins the trimmed address lines and city with no separator, and a null part counts
    ''' as empty text. A branchCode of 0 lists customers from all branches.
    ''' </summary>
    Public Function GetCustomerList(Optional ByVal branchCode As Integer = 0) As DataTable
        Dim sSql As New Text.StringBuilder()
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql.Append(" select Code,name,trim(nvl(ResAddress1,'')) || trim(nvl(ResAddress2,'')) ||  ")
                sSql.Append(" trim(nvl(ResAddress3,'')) || trim(nvl(ResCity,'')) Address ")
                sSql.Append(" from customer where nvl(status,0) <> 9 ")
                If branchCode <> 0 Then
                    sSql.Append(" and branchcode=" & branchCode)
                End If
                sSql.Append(" order by trim(name) ")
            Else
                sSql.Append(" select Code,name, ltrim(rtrim(isnull(ResAddress1,''))) +  ")
                sSql.Append(" ltrim(rtrim(isnull(ResAddress2,''))) + ltrim(rtrim(isnull(ResAddress3,''))) +  ")
                sSql.Append(" ltrim(rtrim(isnull(ResCity,''))) Address ")
                sSql.Append(" from customer where isnull(status,0) <> 9 ")
                If branchCode <> 0 Then
                    sSql.Append(" and branchcode=" & branchCode)
                End If
                sSql.Append(" order by ltrim(rtrim(name)) ")
            End If
            Return Me.OpenDataTable(sSql.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerList", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    Public Function UpdateCustomerNo(ByVal mainCustNo As Integer, ByVal mappedCustNo As String) As Boolean
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists only waiting entries whose customernumber is null or 0. A waitingNo of 0 or less
    ''' returns all such entries.
    ''' </summary>
    Public Function GetCustomerInWaitingList(ByVal waitingNo As Integer) As DataTable
        Dim sSql As String = ""
        Try
            sSql =
                " select Code,LoanNo,OpenDate,Name,Address1,Address2,Address3,City,Pincode,Phone,Email from customerwaiting where " &
                    Me.GetIsNullForSQL & "(customernumber,0)=0 "
            If waitingNo > 0 Then sSql = sSql & " and Code=" & waitingNo
            Return Me.OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerInWaitingList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Stores custNo on the waiting entry, which takes it out of GetCustomerInWaitingList. Returns
    ''' True when ExecuteQuery, called with a 180 timeout argument, gives a nonzero result.
    ''' </summary>
    Public Function UpdateCustomerInWaiting(ByVal waitingNo As Integer, ByVal custNo As Integer) As Boolean
        Dim sSql As String = ""
        Try
            sSql = " update customerwaiting set customernumber =" & custNo & " where code=" & waitingNo
            Return (Me.ExecuteQuery(sSql, True, 180) <> 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerInWaiting", gModuleName, True)
        End Try
    End Function
End Class
