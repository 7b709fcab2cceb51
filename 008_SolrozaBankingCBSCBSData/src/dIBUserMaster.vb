' Data access for internet-banking users: methods build SQL text by concatenation, run it through
' OpenDataTable, ExecuteQuery or UpdateDataTable, and return a DataTable, a flag or a report. Text
' values pass through SqlText, which doubles apostrophes, and comma lists through SqlTextList
' before being placed in the statement; numbers are concatenated directly and dates formatted with
' GetDateStringForSQL. Where syntax differs, several methods branch on DBType, using Oracle forms
' (rownum, sequences, to_Date, BEGIN...END blocks) or the other engine's forms (TOP, bracketed
' names). The PIN generation and printing queries share one shape: a join of branch, user, account
' and account-type tables, a mode-dependent flag and status filter, optional branch and
' customer-range filters, and ordering by branch code. Failures inside each public method's Try
' are rethrown as the result of basGen.LANVOVEXError with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Text

''' <summary>
''' Declares no instance fields; every method builds its statement from its arguments and the two
''' constants below, so one instance can serve repeated calls.
''' </summary>
Public Class dIBUserMaster
       Inherits DataCommon

       ''' <summary>
       ''' Passed to basGen.LANVOVEXError in each Catch so the rethrown error carries this module
       ''' path alongside the method name.
       ''' </summary>
       Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBUserMaster"
       ''' <summary>
       ''' Target of GetSelectQuery in the record lookups and the name given to several returned
       ''' DataTables, including ones whose rows come from multi-table joins.
       ''' </summary>
       Protected Const TableName As String = "IBUserMaster"

       ''' <summary>
       ''' Prepares text for a single-quoted SQL literal by doubling each apostrophe, e.g. it's
       ''' becomes it''s; the caller supplies the surrounding quotes. Only quote characters are
       ''' changed, so the result is meant for placement between quotes, not as a bare number or
       ''' identifier.
       ''' </summary>
       Private Shared Function SqlText(ByVal pValue As String) As String
           Return Replace(pValue, "'", "''")
       End Function

       ''' <summary>
       ''' Turns a comma-separated list into the body of a SQL IN (...) list. Items split on commas
       ''' outside quotes; an unquoted item that parses as a signed Long is emitted as a bare
       ''' number, and anything else, including every quoted item, becomes a quoted literal escaped
       ''' by SqlText. Example: 12, 'ab''c',x y gives 12,'ab''c','xy'. Empty unquoted slots are
       ''' skipped, an explicit '' stays '', and null or empty input yields an empty string.
       ''' </summary>
       Private Shared Function SqlTextList(ByVal pList As String) As String
           Dim result As New StringBuilder
           Dim item As New StringBuilder
           Dim inQuote As Boolean = False
           Dim quoted As Boolean = False
           Dim number As Long
           Dim i As Integer = 0
           ' Appending an empty string turns a null argument into empty text, so the loop runs a
           ' single flush pass and returns an empty result.
           Dim text As String = pList & ""
           ' Runs one step past the last character; that extra pass with i equal to Length flushes
           ' the final item without needing a trailing comma.
           While i <= text.Length
               If i = text.Length OrElse (Not inQuote AndAlso text(i) = ","c) Then
                   ' The quoted flag lets an explicit empty literal '' through, while a bare empty
                   ' slot such as the middle of 1,,2 is dropped.
                   If quoted OrElse item.Length > 0 Then
                       If result.Length > 0 Then result.Append(",")
                       ' Only a leading sign is allowed, in the invariant culture: -5 stays -5, +5
                       ' becomes 5 and 007 becomes 7, while 1.5 or a value beyond the Long range
                       ' fails and falls through to a quoted literal.
                       If Not quoted AndAlso Long.TryParse(item.ToString, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, number) Then
                           result.Append(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
                       Else
                           ' The item buffer holds the unescaped text, so doubling apostrophes
                           ' here is what keeps an embedded quote inside the emitted literal.
                           result.Append("'" & SqlText(item.ToString) & "'")
                       End If
                   End If
                   ' Both the buffer and the quoted flag are reset so the next item starts without
                   ' carrying state from this one.
                   item.Length = 0
                   quoted = False
               ElseIf text(i) = "'"c Then
                   ' Inside quotes, a doubled apostrophe stands for one literal apostrophe and the
                   ' extra increment skips its second half. A lone quote toggles quoting instead,
                   ' so an unterminated quote captures the rest of the input, commas included, as
                   ' one quoted item.
                   If inQuote AndAlso i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                       item.Append("'"c)
                       i += 1
                   Else
                       inQuote = Not inQuote
                       quoted = True
                   End If
               ElseIf inQuote OrElse Not Char.IsWhiteSpace(text(i)) Then
                   item.Append(text(i))
               End If
               i += 1
           End While
           Return result.ToString
       End Function

       ''' <summary>
       ''' Finds a user by ID without regard to case: the argument is trimmed and upper-cased and
       ''' compared with UPPER(UserID), so ' ab1 ' matches a stored Ab1. A null ID fails on Trim and
       ''' is rethrown through the error wrapper.
       ''' </summary>
       Public Function GetRecord(ByVal pUserId As String) As DataTable

           Dim StrSql As String
           Try

               StrSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(UserID)='" & SqlText(pUserId.Trim.ToUpper) & "'"
               Return OpenDataTable(StrSql, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Hands the caller's edited table to UpdateDataTable, which writes its pending row changes
       ''' back; the Boolean returned is whatever that call reports.
       ''' </summary>
       Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
           Try
               Return UpdateDataTable(rs, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Lists sessions that can be rejected. Mode 1 covers administrator logins: IBAdmin rows are
       ''' copied into the scratch table IBTmp, their UserId and UserName decrypted and written
       ''' back, and IBTmp is joined to the admin session and login tables. Mode 2 covers customer
       ''' logins joined through IBUserMaster, accounts and account types. Only these two modes
       ''' build a base query; the branch filter applies to both, the account type and number
       ''' filters only to mode 2.
       ''' </summary>
       Public Function GetRsSessionReject(ByVal pBranch As String, ByVal pAcType As String, ByVal pAcno As String, ByVal pGenMode As Integer) As DataTable

           Dim StrSql As String = "", oClass As New Solroza.General.clsFunctions, i As Integer
           Dim rsTemp As DataTable = New DataTable, cols(0) As DataColumn
           Try
               Try
                   ' Dropping any leftover IBTmp first keeps the CREATE below from colliding with
                   ' a table left by an earlier call; the Finally block drops it again on the way
                   ' out.
                   DropTableExist("IBTmp", True)
                   If pGenMode = 1 Then
                       Dim str As String
                       ' Column types are written per engine; the Oracle branch declares each text
                       ' column twice as wide as the other branch. Both make UserId the primary
                       ' key.
                       If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                           str = "CREATE TABLE IBTmp ( UserId varchar2(128) , UserName varchar2(600) , " & _
                           "Branch number, IsActive number, Pin varchar2(200) , IsPinChange number, " & _
                           "ValidUpto date, CONSTRAINT PK_IBTmp PRIMARY KEY (UserId) ) "
                       Else
                           str = "CREATE TABLE [IBTmp] ( [UserId] [varchar] (64) , [UserName] [varchar] (300) , " & _
                           "[Branch] [int]  , [IsActive] [tinyint] , [Pin] [varchar] (100) , [IsPinChange] [tinyint] , " & _
                           "[ValidUpto] [datetime], CONSTRAINT PK_IBTmp PRIMARY KEY (UserId) ) "
                       End If

                       ExecuteQuery(str, True, 180)
                       ' INSERT ... SELECT maps columns by position, so the select generated for
                       ' IBAdmin has to yield values matching IBTmp's seven columns in the same
                       ' order.
                       ExecuteQuery("insert into IBTmp " & dbHelper.GetSelectQuery("IBAdmin"), True, 180)
                       rsTemp = OpenDataTable("Select * from IBTmp", "IBTmp", True)
                       ' The first column, UserId, becomes the DataTable primary key so each row
                       ' has a key when the decrypted values are written back.
                       cols(0) = rsTemp.Columns(0)
                       rsTemp.PrimaryKey = cols
                       ' Each row's UserId and UserName are replaced by the output of
                       ' oClass.Decrypt3Des; the join below then compares these decrypted IDs with
                       ' IBAdminCurrentSessions.AdminUserId and IBLoginDetails.UserId.
                       For i = 0 To rsTemp.Rows.Count - 1
                           rsTemp.Rows(i).Item("UserId") = oClass.Decrypt3Des(rsTemp.Rows(i).Item("UserId"), Solroza.General.clsFunctions.eSoftware.swCBS)
                           rsTemp.Rows(i).Item("UserName") = oClass.Decrypt3Des(rsTemp.Rows(i).Item("UserName"), Solroza.General.clsFunctions.eSoftware.swCBS)
                       Next
                       ' The session query reads the IBTmp table in the database, not rsTemp, so
                       ' this write-back is what makes the join see decrypted values rather than
                       ' the stored ones.
                       UpdateDataTable(rsTemp)
                       ' Only active administrators (IsActive = 1) that have a current session and
                       ' a login record under the same UniqueId are returned.
                       StrSql = "Select distinct B.Code as BranchCode, B.Name as BranchName, IBA.UserId, " & _
                       "IBAS.UniqueId, IBA.UserName, IBL.LogIn " & _
                       "From BranchMaster B, IBTmp IBA, IBAdminCurrentSessions  IBAS, IBLoginDetails IBL " & _
                       "Where IBA.Branch = B.Code And IBA.UserID = IBAS.AdminUserId And IBA.UserId=IBL.UserId And IBAS.UniqueId=IBL.UniqueId " & _
                       "and IBA.IsActive = 1 "
                   ElseIf pGenMode = 2 Then
                       ' Mode 2 requires a current session, a login record with the same UniqueId
                       ' and an account whose currency matches its account type
                       ' case-insensitively; AC.Name is returned twice, as AccountName and as
                       ' UserName.
                       StrSql = "Select distinct B.Code as BranchCode, B.Name as BranchName, " & _
                       "IB.UserId, IBS.UniqueId, IB.CustId, AC.Name as AccountName, IBL.LogIn, IB.AcNo, " & _
                       "AT.AlphaCode, IB.House, IB.Street, IB.Area, IB.City as CCity, IB.PinCode as CPinCode, " & _
                       "IB.State as CState,IB.OldUserId, AC.Name as UserName" & _
                        " From BranchMaster B, IBUserMaster IB, AccountType AT, Accounts AC, " & _
                       " IBCurrentSessions IBS, IBLoginDetails IBL" & _
                       " where IB.BranchCode = B.Code and IB.AcNo = AC.AcNo and AC.AcType = AT.Code " & _
                       "And UPPER(AC.CurrencyCode)=UPPER(AT.CurrencyCode) and UPPER(Ac.Currencycode) = UPPER(at.currencycode) " & _
                       "And IB.UserId=IBL.UserId And IBS.UniqueId=IBL.UniqueId and IB.UserId = IBS.UserId "
                   End If

                   If pBranch <> "" Then
                       StrSql &= " AND B.CODE='" & SqlText(pBranch) & "'"
                   End If

                   ' Non-short-circuit And evaluates both sides; the account filters are added
                   ' only in mode 2 because the AC alias is not part of the mode 1 join.
                   If pAcType <> "" And pGenMode = 2 Then
                       StrSql &= " AND AC.ACType='" & SqlText(pAcType) & "'"
                   End If

                   If pAcno <> "" And pGenMode = 2 Then
                       StrSql &= " AND AC.ACNO = '" & SqlText(pAcno) & "' "
                   End If

                   StrSql = StrSql & " ORDER BY B.Code"
                   ' The Return expression runs the query before the Finally block drops IBTmp, so
                   ' mode 1 results are read while the scratch table still exists. The DataTable
                   ' is named after IBUserMaster although its rows come from the join.
                   Return OpenDataTable(StrSql, TableName, True)

               Catch ex As Exception
                   Throw basGen.LANVOVEXError(ex, "GetRsSessionReject", gModuleName, True)
               End Try
           Finally
               ' Runs whether the method returns or throws, so the scratch table is removed on
               ' every exit path that reaches the Finally.
               oClass = Nothing
               DropTableExist("IBTmp", True)
           End Try
       End Function

       ''' <summary>
       ''' Selects users eligible for login-PIN generation. pGenMode chooses the filter: -1 and 0
       ''' take authorised users whose PIN flag is unset or null, 1 those already generated, 2 those
       ''' with status 8, and 3 and 4 behave like 0 and 1 on the mobile PIN flag. Modes 0, 1, 3 and
       ''' 4 exclude status 8 and 9, mode -1 excludes only 9. Any other mode adds no flag, status or
       ''' authorisation filter.
       ''' </summary>
       Public Function GetRsForPinGenerate(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, ByVal pGenMode As Short) As DataTable

           Dim StrSql As String
           Try
               ' The base join ties each user to its branch, account, account type and the
               ' branch-level parameters of that type, matching currency codes case-insensitively;
               ' DISTINCT removes repeated rows the joins can yield.
               StrSql = "Select distinct B.Code as BranchCode, B.Name as BranchName, IB.CustId, IB.UserId, AC.Name as AccountName, IB.AcNo, AT.AlphaCode, " & _
                "IB.House, IB.Street, IB.Area, IB.City as CCity, IB.PinCode as CPinCode, " & _
                 "IB.State as CState,IB.OldUserId " & _
                  "From BranchMaster B, IBUserMaster IB, AccountType AT, Accounts AC, AccountTypeBranchParameters ATB" & _
                  " where IB.BranchCode = B.Code and IB.AcNo = AC.AcNo and AC.AcType = AT.Code " & _
                  "and UPPER(Ac.Currencycode) = UPPER(at.currencycode) And ATB.Code = AT.Code and UPPER(Ac.Currencycode) = UPPER(atb.currencycode) "
               If pGenMode = -1 Then
                   ' The null-replacement function from GetIsNullForSQL makes a null flag count as
                   ' 0, so users never marked are treated as not yet generated.
                   StrSql = StrSql & " and " & GetIsNullForSQL() & "(IB.IsPinGenerated,0) = 0 and IB.Authorised = 1 and (" & GetIsNullForSQL() & "(IB.Status,0) <> 9 OR IB.Status Is Null) "
               End If

               ' Mode -1, modes 0 to 2 and modes 3 to 4 sit in separate If blocks, and exactly one
               ' of them adds a filter for each value from -1 to 4.
               If pGenMode = 0 Then
                   StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsPinGenerated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
               ElseIf pGenMode = 1 Then
                   StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsPinGenerated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
               ElseIf pGenMode = 2 Then
                   StrSql = StrSql & "And IB.Authorised = 1 and IB.Status = 8  "
               End If

               If pGenMode = 3 Then
                   StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobPinGenerated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
               ElseIf pGenMode = 4 Then
                   StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobPinGenerated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
               End If

               If pBranch <> "" Then
                   StrSql = StrSql & " AND B.CODE='" & SqlText(pBranch) & "'"
               End If

               ' A customer bound of 0 means no bound on that side; e.g. from 100 and to 0 adds
               ' only CustomerNumber >= 100. The bounds are integers and go into the SQL as
               ' digits.
               If Val(pFromCustId) <> 0 Then
                   StrSql = StrSql & " AND Ac.CustomerNumber >= " & pFromCustId & " "
               End If

               If Val(pToCustId) <> 0 Then
                   StrSql = StrSql & " AND Ac.CustomerNumber <= " & pToCustId & " "
               End If

               StrSql = StrSql & " ORDER BY B.Code"

               Return OpenDataTable(StrSql, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRsForPinGenerate", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Selects authorised users with status other than 9 whose PINs have been generated but not
       ''' yet printed, with branch, account and customer address columns and the stored PIN values
       ''' needed for the print run.
       ''' </summary>
       Public Function GetRsForPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, ByVal pUserIds As String, ByVal pForMobileWeb As Boolean, ByVal pIncludeTrnPin As Boolean) As DataTable

           Dim StrSql As String, StrPins As String, StrMain As String
           Try
               ' False tests the login PIN and transaction PIN flags; True tests their mobile
               ' counterparts with the same structure.
               If pForMobileWeb = False Then
                   StrPins = " and " & GetIsNullForSQL() & "(IB.IsPinGenerated,0) = 1 and " & GetIsNullForSQL() & _
                                              "(IB.IsPinPrinted,0) = 0 "
                   ' With pIncludeTrnPin a row also needs at least one transaction PIN, first or
                   ' second, generated and unprinted; this is joined by AND, so a user whose login
                   ' PIN is already printed is not returned even when a transaction PIN is
                   ' pending.
                   If pIncludeTrnPin Then
                       StrPins = StrPins & " and ((" & GetIsNullForSQL() & _
                                              "(IB.IsTPinGenerated,0) = 1 and " & GetIsNullForSQL() & _
                                               "(IB.IsTPinPrinted,0) = 0) "
                       StrPins = StrPins & "OR (" & GetIsNullForSQL() & _
                                               "(IB.IsTPin2Generated,0) = 1 and " & GetIsNullForSQL() & _
                                               "(IB.IsTPin2Printed,0) = 0))"
                   End If
               Else
                   StrPins = " and " & GetIsNullForSQL() & "(IB.IsMobPinGenerated,0) = 1 and " & GetIsNullForSQL() & _
                                               "(IB.IsMobPinPrinted,0) = 0 "
                   If pIncludeTrnPin Then
                       StrPins = StrPins & " and ((" & GetIsNullForSQL() & _
                                              "(IB.IsMobTPinGenerated,0) = 1 and " & GetIsNullForSQL() & _
                                               "(IB.IsMobTPinPrinted,0) = 0) "
                       StrPins = StrPins & "OR (" & GetIsNullForSQL() & _
                                               "(IB.IsMobTPin2Generated,0) = 1 and " & GetIsNullForSQL() & _
                                               "(IB.IsMobTPin2Printed,0) = 0))"
                   End If
               End If


               StrMain = "Select distinct B.Code as BCode, B.Name as BranchName, IB.CustId, IB.UserId, AC.Name as CName, " & _
                      "IB.AcNo, AT.AlphaCode, " & _
                     " B.ADDRESS1 AS BADD1,B.ADDRESS2 AS BADD2,B.ADDRESS3 AS BADD3,B.CITY AS BCITY,B.PIN AS BPINCODE,B.STATE AS BSTATE, " & _
                      "IB.House, IB.Street, IB.Area, IB.City as CCity, IB.PinCode as CPinCode, " & _
                      "IB.State as CState, IB.OldUserId, IB.Pin, IB.TPin, IB.TPin2, IB.MobPin, IB.MobTPin, IB.MobTPin2, " & _
                      " c.ResAddress1, c.ResAddress2, c.ResAddress3, c.ResCity, c.ResPin, " & _
                      "c.OfficeAddress1, c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin" & _
                      " From BranchMaster B, IBUserMaster IB, AccountType AT, Accounts AC, AccountTypeBranchParameters ATB," & _
                      " Customer C where Ac.CustomerNumber=C.Code and IB.BranchCode = B.Code and IB.AcNo = AC.AcNo and AC.AcType = AT.Code " & _
                      "and UPPER(Ac.Currencycode) = UPPER(at.currencycode) And ATB.Code = AT.Code and UPPER(Ac.Currencycode) = UPPER(atb.currencycode) " & _
                      "and IB.Authorised = 1 and (" & GetIsNullForSQL() & "(IB.Status,0) <> 9 OR IB.Status Is Null) " & StrPins

               If pBranch <> "" Then
                   StrMain = StrMain & " AND B.CODE='" & SqlText(pBranch) & "'"
               End If

               If Val(pFromCustId) <> 0 Then
                   StrMain = StrMain & " AND Ac.CustomerNumber >= " & pFromCustId & " "
               End If

               If Val(pToCustId) <> 0 Then
                   StrMain = StrMain & " AND Ac.CustomerNumber <= " & pToCustId & " "
               End If

               ' pUserIds is a comma list passed through SqlTextList, e.g. ab01, 'x''y' becomes
               ' 'ab01','x''y' inside IN (...); a blank or null list adds no filter.
               If Trim(pUserIds & "") <> "" Then
                   StrMain = StrMain & " AND IB.UserId in (" & SqlTextList(pUserIds) & ") "
               End If

               StrMain = StrMain & " ORDER BY B.Code"

               Return OpenDataTable(StrMain, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRsForPinPrinting", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Runs strQuery as given, or when it is blank builds the default statement marking a
       ''' customer's transaction PIN as printed on every IBUserMaster row with that CustId: flag
       ''' set, operator and working date stored, and the print count incremented with null treated
       ''' as 0, so a first print stores 1. pCustId and pUserID are used only by the default
       ''' statement, and a null strQuery fails on Trim.
       ''' </summary>
       Public Function UpdateByExecuteCmd(ByVal strQuery As String, ByVal pCustId As Integer, ByVal pUserID As Integer, ByVal pWorkingDate As Date) As Boolean
           Try

               If strQuery.Trim.Length = 0 Then
                   strQuery = "UPDATE IBUserMaster Set ISTPINPRINTED=1,TPINPRINTEDOPR=" & pUserID & ",TPINPRINTEDDATETIME='" & GetDateStringForSQL(pWorkingDate, False) & "',NOOFTIMESTPINPRINTED=" & GetIsNullForSQL() & "(NOOFTIMESTPINPRINTED,0)+1 WHERE CUSTID = " & pCustId
               End If

               ExecuteQuery(strQuery, True, 180)
               Return True
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "UpdateByExecuteCmd", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Finds the numeric suffix for a new user ID with prefix iPrefID. It starts from the
       ''' highest numuserid recorded for the prefix and tests prefix plus that number against
       ''' UserId and OldUserId; while the candidate is taken, it re-reads the highest numuserid for
       ''' the matched row's alphauserid, adopts that prefix and tries one more. Example: prefix ab
       ''' with maximum 4 tests AB4; if taken and the top for ab is 4, it tests AB5 and returns 5
       ''' when free.
       ''' </summary>
       Public Function GetNextMemberID(ByRef iPrefID As String) As Integer
           Dim strSelect As String
           Dim rsChk As DataTable
           Dim UserID As String = ""
           Dim iCustId As Integer

           Try
               ' Fallback used only if the MAX query yields no row or a null; the null-replaced
               ' MAX normally returns one row holding 0 for an unused prefix.
               iCustId = 1
               strSelect = "select (" & GetIsNullForSQL() & "(max(numuserid),0)) as NextID from ibusermaster where UPPER(alphauserid) = '" & SqlText(iPrefID.ToUpper) & "'"
               rsChk = OpenDataTable(strSelect, TableName, True)
               If Not rsChk Is Nothing Then
                   If rsChk.Rows.Count <> 0 Then
                       ' A null maximum keeps the fallback; Val accepts both a numeric value and
                       ' numeric text before CInt converts it.
                       If Not IsDBNull(rsChk.Rows(0).Item(0)) Then
                           iCustId = CInt(Val(rsChk.Rows(0).Item(0)))
                       End If
                   End If
               End If
               Do

                   ' A suffix of 0 is written as no digits, so for an unused prefix the first
                   ' candidate is the prefix alone, and a returned 0 means the bare prefix is the
                   ' ID.
                   If iCustId = 0 Then
                       UserID = ""
                   Else
                       UserID = iCustId.ToString()
                   End If

                   ' The candidate is compared upper-cased against UPPER(userid) and as-is against
                   ' OldUserId; a match in either column makes it unavailable.
                   strSelect = "select  alphauserid, numuserid, userid from ibusermaster where UPPER(userid) = '" & SqlText((iPrefID & UserID).ToUpper) & "' or OldUserId='" & SqlText((iPrefID & UserID).ToUpper) & "'"
                   rsChk = OpenDataTable(strSelect, TableName, True)

                   If rsChk.Rows.Count > 0 Then
                       ' Both branches fetch the one row with the largest numuserid for the
                       ' matched prefix; the Oracle form compares upper-cased text and limits with
                       ' rownum, the other uses TOP 1 and compares the stored prefix directly.
                       If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                           strSelect = "select * from (select alphauserid, nvl(numuserid,0) as numuserid from ibusermaster where UPPER(alphauserid) = '" & rsChk.Rows(0).Item("alphauserid").ToString().ToUpper & "' order by numuserid desc) where rownum < 2"
                       Else
                           strSelect = "select top 1 alphauserid, isnull(numuserid,0) as numuserid from ibusermaster where alphauserid = '" & rsChk.Rows(0).Item("alphauserid") & "' order by numuserid desc"
                       End If
                       rsChk = OpenDataTable(strSelect, TableName, True)
                       ' iPrefID is ByRef, so the caller receives the prefix exactly as stored on
                       ' that row, which may differ in case from what it passed in.
                       iPrefID = rsChk.Rows(0).Item(0)
                       ' The next candidate is one above the highest suffix in use; the loop tests
                       ' it again because an OldUserId can still hold that value.
                       iCustId = Val(rsChk.Rows(0).Item(1)) + 1
                   Else
                       Exit Do
                   End If
               Loop
               GetNextMemberID = iCustId

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetNextMemberID", gModuleName, True)
           Finally
               rsChk = Nothing
           End Try

       End Function

       ''' <summary>
       ''' Reports whether the customer already has a primary ('P') user and, if so, returns its
       ''' AlphaUserID and UserID through the ByRef arguments, with nulls turned into empty strings.
       ''' When none is found, execution reaches End Function, so the function returns False and
       ''' leaves both outputs unchanged.
       ''' </summary>
       Public Function CheckCustIDExists(ByVal pCustomerNo As Integer, ByRef poutPrefUserID As String, ByRef poutUserID As String) As Boolean
           Dim strselect As String
           Dim rs As DataTable

           Try
               ' Both branches take at most one row, rownum < 2 on Oracle and TOP 1 otherwise;
               ' with several primary rows the query sets no order for which one is returned.
               If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                   strselect = "select " & dbHelper.GetFieldNames("ibusermaster") & " from ibusermaster where UsrType='P' and custid=" & pCustomerNo & " and rownum < 2"
               Else
                   strselect = "select top 1 " & dbHelper.GetFieldNames("ibusermaster") & " from ibusermaster where UsrType='P' and custid=" & pCustomerNo
               End If

               rs = OpenDataTable(strselect, TableName, True)

               If Not (rs Is Nothing) Then
                   If rs.Rows.Count > 0 Then
                       ' IIf evaluates both arguments, which here are plain column reads; a null
                       ' column becomes an empty string and any other value is converted to text
                       ' on assignment.
                       poutPrefUserID = IIf(IsDBNull(rs.Rows(0).Item("AlphaUserID")) = True, "", rs.Rows(0).Item("AlphaUserID"))
                       poutUserID = IIf(IsDBNull(rs.Rows(0).Item("UserID")) = True, "", rs.Rows(0).Item("UserID"))
                       Return True
                   End If
               End If

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "CheckCustIDExists", gModuleName, True)
           Finally
               rs = Nothing
           End Try

       End Function

       ''' <summary>
       ''' Saves internet-banking settings for a customer: the Customer row gets the allowed flag,
       ''' preferred user ID, e-mail addresses, provider and mobile, and the primary IBUserMaster
       ''' row gets address type, mobile, provider and the optional security flags. The customer's
       ''' cell detail rows are then replaced by a single row when both provider and number are
       ''' positive.
       ''' </summary>
       Public Function UpdateCustIBPrefID(ByVal pCustomerNo As Integer, ByVal pIBPrefUserID As String, ByVal pCustEMail As String, ByVal pTransEMail As String, ByVal pEmailPwdRequired As Short, ByVal pMobNo As String, ByVal pProviderId As Short, ByVal pSMSPwdRequired As Short, ByVal pEBankAllowed As Short, ByVal pThumbImpressionReq As Short, ByVal pSecurityQuestionReq As Short, ByVal pImageCaptchaReq As Short, ByVal pAllowAddressType As Short) As Boolean

           Dim strSql As String
           Try

               ' Oracle receives the two updates inside a BEGIN ... END; block so they go as one
               ' command; the other branch sends them as a semicolon-separated batch.
               If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                   ' Val keeps only the leading numeric part of pMobNo, so 98x stores 98 and empty
                   ' or non-numeric text stores 0.
                   strSql = "Begin " & "update customer set ebankallowed=" & pEBankAllowed & ",prefibuserid='" & SqlText(pIBPrefUserID) & "',EMailId='" & SqlText(pCustEMail) & "',TransEmailId='" & SqlText(pTransEMail) & "',CellProvider1=" & pProviderId & ",CellNo1=" & Val(pMobNo) & " where code=" & pCustomerNo & ""
                   ' A negative value for any of the five optional flags omits its assignment and
                   ' leaves that column unchanged; e.g. pSMSPwdRequired = -1 drops the
                   ' SMSPwdRequired clause. EmailPwdRequired carries a trailing comma and the
                   ' others a leading one, and AddressType and Mobile are always present, so the
                   ' SET list stays well formed whatever is omitted.
                   strSql = strSql + ";" & "update ibusermaster set AddressType=" & pAllowAddressType & "," & IIf(pEmailPwdRequired >= 0, "EmailPwdRequired=" & pEmailPwdRequired & ",", "") & "Mobile=" & Val(pMobNo) & ",CellProviderId=" & pProviderId & IIf(pSMSPwdRequired >= 0, ",SMSPwdRequired=" & pSMSPwdRequired & "", "") & IIf(pThumbImpressionReq >= 0, ",ThumbImpressionReq=" & pThumbImpressionReq & "", "") & IIf(pSecurityQuestionReq >= 0, ",SecurityQuestionReq=" & pSecurityQuestionReq & "", "") & IIf(pImageCaptchaReq >= 0, ",ImageCaptchaReq=" & pImageCaptchaReq & "", "") & " where CustId=" & pCustomerNo & " and UsrType='P'; " & "end;"
               Else
                   strSql = "update customer set ebankallowed=" & pEBankAllowed & ",prefibuserid='" & SqlText(pIBPrefUserID) & "',EMailId='" & SqlText(pCustEMail) & "',TransEmailId='" & SqlText(pTransEMail) & "',CellProvider1=" & pProviderId & ",CellNo1=" & Val(pMobNo) & " where code=" & pCustomerNo
                   strSql = strSql + ";" & "update ibusermaster set AddressType=" & pAllowAddressType & "," & IIf(pEmailPwdRequired >= 0, "EmailPwdRequired=" & pEmailPwdRequired & ",", "") & "Mobile=" & Val(pMobNo) & ",CellProviderId=" & pProviderId & IIf(pSMSPwdRequired >= 0, ",SMSPwdRequired=" & pSMSPwdRequired & "", "") & IIf(pThumbImpressionReq >= 0, ",ThumbImpressionReq=" & pThumbImpressionReq & "", "") & IIf(pSecurityQuestionReq >= 0, ",SecurityQuestionReq=" & pSecurityQuestionReq & "", "") & IIf(pImageCaptchaReq >= 0, ",ImageCaptchaReq=" & pImageCaptchaReq & "", "") & " where CustId=" & pCustomerNo & " and UsrType='P'"
               End If
               ' Both updates go in this one ExecuteQuery call; the cell detail delete and insert
               ' follow as separate calls.
               ExecuteQuery(strSql, True, 180)

               ' The delete always runs, so a customer saved with provider 0 or a zero mobile is
               ' left with no cell detail row.
               strSql = "Delete from Custcelldetails where CustId=" & pCustomerNo
               ExecuteQuery(strSql, True, 180)

               If pProviderId > 0 AndAlso Val(pMobNo & "") > 0 Then
                   ' This insert stores pMobNo as the original text in quotes, while the updates
                   ' above stored its numeric Val.
                   strSql = "Insert into Custcelldetails (CustId,CellNo,ProviderId,Status) values (" & pCustomerNo & ",'" & pMobNo & "'," & pProviderId & ",1)"
                   ExecuteQuery(strSql, True, 180)
               End If

               Return True
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "UpdateCustIBPrefID", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Sets the name on every IBUserMaster row for the customer, not only the primary one, after
       ''' doubling apostrophes in the new name.
       ''' </summary>
       Public Function UpdateCustomerName(ByVal pCustomerNo As Long, ByVal pNewName As String) As Boolean
           Dim strSql As String
           Dim strNewName As String
           Try
               strNewName = Replace(pNewName, "'", "''")
               strSql = "update ibusermaster set name='" & strNewName & "' where custid=" & pCustomerNo
               ExecuteQuery(strSql, True, 180)

               Return True
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "UpdateCustomerName", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Selects users eligible for transaction-PIN generation. Besides the base join used for
       ''' login PINs, the user needs an IBMenuRights row whose AccessRights has '1' at position 11
       ''' and '1111' at positions 19 to 22. pGenFor picks which flags are tested (1 first
       ''' transaction PIN, 2 second, 3 either), and pGenMode keeps the meanings of
       ''' GetRsForPinGenerate: 0 unset, 1 set, 2 status 8, 3 and 4 the mobile equivalents.
       ''' </summary>
       Public Function GetRsForTrnPinGenerate(ByVal pBranch As String, ByVal pGenFor As Integer, ByVal pGenMode As Integer, ByVal pFromCustId As Integer, ByVal pToCustId As Integer) As DataTable

           Dim StrSql As String
           Try

               StrSql = "Select distinct B.Code as BranchCode, B.Name as BranchName, IB.CustId, IB.UserId, AC.Name as AccountName, IB.AcNo, AT.AlphaCode, " & _
                      "IB.House, IB.Street, IB.Area, IB.City as CCity, IB.PinCode as CPinCode, " & _
                       "IB.State as CState,IB.OldUserId " & _
                      "From BranchMaster B, IBUserMaster IB, AccountType AT, Accounts AC, AccountTypeBranchParameters ATB," & _
                      " IBMenuRights IBMR where IB.UserId = IBMR.UserId and " & GetSubStringForSQL() & "(IBMR.AccessRights,11,1) = '1' and " & GetSubStringForSQL() & "(IBMR.AccessRights,19,4) = '1111'" & _
                      " and IB.BranchCode = B.Code and IB.AcNo = AC.AcNo and AC.AcType = AT.Code and UPPER(Ac.Currencycode) = UPPER(at.currencycode) And ATB.Code = AT.Code and UPPER(Ac.Currencycode) = UPPER(atb.currencycode) "

               ' A pGenFor or pGenMode outside the listed values adds no flag, authorisation or
               ' status filter.
               Select Case pGenFor
                   Case 1
                       If pGenMode = 0 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsTPinGenerated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 1 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsTPinGenerated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 2 Then
                           StrSql = StrSql & "And IB.Authorised = 1 and IB.Status = 8  "
                       ElseIf pGenMode = 3 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobTPinGenerated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 4 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobTPinGenerated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       End If
                   Case 2
                       If pGenMode = 0 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsTPin2Generated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 1 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsTPin2Generated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 2 Then
                           StrSql = StrSql & "And IB.Authorised = 1 and IB.Status = 8  "
                       ElseIf pGenMode = 3 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobTPin2Generated,0) = 0 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 4 Then
                           StrSql = StrSql & "And " & GetIsNullForSQL() & "(IB.IsMobTPin2Generated,0) = 1 and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       End If
                   Case 3
                       If pGenMode = 0 Then
                           ' For pGenFor 3 the two flags are joined by OR: mode 0 picks users
                           ' missing either transaction PIN, mode 1 users already holding either
                           ' one.
                           StrSql = StrSql & "And (" & GetIsNullForSQL() & "(IB.IsTPinGenerated,0) = 0 or " & GetIsNullForSQL() & "(IB.IsTPin2Generated,0) = 0) and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 1 Then
                           StrSql = StrSql & "And (" & GetIsNullForSQL() & "(IB.IsTPinGenerated,0) = 1 or " & GetIsNullForSQL() & "(IB.IsTPin2Generated,0) = 1) and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 2 Then
                           StrSql = StrSql & "And IB.Authorised = 1 and IB.Status = 8  "
                       ElseIf pGenMode = 3 Then
                           StrSql = StrSql & "And (" & GetIsNullForSQL() & "(IB.IsMobTPinGenerated,0) = 0 or " & GetIsNullForSQL() & "(IB.IsMobTPin2Generated,0) = 0) and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       ElseIf pGenMode = 4 Then
                           StrSql = StrSql & "And (" & GetIsNullForSQL() & "(IB.IsMobTPinGenerated,0) = 1 or " & GetIsNullForSQL() & "(IB.IsMobTPin2Generated,0) = 1) and IB.Authorised = 1 and " & GetIsNullForSQL() & "(IB.Status,0) not in (8,9) "
                       End If
               End Select


               If pBranch <> "" Then
                   StrSql = StrSql & " AND B.CODE='" & SqlText(pBranch) & "'"
               End If

               If Val(pFromCustId) <> 0 Then
                   StrSql = StrSql & " AND Ac.CustomerNumber >= " & pFromCustId & " "
               End If

               If Val(pToCustId) <> 0 Then
                   StrSql = StrSql & " AND Ac.CustomerNumber <= " & pToCustId & " "
               End If

               StrSql = StrSql & " ORDER BY B.Code"

               Return OpenDataTable(StrSql, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRsForTrnPinGenerate", gModuleName, True)
           End Try
       End Function


       ''' <summary>
       ''' Lists users with at least one transaction PIN generated but unprinted, on the web flags
       ''' or, with pForMobileWeb, the mobile flags, under the same menu-rights test as
       ''' GetRsForTrnPinGenerate. Unlike GetRsForPinPrinting, status 8 is excluded as well as 9,
       ''' and the login PIN state is not checked.
       ''' </summary>
       Public Function GetRsForTrnPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, ByVal pUserIds As String, ByVal pForMobileWeb As Boolean) As DataTable

           Dim StrSql As String, StrPins As String = "", StrMain As String
           Try
               StrMain = "Select distinct B.Code as BCode, B.Name as BranchName, IB.CustId, IB.UserId, AC.Name as CName, " & _
                      "IB.AcNo, AT.AlphaCode, " & _
                       " B.ADDRESS1 AS BADD1,B.ADDRESS2 AS BADD2,B.ADDRESS3 AS BADD3,B.CITY AS BCITY,B.PIN AS BPINCODE,B.STATE AS BSTATE, " & _
                      "IB.House, IB.Street, IB.Area, IB.City as CCity, IB.PinCode as CPinCode, " & _
                      "IB.State as CState, IB.OldUserId, IB.TPin, IB.TPin2, IB.MobTPin, IB.MobTPin2, " & _
                      "c.ResAddress1, c.ResAddress2, c.ResAddress3, c.ResCity, c.ResPin, " & _
                      "c.OfficeAddress1, c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin" & _
                      " From BranchMaster B, IBUserMaster IB, AccountType AT, Accounts AC, AccountTypeBranchParameters ATB," & _
                       " IBMenuRights IBMR, Customer C where Ac.CustomerNumber=C.Code and IB.UserId = IBMR.UserId and " & GetSubStringForSQL() & "(IBMR.AccessRights,11,1) = '1' and " & GetSubStringForSQL() & "(IBMR.AccessRights,19,4) = '1111'" & _
                      " and IB.BranchCode = B.Code and IB.AcNo = AC.AcNo and AC.AcType = AT.Code " & _
                      "and UPPER(Ac.Currencycode) = UPPER(at.currencycode) And ATB.Code = AT.Code and UPPER(Ac.Currencycode) = UPPER(atb.currencycode) and " & _
                      GetIsNullForSQL() & "(IB.Status,0) not in (8,9) and IB.Authorised = 1 "

               If pForMobileWeb = False Then
                   StrPins = " and ((" & GetIsNullForSQL() & "(IB.IsTPinGenerated,0) = 1 and " & GetIsNullForSQL() & "(IB.IsTPinPrinted,0) = 0) "
                   StrPins = StrPins & "OR (" & GetIsNullForSQL() & "(IB.IsTPin2Generated,0) = 1 and " & GetIsNullForSQL() & "(IB.IsTPin2Printed,0) = 0))"
               Else
                   StrPins = " and ((" & GetIsNullForSQL() & "(IB.IsMobTPinGenerated,0) = 1 and " & GetIsNullForSQL() & "(IB.IsMobTPinPrinted,0) = 0) "
                   StrPins = StrPins & "OR (" & GetIsNullForSQL() & "(IB.IsMobTPin2Generated,0) = 1 and " & GetIsNullForSQL() & "(IB.IsMobTPin2Printed,0) = 0))"
               End If
               ' The PIN filter is appended before the optional branch, customer-range and
               ' user-list filters, and all of them combine by AND.
               StrMain = StrMain & StrPins

               If pBranch <> "" Then
                   StrMain = StrMain & " AND B.CODE='" & SqlText(pBranch) & "'"
               End If

               If Val(pFromCustId) <> 0 Then
                   StrMain = StrMain & " AND Ac.CustomerNumber >= " & pFromCustId & " "
               End If

               If Val(pToCustId) <> 0 Then
                   StrMain = StrMain & " AND Ac.CustomerNumber <= " & pToCustId & " "
               End If

               If Trim(pUserIds & "") <> "" Then
                   StrMain = StrMain & " AND IB.UserId in (" & SqlTextList(pUserIds) & ") "
               End If

               StrMain = StrMain & " ORDER BY B.Code"
               Return OpenDataTable(StrMain, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRsForTrnPinPrinting", gModuleName, True)
           End Try

       End Function


       ''' <summary>
       ''' Returns the primary ('P') user row for a customer; the table is empty when none exists.
       ''' </summary>
       Public Function GetRecordByCustID(ByVal pCustId As Long) As DataTable

           Dim StrSql As String
           Try

               StrSql = dbHelper.GetSelectQuery(TableName) & " where CustId=" & pCustId & " and UsrType='P'"
               Return OpenDataTable(StrSql, TableName, True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetRecordByCustID", gModuleName, True)
           End Try

       End Function


       ''' <summary>
       ''' Builds a report of internet-banking transactions for one date. Type 0 reads posted,
       ''' authorised type 11 ledger entries, leaving out accounts listed as EBankHOAcNo in
       ''' BranchHOAccounts; types 1 and 2 read IBTrnLog rows paired by tScrollId, type 1 with
       ''' status below 5 other than 1 and type 2 with status above 5. When the query is empty or
       ''' the template fails to load, blndata is False and Nothing is returned.
       ''' </summary>
       Public Function GetInternetTranIDWiseRep(ByRef blndata As Boolean, ByVal pFromCurrency As String, ByVal mScrollDate As Date, ByVal mWorkingDate As DateTime, ByVal pReportType As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

           Dim StrSql As String, strCurr As String, strstatus As String

           Dim objReport As New clsCallReport, strTableName As String
           Dim mrsReptype As DataTable

           Dim txtBranchName As CrystalDecisions.CrystalReports.Engine.TextObject
           Dim txtWorkingDate As CrystalDecisions.CrystalReports.Engine.TextObject
           Dim txtUser As CrystalDecisions.CrystalReports.Engine.TextObject

           Dim sformulas As String
           Try

               StrSql = ""

               ' ALL in any case means no currency filter; strCurr then stays Nothing, which
               ' concatenates as empty text.
               If UCase(pFromCurrency) <> "ALL" Then
                   strCurr = " and UPPER(a.CurrencyCode) = '" & SqlText(pFromCurrency.ToUpper) & "'"
                   sformulas = " and UPPER(currencycode)='" & SqlText(pFromCurrency.ToUpper) & "'"
               End If

               If pReportType = 0 Then
                   ' A scroll date other than the working date is read from MonthlyTransactions;
                   ' the working date itself is read from DailyTransactions.
                   If mScrollDate <> mWorkingDate Then
                       strTableName = "trn" & mScrollDate.ToString(SQLDATEFORMAT(False))
                       strTableName = "MonthlyTransactions"
                       StrSql = " select a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars,a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency,  b.currencycode as aCurrency,a.currencyamount,a.crdr  from  " & strTableName & " a, Accounts b Where a.acno = b.acno and  a.status = 0 And a.Authorised = 1  and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype  and (a.fritransindicator is null or a.fritransindicator = 0)  and a.vouchertakenfrom not in (191,192,195,201)  and a.type<26 and a.Type = 11 and a.acno not in (Select Distinct EBankHOAcNo from BranchHOAccounts) " & strCurr
                   Else
                       StrSql = " select a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars,a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency,  b.currencycode as aCurrency,a.currencyamount,a.crdr  from DailyTransactions a, Accounts b  Where a.acno = b.acno and  a.status = 0 And a.Authorised = 1  and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype  and (a.fritransindicator is null or a.fritransindicator = 0)  and a.vouchertakenfrom not in (191,192,195,201)  and a.type<26 and a.Type = 11 and a.acno not in (Select Distinct EBankHOAcNo from BranchHOAccounts) " & strCurr
                   End If

                   ' Sorting by batch, then crdr descending, then auto keeps each batch's entries
                   ' together in a fixed order.
                   StrSql = StrSql & " order by a.tdbatchnumber,a.crdr desc,a.auto "

               ElseIf pReportType = 1 Or pReportType = 2 Then
                   If UCase(pFromCurrency) <> "ALL" Then
                       strCurr = " and UPPER(i.CurrencyCode) = '" & SqlText(pFromCurrency.ToUpper) & "' "
                   End If

                   If pReportType = 1 Then
                       strstatus = " and i.status < 5 and i.status <> 1  "
                   End If
                   If pReportType = 2 Then
                       strstatus = " and i.status > 5 "
                   End If
                   ' The self-join pairs IBTrnLog rows sharing a tScrollId where both have crdr
                   ' DR, returning one row's account as facno and the paired row's as tacno.
                   StrSql = " Select i.acno as facno,i2.acno as tacno, i.particulars,  i.amount , i.CurrencyCode as tCurrency, " & GetIsNullForSQL() & "(i.status,0) as status, i.tscrollid " & _
                             "  From IBTrnLog i, IBTrnLog i2  Where i.tScrollId = i2.tScrollid and UPPER(i.crdr) = 'DR' and UPPER(i2.crdr) = 'DR'  " & _
                             " and i.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "'   " & strstatus & strCurr

                   StrSql = StrSql & " order by i.tScrollId ,i.crdr desc  "

               End If

               ' The unnamed DataTable is bound directly as the report's first table source below.
               mrsReptype = OpenDataTable(StrSql, "", True)
               ' Exit Function without assigning the result returns Nothing; blndata is how the
               ' caller tells an empty result from a built report.
               If mrsReptype.Rows.Count <= 0 Then
                   blndata = False
                   Exit Function
               End If
               If pReportType = 0 Then
                   ' Type 0 loads template 9010 and the other types 10060; each must contain
                   ' txtBrName and txtUser in PageHeaderArea1 and txtSysDate in PageFooterArea1
                   ' for the lookups below to find them.
                   If objReport.GetReport(9010, EnumClass.RptFileTypeEnum.eRptFileOption_Text, True) Then
                       objReport.m_Report.Database.Tables(0).SetDataSource(mrsReptype)
                       txtBranchName = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBrName")
                       ' The branch name is blanked, while the date and user/terminal labels come
                       ' from the arguments rather than from the query.
                       txtBranchName.Text = ""

                       txtWorkingDate = objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysDate")
                       txtWorkingDate.Text = "System Date " & workingdate


                       txtUser = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser")
                       txtUser.Text = "User Id " & userid & "/" & terminalid
                   Else
                       blndata = False
                       Exit Function
                   End If
               Else
                   If objReport.GetReport(10060, EnumClass.RptFileTypeEnum.eRptFileOption_Text, True) Then
                       objReport.m_Report.Database.Tables(0).SetDataSource(mrsReptype)
                       txtBranchName = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBrName")
                       txtBranchName.Text = ""

                       txtWorkingDate = objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysDate")
                       txtWorkingDate.Text = "System Date " & workingdate


                       txtUser = objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser")
                       txtUser.Text = "User Id " & userid & "/" & terminalid
                   Else
                       blndata = False
                       Exit Function
                   End If
               End If

               blndata = True
               GetInternetTranIDWiseRep = objReport.m_Report
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetInternetTranidWiseRep", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Totals type 11 transactions on the accounts listed as EBankHOAcNo in BranchHOAccounts,
       ''' per branch, date and currency, from pFromDate to pToDate inclusive. crdr codes up to 3
       ''' sum into CrAmt and 4 and above into DrAmt; e.g. rows of 100 with crdr 1 and 40 with crdr
       ''' 4 give CrAmt 100 and DrAmt 40.
       ''' </summary>
       Public Function GetIBSummationData(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal mWorkingDate As Date, ByVal pCurrencyCode As String) As DataTable

           Dim StrSql As String = "", StrCurre As String = ""

           Try

               ' ALL in any case, or a blank code, means all currencies.
               If UCase(pCurrencyCode) <> "ALL" And Trim(pCurrencyCode) <> "" Then
                   StrCurre = " and UPPER(d.CurrencyCode) = '" & SqlText(pCurrencyCode.ToUpper) & "' "
               End If

               StrSql = "select d.Currencycode, d.trndate, d.branchcode, B.Name, " & _
                   "sum(case when d.crdr <= 3 then d.amount else 0 end) CrAmt, " & _
                   " sum(case when d.crdr >= 4 then d.amount else 0 end) DrAmt " & _
                   " from dailytransactions d, BranchMaster B " & _
                   " where  d.BranchCode = B.Code and d.Type = 11 and d.trnDate between '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                   " and '" & GetDateStringForSQL(pToDate, False) & "' " & StrCurre & _
                   " and d.acno in (select distinct EBankHOAcNo from BranchHOAccounts) " & _
                   " group by d.branchcode, B.Name, d.trndate, d.Currencycode"

               ' UNION ALL keeps daily and monthly groups separate, so a branch, date and currency
               ' found in both tables appears as two rows rather than one summed row.
               StrSql = StrSql & " UNION All select d.Currencycode, d.trndate, d.branchcode, B.Name, " & _
                   "sum(case when d.crdr <= 3 then d.amount else 0 end) CrAmt, " & _
                   " sum(case when d.crdr >= 4 then d.amount else 0 end) DrAmt " & _
                   " from Monthlytransactions d, BranchMaster B " & _
                   "where d.BranchCode = B.Code and d.Type = 11 and d.trnDate between '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                   " and '" & GetDateStringForSQL(pToDate, False) & "' " & StrCurre & _
                   " and d.acno in (select distinct EBankHOAcNo from BranchHOAccounts) " & _
                   " group by d.branchcode, B.Name, d.trndate, d.Currencycode"

               ' This ORDER BY applies to the combined result and refers to the output column
               ' names.
               StrSql = StrSql & " Order By trnDate, BranchCode "
               Return OpenDataTable(StrSql, "", True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetIBSummationData", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Records a PIN change with old and new values, operator, terminal and client IP. The
       ''' Oracle insert draws Auto from SEQ_IBPinGenerateHistory; the other insert omits Auto and
       ''' leaves it to the database. pPinType goes in unquoted, so it must be numeric text.
       ''' </summary>
       Public Function AddInIBPinGenerateHistory(ByVal pPinType As String, ByVal pCustId As Integer, ByVal pUserID As String, ByVal pOldPassWord As String, ByVal pNewPassword As String, ByVal pGenerateDateTime As DateTime, ByVal pWorkingDate As DateTime, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean

           Try
               If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                   ' GenerateTime joins the date text from GetDateStringForSQL with the current
                   ' clock time from TimeOfDay, so the time of day inside pGenerateDateTime is not
                   ' used; the to_Date mask expects that date text in dd-Mon-yyyy form.
                   ExecuteQuery("Insert Into IBPinGenerateHistory (Auto, PinType,CustId,UserID,OldPin,NewPin,GenerateTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (" & GetNextSequenceValue("SEQ_IBPinGenerateHistory") & "," & pPinType & "," & pCustId & ",'" & SqlText(pUserID) & "','" & SqlText(pOldPassWord) & "','" & SqlText(pNewPassword) & "',to_Date('" & GetDateStringForSQL(pGenerateDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss'),'" & GetDateStringForSQL(pWorkingDate, False) & "'," & pOpr & "," & pNode & ",'" & SqlText(pClientIP) & "')", True, 180)
               Else
                   ExecuteQuery("Insert Into IBPinGenerateHistory (PinType,CustId,UserID,OldPin,NewPin,GenerateTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (" & pPinType & "," & pCustId & ",'" & SqlText(pUserID) & "','" & SqlText(pOldPassWord) & "','" & SqlText(pNewPassword) & "','" & GetDateStringForSQL(pGenerateDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','" & GetDateStringForSQL(pWorkingDate, False) & "'," & pOpr & "," & pNode & ",'" & SqlText(pClientIP) & "')", True, 180)
               End If
               Return True

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "AddInIBPasswordHistory", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Records a PIN print with the same layout and sequence rule as AddInIBPinGenerateHistory
       ''' but without PIN values; PrintTime likewise takes its time of day from the current clock.
       ''' </summary>
       Public Function AddInIBPinPrintHistory(ByVal pPinType As String, ByVal pCustId As Integer, ByVal pUserID As String, ByVal pPrintDateTime As DateTime, ByVal pWorkingDate As DateTime, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean

           Try
               If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                   ExecuteQuery("Insert Into IBPinPrintHistory (Auto,PinType,CustId,UserID,PrintTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (" & GetNextSequenceValue("SEQ_IBPINPRINTHISTORY") & "," & pPinType & "," & pCustId & ",'" & SqlText(pUserID) & "',to_Date('" & GetDateStringForSQL(pPrintDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','dd-Mon-yyyy HH24:MI:ss'),'" & GetDateStringForSQL(pWorkingDate, False) & "'," & pOpr & "," & pNode & ",'" & SqlText(pClientIP) & "')", True, 180)
               Else
                   ExecuteQuery("Insert Into IBPinPrintHistory (PinType,CustId,UserID,PrintTime,WorkingDate,Oprerator,TerminalID,ClientIP) Values (" & pPinType & "," & pCustId & ",'" & SqlText(pUserID) & "','" & GetDateStringForSQL(pPrintDateTime, False) & " " & TimeOfDay.ToString("HH:mm:ss") & "','" & GetDateStringForSQL(pWorkingDate, False) & "'," & pOpr & "," & pNode & ",'" & SqlText(pClientIP) & "')", True, 180)
               End If

               Return True

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "AddInIBPasswordHistory", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Loads the login profile for a UserId: branch, names, PIN fields, status and active flags,
       ''' branch working date and customer contact and group data, with nulls replaced by empty
       ''' text or 0. The user must join to a customer with the same branch code; no match gives an
       ''' empty table.
       ''' </summary>
       Public Function ValidUserIdData(ByVal strUserid As String) As DataTable
           Dim sql As StringBuilder
           Dim rs As DataTable

           Try
               sql = New StringBuilder
               sql.Append("Select  U.BranchCode, " & GetIsNullForSQL() & "(U.LastLogin,'') as LastLogin," & GetIsNullForSQL() & "(U.Name,'') ")
               sql.Append(" as Name, U.UserId," & GetIsNullForSQL() & "(U.OldUserId,'') as OldUserId," & GetIsNullForSQL() & "(OldPin,'') as ")
               sql.Append("OldPin, " & GetIsNullForSQL() & "(U.CustId,'') as CustId, " & GetIsNullForSQL() & "(U.UsrType,'') as UsrType, ")


               sql.Append(GetIsNullForSQL() & "(U.Pin,'') as Pin, " & GetIsNullForSQL() & "(u.status,0) as UserStatus, ")
               sql.Append(GetIsNullForSQL() & "(u.primuser,'') as primUser,  B.Name as BranchName, ")
               sql.Append(GetIsNullForSQL() & "(U.IsActive,0) as IsActive,  " & GetIsNullForSQL() & "(B.WorkingDate,'') as WorkingDate , ")
               sql.Append(GetIsNullForSQL() & "(C.TransEmailId,'') as EmailId," & GetIsNullForSQL() & "(C.CellPhone,'') as CellPhone," & GetIsNullForSQL() & "(U.IsPinChange,0) as IsPinChange, ")


               sql.Append(GetIsNullForSQL() & "(c.groupno,0) as CustGroupNo," & GetIsNullForSQL() & "(c.CustomerType,0) as CustomerType," & GetIsNullForSQL() & "(U.TPin,'') as TPin, ")
               sql.Append(GetIsNullForSQL() & "(U.MobPin,'') as MobPin," & GetIsNullForSQL() & "(U.MobTPin,'') as MobTPin," & GetIsNullForSQL() & "(U.MobTPin2,'') as MobTPin2 ")

               sql.Append(" from IBUserMaster U,BranchMaster B,Customer C where ")
               sql.Append("U.BranchCode = B.Code And C.BranchCode = U.BranchCode ")
               ' UserId is matched exactly here, whereas GetRecord and GetListbyUserId upper-case
               ' both sides before comparing.
               sql.Append("And C.Code = U.CustId   And U.UserId = '" & SqlText(strUserid) & "'")

               rs = OpenDataTable(sql.ToString, "", True)

               Return rs
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "ValidUserIdData", gModuleName, True)
           Finally
               sql = Nothing
               rs = Nothing
           End Try
       End Function

       ''' <summary>
       ''' Lists accounts for net banking: the customer's own, plus those of every customer in the
       ''' group when lngCustGroupNo is non-zero. Three selects are unioned, operative accounts from
       ''' AccountMaster, deposits from DepositMaster and lockers from LockerAccount, each excluding
       ''' status 9 and account types listed as npaActype. The two branches build the same three
       ''' parts and differ only in the customer condition.
       ''' </summary>
       Public Function GetNetBankGroupAcList(ByVal lngCustGroupNo As Long, ByVal lngCustomerNumber As Long) As DataTable
           Dim sql As New StringBuilder
           Dim rs As DataTable

           Try

               If lngCustGroupNo <> 0 Then
                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")
                   ' Base type 12 takes the amount of its status 1 guarantee; other types use
                   ' clear balance + total drawing power + accumulated interest - freezing amount.
                   ' Example: 1000 clear, limits of 300 and 200, 20 interest and 100 frozen give
                   ' 1420.
                   sql.Append("Balance= case A.BaseType when 12  then isNull(G.Amount,0) else isNull(AC.ClearBalance,0) + isNull(LA.DrawingPower,0) + isNull(AC.AccumulatedInt,0) - isNull(Ac.FreezingAmount,0) end, ")
                   ' Drawing power is summed per account in a subquery before the outer join, so
                   ' an account with several limits still yields a single row.
                   sql.Append("A.BaseType, Ac.ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ,'' as schemenature ,0 AS  depositnumber,'' as lockertype,0 as LockerNumber from Accounts A left outer join (Select AcNo,SUM(DrawingPower) as DrawingPower From limitaccount Group By AcNo) La on a.acno =LA.acno left outer join GuaranteeIssue G on a.acno =g.acno and g.status =1, BranchMaster B ,AccountMaster AC ")
                   sql.Append("where (A.CustomerNumber=" & lngCustomerNumber & " or a.customernumber in (select code from customer where groupno = " & lngCustGroupNo & ")) and A.Branchcode=B.code ")
                   sql.Append("And A.AcNo = AC.AcNo and isNull(A.Status,0) <> 9 And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")
                   ' UNION, not UNION ALL, removes identical rows across the three parts.
                   sql.Append("Union ")

                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")

                   ' Deposit balance is principal plus interest less interest paid and part
                   ' withdrawals; e.g. 5000 + 400 - 100 - 1000 gives 4300.
                   sql.Append("Balance=isNull(AC.DepositAmount,0) + isNull(AC.InterestAmount,0) - isNull(AC.InterestPaid,0) - isNull(AC.PartWithdrawal,0), ")

                   sql.Append("A.BaseType,0 as ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ," & GetIsNullForSQL() & "(atc.schemenature,0) as schemenature ," & GetIsNullForSQL() & "(AC.depositnumber ,0) AS  depositnumber,'' as lockertype,0 as LockerNumber from Accounts A , BranchMaster B ,DepositMaster AC,accounttype atc where a.actype = atc.code and a.currencycode =atc.currencycode ")

                   sql.Append("and (A.CustomerNumber=" & lngCustomerNumber & " or a.customernumber in (select code from customer where groupno =" & lngCustGroupNo & ")) and A.Branchcode=B.code ")

                   sql.Append("And A.AcNo = AC.AcNo And isNull(Ac.Status,0) <> 9 And isNull(A.Status,0) <> 9  And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")



                   sql.Append("Union ")
                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")
                   ' Lockers carry no balance; they come back with 0 and their locker type and
                   ' number.
                   sql.Append("0 as Balance, ")
                   sql.Append("A.BaseType,0 as ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ," & GetIsNullForSQL() & "(atc.schemenature,0) as schemenature ,0 AS  depositnumber,la.lockertype,la.LockerNumber  from Accounts A , BranchMaster B,accounttype atc, LockerAccount la where a.acno=la.acno and " & GetIsNullForSQL() & "(la.status,0)<>9 and a.actype = atc.code and a.currencycode =atc.currencycode ")

                   sql.Append("and (A.CustomerNumber=" & lngCustomerNumber & " or a.customernumber in (select code from customer where groupno =" & lngCustGroupNo & ")) and A.Branchcode=B.code ")

                   sql.Append("And isNull(A.Status,0) <> 9  And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")
                   ' The final ORDER BY sorts the whole union by base type, then account number
                   ' and currency.
                   sql.Append("Order By a.BaseType,a.AcNo,CurrencyCode")
               Else
                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")

                   sql.Append("Balance= case A.BaseType when 12 then isNull(G.Amount,0) else isNull(AC.ClearBalance,0)  + isNull(LA.DrawingPower,0) + isNull(AC.AccumulatedInt,0)  - isNull(Ac.FreezingAmount,0) end , ")
                   sql.Append("A.BaseType, Ac.ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ,'' as schemenature ,0 AS  depositnumber,'' as lockertype,0 as LockerNumber  from Accounts A left outer join (Select AcNo,SUM(DrawingPower) as DrawingPower From limitaccount Group By AcNo) LA on a.acno =la.acno left outer join  GuaranteeIssue G on a.acno =g.acno and g.status=1, ")
                   sql.Append("BranchMaster B ,AccountMaster AC  where(A.CustomerNumber = " & lngCustomerNumber & " And A.Branchcode = B.code) ")
                   sql.Append("And A.AcNo = AC.AcNo And isNull(A.Status,0) <> 9 And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")
                   sql.Append("Union ")
                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")
                   sql.Append("Balance=isNull(AC.DepositAmount,0) + isNull(AC.InterestAmount,0) - isNull(AC.InterestPaid,0) - isNull(AC.PartWithdrawal,0), ")
                   sql.Append("A.BaseType,0 as ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ," & GetIsNullForSQL() & "(atc.schemenature,0) as schemenature ," & GetIsNullForSQL() & "(AC.depositnumber ,0) AS  depositnumber,'' as lockertype,0 as LockerNumber   from Accounts A , BranchMaster B ,DepositMaster AC, accounttype atc where a.actype = atc.code and a.currencycode =atc.currencycode ")

                   sql.Append("and (A.CustomerNumber = " & lngCustomerNumber & " And A.Branchcode = B.code) ")
                   sql.Append("And A.AcNo = AC.AcNo And isNull(Ac.Status,0) <> 9 And isNull(A.Status,0) <> 9 And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")
                   sql.Append("Union ")
                   sql.Append("Select A.AcNo,isNull(B.Name,'') as BranchName,isNull(A.Name,'') as Name,isNull(A.CurrencyCode,'') as CurrencyCode, ")
                   sql.Append("0 as Balance, ")
                   sql.Append("A.BaseType,0 as ClearBalance," & GetIsNullForSQL() & "(b.city,'') as cityname ," & GetIsNullForSQL() & "(atc.schemenature,0) as schemenature ,0 AS  depositnumber,la.lockertype,la.LockerNumber from Accounts A , BranchMaster B ,accounttype atc, LockerAccount la where a.acno=la.acno and " & GetIsNullForSQL() & "(la.status,0)<>9 and a.actype = atc.code and a.currencycode =atc.currencycode ")


                   sql.Append("and (A.CustomerNumber = " & lngCustomerNumber & " And A.Branchcode = B.code) ")
                   sql.Append("And isNull(A.Status,0) <> 9 And A.AcType not in (Select npaActype from AccountType where npaActype is Not Null) ")
                   sql.Append("Order By A.BaseType,A.AcNo,CurrencyCode")
               End If

               rs = OpenDataTable(sql.ToString, "", True)

               Return rs
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetNetBankGroupAcList", gModuleName, True)
           Finally
               sql = Nothing
           End Try
       End Function

       ''' <summary>
       ''' Returns the beneficiary accounts registered for the user, joined to Accounts for name,
       ''' base type and currency.
       ''' </summary>
       Public Function GetNetBankGroupBenAcList(ByVal strUserId As String) As DataTable
           Dim rs As DataTable
           Try
               rs = OpenDataTable("select a.acno,a.name,a.basetype,a.currencycode from IBBeneficiaryAccounts ib,accounts a where userid='" & SqlText(strUserId) & "' and ib.acno=a.acno", "", True)

               Return rs
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetNetBankGroupBenAcList", gModuleName, True)
           End Try

       End Function

       ''' <summary>
       ''' Stores a new PIN value in the column chosen by bytType: 1 login PIN, 2 and 3 the two
       ''' transaction PINs, 4 mobile PIN, 5 and 6 the mobile transaction PINs. Types 1 and 4 also
       ''' set their change flag. Only values 1 to 6 build a statement.
       ''' </summary>
       Public Sub UpdateUserPin(ByVal strUSerId As String, ByVal strNewPin As String, ByVal bytType As Byte)
           Dim sql As String
           Try

               If bytType = 1 Then
                   sql = "Update IBusermaster set IsPinChange=1,Pin='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               ElseIf bytType = 2 Then
                   sql = "Update ibusermaster set TPin='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               ElseIf bytType = 3 Then
                   sql = "Update ibusermaster set TPin2='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               ElseIf bytType = 4 Then
                   sql = "Update IBusermaster set IsMobPinChange=1,MobPin='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               ElseIf bytType = 5 Then
                   sql = "Update ibusermaster set MobTPin='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               ElseIf bytType = 6 Then
                   sql = "Update ibusermaster set MobTPin2='" & SqlText(strNewPin) & "' where Userid='" & SqlText(strUSerId) & "'"
               End If

               ExecuteQuery(sql, True, 180)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "UpdateUserPin", gModuleName, True)
           End Try
       End Sub

       ''' <summary>
       ''' Returns account number, customer name, phone and clear balance for an active user ID,
       ''' leaving out users with status 8 or 9; the ID is trimmed and compared case-insensitively.
       ''' </summary>
       Public Function GetListbyUserId(ByVal strUserId As String) As DataTable
           Dim sql As String
           Dim rs As DataTable
           Try

               sql = "select am.Acno,c.Name,isnull(c.CellPhone,'') as CellPhone,isnull(am.ClearBalance,0) as ClearBalance from IBUserMaster b,customer c,AccountMaster am where b.AcNo =am.Acno and c.Code=b.CustId " & _
               " and isnull(b.Status,0) <> 8 and isnull(b.Status,0) <> 9 and b.IsActive =1 " & _
               " and UPPER(b.UserId) ='" & SqlText(strUserId.Trim.ToUpper) & "'"

               rs = OpenDataTable(sql, "", True)

               Return rs
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetListbyUserId", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Lists a customer's accounts of base type 2 to 5 that allow net-banking transactions and
       ''' are not status 9, oldest opening date first; the authorised filter keeps rows with
       ''' authorised 0 or null.
       ''' </summary>
       Public Function GetListByCustid(ByVal lngCustomerNumber As Long) As DataTable
           Dim strSql As String
           Try
               strSql = "select am.Acno,c.Name,isnull(c.CellPhone,'') as CellPhone,isnull(am.ClearBalance,0) as ClearBalance, a.netbankingAllow, a.NetBankingTransAllow,a.currencycode," & _
               GetIsNullForSQL() & "(c.emailid,0) as emailid  from accounts a ,accountmaster am,customer c where a.acno =am.acno and c.code =a.customernumber " & _
               "and a.customernumber=" & lngCustomerNumber & " and " & GetIsNullForSQL() & "(a.status,0)<>9 and (a.authorised=0 or a.authorised is null) and a.BaseType in (2,3,4,5) and  isnull(a.NetBankingTransAllow,0)=1 order by a.openingdate"
               Return OpenDataTable(strSql, TableName, True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetListByCustid", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Returns up to five IbTrnLog debit rows with status 1 for the user, from six months before
       ''' the working date through the working date, highest auto first. The working date is read
       ''' before the Try, so a failure in that call is not passed through the error wrapper.
       ''' </summary>
       Public Function GetTPTInformation(ByVal userId As String) As DataTable
           Dim dtReturn As DataTable
           Dim dtWorkDate As Object = GetWorkingDate(9999)
           ' AddMonths clamps to the last valid day when the earlier month is shorter, so the
           ' window start is always a real date.
           Dim dtMobMaximumDate As Object = CDate(dtWorkDate).AddMonths(-6)
           Dim sql As String = ""

           Try
               ' TOP 5 with ORDER BY auto descending keeps the five rows with the highest auto
               ' values inside the window.
               sql = "select top 5 * from IbTrnLog Where UserId='" & SqlText(userId) & "' and Status=1 and CRDR='DR' and TrnDate between '" & _
               GetDateStringForSQL(dtMobMaximumDate, False) & "' and '" & GetDateStringForSQL(dtWorkDate, False) & "' order by auto desc"

               dtReturn = OpenDataTable(sql, "", True)
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetTPTInformation", gModuleName, True)
           End Try

           Return dtReturn

       End Function

       ''' <summary>
       ''' Returns an account's IBTrnLog rows with status 1 between fromDate and toDate, limited to
       ''' the module types in the comma list moduleType and optionally to one side. SqlTextList
       ''' shapes the list, e.g. 1, 2 stays 1,2 and A,B becomes 'A','B'.
       ''' </summary>
       Public Function GetIBAcTransactionInfo(ByVal acno As Long, ByVal fromDate As Object, ByVal toDate As Object, ByVal moduleType As String, ByVal crdr As String) As DataTable
           Dim sqlString As String = ""
           Dim crdrType As String = ""

           Try

               ' Only exactly CR or DR adds a side filter; any other value, including lower case,
               ' returns both sides.
               Select Case crdr
                   Case "CR"
                       crdrType = " and i.CRDR= 'CR'"
                   Case "DR"
                       crdrType = " and i.CRDR= 'DR'"
                   Case Else
                       crdrType = ""
               End Select

               ' Both dates are formatted by GetDateStringForSQL and compared inclusively with
               ' BETWEEN, and rows come back in transaction-date order.
               sqlString = " select trndate,particulars,moduletype,crdr,amount from ibtrnlog i " & _
               " where status=1 and acno=" & acno & " and trndate between '" & _
               GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
               " and i.moduletype in (" & SqlTextList(moduleType) & ")" & crdrType & _
               " order by i.trndate "

               Return OpenDataTable(sqlString, "", True)

           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "GetIBAcTransactionInfo", gModuleName, True)
           End Try
       End Function

   End Class
