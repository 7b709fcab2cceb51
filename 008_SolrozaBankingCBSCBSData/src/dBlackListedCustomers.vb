' Stores and searches records in the BlackListedCustomers table, and loads an imported blacklist
' DataSet into BLC_ staging tables and blacklist rows. Every method builds a SQL string and passes
' it to the inherited OpenDataTable, ExecuteScalar, ExecuteQuery or UpdateDataTable helpers, and
' rethrows any failure through LANVOVEXError with its own name and gModuleName.
' SaveBlackListedXMLFile does three things for each DataTable: it fills a BLC_ staging table,
' builds new rows from GetRecord(-1), and saves them through InsertUpdateRecord.
' InsertUpdateRecord gets its starting AutoId from GetNextCode. The search methods (GetRecord,
' GetRecordBusiness, GetRecForName) join the BLC_ staging tables through XMLDataId, so they depend
' on data left by an earlier import.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Globalization
Imports System.Text

Public Class dBlackListedCustomers
    Inherits DataCommon
    ''' <summary>
    ''' Used as the table name for dbHelper's select and field-list builders, and as the name of the
    ''' DataTable that OpenDataTable returns.
    ''' </summary>
    Private Const TableName As String = "BlackListedCustomers"
    ''' <summary>
    ''' Passed with each method's name to LANVOVEXError, so a rethrown error names both the method
    ''' and this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBlackListedCustomers"
    ''' <summary>
    ''' If sQuery is empty or only whitespace, builds the default select filtered by AutoId.
    ''' Otherwise sQuery runs as given and pAuto is ignored. SaveBlackListedXMLFile calls this with
    ''' -1 to get a table with the BlackListedCustomers columns, which it then fills with new rows.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Dim sSql As String
        Try
            If sQuery.Trim() = "" Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where AutoId = " & pAuto
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns every row for the customer whose status is not 9, whether or not it is authorised.
    ''' CheckBlackListed, by contrast, counts only authorised rows.
    ''' </summary>
    Public Function GetRecordByCustNo(ByRef pCustNo As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery(TableName) & " where CustomerNumber = " & pCustNo & " and status <>9 "
            Return OpenDataTable(strSQL, TableName)
        Catch e As Exception
            Throw LANVOVEXError(e, "GetRecordByCustNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only if at least one row for this customer has Authorised=1 and a status other
    ''' than 9. For example, a count of 2 gives True and a count of 0 gives False. In SQL, a row
    ''' with a null status fails "status &lt;&gt;9", so it is not counted.
    ''' </summary>
    Public Function CheckBlackListed(pCustNo As Integer) As Boolean
        Dim strSql As String
        Dim sdrTemp As New DataTable
        Dim lModes As Short
        Try
            strSql = "Select count(*) from BlackListedCustomers where CustomerNumber = " & pCustNo & " and Authorised=1 and status <>9 "
            ' The scalar count is converted to Short before it is compared with zero.
            lModes = ExecuteScalar(strSql)
            If lModes > 0 Then
                Return True
            Else
                Return False

            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckBlackListed", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Gives each row in the Added state a new AutoId, numbered upward from GetNextCode, then
    ''' returns UpdateDataTable's result for the whole table. Modified and deleted rows keep their
    ''' AutoId. For example, if the highest stored AutoId is 41 and there are three new rows, they
    ''' get 42, 43 and 44.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim icode As Long
        Try
            Try
                ' GetNextCode is read once before the loop, even when the table has no added rows,
                ' so numbers within one call run on without gaps.
                icode = GetNextCode()
                Dim drRow As DataRow
                For Each drRow In dt.Rows
                    If drRow.RowState = DataRowState.Added Then
                        drRow.Item("AutoId") = icode
                        icode = icode + 1
                    End If
                Next
                Return UpdateDataTable(dt)

            Catch exp As Exception
                Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
            End Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Searches for individuals. The name group is ORed with exact, case-insensitive matches on
    ''' licence, passport, PAN, tazkira number and the phone numbers. A row matches if any one
    ''' supplied identifier matches it.
    ''' </summary>
    Public Function GetRecord(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal LicenceNo As String, ByVal PassportNumber As String, ByVal PAN As String, Optional tazkiraNo As String = "", Optional ByVal strPhone As String = "", Optional ByVal strCellPhone As String = "", Optional ByVal strOffPhone As String = "") As DataTable
        Dim strSQL As String = String.Empty
        ' String.Concat with "" turns a Nothing argument into an empty string, so Trim and Length
        ' work on null name and ID arguments.
        Dim LinkName As String = String.Concat(FirstName, "").Trim
        Dim LinkMName As String = String.Concat(MiddleName, "").Trim
        Dim LinkLName As String = String.Concat(LastName, "").Trim
        Dim LinkLicense As String = String.Concat(LicenceNo, "").Trim
        Dim LinkPassport As String = String.Concat(PassportNumber, "").Trim
        Dim LinkPAN As String = String.Concat(PAN, "").Trim
        Dim LinkTazkiraNo As String = String.Concat(tazkiraNo, "").Trim
        Try
            ' If no criterion is given, returns Nothing rather than an empty table, so callers
            ' must check for Nothing.
            If LinkName.Length = 0 AndAlso LinkMName.Length = 0 AndAlso LinkLName.Length = 0 AndAlso LinkLicense.Length = 0 AndAlso LinkPassport.Length = 0 AndAlso LinkPAN.Length = 0 AndAlso LinkTazkiraNo.Length = 0 _
            AndAlso strPhone.Length = 0 AndAlso strCellPhone.Length = 0 AndAlso strOffPhone.Length = 0 Then Return Nothing
            ' The left join keeps blacklist rows that have no InstructingAuthority match; for
            ' those rows InstructingAuthorityDesc comes back null.
            strSQL = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.Descr as InstructingAuthorityDesc FROM BlackListedCustomers a " _
                   & "LEFT OUTER JOIN InstructingAuthority b ON a.InstructingAuthority=b.Code "

            ' Links imported rows to the BLC_INDIVIDUAL staging data through XMLDataId. Because
            ' the alias join returns one row per alias, the same blacklist row can appear more
            ' than once in the result.
            strSQL = strSQL & " Left Outer Join BLC_INDIVIDUAL I on a.XMLDataId=I.individual_id Left Outer Join BLC_INDIVIDUAL_ALIAS IA on I.individual_id=IA.individual_id "
            ' A null status counts as active here. GetRecordByCustNo and CheckBlackListed use only
            ' "status <>9", which leaves out rows with a null status.
            strSQL = strSQL & " WHERE (a.status <> 9 or a.status is null) and ( "
            ' When getBankNature returns 19, the name group becomes 1=2, so only the identity and
            ' phone OR clauses can match.
            If getBankNature() <> 19 Then
                If LinkName.Length > 0 Then
                    strSQL = strSQL & " ( "
                    ' The first name matches as a substring, ignoring case. Single quotes are
                    ' doubled so the value stays inside its SQL literal.
                    strSQL = strSQL & String.Format(" UPPER(a.FirstName) LIKE UPPER('%{0}%') ", LinkName.Replace("'", "''"))
                    If LinkMName.Length > 0 Then
                        ' Only the first character of the middle name is compared, and a null
                        ' MiddleName becomes ''. So a given initial never matches a record with no
                        ' middle name. For example, "Xavier" becomes the test = 'X'.
                        strSQL = strSQL & String.Format(" AND UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' ", LinkMName.Replace("'", "''").Substring(0, 1))
                    End If
                    ' The last name is ANDed into the same group as the first name, so both must
                    ' match as substrings.
                    If LinkLName.Length > 0 Then
                        strSQL = strSQL & String.Format(" AND UPPER(a.LastName) LIKE UPPER('%{0}%') ", LinkLName.Replace("'", "''"))
                    End If
                    strSQL = strSQL & " ) "
                Else
                    ' When no first name is given, 1=2 keeps the "( ... OR ..." clause valid. The
                    ' middle and last names are then ignored.
                    strSQL = strSQL & " 1=2 "
                End If
            Else
                strSQL = strSQL & " 1=2 "
            End If

            If LinkLicense.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.LicenceNo)=UPPER('{0}')", LinkLicense.Replace("'", "''"))
            If LinkPassport.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.PassportNumber)=UPPER('{0}')", LinkPassport.Replace("'", "''"))
            ' A PAN of FORM60 or FORM61, in any case and after trimming, adds no clause.
            If LinkPAN.Length > 0 AndAlso LinkPAN.Trim.ToUpper <> "FORM60" AndAlso LinkPAN.Trim.ToUpper <> "FORM61" Then strSQL = strSQL & String.Format(" OR UPPER(a.PAN)=UPPER('{0}')", LinkPAN.Replace("'", "''"))
            If LinkTazkiraNo.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.TazkiraNo)=UPPER('{0}')", LinkTazkiraNo.Replace("'", "''"))
            ' Each phone argument is compared with both Phone1 and Phone2, so a number is found
            ' whichever slot holds it.
            If strPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strPhone.Replace("'", "''"))
            If strPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strPhone.Replace("'", "''"))
            If strCellPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strCellPhone.Replace("'", "''"))
            If strCellPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strCellPhone.Replace("'", "''"))
            If strOffPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strOffPhone.Replace("'", "''"))
            If strOffPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strOffPhone.Replace("'", "''"))
            ' Closes the parenthesis opened after "and (" in the WHERE clause.
            strSQL = strSQL & ")"
            Return OpenDataTable(strSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The business version of the search. It matches on name (including entity aliases),
    ''' registration number, PAN and phones, and joins the BLC_ENTITY staging tables instead of the
    ''' individual ones.
    ''' </summary>
    Public Function GetRecordBusiness(ByVal Name As String, ByVal RegistrationNo As String, ByVal PAN As String, Optional ByVal strPhone As String = "", Optional ByVal strCellPhone As String = "", Optional ByVal strOffPhone As String = "") As DataTable
        Dim strSQL As String = String.Empty
        ' Name, registration number and PAN are trimmed, uppercased and quote-escaped once, at the
        ' start.
        Dim LinkName As String = String.Concat(Name, "").Trim.ToUpper().Replace("'", "''")
        Dim LinkRegistrationNo As String = String.Concat(RegistrationNo, "").Trim.ToUpper().Replace("'", "''")
        Dim LinkPAN As String = String.Concat(PAN, "").Trim.ToUpper().Replace("'", "''")
        strPhone = String.Concat(strPhone, "").Trim.ToUpper().Replace("'", "''")
        Try
            ' Only name, registration number, PAN and strPhone count toward the empty check. A
            ' search with only a cell or office phone returns Nothing.
            If LinkName.Length = 0 AndAlso LinkRegistrationNo.Length = 0 AndAlso LinkPAN.Length = 0 AndAlso strPhone.Length = 0 Then Return Nothing
            ' Because the query selects a.* together with EA.ALIAS_NAME, an entity with several
            ' aliases produces one row for each alias.
            strSQL = "SELECT a.*,b.Descr as InstructingAuthorityDesc,EA.ALIAS_NAME FROM BlackListedCustomers a LEFT OUTER JOIN InstructingAuthority b ON a.InstructingAuthority=b.Code "
            strSQL = strSQL & " Left Outer Join BLC_ENTITY E on a.XMLDataId=E.entity_id Left Outer Join BLC_ENTITY_ALIAS EA on E.entity_id=EA.entity_id "
            strSQL = strSQL & " WHERE (a.status <> 9 or a.status is null) and ( "
            If LinkName.Length > 0 Then
                ' A name matches either the stored name or any alias, as an uppercase substring.
                strSQL = strSQL & " UPPER(a.Name) LIKE '%" & LinkName & "%' "
                strSQL = strSQL & " OR UPPER(EA.ALIAS_NAME) LIKE '%" & LinkName & "%' "
            Else
                strSQL = strSQL & " 1=2 "
            End If
            If LinkRegistrationNo.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.RegistrationNo)=UPPER('{0}')", LinkRegistrationNo.Replace("'", "''"))
            If LinkPAN.Length > 0 AndAlso LinkPAN.Trim.ToUpper <> "FORM60" AndAlso LinkPAN.Trim.ToUpper <> "FORM61" Then strSQL = strSQL & String.Format(" OR UPPER(a.PAN)=UPPER('{0}')", LinkPAN.Replace("'", "''"))
            If strPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strPhone.Replace("'", "''"))
            If strPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strPhone.Replace("'", "''"))
            If strCellPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strCellPhone.Replace("'", "''"))
            If strCellPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strCellPhone.Replace("'", "''"))
            If strOffPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone1)=UPPER('{0}')", strOffPhone.Replace("'", "''"))
            If strOffPhone.Length > 0 Then strSQL = strSQL & String.Format(" OR UPPER(a.Phone2)=UPPER('{0}')", strOffPhone.Replace("'", "''"))
            strSQL = strSQL & ")"
            Return OpenDataTable(strSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBusiness", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists blacklist rows with their authority description. It can filter by authority code (0
    ''' means all) and leaves out status 9 unless incDeleted is True. strCon is added word for word
    ''' just before ORDER BY, so it must begin with its own SQL connective.
    ''' </summary>
    Public Function GetList(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "") As DataTable
        Try

            Dim strSQL As String = ("select B.*, I.Descr as Authority" _
                                   & " from BlacklistedCustomers B" _
                                        & " Left Outer Join InstructingAuthority I on B.InstructingAuthority = I.Code")


            If InstrId <> 0 Then
                strSQL = strSQL & " and B.InstructingAuthority=" & InstrId
            End If

            If incDeleted = False Then
                strSQL = strSQL & "  where  B.status <> 9 "
            End If
            strSQL = strSQL & strCon
            ' Results are grouped by authority and then ordered by first name.
            strSQL = strSQL & " Order by B.InstructingAuthority, B.FirstName"
            Return OpenDataTable(strSQL, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists rows not yet authorised (Authorised &lt;&gt; 1). If mIsForDirect is True, all such
    ''' rows are included. Otherwise the query keeps only rows whose CustomerNumber is greater than
    ''' 0 and matches a customer.Code. Rows imported by SaveBlackListedXMLFile have CustomerNumber
    ''' 0, so they appear only in direct mode.
    ''' </summary>
    Public Function GetListAuthorisation(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "", Optional ByVal mIsForDirect As Boolean = False) As DataTable
        Dim strSql As String
        Try
            If mIsForDirect = True Then
                strSql = "select B.*, I.Descr as Authority" _
                        & " from " _
                             & " BlacklistedCustomers B" _
                             & "  left outer join InstructingAuthority I on B.InstructingAuthority = I.Code  where B.Authorised <> 1 "

                If InstrId <> 0 Then
                    strSql = strSql & " and B.InstructingAuthority=" & InstrId
                End If

                If incDeleted = False Then
                    strSql = strSql & " and B.status <> 9 and B.Authorised <> 1 "
                End If
                strSql = strSql & strCon
                strSql = strSql & " Order by B.InstructingAuthority, B.FirstName"
            Else
                ' The customer table is comma-joined, with the match given in the WHERE clause,
                ' while InstructingAuthority is left-joined so rows with no authority are kept.
                strSql = "select B.*, I.Descr as Authority" _
                          & " from customer cu," _
                               & " BlacklistedCustomers B " _
                               & " left outer join InstructingAuthority I on B.InstructingAuthority = I.Code " _
                               & " where B.CustomerNumber=Cu.Code and B.CustomerNumber > 0 "

                If InstrId <> 0 Then
                    strSql = strSql & " and B.InstructingAuthority=" & InstrId
                End If

                If incDeleted = False Then
                    strSql = strSql & " and B.status <> 9 and B.Authorised <> 1 "
                End If
                strSql = strSql & strCon
                strSql = strSql & " Order by B.InstructingAuthority, B.FirstName"
            End If
            Return OpenDataTable(strSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListAuthorisation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows that have an unmark date but an unmarkspr of null or 0, along with the
    ''' Alphacode of the operator who unmarked them. The inner join on users drops rows whose
    ''' unmarkopr matches no user.
    ''' </summary>
    Public Function GetListUnMarkAuthorisation(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "", Optional ByVal mIsForDirect As Boolean = False) As DataTable
        Dim strSql As String
        Try
            strSql = "select B.*, S.Alphacode" _
                     & " from" _
                          & " BlacklistedCustomers B " _
                          & " inner join users S on B.unmarkopr = s.Code " _
                          & " and " & GetIsNullForSQL() & "(b.unmarkspr,0)=0 and b.unmarkdate is not null "
            Return OpenDataTable(strSql, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListUnMarkAuthorisation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest AutoId plus one. If the table is empty, MAX is null, so the result is 1.
    ''' For example, a highest AutoId of 41 returns 42.
    ''' </summary>
    Private Function GetNextCode() As Integer
        Dim dt As DataTable
        Try
            dt = OpenDataTable("select max(AutoId)+ 1 as NewValue from BlackListedCustomers", TableName)
            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                Return IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0))
            Else
                Return 1
            End If
        Catch exp As Exception
            GetNextCode = 0
            Throw LANVOVEXError(exp, "GetNextCode", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Imports a blacklist DataSet. If ds is Nothing, it returns without doing anything. For each
    ''' table it creates or empties a matching BLC_ staging table and copies the rows into it. For
    ''' the INDIVIDUAL and ENTITY tables it also replaces the BlackListedCustomers rows that have
    ''' the same XMLDataId. pOpr and pWorkingDate are stamped on each new row.
    ''' </summary>
    Public Sub SaveBlackListedXMLFile(ByRef ds As DataSet, pOpr As Integer, pNode As Integer, pWorkingDate As Date)
        Try
            If ds Is Nothing Then
                Exit Sub
            End If
            Dim sBuilder As StringBuilder = New StringBuilder
            Dim useCol As Boolean
            Dim col As DataColumn
            Dim drTemp As DataRow
            Dim foundDataRows() As DataRow
            Dim drN As DataRow


            For Each dt As DataTable In ds.Tables
                ' For example, a DataSet table named INDIVIDUAL goes into BLC_INDIVIDUAL, which
                ' the search methods join on individual_id.
                Dim sTableName As String = "BLC_" + dt.TableName

                sBuilder.Length = 0
                Dim bTableExists As Boolean = CheckTableExists(sTableName)
                ' Values are cut to 500 characters only when the staging table is being created.
                ' An existing table is just truncated, and its values are left as they are.
                If bTableExists = False Then
                    sBuilder.Append("create table " & sTableName & "  ( ")
                    Dim i As Integer
                    For i = 0 To dt.Columns.Count - 1
                        col = dt.Columns(i)
                        For Each dRow As DataRow In dt.Rows
                            If Not dRow.IsNull(col.ColumnName) Then
                                ' Replaces each non-null value in this column with the first 500
                                ' characters of its string form. Because this runs inside the
                                ' column loop, each row is visited once per column.
                                dRow(col.ColumnName) = Left(dRow(col.ColumnName).ToString(), 500)
                            End If
                        Next
                        ' Every column except the last is followed by a comma, so the column list
                        ' closes cleanly at the ")".
                        If i < dt.Columns.Count - 1 Then
                            Select Case col.ColumnName.ToUpper
                                ' DATE and NUMBER are reserved words in Oracle, so on Oracle these
                                ' columns get a "1" suffix (NUMBER becomes NUMBER1). Other
                                ' databases keep the name as it is.
                                Case "DATE", "NUMBER"
                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        sBuilder.Append(col.ColumnName + "1" + " nvarchar2(1000),")
                                    Else
                                        sBuilder.Append(col.ColumnName + " nvarchar(1000),")
                                    End If
                                Case Else
                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        sBuilder.Append(col.ColumnName + " nvarchar2(1000),")
                                    Else
                                        sBuilder.Append(col.ColumnName + " nvarchar(1000),")
                                    End If
                            End Select
                        Else
                            If DBType = DataBaseTypeEnum.Oracle Then
                                sBuilder.Append(col.ColumnName + " nvarchar2(1000)")
                            Else
                                sBuilder.Append(col.ColumnName + " nvarchar(1000)")
                            End If
                        End If
                    Next i
                    sBuilder.Append(")")

                    ExecuteQuery(sBuilder.ToString, True)
                Else
                    ' Truncating first means the staging table holds only the rows from this
                    ' import.
                    ExecuteQuery("Truncate table " & sTableName, True)
                End If
                sBuilder.Length = 0
                Dim ix As Integer = 1
                ' New blacklist rows for this DataTable are added to this table and saved together
                ' by InsertUpdateRecord at the end of the loop.
                Dim dtBlk As DataTable = GetRecord(-1)

                For Each dRow As DataRow In dt.Rows
                    ' Only rows that have a DataId column and whose staging name is BLC_ENTITY or
                    ' BLC_INDIVIDUAL become blacklist rows. Other tables are only copied to
                    ' staging.
                    If dt.Columns.Contains("DataId") AndAlso (sTableName.ToUpper.Trim = "BLC_ENTITY" Or sTableName.ToUpper.Trim = "BLC_INDIVIDUAL") Then
                        ' Deletes earlier rows with the same XMLDataId at once, so a re-import
                        ' replaces a listing instead of adding a second one. The new row is only
                        ' written later, when InsertUpdateRecord runs.
                        ExecuteQuery("Delete From blacklistedcustomers where XMLDataId='" & dRow("DataId").ToString().Replace("'", "''") & "'", True)
                        drN = dtBlk.NewRow
                        drN.Item("InstructingAuthority") = 0
                        drN.Item("FirstName") = dRow("FIRST_NAME")
                        ' The comment text is trimmed and cut to 2000 characters before it is
                        ' stored as Remarks.
                        drN.Item("Remarks") = Left(dRow("Comments1").ToString().Trim, 2000)
                        If sTableName.ToUpper.Trim = "BLC_INDIVIDUAL" Then
                            drN.Item("CustomerType") = 1
                            drN.Item("MiddleName") = dRow("SECOND_NAME")
                            drN.Item("LastName") = dRow("THIRD_NAME")
                            drN.Item("Name4") = dRow("FOURTH_NAME")
                            'INDIVIDUAL_ADDRESS/INDIVIDUAL_ID
                            If ds.Tables.Contains("INDIVIDUAL_ADDRESS") Then
                                ' Related rows are found with DataTable.Select on individual_id.
                                ' When several rows match, the values come from the last one.
                                foundDataRows = ds.Tables("INDIVIDUAL_ADDRESS").Select("individual_id='" & dRow("individual_id") & "' ")
                                If foundDataRows.Length > 0 Then
                                    drN.Item("ResAddress1") = foundDataRows(foundDataRows.Length - 1)("Note")
                                    drN.Item("ResAddress2") = foundDataRows(foundDataRows.Length - 1)("STREET")
                                    drN.Item("ResAddress3") = foundDataRows(foundDataRows.Length - 1)("STATE_PROVINCE")
                                    drN.Item("ResCity") = foundDataRows(foundDataRows.Length - 1)("CITY")
                                    drN.Item("Nationality") = foundDataRows(foundDataRows.Length - 1)("COUNTRY")
                                End If

                            End If

                            If ds.Tables.Contains("INDIVIDUAL_DOCUMENT") Then
                                foundDataRows = ds.Tables("INDIVIDUAL_DOCUMENT").Select("individual_id='" & dRow("individual_id") & "' and Type_Of_Document='PASSPORT'")
                                If foundDataRows.Length > 0 Then
                                    drN.Item("PassportNumber") = foundDataRows(foundDataRows.Length - 1)("Number")
                                    drN.Item("PassportIssuePlace") = foundDataRows(foundDataRows.Length - 1)("ISSUING_COUNTRY")
                                    Dim dt1 As Date = Nothing
                                    ' The first 10 characters are parsed as yyyy-MM-dd in en-US.
                                    ' If parsing fails, dt1 keeps Date's default value, and the
                                    ' date is stored only when IsDateNull does not flag it.
                                    Date.TryParseExact(Left(foundDataRows(foundDataRows.Length - 1)("DATE_OF_ISSUE").ToString().Trim, 10), "yyyy-MM-dd", New System.Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, dt1)
                                    If Not IsDateNull(dt1) Then
                                        drN.Item("PassportIssueDate") = dt1
                                    End If
                                End If
                                ' A document of type 'National Identification Number' is stored as
                                ' TazkiraNo.
                                foundDataRows = ds.Tables("INDIVIDUAL_DOCUMENT").Select("individual_id='" & dRow("individual_id") & "' and Type_Of_Document='National Identification Number'")
                                If foundDataRows.Length > 0 Then
                                    drN.Item("TazkiraNo") = foundDataRows(foundDataRows.Length - 1)("Number")
                                End If
                            End If
                            If ds.Tables.Contains("INDIVIDUAL_DATE_OF_BIRTH") Then
                                foundDataRows = ds.Tables("INDIVIDUAL_DATE_OF_BIRTH").Select("individual_id='" & dRow("individual_id") & "' ")
                                If foundDataRows.Length > 0 Then
                                    Dim dt1 As Date = Nothing
                                    Date.TryParseExact(Left(foundDataRows(foundDataRows.Length - 1)("Date").ToString().Trim, 10), "yyyy-MM-dd", New System.Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, dt1)
                                    If Not IsDateNull(dt1) Then
                                        drN.Item("BirthDate") = dt1
                                    End If
                                End If
                            End If
                            If ds.Tables.Contains("INDIVIDUAL_PLACE_OF_BIRTH") Then
                                foundDataRows = ds.Tables("INDIVIDUAL_PLACE_OF_BIRTH").Select("individual_id='" & dRow("individual_id") & "' ")
                                If foundDataRows.Length > 0 Then
                                    Dim reaCode As String = ""
                                    ' Each non-null field overwrites the one before, in the order
                                    ' NOTE, COUNTRY, STATE_PROVINCE, CITY, so the last one present
                                    ' wins. For example, if both COUNTRY and CITY are set,
                                    ' BirthPlace is the CITY.
                                    If Not IsDBNull(foundDataRows(foundDataRows.Length - 1)("NOTE")) Then reaCode = foundDataRows(foundDataRows.Length - 1)("NOTE")
                                    If Not IsDBNull(foundDataRows(foundDataRows.Length - 1)("COUNTRY")) Then reaCode = foundDataRows(foundDataRows.Length - 1)("COUNTRY")
                                    If Not IsDBNull(foundDataRows(foundDataRows.Length - 1)("STATE_PROVINCE")) Then reaCode = foundDataRows(foundDataRows.Length - 1)("STATE_PROVINCE")
                                    If Not IsDBNull(foundDataRows(foundDataRows.Length - 1)("CITY")) Then reaCode = foundDataRows(foundDataRows.Length - 1)("CITY")
                                    drN.Item("BirthPlace") = reaCode
                                End If
                            End If

                        ElseIf sTableName.ToUpper.Trim = "BLC_ENTITY" Then
                            ' Entities get CustomerType 3 and individuals get 1. For entities,
                            ' FIRST_NAME goes into Name instead of FirstName.
                            drN.Item("CustomerType") = 3
                            drN.Item("Name") = dRow("FIRST_NAME")
                            If ds.Tables.Contains("ENTITY_ADDRESS") Then
                                foundDataRows = ds.Tables("ENTITY_ADDRESS").Select("entity_id='" & dRow("entity_id") & "' ")
                                If foundDataRows.Length > 0 Then
                                    ' Each ENTITY_ADDRESS column is checked before it is read, so
                                    ' a missing column just leaves that field unset.
                                    If ds.Tables("ENTITY_ADDRESS").Columns.Contains("Note") Then drN.Item("ResAddress1") = foundDataRows(foundDataRows.Length - 1)("Note")
                                    If ds.Tables("ENTITY_ADDRESS").Columns.Contains("STREET") Then drN.Item("ResAddress2") = foundDataRows(foundDataRows.Length - 1)("STREET")
                                    If ds.Tables("ENTITY_ADDRESS").Columns.Contains("STATE_PROVINCE") Then drN.Item("ResAddress3") = foundDataRows(foundDataRows.Length - 1)("STATE_PROVINCE")
                                    If ds.Tables("ENTITY_ADDRESS").Columns.Contains("CITY") Then drN.Item("ResCity") = foundDataRows(foundDataRows.Length - 1)("CITY")
                                    If ds.Tables("ENTITY_ADDRESS").Columns.Contains("COUNTRY") Then drN.Item("Nationality") = foundDataRows(foundDataRows.Length - 1)("COUNTRY")
                                End If

                            End If
                        End If
                        ' Imported rows start unauthorised, with status 0, supervisor 0 and
                        ' customer number 0. That is why GetListAuthorisation shows them only in
                        ' direct mode, and why CheckBlackListed ignores them until they are
                        ' authorised.
                        drN.Item("Operator") = pOpr
                        drN.Item("Supervisor") = 0
                        drN.Item("Authorised") = 0
                        drN.Item("Status") = 0
                        drN.Item("EntryDate") = pWorkingDate
                        drN.Item("CustomerNumber") = 0
                        Dim dte As Date
                        ' If Listed_On does not parse, dte keeps Date's default value, and that
                        ' value is what goes to GetDateForDB.
                        Date.TryParseExact(Left(dRow("Listed_On").ToString().Trim, 10), "yyyy-MM-dd", New System.Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, dte)
                        drN.Item("BlackListedDate") = GetDateForDB(dte)
                        ' XMLDataId is the key the search methods use to join the blacklist row to
                        ' its BLC_ staging row, and the key the delete above uses to replace it.
                        drN.Item("XMLDataId") = dRow("DataId")
                        dtBlk.Rows.Add(drN)
                    End If

                Next
                sBuilder.Length = 0
                sBuilder.Append("Select ")

                ' Builds the select list that UpdateDataTable uses to map columns to the staging
                ' table. useCol records whether any Oracle column was renamed.
                For Each cl As DataColumn In dt.Columns
                    If DBType = DataBaseTypeEnum.Oracle And (cl.ColumnName.ToUpper = "DATE" Or cl.ColumnName.ToUpper = "NUMBER") Then
                        useCol = True
                        sBuilder.Append(cl.ColumnName + "1" + ",")
                    Else
                        sBuilder.Append(cl.ColumnName + ",")
                    End If
                Next
                ' When a column was renamed, the rows are copied by position into a table shaped
                ' like the staging table. This relies on the staging columns being in the same
                ' order as dt's, which holds when this method created the table.
                If useCol Then
                    useCol = False
                    Dim dtTemp As DataTable = OpenDataTable("select * from " & sTableName)
                    For Each dRow As DataRow In dt.Rows
                        drTemp = dtTemp.NewRow
                        For i As Integer = 0 To dtTemp.Columns.Count - 1
                            drTemp(i) = dRow(i)
                        Next
                        dtTemp.Rows.Add(drTemp)
                    Next
                    ' Trim(",") removes the trailing comma from the select list before " from " is
                    ' added.
                    UpdateDataTable(dtTemp, sBuilder.ToString.Trim(",") & " from " & sTableName, False)
                Else
                    UpdateDataTable(dt, sBuilder.ToString.Trim(",") & " from " & sTableName, False)
                End If
                ' Runs once per DataTable. It gives AutoIds to this table's new blacklist rows and
                ' saves them. For tables that are only copied to staging, dtBlk has no added rows.
                InsertUpdateRecord(dtBlk)
            Next

        Catch exp As Exception
            Throw LANVOVEXError(exp, "SaveBlackListedXMLFile", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Searches by name only. It returns Nothing if the first, middle and last names are all empty.
    ''' If there is no first name, the condition becomes 1=2, so no rows match. strFatherName alone
    ''' does not count as a criterion.
    ''' </summary>
    Public Function GetRecForName(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, Optional ByVal strFatherName As String = "") As DataTable
        Dim strSQL As String = String.Empty
        Dim LinkName As String = String.Concat(FirstName, "").Trim
        Dim LinkMName As String = String.Concat(MiddleName, "").Trim
        Dim LinkLName As String = String.Concat(LastName, "").Trim
        Try
            If LinkName.Length = 0 AndAlso LinkMName.Length = 0 AndAlso LinkLName.Length = 0 Then Return Nothing
            strSQL = "SELECT " & dbHelper.GetFieldNames(TableName, "a") & ",b.Descr as InstructingAuthorityDesc FROM BlackListedCustomers a " _
                   & "LEFT OUTER JOIN InstructingAuthority b ON a.InstructingAuthority=b.Code "
            strSQL = strSQL & " Left Outer Join BLC_INDIVIDUAL I on a.XMLDataId=I.individual_id Left Outer Join BLC_INDIVIDUAL_ALIAS IA on I.individual_id=IA.individual_id "
            strSQL = strSQL & " WHERE (a.status <> 9 or a.status is null) and ( "
            If LinkName.Length > 0 Then
                strSQL = strSQL & " ( "
                strSQL = strSQL & String.Format(" UPPER(a.FirstName) LIKE UPPER('%{0}%') ", LinkName.Replace("'", "''"))
                If LinkMName.Length > 0 Then
                    strSQL = strSQL & String.Format(" AND UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' ", LinkMName.Replace("'", "''").Substring(0, 1))
                End If
                ' When both a middle name and a father name are given, an extra group lets the
                ' stored middle initial match the first letter of either one.
                If LinkMName.Length > 0 AndAlso strFatherName.Length > 0 Then
                    strSQL = strSQL & String.Format(" AND  (UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' ", LinkMName.Replace("'", "''").Substring(0, 1))
                    strSQL = strSQL & String.Format(" or UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' )", strFatherName.Replace("'", "''").Substring(0, 1))
                End If
                If LinkMName.Length > 0 AndAlso strFatherName.Length = 0 Then
                    strSQL = strSQL & String.Format(" AND UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' ", LinkMName.Replace("'", "''").Substring(0, 1))
                End If
                ' When there is no middle name, the stored middle initial is compared with the
                ' first letter of the father name.
                If LinkMName.Length = 0 AndAlso strFatherName.Length > 0 Then
                    strSQL = strSQL & String.Format(" AND UPPER(" & GetSubStringForSQL() & "(" & GetIsNullForSQL() & "(a.MiddleName,''),1,1)) = '{0}' ", strFatherName.Replace("'", "''").Substring(0, 1))
                End If


                If LinkLName.Length > 0 Then
                    strSQL = strSQL & String.Format(" AND UPPER(a.LastName) LIKE UPPER('%{0}%') ", LinkLName.Replace("'", "''"))
                End If
                strSQL = strSQL & " ) "
            Else
                strSQL = strSQL & " 1=2 "
            End If
            strSQL = strSQL & ")"
            Return OpenDataTable(strSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForName", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes a name-based blacklist entry to BlackListByName, with the server time as EntryTime,
    ''' and returns ExecuteQuery's result. This happens only on SQL Server; on any other database
    ''' type nothing is written and the function returns 0, the default Integer value.
    ''' </summary>
    Public Function InsertDataForBlackListCustomer(CustNo As Integer, FirstName As String, MiddleName As String, LastName As String, TrnDate As Date, pBranchcode As Integer, pOpr As Integer, pTerminalid As Integer, Optional strBlackListedRemarks As String = "") As Integer
        Dim strSQL As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strSQL = "insert into BlackListByName (CustNo,FirstName,MiddleName,LastName,TrnDate,branchcode,opr,EntryNode,EntryTime,BlackListedRemarks) values(" & CustNo & ",'" & String.Concat(FirstName, "").Replace("'", "''") & "','" & String.Concat(MiddleName, "").Replace("'", "''") & "','" & String.Concat(LastName, "").Replace("'", "''") & "','" & GetDateStringForSQL(TrnDate) & "'," & CStr(pBranchcode) & "," & pOpr & "," & pTerminalid & ",getdate(),'" & strBlackListedRemarks.ToString.Trim.Replace("'", "''") & "')"
                Return ExecuteQuery(strSQL)
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertDataForBlackListCustomer", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the BlackListedRemarks for the customer. A null column is turned into '' in SQL, and
    ''' a missing row (Nothing) or DBNull also gives "".
    ''' </summary>
    Public Function GetBlackListedRemarks(lngCustno As Long) As String
        Dim valTemp As Object
        Try
            valTemp = ExecuteScalar("select " & GetIsNullForSQL() & "(BlackListedRemarks,'') from BlackListByName  where  custno =" & lngCustno)
            If IsNothing(valTemp) OrElse IsDBNull(valTemp) Then
                Return ""
            Else
                Return valTemp
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBlackListedRemarks", gModuleName)
        End Try
    End Function

End Class
