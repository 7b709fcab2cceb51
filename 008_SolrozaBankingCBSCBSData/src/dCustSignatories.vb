' Reads and changes CustSignatories, the signatories recorded against a customer, optionally per
' deposit number. Status marks each row's state: AuthorisedRecord sets 0, RejectRecord sets 9, and
' the lists leave out 9. New rows get per-branch Auto numbers through GetNextSignatoriesAuto. The
' account helpers go from an AcNo through Accounts.CustomerNumber to the customer, and the
' signatory helper also checks the Signatories table for that AcNo.
Imports Solroza.Banking.CBS.Enums
Public Class dCustSignatories : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustSignatories"
    Protected Const TableName As String = "CustSignatories"

    ''' <summary>
    ''' If sQuery is Nothing, the lookup matches branch, Auto and customer together. Otherwise the
    ''' passed object is used as the SQL text unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal auto_Renamed As Integer, ByVal CustomerNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Try
            Dim strSQL As String


            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from CustSignatories where branchcode=" & pBranchCode & " and Auto = " & auto_Renamed & " and CustNo = " & CustomerNo
            Else
                strSQL = sQuery
            End If
            rs = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Each added row is numbered within its own BranchCode. The dictionary lives for this one
    ''' save, and NextNumberInSave receives it with a lambda that calls GetNextSignatoriesAuto for
    ''' that row's branch.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim blnSuccess As Boolean
        Dim lastAuto As New System.Collections.Generic.Dictionary(Of Integer, Integer)
        Try
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    ' Because branch is declared inside the loop body, each lambda captures that
                    ' row's own branch value.
                    Dim branch As Integer = CInt(dr("BranchCode"))
                    dr("Auto") = NextNumberInSave(lastAuto, branch, Function() GetNextSignatoriesAuto(branch))
                End If
            Next

            blnSuccess = UpdateDataTable(rs, True)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' A SerialNumber of 0 or below lists signatories for every deposit of the customer. A positive
    ''' value restricts the list to that deposit number.
    ''' </summary>
    Public Function GetList(ByVal CustNumber As Double, ByVal SerialNumber As Short) As DataTable
        Dim rs As DataTable
        Try
            Dim strSQL As String
            strSQL = "SELECT auto, branchcode, CustNo, name, designation, limit,expirydate,status, depositnumber,effectivedate FROM CustSignatories where  " & GetIsNullForSQL() & "(Status,0) <> 9 and CustNo =" & CustNumber
            If SerialNumber > 0 Then
                strSQL = strSQL & " and depositnumber = " & SerialNumber
            End If

            strSQL = strSQL & " order by auto"
            rs = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' This deletes rows for the customer and deposit number whatever their Status, rather than
    ''' marking them 9.
    ''' </summary>
    Public Function RemoveContents(ByVal CustNumber As Double, ByVal SerialNumber As Short) As Boolean
        Try

            Dim strSQL As String
            strSQL = "delete from CustSignatories where CustNo = " & CustNumber & " and depositnumber = " & SerialNumber
            ExecuteQuery(strSQL, True, 180)
            RemoveContents = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' This removes every signatory of the customer in the branch, across all deposit numbers.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal CustNo As Integer) As Boolean
        Try
            Dim strSQL As String
            strSQL = "delete from CustSignatories where branchcode=" & pBranchCode & " and CustNo=" & CustNo
            ExecuteQuery(strSQL, True, 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetValidSignatoriesList(ByVal pCustomerNo As Double, ByVal pDepNo As Short) As DataTable
        Dim rs As DataTable
        Dim sQuery As String
        Try

            ' Only name, limit and expirydate are returned. Rows are not filtered on the expiry
            ' date, so callers must compare it themselves.
            sQuery = "select name,limit,expirydate from CustSignatories where CustNo=" & pCustomerNo & " and (" & GetIsNullForSQL() & "(status,0)<>9 or status is null)"
            If pDepNo > 0 Then
                sQuery = sQuery & " and depositnumber=" & pDepNo
            End If
            sQuery = sQuery & " order by auto"
            rs = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSignatoriesList", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Returns 1 when the branch has no rows, since MAX is NULL, and 0 only if the query returns no
    ''' row. InsertUpdateRecord reaches it through its lambda.
    ''' </summary>
    Public Function GetNextSignatoriesAuto(ByVal BranchID As Integer) As Integer
        Dim _rs As DataTable
        Dim sSQL As String

        Try
            sSQL = "select max(AUTO)+ 1 as NewValue from CustSignatories where BranchCode = " & BranchID
            _rs = OpenDataTable(sSQL, TableName, True)
            If _rs.Rows.Count > 0 Then
                GetNextSignatoriesAuto = IIf(IsDBNull(_rs.Rows(0).Item(0)), 1, _rs.Rows(0).Item(0))
            Else
                GetNextSignatoriesAuto = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSignatoriesAuto", gModuleName, True)
        End Try
    End Function
    Public Function GetListOfAllFieldsForAccount(ByVal CustAcNumber As Long) As DataTable
        Dim rs As DataTable
        Try
            Dim strSQL As String
            ' Columns and rows come from the Signatories table, not CustSignatories, though the
            ' result is opened under this class's TableName.
            strSQL = "Select " & dbHelper.GetFieldNames("Signatories") & " from Signatories where CustNo=" & CustAcNumber
            rs = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFields", gModuleName, True)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' Only rows with Status exactly 1 count. A null or any other Status is not treated as
    ''' remaining.
    ''' </summary>
    Public Function CheckRemaingAuth(ByVal CustNo As Integer) As Boolean
        Dim Sql As String = ""
        Dim rs As DataTable
        Try
            rs = New DataTable
            Sql = "SElect * from CustSignatories where CustNo = " & CustNo & " and Status = 1"
            rs = OpenDataTable(Sql, "", True)
            If rs.Rows.Count <> 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRemaingAuth", gModuleName, True)
        End Try
    End Function

    Public Function AuthorisedRecord(ByVal CustNo As Integer) As Boolean
        Dim Sql As String = ""
        Try
            ' Every row of the customer becomes 0, including rows earlier set to 9 by
            ' RejectRecord. The method returns True unless an exception is raised.
            Sql = "Update CustSignatories set Status = 0 where CustNo = " & CustNo & ""
            ExecuteQuery(Sql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthorisedRecord", gModuleName, True)
        End Try
    End Function

    Public Function RejectRecord(ByVal CustNo As Integer) As Boolean
        Dim Sql As String = ""
        Try
            ' All of the customer's rows become 9, which leaves them out of GetList and of the
            ' Status-0 account lookup below.
            Sql = "Update CustSignatories set Status = 9 where CustNo = " & CustNo & ""
            ExecuteQuery(Sql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetCustoemrTypeFromAcNo(ByVal AcNo As Long) As Integer
        Dim rs As DataTable
        Dim Sql As String = ""
        rs = New DataTable
        Try
            rs = New DataTable
            ' An account with a null CustomerNumber is matched as customer code 0. If the subquery
            ' yields several customers, the first distinct type read is returned. No match gives
            ' 0.
            Sql = " SElect distinct CustomerType From Customer where Code in (SElect " & GetIsNullForSQL() & "(CustomerNumber,0) from Accounts where AcNo = " & AcNo & ") "
            rs = OpenDataTable(Sql, rs, "", True)
            If rs.Rows.Count <> 0 Then
                Return Val(rs.Rows(0).Item(0))
            End If
            Return 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustoemrTypeFromAcNo", gModuleName, True)
        End Try
    End Function
    Public Function GetCustoemrSignatoriesFromAcNo(ByVal AcNo As Long) As DataTable
        Dim Sql As String = ""
        Dim rs As DataTable
        Dim rsreturn As DataTable
        rs = New DataTable
        Try
            rs = New DataTable
            ' Lists the account customer's signatories whose Status is 0 or null, leaving out any
            ' whose Auto already appears in Signatories for the same AcNo. Auto is returned under
            ' the name SrNo.
            Sql = " SElect Auto as SrNo,Name,Designation,Limit,EffectiveDate,ExpiryDate From CustSignatories where CustNo in (SElect " & GetIsNullForSQL() & "(CustomerNumber,0) from Accounts where AcNo = " & AcNo & ") and " & GetIsNullForSQL() & "(status,0) = 0 and Auto Not in (SElect Auto  from Signatories where AcNo = " & AcNo & " ) "
            rs = OpenDataTable(Sql, rs, "", True)
            rsreturn = rs
            Return rsreturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustoemrSignatoriesFromAcNo", gModuleName, True)
        End Try
    End Function
End Class
