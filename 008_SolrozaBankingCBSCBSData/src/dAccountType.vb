' Reads and updates account type settings: the AccountType table, its constitution mappings, and
' the account, customer-type and alert-parameter tables tied to it. Most public methods build one
' SQL text from their arguments, run it through the inherited OpenDataTable, ExecuteScalar,
' ExecuteQuery or UpdateDataTable helpers, and return a DataTable, a scalar converted to the
' declared type, or a flag. The methods share no mutable state, only the two constants and the two
' shared helpers, so they can be called in any order. Where Oracle and other engines differ, the
' code branches on DBType for row limiting (RowNum or TOP) and string concatenation, and otherwise
' uses GetIsNullForSQL for the null-default function name. The two ApplytoAll methods are the only
' ones that open their own connection and run two statements in one transaction.
Option Strict Off

Imports System
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common

''' <summary>
''' Data access for AccountType and its constitution and alert tables. SQL is built as text: strings
''' go through EscapeSqlText inside quotes, comma lists go through ToNumberList, and other values
''' arrive as typed numbers or dates. Errors are wrapped by LANVOVEXError with the method name and
''' gModuleName and rethrown, except in the methods that return Nothing instead.
''' </summary>
Public Class dAccountType
    Inherits DataCommon

    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in each catch block, so a wrapped error
    ''' identifies this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountType"
    ''' <summary>
    ''' Used as the result DataTable name in most queries and as the table name given to
    ''' GetSelectQuery and GetNextCodeNo.
    ''' </summary>
    Private Const TableName As String = "AccountType"

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' SQL literal; for example
    ''' O'Neil becomes O''Neil. Nothing passes through unchanged. Most callers call ToUpper or Trim
    ''' on their argument first, so a Nothing argument fails there, before this helper runs.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return pValue
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of integers into canonical SQL text for IN (...) clauses; for
    ''' example " 2, 06,-1" becomes "2,6,-1". An empty part, as in "2,,3" or a trailing comma, fails
    ''' to parse, so it raises ArgumentException rather than reaching the SQL.
    ''' </summary>
    Private Shared Function ToNumberList(ByVal pValues As String) As String
        Dim parts() As String = pValues.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            Dim n As Long
            ' AllowLeadingSign alone permits no surrounding white space, decimals or group
            ' separators, so each part is trimmed first, and "1.5" or "1,000" inside a part is
            ' rejected. Values beyond the Long range also fail TryParse and throw.
            If Not Long.TryParse(parts(i).Trim, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, n) Then
                Throw New ArgumentException("Invalid numeric list.", "pValues")
            End If
            ' Each part is replaced by the parsed number written with the invariant culture, so
            ' the joined text holds nothing but optional minus signs, digits and commas.
            parts(i) = n.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Matches alpha codes case-insensitively by uppercasing both the column and the argument. No
    ''' currency filter is applied, so every AccountType row carrying that alpha code is returned.
    ''' </summary>
    Public Function GetRecordByAlphaCode(ByVal strAlphaCode As String) As DataTable
        Try
            Dim strQuery As String

            ' A Nothing strAlphaCode fails at ToUpper before the query runs, and the outer catch
            ' wraps that error like a database error.
            strQuery = dbHelper.GetSelectQuery("accounttype") & " where UPPER(alphacode)='" & EscapeSqlText(strAlphaCode.ToUpper) & "'"

            GetRecordByAlphaCode = Me.OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAlphaCode", gModuleName, True)
        End Try
    End Function
    'GETS A RECORD BY AccountTypeID
    Public Function GetRecord(ByVal AccountTypeID As Short, ByVal CurrencyCode As String) As DataTable
        Dim SQLString As String
        Try
            ' Code is compared as a number. The currency is trimmed and uppercased, and so is the
            ' column, so " usd " matches a row stored as 'USD' or 'usd'.
            SQLString = dbHelper.GetSelectQuery(TableName) & _
             " WHERE Code = " & CStr(AccountTypeID) & " AND UPPER(CurrencyCode)='" & EscapeSqlText(CurrencyCode.Trim.ToUpper) & "'"
            GetRecord = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordForFlexi(ByVal Code As Integer, ByVal CurrencyCode As String) As DataTable
        Dim SQLString As String
        Try
            ' GetIsNullForSQL supplies the engine's null-default function, so a null AllowFlexi
            ' counts as 0 and only rows set to exactly 1 qualify. A type that is not flexi gives
            ' an empty table, not an error.
            SQLString = dbHelper.GetSelectQuery(TableName) & _
             " WHERE " & GetIsNullForSQL() & "(AllowFlexi,0)=1 AND Code=" & CStr(Code) & " AND UPPER(CurrencyCode)='" & EscapeSqlText(CurrencyCode.Trim.ToUpper) & "'"

            GetRecordForFlexi = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecordForFlexi", gModuleName, True)
        End Try
    End Function
    'INSERTS/UPDATES A RECORD FROM THE GIVEN DATATABLE
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' The next free code is read once, before the loop, and then advanced locally for each new
        ' row, so one batch receives consecutive codes. For example, if the next code is 41 and
        ' three added rows have no code, they get 41, 42 and 43.
        Dim lngNextCodeNo As Integer
        Dim row As DataRow

        Try
            lngNextCodeNo = GetNextCodeNo(TableName)

            For Each row In dt.Rows
                ' Only rows in the Added state are considered. Modified or deleted rows keep their
                ' codes, and added rows that already carry a nonzero Code keep it too.
                If row.RowState = DataRowState.Added Then
                    ' Appending "" turns DBNull into empty text, and Val of empty or non-numeric
                    ' text is 0. A null, blank or non-numeric code therefore counts as unassigned.
                    If Val(row("Code") & "") = 0 Then
                        row("Code") = lngNextCodeNo
                        lngNextCodeNo += 1
                    End If
                End If
            Next

            ' The rows were changed in place, so the caller's table holds the assigned codes after
            ' the update.
            UpdateDataTable(dt, True)

            ' Reached only if UpdateDataTable did not throw; on failure the wrapped exception
            ' propagates instead of a False result.
            InsertUpdateRecord = True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one of three column shapes chosen by the option. Any other option leaves SQLString
    ''' empty, and that empty text is what reaches OpenDataTable.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As myListOptions) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    SQLString = "Select code from AccountType"
                Case myListOptions.CodeAlphaCode
                    ' Ordered only by Basetype, so the order of rows that share a base type is
                    ' left to the database.
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode,AccountName,SecurityType,IntOnEMIBasis from AccountType order by  Basetype "
                Case myListOptions.AllFields
                    ' GetFieldNames supplies the full column list for the table instead of SELECT
                    ' *.
                    SQLString = "Select " & dbHelper.GetFieldNames("ACCOUNTTYPE") & " from AccountType order by  Basetype"
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetList = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForFromToAcTypes() As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            ' Sorted by base type and then by code, which gives a stable order for from/to range
            ' pickers.
            SQLString = "SELECT Code,AlphaCode FROM AccountType ORDER BY Basetype,Code"
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListForFromToAcTypes = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListForFromToAcTypes", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            ' Overload filtered by currency with a case-insensitive comparison and sorted by alpha
            ' code. A Nothing currency fails at ToUpper.
            SQLString = "SELECT Code, AlphaCode, BaseType FROM AccountType WHERE UPPER(CurrencyCode)='" & EscapeSqlText(CurrencyCode.ToUpper) & "' ORDER BY AlphaCode"
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetList = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListActypeBase(ByVal lgCode As Integer) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            ' No currency filter, so one row comes back for each currency row that shares the
            ' code.
            SQLString = "Select basetype from AccountType  where  code =  " & lgCode & ""
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListActypeBase = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetList", gModuleName, True)
        End Try
    End Function

    'RETURNS ALL RECORDS IN DATATABLE (AccountType)
    Public Function GetListByBaseType(ByVal intBaseType As BaseTypeEnum, Optional ByVal pBranchCode As Long = 0, _
    Optional ByVal pAcType As Integer = 0, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal pWithoutEMI As Boolean = False, Optional ByVal pForIslamic As Boolean = False, Optional ByVal mSchemeNAture As String = "") As DataTable
        Dim dt As New DataTable
        Try
            Dim SQLString As String
            Dim sqlCurrency As String = String.Empty
            ' A Nothing or blank currency leaves sqlCurrency empty, which means no currency
            ' restriction. Otherwise the clause is appended just before ORDER BY.
            If Not IsNothing(pCurrencyCode) AndAlso pCurrencyCode.Trim.Length > 0 AndAlso Not pCurrencyCode = "" Then
                sqlCurrency = " and UPPER(at.currencycode)='" & EscapeSqlText(pCurrencyCode.ToUpper) & "'"
            End If
            ' With a branch code, the type's GL account is inner-joined to branchglpl to read that
            ' branch's closing balance, so types without a branchglpl row for the branch are
            ' dropped. Without a branch code, closingbalance is a literal 0 and two borrower
            ' columns are added, so the two paths return different column sets.
            If pBranchCode > 0 Then
                SQLString = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode, at.glaccountnumber,b.closingbalance,at.unitsapplicable from AccountType at,branchglpl b where at.glaccountnumber=b.acno and at.BaseType = " & CInt(intBaseType) & " and b.branchcode=" & pBranchCode

                ' The single-type filter applies only in branch mode and only for
                ' CurrentLoanAccounting; pAcType is ignored otherwise.
                If intBaseType = BaseTypeEnum.CurrentLoanAccounting Then
                    If pAcType > 0 Then
                        SQLString &= " and at.code=" & pAcType
                    End If
                End If
            Else
                SQLString = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode, at.glaccountnumber,0 as closingbalance,at.unitsapplicable,at.isborrowertype,at.borroweractype from AccountType at where at.BaseType = " & CInt(intBaseType)

                ' The EMI and Islamic filters exist only in the non-branch path; in branch mode
                ' pWithoutEMI and pForIslamic have no effect.
                If pWithoutEMI Then
                    SQLString = SQLString & " and  at.IntOnEMIBasis = 0 "
                End If
                If pForIslamic Then
                    ' A null Bankingmethod counts as 0, so only types with a positive banking
                    ' method pass.
                    SQLString = SQLString & " and  " & GetIsNullForSQL() & "(at.Bankingmethod,0) > 0 "
                End If
            End If

            ' The scheme-nature filter is used only for FixedDeposit and only when mSchemeNAture
            ' is not blank. It is compared without UPPER, unlike the currency.
            If intBaseType = BaseTypeEnum.FixedDeposit Then
                If Not mSchemeNAture.Trim = "" Then
                    SQLString = SQLString & " and  at.SchemeNature = '" & EscapeSqlText(mSchemeNAture) & "'"
                End If
            End If
            SQLString = SQLString & "" & sqlCurrency & " order by at.code"
            ' This OpenDataTable overload fills the dt created above; dt is returned after the Try
            ' block, so a failure throws before any return.
            Me.OpenDataTable(SQLString, dt, "GetListByBaseType", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBaseType", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Reports through the ByRef SchemeNature and the Boolean result. When no row matches,
    ''' SchemeNature is left as the caller passed it and the result is False.
    ''' </summary>
    Public Function GetSchemeNature(ByVal AcType As Short, ByRef SchemeNature As String) As Boolean
        Dim dt As New DataTable
        Try
            GetSchemeNature = False
            Dim SQLString As String
            ' Oracle has no TOP, so the first row is taken by wrapping the query and filtering
            ' RowNum < 2. Both branches return at most one row for the code, whatever its
            ' currency.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "select * from (" & _
                   "select basetype,schemenature " & _
                   "from accounttype where code=" & AcType & ") WHERE RowNum < 2"
            Else
                SQLString = "select top 1 basetype,schemenature " & _
                    "from accounttype where code=" & AcType
            End If
            dt = Me.OpenDataTable(SQLString, TableName, True)
            ' Under Option Strict Off a nonzero row count converts to True, so this tests whether
            ' any row was returned.
            If dt.Rows.Count Then
                ' ToString on a DBNull scheme nature gives empty text, so a null column still
                ' returns True with an empty SchemeNature.
                SchemeNature = dt.Rows(0)("SchemeNature").ToString
                GetSchemeNature = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBaseType", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    Public Function GetBaseType(ByVal AcType As Short, Optional ByVal CurrencyCode As String = "") As Short
        Dim SQLString As String = String.Empty
        Dim dt As New DataTable
        Try
            ' Without a currency, the first row for the code is taken regardless of currency. With
            ' a currency, the match is case-insensitive and unlimited, and the first returned row
            ' is used.
            If String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim = "" Then
                If Me.DBType = DataBaseTypeEnum.Oracle Then
                    SQLString = "select * from (" & _
                       "select basetype " & _
                       "from accounttype where code = " & AcType & ") WHERE RowNum < 2"
                Else
                    SQLString = "select top 1 basetype " & _
                       "from accounttype where code = " & AcType
                End If

            Else
                SQLString = "select basetype " & _
                              "from accounttype where code = " & AcType & " AND UPPER(CurrencyCode)='" _
                              & EscapeSqlText(CurrencyCode.ToUpper()) & "'"
            End If
            dt = Me.OpenDataTable(SQLString, TableName, True)
            If dt.Rows.Count Then
                ' Val gives a Double, which is narrowed to Short implicitly under Option Strict
                ' Off. If no row is found, control leaves the function without a Return, so the
                ' result is the Short default 0.
                Return Val(dt.Rows(0)("BaseType").ToString)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName, True)
        End Try
    End Function


    Public Function ValidForFDReceiptIssue(ByVal AcType As Short, ByVal pCurrencyCode As String) As Boolean
        Dim SQLString As String
        Dim dt As New DataTable

        Try
            ' The currency is trimmed and uppercased on both sides. The flag is read from the
            ' first column by position.
            SQLString = "select receiptissue from accounttype where code=" & CStr(AcType) & " and UPPER(currencycode)='" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "'"
            dt = Me.OpenDataTable(SQLString, TableName, True)
            ' AndAlso keeps Rows(0) from being read on an empty table. Only the text "1" gives
            ' True; null, 0 or no row leaves the default False.
            If dt.Rows.Count AndAlso dt.Rows(0)(0).ToString = "1" Then
                ValidForFDReceiptIssue = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidForFDReceiptIssue", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Chooses the lookup from the shape of the input. A 13-character numeric value is treated as
    ''' an account number and joined to accounts. A numeric value of up to 3 characters is treated
    ''' as a type code. Any other text is treated as an alpha code. For example "12" gives WHERE
    ''' code = 12 and "abc" gives UPPER(alphacode)='ABC'.
    ''' </summary>
    Public Function GetAcBAT(ByVal varInpValue As Object) As DataTable
        Dim SQLString As String = ""
        Dim SQLString1 As String = ""

        Try
            ' Passing the alias "at" lets the account-number branch join accounts to the same
            ' AccountType columns. The trailing space separates the appended clause.
            SQLString1 = dbHelper.GetSelectQuery("accounttype", "at") & " "
            If IsNumeric(varInpValue) Then
                ' A numeric input of 4 to 12 or more than 13 characters matches neither branch, so
                ' SQLString stays empty and the query has no WHERE, returning every account type.
                If varInpValue.ToString.Length = 13 Then    'A/C number is 13 digits long
                    ' The account's type and currency both have to agree with the AccountType row,
                    ' compared case-insensitively.
                    SQLString = ",accounts a where a.acno = " & Val(varInpValue) & " and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)"
                ElseIf varInpValue.ToString.Length <= 3 Then 'Account Type is a max of 3 digits
                    SQLString = " where code = " & Val(varInpValue)
                End If
            Else
                SQLString = " where UPPER(alphacode)='" & EscapeSqlText(Trim(varInpValue).ToUpper) & "'" 'We are passing the Alpha Code here
            End If
            SQLString1 = SQLString1 & SQLString

            GetAcBAT = Me.OpenDataTable(SQLString1, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcBAT", gModuleName, True)
        End Try
    End Function

    Public Function GetRangeOfRecords(ByVal pStartAcType As Integer, ByVal pEndAcType As Integer) As DataTable
        Dim SQLString As String

        Try
            ' Zero for both bounds returns the whole table ordered by code. Otherwise BETWEEN is
            ' inclusive and unordered; for example 10 and 20 return codes 10 through 20, and a
            ' start greater than the end returns nothing.
            If pStartAcType = 0 AndAlso pEndAcType = 0 Then
                SQLString = dbHelper.GetSelectQuery("accounttype") & " order by code "
            Else
                SQLString = dbHelper.GetSelectQuery("accounttype") & " where code between  " & _
                                                pStartAcType & " and  " & pEndAcType
            End If

            GetRangeOfRecords = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRangeOfRecords", gModuleName, True)
        End Try
    End Function

    Public Function GetAcTypeListForFwdIntChq() As DataTable
        Dim SQLString As String

        Try
            ' Enum values concatenated with & become their numeric text. The result keeps
            ' FixedDeposit types with ForwardIntCheque set to 1 that are non-cumulative.
            SQLString = " Select Code,AlphaCode,BaseType from AccountType where BaseType = " & BaseTypeEnum.FixedDeposit & " and ForwardIntCheque = 1 " & _
            " and cummulativenoncummulative = " & FDCummEnum.NonCummulative

            GetAcTypeListForFwdIntChq = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeListForFwdIntChq", gModuleName, True)
        End Try
    End Function
    Public Function GetIntPayableAcList(Optional ByVal pBaseType As BaseTypeEnum = 0) As DataTable
        Dim SQLString As String

        Try
            ' Types without an interest payable account, whether null or 0, are excluded.
            SQLString = " Select InterestPayableAccount,AlphaCode,Code,CurrencyCode from accountType" & _
                       " where InterestPayableAccount is not null and InterestPayableAccount <>0"
            ' Under Option Strict Off the enum converts to Boolean, so the default 0 means no
            ' base-type filter and any nonzero value adds one.
            If pBaseType Then
                SQLString += " and BaseType = " & pBaseType
            End If
            GetIntPayableAcList = OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetIntPayableAcList", gModuleName, True)
        End Try
    End Function
    Public Function GetIntRecableAcList(Optional ByVal pBaseType As BaseTypeEnum = 0) As DataTable
        Dim SQLString As String
        Dim dt As New DataTable
        Try
            ' Same pattern as GetIntPayableAcList, applied to the interest received account
            ' column.
            SQLString = " Select InterestReceivedAccount,AlphaCode,Code,CurrencyCode from accountType" & _
                       " where InterestReceivedAccount is not null and InterestReceivedAccount <> 0 "
            If pBaseType Then
                SQLString += " and BaseType = " & pBaseType
            End If

            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetIntRecableAcList", gModuleName, True)
        End Try
    End Function

    Public Function GetValidListForAcOpening(ByVal vWorkingdate As Date) As DataTable
        Dim SQLString As String
        Try
            ' The working date is written as a literal in SQLDATEFORMAT(False) form and must fall
            ' inclusively between StartingFromDate and EndingDate. EXISTS requires a Live=1 branch
            ' parameter row for the same code and currency in at least one branch. Currency is
            ' compared exactly there, without UPPER.
            SQLString = "Select A.Code,A.AlphaCode,A.BaseType,A.CurrencyCode From AccountType A Where '" & _
                  vWorkingdate.ToString(SQLDATEFORMAT(False)) & "' Between A.StartingFromDate And A.EndingDate And Exists(Select B.Live From " & _
                  "AccountTypeBranchParameters B Where B.Code=A.Code And B.CurrencyCode=A.CurrencyCode And B.Live=1) Order By " & _
                  "A.BaseType,A.Code"

            GetValidListForAcOpening = OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetValidListForAcOpening", gModuleName, True)
        End Try
    End Function

    Public Function GetAcTypeForDailyDeposit() As DataTable
        Dim SQLString As String
        Try
            ' Base type and scheme nature are fixed literals here; the scheme nature is uppercased
            ' before it is compared with 'D'.
            SQLString = dbHelper.GetSelectQuery("accounttype") & " where basetype = 6 and UPPER(schemenature) = 'D' "
            Return OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeForDailyDeposit", gModuleName, True)
        End Try
    End Function

    Public Function GetAcTypeForFDRDDeposit(ByRef pScheme As String) As DataTable
        Dim SQLString As String
        Try
            ' pScheme is declared ByRef but is only read. It is uppercased and escaped, so "d" and
            ' "D" match the same rows.
            SQLString = dbHelper.GetSelectQuery("accounttype") & " where basetype = " & BaseTypeEnum.FixedDeposit & _
          " and UPPER(schemenature) = '" & EscapeSqlText(pScheme.ToUpper) & "' "
            Return OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeForDailyDeposit", gModuleName, True)
        End Try
    End Function

    Public Function GetBasetypeCode(ByVal Pcode As Integer) As DataTable
        Dim SQLString As String
        Try
            ' No currency filter, so every currency row for the code is returned with all columns.
            SQLString = dbHelper.GetSelectQuery("accounttype") & " where  code = " & Pcode
            Return OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeForDailyDeposit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same three column shapes as GetList, but ordered by code. The CodeAlphaCode shape here has
    ''' only three columns.
    ''' </summary>
    Public Function GetListOrderByCode(ByRef intListOpt As myListOptions) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    SQLString = "Select code from AccountType order by code"
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype from AccountType order by code"
                Case myListOptions.AllFields
                    SQLString = "Select " & dbHelper.GetFieldNames("ACCOUNTTYPE") & " from AccountType order by code"
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            LANVOVEXError(Excep, "GetListOrderByCode", gModuleName, True)
        End Try
    End Function


    'GETS A RECORD BY AccountTypeID
    Public Function GetRecordByCode_CurrencyCode(ByVal AccountTypeID As Short, ByVal pCurrencyCode As String) As DataTable
        Dim SQLString As String
        Try
            ' Unlike most methods here, this one returns Nothing on any failure, including a
            ' Nothing currency at ToUpper, so callers must check for Nothing.
            SQLString = dbHelper.GetSelectQuery("accounttype") & _
             " where code = " & CStr(AccountTypeID) & " and UPPER(currencycode)='" & EscapeSqlText(pCurrencyCode.ToUpper) & "'"
            GetRecordByCode_CurrencyCode = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Return Nothing
        End Try
    End Function

    'GETS A RECORD BY ACNO
    Public Function GetRecordAllPartWith(ByVal PAcno As Double) As DataTable
        Dim SQLString As String
        Try

            ' Returns the account row plus two AccountType flags for the first match. The Oracle
            ' branch compares currency case-insensitively, while the other branch compares it
            ' directly.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "select * from (" & _
                "select a.* ,at.AllowPartWithdrawal,at.SchemeNature from Accounts a ,Accounttype at where a.Actype = at.code " & _
                " and  a.basetype = at.Basetype and UPPER(a.currencycode)=UPPER(at.currencycode) and a.acno = " & PAcno & ") where rownum < 2"
            Else
                SQLString = "select Top 1 a.* ,at.AllowPartWithdrawal,at.SchemeNature from Accounts a ,Accounttype at where a.Actype = at.code " & _
                " and  a.basetype = at.Basetype and a.currencycode=at.currencycode and a.acno = " & PAcno
            End If
            GetRecordAllPartWith = OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetRecordAllPartWithFDRD(ByVal pAcno As Double) As DataTable
        Dim SQLString As String
        Try
            ' Same join as GetRecordAllPartWith but without a row limit, so every matching row is
            ' returned; failures also return Nothing.
            SQLString = "select a.* ,at.AllowPartWithdrawal,at.SchemeNature from Accounts a ,Accounttype at where a.Actype = at.code " & _
                            " and  a.basetype = at.Basetype and UPPER(a.currencycode)=UPPER(at.currencycode) and a.Acno = " & pAcno
            GetRecordAllPartWithFDRD = OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Return Nothing
        End Try
    End Function


    Public Function GetBakhtAccount(ByVal pFromCurrency As String, ByVal FAcno As Double, ByVal EAcno As Double, ByVal FDate As Object, ByVal EDate As Object, ByVal RepType As Integer, ByVal mWorkingDate As Object, ByVal mBranchCode As Long) As DataTable
        Dim SQLString As String = ""
        Dim sqlCurrencyString As String
        Dim sqlCurrencyString1 As String
        Dim dt As New DataTable
        Try
            ' UCase makes "ALL" case-insensitive. The ALL branch appends a clause that is true
            ' whenever CurrencyCode is not null, so all currencies pass.
            If UCase(pFromCurrency) <> "ALL" Then
                sqlCurrencyString = " and UPPER(c.CurrencyCode)   = '" & EscapeSqlText(pFromCurrency.ToUpper) & "'"
            Else
                sqlCurrencyString = " and c.CurrencyCode  = c.CurrencyCode  "
            End If
            ' For any currency other than USD, EQINDOL converts ClearBalance through currency
            ' NotRate values relative to the USD NotRate. For example, with NotRate 3, a balance
            ' of 100 and a USD NotRate of 2, the value is 100*3/2 = 150; with NotRate 1 it is
            ' 100/2 = 50. A null NotRate falls to the ELSE and returns the raw balance.
            If UCase(pFromCurrency) <> "USD" Then
                sqlCurrencyString1 = "  ( Case  " & _
                           "When Cu.NotRate = 1 Then (Am.ClearBalance / (select notrate from currency where UPPER(Code) = 'USD'))  When Cu.Notrate <> 1 Then ((Am.ClearBalance*Cu.NotRate)/(select notrate from currency where UPPER(Code) = 'USD'))  Else am.CLearBalance  End  ) As EQINDOL "
            Else
                ' For USD the column is kept as an empty literal so the result shape matches the
                ' other path.
                sqlCurrencyString1 = " '' as EQINDOL"
            End If

            ' RepType picks the report shape. A value other than 0 to 3 leaves SQLString empty,
            ' and that empty text is what reaches OpenDataTable.
            Select Case RepType
                Case 0
                    ' Lists accounts opened in the date range within the branch, account-number
                    ' range and currency, with customer contact data and operator and supervisor
                    ' alpha codes. Status 9 is excluded, while a null status counts as 0 and is
                    ' kept. "between 2 and 2" selects exactly base type 2.
                    SQLString = "select A.CustomerNumber,a.Acno,a.Name,a.Openingdate,C1.Emailid , C1.Cellno1 as cell1,C1.Cellno2 as cell2, c.CurrencyCode," & _
                    "op.alphacode as opr,sp.alphacode as sup , " & sqlCurrencyString1 & "  from Accounts a,AccountMaster b,accounttype c," & _
                    "users op,users sp , Customer C1  Where a.Branchcode = " & mBranchCode & " and c.UnitsApplicable  = 1 and  " & _
                    "a.actype = c.code and UPPER(a.currencycode)=UPPER(c.currencycode) and a.customernumber = C1.Code  " & _
                    "and a.acno=b.acno and a.operator=op.code  and a.supervisor=sp.code " & _
                    "and a.basetype between 2 and 2  and a.openingdate between '" & CDate(FDate).ToString(SQLDATEFORMAT(False)) & "' and  '" & CDate(EDate).ToString(SQLDATEFORMAT(False)) & "'  " & _
                    "and a.acno between " & Val(FAcno) & " and " & Val(EAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9 " & _
                    sqlCurrencyString & _
                    "  order by a.acno "


                Case 1
                    ' Adds the Currency join that supplies NotRate. NOOFUNIT is an empty
                    ' placeholder column, and only types with UnitsApplicable = 1 are included.
                    SQLString = "select  a.acno ,a.Name , am.ClearBalance , '' as NOOFUNIT, a.BranchCode , cu.Code,cu.NotRate , " & sqlCurrencyString1 & "  from  " & _
                        "Accounts a,AccountMaster am, Currency cu , AccountType c  where A.Branchcode = " & mBranchCode & _
                        " and a.acno = am.acno and  a.actype = c.Code and UPPER(a.currencycode)=UPPER(c.currencycode) and  " & _
                        "c.UnitsApplicable  = 1  and a.openingdate between '" & CDate(FDate).ToString(SQLDATEFORMAT(False)) & "' and  '" & CDate(EDate).ToString(SQLDATEFORMAT(False)) & "'  " & _
                        "and a.acno between " & Val(FAcno) & " and " & Val(EAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9  " & _
                        sqlCurrencyString & " and UPPER(a.CurrencyCode) = UPPER(cu.Code) "

                Case 2
                    ' Returns no rows but a Code column: RowNum < 1 is never true on Oracle, and
                    ' TOP 0 returns no rows elsewhere.
                    If Me.DBType = DataBaseTypeEnum.Oracle Then
                        SQLString = "select  Code from users where rownum < 1"
                    Else
                        SQLString = "select  top 0 Code from users"
                    End If

                Case 3
                    ' Branch, account and clear balance per account in the ranges, without the
                    ' UnitsApplicable filter that cases 0 and 1 apply.
                    SQLString = " select a.BranchCode ,a.acno , am.ClearBalance,c.CurrencyCode , " & sqlCurrencyString1 & "  from Accounts a ,AccountMaster am, Accounttype c   where A.Branchcode = " & mBranchCode & " and a.acno = am.acno" & _
                                " and a.actype = c.code and UPPER(a.currencycode)=UPPER(c.currencycode)  and a.openingdate between '" & CDate(FDate).ToString(SQLDATEFORMAT(False)) & "' and  '" & CDate(EDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                                "  and a.acno between " & Val(FAcno) & " and " & Val(EAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9 " & _
                                sqlCurrencyString & ""

            End Select

            dt = OpenDataTable(SQLString, "", True)
            GetBakhtAccount = dt
        Catch Excep As Exception
            dt = Nothing
            Throw LANVOVEXError(Excep, "GetBakhtAccount", gModuleName, True)
        End Try
    End Function

    Public Function GetListByAccountType(ByVal intAcType As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String

        Try
            ' A Nothing or blank currency returns every currency row for the code; otherwise the
            ' match is trimmed and case-insensitive.
            If String.IsNullOrEmpty(pCurrencyCode) OrElse pCurrencyCode.Trim.Length = 0 Then
                SQLString = dbHelper.GetSelectQuery(TableName) & " WHERE Code=" & intAcType
            Else
                SQLString = dbHelper.GetSelectQuery(TableName) & " WHERE Code=" & intAcType & " And UPPER(CurrencyCode)='" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "'"
            End If

            dt = OpenDataTable(SQLString, TableName, True)

            GetListByAccountType = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByAccountType", gModuleName, True)
        End Try
    End Function

    Public Function GetDistinctAccountTypes(ByVal BaseType As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String

        Try
            ' DISTINCT collapses rows that share a Code, such as one per currency, so each code
            ' appears once.
            SQLString = "SELECT Distinct Code FROM AccountType " & _
                        "WHERE BaseType=" & BaseType & " " & _
                        "ORDER BY Code"
            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetDistinctAccountTypes", gModuleName, True)
        End Try
    End Function

    Public Function GetTermDepAccountTypes() As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String

        Try
            ' No DISTINCT here, so a code present in several currencies appears several times.
            SQLString = "SELECT  Code,Alphacode FROM AccountType " & _
                        "WHERE BaseType= " & BaseTypeEnum.FixedDeposit & " " & _
                        "ORDER BY Code"
            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetDistinctAccountTypes", gModuleName, True)
        End Try
    End Function
    Public Function GetCurrencyList(ByVal pFromAcType As Short, ByVal pToAcType As Short) As DataTable
        Dim SQLString As String
        Try
            ' Inclusive code range that returns one row per code and currency pair, in a table
            ' named AcTypeCurrency.
            SQLString = "select code,currencycode from accounttype where code between " & pFromAcType & " and " & pToAcType & " order by code"
            GetCurrencyList = OpenDataTable(SQLString, "AcTypeCurrency", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetCurrencyList", gModuleName, True)
        End Try
    End Function
    Public Function GetCurrencyListBySchemeNature(ByVal pFromAcType As Short, ByVal pToAcType As Short, ByVal pSchemeNAture As String) As DataTable
        Dim SQLString As String
        Try
            ' The scheme nature is compared exactly, without UPPER, on top of the inclusive code
            ' range.
            SQLString = "select code,currencycode from accounttype where code between " & pFromAcType & " and " & pToAcType & " and  schemenature = '" & EscapeSqlText(pSchemeNAture) & "' order by code"
            GetCurrencyListBySchemeNature = OpenDataTable(SQLString, "AcTypeCurrency", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetCurrencyList", gModuleName, True)
        End Try
    End Function
    Public Function GetCurrencyCodeByAlphaCode(ByVal pstrAcAlphaCode As String) As String
        Try
            Dim SQLString As String
            Dim dt As DataTable
            SQLString = "select currencycode from accounttype where UPPER(alphacode)='" & EscapeSqlText(pstrAcAlphaCode.ToUpper) & "'"
            dt = OpenDataTable(SQLString, "AcCurrency", True)
            ' Uses the first matching row only. A null currency gives "" through IIf, and no row
            ' at all also gives "".
            If dt.Rows.Count > 0 Then
                GetCurrencyCodeByAlphaCode = IIf(IsDBNull(dt.Rows(0)(0)), "", dt.Rows(0)(0))
            Else
                GetCurrencyCodeByAlphaCode = ""
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetCurrencyCodeByAlphaCode", gModuleName, True)
        End Try
    End Function

    Public Function GetListByBaseType(ByVal intListOpt As myListOptions, ByVal strBaseType As String) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    ' strBaseType is a comma list such as "5,6", which becomes IN(5,6) through
                    ' ToNumberList; a bad list throws before any query runs. Options other than
                    ' Code and CodeAlphaCode leave the query text empty.
                    SQLString = "Select code from AccountType where basetype in(" & ToNumberList(strBaseType) & ")"
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode from AccountType where basetype in(" & ToNumberList(strBaseType) & ") order by  Basetype "
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListByBaseType = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByBaseType", gModuleName, True)
        End Try
    End Function
    Public Function GetListByNotBaseType(ByVal intListOpt As myListOptions, ByVal strBaseType As String) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    ' Mirror of the overload above with NOT IN, so it returns types whose base
                    ' type is outside the list.
                    SQLString = "Select code from AccountType where basetype Not in(" & ToNumberList(strBaseType) & ")"
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode from AccountType where basetype Not in(" & ToNumberList(strBaseType) & ") order by  Basetype "
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListByNotBaseType = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByBaseType", gModuleName, True)
        End Try
    End Function

    Public Function GetListCurrAccountType(ByVal PCurrency As String) As DataTable
        Dim SQLString As String = ""
        Try
            ' Lists types of the given currency whose scheme nature is 'C'; both sides are
            ' compared in upper case.
            SQLString = "select Code,Alphacode,AccountName from AccountType where UPPER(CurrencyCode) = '" & EscapeSqlText(PCurrency.ToUpper) & "' and UPPER(SchemeNature) = 'C'"
            GetListCurrAccountType = Me.OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByBaseType", gModuleName, True)
        End Try
    End Function

    'RETURNS ALL RECORDS IN DATATABLE (AccountType)
    Public Function GetAccountTypes(ByVal sBaseTypes As String, Optional ByVal mCurrencyCode As String = "") As DataTable
        Dim dt As New DataTable
        Try
            ' closingbalance is a literal 0 so the column set matches the non-branch result of
            ' GetListByBaseType.
            Dim SQLString As String = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode,"
            SQLString &= " at.glaccountnumber,0 as closingbalance,at.unitsapplicable from AccountType at "

            ' A comma after the first character selects IN; otherwise equality is used. For
            ' example "5,6" gives IN(5,6) and "6" gives = 6. Either way ToNumberList validates the
            ' text and throws on empty parts.
            If sBaseTypes.IndexOf(",") > 0 Then
                SQLString = SQLString & " where at.BaseType IN(" & ToNumberList(sBaseTypes) & ")"
            Else
                SQLString = SQLString & " where at.BaseType = " & ToNumberList(sBaseTypes)
            End If

            ' String comparison treats Nothing as equal to "", so a Nothing currency adds no
            ' filter here instead of failing.
            If mCurrencyCode <> "" Then
                SQLString = SQLString & " and UPPER(at.CurrencyCode) ='" & EscapeSqlText(mCurrencyCode.ToUpper) & "'"
            End If
            SQLString = SQLString & " order by at.code"
            Me.OpenDataTable(SQLString, dt, "GetListByBaseType", True)
            GetAccountTypes = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAccountTypes", gModuleName, True)
        End Try
    End Function

    Public Function GetAllAccountTypes(Optional ByVal mCurrencyCode As String = "", Optional ByVal SelectedBaseType As String = "") As DataTable
        Dim dt As New DataTable
        Try
            Dim SQLString As String = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode,"
            ' "where 1 = 1" lets each optional filter below start with " and " whether or not the
            ' other one is present.
            SQLString &= " at.glaccountnumber,0 as closingbalance,at.unitsapplicable from AccountType at where 1 = 1  "

            If mCurrencyCode <> "" Then
                SQLString = SQLString & " and  UPPER(at.CurrencyCode) ='" & EscapeSqlText(mCurrencyCode.ToUpper) & "'  "
            End If

            If SelectedBaseType <> "" Then
                ' SelectedBaseType lists base types to exclude, for example "2,5" excludes both.
                SQLString = SQLString & " and  at.BaseType Not in (" & ToNumberList(SelectedBaseType) & ")  "
            End If

            SQLString = SQLString & " order by at.code"
            Me.OpenDataTable(SQLString, dt, "GetListAccountType", True)
            GetAllAccountTypes = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAllAccountTypes", gModuleName, True)
        End Try
    End Function
    Public Function GetFlexiAccountTypes(ByVal CurrencyCode As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim sqlCurrency As String = String.Empty
            If Not String.IsNullOrEmpty(CurrencyCode) AndAlso CurrencyCode.Trim.Length > 0 Then
                sqlCurrency = " and UPPER(at.currencycode)='" & EscapeSqlText(CurrencyCode.ToUpper) & "'"
            End If

            ' A null SchemeNature becomes '' and so never equals 'F', and a null AllowFlexi
            ' becomes 0; only types with base type 6, AllowFlexi 1 and scheme nature F are
            ' returned.
            Dim SQLString As String = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode, at.glaccountnumber,0 as closingbalance,at.unitsapplicable from AccountType at where at.BaseType = 6 and " & GetIsNullForSQL() & "(AllowFlexi,0)=1 AND UPPER(" & GetIsNullForSQL() & "(SchemeNature,''))='F'"
            SQLString = SQLString & "" & sqlCurrency & " order by at.code"
            Me.OpenDataTable(SQLString, dt, "GetListByBaseType", True)
            GetFlexiAccountTypes = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetFlexiAccountTypes", gModuleName, True)
        End Try
    End Function
    Public Function GetListforSocietyAndMember(ByVal pSocietyOrMember As Int16, ByVal pBaseType As BaseTypeEnum, ByVal pCurrencyCode As String) As DataTable
        Dim dt As New DataTable
        Dim mCondition As String = String.Empty
        Try
            ' Option 1 keeps socormemtype 1 or 3, option 2 keeps 2 or 4, and any other value adds
            ' no type filter.
            If pSocietyOrMember = 1 Then 'Society sec.86
                mCondition = " And at.socormemtype  in (1,3) "
            ElseIf pSocietyOrMember = 2 Then ' Member
                mCondition = " And at.socormemtype  in (2,4) "
            End If
            Dim SQLString As String = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName  from AccountType at where UPPER(at.CurrencyCode) = '" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' " & _
                                        " and at.BaseType = " & pBaseType
            SQLString = SQLString & mCondition & " Order by at.Code"

            ' Option 9 replaces the whole query with the distinct prefixes of
            ' Accountmapping.oldacno before the first '-', each with Code 0; for example "SB-1001"
            ' yields "SB". LEFT and CHARINDEX are SQL Server functions.
            If pSocietyOrMember = 9 Then
                SQLString = "Select distinct left(oldacno, charindex('-',oldacno) - 1) AlphaCode, 0 as Code from Accountmapping order by left(oldacno, charindex('-',oldacno) - 1) "
            End If

            dt = Me.OpenDataTable(SQLString, "", True)
            GetListforSocietyAndMember = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListforSocietyMember", gModuleName, True)
        End Try
    End Function

    Public Function GetDirectSocietyAndMemberType(ByVal pBaseType As BaseTypeEnum, ByVal pCurrencyCode As String) As DataTable
        Dim dt As New DataTable
        Dim mCondition As String = String.Empty
        Try
            ' Keeps member types (socormemtype 2 or 4) plus any type flagged as a direct society.
            mCondition = " And (at.socormemtype  in (2,4) or at.isdirectsociety=1) "

            Dim SQLString As String = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName  from AccountType at where UPPER(at.CurrencyCode) = '" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' " & _
                                        " and at.BaseType = " & pBaseType
            SQLString = SQLString & mCondition & " Order by at.Code"

            dt = Me.OpenDataTable(SQLString, "", True)
            GetDirectSocietyAndMemberType = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListforSocietyMember", gModuleName, True)
        End Try
    End Function

    Public Function GetDetailsForSubsidy(ByVal pAcType As Integer, ByVal pCurrCode As String) As DataTable
        Try
            ' Both flags default to 0 when null, so callers can read them as numbers without
            ' DBNull checks.
            Dim SQLString As String = "Select " & GetIsNullForSQL() & "(SubsidyApplicable,0) as SubsidyApplicable," & _
                                       GetIsNullForSQL() & "(CheckSubsidyInIntCalc,0) as CheckSubsidyInIntCalc" & _
                                      " from Accounttype where code = " & pAcType & " and UPPER(CurrencyCode) ='" & EscapeSqlText(pCurrCode.ToUpper) & "'"

            Return Me.OpenDataTable(SQLString, "", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListforSocietyMember", gModuleName, True)
        End Try
    End Function

    'RETURNS A RECORD BY BaseType
    Public Function GetRecordByBaseType(ByVal pBaseType As Integer) As DataTable
        Dim SQLString As String
        Try
            ' Every currency row of the base type is returned with all columns.
            SQLString = dbHelper.GetSelectQuery(TableName) & _
             " WHERE BaseType = " & pBaseType
            Return OpenDataTable(SQLString, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecordByBaseType", gModuleName, True)
        End Try
    End Function

    Public Function GetListByBaseTypeIslamic(ByVal intListOpt As myListOptions, ByVal strBaseType As String) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    ' Same as the list-based GetListByBaseType overload, restricted to types with
                    ' a positive BankingMethod, where null counts as 0.
                    SQLString = "Select code from AccountType where basetype in(" & ToNumberList(strBaseType) & ")" _
                        & " and " & GetIsNullForSQL() & "(BankingMethod,0) > 0 "
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode from AccountType where basetype in(" & ToNumberList(strBaseType) & ")" _
                        & " and " & GetIsNullForSQL() & "(BankingMethod,0) > 0 order by  Basetype "
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListByBaseTypeIslamic = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByBaseTypeIslamic", gModuleName, True)
        End Try
    End Function

    Public Function GetListStEnBaseType(ByVal intListOpt As myListOptions, ByVal pStBasetype As Integer, ByVal pENBaseType As Integer) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    ' Base-type range with inclusive bounds. The CodeAlphaCode shape adds the
                    ' open-ended FD, borrower and loan-term columns and sorts by code.
                    SQLString = "Select code from AccountType where basetype between " & pStBasetype & " and " & pENBaseType & ""
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode,AccountName,IsOpenEndedFD,IsBoRrowertype,BorrowerAcTYpe,loanterm from AccountType where basetype between " & pStBasetype & " and " & pENBaseType & " order by  code "
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListStEnBaseType", gModuleName, True)
        End Try
    End Function

    Public Function GetListStEnBaseTypeWithGLAcNoAndName(ByVal pStBasetype As Integer, ByVal pENBaseType As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String = ""
        Try
            ' Builds a display label "alpha - GL number - account name"; Oracle concatenates with
            ' || and the other engine with +. The inner join to Accounts on the GL number drops
            ' types whose GL account has no Accounts row.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "SELECT a.Code , a.AlphaCode || ' - ' || CAST(a.GlAccountNumber AS VARCHAR(13)) || ' - ' || b.Name AS AlphaCode" & _
                            " FROM AccountType a, Accounts b" & _
                            " WHERE a.GLAccountNumber=b.AcNo AND a.BaseType BETWEEN " & pStBasetype & " AND " & pENBaseType & _
                            " ORDER BY a.Code "
            Else
                SQLString = "SELECT a.Code , a.AlphaCode + ' - ' + CAST(a.GlAccountNumber AS VARCHAR(13)) + ' - ' + b.Name AS AlphaCode" & _
                            " FROM AccountType a, Accounts b" & _
                            " WHERE a.GLAccountNumber=b.AcNo AND a.BaseType BETWEEN " & pStBasetype & " AND " & pENBaseType & _
                            " ORDER BY a.Code "
            End If

            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListStEnBaseTypeWithGLAcNoAndName", gModuleName, True)
        End Try
    End Function

    'Get Borrower Types
    Public Function GetBorrowerTypesList(ByVal pCurrenyCode As String) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String = ""
        Try
            ' Writes NVL or ISNULL directly instead of calling GetIsNullForSQL. Only base type 5
            ' rows flagged as borrower types in the currency are listed, ordered by the composed
            ' description.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "SELECT Code,AlphaCode || ' - ' || AccountName AS Description" & _
                            " FROM AccountType" & _
                            " WHERE BaseType=5 AND UPPER(CurrencyCode)='" & EscapeSqlText(pCurrenyCode.ToUpper) & "' AND NVL(IsBorrowerType,0)=1" & _
                            " ORDER BY Description"
            Else
                SQLString = "SELECT Code,AlphaCode + ' - ' + AccountName AS Description" & _
                            " FROM AccountType" & _
                            " WHERE BaseType=5 AND UPPER(CurrencyCode)='" & EscapeSqlText(pCurrenyCode.ToUpper) & "' AND ISNULL(IsBorrowerType,0)=1" & _
                            " ORDER BY Description"
            End If

            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetBorrowerTypesList", gModuleName, True)
        End Try
    End Function
    Public Function GetLimitGracePeriodFromAcType(ByVal mAcno As Double) As Integer
        Dim dt As DataTable = Nothing
        Dim SQLString As String = ""
        Try
            ' Joins the account to its type by type code and exact currency and reads the type's
            ' grace period, with null read as 0.
            SQLString = "SELECT " & GetIsNullForSQL() & "(LimitGracePeriod,0) FROM AccountType t,Accounts a WHERE a.actype=t.code and a.currencycode =t.currencycode and a.acno = " & mAcno & ""
            dt = OpenDataTable(SQLString, TableName, True)
            ' The first row is used when there is one; an account with no matching type row gives
            ' 0.
            If dt.Rows.Count Then
                GetLimitGracePeriodFromAcType = CInt(dt.Rows(0)(0))
            Else
                GetLimitGracePeriodFromAcType = 0
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetLimitGracePeriodFromAcType", gModuleName, True)
        End Try
    End Function

    Public Function GetBorrowerTypesList(ByVal type As SByte) As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String = ""
        Try
            ' Type 1 lists base type 5 rows with a non-blank borroweractype; type 2 lists those
            ' flagged IsBorrowerType. Other values leave the query text empty.
            Select Case type
                Case 1
                    SQLString = "SELECT Code,AlphaCode Description" & _
                                " FROM AccountType" & _
                                " WHERE BaseType=" & 5 & " AND " & GetIsNullForSQL() & "(borroweractype,'') <> ''" & _
                                " ORDER BY Description"

                Case 2
                    SQLString = "SELECT Code,AlphaCode Description" & _
                                " FROM AccountType" & _
                                " WHERE BaseType=" & 5 & " AND " & GetIsNullForSQL() & "(IsBorrowerType,0)=1 " & _
                                 " ORDER BY Description "
            End Select

            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetBorrowerTypesList", gModuleName, True)
        End Try
    End Function

    Public Function IsActypeAgainsBorrower(ByVal bytActype As Integer) As Boolean
        Dim SQLString As String = String.Empty
        Dim dt As DataTable
        Try
            ' True when the code is a base type 5 type with a positive borroweractype.
            SQLString = "SELECT Code FROM AccountType WHERE BaseType=" & 5 & " AND borroweractype > 0 and code = " & bytActype
            dt = OpenDataTable(SQLString, "", True)
            ' When the table has no rows, neither branch returns, and the function falls through
            ' to the Boolean default False.
            If IsNothing(dt) Then
                Return False
            ElseIf dt.Rows.Count > 0 Then
                Return True
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetBorrowerTypesList", gModuleName, True)
        End Try
    End Function

    Public Function CheckAccountTypeisDirectDistrictBank(ByVal pAccountType As Long) As Boolean
        Dim SQLString As String = String.Empty
        Dim result As Object
        Try
            ' ExecuteScalar yields the first column of the first row of SELECT *, so the Code
            ' value is what gets tested. No qualifying row gives Nothing and therefore False.
            SQLString = "SELECT * FROM AccountType WHERE code = " & pAccountType & " and " & GetIsNullForSQL() & "(IsDirectSociety,0) = 1 "
            result = ExecuteScalar(SQLString, True)
            If IsNothing(result) Then
                Return False
            End If
            If CByte(result) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "CheckAccountTypeisDirectDistrictBank", gModuleName, True)
        End Try
    End Function
    Public Function GetAcTypeForUnClaimedAc(ByVal BaseType As Integer, ByVal AcType As Integer) As DataTable
        Dim dt As New DataTable
        Dim mstrQuery As String
        Try
            ' Lists the other types of the same base type, leaving out the given code.
            mstrQuery = "SElect Code,AlphaCode from Accounttype where Basetype = " & BaseType & " and code <>  " & AcType & ""
            OpenDataTable(mstrQuery, dt, "GetAcTypeForUnClaimedAc", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeForUnClaimedAc", gModuleName, True)
        End Try
        Return dt

    End Function

    Public Function GetIntGracePeriod(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As Integer
        Dim SQLString As String
        Dim iClosing As Object
        Try
            ' nvl and isnull are spelled out per engine here. The currency is compared exactly,
            ' without trimming or uppercasing, so it has to match the stored case.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "Select nvl(intgracePeriod,0) as intgracePeriod " & _
                " FROM ACCOUNTTYPE " & _
                " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            Else
                SQLString = "Select isnull(intgracePeriod,0) as intgracePeriod" & _
                        " FROM ACCOUNTTYPE" & _
                        " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            End If
            iClosing = Me.ExecuteScalar(SQLString, True)
            ' A missing row (Nothing) or a DBNull both become 0, so the result is 0 when there is
            ' no setting.
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetIntGracePeriod = CInt(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetIntGracePeriod", gModuleName, True)
        End Try
    End Function
    Public Function GetAcTypeWiseConstitutionData(ByVal pAcType As Integer, ByVal pCurrencyCode As String) As DataTable
        Try
            ' The current UI culture's name, for example "en-US", selects which Constitution
            ' language rows form the base list.
            Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' Lists every constitution in the UI language. The description prefers the EN-US row
            ' (b) and falls back to the UI-language text. Checked is 1 when a mapping row with a
            ' nonzero Auto exists for the type and currency, and 0 otherwise. A UI language with
            ' no Constitution rows gives an empty list.
            Dim SQLString As String = "SELECT case " & GetIsNullForSQL() & "(ac.Auto,0) when 0 then 0 else 1 end as Checked, " & _
                                     " a.code," & GetIsNullForSQL() & "(b.descr,a.descr) AS descr  " & _
                                     " FROM Constitution a " & _
                                     " LEFT OUTER JOIN Constitution b ON a.Code=b.Code " & _
                                     " AND UPPER(b.LangID)='EN-US' " & _
                                     "  left outer join AcTypeConstitutionMapping ac on a.code =  ac.ConstitutionCode " & _
                                     " and ac.AcType = " & pAcType & " and upper(ac.CurrencyCode) = '" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' " & _
                                     " WHERE UPPER(a.LangID)='" & EscapeSqlText(ci.ToString.ToUpper) & "' " & _
                                     " ORDER BY a.Code "

            Return OpenDataTable(SQLString, "", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetIntGracePeriod", gModuleName, True)
        End Try
    End Function
    Public Function SetAcTypeWiseConstitutionData(ByVal pAcType As Integer, ByVal pCurrencyCode As String, ByVal pConstitution As String, ByVal pOperator As Integer, ByVal pEntryDate As Date) As Boolean
        Try
            Dim dt As New DataTable
            ' Every existing mapping for the type and currency is deleted first,
            ' case-insensitively on currency, so the rows added below replace the previous set.
            Dim SQLString As String = "Delete from AcTypeConstitutionMapping  where AcType = " & pAcType & " and upper(CurrencyCode) = '" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' "
            ExecuteQuery(SQLString, True, 180)
            ' pConstitution is a comma list of constitution codes, and each element becomes one
            ' mapping row. The text is stored as given, without ToNumberList checks.
            Dim arrConst() As String = pConstitution.Split(","c)
            ' "1 = 2" returns no rows but gives the table schema, so NewRow has the right columns.
            SQLString = "Select * from AcTypeConstitutionMapping where 1 = 2"
            dt = OpenDataTable(SQLString, "AcTypeConstitutionMapping", True)
            Dim dr As DataRow
            For I As Integer = 0 To arrConst.Length - 1
                dr = dt.NewRow
                If Me.DBType = DataBaseTypeEnum.Oracle Then
                    ' On Oracle the key is read from a sequence before insert. On other engines
                    ' Auto is left unset for the database to fill.
                    dr("Auto") = GetNextSequenceValue("SEQ_AcTypeConstitutionMapping")
                End If
                dr("AcType") = pAcType
                ' The currency is stored as passed, while the delete above matched it in upper
                ' case.
                dr("CurrencyCode") = pCurrencyCode
                dr("ConstitutionCode") = arrConst(I)
                dr("Operator") = pOperator
                dr("EntryDate") = pEntryDate
                dr("Status") = 0
                dt.Rows.Add(dr)
            Next
            ' The new rows are all in the Added state, so UpdateDataTable inserts them; its result
            ' becomes the return value.
            Return UpdateDataTable(dt)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "SetAcTypeWiseConstitutionData", gModuleName, True)
        End Try


    End Function

    Public Function IsCustomerConstitutionMatch(ByVal acType As Integer, ByVal currencyCode As String, ByVal custNo As Long, ByRef acTypeConstitution As String) As Boolean
        Try
            ' Reads the first mapped constitution for the type and exact currency; with several
            ' mappings only that first one is compared. No row or a null value converts to 0,
            ' which means no constitution restriction and a True result.
            Dim constCode As Short = ExecuteScalar(" select " & GetIsNullForSQL() & "(constitutioncode,0) from AcTypeConstitutionMapping where actype=" & acType & " and currencycode='" & EscapeSqlText(currencyCode) & "'", True)
            If constCode > 0 Then
                ' Late-bound comparison: a customer with the same constitution returns its code,
                ' which is greater than 0, while no row returns Nothing, which does not compare
                ' greater than 0. For example, mapping 3 and a customer constitution of 3 gives
                ' True; a customer constitution of 5 gives False.
                If ExecuteScalar("select " & GetIsNullForSQL() & "(code,0) from customer where Code=" & custNo & " and Constitution = " & constCode, True) > 0 Then
                    Return True
                Else
                    ' On mismatch the ByRef argument receives the EN-GB description of the
                    ' required constitution for the caller to display.
                    acTypeConstitution = ExecuteScalar("select " & GetIsNullForSQL() & "(descr,'') from constitution where code=" & constCode & " and upper(langid)='EN-GB'", True)
                    Return False
                End If
            Else
                Return True
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "IsCustomerConstitutionMatch", gModuleName, True)
        End Try
    End Function

    'Getting Account type list for Gold Check 
    Public Function GetGoldRDAccountTypes() As DataTable
        Dim dt As DataTable = Nothing
        Dim SQLString As String

        Try
            ' Returns the types named by autoopeningfromFDToOd on types whose scheme nature is
            ' 'r', where null and 0 are skipped. The literal is lower case and the column is not
            ' uppercased.
            SQLString = "SELECT  Code,Alphacode FROM AccountType " & _
                        "WHERE Code in (select autoopeningfromFDToOd  from accounttype where schemenature='r' and " & GetIsNullForSQL() & "(autoopeningfromFDToOd,0) <> 0) ORDER BY Code"
            dt = OpenDataTable(SQLString, TableName, True)
            Return dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetGoldRDAccountTypes", gModuleName, True)
        End Try
    End Function

    Public Function GetLoanRepayWithBreakup(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As Short
        Dim SQLString As String
        Dim iClosing As Object
        Try
            ' Reads ODIntOnDeposit for the type and exact currency; a missing row or null gives 0,
            ' and CInt is then narrowed to the Short result.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "Select nvl(ODIntOnDeposit,0) as ODIntOnDeposit " & _
                " FROM ACCOUNTTYPE " & _
                " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            Else
                SQLString = "Select isnull(ODIntOnDeposit,0) as ODIntOnDeposit" & _
                        " FROM ACCOUNTTYPE" & _
                        " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            End If
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetLoanRepayWithBreakup = CInt(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetLoanRepayWithBreakup", gModuleName, True)
        End Try
    End Function

    Public Function GetBankingMethod(ByVal mAcno As Double) As Short
        Dim SQLString As String
        Dim iAcType As Integer
        Dim iClosing As Object
        Dim mCurrencyCode As String
        Try
            ' Resolves the account's type and currency through two helpers first, then reads that
            ' type's Bankingmethod with a null or missing row read as 0.
            iAcType = gAccountType(mAcno)
            mCurrencyCode = GetAcCurrency(mAcno)
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLString = "Select nvl(Bankingmethod,0) as Bankingmethod " & _
                " FROM ACCOUNTTYPE " & _
                " where CODE =" & iAcType & " and currencycode ='" & EscapeSqlText(mCurrencyCode) & "'"
            Else
                SQLString = "Select isnull(Bankingmethod,0) as Bankingmethod" & _
                        " FROM ACCOUNTTYPE" & _
                        " where CODE =" & iAcType & " and currencycode ='" & EscapeSqlText(mCurrencyCode) & "'"
            End If
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetBankingMethod = CShort(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetBankingMethod", gModuleName, True)
        End Try
    End Function

    Public Function GetFlexiRevFdInMultipleOff(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As Decimal
        Dim SQLString As String
        Dim iClosing As Object
        Try
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' MultipleOfRevFD is read under the alias intgracePeriod. CInt rounds a fractional
                ' value to even before the Decimal result is formed; for example 2.5 returns 2 and
                ' 3.5 returns 4.
                SQLString = "Select nvl(MultipleOfRevFD ,0) as intgracePeriod " & _
                " FROM ACCOUNTTYPE " & _
                " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            Else
                SQLString = "Select isnull(MultipleOfRevFD ,0) as intgracePeriod" & _
                        " FROM ACCOUNTTYPE" & _
                        " where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"
            End If
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetFlexiRevFdInMultipleOff = CInt(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetFlexiRevFdInMultipleOff", gModuleName, True)
        End Try
    End Function

    Public Function isFlexiDepositLive(ByVal dblAcno As Double) As Boolean
        Try
            Dim iCount As Object
            Dim SQLString As String
            ' Counts TD links of the account whose linked deposit has a status other than 9. A
            ' null status fails <> 9 in SQL and is not counted.
            SQLString = "select COUNT(*) from depositmaster d " & _
                        " inner join TDLink t on d.Acno =t.tdlinkaccount" & _
                        " where d.status <> 9 and t.Acno = " & dblAcno

            iCount = ExecuteScalar(SQLString, True)
            If (IsNothing(iCount) OrElse IsDBNull(iCount)) Then iCount = 0
            ' Any count above 0 means at least one live linked deposit, so the result is True.
            If CInt(iCount) = 0 Then Return False

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isFlexiDepositLive", gModuleName, True)
        End Try

    End Function

    Public Function IsActypeFlexi(ByVal intActype As Integer) As Boolean
        Try
            Dim iCount As Object
            Dim SQLString As String

            ' No currency filter; ExecuteScalar uses the first row for the code, and any nonzero
            ' flag gives True.
            SQLString = "select " & GetIsNullForSQL() & "(allowflexi,0) as allowflexi from accounttype where code= " & intActype
            iCount = ExecuteScalar(SQLString, True)
            If (IsNothing(iCount) OrElse IsDBNull(iCount)) Then iCount = 0
            If CInt(iCount) = 0 Then Return False

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsActypeFlexi", gModuleName, True)
        End Try
    End Function
    Public Function GetAlphaCode(ByVal pCode As Short, ByVal pCurrencyCode As String) As String
        Dim resAlphaCode As Object
        Try
            ' The currency is trimmed and uppercased on both sides.
            resAlphaCode = Me.ExecuteScalar("select AlphaCode from AccountType where Code = " & pCode & " AND UPPER(CurrencyCode)='" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "'", True)
            ' Appending "" turns both Nothing (no row) and DBNull into empty text, so a missing
            ' alpha code returns "".
            Return CStr(resAlphaCode & "")
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAlphaCode", gModuleName, True)
        End Try
    End Function

    Public Function IsAgentAllowed(ByVal intAcType As Short, ByVal pCurrencyCode As String) As Boolean
        Dim iCount As Object
        Dim SQLString As String
        Try
            ' Reads DrAllowedAfterInsExpired with exact currency. Only the value 1 gives True; 0,
            ' other values, null or no row give False.
            SQLString = "select " & GetIsNullForSQL() & "(DrAllowedAfterInsExpired,0) as DrAllowedAfterInsExpired " & _
                         " from accounttype where code = " & intAcType & " and currencycode = '" & EscapeSqlText(pCurrencyCode) & "'"
            iCount = ExecuteScalar(SQLString, True)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                Return False
            ElseIf CByte(iCount) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "IsAgentAllowed", gModuleName, True)
        End Try
    End Function

    Public Function IsAcOpeningThorughCAMS(ByVal intAcType As Short, ByVal pCurrencyCode As String) As Boolean
        Dim iCount As Object
        Dim SQLString As String
        Try
            ' Same pattern as IsAgentAllowed for AcOpeningThorughCAMS; only 1 counts as allowed.
            SQLString = "select " & GetIsNullForSQL() & "(AcOpeningThorughCAMS,0) as AcOpeningThorughCAMS from accounttype where code = " & intAcType & " and currencycode = '" & EscapeSqlText(pCurrencyCode) & "'"
            iCount = ExecuteScalar(SQLString, True)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                Return False
            ElseIf CByte(iCount) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "IsAcOpeningThorughCAMS", gModuleName, True)
        End Try
    End Function

    Public Function IsFDRenewalRequestAllowed(ByVal intAcType As Short, ByVal pCurrencyCode As String) As Boolean
        Dim iCount As Object
        Dim SQLString As String
        Try
            ' Same pattern for FDRenewalRequestAllowed; only 1 counts as allowed.
            SQLString = "select " & GetIsNullForSQL() & "(FDRenewalRequestAllowed,0) as FDRenewalRequestAllowed from accounttype where code = " & intAcType & " and currencycode = '" & EscapeSqlText(pCurrencyCode) & "'"
            iCount = ExecuteScalar(SQLString, True)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                Return False
            ElseIf CByte(iCount) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "IsFDRenewalRequestAllowed", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors GetListByBaseType, with the same branch and non-branch paths, but replaces the FD
    ''' scheme-nature filter with an interest-frequency list.
    ''' </summary>
    Public Function GetListByBaseTypeFReqWise(ByVal intBaseType As BaseTypeEnum, Optional ByVal pBranchCode As Long = 0, _
    Optional ByVal pAcType As Integer = 0, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal pWithoutEMI As Boolean = False, Optional ByVal pForIslamic As Boolean = False, Optional ByVal pIntFreq As String = "") As DataTable
        Dim dt As New DataTable
        Try
            Dim SQLString As String
            Dim sqlCurrency As String = String.Empty
            If Not IsNothing(pCurrencyCode) AndAlso pCurrencyCode.Trim.Length > 0 AndAlso Not pCurrencyCode = "" Then
                sqlCurrency = " and UPPER(at.currencycode)='" & EscapeSqlText(pCurrencyCode.ToUpper) & "'"
            End If
            If pBranchCode > 0 Then
                SQLString = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode, at.glaccountnumber,b.closingbalance,at.unitsapplicable from AccountType at,branchglpl b where at.glaccountnumber=b.acno and at.BaseType = " & CInt(intBaseType) & " and b.branchcode=" & pBranchCode
                If intBaseType = BaseTypeEnum.CurrentLoanAccounting Then
                    If pAcType > 0 Then
                        SQLString &= " and at.code=" & pAcType
                    End If
                End If
            Else
                SQLString = "Select at.Code, at.AlphaCode, at.Basetype, at.AccountName , at.schemenature , at.ReceiptIssue,at.currencycode, at.glaccountnumber,0 as closingbalance,at.unitsapplicable,at.isborrowertype,at.borroweractype from AccountType at where at.BaseType = " & CInt(intBaseType)
                If pWithoutEMI Then
                    SQLString = SQLString & " and  at.IntOnEMIBasis = 0 "
                End If
                If pForIslamic Then
                    SQLString = SQLString & " and  " & GetIsNullForSQL() & "(at.Bankingmethod,0) > 0 "
                End If
            End If

            ' pIntFreq is a comma list such as "1,3", which becomes IN(1,3) over InterestFreq with
            ' null read as 0. A blank value adds no filter.
            If Not pIntFreq.Trim = "" Then
                SQLString = SQLString & " and  " & GetIsNullForSQL() & "(at.InterestFreq,0) in(" & ToNumberList(pIntFreq.Trim) & ") "
            End If
            SQLString = SQLString & "" & sqlCurrency & " order by at.code"
            Me.OpenDataTable(SQLString, dt, "GetListByBaseTypeFReqWise", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBaseTypeFReqWise", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetAcTypeAlertParameters(ByVal pAcType As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim SQLStr As New StringBuilder
        Try
            ' Returns all alert parameter rows for the type; the currency is compared exactly, not
            ' uppercased.
            SQLStr.Append(dbHelper.GetSelectQuery("AcTypeAlertParameters") & " Where AcType=" & pAcType & " and CurrencyCode='" & EscapeSqlText(pCurrencyCode) & "'")
            GetAcTypeAlertParameters = OpenDataTable(SQLStr.ToString, "AcTypeAlertParameters", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetAcTypeAlertParameters", gModuleName, True)
        End Try
    End Function

    Public Function SaveAcTypeAlertParameters(ByRef dt As DataTable) As Boolean
        Try
            ' The caller's table, with its added, modified and deleted rows, is written back
            ' through UpdateDataTable.
            Return UpdateDataTable(dt, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "SaveAcTypeAlertParameters", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Copies one type's alert settings to its sibling types inside one transaction. Siblings are
    ''' types with the same base type in the currency, limited to the same scheme nature for
    ''' FixedDeposit. For example, with codes 10, 11 and 12 and source 10 holding two alerts, 11 and
    ''' 12 lose their own alert rows and each gets the two copies.
    ''' </summary>
    Public Function ApplytoAllAcTypes(ByVal pBaseType As Short, ByVal pAcType As Integer, ByVal pSchemeNature As String, ByVal pCurrencyCode As String) As Boolean
        Dim dbTrn As DbTransaction = Nothing
        Dim Res As Boolean
        Dim cn As DbConnection = Nothing
        Dim SQLStr As New StringBuilder
        Try
            cn = cnOpenSP()
            dbTrn = cn.BeginTransaction
            ' The subquery picks the sibling types; the clauses appended after it limit the delete
            ' to the currency and leave the source type's own rows in place.
            SQLStr.Append("Delete from AcTypeAlertParameters  where AcType in (select code from accounttype where basetype=" & pBaseType)
            If pBaseType = BaseTypeEnum.FixedDeposit Then
                SQLStr.Append(" and UPPER(schemenature)='" & EscapeSqlText(pSchemeNature.Trim.ToUpper) & "' ")
            End If
            SQLStr.Append(")")
            SQLStr.Append(" and UPPER(CurrencyCode) = '" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' ")
            SQLStr.Append(" and AcType<>" & pAcType)
            ' The delete runs before the insert on the same connection and transaction, so the
            ' copies never collide with the old sibling rows.
            ExecuteQuery(SQLStr.ToString, cn, dbTrn)

            SQLStr.Remove(0, SQLStr.Length)
            ' The builder is cleared so the insert text starts fresh.
            SQLStr.Length = 0
            SQLStr.Append("insert into AcTypeAlertParameters (AcType,CurrencyCode,AlertCode,IsLive,TrnAmount,MarginDays,LastExecutedUpto,VIPOnly,MinBalance,EmailAlert) ")
            ' Each sibling type (at) is paired with every alert row of the source (ap), so each
            ' sibling receives one copy per source alert under its own code and currency.
            SQLStr.Append(" select at.Code,at.Currencycode,ap.alertcode,ap.islive,ap.trnamount,ap.margindays,ap.LastExecutedUpto,ap.VIPOnly,ap.MinBalance,ap.EmailAlert")
            SQLStr.Append(" from accounttype at, AcTypeAlertParameters ap ")
            SQLStr.Append(" where at.Code <> " & pAcType)
            SQLStr.Append(" and at.BaseType=" & pBaseType & " and UPPER(at.currencycode)='" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' ")
            If pBaseType = BaseTypeEnum.FixedDeposit Then
                SQLStr.Append(" and UPPER(at.schemenature)='" & EscapeSqlText(pSchemeNature.Trim.ToUpper) & "' ")
            End If
            SQLStr.Append(" and ap.AcType=" & pAcType & " and UPPER(at.currencycode)='" & EscapeSqlText(pCurrencyCode.Trim.ToUpper) & "' ")
            ExecuteQuery(SQLStr.ToString, cn, dbTrn)

            Res = True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "ApplytoAllAcTypes", gModuleName, True)
        Finally
            ' The commit happens here, not in the Try, so it runs only after both statements
            ' succeeded. After an exception Res is still False and the transaction is rolled back
            ' before the wrapped error leaves; rollback errors are ignored so they do not hide it.
            If Res AndAlso Not dbTrn Is Nothing Then
                dbTrn.Commit()
            Else
                Try
                    If Not dbTrn Is Nothing Then dbTrn.Rollback()
                Catch
                End Try
            End If
            If Not dbTrn Is Nothing Then dbTrn.Dispose()
            dbTrn = Nothing
            ' The connection opened by cnOpenSP is closed and disposed on every path.
            If Not cn Is Nothing Then
                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
                cn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Customer-type version of ApplytoAllAcTypes: within one transaction, removes the alert rows
    ''' of the other customer types of the base type, then copies the source type's rows to each
    ''' CustomerTypeControl entry of that base type.
    ''' </summary>
    Public Function ApplytoAllCustomerTypes(ByVal pCustBaseType As Short, ByVal pCustType As Integer) As Boolean
        Dim dbTrn As DbTransaction = Nothing
        Dim Res As Boolean
        Dim cn As DbConnection = Nothing
        Dim SQLStr As New StringBuilder
        Try
            cn = cnOpenSP()
            dbTrn = cn.BeginTransaction
            SQLStr.Append("Delete from CustTypeAlertParameters  where CustomerBaseType=" & pCustBaseType & " and CustomerType <> " & pCustType)
            ExecuteQuery(SQLStr.ToString, cn, dbTrn)

            SQLStr.Remove(0, SQLStr.Length)
            SQLStr.Length = 0
            SQLStr.Append("insert into CustTypeAlertParameters (CustomerBaseType,CustomerType,AlertCode,IsLive,TrnAmount,MarginDays,LastExecutedUpto,VIPOnly,MinBalance,EmailAlert) ")
            SQLStr.Append(" select ct.BaseType,ct.CustomerType,cp.AlertCode,cp.IsLive,cp.TrnAmount,cp.MarginDays,cp.LastExecutedUpto,cp.VIPOnly,cp.MinBalance,cp.EmailAlert ")
            SQLStr.Append(" from CustomerTypeControl ct, CustTypeAlertParameters cp ")
            ' Pairs every other customer type of the base type with each source alert row, so each
            ' receives one copy per source alert.
            SQLStr.Append(" where ct.CustomerType <> " & pCustType)
            SQLStr.Append(" and ct.BaseType=" & pCustBaseType)
            SQLStr.Append(" and cp.CustomerBaseType=" & pCustBaseType & " and cp.CustomerType=" & pCustType)
            ExecuteQuery(SQLStr.ToString, cn, dbTrn)

            Res = True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "ApplytoAllCustomerTypes", gModuleName, True)
        Finally
            If Res AndAlso Not dbTrn Is Nothing Then
                dbTrn.Commit()
            Else
                Try
                    If Not dbTrn Is Nothing Then dbTrn.Rollback()
                Catch
                End Try
            End If
            If Not dbTrn Is Nothing Then dbTrn.Dispose()
            dbTrn = Nothing
            If Not cn Is Nothing Then
                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
                cn = Nothing
            End If
        End Try
    End Function

    Public Function GetAcNoAlertParameters(ByVal pAcNo As Long) As DataTable
        Dim SQLStr As New StringBuilder
        Try
            ' Per-account alert parameters keyed by account number.
            SQLStr.Append(dbHelper.GetSelectQuery("AccountAlertParameters") & " Where AcNo=" & pAcNo)
            Return OpenDataTable(SQLStr.ToString, "AccountAlertParameters", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "AccountAlertParameters", gModuleName, True)
        End Try
    End Function

    Public Function GetCustTypeAlertParameters(ByVal pBaseType As Integer, ByVal pCustType As Integer) As DataTable
        Dim SQLStr As New StringBuilder
        Try
            ' Alert parameters for one customer base type and customer type pair.
            SQLStr.Append(dbHelper.GetSelectQuery("CustTypeAlertParameters") & " Where CustomerBaseType=" & pBaseType & " and CustomerType=" & pCustType)
            GetCustTypeAlertParameters = OpenDataTable(SQLStr.ToString, "CustTypeAlertParameters", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetCustTypeAlertParameters", gModuleName, True)
        End Try
    End Function

    Public Function GetCustNoAlertParameters(ByVal pCustNo As Long) As DataTable
        Dim SQLStr As New StringBuilder
        Try
            ' Per-customer alert parameters keyed by CustId.
            SQLStr.Append(dbHelper.GetSelectQuery("CustomerAlertParameters") & " Where CustId=" & pCustNo)
            Return OpenDataTable(SQLStr.ToString, "CustomerAlertParameters", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "CustomerAlertParameters", gModuleName, True)
        End Try
    End Function

    Public Function GetNewAlertParameter(ByVal pAlertType As Integer, ByVal pLangCode As Short) As DataTable
        Dim SQLStr As New StringBuilder
        Try
            ' For a specific alert type, rows in the requested language are returned. For a
            ' nonzero language, the language 0 rows are appended with Union All, so the caller may
            ' get both a localized row and a default row.
            If pAlertType > 0 Then
                SQLStr.Append(dbHelper.GetSelectQuery("alertparametersnew") & " where AlertType=" & pAlertType & " and LangCode=" & pLangCode)
                If Not pLangCode = 0 Then
                    SQLStr.Append(" Union All ")
                    SQLStr.Append(dbHelper.GetSelectQuery("alertparametersnew") & " where AlertType=" & pAlertType & " and LangCode=0")
                End If
            ElseIf Me.DBType = DataBaseTypeEnum.Oracle Then
                SQLStr.Append("Select L1.AlertType,nvl(L2.Descr,L1.Descr) as Descr,nvl(L2.AlertDescr,L1.AlertDescr)  as AlertDescr,case when L2.AlertType is null then L1.MsgType else L2.MsgType end as MsgType  " & _
                                  " From alertparametersnew L1 Left outer join alertparametersnew L2 on L1.AlertType=L2.AlertType and L2.LangCode=" & pLangCode & " where L1.LangCode=0")
            Else
                SQLStr.Append("Select L1.AlertType,IsNull(L2.Descr,L1.Descr) as Descr,IsNull(L2.AlertDescr,L1.AlertDescr)  as AlertDescr,case when L2.AlertType is null then L1.MsgType else L2.MsgType end as MsgType  " & _
                                 " From alertparametersnew L1 Left outer join alertparametersnew L2 on L1.AlertType=L2.AlertType and L2.LangCode=" & pLangCode & " where L1.LangCode=0")
            End If
            GetNewAlertParameter = OpenDataTable(SQLStr.ToString, "alertparametersnew ", True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetNewAlertParameter", gModuleName, True)
        End Try
    End Function

    Public Function GetMaxLimitForMinorCust(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As Decimal
        Dim SQLString As String
        Dim iClosing As Object
        Try
            SQLString = "Select " & GetIsNullForSQL() & "(MaxDepLimitForMinor,0) as intgracePeriod" & _
            " FROM ACCOUNTTYPE where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"

            ' Reads MaxDepLimitForMinor (aliased intgracePeriod) as a Decimal, with null or a
            ' missing row giving 0.
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetMaxLimitForMinorCust = CDec(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetMaxLimitForMinorCust", gModuleName, True)
        End Try
    End Function

    Public Function GetListByBaseTypeForPEL(ByVal intListOpt As myListOptions, ByVal strBaseType As String, ByVal PELType As Short) As DataTable
        Dim SQLString As String = ""
        Dim dt As New DataTable

        Try
            Select Case intListOpt
                Case myListOptions.Code
                    ' Same base-type list as GetListByBaseType, limited to types whose LoanSector
                    ' equals PELType, with null read as 0.
                    SQLString = "Select code from AccountType where basetype in(" & ToNumberList(strBaseType) & ")" & " and " & GetIsNullForSQL() & "(LoanSector,0) = " & PELType
                Case myListOptions.CodeAlphaCode
                    SQLString = "Select Code, AlphaCode, Basetype,CurrencyCode from AccountType where basetype in(" & ToNumberList(strBaseType) & ")" & " and " & GetIsNullForSQL() & "(LoanSector,0) = " & PELType & " order by  Basetype "
            End Select
            dt = Me.OpenDataTable(SQLString, TableName, True)
            GetListByBaseTypeForPEL = dt
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetListByBaseTypeForPEL", gModuleName, True)
        End Try
    End Function
    Public Function GetLoanRepPattern(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As String
        Dim SQLString As String
        Dim iClosing As Object
        Try
            SQLString = "Select " & GetIsNullForSQL() & "(LoanRepPattern,0) as LoanRepPattern" & _
            " FROM ACCOUNTTYPE where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"

            ' A missing row returns "". A null column is already turned into 0 by the null-default
            ' function, so it is returned as the text of that value.
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then Return ""
            GetLoanRepPattern = CStr(iClosing)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetLoanRepPattern", gModuleName, True)
        End Try
    End Function
    Public Function GetCalcIntOnValDate(ByVal intAcType As Integer, ByVal strCurrencyCode As String) As Byte
        Dim SQLString As String
        Dim iClosing As Object
        Try
            SQLString = "Select " & GetIsNullForSQL() & "(CalcIntOnValDate,0) as CalcIntOnValDate" & _
            " FROM ACCOUNTTYPE where CODE =" & intAcType & " and currencycode ='" & EscapeSqlText(strCurrencyCode) & "'"

            ' A missing row or null gives 0, and the Object result is narrowed implicitly to the
            ' Byte return type.
            iClosing = Me.ExecuteScalar(SQLString, True)
            If IsNothing(iClosing) OrElse IsDBNull(iClosing) Then
                iClosing = 0
            End If
            GetCalcIntOnValDate = iClosing
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetCalcIntOnValDate", gModuleName, True)
        End Try
    End Function
End Class
