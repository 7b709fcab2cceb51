' Reads and writes the StaffSalary table, where each row is one salary line tied to a file name,
' and moves those rows from pending to authorised (Status 1) or rejected (Status 9). Each method
' builds an SQL string, runs it through the inherited OpenDataTable, ExecuteScalar, ExecuteQuery
' or UpdateDataTable helpers, and wraps any exception with LANVOVEXError and the method and module
' names. One flow the methods support is: check an uploaded DataTable with GetInvalidAccounts,
' insert it with SaveBulkSalaryData, list pending rows, then authorise or reject them in bulk or
' by Auto. Many methods branch on DBType, because Oracle and SQL Server differ in temp tables, key
' generation and functions.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Public Class dStaffSalary
    Inherits DataCommon


#Region "Variables"

    ''' <summary>
    ''' Module name passed to LANVOVEXError with every wrapped exception, so errors can be traced to
    ''' this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStaffSalary"
    ''' <summary>
    ''' Passed to dbHelper.GetFieldNames to build the column list, and used as the DataTable name
    ''' for results.
    ''' </summary>
    Protected Const TableName As String = "StaffSalary"
    Const strFileACType As String = "VBCS.Dat"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns the rows for one account and file type. If pTrnDate is a null date, every date
    ''' matches; otherwise only that exact transaction date. A non-Nothing sQuery replaces the built
    ''' query entirely, and the other arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Long, ByVal pTrnDate As Date, ByVal pFileType As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim strSQL As String
        Try
            If IsNothing(sQuery) = True Then
                If IsDateNull(pTrnDate) = True Then
                    ' Accountno is compared as a quoted string literal, so for example pAcno 1001
                    ' becomes Accountno = '1001'.
                    strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where Accountno = '" & pAcno & "' " & " And FileType = " & pFileType
                Else
                    strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where Accountno = '" & pAcno & "'" & " And trndate = '" & GetDateStringForSQL(pTrnDate, False) & "' " & " And FileType = " & pFileType
                End If
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches one row by its Auto key, unless sQuery supplies the whole statement instead.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Long, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) = True Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where Auto =" & pAuto
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the added and changed rows of rs through UpdateDataTable and returns its result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            ' On Oracle, Auto values come from the SEQ_STAFFSALARY sequence before the save. Every
            ' row in rs gets a fresh value, whatever its row state.
            If DBType = DataBaseTypeEnum.Oracle Then
                For Each dr As DataRow In rs.Rows
                    dr("Auto") = GetNextSequenceValue("SEQ_STAFFSALARY")
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Maps an account number to its replacement through the AccCheck table. It returns an empty
    ''' string when no mapping row exists.
    ''' </summary>
    Public Function GetNewAcNo(ByVal pAcno As String) As String
        Dim ds As DataTable
        Try
            pAcno = EscapeSqlText(pAcno)
            ds = OpenDataTable("Select NewAccNo from AccCheck where OriginalAccNo = '" & pAcno & "' ", "", True)
            If ds.Rows.Count > 0 Then
                ' Concatenating with "" turns a DBNull NewAccNo into an empty string instead of
                ' throwing on the conversion.
                Return ds.Rows(0).Item("NewAccNo") & ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewAcNo", gModuleName, True)
        Finally
            ' Setting the local to Nothing in Finally does not dispose the table.
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any StaffSalary row already carries this file name, regardless of its
    ''' status. The comparison is case-insensitive because both sides are upper-cased.
    ''' </summary>
    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean
        Dim ds As DataTable
        Dim strSQL As String

        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where UPPER(FileName) = N'" & pFileName.ToUpper & "'"
            ds = OpenDataTable(strSQL, TableName, True)
            If ds.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFileStatus", gModuleName, True)
        Finally
            If ds IsNot Nothing Then
                ds.Clear()
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists pending rows of one file type that the given supervisor did not enter. Pending means
    ''' Authorised and Status are null or 0, or Status is anything but 9. Dates, when not null,
    ''' bound trndate inclusively, and pBranchCode 0 means all branches. Results are ordered by
    ''' salary, so negative amounts come first.
    ''' </summary>
    Public Function GetRSUnAutho(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pStDate As Date = Nothing, _
    Optional ByVal pEndDate As Date = Nothing _
    ) As DataTable

        Dim strSQL As String

        Try
            ' GetIsNullForSQL supplies the database's null-substitute function, so null
            ' Authorised, Status and Operator values compare as 0. The Operator test keeps a user
            ' from seeing their own entries as pending.
            strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where " & GetIsNullForSQL() & "(Authorised,0) = 0 And " & GetIsNullForSQL() & "(Status,0) <> 9 And FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " "
            If Not IsDateNull(pStDate) Then
                strSQL &= " And trndate >= '" & GetDateStringForSQL(pStDate, False) & "' "
            End If

            If Not IsDateNull(pEndDate) Then
                strSQL &= " And trndate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If

            If pBranchCode > 0 Then
                strSQL &= " And BranchCode = '" & pBranchCode & "' "
            End If

            strSQL += " Order By salary"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Bulk-authorises rows: sets Authorised 1, Status 1 and Supervisor to pSpr. The same
    ''' file-type, operator, date and branch filters as GetRSUnAutho apply, and Status 9 rows are
    ''' left untouched. It returns True whenever no exception is raised, even if no row changed.
    ''' </summary>
    Public Function UpdateUnAutho(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pStDate As Date = Nothing, _
    Optional ByVal pEndDate As Date = Nothing _
    ) As Boolean

        Dim strSQL As String

        Try
            strSQL = "Update StaffSalary Set Authorised=1, Status = 1, Supervisor = '" & pSpr & "'  Where FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            If Not IsDateNull(pStDate) Then
                strSQL &= " And trndate >= '" & GetDateStringForSQL(pStDate, False) & "' "
            End If

            If Not IsDateNull(pEndDate) Then
                strSQL &= " And trndate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If

            If pBranchCode > 0 Then
                strSQL &= " And BranchCode = '" & pBranchCode & "' "
            End If

            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Bulk-rejects rows by setting Status 9, the value every pending and invalid-account query
    ''' excludes. Authorised is also set to 1 so the rows leave the pending lists. The rows' current
    ''' Status is not part of the filter.
    ''' </summary>
    Public Function RejectRecords(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pStDate As Date = Nothing, _
    Optional ByVal pEndDate As Date = Nothing _
    ) As Boolean

        Dim strSQL As String

        Try
            strSQL = "Update StaffSalary Set Authorised=1, Status = 9, Supervisor = '" & pSpr & "'  Where FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " "

            If Not IsDateNull(pStDate) Then
                strSQL &= " And trndate >= '" & GetDateStringForSQL(pStDate, False) & "' "
            End If

            If Not IsDateNull(pEndDate) Then
                strSQL &= " And trndate <= '" & GetDateStringForSQL(pEndDate, False) & "' "
            End If

            If pBranchCode > 0 Then
                strSQL &= " And BranchCode = '" & pBranchCode & "' "
            End If

            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns each distinct upper-cased file name, with its moduletype, that still has pending
    ''' rows of the given file type. A pSpr of 0 or less skips the operator filter, and pBranchCode
    ''' 0 keeps all branches.
    ''' </summary>
    Public Function GetUnAuthoFileNames(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim strSQL As String
        Try
            strSQL = "Select distinct UPPER(FileName) FileName,moduletype from StaffSalary where " & GetIsNullForSQL() & "(Authorised,0) = 0 And " & GetIsNullForSQL() & "(Status,0) <> 9 And FileType = " & pFileType
            If pSpr > 0 Then
                strSQL &= " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " "
            End If
            If pBranchCode <> 0 Then
                strSQL &= " And BranchCode = '" & pBranchCode & "' "
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoFileNames", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the distinct branch codes that still have pending rows of any file type, optionally
    ''' narrowed to one branch, in ascending order.
    ''' </summary>
    Public Function GetUnAuthoBranchList(Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim dtBranch As DataTable
        Try
            strSQL.Append("Select distinct BranchCode from StaffSalary where " & GetIsNullForSQL() & "(Authorised,0) = 0 And " & GetIsNullForSQL() & "(Status,0) <> 9 ")
            If pBranchCode <> 0 Then
                strSQL.Append(" and BranchCode = " & pBranchCode)
            End If
            strSQL.Append(" Order by BranchCode")
            dtBranch = OpenDataTable(strSQL.ToString, TableName, True)
            Return dtBranch
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoBranchList", gModuleName, True)
        Finally
            ' Clearing the builder in Finally runs after the Return value has been computed, so
            ' the returned table is unaffected.
            strSQL.Length = 0
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same filter as GetRSUnAutho, but narrowed by file name instead of by dates. An empty
    ''' pFileName matches every file, and the name is compared upper-cased.
    ''' </summary>
    Public Function GetRSUnAuthoByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pFileName As String = "" _
    ) As DataTable

        Dim strSQL As String
        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StaffSalary where " & GetIsNullForSQL() & "(Authorised,0) = 0 And " & GetIsNullForSQL() & "(Status,0) <> 9 And FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " "
            If pFileName <> "" Then
                strSQL &= " And UPPER(FileName) = N'" & pFileName.ToUpper & "' "
            End If

            If pBranchCode <> 0 Then
                strSQL &= " And BranchCode = '" & pBranchCode & "' "
            End If
            strSQL += " Order By salary"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAuthoByFileName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises pending rows of one file by matching FileName exactly as escaped, without
    ''' upper-casing. A name that differs only in case from the stored one therefore updates
    ''' nothing. An empty name authorises across all files.
    ''' </summary>
    Public Function UpdateUnAuthoByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pFileName As String = "" _
    ) As Boolean

        Dim strSQL As String

        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = "Update StaffSalary Set Authorised=1, Status = 1, Supervisor = '" & pSpr & "'  Where FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            If pFileName <> "" Then
                strSQL &= " And FileName = N'" & pFileName & "' "
            End If

            If pBranchCode <> 0 Then
                strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
            End If

            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAuthoByFileName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rejects (Status 9) the not-yet-rejected rows of one file that pSpr did not enter. FileName
    ''' is matched exactly as given, and an empty name applies to every file of the type.
    ''' </summary>
    Public Function RejectRecordsByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, _
    Optional ByVal pBranchCode As Integer = 0, _
    Optional ByVal pFileName As String = "" _
    ) As Boolean

        Dim strSQL As String

        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = "Update StaffSalary Set Authorised=1, Status = 9, Supervisor = '" & pSpr & "'  Where FileType = " & pFileType & " And " & GetIsNullForSQL() & "(Operator,0) <> " & pSpr & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            If pFileName <> "" Then
                strSQL &= " And FileName = N'" & pFileName & "' "
            End If

            If pBranchCode <> 0 Then
                strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
            End If

            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecordsByFileName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Validates an uploaded salary DataTable by copying it into a scratch table and marking
    ''' problems in its status column. The caller's dt is replaced by the scratch table's contents.
    ''' dt must have the columns created below: acno, particulars, amount, status, currencycode,
    ''' chequenumber and chequedate.
    ''' </summary>
    Public Function GetInvalidAccounts(ByRef dt As DataTable, ByVal pCurrency As String) As Boolean

        Dim strSQL As String
        Dim tmpTableName As String = ""

        Try
            pCurrency = EscapeSqlText(pCurrency)
            ' SQL Server gets a # temp table, which lasts only for the connection's session. Other
            ' databases get a real table with a random suffix; for example, Rnd 0.1234567 yields
            ' tmpSalary_1234567.
            If DBType = DataBaseTypeEnum.SqlServer Then
                tmpTableName = "#salary"
            Else
                Randomize()
                tmpTableName = "tmpSalary_" & CType(Rnd() * 10000000, Integer).ToString
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "create table " & tmpTableName & "(acno number(15,0),particulars varchar2(200)," & _
                "amount number(17,2), status varchar2(200), currencycode varchar2(5), chequenumber varchar2(10), chequedate varchar2(50))"
            Else
                strSQL = "create table " & tmpTableName & "(acno numeric(15,0),particulars varchar(200)," & _
                "amount money, status varchar(200), currencycode varchar(5),chequenumber varchar(10), chequedate varchar(50))"
            End If

            ' Between creating the scratch table and reading it back, steps pass False where
            ' single-statement methods pass True, and rows go in through UpdateDataTableOpenConn.
            ' cnClose runs only in Finally, so the session that owns #salary stays the same
            ' throughout.
            ExecuteQuery(strSQL, False, 180)

            ' Renaming dt makes UpdateDataTableOpenConn insert its rows into the scratch table.
            dt.TableName = tmpTableName
            UpdateDataTableOpenConn(dt)

            ' Every row is stamped with the requested currency, and status is reset to a blank
            ' before the checks fill it.
            strSQL = "Update " & tmpTableName & " Set CurrencyCode='" & pCurrency & "', status=' '"
            ExecuteQuery(strSQL, False, 180)

            ' Account Not Found
            strSQL = "Update " & tmpTableName & " Set Status='Account Not Found' where acno not in " & _
            "(select acno from accounts where authorised=0 and " & GetIsNullForSQL() & "(status,0)<>9)"

            ' Rows whose acno is absent from the Accounts subquery (authorised = 0, status not 9)
            ' are marked Account Not Found.
            ExecuteQuery(strSQL, False, 180)
            ' The currency check only joins rows whose account exists in that subset, so it never
            ' overwrites an Account Not Found mark. Oracle compares upper-cased codes through a
            ' correlated subquery. SQL Server uses an UPDATE...FROM join, with collate
            ' database_default so the temp table's tempdb collation can be compared with the
            ' Accounts column.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Currency not Match
                strSQL = "Update " & tmpTableName & " s Set Status='Currency Code not match' " & _
                "WHERE AcNo IN(select acno from Accounts A  where A.authorised=0 and NVL(A.status,0)<>9 and A.AcNo=S.AcNo and UPPER(A.CurrencyCode) <> UPPER(S.CurrencyCode))"
            Else
                ' Currency not Match
                strSQL = "Update " & tmpTableName & " Set Status='Currency Code not match' " & _
                "from " & tmpTableName & " s, " & _
                "Accounts A  where A.authorised=0 and IsNull(A.status,0)<>9 and " & _
                "A.AcNo=S.AcNo and A.CurrencyCode collate database_default <> S.CurrencyCode collate database_default"
            End If
            ExecuteQuery(strSQL, False, 180)


            ' Rows that passed both checks keep the single-space status set earlier.
            dt = OpenDataTable("Select * from " & tmpTableName, "", True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidAccounts", gModuleName, True)
        Finally
            ' Only the Oracle scratch table is dropped here; the SQL Server #salary table is tied
            ' to the session that cnClose ends.
            If DBType = DataBaseTypeEnum.Oracle Then DropTableExist(tmpTableName, True)
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Bulk-inserts an uploaded salary DataTable into StaffSalary through the same scratch-table
    ''' route as GetInvalidAccounts. It stamps every row with the working date, file name, file
    ''' type, operator, branch and debit account. Authorised and Status are not written, so if they
    ''' stay null the null-substitute filters treat the rows as pending.
    ''' </summary>
    Public Function SaveBulkSalaryData(ByRef dt As DataTable, ByVal pBranchCode As Integer, _
    ByVal pOperator As Integer, ByVal pWorkingDate As Date, ByVal pFileType As Short, _
    ByVal pDebitAcNo As Double, ByVal pFileName As String) As Boolean
        Dim strSQL As String
        Dim tmpTableName As String = ""

        Try
            pFileName = EscapeSqlText(pFileName)
            If DBType = DataBaseTypeEnum.SqlServer Then
                tmpTableName = "#salary"
            Else
                Randomize()
                tmpTableName = "tmpSalary_" & CType(Rnd() * 10000000, Integer).ToString
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "create table " & tmpTableName & "(acno number(15,0),particulars varchar2(200)," & _
                "amount number(17,2), status varchar2(200), currencycode varchar2(5), chequenumber varchar2(10), chequedate varchar2(50))"
            Else
                strSQL = "create table " & tmpTableName & "(acno numeric(15,0),particulars varchar(200)," & _
                "amount money, status varchar(200), currencycode varchar(5),chequenumber varchar(10), chequedate varchar(50))"
            End If

            ExecuteQuery(strSQL, False, 180)

            dt.TableName = tmpTableName
            UpdateDataTableOpenConn(dt)

            ' Oracle takes Auto from SEQ_StaffSalary.NextVal per row, while the SQL Server insert
            ' leaves Auto out of the column list. Both cut particulars to 100 characters for Name;
            ' Oracle treats substr start 0 as 1.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "Insert Into Staffsalary (Auto,AccountNo,Name,Salary,TrnDate,FileName,FileType,Operator,BranchCode,DebitAcNo,ChequeNumber,ChequeDate)"
                strSQL = strSQL & " Select SEQ_StaffSalary.NextVal,acno,substr(particulars,0,100) as particulars,amount,'" & GetDateStringForSQL(pWorkingDate, False) & "', "
            Else
                strSQL = "Insert Into Staffsalary (AccountNo,Name,Salary,TrnDate,FileName,FileType,Operator,BranchCode,DebitAcNo,ChequeNumber,ChequeDate)"
                strSQL = strSQL & " Select acno,left(particulars,100) as particulars,amount,'" & GetDateStringForSQL(pWorkingDate, False) & "', "
            End If
            ' pFileType is widened from Short to Integer before concatenation, and pDebitAcNo is
            ' concatenated as a Double.
            strSQL = strSQL & "'" & pFileName & "'," & CType(pFileType, Integer) & "," & pOperator & "," & pBranchCode & "," & pDebitAcNo & ",ChequeNumber,ChequeDate " & _
            "from " & tmpTableName

            ' This final insert is the only statement in the method passed True.
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveBulkSalaryData", gModuleName, True)
        Finally
            If DBType = DataBaseTypeEnum.Oracle Then DropTableExist(tmpTableName, True)
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Copies the pending rows of a file into a scratch table with a blank status1 column. It marks
    ''' those whose accountno is not in the Accounts subquery as Account Not Found, then joins back
    ''' to StaffSalary on auto to add cheque details, the operator and the operator's AlphaCode from
    ''' users. Rows with all accounts valid still come back, with a blank status.
    ''' </summary>
    Public Function GetInvalidAccountsForAutho(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As DataTable
        Dim strSQL As String
        Dim tmpTableName As String = ""
        Dim dt As DataTable
        Try
            pFileName = EscapeSqlText(pFileName)
            If DBType = DataBaseTypeEnum.SqlServer Then
                tmpTableName = "#salary"
            Else
                Randomize()
                tmpTableName = "tmpSalary_" & CType(Rnd() * 10000000, Integer).ToString
            End If

            ' Oracle builds the table with CREATE TABLE ... AS SELECT under the random name, and
            ' filters the file name upper-cased. SQL Server uses SELECT ... INTO #salary, matching
            ' tmpTableName, and compares FileName exactly.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "Create Table " & tmpTableName & " AS Select cast(' ' as varchar2(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                " from StaffSalary where nvl(Authorised,0) = 0 And " & _
                "nvl(Status,0) <> 9 And FileType = " & pFileType & " And " & _
                "nvl(Operator,0) <> " & pSpr & " "
                If pFileName <> "" Then
                    strSQL &= " And UPPER(FileName) = N'" & pFileName.ToUpper & "' "
                End If
                If pBranchCode <> 0 Then
                    strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
                End If
            Else
                strSQL = "Select cast(' ' as varchar(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                " into #salary from StaffSalary where IsNull(Authorised,0) = 0 And " & _
                "IsNull(Status,0) <> 9 And FileType = " & pFileType & " And " & _
                "IsNull(Operator,0) <> " & pSpr & " "
                If pFileName <> "" Then
                    strSQL &= " And FileName = N'" & pFileName & "' "
                End If
                If pBranchCode <> 0 Then
                    strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
                End If
            End If
            ExecuteQuery(strSQL, False, 180)

            strSQL = "Update " & tmpTableName & " Set Status1='Account Not Found' where accountno not in " & _
            "(select acno from accounts where authorised=0 and " & GetIsNullForSQL() & "(status,0)<>9)"

            ExecuteQuery(strSQL, False, 180)

            ' The left outer join to users keeps rows whose operator has no user record, with a
            ' null AlphaCode.
            strSQL = "Select a.status1 as status,a.trndate,a.accountno,a.name,a.salary,a.debitacno,a.auto,b.chequenumber,b.chequedate,b.operator,u1.AlphaCode From " & tmpTableName & " a, StaffSalary b left outer join users u1 on b.operator=u1.code where a.auto=b.auto"
            strSQL &= " Order by a.salary"

            dt = OpenDataTable(strSQL, "", True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidAccountsForAutho", gModuleName, True)
        Finally
            If DBType = DataBaseTypeEnum.Oracle Then DropTableExist(tmpTableName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row of status and control fields for an account, gathered from Accounts,
    ''' AccountMaster, GLPL, Customer, LoanDetails and AccountType. The inner join on AccountType
    ''' needs both the type code and the currency to match, so an account without such a type row
    ''' returns an empty table.
    ''' </summary>
    Public Function GetAccountDetails(ByVal pAcNo As Double) As DataTable
        Dim strSQL As String

        Try
            strSQL = "Select A.AcNo,A.Status,A.BaseType,AM.CallBackStatus,A.AllowAccessFromOtherBranch," & _
            "AT.SchemeNature,  " & _
            "A.Authorised,A.ProcessOver,A.CustomerNumber,c.AuthorityToOperate,c.Death,c.IsNPA,c.InSolvent,c.BaseType as " & _
            "CustomerBaseType, G.OperatedByBranchCode,G.InterBranchAllowed,L.Principle,G.AccountNature," & _
             "A.CurrencyCode " & _
            "From Accounts A Left Outer Join AccountMaster AM on A.Acno=AM.AcNo " & _
            "Left Outer Join GLPL G on A.AcNo=G.AcNo " & _
            "Left Outer Join Customer C on A.CustomerNumber=C.Code " & _
            "Left Outer Join LoanDetails L on A.AcNo=L.AcNo " & _
            "Inner Join AccountType AT on A.AcType=AT.Code and A.currencycode=AT.currencycode " & _
             " where A.AcNo=" & pAcNo

            Return OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises a single row by Auto and records the TDBatchNumber it was posted under. A row
    ''' already at Status 9 is not changed, and True is still returned.
    ''' </summary>
    Public Function MarkAuthorise(ByVal pAuto As Long, ByVal pSpr As Integer, ByVal pTDBatchNumber As Integer) As Boolean
        Dim strSQL As String

        Try
            strSQL = "Update StaffSalary Set Authorised=1, Status = 1, Supervisor = '" & pSpr & "', TDBatchNumber = " & pTDBatchNumber & " Where  Auto= " & pAuto & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAuthorise", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums the pending amounts per account and cheque for one file, keeping debits and credits
    ''' apart. For example, an account with lines -500, -100 and +200 yields two groups, -600 and
    ''' +200, instead of one of -500. The two halves cannot produce equal rows, because one sum is
    ''' negative and the other is not, so the UNION loses nothing. Ordering by salary puts debit
    ''' groups first.
    ''' </summary>
    Public Function GetAccountGroups(ByVal pFileName As String) As DataTable
        Dim strSQL As String
        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = "Select Accountno, SUM(Salary) as Salary,chequenumber,chequedate " & _
            " from StaffSalary where  UPPER(FileName) = N'" & pFileName.ToUpper & "' and " & _
            GetIsNullForSQL() & "(Authorised,0) = 0 And " & _
            GetIsNullForSQL() & "(Status,0) <> 9 " & _
            "and Salary < 0 Group By Accountno,chequenumber,chequedate " & _
            " Union " & _
            " Select Accountno, SUM(Salary) as Salary,chequenumber,chequedate" & _
            " from StaffSalary where  UPPER(FileName) = N'" & pFileName.ToUpper & "' and " & _
            GetIsNullForSQL() & "(Authorised,0) = 0 And " & _
            GetIsNullForSQL() & "(Status,0) <> 9 " & _
            "and Salary >= 0 Group By Accountno,chequenumber,chequedate " & _
            " order by salary , accountno"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountGroups", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same as GetInvalidAccountsForAutho, with two differences: pending means Status below 8
    ''' rather than not 9, and only rows with a negative salary are returned, without the users
    ''' join.
    ''' </summary>
    Public Function GetInvalidAccountsForAuthoNew(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As DataTable
        Dim strSQL As String
        Dim tmpTableName As String = ""
        Dim dt As DataTable
        Try
            pFileName = EscapeSqlText(pFileName)
            If DBType = DataBaseTypeEnum.SqlServer Then
                tmpTableName = "#salary"
            Else
                Randomize()
                tmpTableName = "tmpSalary_" & CType(Rnd() * 10000000, Integer).ToString
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "Create Table " & tmpTableName & " AS Select cast(' ' as varchar2(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                " from StaffSalary where nvl(Authorised,0) = 0 And " & _
                "nvl(Status,0) < 8 And FileType = " & pFileType & " And " & _
                "nvl(Operator,0) <> " & pSpr & " "
                If pFileName <> "" Then
                    strSQL &= " And UPPER(FileName) = N'" & pFileName.ToUpper & "' "
                End If
                If pBranchCode <> 0 Then
                    strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
                End If
            Else
                strSQL = "Select cast(' ' as varchar(100)) as status1,trndate,accountno,name,salary,debitacno,auto" & _
                " into #salary from StaffSalary where IsNull(Authorised,0) = 0 And " & _
                "IsNull(Status,0) < 8 And FileType = " & pFileType & " And " & _
                "IsNull(Operator,0) <> " & pSpr & " "
                If pFileName <> "" Then
                    strSQL &= " And FileName = N'" & pFileName & "' "
                End If
                If pBranchCode <> 0 Then
                    strSQL = strSQL & " And BranchCode = '" & pBranchCode & "' "
                End If
            End If
            ExecuteQuery(strSQL, False, 180)

            strSQL = "Update " & tmpTableName & " Set Status1='Account Not Found' where accountno not in " & _
            "(select acno from accounts where authorised=0 and " & GetIsNullForSQL() & "(status,0)<>9)"

            ExecuteQuery(strSQL, False, 180)

            strSQL = "Select a.status1 as status,a.trndate,a.accountno,a.name,a.salary,a.debitacno,a.auto,b.chequenumber,b.chequedate From " & tmpTableName & " a, StaffSalary b where a.auto=b.auto and a.salary < 0 "
            strSQL &= " Order by a.salary"

            dt = OpenDataTable(strSQL, "", True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidAccountsForAuthoNew", gModuleName, True)
        Finally
            If DBType = DataBaseTypeEnum.Oracle Then DropTableExist(tmpTableName, True)
        End Try
    End Function

    ''' <summary>
    ''' Offsets a file's net imbalance against one line so the non-rejected lines sum to zero. For
    ''' example, lines +1000 and -950 net 50; the first row with salary above 50 is the +1000 line,
    ''' which becomes 950. For a net of -50, a line below -50, such as -1000, becomes -950. It
    ''' returns False when the net is already zero or when no single line exceeds it.
    ''' </summary>
    Public Function UpdateReturnAmount(ByVal sFileName As String) As Boolean
        Try
            Dim oReturnedAmount As Decimal
            Dim strSQL As String
            Dim dt As DataTable
            Dim oTempStaffAuto As Object
            sFileName = EscapeSqlText(sFileName)
            strSQL = "select sum(salary) as Salary from staffsalary where " & GetIsNullForSQL() & "(status,0) <> 9 and filename = '" & sFileName & "'"
            oTempStaffAuto = ExecuteScalar(strSQL, True)
            ' A file with no rows gives a null SUM, which is treated as 0 and so returns False
            ' below.
            If IsNothing(oTempStaffAuto) OrElse IsDBNull(oTempStaffAuto) Then
                oTempStaffAuto = 0
            End If
            oReturnedAmount = CType(oTempStaffAuto, Decimal)
            If oReturnedAmount > 0 Then
                strSQL = "select * from staffsalary where " & GetIsNullForSQL() & "(status,0) <> 9 and salary > " & oReturnedAmount & " and filename = '" & sFileName & "'"
            ElseIf oReturnedAmount < 0 Then
                strSQL = "select * from staffsalary where " & GetIsNullForSQL() & "(status,0) <> 9 and salary < " & oReturnedAmount & " and filename = '" & sFileName & "'"
            Else
                Return False
            End If
            dt = OpenDataTable(strSQL, "", True)
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    ' Only the first matching row is adjusted, selected by both its auto and
                    ' account number.
                    strSQL = "update staffsalary set salary = salary - " & oReturnedAmount & " where filename = '" & sFileName & "' and auto = " & dt.Rows(0).Item("Auto") & " and accountno =" & dt.Rows(0).Item("AccountNo")
                    ExecuteQuery(strSQL, True, 180)
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReturnAmount", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists returned salary lines for a memo: rows with Status 9 and a non-zero returnreason.
    ''' Account number, transaction date and branch are each bounded inclusively, and the branch
    ''' range applies to both the account's branch and the salary row's branch. Output is ordered by
    ''' account number.
    ''' </summary>
    Public Function GetTrfReturnMemo(ByVal Sbrcode As Integer, ByVal eBrcode As Integer, ByVal StDate As Date, _
                                     ByVal Endate As Date, ByVal StAcno As Double, ByVal EndAcno As Double, _
                                     ByVal RePrint As Boolean, ByVal WorkingDate As Date) As DataTable
        Dim strGetNPAStatus As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim dtGetTrfReturnMemo As DataTable
        Try
            ' The reason text comes from a correlated subquery restricted to the EN-US language
            ' id, and the amount shown is the absolute salary. The join condition on currency is
            ' case-insensitive.
            strGetNPAStatus.Append("select i.Accountno as AcNo,i.Auto,i.Salary," & _
                                "i.trndate ,i.ChequeNumber as ChequeNo,abs(i.Salary) as Amount,i.RecurnCharges as ReturnCharges," & _
                                "i.returnreason,(select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.ReturnReason) ReaDesc1, a.name ,a.actype,t.accountname,t.alphacode, a.CurrencyCode,b.citycode " & _
                                " from staffsalary i,branchmaster b,accounts a ,accounttype t Where i.Accountno = a.Acno And i.branchcode = b.Code and a.actype = t.code  and UPPER(a.currencycode) = UPPER(t.currencycode) and " & GetIsNullForSQL() & "(i.status,0) = 9 and returnreason <> 0")

            strGetNPAStatus.Append(" and a.acno between " & StAcno & " and " & EndAcno & " and i.trndate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "'")
            strGetNPAStatus.Append(" and a.branchcode  between " & Sbrcode & " and " & eBrcode & " and i.BranchCode between " & Sbrcode & " and " & eBrcode)
            strGetNPAStatus.Append(" order by a.acno")

            dtGetTrfReturnMemo = OpenDataTable(strGetNPAStatus.ToString, "", True)
            Return dtGetTrfReturnMemo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrfReturnMemo", gModuleName, True)
        Finally
            strGetNPAStatus = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns, for each pending row of a file, the absolute amount compared with two limits. The
    ''' first is the branch transfer limit: CreditTransfer or DebitTransfer when the salary branch
    ''' equals the account's branch, otherwise the ib variants, chosen by whether the salary is
    ''' positive. The second is the supervisor's passing-level ApprovalLimit for that branch grade
    ''' and currency. Any StaffsalaryApproval status and approver are included, read as 0 when no
    ''' approval row matches the file name.
    ''' </summary>
    Public Function IsStaffsalaryApproved(pFileName As String, intSprId As Integer) As DataTable
        Dim strSQL As String
        Try
            pFileName = EscapeSqlText(pFileName)
            strSQL = " select abs(s.Salary) as Amount, " & _
                    " case when s.branchcode=a.branchcode then case when S.Salary > 0 then t.CreditTransfer else t.DebitTransfer end else case when s.Salary > 0 " & _
                    " then t.ibCreditTransfer else t.ibDebitTransfer end end as compareamount,t2.ApprovalLimit as compareamount2," & GetIsNullForSQL() & "(ap.status,0) as ApprovedStatus," & GetIsNullForSQL() & "(ap.approvedopr,0) approvedopr from Staffsalary s" & _
                    " left outer join StaffsalaryApproval ap on UPPER(s.FileName)=UPPER(ap.SalaryFileName) , accounts a, branchtrnlimit t,  " & _
                    " PassingLevel_Net t2,Users u,BranchMaster b   where s.AccountNo=a.acno and a.CurrencyCode = t.currencycode and s.BranchCode=t.branchcode  and a.CurrencyCode = t2.currencycode " & _
                    "and t2.code = u.passinglevel and s.BranchCode=b.Code   and  " & GetIsNullForSQL() & "(s.Status,0) = 0 and  " & GetIsNullForSQL() & "(s.Authorised,0) = 0 and UPPER(s.FileName) = N'" & pFileName.ToUpper & "' " & _
                    "and b.branchGrade=t2.BranchGrade and u.Code=" & intSprId
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStaffsalaryApproved", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal; for example ab'c
    ''' becomes ab''c. Null and empty input is returned as is.
    ''' </summary>
    Private Function EscapeSqlText(ByVal pValue As String) As String
        If String.IsNullOrEmpty(pValue) Then Return pValue
        Return pValue.Replace("'", "''")
    End Function

#End Region

End Class
