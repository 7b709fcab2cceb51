' Data-access classes over DataCommon, one per table: third-party account mappings, third-party
' products, MF schemes and thumb impressions. Each method builds SQL text with its arguments
' concatenated in, reads it through OpenDataTable or ExecuteScalar, or writes a caller's DataTable
' through UpdateDataTable. Before writing, new rows get keys numbered on from GetNextCodeNo or
' GetNextAutoNo. Thumb impressions are grouped by BatchId. Unauthorised batches can be listed,
' checked and given a status, while the lookups return only authorised rows whose status is not 9.
' Every failure is passed to LANVOVEXError with the method and module name, and the result is
' rethrown.
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class dThirdPartyMapping
    Inherits DataCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name so a rethrown error shows which
    ''' class failed.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dThirdPartyMapping"
    Private Const TableName As String = "ThirdPartymapping"

    ''' <summary>
    ''' Returns the mappings of one account, leaving out rows whose status is 9; AcNo is inserted
    ''' into the SQL as a number, unquoted.
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double) As DataTable
        Try
            Dim sQuery As String = "select Auto,acno,Partyname,status from ThirdPartymapping where Acno=" & AcNo & " and status<>9"

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The caller may pass its own SQL in sQuery; it then runs as given and pAuto is ignored,
    ''' otherwise one mapping is read by Auto with status 9 excluded.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String
            ' Only a Nothing sQuery picks the default query; unlike the other GetRecord methods
            ' here, an empty string is not treated as absent.
            If IsNothing(sQuery) Then
                strSql = "select Auto,acno,Partyname,status from ThirdPartymapping where Auto=" & pAuto & " and Status<>9"

            Else
                strSql = sQuery
            End If

            Return OpenDataTable(strSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' No key is assigned here, unlike the other InsertUpdateRecord methods; new rows need their
    ''' Auto set beforehand, which GetAutoNo can supply.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Next Auto number for ThirdPartymapping, computed in the database as the largest Auto plus
    ''' one.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Try
            Dim strSQL As String = ""
            Dim objDT As DataTable
            objDT = New DataTable
            ' The null-replacement function from GetIsNullForSQL turns the NULL max of an empty
            ' table into 0, so the first number is 1; with a largest Auto of 41 the result is 42.
            strSQL = " select  " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from ThirdPartymapping "

            objDT = OpenDataTable(strSQL, TableName, True)
            ' The aggregate always yields exactly one row, so row 0 exists; Val converts the
            ' returned value to a number.
            Return Val(objDT.Rows(0).Item("Auto"))

        Catch Err As Exception
            Throw LANVOVEXError(Err, "AutoNo", gModuleName, True)
        End Try

    End Function
End Class


Public Class dThirdPartyProductMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dThirdPartyProductMaster"
    Protected Const TableName As String = "ThirdPartyProductMaster"

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String = "select Code,descriptioin from ThirdPartyProductMaster order by code"

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Products restricted to one subtype; every value, including 0, is used as a filter here,
    ''' unlike dMFScheme.GetList.
    ''' </summary>
    Public Function GetList(ByVal pSubType As Integer) As DataTable
        Try
            Dim sQuery As String = "select Code,descriptioin from ThirdPartyProductMaster where subtype=" & pSubType & " order by code"

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A blank or whitespace-only sQuery (a Nothing is turned into empty by the concatenation)
    ''' selects every column of one product by code; any other text runs as given, and pCode is then
    ''' ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If (sQuery & "").Trim.Length = 0 Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from ThirdPartyProductMaster where code = " & pCode
            Else
                sQuery = sQuery
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Gives each newly added row the next product codes before saving the whole table, so modified
    ''' and deleted rows keep their codes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblCode As Double
            Dim blnReturn As Boolean
            Dim objDR As DataRow
            ' GetNextCodeNo supplies the first free code; if it returns 15 and the table holds two
            ' added rows, they get 15 and 16 in row order.
            dblCode = GetNextCodeNo(TableName)

            For Each objDR In rs.Rows
                If objDR.RowState = DataRowState.Added Then
                    objDR.Item("Code") = dblCode
                    dblCode = dblCode + 1
                End If
            Next

            blnReturn = UpdateDataTable(rs, True)

            Return blnReturn

        Catch Err As Exception
            Throw LANVOVEXError(Err, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class

Public Class dMFScheme
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMFScheme"
    Protected Const TableName As String = "MFScheme"

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String = "select Code,descriptioin from MFScheme order by code"

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A subtype of 0 returns every scheme, and any other value returns only schemes of that
    ''' subtype, both ordered by code.
    ''' </summary>
    Public Function GetList(ByVal pSubType As Integer) As DataTable
        Try
            Dim sQuery As String = ""
            If pSubType = 0 Then
                sQuery = "select Code,descriptioin from MFScheme order by code"
            Else
                sQuery = "select Code,descriptioin from MFScheme where subtype=" & pSubType & " order by code"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the product GetRecord: blank sQuery reads one scheme by code, otherwise the
    ''' caller's SQL runs unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If (sQuery & "").Trim.Length = 0 Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from MFScheme where code = " & pCode
            Else
                sQuery = sQuery
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Numbers added rows consecutively from GetNextCodeNo, then saves inserts, updates and deletes
    ''' together through UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblCode As Double
            Dim blnReturn As Boolean
            Dim objDR As DataRow
            dblCode = GetNextCodeNo(TableName)

            For Each objDR In rs.Rows
                If objDR.RowState = DataRowState.Added Then
                    objDR.Item("Code") = dblCode
                    dblCode = dblCode + 1
                End If
            Next

            blnReturn = UpdateDataTable(rs, True)

            Return blnReturn

        Catch Err As Exception
            Throw LANVOVEXError(Err, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

End Class

Public Class dThumbImpressions
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dThumbImpressions"
    Protected Const TableName As String = "ThumbImpressions"

    ''' <summary>
    ''' Reads a single impression row by Auto with all table columns and no status or authorisation
    ''' filter.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Try
            Dim strSql As String
            strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from ThumbImpressions where Auto = " & pAuto

            Return OpenDataTable(strSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Added rows receive consecutive Auto values starting at GetNextAutoNo's result, e.g. 100,
    ''' 101, 102 for three new rows; existing rows are left unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblAuto As Double
            Dim blnReturn As Boolean
            Dim objDR As DataRow
            dblAuto = GetNextAutoNo(TableName)

            For Each objDR In rs.Rows
                If objDR.RowState = DataRowState.Added Then
                    objDR.Item("auto") = dblAuto
                    dblAuto = dblAuto + 1
                End If
            Next

            blnReturn = UpdateDataTable(rs, True)

            Return blnReturn

        Catch Err As Exception
            Throw LANVOVEXError(Err, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every row of one batch whatever its status or authorisation, for reviewing or
    ''' editing a batch as a whole.
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchId As Integer) As DataTable
        Try
            Dim strSql As String
            strSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                " from ThumbImpressions where BatchId = " & pBatchId

            Return OpenDataTable(strSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListByBatchId", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Asks GetNextAutoNo for the next value of the BatchId column rather than Auto, so a new group
    ''' of impressions can share one batch number.
    ''' </summary>
    Public Function GetNextBatchId() As Integer
        Try
            Return GetNextAutoNo(TableName, "BatchId")
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetNextBatchId", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorised signatory impressions of one account whose status, with null read as 0, is not 9.
    ''' </summary>
    Public Function GetListForSignatory(ByVal pAcno As Double, _
            ByVal pSignNo As Int16) As DataTable
        Try
            Dim sSql As String

            sSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                " from ThumbImpressions where " & GetIsNullForSQL() & _
                "(Status,0) <> 9 and Authorised=1 and Acno = " & pAcno

            ' A signatory number of 0 or less leaves out the filter and returns impressions for
            ' all signatories of the account.
            If pSignNo > 0 Then
                sSql = sSql & " and SignatoriesNo = " & pSignNo
            End If

            sSql = sSql & " and EntryType=" & enThumbEntryType.enSignatory

            Return OpenDataTable(sSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForSignatories", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorised customer-type impressions of one customer, status 9 excluded and a null status
    ''' counted as 0.
    ''' </summary>
    Public Function GetListForCustomer(ByVal pCustNo As Integer) As DataTable
        Try
            Dim sSql As String
            sSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                " from ThumbImpressions where " & GetIsNullForSQL() & _
                "(Status,0) <> 9  and Authorised=1 and CustNo = " & pCustNo & " and EntryType=" & enThumbEntryType.enCustomer

            Return OpenDataTable(sSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForCustomer", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorised user-login impressions of one user, with the same status rule as the other
    ''' lookups.
    ''' </summary>
    Public Function GetListForUser(ByVal pUserId As Integer) As DataTable
        Try
            Dim sSql As String
            sSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                " from ThumbImpressions where " & GetIsNullForSQL() & _
                "(Status,0) <> 9  and Authorised=1 and UserId = " & pUserId & " and EntryType=" & enThumbEntryType.enUserLogin

            Return OpenDataTable(sSql, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForUser", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loads the authorised, non-status-9 customer and signatory templates used when matching
    ''' thumbs during transactions, optionally limited by branch.
    ''' </summary>
    Public Function GetListForTransactions(ByVal pBranchId As Integer, ByVal blnMatchingBranch As Boolean) As DataTable
        Try
            Dim strQry As String
            strQry = "Select CustNo,AcNo,SignatoriesNo,ThumbTextFIR,EntryType from ThumbImpressions  " & _
                        " where " & GetIsNullForSQL() & "(Status,0) <> 9  and Authorised=1 " & _
                        " and EntryType in (" & enThumbEntryType.enCustomer & "," & enThumbEntryType.enSignatory & ") "
            ' A branch id of 0 or less, or 9999, applies no branch filter; otherwise the flag
            ' picks inside or outside it, e.g. 12 with True gives BranchCode=12 and with False
            ' gives BranchCode<>12.
            If pBranchId > 0 And pBranchId <> 9999 Then
                If blnMatchingBranch = True Then
                    strQry = strQry & " and BranchCode=" & pBranchId
                Else
                    strQry = strQry & " and BranchCode<>" & pBranchId
                End If
            End If
            ' Within each account the newest batch comes first and, inside a batch, the highest
            ' Auto, so the first row met per account is the latest impression.
            strQry = strQry & " Order By Acno,BatchId Desc, Auto Desc"
            Return OpenDataTable(strQry, TableName, True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForTransactions", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a signatory has impressions still awaiting authorisation (Authorised null or
    ''' 0) and, if so, returns the highest such BatchId through pUnAuthoBatchNo.
    ''' </summary>
    Public Function IsSignatoryThumbUnAuthorised(ByVal pAcno As Double, _
       ByVal pSignNo As Int16, ByRef pUnAuthoBatchNo As Integer) As Boolean

        Try
            Dim strSQL As String
            Dim objReturn As Object
            strSQL = "SELECT Max(BatchId) FROM ThumbImpressions WHERE Acno = " & _
                pAcno & " and SignatoriesNo = " & pSignNo & " AND " & GetIsNullForSQL() & _
                "(Authorised,0)=0 and EntryType=" & enThumbEntryType.enSignatory
            objReturn = ExecuteScalar(strSQL, True)
            ' Max over no rows gives DBNull; the function then returns False and leaves
            ' pUnAuthoBatchNo as the caller set it.
            If Not IsDBNull(objReturn) Then
                ' Only a batch id above 0 counts; the result and the ByRef value are set together.
                If objReturn > 0 Then
                    IsSignatoryThumbUnAuthorised = True
                    pUnAuthoBatchNo = objReturn
                End If
            End If

        Catch Err As Exception
            Throw LANVOVEXError(Err, "IsSignatoryThumbUnAuthorised", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Same check as for signatories, over user-login impressions of one user.
    ''' </summary>
    Public Function IsUserThumbUnAuthorised(ByVal pUserID As Integer, _
                   ByRef pUnAuthoBatchNo As Integer) As Boolean

        Try
            Dim strSQL As String
            Dim objReturn As Object

            strSQL = "SELECT Max(BatchId) FROM ThumbImpressions WHERE UserID =" & _
                pUserID & " AND " & GetIsNullForSQL() & _
                "(Authorised,0)=0 and EntryType=" & enThumbEntryType.enUserLogin
            objReturn = ExecuteScalar(strSQL, True)

            If Not IsDBNull(objReturn) Then
                If objReturn > 0 Then
                    IsUserThumbUnAuthorised = True
                    pUnAuthoBatchNo = objReturn
                End If
            End If

        Catch Err As Exception
            Throw LANVOVEXError(Err, "IsUserThumbUnAuthorised", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Same check over customer impressions; pUnAuthoBatchNo changes only when True is returned.
    ''' </summary>
    Public Function IsCustomerThumbUnAuthorised(ByVal pCustNo As Integer, _
                    ByRef pUnAuthoBatchNo As Integer) As Boolean

        Try
            Dim strSQL As String
            Dim objReturn As Object

            strSQL = "SELECT Max(BatchId) FROM ThumbImpressions WHERE CustNo =" & _
                pCustNo & " AND " & GetIsNullForSQL() & _
                "(Authorised,0)=0 and EntryType=" & enThumbEntryType.enCustomer
            objReturn = ExecuteScalar(strSQL, True)

            If Not IsDBNull(objReturn) Then
                If objReturn > 0 Then
                    IsCustomerThumbUnAuthorised = True
                    pUnAuthoBatchNo = objReturn
                End If
            End If

        Catch Err As Exception
            Throw LANVOVEXError(Err, "IsCustomerThumbUnAuthorised", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Sets one status on every row of a batch and returns True; any database error is rethrown
    ''' instead of returning False.
    ''' </summary>
    Public Function UpdateStatus(ByVal pBatchId As Integer, ByVal pStatus As Int16) As Boolean
        Dim blnReturn As Boolean = False
        Try
            Dim strQry As String
            Dim aBytQry As Short
            strQry = "UPDATE ThumbImpressions SET Status=" & pStatus & " WHERE BatchId=" & pBatchId
            aBytQry = 180
            ExecuteQuery(strQry, True, aBytQry)
            blnReturn = True
            Return blnReturn
        Catch Err As Exception
            Throw LANVOVEXError(Err, "UpdateStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending batches of one entry type in a branch for an authoriser, with the entering
    ''' operator's alphacode from Users.
    ''' </summary>
    Public Function GetListForThumbAuthorisation(ByVal pBranchCode As Integer, _
            ByVal pEntryType As enThumbEntryType) As DataTable
        Try
            Dim strQry As String
            ' DISTINCT over batch-level columns collapses the rows of a batch into one line per
            ' differing set of values; the left outer join keeps rows whose Operator has no
            ' matching user, with a null alphacode.
            strQry = "select distinct t.BatchId,t.PrevBatchId,t.BranchCode,t.EntryType,t.CustNo,t.Acno,t.SignatoriesNo,t.UserID,t.Name,t.Operator,t.EntryNode,u.alphacode " & _
                "  from thumbimpressions t Left Outer Join Users u on t.Operator=u.code " & _
                " Where " & GetIsNullForSQL() & "(t.Authorised,0)=0 and t.BranchCode=" & pBranchCode & _
                " and t.EntryType=" & pEntryType
            Return OpenDataTable(strQry, "", True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForThumbAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same pending-authorisation list but read from fpdata, exposing its ShortName column as Name
    ''' so both lists have that column name.
    ''' </summary>
    Public Function GetListForFPAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strQry As String

            strQry = "select distinct t.BatchId,t.BranchCode,t.CustNo,t.ShortName Name,t.Operator,t.EntryNode,u.alphacode " & _
               "  from fpdata t Left Outer Join Users u on t.Operator=u.code   Where " & GetIsNullForSQL() & _
               "(t.Authorised,0)=0 and t.BranchCode=" & pBranchCode

            Return OpenDataTable(strQry, "", True)
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetListForFPAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up one impression by Auto and returns its owning key: the customer number for customer
    ''' entries and the account number for signatory entries, with the entry type passed back
    ''' through bytEntryType.
    ''' </summary>
    Public Function GetRecordForCustnoAcnoSignNo(ByVal pAuto As Integer, ByRef bytEntryType As enThumbEntryType) As Long
        Try
            Dim objRs As DataTable
            Dim strSql As String
            ' Each column is wrapped in the null-replacement function, so missing values arrive as
            ' 0 and the comparisons below never meet DBNull.
            strSql = "select " & GetIsNullForSQL() & "(entrytype,0) as entrytype," & GetIsNullForSQL() & "(custno,0) as custno," & GetIsNullForSQL() & "(acno,0) as acno," & GetIsNullForSQL() & "(signatoriesno,0) as signatoriesno from thumbimpressions where Auto =" & pAuto
            objRs = OpenDataTable(strSql, TableName, True)
            ' With no matching row, bytEntryType is left as the caller set it.
            If objRs.Rows.Count > 0 Then
                bytEntryType = objRs.Rows(0)("Entrytype")
                If bytEntryType = enThumbEntryType.enCustomer Then
                    Return objRs.Rows(0).Item("Custno")
                ElseIf bytEntryType = enThumbEntryType.enSignatory Then
                    Return objRs.Rows(0).Item("acno")
                ElseIf bytEntryType = enThumbEntryType.enUserLogin Then
                End If
            End If
        Catch Err As Exception
            Throw LANVOVEXError(Err, "GetRecord", gModuleName, True)
        End Try
    End Function
End Class
