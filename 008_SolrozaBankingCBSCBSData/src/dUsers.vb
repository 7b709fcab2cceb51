' Reads and writes rows in the Users table and its neighbours: password history, cashier teller
' accounts, account access rights, internet banking activation entries and disable history. Each
' method builds SQL text, switches syntax on the inherited DBType (SQL Server versus Oracle: TOP
' versus ROWNUM, GetDate versus sysdate, + versus ||, sequences for keys), and runs it through
' inherited helpers such as OpenDataTable, ExecuteScalar, ExecuteQuery and UpdateDataTable.
' Inserts usually open an empty schema table with a "where 1=2" query, add a row and save it.
' Several flows span calls: UpdateLoginDetails and UpdateLogoutDetails maintain the LogIn, LogOut
' and LoggedIn columns that DisableInActiveUsers, GetUserTrList, GetWorkingHoursAlert and
' GetTellerListForHeadCashier later filter on. Errors are wrapped by basGen.LANVOVEXError and
' rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.LANVOVEX.Utils
Imports System.Globalization

Imports System.Text

''' <summary>
''' Apart from the private shared SqlText helper, every member is a public instance method, so a
''' caller creates a dUsers object and the inherited DBType of that object picks the SQL dialect on
''' each call.
''' </summary>
Public Class dUsers
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    ''' <summary>
    ''' Passed as the module argument to basGen.LANVOVEXError in most Catch blocks, so wrapped
    ''' exceptions name this class alongside the method label given.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dUsers"
    ''' <summary>
    ''' Used as the result table name for OpenDataTable and as the key for dbHelper.GetFieldNames
    ''' when the full Users column list is needed.
    ''' </summary>
    Private Const TableName As String = "Users"
    ''' <summary>
    ''' Selects which columns GetUserName_AlphaCode reads: 1 for name only, 2 for alpha code only, 3
    ''' for both.
    ''' </summary>
    Public Enum UserFetchOpt As Short
        pFetchName = 1
        pFetchAlphaCode = 2
        pFetchBoth = 3
    End Enum

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s; a Nothing input is returned unchanged, and concatenating Nothing into a string in VB
    ''' yields an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then
            Return pValue
        End If
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Resolves a user's alpha code to its numeric Code through the ByRef UserId; returns True only
    ''' when a matching row exists, and takes the first row if more than one matches.
    ''' </summary>
    Public Function Find(ByVal UserAlpha As String, ByRef UserId As Integer) As Boolean
        Dim sSQL As String
        Dim rs As New DataTable
        Const rName As String = "Users"

        Try
            ' Leading and trailing blanks are removed first, so "  ab1 " and "ab1" look up the
            ' same user and an all-blank input takes the early exit below.
            UserAlpha = Trim(UserAlpha)

            ' A blank code does not query the database; it forces UserId to 0 and returns False.
            If UserAlpha = "" Then
                UserId = 0
                Find = False
                Exit Function
            End If
            ' On SQL Server the comparison is left to the column's collation; on Oracle both sides
            ' are upper-cased so the match ignores case.
            If (DBType = DataBaseTypeEnum.SQLServer) Then
                sSQL = "Select Code, alphacode from Users where Alphacode = '" & SqlText(UserAlpha) & "'"
            Else
                sSQL = "Select Code, alphacode from Users where Upper(Alphacode) = '" & SqlText(UCase(UserAlpha)) & "'"
            End If
            rs = OpenDataTable(sSQL, rName)

            ' With no matching row, neither UserId nor the return value is assigned here, so the
            ' function returns its default False.
            If rs.Rows.Count > 0 Then
                UserId = rs.Rows(0)("Code")
                Find = True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Find", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the Users row for one numeric code with every column dbHelper lists for the table;
    ''' when sQuery is supplied, that text is run as the whole query instead and UserId is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal UserId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQL As String
        Dim rs As DataTable
        Dim rName As String


        Try
            rName = TableName
            ' IsNothing distinguishes the omitted optional argument from a supplied query; an
            ' empty string still counts as supplied.
            If IsNothing(sQuery) Then
                sSQL = "select " & _
                        dbHelper.GetFieldNames(rName) & _
                        " from Users where code = " & UserId

            Else
                sSQL = sQuery
            End If
            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, Reflection.MethodInfo.GetCurrentMethod.Name, gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same column list as GetRecord but keyed on the alpha code; the input is trimmed and
    ''' quote-escaped, and the match is exact rather than upper-cased.
    ''' </summary>
    Public Function GetRecordbyAlphacode(ByVal strAlphacode As String) As DataTable
        Dim sSQL As String
        Dim rs As DataTable
        Dim rName As String

        Try
            rName = TableName
            sSQL = "select " & _
                  dbHelper.GetFieldNames(rName) & _
                  " from Users where alphacode = '" & SqlText(strAlphacode.Trim) & "'"

            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns a one-row table holding the name, the alpha code or both for a user code, depending
    ''' on pFetchOpt; with no match the table is empty.
    ''' </summary>
    Public Function GetUserName_AlphaCode(ByVal UserId As Integer, ByVal pFetchOpt As UserFetchOpt) As DataTable
        Dim sSQL As String
        Dim rName As String = "UserName_Alpha"
        Try
            If pFetchOpt = UserFetchOpt.pFetchName Then
                sSQL = "select name from users where code = " & UserId
            ElseIf pFetchOpt = UserFetchOpt.pFetchAlphaCode Then
                sSQL = "select alphacode from users where code = " & UserId
            ElseIf pFetchOpt = UserFetchOpt.pFetchBoth Then
                sSQL = "select name,alphacode from users where code = " & UserId
            End If
            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUserName_AlphaCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the Code of the first user in the branch whose indicator is 99, or 0 when there is
    ''' none, because the function result is only assigned inside the row check.
    ''' </summary>
    Public Function GetBranchAdminUserID(ByVal pBranchCode As Integer) As Integer
        Dim sSQL As String
        Dim rs As New DataTable
        Const rName As String = "Users"

        Try


            sSQL = "select code from Users where branchcode=" & pBranchCode & " and indicator=99"
            rs = OpenDataTable(sSQL, rName)

            ' More than one such row is possible; only the first returned row is used and no order
            ' is imposed.
            If rs.Rows.Count > 0 Then
                GetBranchAdminUserID = rs.Rows(0)("Code")
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBranchAdminUserID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves a Users DataTable after giving each newly added row a fresh Code from the UserCode
    ''' running number; rows in other states keep their Code. The table is ByRef, so the caller sees
    ''' the assigned codes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim lResult As Double
        Dim rnd As New dRunningNumbers
        Try

            Dim i As Int16
            For i = 0 To rs.Rows.Count - 1
                ' Only Added rows consume a number, e.g. two added rows and one modified row cause
                ' exactly two NextNumber calls before the save.
                If rs.Rows(i).RowState = DataRowState.Added Then
                    lResult = rnd.NextNumber(RunningNumbersEnum.UserCode)
                    rs.Rows(i).Item("Code") = lResult
                End If
            Next
            rnd = Nothing

            ' The codes must be in place before UpdateDataTable runs, since the save writes
            ' whatever Code each row holds at that moment.
            InsertUpdateRecord = UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns Code and Name of users, optionally narrowed to names starting with Name and to one
    ''' Branch; Branch 0 means all branches, and the dialect decides both the filters and the
    ''' ordering.
    ''' </summary>
    Public Function ListByName(Optional ByVal Name As String = "", Optional ByVal Branch As Integer = 0) As DataTable

        Dim sSQL As String = ""
        Const rName As String = "Users"

        Try

            ' The SQL Server queries exclude indicator 99 rows, while the Oracle queries below
            ' apply no indicator filter and right-trim Code and Name.
            If (DBType = DataBaseTypeEnum.SQLServer) Then
                If Name = "" Then
                    If Branch = 0 Then
                        sSQL = "select Code,Name from Users where indicator<>99 order by branchcode,code"
                    Else
                        sSQL = "select Code, Name from Users where BranchCode = " & Branch & " and indicator<>99 order by code"
                    End If

                Else
                    If Branch = 0 Then
                        ' The name is a prefix match: "Ra" becomes LIKE 'Ra%' and matches any name
                        ' beginning with those letters; the case rule is that of the server's
                        ' collation.
                        sSQL = " select Code,Name from Users where indicator<>99" & " and Name like '" & SqlText(Name) & "%' Order By Branchcode,Code"
                    Else
                        sSQL = " select Code, Name from Users where indicator<>99" & " and Name like '" & SqlText(Name) & "%' and Branchcode=" & Branch & " Order By Code"
                    End If
                End If
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' An empty Name means no name filter; with Branch also 0, the Oracle list covers
                ' all users ordered by branch and then code.
                If Name = "" Then
                    If Branch = 0 Then
                        sSQL = "select rtrim(Code) as Code, rtrim(Name) as Name  from Users Order by branchcode,code"
                    Else
                        sSQL = "select rtrim(Code) as Code, rtrim(Name) as Name from Users where BranchCode = " & Branch & " order by code"
                    End If

                Else
                    If Branch = 0 Then
                        ' Both sides are upper-cased, so on Oracle the prefix match ignores case.
                        sSQL = " select rtrim(Code) as Code, rtrim(Name) as Name  from Users " & _
                         "where UPPER(Name) like UPPER('" & SqlText(Name) & "%') order by code"
                    Else
                        sSQL = " select rtrim(Code) as Code, rtrim(Name) as Name  from Users" & _
                         " where UPPER(Name) like UPPER('" & SqlText(Name) & "%') and Branchcode=" & Branch & " order by code"
                    End If

                End If
            End If


            'Create a populated data table
            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ListByName", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Lists the users of one branch other than the given user code, using the column list dbHelper
    ''' returns for "UserTransferMst".
    ''' </summary>
    Public Function GetListUser(ByVal users As Integer, ByVal pBranchCode As Integer) As DataTable

        Dim sSQL As String
        Const rname As String = TableName
        Try
            sSQL = "select " & _
                    dbHelper.GetFieldNames("UserTransferMst") & _
                    " from Users where code <> " & users & " " & _
                    " and BranchCode = " & pBranchCode & " "

            Return OpenDataTable(sSQL, rname)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListUser", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks whether an alpha code is already taken, ignoring case; on a match HolderName receives
    ''' the existing user's name and True is returned, otherwise the function falls through to
    ''' False.
    ''' </summary>
    Public Function CheckDuplicate(ByVal UserInitial As String, ByRef HolderName As String) As Boolean
        Dim sSQL As String
        Dim rs As New DataTable
        Const rName As String = "Users"
        Try

            sSQL = "SELECT Name FROM Users WHERE UPPER(AlphaCode)='" & SqlText(UserInitial.ToUpper) & "'"

            rs = OpenDataTable(sSQL, rName)
            If rs.Rows.Count > 0 Then
                HolderName = rs.Rows(0)("Name")
                Return True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a list of authorised users with indicator other than 99, then narrows it by branch,
    ''' deleted and disabled flags and an optional raw condition before choosing the order.
    ''' </summary>
    Public Function GetList(ByVal LstOrder As spOrder, ByVal blnInclDeletedUsers As Boolean, ByVal blnInclDisabledUsers As Boolean, Optional ByRef lgBranchId As Object = Nothing, Optional ByVal iCond As String = "") As DataTable
        Dim sSQL As String
        Try

            sSQL = "select code,alphacode,name from Users" & " where authorised=1 and indicator<>99 "
            ' An omitted branch argument means no branch filter; Val converts whatever object is
            ' passed, and the value 9999 also skips the filter.
            If Not IsNothing(lgBranchId) Then
                If Val(lgBranchId) <> 9999 Then
                    sSQL = sSQL & " and branchcode=" & Val(lgBranchId)
                End If
            End If


            ' Excluding deleted users is done by dropping indicator 9 rows.
            If blnInclDeletedUsers = False Then
                sSQL = sSQL & " and indicator<>9 "
            End If
            ' A disabled value of null counts the same as 0, so users whose column was never set
            ' stay in the list.
            If blnInclDisabledUsers = False Then
                sSQL = sSQL & " and (disabled is null or disabled=0)"
            End If
            ' iCond is appended as is, directly after the other conditions and before ORDER BY, so
            ' it has to begin with a space and a conjunction such as " and name like 'A%'".
            If iCond <> "" Then
                sSQL &= iCond
            End If

            ' Any spOrder value other than Code or AlphaCode leaves the query unordered.
            If LstOrder = spOrder.Code Then
                sSQL = sSQL & " order by code"
            ElseIf LstOrder = spOrder.AlphaCode Then
                sSQL = sSQL & " order by alphacode"
            End If


            Return OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of the authorised, enabled users with indicator other than 9 and 99
    ''' whose branch lies in the same region as intBranchId, ordered by alpha code.
    ''' </summary>
    Public Function GetListByRegion(ByVal intBranchId As Integer) As DataTable
        Dim sSQL As String
        Try

            sSQL = "select * from Users" & " where authorised=1 and indicator<>99 "

            sSQL = sSQL & " and indicator<>9 "

            ' The nested subqueries first find the region of the given branch, then all branches
            ' with that region code, and finally users in any of them.
            sSQL = sSQL & " and (disabled is null or disabled=0) and branchcode in(select code from branchmaster where regioncode in (select regioncode from branchmaster where code = " & intBranchId & "))"


            sSQL = sSQL & " order by alphacode"

            GetListByRegion = OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same filters as GetList without the extra condition, but ordered descending, so the first
    ''' row holds the highest code or alpha code.
    ''' </summary>
    Public Function GetLastUser(ByVal LstOrder As spOrder, ByVal blnInclDeletedUsers As Boolean, ByVal blnInclDisabledUsers As Boolean, Optional ByRef lgBranchId As Object = Nothing) As DataTable
        Dim sSQL As String
        Try

            sSQL = "select code,alphacode,name from Users" & " where authorised=1 and indicator<>99 "

            If Not IsNothing(lgBranchId) Then
                If Val(lgBranchId) <> 9999 Then
                    sSQL = sSQL & " and branchcode=" & Val(lgBranchId)
                End If
            End If

            If blnInclDeletedUsers = False Then
                sSQL = sSQL & " and indicator<>9 "
            End If
            If blnInclDisabledUsers = False Then
                sSQL = sSQL & " and (disabled is null or disabled=0)"
            End If

            ' Descending order is what puts the last user first; an unknown order value leaves the
            ' rows unordered.
            If LstOrder = spOrder.Code Then
                sSQL = sSQL & " order by code desc"
            ElseIf LstOrder = spOrder.AlphaCode Then
                sSQL = sSQL & " order by alphacode desc"
            End If

            GetLastUser = OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns a fixed set of user columns for all rows with indicator other than 99, ordered by
    ''' code; condition is inserted verbatim between the WHERE and ORDER BY, so it needs its own
    ''' leading " and ".
    ''' </summary>
    Public Function GetListOfAllFields(Optional ByVal condition As String = "") As DataTable
        Dim sSQL As String
        Const rName As String = "Users"
        Try
            Dim rs As New DataTable
            sSQL = ""


            sSQL = sSQL & " select BranchCode, Name, AlphaCode,Designation,MultipleLogin, IdentityNumber,LogOutTime," & _
             "ChangeFrequency,PassingLevel, ModificationDate,Disabled, Code "
            ' With the default empty condition the text reads "Where Indicator<>99  Order By
            ' Code".
            sSQL = sSQL & " From Users Where Indicator<>99 " & condition & " Order By Code "

            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListOfAllFields", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists users whose indicator is neither 9 nor 99; pBranchCode 0 returns all branches, ordered
    ''' by branch and then code.
    ''' </summary>
    Public Function GetValidUsersForABranch(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String = ""
        Dim rs As New DataTable
        Const rName As String = ""
        Try
            sSQL = "Select Code, Name, BranchCode, AlphaCode, Designation, MultipleLogin, IdentityNumber, LogOutTime, ChangeFrequency, PassingLevel, ModificationDate, Disabled "
            sSQL = sSQL & " From Users where indicator not in (9,99) "
            If pBranchCode <> 0 Then
                sSQL = sSQL & " and branchcode  = " & pBranchCode
            End If
            sSQL = sSQL & " order by branchcode, code"
            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetValidUsersForABranch", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns pick-list columns for users filtered by pDelInd and ordered by pOrderSel; values
    ''' outside the handled ones add no WHERE clause or no ORDER BY.
    ''' </summary>
    Public Function GetUsersPickList(ByVal pOrderSel As Int16, ByVal pDelInd As Int16) As DataTable
        Dim sSQL As String
        Const rName As String = ""
        Try
            Dim rs As New DataTable
            sSQL = ""

            sSQL = sSQL & " Select BranchCode, Name, AlphaCode,Designation,MultipleLogin, IdentityNumber,LogOutTime,"
            sSQL = sSQL & "ChangeFrequency,PassingLevel, ModificationDate,Disabled,Code,userdeptcode "
            sSQL = sSQL & " From Users"

            ' pDelInd 1 drops indicator 99, 2 drops 9 and 99, 3 keeps only indicator 9; any other
            ' value returns every user.
            If pDelInd = 1 Then
                sSQL = sSQL & " where indicator<>99"
            ElseIf pDelInd = 2 Then
                sSQL = sSQL & " where indicator not in (9,99)"
            ElseIf pDelInd = 3 Then
                sSQL = sSQL & " where indicator=9"
            End If

            ' pOrderSel 1 orders by code, 2 by branch then name.
            If pOrderSel = 1 Then
                sSQL = sSQL & " order by code"
            ElseIf pOrderSel = 2 Then
                sSQL = sSQL & " order by branchcode,name"
            End If

            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUsersPickList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the optionlist row whose progid equals pOptionId and copies its UserRights,
    ''' TermRights and Code into the ByRef outputs; returns False when there is no such row and
    ''' leaves the outputs unchanged.
    ''' </summary>
    Public Function GetPassReqStrings(ByVal pOptionId As Integer, ByRef rpUserRights As String, ByRef rpTermRights As String, ByRef rpModuleCode As Integer) As Boolean
        Dim rs As New DataTable
        Dim sSQL As String

        Try
            sSQL = "Select " & dbHelper.GetFieldNames("optionlist") & " from optionlist where progid = " & pOptionId
            rs = OpenDataTable(sSQL)

            With rs
                If .Rows.Count > 0 Then
                    rpUserRights = .Rows(0).Item("UserRights")
                    rpTermRights = .Rows(0).Item("TermRights")
                    rpModuleCode = .Rows(0).Item("Code")
                Else
                    Return False
                End If
            End With

            Return True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetPassReqStrings", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a proposed password must be refused, running three checks in order and
    ''' stopping at the first hit, which sets ReErrStr and returns True; False means all three
    ''' checks passed.
    ''' </summary>
    Public Function ExistsInPasswordHistory(ByVal pUserAlpha As String, ByVal pNewPassword As String, ByVal pChangeDate As Object, ByRef ReErrStr As String) As Boolean
        Dim rs As New DataTable
        Dim sSQL As String
        Dim lclFun As New Solroza.General.clsFunctions
        Const rName As String = "passwordhistory"
        Try
            rs = New DataTable

            ' First check: counts history rows for the user, compared case-insensitively, whose
            ' changedate is on or after pChangeDate; three or more rows refuse a further change.
            sSQL = "select " & dbHelper.GetFieldNames(rName) & _
                    " from passwordhistory where changedate>= '" & GetDateStringForSQL(pChangeDate, False) & "' and UPPER(UserId) ='" & SqlText(pUserAlpha.ToUpper) & "' "

            rs = OpenDataTable(sSQL)
            ' Exactly three rows already trigger the refusal, e.g. two rows still allow the change
            ' and three do not.
            If rs.Rows.Count >= 3 Then
                ReErrStr = "You can not change Password more than 3 times in a day"
                Return True
            End If
            rs.Clear()


            rs = New DataTable
            ' Second check: every history row from one year before pChangeDate onward; CDate
            ' requires pChangeDate to be convertible to a date.
            sSQL = "Select " & dbHelper.GetFieldNames(rName) & _
                    " from PasswordHistory where ChangeDate >= '" & GetDateStringForSQL(CDate(pChangeDate).AddYears(-1), False) & "' and UPPER(UserId) ='" & SqlText(pUserAlpha.ToUpper) & "' "
            rs = OpenDataTable(sSQL)

            Dim iCtr As Int16
            For iCtr = 0 To rs.Rows.Count - 1
                ' Only the OldPassword column is compared, with both sides trimmed; null values
                ' become empty strings through the concatenation with "".
                If Trim(rs.Rows(iCtr).Item("OldPassword") & "") = Trim(pNewPassword) Then
                    ReErrStr = "This password is selected by you in last 12 months" & vbNewLine & _
                               "Please select another password"
                    Return True
                End If
            Next
            rs.Clear()


            rs = New DataTable

            ' Third check: the twelve most recent history rows by ChangeDate, with ROWNUM below 13
            ' on Oracle and TOP 12 elsewhere.
            If DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "Select * from (Select " & dbHelper.GetFieldNames(rName) & _
                        " from PasswordHistory where UPPER(UserId) ='" & SqlText(pUserAlpha.ToUpper) & "' Order By ChangeDate Desc) where RowNum < 13"
                rs = OpenDataTable(sSQL)
            Else
                ' This branch matches UserId as given, without the upper-casing used on Oracle.
                sSQL = "Select Top 12 " & dbHelper.GetFieldNames(rName) & _
                        " from PasswordHistory where UserId ='" & SqlText(pUserAlpha) & "' Order By ChangeDate Desc"
                rs = OpenDataTable(sSQL)
            End If

            Dim i As Int16
            For i = 0 To rs.Rows.Count - 1
                If Trim(rs.Rows(i).Item("OldPassword") & "") = Trim(pNewPassword) Then
                    ReErrStr = "This password is selected by you in last 12 Changes" & vbNewLine & _
                               "Please select another password"
                    Return True
                End If
            Next

            Return False


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExistsInPasswordHistory", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes one PasswordHistory row holding the user, old and new password and a change
    ''' timestamp, returning the result of UpdateDataTable.
    ''' </summary>
    Public Function AddInPasswordHistory(ByVal pUserAlpha As String, ByVal pOldPassWord As String, ByVal pNewPassword As String, ByVal pChangeDate As Object) As Boolean
        Dim rs As DataTable
        Dim sSQL As String
        Dim dr As DataRow
        Const rName As String = "PasswordHistory"

        Try

            ' The stamp combines the calendar date of pChangeDate with the current time of day,
            ' both formatted in en-US so the month abbreviation is English.
            Dim lclChangeDate As String = CDate(pChangeDate).ToString("dd-MMM-yyyy", New CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss", New CultureInfo("en-US"))

            Dim mChangeDate As DateTime
            ' Parsing back with the same format and culture turns the text into a DateTime; if
            ' parsing failed, mChangeDate would stay DateTime.MinValue.
            DateTime.TryParseExact(lclChangeDate, "dd-MMM-yyyy HH:mm:ss", New CultureInfo("en-US"), DateTimeStyles.None, mChangeDate)

            ' "where 1=2" matches no rows, so the call returns an empty table carrying the
            ' PasswordHistory schema to which the new row is added.
            sSQL = dbHelper.GetSelectQuery(rName) & " where 1=2"
            rs = OpenDataTable(sSQL, rName)

            dr = rs.NewRow

            dr("userid") = pUserAlpha
            dr("oldpassword") = pOldPassWord
            dr("newpassword") = pNewPassword
            dr.Item("changedate") = mChangeDate

            ' Only on Oracle is Auto filled here, from the SEQ_PasswordHistory sequence.
            If DBType = DataBaseTypeEnum.Oracle Then
                dr.Item("Auto") = GetNextSequenceValue("SEQ_PasswordHistory")
            End If


            rs.Rows.Add(dr)
            Return UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AddInPasswordHistory", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the count of users in the branch with indicator 99 is above zero; the null
    ''' and row checks guard the conversion of the count.
    ''' </summary>
    Public Function CheckBrAdminUserExists(ByVal pBranchCode As Integer) As Boolean
        Dim sSQL As String
        Dim rs As New DataTable
        Const rName As String = ""

        Try


            sSQL = "select count(*) from Users where branchcode=" & pBranchCode & " and indicator=99"

            rs = OpenDataTable(sSQL, rName)

            If rs.Rows.Count > 0 Then
                If Not IsDBNull(rs.Rows(0).Item(0)) Then
                    If Val(rs.Rows(0).Item(0)) > 0 Then
                        Return True
                    End If
                End If
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckBrAdminUserExists", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when any CashierAccounts row already uses the given teller GL account number.
    ''' </summary>
    Public Function CheckTellerGLAcnoExists(ByVal pTellerGLAcno As Double) As Boolean
        Dim sSQL As String
        Dim rs As DataTable
        Const rName As String = ""

        Try


            sSQL = "select count(*) from CashierAccounts where TellerGLAcno=" & pTellerGLAcno

            rs = OpenDataTable(sSQL, rName)

            If rs.Rows.Count > 0 Then
                If Not IsDBNull(rs.Rows(0).Item(0)) Then
                    If Val(rs.Rows(0).Item(0)) > 0 Then
                        Return True
                    End If
                End If
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckTellerGLAcnoExists", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists teller GL accounts with their branch, account name, currency and cashier, joining
    ''' branchmaster, accounts, Users and CashierAccounts; branch 0 or 9999 means all branches.
    ''' </summary>
    Public Function GetTellerGLAcList(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String = ""
        Dim sBr As String = ""
        Const rName As String = ""
        Try
            ' Both 0 and 9999 leave sBr empty, so no branch condition is added.
            If pBranchCode <> 0 And pBranchCode <> 9999 Then
                sBr = " and b.code = " & pBranchCode
            End If

            sSQL = "select b.code as bcode,b.alphacode as bralpha,b.name as brname," & _
                    "a.acno,a.name as acname,a.currencycode,u.code as ucode,u.alphacode as useralpha " & _
                    "from branchmaster b,accounts a,Users u,CashierAccounts ca " & _
                    "where b.code=u.branchcode and a.acno=ca.tellerglacno and ca.CashierId=u.code and ca.tellerglacno is not null and u.branchcode=b.code" & _
                    sBr
            sSQL = sSQL & " order by u.alphacode,a.currencycode"
            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerGLAcList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists tellers of a branch holding an account in pCurrencyCode, skipping the user whose alpha
    ''' code equals Users (case-insensitive), users with indicator 9 and disabled users, ordered by
    ''' account number.
    ''' </summary>
    Public Function GetTellerListForHeadCashier(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String, Optional ByVal Users As String = "") As DataTable
        Dim sSQL As String
        Dim sBr As String = String.Empty
        Const rName As String = ""
        Try
            If pBranchCode <> 0 And pBranchCode <> 9999 Then
                sBr = " and b.code = " & pBranchCode
            End If

            sSQL = "select a.acno,a.name as acname,a.currencycode,u.code as ucode,u.alphacode as useralpha,u.cashiertype " & _
                   "from branchmaster b,accounts a,users u,CashierAccounts ca where ca.CashierId=u.code and b.code=u.branchcode and a.acno=ca.tellerglacno and ca.tellerglacno is not null " & _
                   "and u.branchcode=b.code" & sBr


            ' With the default empty Users, only users whose alpha code is an empty string are
            ' excluded; GetIsNullForSQL returns the dialect's null-replacement function name.
            sSQL = sSQL & " and UPPER(u.AlphaCode) <> '" & SqlText(Users.ToUpper) & "' " & _
                          "and UPPER(a.currencycode)='" & SqlText(pCurrencyCode.ToUpper) & "' " & _
                          "and u.indicator<>9  and " & GetIsNullForSQL() & "(u.disabled,0)=0 "

            ' For the bank nature values 12, 19, 15, 7 and 14, tellers must also be marked as
            ' logged in, using the LoggedIn column that UpdateLoginDetails and UpdateLogoutDetails
            ' maintain.
            If getBankNature() = 12 OrElse getBankNature() = 19 OrElse getBankNature() = 15 OrElse getBankNature() = 7 OrElse getBankNature() = 14 Then
                sSQL = sSQL + " and " & GetIsNullForSQL() & "(u.loggedin,0)=1"
            End If

            sSQL = sSQL & " order by a.acno"


            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerListForHeadCashier", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns every Users column for all users of one branch, regardless of indicator or disabled
    ''' state.
    ''' </summary>
    Public Function GetUserList(ByVal pTrnBrCode As Integer) As DataTable
        Dim sSQL As String
        Const rName As String = "CheckSameTrn"
        Try

            sSQL = "select " & _
                    dbHelper.GetFieldNames("users") & _
                    "  from users where  BranchCode = " & pTrnBrCode & ""

            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBatchNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the teller GL account of a cashier for one currency, which is upper-cased and
    ''' trimmed before the match; a null account becomes 0.
    ''' </summary>
    Public Function GetTellerAccountNumber(ByVal pTellerID As Integer, ByVal pCurrencyCode As String) As Double
        Dim sSQL As String
        Const rName As String = "TellerInfo"
        Dim rsTemp As DataTable
        Try
            sSQL = "select tellerglacno from CashierAccounts where CashierId=" & pTellerID & " and CurrencyCode='" & SqlText(pCurrencyCode.ToUpper.Trim) & "' "
            rsTemp = OpenDataTable(sSQL, rName)

            ' Only exactly one matching row yields a value; zero or several rows leave the Double
            ' result at its default 0.
            If rsTemp.Rows.Count = 1 Then
                Return CDbl(IIf(IsDBNull(rsTemp.Rows(0)("tellerglacno")), 0, rsTemp.Rows(0)("tellerglacno")))
            End If


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerAccountNumber", gModuleName)

        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists users of a branch who are authorised, have logged out at least once, have indicator 0
    ''' and a DueDate on or after pWorkingDate, excluding pcode, with their teller GL account in
    ''' their own currency, or 0 when there is none.
    ''' </summary>
    Public Function GetUserTrList(ByVal pTrnBrCode As Integer, ByVal pEcode As String, ByVal pWorkingDate As Object, ByVal pcode As Integer) As DataTable
        Dim sSQL As String
        Dim Where As String
        Const rName As String = "GetUserTrList"
        ' Where is only set when pEcode is non-empty; otherwise it stays Nothing and concatenates
        ' as an empty string, so no alpha code filter is added.
        If pEcode <> "" Then
            Where = "and  UPPER(u.Alphacode) = '" & SqlText(pEcode.ToUpper) & "'"
        End If
        Try

            ' The left join keeps users without a cashier account in their currency; "LogOut Is
            ' Not null" drops users currently logged in, because UpdateLoginDetails clears LogOut
            ' at login.
            sSQL = " select u.code,u.BranchCode,u.AlphaCode,u.Designation, u.DueDate, u.Authorised," & _
                  "u.Indicator,u.LogIn,u.LogOut, u.passinglevel ,u.LoggedIn, " & GetIsNullForSQL() & "(ca.TELLERGLAcno,0)  as TELLERGLAcno " & _
                  " from Users u left outer join CashierAccounts ca on ca.CashierId=U.Code and ca.currencycode = u.currencycode " & _
                  " where (u.Authorised = 1 And u.LogOut Is Not null And u.Indicator = 0 And u.BranchCode = " & pTrnBrCode & ") " & _
                   " and u.code  <> " & pcode & " and u.DueDate>='" & GetDateStringForSQL(pWorkingDate, False) & "' " & Where & " "

            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUserTrList", gModuleName)
        End Try
    End Function
    Public Function GetUserListBr(ByVal pTrnBrCode As Integer, ByVal pcode As String) As DataTable
        Dim sSQL As String
        Const rName As String = "GetUserListBr"
        Try

            sSQL = "select  " & _
                    dbHelper.GetFieldNames("users") & _
                      " from Users where BranchCode = " & pTrnBrCode & _
                      " and UPPER(AlphaCode) = '" & SqlText(pcode.ToUpper) & "'"

            Return OpenDataTable(sSQL, rName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBatchNo", gModuleName)
        End Try
    End Function
    'Display user list of only that branch for which branch is selected
    Public Function GetUserListForDashBoard(ByVal BranchCode As Integer, ByVal Indicator As Integer, ByVal CurrencyCode As String) As DataTable
        Dim sSQL As String
        Const rName As String = TableName
        Try
            ' Builds the teller cash dashboard for a branch: each enabled, authorised teller with
            ' a limit row, a GL balance and a currency, showing the absolute clear balance next to
            ' the minimum, maximum and extra approval limits.
            sSQL = "SELECT u.Code AS Code,u.AlphaCode AS AlphaCode,u.Name AS Name,ca.CurrencyCode AS CurrencyCode,ca.TellerGLAcNo, "

            sSQL = sSQL & " ABS(g.ClearBalance) AS Balance," + GetIsNullForSQL() + "(t.MinTellerLimit,0) AS MinTellerLimit," + GetIsNullForSQL() + "(t.MaxTellerLimit,0) AS MaxTellerLimit," + GetIsNullForSQL() + "(t.ExtraApproveLimit,0) AS ExtraApproveLimit "
            sSQL = sSQL & " FROM Users u,GLPL g,TellerCashLimit t,CashierAccounts ca WHERE ca.CashierId=u.Code and u.Code=t.UserCode AND " & GetIsNullForSQL() & "(u.authorised,0)=1 AND u.Indicator<>99  "
            sSQL = sSQL & " AND u.Indicator <> 9 AND " + GetIsNullForSQL() + "(u.Disabled,0)=0 AND " + GetIsNullForSQL() + "(ca.TellerGLAcNo,0) > 0 "
            sSQL = sSQL & " AND u.BranchCode=" & BranchCode & " AND g.AcNo=ca.TellerGLAcNo AND " + GetIsNullForSQL() + "(ca.CurrencyCode,'') <> '' AND " + GetIsNullForSQL() + "(t.Status,0) <> 9 "

            ' Indicator values outside 0 to 4 become 1; values 0 and 1 add no balance filter and
            ' so show all tellers.
            If Indicator < 0 Or Indicator > 4 Then
                Indicator = 1
            End If
            ' Indicator 2 keeps tellers outside the band from MinTellerLimit to MaxTellerLimit
            ' plus ExtraApproveLimit, e.g. with limits 10000, 50000 and 5000, a balance of -60000
            ' gives ABS 60000 > 55000 and is kept.
            If Indicator = 2 Then
                sSQL = sSQL & " AND (ABS(" & GetIsNullForSQL() & "(g.ClearBalance,0)) < " & GetIsNullForSQL() & "(t.MinTellerLimit,0) OR ABS(" & GetIsNullForSQL() & "(g.ClearBalance,0)) > (" _
                & GetIsNullForSQL() & "(t.MaxTellerLimit,0) + " & GetIsNullForSQL() & "(t.ExtraApproveLimit,0))) "
            ElseIf Indicator = 3 Then
                sSQL = sSQL & " AND ABS(" & GetIsNullForSQL() & "(g.ClearBalance,0)) < " & GetIsNullForSQL() & "(t.MinTellerLimit,0) "
            ElseIf Indicator = 4 Then
                sSQL = sSQL & " AND ABS(" & GetIsNullForSQL() & "(g.ClearBalance,0)) > (" & GetIsNullForSQL() & "(t.MaxTellerLimit,0) + " & GetIsNullForSQL() & "(t.ExtraApproveLimit,0)) "
            End If
            ' A Nothing or blank currency leaves all currencies; otherwise the match is
            ' case-insensitive on the trimmed code.
            If Not CurrencyCode Is Nothing Then
                If CurrencyCode.Trim.Length > 0 Then
                    sSQL = sSQL & " AND UPPER(ca.CurrencyCode)='" & SqlText(CurrencyCode.Trim.ToUpper) & "'"
                End If
            End If


            sSQL = sSQL & " ORDER BY ca.CurrencyCode, u.AlphaCode"
            Return OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUserListForDashBoard", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Lists users of a branch linked to a CashierAccounts row with a positive teller GL account; a
    ''' user with several such accounts appears once per account.
    ''' </summary>
    Public Function GetTellerGLUser(ByVal pTrnBrCode As Integer) As DataTable
        Dim sSQL As String
        Const rName As String = "GetTellerGLUser"
        Try

            sSQL = "select  u.Code,u.Alphacode,u.BranchCode " & _
                      "from Users u, CashierAccounts ca  where ca.CashierId=u.Code and u.BranchCode = " & pTrnBrCode & " and  ca.tellerglacno > 0 "

            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerGLUser", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same join for one user code across all branches, also returning name and currency; one row
    ''' per qualifying cashier account.
    ''' </summary>
    Public Function GetTellerGLUserAllBr(ByVal pcode As Integer) As DataTable
        Dim sSQL As String
        Const rName As String = "GetTellerGLUserAllBr"
        Try

            sSQL = "select  u.Code,u.Alphacode,u.BranchCode,u.Name,u.CurrencyCode " & _
                      "from Users u, CashierAccounts ca  where ca.CashierId=u.Code and u.Code = " & pcode & " " & _
                      " and  ca.tellerglacno > 0   "

            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerGLUserAllBr", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Records a password reset for a user with the working date, operator, terminal and client IP,
    ''' returning the result of UpdateDataTable.
    ''' </summary>
    Public Function AddInPasswordResetHistory(ByVal pUserAlpha As String, _
                                              ByVal pUserCode As Int32, _
                                              ByVal pWorkingDate As DateTime, _
                                              ByVal pOpr As Int32, ByVal pTerminal As Int32, _
                                              ByVal pClientIP As String) As Boolean
        Dim rs As DataTable
        Dim dr As DataRow
        Const rName As String = "PasswordResetHistory"
        Try
            Dim sSQL As String
            sSQL = dbHelper.GetSelectQuery(rName) & " WHERE 1=2"
            rs = OpenDataTable(sSQL, rName)
            dr = rs.NewRow()
            dr.Item("UserAlpha") = pUserAlpha
            dr.Item("UserCode") = pUserCode
            ' ResetTime comes from the clock of the machine running this code, not from the
            ' database server.
            dr.Item("ResetTime") = Date.Now
            dr.Item("WorkingDate") = pWorkingDate
            dr.Item("Operator") = pOpr
            dr.Item("TerminalID") = pTerminal
            dr.Item("ClientIP") = pClientIP
            If DBType = DataBaseTypeEnum.Oracle Then
                dr.Item("Auto") = GetNextSequenceValue("SEQ_PasswordResetHistory")
            End If
            rs.Rows.Add(dr)
            AddInPasswordResetHistory = UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AddInPasswordResetHistory", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Adds one UsersDisableHistory row for an alpha code, with EntryTime set to the current local
    ''' time; the result is False unless UpdateDataTable succeeds.
    ''' </summary>
    Public Function AddInUsersDisableHistory(ByVal AlphaCode As String, _
                                                 ByVal NodeID As Integer, _
                                                 ByVal NodeAddress As String, _
                                                 ByVal EntryDate As DateTime) As Boolean
        Dim rs As DataTable
        Dim dr As DataRow
        Const rName As String = "UsersDisableHistory"
        AddInUsersDisableHistory = False
        Try
            Dim sSQL As String
            ' The number is taken from GetNextAutoNo before the row is built and is written into
            ' AutoNo explicitly.
            Dim AutoNo As Int32 = GetNextAutoNo("UsersDisableHistory", "AutoNo")
            sSQL = dbHelper.GetSelectQuery(rName) & " WHERE 1=2"

            rs = OpenDataTable(sSQL, rName)
            dr = rs.NewRow()
            dr.Item("AutoNo") = AutoNo
            dr.Item("AlphaCode") = AlphaCode
            dr.Item("NodeID") = NodeID
            dr.Item("NodeAddress") = NodeAddress
            dr.Item("EntryDate") = EntryDate
            dr.Item("EntryTime") = Now
            rs.Rows.Add(dr)
            AddInUsersDisableHistory = UpdateDataTable(rs)


        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AddInUsersDisableHistory", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Disables users inactive since a cutoff and writes one UsersDisableHistory row per affected
    ''' user, returning the history save result, or True when nobody qualifies; the connection is
    ''' closed in Finally either way.
    ''' </summary>
    Public Function DisableInActiveUsers(ByVal pNodeId As Integer, ByVal pNodeAddress As String, ByVal pOpr As Int32, ByVal pWorkingDate As DateTime, ByVal bankNature As Int16) As Boolean
        Dim rs As DataTable
        Dim rsHistory As DataTable
        Dim dr As DataRow
        Const rName As String = "UsersDisableHistory"
        Dim AutoNo As Integer
        Try
            Dim AllowedInActivePeriod As DateTime
            ' For bank nature 19 and 20 the cutoff is counted back in working days by
            ' GetDateForMarkingUserAsDisabled; for any other value it is the working date minus
            ' one month.
            Select Case bankNature
                Case 19, 20
                    AllowedInActivePeriod = GetDateForMarkingUserAsDisabled(pWorkingDate)
                Case Else
                    AllowedInActivePeriod = pWorkingDate.AddMonths(-1)
            End Select

            ' Last activity is LogOut, else LogIn, else CreationDate, e.g. a user with no logout
            ' and a login older than the cutoff qualifies.
            Dim sSQL As String = "Select u.alphacode,u.LogIn,U.LogOut,u.CreationDate from users u where " & GetIsNullForSQL() & "(" & GetIsNullForSQL() & "(LogOut,Login),creationdate) < '" & GetDateStringForSQL(AllowedInActivePeriod, False) & "'"
            rs = OpenDataTable(sSQL, "")
            ' Returning before GetNextAutoNo and the update means no history numbers are consumed
            ' and nothing is changed when nobody qualifies.
            If rs.Rows.Count = 0 Then
                Return True
            End If
            ' The starting number is read once; later rows take consecutive values through the
            ' increment in the loop.
            AutoNo = GetNextAutoNo("UsersDisableHistory", "AutoNo")
            rsHistory = OpenDataTable(dbHelper.GetSelectQuery(rName) & " WHERE 1=2", rName)

            Dim rowToUpdate As DataRow
            ' The update reuses the same condition as the select above, and the select runs first
            ' so the history still captures the users' LogIn, LogOut and CreationDate values.
            sSQL = "Update Users set Disabled=1 where " & GetIsNullForSQL() & "(" & GetIsNullForSQL() & "(LogOut,Login),creationdate) < '" & GetDateStringForSQL(AllowedInActivePeriod, False) & "'"
            ExecuteQuery(sSQL, False)

            ' Each history row records node, operator and working date, with FromDayBegin set to
            ' 1.
            For Each rowToUpdate In rs.Rows
                dr = rsHistory.NewRow
                dr.Item("AutoNo") = AutoNo
                dr.Item("AlphaCode") = rowToUpdate.Item("AlphaCode")
                dr.Item("NodeID") = pNodeId
                dr.Item("NodeAddress") = pNodeAddress
                dr.Item("EntryDate") = pWorkingDate
                dr.Item("Login") = rowToUpdate.Item("Login")
                dr.Item("LogOut") = rowToUpdate.Item("LogOut")
                dr.Item("CreationDate") = rowToUpdate.Item("CreationDate")
                dr.Item("FromDayBegin") = 1
                dr.Item("Opr") = pOpr
                dr.Item("EntryTime") = Now
                rsHistory.Rows.Add(dr)
                ' Consecutive AutoNo values, e.g. a start of 40 and three users give 40, 41 and
                ' 42.
                AutoNo = AutoNo + 1
            Next
            DisableInActiveUsers = UpdateDataTable(rsHistory)

            Exit Function

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DisableInActiveUsers", gModuleName)
        Finally
            cnClose()
        End Try
    End Function


    ''' <summary>
    ''' Sets Disabled=1 for users whose InActiveDate is before pWorkingDate and returns True when
    ''' ExecuteQuery reports a non-zero result; closes the connection in Finally.
    ''' </summary>
    Public Function DisableInActiveUsers(ByVal pWorkingDate As DateTime) As Boolean
        Try

            Dim sSQL As String = "Update Users set Disabled=1 where InActiveDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'"
            Return ExecuteQuery(sSQL, False) <> 0
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DisableInActiveUsers", gModuleName)
        Finally
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Sets Authorised=1 on the activation entry with the given auto number, which removes it from
    ''' the lists that keep only unauthorised entries; returns True for a non-zero ExecuteQuery
    ''' result.
    ''' </summary>
    Public Function RejectIbActivation(ByVal lngAuto As Long) As Boolean
        Try

            Dim sSQL As String = "Update IBUserActivationEntry set Authorised=1 where auto =" & lngAuto
            Return ExecuteQuery(sSQL, False) <> 0
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DisableInActiveUsers", gModuleName)
        Finally
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the customer has at least one IBUserActivationEntry row with authorised=0;
    ''' a null or missing scalar gives False.
    ''' </summary>
    Public Function IsIBActivationEntryUnAuthoirisedForCustomer(ByVal lngcustomerid As Long) As Boolean
        Try
            Dim sSQL As String = String.Empty
            Dim mvar As Object
            sSQL = "Select count(*) from IBUserActivationEntry where authorised=0 and custno =" & lngcustomerid
            mvar = ExecuteScalar(sSQL)
            If IsNothing(mvar) OrElse IsDBNull(mvar) Then
                Return False
            Else
                If CInt(mvar) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsEntryEnauthoirisedForCustomer", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Walks back one calendar day at a time from pFromDate, counting days that are not in the
    ''' bank-wide holiday calendar, and returns the date on which the count reaches UserDisabPeriod,
    ''' looking at no more than 30 days.
    ''' </summary>
    Public Function GetDateForMarkingUserAsDisabled(ByVal pFromDate As Date) As Object
        Dim rsHolidayList As DataTable
        Dim rowsHoliday() As DataRow
        Dim i As Int16 = 0

        Dim dayCount As Int16 = 0
        Dim AllowedInActivePeriod As Int16 = 0
        Dim dtTempDate As DateTime
        Dim strTempDate As String
        Try
            rsHolidayList = New DataTable
            Select Case DBType
                Case DataBaseTypeEnum.SQLServer
                    ' Loads at most the 30 most recent holidays before pFromDate for branch code
                    ' 9999, which is enough because the walk below covers at most 30 days.
                    strTempDate = "select top 30 holidaydate from calender where holidaydate<'" & GetDateStringForSQL(pFromDate, False) & "' and branchcode=9999 order by holidaydate desc "
                Case DataBaseTypeEnum.Oracle
                    strTempDate = "select holidaydate from calender where holidaydate<'" & GetDateStringForSQL(pFromDate, False) & "' and branchcode=9999 and rownum < 31 order by holidaydate desc"
            End Select

            rsHolidayList = OpenDataTable(strTempDate, TableName)

            ' The period comes from BankParameters with null mapped to 0; a missing row raises an
            ' error instead of defaulting.
            strTempDate = "select " & GetIsNullForSQL() & "(UserDisabPeriod,0) From Bankparameters "
            Dim objPeriod As Object = ExecuteScalar(strTempDate)
            If IsNothing(objPeriod) OrElse IsDBNull(objPeriod) Then Throw New Exception("No UserDisabPeriod in BankParameters")
            AllowedInActivePeriod = objPeriod
            ' Example: period 3, with the second day back a holiday: day 1 counts 1, day 2 is
            ' skipped, day 3 counts 2, day 4 counts 3 and is returned.
            Do
                dtTempDate = DateAdd(DateInterval.Day, -(i + 1), pFromDate)
                ' Holidays are matched by formatting the candidate date as dd/MMM/yyyy with
                ' usCulture and filtering the loaded table in memory, so no further query runs.
                rowsHoliday = rsHolidayList.Select("holidaydate ='" & dtTempDate.ToString("dd/MMM/yyyy", usCulture) & "'")
                If rowsHoliday.Length = 0 Then
                    dayCount = dayCount + 1
                End If
                If dayCount >= AllowedInActivePeriod Then
                    Exit Do
                End If
                i = i + 1
            Loop While (i <= 29)


            ' If the period is never reached within 30 days, the 30th day back is returned; a
            ' period of 0 returns the day before pFromDate.
            Return dtTempDate
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDateForMarkingUserAsDisabled", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists each teller of a branch once (distinct code and alpha code) who has a cashier account
    ''' present in accounts and indicator other than 9; branch 0 or 9999 means all branches.
    ''' </summary>
    Public Function GetBranchTellerList(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String = String.Empty
        Dim sBr As String = String.Empty
        Dim rs As DataTable = Nothing
        Const rName As String = ""
        Try
            If pBranchCode <> 0 And pBranchCode <> 9999 Then
                sBr = " and b.code = " & pBranchCode
            End If
            sSQL = "select distinct u.code as ucode,u.alphacode as useralpha " & " from branchmaster b,accounts a,users u,CashierAccounts ca " &
                " where ca.CashierId=u.Code and b.code=u.branchcode and a.acno=ca.tellerglacno and ca.tellerglacno is not null " & _
                "and u.branchcode=b.code" & sBr & " and u.indicator<>9 order by u.alphacode"
            rs = OpenDataTable(sSQL, rName)
            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBranchTellerList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reads a teller GL account's clear balance and account name into the ByRef outputs, returning
    ''' True when a row is found; the account number's text must have at least seven characters,
    ''' since characters five to seven decide the source table.
    ''' </summary>
    Public Function GetTellerGlBalance(ByVal dblTellerGlAcno As Double, ByRef decClearBal As Decimal, ByRef strAcName As String) As Boolean
        Dim rsTemp As DataTable
        Dim sSQL As String
        Try
            'While implementing Multi Currency, tellers clear balance should not be fetched from accountmaster
            'instead it would be fetched from GLPL Table by this function - Sep 8 2009
            If dblTellerGlAcno.ToString.Substring(4, 3) = "001" Then
                sSQL = "select " & (GetIsNullForSQL() & "(G.clearbalance,0) as clearbalance,a.name from ACCOUNTS a inner join GLPL G on G.acno=a.acno and g.acno=") & dblTellerGlAcno
            Else
                sSQL = "select " & (GetIsNullForSQL() & "(am.clearbalance,0) as clearbalance,a.name from ACCOUNTS a inner join ACCOUNTMASTER am on am.acno=a.acno and am.acno=") & dblTellerGlAcno
            End If

            ' Whichever table supplies the balance, null balances become 0 through the
            ' null-replacement function; the Finally block clears and disposes the table.
            rsTemp = OpenDataTable(sSQL)
            If rsTemp.Rows.Count > 0 Then
                decClearBal = rsTemp.Rows(0)("clearbalance")
                strAcName = rsTemp.Rows(0)("name")

                Return True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTellerGlBalance", gModuleName)
        Finally
            If rsTemp IsNot Nothing Then
                rsTemp.Clear()
                rsTemp.Dispose()
            End If
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when another user already holds the mobile number; mUserId 0 checks all users,
    ''' otherwise the user being edited is left out of the check.
    ''' </summary>
    Public Function CheckDuplicateMobileNumber(ByVal mMobileNo As String, Optional ByVal mUserId As Integer = 0) As Boolean
        Try
            Dim mCnt As Object
            Dim sSql As String
            If mUserId = 0 Then
                sSql = "Select Code From Users where MobileNumber = '" & SqlText(mMobileNo) & "' "
            Else
                sSql = "Select Code From Users where MobileNumber = '" & SqlText(mMobileNo) & "' and Code <> " & mUserId
            End If
            mCnt = ExecuteScalar(sSql)
            ' ExecuteScalar yields the Code of the first matching row, and a code above 0 is
            ' treated as a duplicate; the comparison on the Object is late-bound.
            If Not IsDBNull(mCnt) Then
                If mCnt > 0 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckDuplicateMobileNumber", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same duplicate test as CheckDuplicateMobileNumber, applied to the numeric DailyAgentCode
    ''' column.
    ''' </summary>
    Public Function CheckDuplicateDailyAgentCode(ByVal mDailyAgentCode As Integer, Optional ByVal mUserId As Integer = 0) As Boolean
        Try
            Dim mCnt As Object
            Dim sSql As String
            If mUserId = 0 Then
                sSql = "Select Code From Users where DailyAgentCode = " & mDailyAgentCode & " "
            Else
                sSql = "Select Code From Users where DailyAgentCode = " & mDailyAgentCode & " and Code <> " & mUserId
            End If
            mCnt = ExecuteScalar(sSql)
            If Not IsDBNull(mCnt) Then
                If mCnt > 0 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckDuplicateDailyAgentCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised users with a positive UserType and indicator other than 9 and 99, joined to
    ''' their cashier accounts and account currency; a positive branch code limits the list to one
    ''' branch.
    ''' </summary>
    Public Function GetValidFIUserList(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String = ""
        Const rName As String = ""
        Try
            sSQL = "Select u.Code,u.BranchCode, u.Name, u.AlphaCode,ca.TellerGLAcno,a.currencycode " & _
                    " From Users u, Accounts A, CashierAccounts ca where ca.CashierId=u.code and ca.TellerGLAcno = a.acno and u.authorised=1  " & _
                    "and " & GetIsNullForSQL() & "(u.UserType,0) > 0 " & _
                    "and u.indicator not in (9,99) "
            If pBranchCode > 0 Then
                sSQL = sSQL & " and u.branchcode=" & pBranchCode
            End If

            sSQL = sSQL & "order by u.AlphaCode"
            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetValidFIUserList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the user's AcInputAllow value, with null taken as 0, is above zero.
    ''' </summary>
    Public Function IsUserAcInputAllow(ByVal mUserId As Integer) As Boolean
        Try
            Dim sSql As String
            Dim mvar As Object
            sSql = "Select " & GetIsNullForSQL() & "(AcInputAllow,0) AcInputAllow From Users where Code = " & mUserId
            mvar = ExecuteScalar(sSql)
            If mvar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UserAcInputAllow", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the alpha code for a user code, or an empty string when the column is null; null
    ''' values are already turned into '' by the query.
    ''' </summary>
    Public Function GetAlphaCode(ByVal UserId As Integer) As String

        Try
            Dim sSQL As String
            Dim strAlphaCode
            sSQL = "Select " & GetIsNullForSQL() & "(AlphaCode,'') As AlphaCode  From Users Where Code = " & UserId
            strAlphaCode = ExecuteScalar(sSQL)
            If IsDBNull(strAlphaCode) Then
                Return ""
            Else
                Return CType(strAlphaCode, String)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", "PortalInfo")
        End Try

    End Function
    ''' <summary>
    ''' Returns "alpha - name" for a user code, e.g. "AB1 - Teller One", with null parts replaced by
    ''' empty strings.
    ''' </summary>
    Public Function GetAlphaCodeName(ByVal UserId As Integer) As String

        Try
            Dim sSQL As String
            Dim strAlphaCode
            ' Oracle joins strings with || and SQL Server with +, so the expression differs by
            ' dialect while the output is the same.
            If DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "Select " & GetIsNullForSQL() & "(AlphaCode,'')  ||  ' - '  || " & GetIsNullForSQL() & "(Name,'') As AlphaCode  From Users Where Code = " & UserId
            Else
                sSQL = "Select " & GetIsNullForSQL() & "(AlphaCode,'') +  ' - ' + " & GetIsNullForSQL() & "(Name,'') As AlphaCode  From Users Where Code = " & UserId
            End If
            strAlphaCode = ExecuteScalar(sSQL)
            If IsDBNull(strAlphaCode) Then
                Return ""
            Else
                Return CType(strAlphaCode, String)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", "PortalInfo")
        End Try

    End Function
    ''' <summary>
    ''' Returns True when the user's TrnUntalledAlert flag is 1, passing back the email id and
    ''' mobile number for sending the alert; nulls in all three columns are replaced in the query.
    ''' </summary>
    Public Function IsGetTrnUtalliedAlertOn(ByVal intUsercode As Integer, ByRef strEmail As String, ByRef strMobileNo As String) As Boolean
        Try
            Dim sSQL As String = ""
            Dim rs As DataTable
            sSQL = "select " & GetIsNullForSQL() & "(TrnUntalledAlert ,0) as  TrnUntalledAlert, " & GetIsNullForSQL() & "(EmailId,'') as EmailId," & GetIsNullForSQL() & "(mobilenumber,'') as mobilenumber " + _
                    "from users Where Code = " & intUsercode
            rs = OpenDataTable(sSQL, TableName)
            If rs.Rows.Count > 0 Then
                ' After the two assignments strEmail holds the EmailId column; the flag value
                ' written first is overwritten.
                If rs.Rows(0)("TrnUntalledAlert") = 1 Then
                    strEmail = rs.Rows(0)("TrnUntalledAlert")
                    strEmail = rs.Rows(0)("EmailId") & ""
                    strMobileNo = rs.Rows(0)("mobilenumber")
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsGetTrnUtalliedAlertOn", "dUser")
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the user's StopCrossCurrencyCashTrn value is exactly 1; null or any
    ''' other value gives False.
    ''' </summary>
    Public Function IsStopCrossCurrencyCashTrn(ByVal intUsercode As Integer) As Boolean
        Try
            Dim ObjValue As Object
            ObjValue = ExecuteScalar("Select StopCrossCurrencyCashTrn From Users Where Code = " & intUsercode)
            If Not IsDBNull(ObjValue) AndAlso ObjValue = 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsStopCrossCurrencyCashTrn", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the user's cashier type as a Byte, with null or no row giving 0; CType throws for
    ''' values outside 0 to 255.
    ''' </summary>
    Public Function GetUserCashierType(ByVal intUsercode As Integer) As Byte
        Try
            Dim ObjValue As Object
            ObjValue = ExecuteScalar("Select " & GetIsNullForSQL() & "(cashiertype,0) as cashiertype  From Users Where Code = " & intUsercode)
            If IsDBNull(ObjValue) OrElse IsNothing(ObjValue) Then
                Return 0
            Else
                Return CType(ObjValue, Byte)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUserCashierType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when vaultmaster has at least one Status 1 row for the branch and working date
    ''' whose OperationOpr is this user.
    ''' </summary>
    Public Function IsVaultOpenByUser(ByVal intUsercode As Integer, ByVal mBranchcode As Integer, ByVal mWorkingDate As System.DateTime) As Boolean
        Try
            Dim mvar As Object
            mvar = ExecuteScalar("select COUNT(*) from vaultmaster where Status = 1 " & _
                                    " and BranchCode = " & mBranchcode & _
                                    "and OperationEntryDate = '" & GetDateStringForSQL(mWorkingDate, False) & "' and OperationOpr = " & intUsercode)
            If Not IsDBNull(mvar) AndAlso mvar >= 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsStopCrossCurrencyCashTrn", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one internet banking activation request for a customer; string values are
    ''' quote-escaped and numeric flags are written as they are, and no authorised value is
    ''' supplied.
    ''' </summary>
    Public Sub InsertIntoIBUserActivationEntry(ByVal iCustomerNumber As Integer, ByVal iOpr As Integer, ByVal iSpr As Integer, ByRef strFinalstring As String, ByVal strPrefUserid As String, ByRef bFromActivationMDL As Boolean, ByVal pCustEMail As String, ByVal pTransEMail As String, ByVal bEmailPwdRequired As Int16, ByVal pMobNo As String, ByVal pProviderId As Int16, ByVal pSMSPwdRequired As Int16, ByVal pBranchCode As Integer, ByVal pEBankAllow As Int16, ByVal pThumbImpressionReq As Int16, ByVal pSecurityQuestionReq As Int16, ByVal pImageCaptchaReq As Int16, ByVal pAllowAddressType As Int16)
        Try
            Dim sSql As String
            ' SQL Server leaves the auto column to the database; Oracle fills it from
            ' SEQ_IBUserActivationEntry.NextVal inside the same insert.
            If DBType = DataBaseTypeEnum.SQLServer Then

                sSql = "insert into  IBUserActivationEntry (Custno,FinalString,PrefUserid,Operator,CustEmailId,TransEmailId,EmailPwdReq,MobileNumber,CellProviderId,SMSPwdReq,BranchCode,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq,AddressType) "

                sSql = sSql & " values (" & iCustomerNumber & ",'" & SqlText(strFinalstring) & "','" & SqlText(strPrefUserid) & "'," & iOpr & ",'" & SqlText(pCustEMail) & "','" & SqlText(pTransEMail) & "'," & bEmailPwdRequired & ",'" & SqlText(pMobNo) & "'," & pProviderId & "," & pSMSPwdRequired & "," & pBranchCode & "," & pEBankAllow & "," & pThumbImpressionReq & "," & pSecurityQuestionReq & "," & pImageCaptchaReq & "," & pAllowAddressType & ")"
            Else
                sSql = "insert into  IBUserActivationEntry (auto,Custno,FinalString,PrefUserid,Operator,CustEmailId,TransEmailId,EmailPwdReq,MobileNumber,CellProviderId,SMSPwdReq,BranchCode,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq,AddressType) "

                sSql = sSql & " values (SEQ_IBUserActivationEntry.NextVal," & iCustomerNumber & ",'" & SqlText(strFinalstring) & "','" & SqlText(strPrefUserid) & "'," & iOpr & ",'" & SqlText(pCustEMail) & "','" & SqlText(pTransEMail) & "'," & bEmailPwdRequired & ",'" & SqlText(pMobNo) & "'," & pProviderId & "," & pSMSPwdRequired & "," & pBranchCode & "," & pEBankAllow & "," & pThumbImpressionReq & "," & pSecurityQuestionReq & "," & pImageCaptchaReq & "," & pAllowAddressType & ")"
            End If
            ExecuteQuery(sSql)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertIntoIBUserActivationEntry", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Lists activation entries whose authorised value is 0 or null; branch 9999 lists all
    ''' branches, while any other value limits the list to that branch.
    ''' </summary>
    Public Function getListUnAuthoIbUserActivationEntry(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String
        Const rName As String = ""
        Dim strWhere As String
        Try
            ' For 9999 strWhere stays Nothing and concatenates as an empty string.
            If pBranchCode <> 9999 Then
                strWhere = " and BranchCode=" & pBranchCode
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "select Auto,nvl(Custno,0) as Custno,nvl(FinalString,'') as FinalString,nvl(PrefUserid,'') as PrefUserid,nvl(Operator,'') as Operator,nvl(CustEmailId,'') as CustEmailId,nvl(TransEmailId,'') as TransEmailId,nvl(EmailPwdReq,'') as EmailPwdReq,nvl(MobileNumber,0) as MobileNumber,nvl(CellProviderId,0) as CellProviderId,nvl(SMSPwdReq,0) as SMSPwdReq,nvl(authorised,0) as  authorised,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq from IBUserActivationEntry where nvl(authorised,0)=0" & strWhere
            Else
                sSQL = "select Auto,isnull(Custno,0) as Custno,isnull(FinalString,'') as FinalString,isnull(PrefUserid,'') as PrefUserid,isnull(Operator,'') as Operator,isnull(CustEmailId,'') as CustEmailId,isnull(TransEmailId,'') as TransEmailId,isnull(EmailPwdReq,'') as EmailPwdReq,isnull(MobileNumber,0) as MobileNumber,isnull(CellProviderId,0) as CellProviderId,isnull(SMSPwdReq,0) as SMSPwdReq,isnull(authorised,0) as  authorised,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq from IBUserActivationEntry where isnull(authorised,0)=0" & strWhere
            End If

            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getUnAuthoIbUserActivationEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns one pending activation entry by its auto number, with the same null replacements as
    ''' the list; an entry that is already authorised gives an empty table.
    ''' </summary>
    Public Function getRecordUnAuthoIbUserActivationEntry(ByVal lngAuto As Long) As DataTable
        Dim sSQL As String
        Const rName As String = ""
        Try

            If DBType = DataBaseTypeEnum.Oracle Then
                sSQL = "select Auto,nvl(Custno,0) as Custno,nvl(FinalString,'') as FinalString,nvl(PrefUserid,'') as PrefUserid,nvl(Operator,'') as Operator,nvl(CustEmailId,'') as CustEmailId,nvl(TransEmailId,'') as TransEmailId,nvl(EmailPwdReq,'') as EmailPwdReq,nvl(MobileNumber,0) as MobileNumber,nvl(CellProviderId,0) as CellProviderId,nvl(SMSPwdReq,0) as SMSPwdReq,nvl(authorised,0) as  authorised,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq from IBUserActivationEntry where nvl(authorised,0)=0 and auto =" & lngAuto
            Else
                sSQL = "select Auto,isnull(Custno,0) as Custno,isnull(FinalString,'') as FinalString,isnull(PrefUserid,'') as PrefUserid,isnull(Operator,'') as Operator,isnull(CustEmailId,'') as CustEmailId,isnull(TransEmailId,'') as TransEmailId,isnull(EmailPwdReq,'') as EmailPwdReq,isnull(MobileNumber,0) as MobileNumber,isnull(CellProviderId,0) as CellProviderId,isnull(SMSPwdReq,0) as SMSPwdReq,isnull(authorised,0) as  authorised,EBankingAllowed,ThumbImpressionReq,SecurityQuestionReq,ImageCaptchaReq from IBUserActivationEntry where authorised=0 and auto =" & lngAuto
            End If

            Return OpenDataTable(sSQL, rName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getRecordUnAuthoIbUserActivationEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Marks one activation entry authorised only if it is still 0 or null, so repeating the call
    ''' for the same auto number changes nothing.
    ''' </summary>
    Public Function updateAuthoStatusforIbuserActivationEntry(ByVal lngAuto As Long) As DataTable
        Dim sSql As String
        Try

            If DBType = DataBaseTypeEnum.Oracle Then
                sSql = "update IBUserActivationEntry set authorised =1 where (authorised=0 or authorised is null) and auto =" & lngAuto
            Else
                sSql = "update IBUserActivationEntry set authorised =1 where (authorised=0 or authorised is null) and auto =" & lngAuto
            End If
            ExecuteQuery(sSql)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "updateAuthoStatusforIbuserActivationEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Records a logout using the database server's clock and clears LoggedIn; always returns True,
    ''' since failures are rethrown instead.
    ''' </summary>
    Public Function UpdateLogoutDetails(ByVal UserId As Integer) As Boolean
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("update users set logout = sysdate,loggedin=0  where code = " & UserId)
            Else
                ExecuteQuery("update users set loggedin=0,logout = getdate() where code = " & UserId)
            End If
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateLogoutDetails", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Records a login: sets LoggedIn to the given value, stamps LogIn with the server clock,
    ''' clears LogOut and stores the terminal as node; the cleared LogOut is what
    ''' GetWorkingHoursAlert and GetUserTrList later test.
    ''' </summary>
    Public Function UpdateLoginDetails(ByVal UserId As Integer, ByVal Loggedin As Int16, ByVal pTerminal As Integer) As Boolean
        Try

            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("update users set LoggedIn = " & CInt(Loggedin) & _
                ",LogIn =sysdate,logout =null,node = " & pTerminal & _
                " where code = " & UserId)
            Else
                ExecuteQuery("update users set LoggedIn = " & CInt(Loggedin) & _
                ",LogIn =GetDate(),logout =null,node = " & pTerminal & _
                " where code = " & UserId)
            End If


            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateLoginDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the account's access rows for the selected users with the rows in pdt and writes
    ''' ChangeHistory entries for every user whose access differs between the saved snapshot and the
    ''' new state, under one batch id.
    ''' </summary>
    Public Function UpdateAccessAllowEntries(ByVal pAcNo As Long, ByVal intPassinglevel As Integer, ByVal intBranchcode As Integer, ByRef pdt As DataTable, ByVal pOprId As Int32, ByVal pNodeId As Int32, ByVal intLogInBranchcode As Integer, ByVal dtWorkingDate As Date) As Boolean
        Dim strTempTable As String
        Dim strSql0 As New StringBuilder
        Dim strSql As New StringBuilder
        Dim lngBatchId As Integer
        Try
            Dim rnd As New dRunningNumbers
            ' A single BatchId number groups both ChangeHistory inserts for this change.
            lngBatchId = rnd.NextNumber(RunningNumbersEnum.BatchId)
            ' The snapshot table name carries the time as hhmmssff, e.g. 2:05:07.43 PM gives
            ' "02050743"; on SQL Server the # prefix makes it a session temporary table.
            If DBType = DataBaseTypeEnum.Oracle Then
                strTempTable = "tmpAcAccess" & Date.Now.ToString("hhmmssff")
                strSql0.Append("Create Table " & strTempTable & " as Select * from AccountAccessForUsers where acno=" & pAcNo)
            Else
                strTempTable = "#tmpAcAccess" & Date.Now.ToString("hhmmssff")
                strSql0.Append("select * into " & strTempTable & " from AccountAccessForUsers where acno=" & pAcNo)
            End If
            ' Passing level takes precedence over branch; if both are positive only the
            ' passing-level filter applies, unlike GetAccessAllowEntries, which applies both.
            If intPassinglevel > 0 Then
                strSql0.Append(" and USERID in (Select Code from users where indicator<>9 and (disabled is null or disabled=0) and passinglevel=" & intPassinglevel & ")")
            ElseIf intBranchcode > 0 Then
                strSql0.Append(" and USERID in (Select Code from users where indicator<>9 and (disabled is null or disabled=0) and branchcode=" & intBranchcode & ")")
            End If
            ExecuteQuery(strSql0.ToString, False)

            ' The delete uses the same user filter as the snapshot, so the rows removed are
            ' exactly those copied.
            strSql.Append("Delete From AccountAccessForUsers Where AcNo=" & pAcNo)
            If intPassinglevel > 0 Then
                strSql.Append(" and USERID in (Select Code from users where indicator<>9 and (disabled is null or disabled=0) and passinglevel=" & intPassinglevel & ")")
            ElseIf intBranchcode > 0 Then
                strSql.Append(" and USERID in (Select Code from users where indicator<>9 and (disabled is null or disabled=0) and branchcode=" & intBranchcode & ")")
            End If
            ExecuteQuery(strSql.ToString, False)

            ' Setting TableName tells the save which table the new rows in pdt belong to before
            ' UpdateDataTableOpenConn writes them.
            pdt.TableName = "AccountAccessForUsers"
            UpdateDataTableOpenConn(pdt)

            strSql0.Length = 0
            ' First history insert: snapshot pairs no longer present in AccountAccessForUsers,
            ' recorded with the literal values 'Stop' old and 'Allow' new.
            strSql0.Append("insert into ChangeHistory " & _
                                "(BranchCode, BatchId, TableCode, FieldCode, " & _
                                "Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, " & _
                                "Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                "Select " & intLogInBranchcode & " , " & lngBatchId & ", 521 , 0 , " & _
                                "'Stop', 'Old Value : Stop', 'Allow' , 'New Value : Allow' , AcNo, 0," & _
                                "'" & GetDateStringForSQL(dtWorkingDate, False) & "' , " & pOprId & " as Operator, " & pOprId & " as Supervisor, " & _
                                "1 as Authorised, " & _
                                "a.acno as FirstCode, userid as SecondCode, " & _
                                pNodeId & " from " & strTempTable & " a,users b where b.Code=a.userid " & _
                                 " and a.acno not in (select b.acno from AccountAccessForUsers b where b.userid=a.userid)")
            ExecuteQuery(strSql0.ToString, False)

            strSql0.Length = 0
            ' Second history insert: AccountAccessForUsers pairs that were not in the snapshot,
            ' recorded with 'Allow' old and 'Stop' new.
            strSql0.Append("insert into ChangeHistory " & _
                                "(BranchCode, BatchId, TableCode, FieldCode, " & _
                                "Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, " & _
                                "Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, Node) " & _
                                "Select " & intLogInBranchcode & " , " & lngBatchId & ", 521 , 0 , " & _
                                "'Allow', 'Old Value : Allow', 'Stop' , 'New Value : Stop' , AcNo, 0, " & _
                                "'" & GetDateStringForSQL(dtWorkingDate, False) & "', " & pOprId & " as Operator, " & pOprId & " as Supervisor, " & _
                                "1 as Authorised, " & _
                                " a.acno as FirstCode, userid as SecondCode, " & _
                                pNodeId & " from AccountAccessForUsers a,users b where b.Code=a.userid and a.acno not in (select b.acno from " & strTempTable & " b where b.userid=a.userid) ")
            ExecuteQuery(strSql0.ToString, False)

            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateAccessAllowEntries", gModuleName)
        Finally
            ' The snapshot is dropped only after both history inserts, and this runs on success
            ' and on failure alike before the connection is closed.
            DropTableExist(strTempTable, True)
            cnClose()
            If Not strSql0 Is Nothing Then
                strSql0.Length = 0
                strSql0 = Nothing
            End If
            If Not strSql Is Nothing Then
                strSql.Length = 0
                strSql = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Saves pdt as AccountAccessNotAllowed rows by renaming the table before the save; returns
    ''' True unless the save throws.
    ''' </summary>
    Public Function UpdateAccessAllowEntriesForAllUser(ByRef pdt As DataTable) As Boolean
        Const rname As String = "AccountAccessNotAllowed"
        Try
            pdt.TableName = rname
            UpdateDataTableOpenConn(pdt)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateAccessAllowEntriesForAllUser", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists active, enabled users with the account's access row joined on; Au.acno is null for
    ''' users who have no row for pAcNo, and positive passing level and branch each narrow the list.
    ''' </summary>
    Public Function GetAccessAllowEntries(ByVal pAcNo As Long, ByVal intBranchcode As Integer, ByVal intPassingLevel As Integer) As DataTable
        Dim sql As New StringBuilder
        Try
            sql.Append("select u.code,u.name,Au.acno,au.userid from Users u " & _
                        " left outer join  AccountAccessForUsers Au on Au.userid =u.code " & _
                        "and au.acno = " & pAcNo & " " & _
                        " where u.indicator<>9 and (u.disabled is null or u.disabled=0) ")
            If intPassingLevel > 0 Then
                sql.Append(" and u.passinglevel = " & intPassingLevel)
            End If
            If intBranchcode > 0 Then
                sql.Append(" and u.branchcode=" & intBranchcode)
            End If

            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAccessAllowEntries", gModuleName)
        Finally
            If Not sql Is Nothing Then
                sql.Length = 0
                sql = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Lists active, enabled users that have an AccountAccessForUsers row for the account, with
    ''' their branch name; users whose branch is missing from branchmaster drop out through the
    ''' inner join.
    ''' </summary>
    Public Function GetListAllowedUser(ByVal dblacno As Double, ByVal intbranchode As Integer, ByVal intPassinglevel As Integer) As DataTable
        Dim sql As New StringBuilder


        Try
            sql.Append("select u.code as userid,u.name,u.alphacode,u.branchcode,b.name as branchname from Users u inner join AccountAccessForUsers Au on Au.userid =u.code " & _
            " and au.acno = " & dblacno & " inner join branchmaster b on b.code =u.branchcode " & _
            " where u.indicator<>9 and (u.disabled is null or u.disabled=0)")
            If intbranchode > 0 Then
                sql.Append(" and u.branchcode = " & intbranchode)
            End If

            If intPassinglevel > 0 Then
                sql.Append(" and u.passinglevel = " & intPassinglevel)
            End If

            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListAllowedUser", gModuleName)
        End Try


    End Function
    ''' <summary>
    ''' Complement of GetListAllowedUser: active, enabled users with no AccountAccessForUsers row
    ''' for the account, with the same optional branch and passing-level filters.
    ''' </summary>
    Public Function GetListBlockedUser(ByVal dblacno As Double, ByVal intbranchode As Integer, ByVal intPassinglevel As Integer) As DataTable
        Dim sql As New StringBuilder


        Try
            sql.Append("select u.code as userid,u.name,u.alphacode,u.branchcode,b.name as branchname " & _
        " from Users u inner join branchmaster b on b.code =u.branchcode" & _
        " where u.code not in(select userid from    AccountAccessForUsers where   acno = " & dblacno & ")" & _
        " and u.indicator<>9 and (u.disabled is null or u.disabled=0)")
            If intbranchode > 0 Then
                sql.Append(" and u.branchcode = " & intbranchode)
            End If

            If intPassinglevel > 0 Then
                sql.Append(" and u.passinglevel = " & intPassinglevel)
            End If

            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListBlockedUser", gModuleName)
        End Try


    End Function


    ''' <summary>
    ''' Returns all AccountAccessNotAllowed rows for one account.
    ''' </summary>
    Public Function GetRecordforAccountAccessNotAllowed(ByVal pAcNo As Long) As DataTable
        Dim sql As New StringBuilder
        Try
            sql.Append("Select * from  AccountAccessNotAllowed where acno =" & pAcNo)
            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordforAccountAccessNotAllowed", gModuleName)
        Finally
            If Not sql Is Nothing Then
                sql.Length = 0
                sql = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' This overload reads AccountAccessForUsers instead, for one account and one user.
    ''' </summary>
    Public Function GetRecordforAccountAccessNotAllowed(ByVal pAcNo As Long, ByVal intUserId As Integer) As DataTable
        Dim sql As New StringBuilder
        Try
            sql.Append("Select * from  AccountAccessForUsers where acno =" & pAcNo & " and Userid=" & intUserId)
            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordforAccountAccessNotAllowed", gModuleName)
        Finally
            If Not sql Is Nothing Then
                sql.Length = 0
                sql = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletes all AccountAccessNotAllowed rows for the account; returns True when ExecuteQuery
    ''' reports a non-zero result.
    ''' </summary>
    Public Function UnMarkAccessAllowAcno(ByVal dblAcno As Double) As Boolean
        Dim sql As String
        Dim mRes As Object

        Try
            sql = "delete from AccountAccessNotAllowed where acno = " & dblAcno
            mRes = ExecuteQuery(sql)
            Return CInt(mRes) <> 0
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UnMarkAccessAllowAcno", gModuleName)
        Finally
            mRes = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes AccountAccessForUsers rows for the account, for one user when intUserId is positive
    ''' or for all users when it is 0 or below.
    ''' </summary>
    Public Function UnMarkAccessAllowUser(ByVal dblAcno As Double, ByVal intUserId As Integer) As Boolean
        Dim sql As String
        Dim mRes As Object


        Try
            sql = "delete from AccountAccessForUsers where acno =" & dblAcno
            If intUserId > 0 Then
                sql = sql & " and Userid = " & intUserId
            End If

            mRes = ExecuteQuery(sql)
            Return CInt(mRes) <> 0
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UnMarkAccessAllowUser", gModuleName)
        Finally
            mRes = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Lists users who logged in today, have not logged out, and have been logged in longer than
    ''' the span of their Processtime row, ordered by branch.
    ''' </summary>
    Public Function GetWorkingHoursAlert() As DataTable
        Dim sql As String = ""
        Const rname As String = ""
        Try
            Select Case DBType
                Case DataBaseTypeEnum.SQLServer
                    ' datediff(hh) counts hour boundaries, e.g. a 09:50 login at 18:10 gives 9,
                    ' above the 8 of a 09:00 to 17:00 span, so the user is listed.
                    sql = " select login,logout,u.code,u.alphacode,u.branchcode,endtime  from users u inner join Processtime p on u.Processtimecode = p.code " & _
                    "and logout is null  and " & _
                    " CONVERT(nvarchar(30), login, 101) = CONVERT(nvarchar(30), GETDATE(), 101) " & _
                    " and datediff(hh,login,getdate()) > datediff(hh,starttime,endtime) order by u.branchcode "
                Case DataBaseTypeEnum.Oracle
                    ' Oracle subtracts hour-of-day numbers instead, so the same case gives 18 - 9
                    ' = 9 against 17 - 9 = 8.
                    sql = " select login,logout,u.code,u.alphacode,u.branchcode,endtime  from users u inner join Processtime p on u.Processtimecode = p.code " & _
                       "and logout is null  and " & _
                       " to_char(login,'dd-MON-yyyy') = to_char(sysdate,'dd-MON-yyyy') " & _
                       " and (to_char(sysdate,'HH24')-to_char(login,'HH24')) > (to_char(endtime,'HH24')-to_char(starttime,'HH24')) order by u.branchcode "
            End Select

            Return OpenDataTable(sql, rname)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetWorkingHoursAlert", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns every Processtime row, the table whose start and end times GetWorkingHoursAlert
    ''' compares against.
    ''' </summary>
    Public Function GetProcessTime() As DataTable
        Try
            Return OpenDataTable("select * from Processtime")
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetProcessTime", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns one user's creation-form data by alpha code, case-insensitive, with creator and
    ''' authoriser alpha codes, passing-level limits and a localized level description; optional
    ''' filters require authorised status and a creation or change on the working date.
    ''' </summary>
    Public Function GetUserCreationFormData(ByVal userId As String, ByVal workingDate As Date, Optional ByVal pAuthoChecking As Boolean = True, Optional ByVal pDateChecking As Boolean = True) As DataTable
        Dim lclCI As CultureInfo
        Dim rs As DataTable
        Dim sSQL As String = ""
        Try
            ' The UI culture name picks the LevelDesc language; where no row exists for it, the
            ' EN-US description is used through the null-replacement function.
            lclCI = Threading.Thread.CurrentThread.CurrentUICulture

            sSQL = " select U.CODE,U.Name UserName,U.Designation,U.Branchcode,U.mobilenumber,U.EmailId,U.Alphacode,U.identitynumber,U.passinglevel,U.createdby,U.authorisedby, " & _
                " UC.Alphacode CreatedUser,UA.Alphacode AuthoUser, " & _
                " LD.Descr PassingLevelDescr,PL.currencycode,PL.creditcash,PL.creditclearing,PL.credittransfer,PL.debitcash,PL.debitclearing,PL.debittransfer,U.creationdate,U.modificationdate,U.BioLogin,U.PdfInstall,U.BalViewOnEntry,U.BalViewOnAutho,U.BalViewOnEnq,U.ReportRights,U.StopCrossCurrencyCashTrn  " & _
                " from users U " & _
                " left outer join Passinglevel_Net Pl on U.Passinglevel = PL.Code " & _
                " left outer join (SELECT a.Code," + GetIsNullForSQL() + "(b.Descr,a.Descr) AS Descr  " & _
                " FROM LevelDesc a LEFT OUTER JOIN LevelDesc b ON a.Code=b.Code AND UPPER(b.LangID)='" & lclCI.TextInfo.CultureName.ToUpperInvariant() & "' " & _
                " WHERE UPPER(a.LangID)='EN-US') LD on Pl.Code = LD.Code " & _
                " left outer join Users UC on U.createdby = UC.Code " & _
                " left outer join Users UA on U.authorisedby = UA.Code " & _
                " where upper(U.Alphacode)='" & SqlText(userId.ToUpper) & "' "

            ' Authorised values 1 and 2 both pass this check.
            If pAuthoChecking = True Then
                sSQL = sSQL & " and (U.Authorised=1 or U.Authorised=2) "
            End If
            ' A user passes when created on the working date and never modified, or modified on
            ' the working date; Oracle compares formatted date text while SQL Server compares the
            ' stored values directly.
            If pDateChecking = True Then
                Select Case DBType
                    Case DataBaseTypeEnum.Oracle
                        sSQL = sSQL & " and ((to_char(U.creationdate,'dd-Mon-yyyy') ='" & GetDateStringForSQL(workingDate, False) & "'" & _
                                    " and U.modificationdate is null) or " & _
                                    " (to_char(U.modificationdate,'dd-Mon-yyyy') = '" & GetDateStringForSQL(workingDate, False) & "'))"
                    Case DataBaseTypeEnum.SQLServer
                        sSQL = sSQL & " and ((U.creationdate ='" & GetDateStringForSQL(workingDate, False) & "'" & _
                                   " and U.modificationdate is null) or " & _
                                   " (U.modificationdate = '" & GetDateStringForSQL(workingDate, False) & "'))"
                End Select

            End If

            rs = OpenDataTable(sSQL)

            Return rs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, Reflection.MethodInfo.GetCurrentMethod.Name, gModuleName)
        Finally
            lclCI = Nothing
        End Try

    End Function

End Class
