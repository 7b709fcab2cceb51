' Data access for the FPDataMapping and FPCustomerMapping tables, built on DataCommon.
' dFPDataMapping links an FP data batch either to a whole customer (CustNo) or to one account
' signatory (AcNo plus SignatoriesNo). Its rows with status null or 0 are live, rows with status
' 10 are listed for authorisation, and setting status 9 also writes an fpdellog row. Its listing
' queries union both link kinds into one row shape: a customer link expands to every live account
' of that customer with signatoryno 0, and a signatory link gives its single account with the
' signatory's name prefixed. dFPCustomerMapping holds customer mappings at status 0, keyed by
' AutoId and batch, which PassRejectRecord moves to 1 or 9.
Imports Solroza.Banking.CBS.Enums
Public Class dFPDataMapping
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFPDataMapping"
    Protected Const TableName As String = "FPDataMapping"
    ''' <summary>
    ''' Saves the DataTable as given; unlike dFPData, no key values are assigned here, so rows are
    ''' written with the keys they already carry.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns only live links (status null or 0) for the given batch and FPData row.
    ''' </summary>
    Public Function GetRecord(ByVal pBatchId As Int32, ByVal FPDataAuto As Int64) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPDataMapping where isnull(status,0)=0 and FPDataBatchId = " & pBatchId & " and FPDataAuto=" & FPDataAuto
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByFPDataAuto(ByVal FPDataAuto As Int64) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPDataMapping where isnull(status,0)=0 and FPDataAuto=" & FPDataAuto
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Takes a comma-separated list of batch ids and returns one row per linked account. The first
    ''' branch expands customer links to all of the customer's accounts; the second branch covers
    ''' signatory links. Customers and accounts with status 9 are excluded. The account-status
    ''' description comes from the EN-US entry, and because that join is a left join, a missing
    ''' description gives null. UNION drops rows that are identical across both branches, and the
    ''' result is sorted by custno, then acno.
    ''' </summary>
    Public Function GetRecordByFPDataBatchId(ByVal FPDataBatchId As String) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            ' Keeps only digits, commas and whitespace, with null treated as empty, before the
            ' value is pasted into the IN list. For example, "12, 15" stays as it is and "12;abc"
            ' becomes "12". An empty or fully stripped value leaves the IN list empty.
            FPDataBatchId = System.Text.RegularExpressions.Regex.Replace(If(FPDataBatchId, ""), "[^0-9,\s]", "")
            sSql.Append(" select ct.description customerTypeDesc,fd.CustNo,0 signatoryno,a.acno,a.name,at.accountname attypedescr,a.currencycode,ats.descr asdescr,fd.entrytime ")
            sSql.Append(" from fpdatamapping fd ")
            sSql.Append(" inner join customer c on fd.custno = c.code ")
            sSql.Append(" inner join CustomerTypeControl ct on c.customertype = ct.customertype and c.basetype = ct.basetype ")
            sSql.Append(" inner join accounts a on c.code = a.customernumber  and isnull(a.status,0) <> 9  and isnull(c.status,0) <> 9 ")
            sSql.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
            sSql.Append(" left outer join accountstatus ats on a.status = ats.code  and upper(ats.langid)='EN-US' ")
            sSql.Append(" where fd.FPDataBatchId in (" & FPDataBatchId & ") and isnull(fd.status,0)=0 ")
            sSql.Append(" union ")
            ' The name column joins the signatory name and the account name with '/', and isnull
            ' turns a missing part into an empty string. A signatory with no matching Signatories
            ' row therefore shows as "/" followed by the account name.
            sSql.Append(" select ct.description customerTypeDesc,a.customernumber custno,fd.signatoriesno signatoryno,a.acno,isnull(s.name,'') +'/'+ isnull(a.name,'') name,at.accountname attypedescr,a.currencycode,ats.descr asdescr,fd.entrytime ")
            sSql.Append(" from fpdatamapping fd ")
            sSql.Append(" inner join accounts a on fd.acno = a.acno ")
            sSql.Append(" left outer join signatories s on a.acno = s.acno and s.auto = fd.signatoriesno ")
            sSql.Append(" inner join customer c on a.customernumber = c.code and isnull(a.status,0) <> 9  and isnull(c.status,0) <> 9 ")
            sSql.Append(" inner join CustomerTypeControl ct on c.customertype = ct.customertype and c.basetype = ct.basetype ")
            sSql.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
            sSql.Append(" left outer join accountstatus ats on a.status = ats.code  and upper(ats.langid)='EN-US' ")
            sSql.Append(" where fd.FPDataBatchId in (" & FPDataBatchId & ") and isnull(fd.status,0)=0 ")
            sSql.Append(" order by custno,a.acno ")
            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataBatchId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts tied to the batch either through the mapping's customer or directly through
    ''' its account number. There is no DISTINCT, so an account matched by several live mapping rows
    ''' appears once per matching row.
    ''' </summary>
    Public Function GetCustomerFPDataList(ByVal FPDataBatchId As Int64) As DataTable

        Try
            Dim cSQL As String = " Select a.AcNo, a.Name,a.CustomerNumber, a.AcType, a.BaseType " & _
            " from accounts a" & _
            " inner join FPDataMapping FM on (FM.CustNo = a.customernumber or a.acno =fm.acno) and isnull(fm.status,0)=0 " & _
            " where FM.FPDataBatchId=" & FPDataBatchId
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerFPDataList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Reads the customer's accounts directly rather than through a mapping, using the same columns
    ''' as the first branch of GetRecordByFPDataBatchId minus entrytime. Every live account is
    ''' returned with signatoryno 0.
    ''' </summary>
    Public Function GetListForCustomer(ByVal pCustNo As Int32) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            sSql.Append(" select ct.description customerTypeDesc,c.code custno,0 signatoryno,a.acno,a.name,at.accountname attypedescr,a.currencycode,ats.descr asdescr ")
            sSql.Append(" from customer c ")
            sSql.Append(" inner join CustomerTypeControl ct on c.customertype = ct.customertype and c.basetype = ct.basetype ")
            sSql.Append(" inner join accounts a on c.code = a.customernumber  and isnull(a.status,0) <> 9  and isnull(c.status,0) <> 9 ")
            sSql.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
            sSql.Append(" left outer join accountstatus ats on a.status = ats.code  and upper(ats.langid)='EN-US' ")
            sSql.Append(" where c.code = " & pCustNo)
            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName, True)
        End Try
    End Function

    Public Function CheckCustomerExistsInFPData(ByVal pCustNo As Int32) As Int64
        Try
            ' isnull turns a null batch id into 0, so 0 can come from a live row that has no batch
            ' id. When several live rows match, ExecuteScalar's single value is the only one used.
            Return ExecuteScalar(" select isnull(fpdatabatchid,0) from fpdatamapping where isnull(status,0)=0 and custno=" & pCustNo, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCustomerExistsInFPData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as CheckCustomerExistsInFPData, but for an account-level link; the Double
    ''' account number is concatenated into the text as it formats.
    ''' </summary>
    Public Function CheckCustomerExistsInFPDataByAcno(ByVal pAcno As Double) As Int64
        Try
            Return ExecuteScalar(" select isnull(fpdatabatchid,0) from fpdatamapping where isnull(status,0)=0 and Acno=" & pAcno, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCustomerExistsInFPData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Checks for a live link to one signatory of one account and returns its batch id the same
    ''' way.
    ''' </summary>
    Public Function CheckSignatoryExistsInFPData(ByVal pAcNo As Int64, ByVal pSignatoryNo As Int64) As Int64
        Try
            Return ExecuteScalar(" select isnull(fpdatabatchid,0) from fpdatamapping where isnull(status,0)=0 and acno=" & pAcNo & " and signatoriesno=" & pSignatoryNo, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCustomerExistsInFPData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The WHERE clause is built from custNo when it is positive, and from acno together with
    ''' signatoryNo when both are positive. The status value is written unchanged onto every
    ''' matching row, live or not.
    ''' </summary>
    Public Function UpMappedCustomer(ByVal custNo As Int64, ByVal acno As Int64, ByVal signatoryNo As Int64, ByVal status As Int16, Optional ByVal mOperator As Int32 = 0, Optional ByVal terminalId As Int32 = 0, Optional ByVal batchId As Int64 = 0) As Boolean
        Dim sSQL As String = ""
        Try
            sSQL = " update fpdatamapping set status=" & CType(status, String) & " where "
            If custNo > 0 Then
                sSQL += " custNo = " & custNo
            End If
            If acno > 0 AndAlso signatoryNo > 0 Then
                sSQL += " acno= " & acno & " and signatoriesno=" & signatoryNo
            End If
            sSQL += ";"
            ' A status of 9 appends an fpdellog insert to the same statement text, so both
            ' statements go out in one ExecuteQuery call. The log row is written already
            ' authorised (1), with mOperator as both operator and supervisor, terminalId as both
            ' nodes, and getdate() for both times.
            If status = 9 Then
                sSQL += "insert into fpdellog(batchid,operator,entrytime,entrynode,authorised,supervisor,authonode,authoriseddatetime,status) values "
                sSQL += "(" & batchId & "," & mOperator & ",getdate()," & terminalId & ",1," & mOperator & "," & terminalId & ",getdate(),0);"
            End If
            Return ExecuteQuery(sSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpMappedCustomer", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same two-branch union as GetRecordByFPDataBatchId, but over status-10 rows in every
    ''' batch. It adds fpdatabatchid and leaves out the currency, account-status and entrytime
    ''' columns; the accountstatus join feeds no selected column here. DISTINCT in each branch and
    ''' UNION together collapse duplicate rows.
    ''' </summary>
    Public Function GetAuthoListForUnMappedCustomer() As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            sSql.Append(" select distinct ct.description customerTypeDesc,fd.CustNo,0 signatoryno,a.acno,a.name,at.accountname attypedescr,fd.fpdatabatchid ")
            sSql.Append(" from fpdatamapping fd ")
            sSql.Append(" inner join customer c on fd.custno = c.code ")
            sSql.Append(" inner join CustomerTypeControl ct on c.customertype = ct.customertype and c.basetype = ct.basetype ")
            sSql.Append(" inner join accounts a on c.code = a.customernumber  and isnull(a.status,0) <> 9  and isnull(c.status,0) <> 9 ")
            sSql.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
            sSql.Append(" left outer join accountstatus ats on a.status = ats.code  and upper(ats.langid)='EN-US' ")
            sSql.Append(" where isnull(fd.status,0)=10 ")
            sSql.Append(" union ")
            sSql.Append(" select distinct ct.description customerTypeDesc,a.customernumber custno,fd.signatoriesno signatoryno,a.acno,isnull(s.name,'') +'/'+ isnull(a.name,'') name,at.accountname attypedescr,fd.fpdatabatchid ")
            sSql.Append(" from fpdatamapping fd ")
            sSql.Append(" inner join accounts a on fd.acno = a.acno ")
            sSql.Append(" left outer join signatories s on a.acno = s.acno and s.auto = fd.signatoriesno ")
            sSql.Append(" inner join customer c on a.customernumber = c.code and isnull(a.status,0) <> 9  and isnull(c.status,0) <> 9 ")
            sSql.Append(" inner join CustomerTypeControl ct on c.customertype = ct.customertype and c.basetype = ct.basetype ")
            sSql.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
            sSql.Append(" left outer join accountstatus ats on a.status = ats.code  and upper(ats.langid)='EN-US' ")
            sSql.Append(" where isnull(fd.status,0)=10 ")
            sSql.Append(" order by custno,a.acno ")
            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthoListForUnMappedCustomer", gModuleName, True)
        End Try
    End Function
End Class

Public Class dFPCustomerMapping
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFPCustomerMapping"
    Protected Const TableName As String = "FPCustomerMapping"

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Matches status exactly, with no isnull, so rows whose status is null are never returned.
    ''' </summary>
    Public Function GetRecord(ByVal pBatchId As Int32, ByVal FPDataAuto As Int64, ByVal status As Int16) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPCustomerMapping where FPDataBatchId = " & pBatchId & " and FPDataAuto=" & FPDataAuto & "  and status=" & status
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByFPDataAuto(ByVal FPDataAuto As Int64) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPCustomerMapping where FPDataAuto=" & FPDataAuto
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Both customer joins are inner joins, so a pending mapping is returned only when both CustNo
    ''' and MainCustNo exist in the customer table. The two names come first, followed by every
    ''' mapping column.
    ''' </summary>
    Public Function GetFPCustomerAuthoRecord(ByVal AutoId As Int64, ByVal fpDataBatchId As Int64) As DataTable
        Try
            Dim cSQL As String = " select c.name custName,mc.name mainCustName,fp.* from fpcustomermapping fp " & _
            " inner join customer c on fp.custNo = c.code " & _
            " inner join customer mc on fp.maincustNo = mc.code " & _
            " where fp.status=0 and fp.autoid=" & AutoId & " and fp.fpDataBatchId=" & fpDataBatchId
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFPCustomerAuthoRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetFPCustomerMappingAuthoRecords() As DataTable
        Try
            ' Returns one row per pending AutoId, batch and main-customer combination, which is
            ' the unit that GetFPCustomerAuthoRecord and PassRejectRecord act on.
            Dim cSQL As String = " select distinct mc.name mainCustName,fp.AutoId,Fp.FPDataBatchId,FP.MainCustNo from fpcustomermapping fp " & _
            " inner join customer mc on fp.maincustNo = mc.code " & _
            " where fp.status=0 "
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFPCustomerMappingAuthoRecords", gModuleName, True)
        End Try
    End Function
    Public Function GetNextAutoId() As Int64
        Try
            Return GetNextAutoNo(TableName, "AutoId")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A passReject of 1 moves matching rows to status 1 and 9 moves them to status 9. Only rows
    ''' still at 0 change, so repeating a call affects nothing. Any other value leaves sSql empty,
    ''' and ExecuteQuery receives that empty text.
    ''' </summary>
    Public Function PassRejectRecord(ByVal AutoId As Int64, ByVal fpDataBatchId As Int64, ByVal passReject As Int16) As Boolean
        Dim sSql As String = ""
        Try
            Select Case passReject
                Case 1
                    sSql = "update FPCustomerMapping set status=1 where status=0 and autoid=" & AutoId & " and fpDataBatchId=" & fpDataBatchId
                Case 9
                    sSql = "update FPCustomerMapping set status=9 where status=0 and autoid=" & AutoId & " and fpDataBatchId=" & fpDataBatchId
            End Select
            Return ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectRecord", gModuleName, True)
        End Try
    End Function


End Class
