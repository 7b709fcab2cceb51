' Reads and writes account records for the partial class dAccounts by building SQL text and
' passing it to the inherited helpers OpenDataTable, ExecuteScalar, UpdateDataTable and
' RunSPReturnRS. Each method stands alone, so no call order is needed; they share only the
' inherited TableName, DBType and dbHelper and the imported gModuleName. Several queries pick
' their SQL dialect from DBType or from the null-replacement function name returned by
' GetIsNullForSQL. The directory and excess-balance queries show status descriptions in the
' current UI language, which GetLangId supplies. Every method catches an error, passes it to
' LANVOVEXError with its own name and throws whatever that returns.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.Enums
Imports System.Threading
Imports System.Globalization
Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Returns the table rows for one account number, using the column list from
    ''' dbHelper.GetSelectQuery; an unknown number gives whatever OpenDataTable returns for no rows.
    ''' </summary>
    Public Function GetOnlyAccountsRecord(ByVal pAcno As Long) As DataTable
        Dim strSQL As String
        Dim dt As DataTable

        ' pAcno is a Long, so concatenating it can only add digits and an optional minus sign to
        ' the WHERE clause.
        strSQL = dbHelper.GetSelectQuery(TableName) & " WHERE AcNo = " & pAcno
        Try
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyAccountsRecord", gModuleName, True)
        End Try
        Return dt

    End Function

    ''' <summary>
    ''' Builds the same single-account query as GetOnlyAccountsRecord unless the caller passes its
    ''' own query text.
    ''' </summary>
    Public Function GetRecord(ByVal Acno As Long, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' sQuery is ByRef, so when it arrives empty the built query is written back to the
            ' caller; a non-empty sQuery is run as given and Acno is ignored.
            If sQuery = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE AcNo = " & Acno
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    'Name              : InsertUpdateRecord
    'Arments           : ByRef dt as DataTable
    'Return Type       : Boolean
    'Purpose           : Inserts Or Updates the record
    'Calling Sequence  : 
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' The ByRef table goes to UpdateDataTable, and its Boolean result is returned unchanged.
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts by branch and base type; on SQL Server a stored procedure does the filtering,
    ''' on Oracle the filter is built here, and any other database type gives Nothing.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions, Optional ByVal BranchCode As Integer = 0, Optional ByVal BaseType As Short = 0) As DataTable
        Dim d As DataTable
        Dim sSQL As String
        Try
            ' Each inner array is one parameter in the order name, OleDbType, size, value; the
            ' list option goes as a TinyInt of size 2, branch and base type as Integers of size 4.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                d = RunSPReturnRS("Account_GetList", New Object() {New Object() {"@Option", OleDbType.TinyInt, 2, intListOpt}, New Object() {"@BrCode", OleDbType.Integer, 4, BranchCode}, New Object() {"@AcBaseType", OleDbType.Integer, 4, BaseType}})
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' mlstWithRights returns only BranchCode and Acno; every other option also returns
                ' Name.
                Select Case intListOpt
                    Case Enums.EnumClass.myListOptions.mlstWithRights
                        ' A zero BranchCode means all branches, and a zero BaseType means BaseType
                        ' above 1; for example BranchCode 5 with BaseType 0 gives "where
                        ' BranchCode = 5 and BaseType>1".
                        If BranchCode = 0 Then
                            If BaseType = 0 Then
                                sSQL = "select BranchCode,Acno from Accounts where BaseType>1 order by Acno"
                            Else
                                sSQL = "select BranchCode,Acno from Accounts where BaseType = " & cShort(BaseType) & " order by Acno"
                            End If
                        Else

                            If BaseType = 0 Then
                                sSQL = "select BranchCode,Acno from Accounts where BranchCode = " & BranchCode & " and BaseType>1 order by Acno"
                            Else
                                sSQL = "select BranchCode,Acno from Accounts where BaseType = " & cShort(BaseType) & " and BranchCode = " & BranchCode & " order by Acno"
                            End If
                        End If


                    ' The same four branch and base-type combinations as above, now with Name in
                    ' the column list.
                    Case Else
                        If BaseType = 0 Then
                            If BranchCode = 0 Then
                                sSQL = "select BranchCode,Acno,Name from Accounts where BaseType>1  order by Acno"
                            Else
                                sSQL = "select BranchCode,Acno,Name from Accounts where BranchCode = " & BranchCode & " and BaseType>1 order by Acno"
                            End If
                        Else
                            If BranchCode = 0 Then
                                sSQL = "select BranchCode,Acno,Name from Accounts where BaseType = " & cShort(BaseType) & " order by Acno"
                            Else
                                sSQL = "select BranchCode,Acno,Name from Accounts where BranchCode = " & BranchCode & " and BaseType = " & cShort(BaseType) & " order by Acno"
                            End If
                        End If

                End Select
                ' Reached only on Oracle, where sSQL has been set by one of the four branches of
                ' the chosen case.
                d = OpenDataTable(sSQL, TableName, True)
            Else
                ' Database types other than SQL Server and Oracle get no list at all.
                Return Nothing
            End If
            Return d
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Searches the account directory for an account-type range, one currency and a single status
    ''' code, with an optional name pattern, ordered by account number.
    ''' </summary>
    Public Function GetDirectory(ByRef StartAccountType As Short, ByRef EndAccountType As Short, _
    ByRef SearchName As String, _
      ByRef SearchPosition As Short, ByVal AccountStatus As Short, Optional pCurrency As String = "") As DataTable
        Dim strSQL As StringBuilder
        Dim d As DataTable
        strSQL = New StringBuilder
        Try
            ' The null-replacement function name from GetIsNullForSQL goes in front of
            ' "(balance,0)", so a null balance comes back as 0. The type range is appended inside
            ' the inner join condition, so the later "and" clauses also extend that join.
            strSQL.Append("select Acno, Name, status, " & _
            GetIsNullForSQL() & _
            "(balance,0) balance, LinkAccount,alphacode,currencycode, ast.descr,DepositNumber" & _
              " from accountdirectory ad Inner Join AccountStatus ast on ad.status = ast.code and actype between " & StartAccountType & " and " & EndAccountType)
            ' The currency filter is always added. The code is trimmed, upper-cased and has single
            ' quotes doubled before it is placed inside the quoted literal.
            strSQL.Append(" and UPPER(currencycode) = '" & pCurrency.ToUpper.Trim.Replace("'", "''") & "' ")

            ' 999 is the value that turns the status filter off; any other value must match status
            ' exactly.
            If AccountStatus <> 999 Then 'Need to Show all Accounts
                strSQL.Append(" and status = " & AccountStatus)
            End If

            ' An empty name or a SearchPosition of 0 adds no name filter.
            If SearchName = "" Or SearchPosition = 0 Then 'applies to all
            Else
                ' Position 1 matches names starting with the text, 2 names ending with it, and 3
                ' names containing it; for example "ab" with 1 gives like 'AB%'. Any other
                ' position adds no filter.
                Select Case SearchPosition
                    Case 1
                        strSQL.Append(" and UPPER(name) like '" & Trim(SearchName).ToUpper.Replace("'", "''") & "%'")
                    Case 2
                        strSQL.Append(" and UPPER(name) like '%" & Trim(SearchName).ToUpper.Replace("'", "''") & "'")
                    Case 3
                        strSQL.Append(" and UPPER(name) like '%" & Trim(SearchName).ToUpper.Replace("'", "''") & "%'")
                End Select
            End If
            strSQL.Append(" order by acno")
            d = OpenDataTable(strSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectory", gModuleName, True)
        Finally
            ' Empties and releases the builder whether the query succeeded or failed; on failure
            ' the Catch has already thrown, so d is not returned.
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
        Return d
    End Function

    ''' <summary>
    ''' Returns the culture name of the current thread's UI culture, for example "en-US"; callers
    ''' trim and upper-case it before comparing it with LangId columns.
    ''' </summary>
    Protected Function GetLangId() As String
        Dim mCulture As String = ""
        Dim mCultureInfo As String = String.Empty
        Dim ci As CultureInfo = Thread.CurrentThread.CurrentUICulture
        mCulture = ci.TextInfo.CultureName
        Return mCulture
    End Function
    ''' <summary>
    ''' Directory search with a list of status codes, optional branch filter and two term-deposit
    ''' modes. TDBASETYPE switches from the directory view to deposit rows of base type 6, and
    ''' blnTDCombine then folds all deposits of an account into one row.
    ''' </summary>
    Public Function GetDirectory(ByRef StartAccountType As Short, ByRef EndAccountType As Short, _
    ByRef SearchName As String, _
      ByRef SearchPosition As Short, ByRef AccountStatus() As Short, Optional pCurrency As String = "", Optional TDBASETYPE As Boolean = False, Optional blnTDCombine As Boolean = False, Optional branchCode As Integer = 0) As DataTable
        Dim strSQL As StringBuilder
        Dim d As DataTable
        Dim mLangID As String
        strSQL = New StringBuilder
        Try
            ' Concatenating with an empty string turns a Nothing culture name into an empty
            ' string, so Trim and ToUpper are never called on Nothing.
            mLangID = String.Concat(GetLangId(), "").Trim.ToUpper
            ' A range of 0 to 0 is treated as no selection and returns a new DataTable with no
            ' columns, without querying the database.
            If StartAccountType = 0 And EndAccountType = 0 Then
                'nothing..
                d = New DataTable
                Return d
            End If

            ' A reversed range could match nothing in "between", so it returns the same empty
            ' table without a query.
            If EndAccountType < StartAccountType Then
                'nothing..
                d = New DataTable
                Return d
            End If
            Dim strStatus() As String
            Dim i As Integer
            ' The status subquery takes each English (EN-US) status row and left-joins the row in
            ' the current UI language, so descr uses the local text and falls back to English when
            ' none exists.
            If Not TDBASETYPE Then
                strSQL.Append("select Acno, Name, status," & _
                    GetIsNullForSQL() & _
                    "(balance,0) balance, LinkAccount,alphacode,currencycode, ast.descr,DepositNumber,BalanceVisibleLevel" & _
                      " from accountdirectory ad Inner Join (select a1.Code," & GetIsNullForSQL() & _
                      "(a2.Descr,a1.descr) as descr from AccountStatus a1 left outer join AccountStatus a2 on a1.code=a2.code " & _
                      "and UPPER(a2.LangId)='" & mLangID & "' where UPPER(a1.LangId)='EN-US') ast on ad.status = ast.code and actype between " & StartAccountType & " and " & EndAccountType)
                strSQL.Append(" and UPPER(ad.currencycode) = '" & pCurrency.ToUpper.Trim.Replace("'", "''") & "' ")


            ElseIf Not blnTDCombine Then
                ' One row per live deposit. Balance is DepositAmount - PartWithdrawal +
                ' InterestAmount - PartwithdrawalDue - InterestPaid + PartwithdrawalPaid -
                ' CummulativeTax + PartwithdrawalTax + ExcessInterest - PenalAmount, each null
                ' taken as 0; for example 1000 deposit, 50 interest, 20 interest paid and 5 tax
                ' give 1025.
                strSQL.Append("select ad.Acno, ad.Name, dm.status, " & _
                GetIsNullForSQL() & _
                "(dm.DepositAmount, 0) - " & _
                GetIsNullForSQL() & _
                "(dm.PartWithdrawal, 0) + " & _
                GetIsNullForSQL() & _
                "(dm.InterestAmount, 0) - " & _
                GetIsNullForSQL() & _
                "(dm.PartwithdrawalDue, 0) - " & _
                GetIsNullForSQL() & _
                "(dm.InterestPaid, 0) + " & _
                GetIsNullForSQL() & _
                "(dm.PartwithdrawalPaid, 0) - " & _
                GetIsNullForSQL() & _
                "(dm.CummulativeTax, 0) + " & _
                GetIsNullForSQL() & _
                "(dm.PartwithdrawalTax, 0) + " & _
                GetIsNullForSQL() & _
                "(dm.ExcessInterest, 0) - " & _
                GetIsNullForSQL() & _
                "(dm.PenalAmount,0) as Balance , " & _
                " at.alphacode,at.currencycode, case when " & GetIsNullForSQL() & "(dm.Status,0)= 9 then 'CLOSED' else 'OPERATIVE' end as descr,dm.DepositNumber,ad.BalanceVisibleLevel " & _
                " from Accounts ad, (select a1.Code," & GetIsNullForSQL() & _
                      "(a2.Descr,a1.descr) as descr from AccountStatus a1 left outer join AccountStatus a2 on a1.code=a2.code " & _
                      "and UPPER(a2.LangId)='" & mLangID & "' where a1.LangId='EN-US') ast,depositmaster dm," & _
                       " AccountType at " & _
                      " where ad.basetype=6 and ad.actype=at.code and ad.currencycode=at.currencycode and ad.status = ast.code and dm.Acno=ad.Acno " & _
                      " and UPPER(ad.currencycode) = '" & pCurrency.ToUpper.Trim.Replace("'", "''") & "' and ad.actype between " & StartAccountType & " and " & EndAccountType & _
                      " and dm.status<>9 ")


            Else
                ' One row per account. Balance sums the same deposit expression over that
                ' account's deposits whose status is not 9, and NoOfDeposits counts those
                ' deposits. This branch returns NoOfDeposits and ad.status in place of
                ' DepositNumber and dm.status.
                strSQL.Append("select ad.Acno, ad.Name, ad.status, " & _
                "(Select sum(" & GetIsNullForSQL() & _
                "(DepositAmount, 0) - " & _
                GetIsNullForSQL() & _
                "(PartWithdrawal, 0) + " & _
                GetIsNullForSQL() & _
                "(InterestAmount, 0) - " & _
                GetIsNullForSQL() & _
                "(PartwithdrawalDue, 0) - " & _
                GetIsNullForSQL() & _
                "(InterestPaid, 0) + " & _
                GetIsNullForSQL() & _
                "(PartwithdrawalPaid, 0) - " & _
                GetIsNullForSQL() & _
                "(CummulativeTax, 0) + " & _
                GetIsNullForSQL() & _
                "(PartwithdrawalTax, 0) + " & _
                GetIsNullForSQL() & _
                "(ExcessInterest, 0) - " & _
                GetIsNullForSQL() & _
                "(PenalAmount,0)) from DepositMaster where status<>9 and acno=ad.acno) as Balance , " & _
                " at.alphacode,ad.currencycode, ast.descr, (Select count(depositnumber) from DepositMaster dm where status<>9 and acno=ad.acno) NoOfDeposits,ad.BalanceVisibleLevel " & _
                " from Accounts ad, (select a1.Code," & GetIsNullForSQL() & _
                      "(a2.Descr,a1.descr) as descr from AccountStatus a1 left outer join AccountStatus a2 on a1.code=a2.code " & _
                      "and UPPER(a2.LangId)='" & mLangID & "' where a1.LangId='EN-US') " & _
                      " ast, AccountType at " & _
                      " where ad.basetype=6 and ad.actype=at.code and ad.currencycode=at.currencycode and ad.status = ast.code " & _
                      " and UPPER(ad.currencycode) = '" & pCurrency.ToUpper.Trim.Replace("'", "''") & "' and ad.actype between " & StartAccountType & " and " & EndAccountType & " ")


            End If

            ' A branch code of 0 or less adds no branch filter.
            If branchCode > 0 Then
                strSQL.Append(" and ad.branchcode=" & branchCode)
            End If
            ' A Nothing or empty status array adds no status filter. With TDBASETYPE set and
            ' blnTDCombine not set, the list is applied to dm.status rather than the account status.
            If AccountStatus IsNot Nothing AndAlso AccountStatus.Length > 0 Then
                ' Each status value is turned into text so the list can be joined with commas into
                ' an IN clause; for example {1, 3} gives "in(1,3)".
                ReDim strStatus(AccountStatus.GetUpperBound(0))
                For i = 0 To AccountStatus.GetUpperBound(0)
                    strStatus(i) = AccountStatus(i).ToString
                Next
                If Not TDBASETYPE Then
                    strSQL.Append(" and status in(" & String.Join(",", strStatus) & ")")
                ElseIf blnTDCombine Then
                    strSQL.Append(" and ad.status in(" & String.Join(",", strStatus) & ")")
                Else

                    strSQL.Append(" and dm.status in(" & String.Join(",", strStatus) & ")")
                End If

            End If
            ' Same name matching as the single-status GetDirectory, but on ad.name; an empty name
            ' or a position outside 1 to 3 adds no filter.
            If SearchName = "" Or SearchPosition = 0 Then 'applies to all
            Else
                Select Case SearchPosition
                    Case 1
                        strSQL.Append(" and UPPER(ad.name) like '" & Trim(SearchName).ToUpper.Replace("'", "''") & "%'")
                    Case 2
                        strSQL.Append(" and UPPER(ad.name) like '%" & Trim(SearchName).ToUpper.Replace("'", "''") & "'")
                    Case 3
                        strSQL.Append(" and UPPER(ad.name) like '%" & Trim(SearchName).ToUpper.Replace("'", "''") & "%'")
                End Select
            End If
            ' All three query shapes alias the account table as ad, so this ordering is valid
            ' whichever branch built the query.
            strSQL.Append(" order by ad.acno")
            d = OpenDataTable(strSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectory", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
        Return d
    End Function


    'Name              : ExcessBalanceList
    'Arguments         : ByVal Branchcode as int
    'Return Type       : DataTable
    'Purpose           : All the excess balance accounts
    'Calling Sequence  : 
    Public Function ExcessBalanceList(ByVal iBranchCode As Integer, ByVal iAccountType As Short, Optional ByVal mCurrencyCode As String = "", Optional ByVal pZeroBal As Integer = 0, Optional ByVal pNPA As Integer = 0) As DataTable
        ' Lists accounts of one branch with their net balance (ClearBalance + PendingClg +
        ' DraftClg + accumulatedint, nulls as 0) together with Wfund, FreezingAmount and
        ' drawingpower.
        Dim strSQL As New StringBuilder
        Dim d As DataTable
        Dim mLangID As String = ""
        Dim mIsNull As String = GetIsNullForSQL()
        Try
            mLangID = GetLangId()
            ' The Oracle query uses nvl and returns no status column; the other query uses isnull
            ' and adds the localized status description as "status", so callers get different
            ' columns by database type.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL.Append("SELECT gb.Acno, c.Name, (nvl(gb.ClearBalance,0) + nvl(gb.PendingClg,0) + nvl(gb.DraftClg,0) + nvl(gb.accumulatedint,0)) as NetBalance, nvl(gb.Wfund,0) as Wfund , " & _
                              "nvl(gb.FreezingAmount,0) as FreezingAmount, nvl(gb.drawingpower,0) as drawingpower" & _
                                " FROM GroupBalancesAccountMaster gb ,Customer c ,Accountmaster a,Accounts ac" & _
                                " left outer join (select c1.code," & GetIsNullForSQL() & _
                                "(c2.descr,c1.descr) as descr from AccountStatus c1 left outer join " & _
                                "AccountStatus c2 on c1.code=c2.code and UPPER(c2.LangId)='" & String.Concat(mLangID, "").Trim.ToUpper & "' where UPPER(c1.LangId)='EN-US') act on ac.status = act.code" & _
                                " where gb.CustomerNumber = c.Code " & _
                                " and ac.acno = gb.acno and ac.acno = a.acno  " & _
                                " and gb.branchcode = " & iBranchCode)

            Else
                ' The status description comes from the same English-with-local-fallback subquery
                ' used by GetDirectory, through a left outer join, so accounts without a matching
                ' status row still appear.
                strSQL.Append("SELECT gb.Acno, c.Name, (isnull(gb.ClearBalance,0) + isnull(gb.PendingClg,0) + isnull(gb.DraftClg,0) + isnull(gb.accumulatedint,0)) as NetBalance, isnull(gb.Wfund,0) as Wfund , " & _
                                "isnull(gb.FreezingAmount,0) as FreezingAmount, isnull(gb.drawingpower,0) as drawingpower,act.descr as status " & _
                                " FROM GroupBalancesAccountMaster gb INNER JOIN Customer c  ON gb.CustomerNumber = c.Code,Accountmaster a,Accounts ac " & _
                                " left outer join (select c1.code," & GetIsNullForSQL() & _
                                "(c2.descr,c1.descr) as descr from AccountStatus c1 left outer join " & _
                                "AccountStatus c2 on c1.code=c2.code and UPPER(c2.LangId)='" & String.Concat(mLangID, "").Trim.ToUpper & "' where UPPER(c1.LangId)='EN-US') act on ac.status = act.code " & _
                                " where ac.acno = gb.acno and ac.acno = a.acno " & _
                                " and  gb.branchcode = " & iBranchCode)

            End If

            ' With pNPA 0, accounts whose Accountmaster InterestIndDr is 2 are left out; any other
            ' value keeps them.
            If pNPA = 0 Then
                strSQL.Append(" and gb.Acno = a.acno  and a.InterestIndDr <> 2")
            Else
                strSQL.Append(" and gb.Acno = a.acno  ")
            End If
            If mCurrencyCode <> "" Then
                strSQL.Append(" and UPPER(gb.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' ")
            End If
            ' A specific account type filters on actype; a type of 0 instead excludes base types
            ' 1, 5 and 6.
            If iAccountType <> 0 Then
                strSQL.Append(" and gb.actype = " & iAccountType)
            Else
                ' This clause is added only when no account type was given.
                strSQL.Append(" and gb.baseType not in (1,5,6)")
            End If

            ' With pZeroBal 0, accounts whose net balance sums to zero are dropped; for example
            ' ClearBalance 100 and PendingClg -100 with the other parts null give 0 and are
            ' excluded.
            If pZeroBal = 0 Then
                strSQL.Append(" and (" & mIsNull & "(gb.ClearBalance,0) + " & mIsNull & "(gb.PendingClg,0) + " & mIsNull & "(gb.DraftClg,0) + " & mIsNull & "(gb.accumulatedint,0)) <> 0 ")
            End If
            strSQL.Append(" order by gb.acno ")
            d = OpenDataTable(strSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExcessBalanceList", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
        Return d
    End Function

    ''' <summary>
    ''' Same excess-balance list as ExcessBalanceList, but the status table is joined directly on
    ''' the current UI language, and actype 1, 5 and 6 are always excluded.
    ''' </summary>
    Public Function ExcessBalanceListQuery(ByVal iBranchCode As Integer, ByVal iAccountType As Short, Optional ByVal mCurrencyCode As String = "", Optional ByVal pZeroBal As Integer = 0, Optional ByVal pNPA As Integer = 0) As DataTable
        Dim strSQL As New StringBuilder
        Dim d As DataTable
        Dim mLangID As String = ""
        Dim mIsNull As String = GetIsNullForSQL()
        Try
            mLangID = GetLangId()
            ' AccountStatus is an inner join filtered by the current language, so accounts with no
            ' status row in that language are not returned.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL.Append("SELECT gb.Acno, c.Name, (nvl(gb.ClearBalance,0) + nvl(gb.PendingClg,0) + nvl(gb.DraftClg,0) + nvl(gb.accumulatedint,0)) as NetBalance, nvl(gb.Wfund,0) as Wfund , " & _
                              "nvl(gb.FreezingAmount,0) as FreezingAmount, nvl(gb.drawingpower,0) as drawingpower " & _
                                " FROM GroupBalancesAccountMaster gb ,Customer c ,Accountmaster a , Accounts ac, AccountStatus  act " & _
                                 " where gb.CustomerNumber = c.Code" & _
                                     " and ac.acno = gb.acno and ac.acno = a.acno and ac.status = act.code and UPPER(act.langId) = '" & mLangID.ToUpper.Trim & "' and gb.branchcode = " & iBranchCode & " and gb.actype not in (1,5,6)")

            Else
                strSQL.Append("SELECT gb.Acno, c.Name, (isnull(gb.ClearBalance,0) + isnull(gb.PendingClg,0) + isnull(gb.DraftClg,0) + isnull(gb.accumulatedint,0)) as NetBalance, isnull(gb.Wfund,0) as Wfund , " & _
                                "isnull(gb.FreezingAmount,0) as FreezingAmount, isnull(gb.drawingpower,0) as drawingpower ,act.descr as status " & _
                                " FROM GroupBalancesAccountMaster gb INNER JOIN Customer c  ON gb.CustomerNumber = c.Code,Accountmaster a,Accounts ac, AccountStatus  act " & _
                                " where ac.acno = gb.acno and ac.acno = a.acno and ac.status = act.code and UPPER(act.langId) = '" & mLangID.ToUpper.Trim & "' and  gb.branchcode = " & iBranchCode & " and gb.actype not in (1,5,6)")

            End If
            ' A non-zero account type adds an exact actype match on top of the fixed exclusion of
            ' types 1, 5 and 6.
            If iAccountType <> 0 Then
                strSQL.Append(" and gb.actype = " & iAccountType)
            End If
            If pNPA = 0 Then
                strSQL.Append(" and gb.Acno = a.acno  and a.InterestIndDr <> 2")
            Else
                strSQL.Append(" and gb.Acno = a.acno  ")
            End If
            If mCurrencyCode <> "" Then
                strSQL.Append(" and UPPER(gb.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' ")
            End If
            ' As in ExcessBalanceList, pZeroBal 0 removes accounts whose four balance parts sum to
            ' zero.
            If pZeroBal = 0 Then
                strSQL.Append(" and (" & mIsNull & "(gb.ClearBalance,0) + " & mIsNull & "(gb.PendingClg,0) + " & mIsNull & "(gb.DraftClg,0) + " & mIsNull & "(gb.accumulatedint,0)) <> 0 ")
            End If
            strSQL.Append(" order by gb.acno ")
            d = OpenDataTable(strSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExcessBalanceListQuery", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
        Return d
    End Function

    ''' <summary>
    ''' Looks for an account of this customer, type and branch whose status is not 9, returning True
    ''' when ExecuteScalar yields a positive account number.
    ''' </summary>
    Public Function CheckAccountForSameCustomerAndAccountType(ByVal CustomerNumber As Integer, ByVal AccountType As Short, ByVal BranchCode As Integer) As Boolean
        Dim oRes
        Try
            ' ExecuteScalar gives a single value, so only one matching account number is looked at
            ' even when several match.
            oRes = ExecuteScalar("select acno from accounts where customernumber = " & CustomerNumber & " and actype = " & AccountType & " and branchcode = " & BranchCode & " and status <> 9", True)
            ' Nothing or DBNull become 0 so the numeric comparison below can run on the late-bound
            ' Object.
            If oRes Is Nothing OrElse IsDBNull(oRes) Then
                oRes = 0
            End If
            ' When the value is 0 or less, control reaches the end of the function and the Boolean
            ' default False is returned.
            If oRes > 0 Then
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAccountForSameCustomerAndAccountType", gModuleName, True)
        Finally
            oRes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of one account, or an empty string when no row matches.
    ''' </summary>
    Public Function GetOnlyAcName(ByVal dblAcNo As Double, Optional ByRef blnFound As Boolean = False) As String
        Dim dt As New DataTable
        Try
            ' The Double account number is turned into text by plain concatenation before it goes
            ' into the WHERE clause.
            dt = OpenDataTable("select name from accounts where acno=" & dblAcNo, TableName, True)
            ' blnFound is only ever set to True here; when no row matches it keeps the value the
            ' caller passed in.
            If dt.Rows.Count <> 0 Then
                blnFound = True
                Return dt.Rows(0)("Name").ToString
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyAcName", gModuleName, True)
        Finally
            ' The return value is read before Finally runs, so clearing and disposing the table
            ' here does not affect the returned name.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists a customer's accounts where processover is 1 and status is not 9, ordered by opening
    ''' date.
    ''' </summary>
    Public Function GetListByCustomerID(ByVal lngCustID As Integer, Optional ByVal pBrCode As Integer = 0) As DataTable
        Dim sSQL As String
        Dim dt As DataTable
        Try
            ' A branch code of 0 means all branches; any other value restricts the list to that
            ' branch.
            If pBrCode = 0 Then
                sSQL = dbHelper.GetSelectQuery("accounts") & " where customernumber=" & lngCustID & " and processover=1 and status <> 9 order by openingdate"
            Else
                sSQL = dbHelper.GetSelectQuery("accounts") & " where customernumber=" & lngCustID & " and processover=1 and BranchCode = " & pBrCode & " and status <> 9 order by openingdate"
            End If
            dt = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustomerID", gModuleName, True)
        End Try
        Return dt
    End Function
End Class
