' Reads and writes rows of the DocumentReceiveMaster table through the inherited DataCommon
' helpers. Lookups build SQL text by concatenating the parameter values and pass it to
' OpenDataTable, while writes go through UpdateDataTable or ExecuteQuery. InsertUpdateRecord
' numbers newly added rows from GetNextAutoNo before saving, so new rows should be added to the
' table first and then saved in one call. Several lookups read SecurityMaster first to get a base
' code and then query SecurityNature with it. Every method catches any exception and throws what
' LANVOVEXError builds from it, a method label and gModuleName.
Imports Solroza.Banking.CBS.Enums

Public Class dDocumentReceiveMaster

    Inherits DataCommon

    ''' <summary>
    ''' Passed as the module argument to every LANVOVEXError call in this class.
    ''' </summary>
    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dDocumentReceiveMaster"

    ''' <summary>
    ''' Used both in the generated select text and as the name of the returned DataTable, including
    ''' for queries that read other tables.
    ''' </summary>
    Protected Const TableName = "DocumentReceiveMaster"

    ''' <summary>
    ''' Returns the row whose Auto equals AutoNo, unless sQuery holds non-blank text, in which case
    ''' that text is run unchanged; sQuery must not be Nothing because Trim is called on it.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Int32, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sQry As String

        Try

            ' For AutoNo 42 the query becomes the generated select for the table followed by "
            ' where Auto=42".
            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " where Auto=" & AutoNo
            Else
                sQry = sQuery
            End If

            GetRecord = OpenDataTable(sQry, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Gives each newly added row its own Auto value, then saves all pending changes in dt and
    ''' returns the result of UpdateDataTable; afterwards the caller's rows hold the assigned
    ''' numbers.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim iNextAutoNo As Int32
        Dim drTemp As DataRow

        Try
            ' Do not use the AutoNo like this if the Database is Sql Server 2005 or later versions
            ' Do the following only for Oracle Databases
            ' Generate a new Auto to save
            iNextAutoNo = GetNextAutoNo(TableName)
            ' Set the next AutoNo for the Added rows on the Table, Crystal Report should be given the new Auto No.
            For Each drTemp In dt.Rows
                ' Only Added rows take a number. If GetNextAutoNo returns 100 and the table has
                ' two added rows around an unchanged one, they get 100 and 101 and the unchanged
                ' row keeps its Auto.
                If drTemp.RowState = DataRowState.Added Then
                    drTemp("auto") = iNextAutoNo
                    iNextAutoNo += 1
                End If
            Next

            ' Runs after numbering so the inserted rows carry the Auto values set above.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Filters by account and limit number. For dblAcNo 1234 and intLmtNo 2 the filter is " Where
    ''' Acno=1234 And LimitNo=2". Unlike GetRecord, this passes dt to OpenDataTable.
    ''' </summary>
    Public Function GetRecordByAcno_Limit(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal intLmtNo As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sQry As String

        Try

            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And LimitNo=" & intLmtNo
            Else
                sQry = sQuery
            End If

            GetRecordByAcno_Limit = OpenDataTable(sQry, dt, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecordByAcno_Limit", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Filters on both account and branch and orders by Auto, then LimitNo, so rows come back in
    ''' creation-number order.
    ''' </summary>
    Public Function GetListByAcno(ByVal lgBranchId As Integer, ByVal dblAcNo As Long) As DataTable
        Dim sQuery As String

        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And BranchCode=" & lgBranchId & " Order By Auto,LimitNo "
            GetListByAcno = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecordByAcno_Limit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows recorded for one security under one security nature.
    ''' </summary>
    Public Function GetSecurityID_SecNature(ByVal pSecurityID As Integer, ByVal pSecNature As Integer) As DataTable

        Dim sQuery As String

        Try

            sQuery = dbHelper.GetSelectQuery(TableName) & " Where SecurityId =" & pSecurityID & " and SecurityNature = " & pSecNature
            GetSecurityID_SecNature = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetSecurityID_SecNature", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Uses two queries: it reads the security's SecurityBaseCode from SecurityMaster, then returns
    ''' Code and Descr for every SecurityNature row with that base code.
    ''' </summary>
    Public Function GetSecurityNature(ByVal pSecurityID As Integer) As DataTable

        Dim sQuery As String
        Dim securityCode As Integer
        Dim dtTemp As DataTable
        Try
            sQuery = " select * from SecurityMaster where securityId = " & pSecurityID
            dtTemp = OpenDataTable(sQuery, TableName, True)
            ' If no SecurityMaster row exists, securityCode keeps its default of 0, so the second
            ' query runs with BaseCode = 0.
            If dtTemp.Rows.Count > 0 = True Then
                securityCode = dtTemp.Rows(0)("SecurityBaseCode")
            End If
            sQuery = " select Code,Descr from SecurityNature where BaseCode = " & securityCode
            GetSecurityNature = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetSecurityNature", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Joins SecurityMaster to Customer on CustomerNo to return the code and name of the customer
    ''' linked to the security.
    ''' </summary>
    Public Function GetSecIDCustName(ByVal pSecurityID As Integer) As DataTable
        Dim sQuery As String
        Try
            sQuery = " select c.code,c.Name from SecurityMaster s,Customer c   where securityId = " & pSecurityID & " and s.CustomerNo = c.Code "
            GetSecIDCustName = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecIDCustName", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetSecurityNature, but also requires the nature Code to equal pSecNatu, so it
    ''' returns at most the matching nature rows for that base code.
    ''' </summary>
    Public Function GetSecurityIDSecNat(ByVal pSecurityID As Integer, ByVal pSecNatu As Integer) As DataTable
        Dim sQuery As String
        Dim securityCode As Integer
        Dim dtTemp As DataTable
        Dim dtTemp1 As DataTable
        Try
            sQuery = " select * from SecurityMaster  where securityId = " & pSecurityID
            dtTemp = OpenDataTable(sQuery, TableName, True)
            If dtTemp.Rows.Count > 0 = True Then
                securityCode = dtTemp.Rows(0)("SecurityBaseCode")
            End If
            sQuery = " select Code,Descr from SecurityNature where BaseCode = " & securityCode & " and Code = " & pSecNatu
            dtTemp1 = OpenDataTable(sQuery, TableName, True)
            GetSecurityIDSecNat = dtTemp1
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetSecurityNature", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Removes every row for the security and returns True once ExecuteQuery returns without
    ''' throwing. The Int16 parameter limits the id to 32767.
    ''' </summary>
    Public Function DeleteRecords(ByVal pSecuId As Int16) As Boolean

        Dim sQuery As String

        Try

            sQuery = "Delete From DocumentReceiveMaster Where SecurityId = " & pSecuId
            ExecuteQuery(sQuery, True, 180)
            DeleteRecords = True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteRecords", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Combines received documents from DocumentReceiveMaster with entries from DocumentNotRecvLog
    ''' for one security nature and one CustBankDocument value. The last column, named DocRec by the
    ''' first select, is 1 for received rows and 0 for log rows.
    ''' </summary>
    Public Function GetSecurityIDSecNatByBakCustDoc(ByVal pSecurityID As Integer, ByVal pSecNature As Integer, ByVal pBankCust As Integer, Optional ByVal pAcno As Double = 0.0) As DataTable
        Dim sQuery As String
        Dim sAddQueryAcSecDcno As String = ""
        Try
            ' A zero argument means no filter. For pAcno 5001 and pSecurityID 0, only " and
            ' d.Acno = 5001" is added.
            If pAcno <> 0.0 Then
                sAddQueryAcSecDcno = sAddQueryAcSecDcno & " and  d.Acno = " & pAcno
            End If
            If pSecurityID <> 0 Then
                ' The same filter text is appended to both halves of the union, so d.SecurityId
                ' also filters the log rows, even though their output SecurityId column is 0.
                sAddQueryAcSecDcno = sAddQueryAcSecDcno & " and d.SecurityId = " & pSecurityID
            End If
            sQuery = " SELECT d.Auto,d.BranchCode,d.Acno,d.LimitNo,d.SecurityNature,d.DocumentCode,d.Date1,d.Date2,d.Number1,d.Number2,d.Quantity1,d.Quantity2,d.UnitsofMeasure1,d.UnitsofMeasure2,d.Amount1,d.Amount2,d.Operator,d.Supervisor,d.Authorised,d.Status ,d.EntryDate,d.SecurityId,d.Reason,1 DocRec   " & _
                     "FROM DocumentReceiveMaster d,DocumentMaster dm   " & _
                     "Where d.SecurityNature = " & pSecNature & _
                     " and d.DocumentCode = dm.Auto" & _
                     " and dm.CustBankDocument = " & pBankCust & _
                     " " & sAddQueryAcSecDcno & " Union "
            ' Oracle treats an empty string as NULL, so the casts give the placeholder columns
            ' types that match the first select; other databases get plain '' literals.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = sQuery & _
                         " SELECT d.Auto,d.BranchCode,d.Acno,d.LimitNo,d.SecurityNature,d.DocumentCode,cast('' as date) Date1,cast('' as date) Date2,cast('' as varchar(20)) Number1,cast('' as varchar(20)) Number2,0 Quantity1,0 Quantity2,cast('' as varchar(20)) UnitsofMeasure1,cast('' as varchar(20)) UnitsofMeasure2,cast('' as number(10)) Amount1,cast('' as number(10)) Amount2,d.Operator,d.Supervisor,d.Authorised,0 Status ,d.EntryDate,0 SecurityId,d.Reason,0 DocNotRec  " & _
                        "FROM DocumentNotRecvLog d,DocumentMaster dm   " & _
                        "Where d.SecurityNature = " & pSecNature & _
                        " and d.DocumentCode = dm.Auto" & _
                        " and dm.CustBankDocument = " & pBankCust & _
                        " " & sAddQueryAcSecDcno
            Else
                sQuery = sQuery & _
                         " SELECT d.Auto,d.BranchCode,d.Acno,d.LimitNo,d.SecurityNature,d.DocumentCode,'' Date1,'' Date2,'' Number1,'' Number2,'' Quantity1,'' Quantity2,'' UnitsofMeasure1,'' UnitsofMeasure2,'' Amount1,'' Amount2,d.Operator,d.Supervisor,d.Authorised,'' Status ,d.EntryDate,'' SecurityId,d.Reason,0 DocNotRec  " & _
                        "FROM DocumentNotRecvLog d,DocumentMaster dm   " & _
                        "Where d.SecurityNature = " & pSecNature & _
                        " and d.DocumentCode = dm.Auto" & _
                        " and dm.CustBankDocument = " & pBankCust & _
                        " " & sAddQueryAcSecDcno
            End If

            GetSecurityIDSecNatByBakCustDoc = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetSecurityIDSecNatByBakCustDoc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Removes every row recorded for the account number.
    ''' </summary>
    Public Function DeleteAcnoRecords(ByVal pAcno As Double) As Boolean

        Dim sQuery As String

        Try

            sQuery = "Delete From DocumentReceiveMaster Where Acno = " & pAcno
            ExecuteQuery(sQuery, True, 180)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteAcnoRecords", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists the SecurityDocument entries required by the security natures of the account's
    ''' limitaccount rows whose status is not 9. It leaves out any document code that already has a
    ''' DocumentReceiveMaster row for that account under one of those natures.
    ''' </summary>
    Public Function GetPendingDocumentDetails(ByVal pAcNo As Double) As DataTable
        Dim sQuery As String
        Try
            sQuery = " select SecurityNature,Docid,Description  from SecurityDocument s,documentmaster m where docid = m.auto " & _
                     " and securitynature in(select SecurityCode from limitaccount where acno  = " & pAcNo & " and status <> 9) " & _
                     " and docid not in(select documentcode from documentreceivemaster where securitynature in (select SecurityCode" & _
                     " from limitaccount where acno  =  " & pAcNo & " and status <> 9) and acno  = " & pAcNo & ")"
            GetPendingDocumentDetails = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetPendingDocumentDetails", gModuleName, True)
        End Try
    End Function
End Class
