' Reads and updates cheque-book records for a bank's accounts by building SQL text and running it
' through the inherited DataCommon helpers OpenDataTable, ExecuteScalar and ExecuteQuery, with
' Oracle and SQL Server spellings chosen from DBType. Each cheque book row covers the leaves
' ChequeNumber through ChequeNumber + Pages - 1, and its PaidInd string holds one status character
' per leaf, so most lookups turn a cheque number into a position in that string.
' MarkChequePaidUtilist writes '1' into those positions from monthly transaction tables and
' records ChequePaid rows, which GetChequeStatus, the leaf queries and the unpaid-marking methods
' later read or reverse. Public methods catch any exception and rethrow it through LANVOVEXError
' with gModuleName.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Data-access class for the ChequeBook table and the tables tied to it (ChequePaid,
''' ChequeUnPaidMarking, ChequebookWithdrawLog, ChequeBookRePrint, AccountMaster); it has no fields
''' beyond the two constants and relies on DataCommon for the connection and DBType.
''' </summary>
Public Class dChequeBook
    Inherits DataCommon

    ''' <summary>
    ''' Name passed to OpenDataTable for the returned DataTable and to dbHelper.GetSelectQuery for
    ''' the base SELECT; several queries name the table literally instead, so changing this constant
    ''' does not change them all.
    ''' </summary>
    Private Const TableName As String = "ChequeBook"
    ''' <summary>
    ''' Module name given to LANVOVEXError so rethrown errors identify this class alongside the
    ''' method name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBook"

    ''' <summary>
    ''' Returns books of the account whose leaf range overlaps StartingChqNo..EndingChqNo. The first
    ''' BETWEEN compares ChequeNumber with itself at its low end, so it holds when the book's first
    ''' leaf is at most EndingChqNo; together with the test that the last leaf is at least
    ''' StartingChqNo this is an overlap test. Example: a 25-leaf book starting at 100 covers
    ''' 100..124; a range 120..130 passes both tests (100 &lt;= 130, 124 &gt;= 120), while 125..130
    ''' fails the second.
    ''' </summary>
    Public Function GetRecordOption2(ByVal BranchCode As Integer, ByVal AcNo As Double, ByVal ChequeAlpha As String, ByVal StartingChqNo As Integer, ByVal EndingChqNo As Integer) As DataTable

        Try
            Dim sqlstring As String
            sqlstring = dbHelper.GetSelectQuery(TableName) & " WHERE Acno=" & AcNo
            ' The series filter applies only to a non-blank alpha; both sides are upper-cased so
            ' series letters match regardless of case, and single quotes are doubled to keep the
            ' literal intact.
            If Not ChequeAlpha Is Nothing AndAlso ChequeAlpha.Trim <> "" Then
                sqlstring = sqlstring & " AND UPPER(ChequeAlpha)='" & Replace(ChequeAlpha.ToUpper, "'", "''") & "'"
            End If
            sqlstring = sqlstring & " AND ChequeNumber BETWEEN ChequeNumber AND " & EndingChqNo & " AND (ChequeNumber+Pages-1)>=" & StartingChqNo
            Return OpenDataTable(sqlstring, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOption2", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Finds the book or books of AcNo whose leaf range contains ChequeNumber, i.e. the number lies
    ''' between the first leaf and first leaf + Pages - 1. Example: cheque 107 matches a 25-leaf
    ''' book starting at 100 (100..124) but not one starting at 125. The ByRef parameters are only
    ''' read. GetChequeStatus and GetUnPaidChequeStatus treat anything other than exactly one
    ''' returned row as no match.
    ''' </summary>
    Public Function GetRecordForTransaction(ByRef BranchCode As Integer, ByRef AcNo As Double, ByRef ChequeNumber As Integer, ByVal pChequeAlpha As String) As DataTable
        Dim strsql As String
        Try
            strsql = dbHelper.GetSelectQuery("chequebook") & " where acno = " & AcNo & " and " & ChequeNumber & " between chequenumber and chequenumber+pages-1"
            ' String.Concat with "" turns a Nothing alpha into an empty string, so a missing
            ' series skips the filter instead of throwing; when several series share the number
            ' range more than one row comes back.
            If (String.Concat(pChequeAlpha, "").Trim <> "") Then
                strsql = strsql & String.Concat(" and UPPER(ChequeAlpha)='", Replace(String.Concat(pChequeAlpha, "").Trim.ToUpper, "'", "''"), "' ")
            End If
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForTransaction", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up books by exact starting number, taking ChequeNumber as a comma-separated list of
    ''' starting numbers; a non-zero Pages also requires that exact page count. A non-blank sQuery
    ''' replaces the generated query, but the series filter below is still appended to it, so a
    ''' supplied query must end in a WHERE clause that can take a further "and" condition.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal AcNo As Double, ByVal ChequeAlpha As String, ByVal ChequeNumber As String, ByVal Pages As Int16, Optional ByVal sQuery As String = "") As DataTable
        Try

            If Pages <> 0 Then
                If sQuery.Trim = "" Then
                    ' ToIntegerList reparses each element so only integer text reaches the IN
                    ' list; a bad element throws before any query runs.
                    sQuery = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo & " and ChequeNumber in (" & ToIntegerList(ChequeNumber) & ") and Pages = " & Pages
                End If
            Else
                If sQuery.Trim = "" Then
                    sQuery = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo & " and ChequeNumber in (" & ToIntegerList(ChequeNumber) & ") "
                End If
            End If
            If (String.Concat(ChequeAlpha, "").Trim <> "") Then
                sQuery = sQuery & " and UPPER(ChequeAlpha) = '" & Replace(ChequeAlpha.Trim.ToUpper, "'", "''") & "' "
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, parses each trimmed piece as an invariant-culture integer and joins the
    ''' canonical forms back, e.g. " 5, 007 ,12" becomes "5,7,12". An empty string or empty element
    ''' fails Integer.Parse with a FormatException, a value outside Int32 range throws
    ''' OverflowException, and Nothing throws on Split; each reaches the caller's Catch.
    ''' </summary>
    Private Shared Function ToIntegerList(ByVal values As String) As String
        Dim parts() As String = values.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Integer.Parse(parts(i).Trim, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Row changes in dt are applied by UpdateDataTable from DataCommon; this method adds only the
    ''' error wrapping around it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists the distinct cheque series of an account, counting only authorised books whose
    ''' indicator is not 9, the value ChequebookWithdrawFacility writes. The Oracle branch
    ''' upper-cases the alpha before DISTINCT, so "a" and "A" collapse into one row named
    ''' chequealpha; the SQL Server branch returns the stored text and leaves case handling to the
    ''' column's collation.
    ''' </summary>
    Public Function GetAlphaSeriesList(ByVal dblAcNo As Double) As DataTable
        Try

            Dim strSql As String

            If DBType = DataBaseTypeEnum.ORACLE Then
                strSql = "select distinct(UPPER(chequealpha)) chequealpha from chequebook where acno=" & dblAcNo _
                    & " and indicator<>9 and authorised=1 order by chequealpha"
            Else

                strSql = "select distinct(chequealpha) from chequebook where acno=" & dblAcNo _
                   & " and indicator<>9 and authorised=1 order by chequealpha"

            End If

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlphaSeriesList", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the account's authorised books with indicator not 9 that still have a '0' somewhere
    ''' in PaidInd. INSTR and CHARINDEX return 0 when the character is absent, so books whose string
    ''' holds no '0' drop out. Rows are ordered by size, then series, then starting number.
    ''' </summary>
    Public Function GetValidChequeBookList(ByVal dblAcNo As Double) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            sSql.Append("select acno,chequealpha,chequenumber,pages,usedPages," _
                              & "issuedDate from chequebook where acno=" & dblAcNo _
                              & " and authorised=1 and indicator<>9")

            If DBType = DataBaseTypeEnum.ORACLE Then
                sSql.Append(" and instr(paidind,'0') > 0 ")
            Else
                sSql.Append(" and charindex('0',paidind) > 0 ")
            End If

            sSql.Append(" order by pages,chequealpha,chequenumber")

            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidChequeBookList", gModuleName, True)
        Finally
            ' Clearing and releasing the builder in Finally runs after the returned table has been
            ' built, so it does not affect the result.
            sSql.Length = 0
            sSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Counts pending authorisations for the branch. With ChequeLeftAuthorisation it counts
    ''' unauthorised books with indicator 9 on accounts that also have a ChequeBookStockTrnBr row in
    ''' this branch whose status, with null read as 0 through the null-replacement function, is 9;
    ''' any other enum value counts every unauthorised book in the branch. The scalar count is
    ''' returned as Integer.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, iAuthoChqBk As AuthoIDEnum) As Integer
        Try
            Dim sSql As String
            If iAuthoChqBk = AuthoIDEnum.ChequeLeftAuthorisation Then
                sSql = "select count(*) from accounts a,chequebook cb,chequebookstocktrnbr c " & _
                         " where a.acno=cb.acno And cb.Authorised = 0 And c.AcNo = cb.AcNo " & _
                         " And c.AcNo = a.AcNo and c.branchcode=" & lgBranchId & " and " & GetIsNullForSQL() & _
                         "(c.status,0)=9 and cb.indicator=9 "
            Else
                sSql = "select count(*) from chequebook where branchcode=" & lgBranchId & " and authorised=0 "
            End If

            Return ExecuteScalar(sSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reads the status character of one leaf into mPaidInd. The book is found through
    ''' GetRecordForTransaction; the leaf's offset is its number minus the book's first number, and
    ''' Mid is 1-based, so offset + 1 picks the character. Example: cheque 107 in a book starting at
    ''' 100 gives RecPos 7 and the 8th character. mPaidInd is -1 when no single book matches or
    ''' PaidInd is too short. The function returns True whenever no exception occurs, so callers
    ''' must test mPaidInd rather than the result.
    ''' </summary>
    Public Function GetChequeStatus(ByVal mAcNo As Double, ByVal mChequeNo As Integer, ByRef mPaidInd As Int16, ByVal pChequeAlpha As String) As Boolean
        Dim rstCheques As New DataTable
        Try
            Dim RecPos As Int16

            rstCheques = GetRecordForTransaction(0, mAcNo, mChequeNo, pChequeAlpha)
            If rstCheques.Rows.Count = 1 Then
                ' Val of the value & "" treats a DBNull starting number as 0; RecPos is Int16, so
                ' an offset above 32767 would overflow and be rethrown.
                RecPos = mChequeNo - Val(rstCheques.Rows(0).Item("ChequeNumber") & "")
                If rstCheques.Rows(0).Item("PaidInd").ToString.Length >= RecPos + 1 Then
                    ' The character is converted implicitly to Int16, so digits such as '0', '1'
                    ' or '2' come back as numbers; a non-digit character fails the conversion and
                    ' is rethrown through LANVOVEXError.
                    mPaidInd = Mid(rstCheques.Rows(0).Item("PaidInd").ToString, RecPos + 1, 1)
                Else
                    mPaidInd = -1
                End If
            Else
                mPaidInd = -1
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeStatus", gModuleName, True)
        Finally
            rstCheques = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds every account holding an authorised book whose leaf range contains lngChequeNo,
    ''' together with the book's series. pBaseType is inserted as raw text into the IN list, so it
    ''' can hold a comma-separated list of base types. Rows are ordered by account status, then
    ''' account number.
    ''' </summary>
    Public Function GetListOfAcnoByChqno(ByVal lngChequeNo As Integer, ByVal pBaseType As String, ByVal pBranchId As Integer, Optional ByVal pShortAcno As Integer = 0) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            sSql.Append("Select Distinct A.Acno,A.Name,A.Status,C.ChequeAlpha From Chequebook C inner join Accounts A on C.Acno=A.Acno " _
                       & "And C.Authorised=1 And A.BaseType in (" & pBaseType & ") And " & lngChequeNo _
                       & " Between ChequeNumber And (ChequeNumber + Pages)-1 ")

            If pBranchId > 0 Then
                ' With a positive branch, matches accounts in that branch (or in branch 9999 when
                ' pBaseType equals 1) plus accounts in any branch whose BranchMaster row names
                ' pBranchId as ParentBranch; a branch of 0 or less skips branch filtering
                ' altogether.
                sSql.Append(" And (A.BranchCode=" & IIf(pBaseType = 1, 9999, pBranchId) & " OR A.BranchCode IN(SELECT " & GetIsNullForSQL() & "(Code,0) FROM BranchMaster WHERE ParentBranch=" & pBranchId & "))")
            End If
            ' pShortAcno is compared with the last six digits of the account number, e.g. 789012
            ' matches account 123456789012; Oracle takes those digits with SUBSTR starting at
            ' length - 5, SQL Server with RIGHT.
            If pShortAcno <> 0 Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    sSql.Append(" and SUBSTR(a.acno,length(a.acno)-6+1,6) = " & pShortAcno)
                Else
                    sSql.Append(" and right(A.Acno,6) = " & pShortAcno)
                End If
            End If
            sSql.Append(" Order By A.Status,A.Acno")

            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcnoByChqno", gModuleName, True)
        Finally

            sSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists authorised books with indicator not 9 and a PaidInd that is never null: a missing
    ''' string is replaced by Pages zeros, so a 25-leaf book gets 25 '0' characters. UnUsedCnt is
    ''' simply the page count; it is not derived from PaidInd here.
    ''' </summary>
    Public Function GetUnUsedChqBookList(ByVal dblAcNo As Double) As DataTable
        Dim strSql As String = ""
        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSql = " select acno,chequealpha,chequenumber,pages,usedPages, issuedDate,isNull(PaidInd,Replicate(0,pages))as PaidInd , pages as UnUsedCnt " & _
                " from chequebook where acno= " & dblAcNo & _
                " and authorised=1 and indicator<>9 order by pages,chequealpha,chequenumber"
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                strSql = " select acno,chequealpha,chequenumber,pages,usedPages, issuedDate,nvl(PaidInd,Lpad('0',pages,'0'))as PaidInd , pages as UnUsedCnt " & _
                " from chequebook where acno= " & dblAcNo & _
                " and authorised=1 and indicator<>9 order by pages,chequealpha,chequenumber"
            End If

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUsedChqBookList", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the book identified by account, branch, starting number and page count, with the
    ''' account name and the issuing user's node and alpha code. The inner join on Users means a
    ''' book whose IssuedOperator has no Users row is not returned.
    ''' </summary>
    Public Function GetListToDeleteChequeBook(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal lgStChqNo As Integer, ByVal intPages As Int16) As DataTable
        Dim sSql As String
        Try

            sSql = " Select c.ChequeNumber,A.Acno,A.Name,C.ChequeAlpha,C.IssuedDate,U.Node,U.AlphaCode,C.PaidInd" & _
                    " From  ChequeBook C inner join Accounts A on C.Acno=A.Acno and C.Acno=" & dblAcNo & _
                    " and C.BranchCode=" & lgBranchId & _
                    " And C.Pages=" & intPages & " And C.ChequeNumber = " & lgStChqNo & _
                    " And C.Authorised=1 " & _
                    " inner join Users U on U.Code=C.IssuedOperator Order By C.ChequeAlpha "

            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToDeleteChequeBook", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists every authorised book in the branch, across all accounts, covering lngChequeNo, with
    ''' any ChequePaid amount and date. The paid row is matched on cheque number and series; the
    ''' Oracle (+) form is the same outer join with the series compared upper-case. Amount and
    ''' PaidDate are null when no paid row exists.
    ''' </summary>
    Public Function GetListOfAllAccountNoByChqno(ByVal lngChequeNo As Integer, ByVal lngBranchId As Integer) As DataTable
        Dim strSql As String = ""
        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSql = " Select c.AcNo,c.ChequeAlpha,  p.Amount , p.PaidDate  " & _
                          " from ChequeBook c left outer join ChequePaid p  " & _
                          " on  c.ChequeNumber = p.ChequeNo and c.ChequeAlpha =p.ChequeAlpha " & _
                          "  where (" & lngChequeNo & " between c.ChequeNumber and c.ChequeNumber + c.Pages -1) " & _
                          " and c.Authorised=1 and c.BranchCode=" & lngBranchId
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                strSql = " Select c.AcNo,c.ChequeAlpha, p.Amount , p.PaidDate" & _
                         " from ChequeBook c, ChequePaid p" & _
                        " where c.ChequeNumber = p.ChequeNo (+) and UPPER(c.ChequeAlpha) = UPPER(p.ChequeAlpha) (+)" & _
                        " and (" & lngChequeNo & " between c.ChequeNumber and c.ChequeNumber + c.Pages -1)" & _
                        " and c.Authorised=1 and c.BranchCode=" & lngBranchId

            End If

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAllAccountNoByChqno", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the account's authorised books whose indicator is not 9, with the full set of issue,
    ''' reference and paid columns, ordered by branch, size, series and starting number.
    ''' </summary>
    Public Function GetList(ByVal BranchCode As Integer, ByVal AccountNo As Double) As DataTable

        Try
            Dim strSql As String = "SELECT Acno,ChequeAlpha,ChequeNumber,Pages,UsedPages,IssuedDate,IssuedOperator,IssuedSupervisor,Indicator,RefDate,RefOperator,RefSupervisor,PaidInd,Authorised,Particulars FROM ChequeBook WHERE Acno=" & AccountNo & _
                                    "  and Authorised= 1 and Indicator <> 9 ORDER BY BranchCode,Pages,ChequeAlpha,ChequeNumber"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Books of one account and branch for print handling: NotPrinted selects PrintStatus = 0 and
    ''' Printed selects PrintStatus above 0. The filter tests the raw column, so a null PrintStatus
    ''' matches neither, although the select list would report it as 0. Both forms also require a
    ''' matching Customer row and an account with ProcessOver 1, Authorised 0 and Status other than
    ''' 9.
    ''' </summary>
    Public Function GetListForChequeBookPrinting(ByVal lngBranchCode As Integer, ByVal dblAcNo As Double, ByVal intChqBookPrintStatus As ChqBookPrintStatus) As DataTable
        Dim strSql As String = ""
        Try
            If intChqBookPrintStatus = ChqBookPrintStatus.NotPrinted Then
                strSql = " Select ChequeAlpha,ChequeNumber,Pages,IssuedDate," & _
                         GetIsNullForSQL() & "(PrintStatus,0) as PrintStatus, A.CurrencyCode " & _
                         " from ChequeBook CB,Accounts A,Customer C " & _
                         " where CB.Authorised=1 and CB.Indicator<>9 and CB.acno=" & dblAcNo _
                         & " and CB.Branchcode=" & lngBranchCode _
                         & " and PrintStatus = 0 and CB.Acno=A.Acno" & _
                         " And C.Code=A.CustomerNumber" & _
                         " And A.ProcessOver=1" & _
                         " And A.Authorised=0" & _
                         " And A.Status<>9 "
            ElseIf intChqBookPrintStatus = ChqBookPrintStatus.Printed Then

                strSql = " Select ChequeAlpha,ChequeNumber,Pages,IssuedDate," & _
                     GetIsNullForSQL() & "(PrintStatus,0) as PrintStatus, A.CurrencyCode " & _
                     " from ChequeBook CB,Accounts A,Customer C " & _
                     " where CB.Authorised=1 and CB.Indicator<>9 and CB.acno=" & dblAcNo _
                     & " and CB.Branchcode=" & lngBranchCode _
                     & " and PrintStatus > 0 and CB.Acno=A.Acno" & _
                     " And C.Code=A.CustomerNumber" & _
                     " And A.ProcessOver=1" & _
                     " And A.Authorised=0" & _
                     " And A.Status <>9 "

            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChequeBookPrinting", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' True when any book of the series, compared upper-case and regardless of account, starts at
    ''' or above pChequeNo. Example: series "A" has a book starting at 200; a new issue at 150 or
    ''' 200 returns True, one at 201 returns False. Only starting numbers are compared, so a book
    ''' that starts below pChequeNo is not counted even if its leaves reach it.
    ''' </summary>
    Public Function CheckAlreadyCheqBkIssuedForNewIssue(ByVal pChequeNo As Integer, ByVal pSeries As String) As Boolean
        Dim lngCount As Long = 0
        Try
            lngCount = ExecuteScalar("Select Count(*) From ChequeBook Where ChequeNumber >= " & pChequeNo & " And UPPER(ChequeAlpha)='" & Replace(pSeries.ToUpper, "'", "''") & "'", True)
            If lngCount > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAlreadyCheqBkIssuedForNewIssue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the user's numeric code by login id compared upper-case, with a null code replaced
    ''' by 0.
    ''' </summary>
    Public Function GetUserCode(ByVal userid As String) As Integer
        Try
            Return ExecuteScalar("select " & GetIsNullForSQL() & "(code,0), alphacode from users where UPPER(alphacode) ='" & Replace(userid.ToUpper, "'", "''") & "'", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Resets the account's minimum balance from its account-type branch parameters, then copies it
    ''' into WithBalLimit. mChqtype 0 takes MinBalanceWithChqBook and any other value takes
    ''' minamountwithdrawal. The parameter row is found by account type code, branch and currency,
    ''' and only base types 2 and 3 are affected. The two updates must run in this order because the
    ''' second reads the monthminbal the first wrote.
    ''' </summary>
    Public Function UpdateMinBalanceInAcMst(ByVal pAcno As Double, Optional ByVal mChqtype As Int16 = 0) As Boolean
        Try
            Dim sql As String

            If DBType = DataBaseTypeEnum.ORACLE Then
                'mChqType = 0 ... For ChequeBook Issue Function
                'mChqType = 1 ... For CheqeueBook Withdraw Function
                If mChqtype = 0 Then
                    ' Oracle has no UPDATE ... FROM, so the value comes from a scalar subquery
                    ' limited to the same account; currency codes are compared upper-case here but
                    ' as stored in the SQL Server branch.
                    sql = "update accountmaster set monthminbal=(select nvl(a1.MinBalanceWithChqBook,0) from accounts a,accountmaster am,AccountTypeBranchParameters a1 " & _
                               " where a.acno=" & pAcno & " and a.actype=a1.code and a.acno=am.acno " & _
                               "and a.basetype in (2,3) and a.branchcode=a1.branchcode and " & _
                               "UPPER(a.currencycode)=UPPER(a1.currencycode)) where acno=" & pAcno
                Else
                    sql = "update accountmaster set monthminbal=(select nvl(a1.minamountwithdrawal,0) from accounts a,accountmaster am,AccountTypeBranchParameters a1 " & _
                               " where a.acno=" & pAcno & " and a.actype=a1.code and a.acno=am.acno " & _
                               "and a.basetype in (2,3) and a.branchcode=a1.branchcode and " & _
                               "UPPER(a.currencycode)=UPPER(a1.currencycode)) where acno=" & pAcno
                End If
                ExecuteQuery(sql, True, 180)
            Else
                If mChqtype = 0 Then
                    sql = "update accountmaster set monthminbal=isnull(a1.MinBalanceWithChqBook,0) from accounts a,accountmaster am,AccountTypeBranchParameters a1 " & _
                               " where a.acno=" & pAcno & " and a.actype=a1.code and a.acno=am.acno " & _
                               "and a.basetype in (2,3) and a.branchcode=a1.branchcode and " & _
                               "a.currencycode=a1.currencycode"
                Else
                    sql = "update accountmaster set monthminbal=isnull(a1.minamountwithdrawal,0) from accounts a,accountmaster am,AccountTypeBranchParameters a1 " & _
                              " where a.acno=" & pAcno & " and a.actype=a1.code and a.acno=am.acno " & _
                              "and a.basetype in (2,3) and a.branchcode=a1.branchcode and " & _
                              "a.currencycode=a1.currencycode"
                End If

                ExecuteQuery(sql, True, 180)

            End If

            ' Second step: WithBalLimit takes the monthminbal just written; the Oracle form
            ' replaces a null with 0.
            If DBType = DataBaseTypeEnum.ORACLE Then
                sql = "update accountmaster set WithBalLimit = (select nvl(monthminbal,0) from accounts a,accountmaster am " & _
                               " where a.acno=" & pAcno & " and a.acno=am.acno and a.basetype in (2,3)) where acno=" & pAcno
                ExecuteQuery(sql, True, 180)
            Else
                sql = "update accountmaster set WithBalLimit=monthminbal from accounts a,accountmaster am " & _
                      " where a.acno=" & pAcno & " and a.acno=am.acno and a.basetype in (2,3) "
                ExecuteQuery(sql, True, 180)

            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMinBalanceInAcMst", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Withdraws the cheque facility from an account in three statements run in order as separate
    ''' ExecuteQuery calls: every book of the account gets indicator 9, which the listing methods
    ''' here exclude; MonthMinBal and WithBalLimit are both set to pNewWithBalLmt; and a
    ''' ChequebookWithdrawLog row records the description, operator, node and server time.
    ''' </summary>
    Public Function ChequebookWithdrawFacility(ByVal pAcno As Double, ByVal pOldWithBalLmt As Decimal, ByVal pNewWithBalLmt As Decimal, ByVal pDeletedDescr As String, ByVal pOpr As Integer, ByVal pEntryNode As Integer) As Boolean
        Dim sql As String
        Try
            sql = "Update ChequeBook set indicator=9 where acno=" & pAcno
            ExecuteQuery(sql, True, 180)
            sql = "Update AccountMaster set MonthMinBal=" & pNewWithBalLmt _
                     & ",WithBalLimit=" & pNewWithBalLmt & " where acno=" & pAcno
            ExecuteQuery(sql, True, 180)
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle takes the log key from SEQ_ChequebookWithdrawLog; the SQL Server insert
                ' leaves the auto column out, so its value comes from the database.
                sql = "Insert Into ChequebookWithdrawLog (auto,acno,DeletedDescr,opr,entrytime,entrynode) " & _
                        " values (SEQ_ChequebookWithdrawLog.NextVal," & pAcno & ",'" & Replace(pDeletedDescr, "'", "''") & "'," & _
                        pOpr & ",sysdate," & pEntryNode & ")"
            Else
                sql = "Insert Into ChequebookWithdrawLog (acno,DeletedDescr,opr,entrytime,entrynode) " & _
                        " values (" & pAcno & ",'" & Replace(pDeletedDescr, "'", "''") & "'," & _
                        pOpr & ",getdate()," & pEntryNode & ")"
            End If

            ExecuteQuery(sql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChequebookWithdrawFacility", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds authorised books with indicator not 9, of any account, whose first leaf is exactly
    ''' ChequeNumber; a number falling inside a book's range does not match.
    ''' </summary>
    Public Function GetLoose(ByVal BranchCode As Integer, ByVal ChequeNumber As Integer) As DataTable
        Try
            Dim strSql As String = "SELECT Acno,ChequeAlpha,ChequeNumber,Pages,UsedPages,IssuedDate,IssuedOperator,IssuedSupervisor,Indicator,RefDate,RefOperator,RefSupervisor,PaidInd,Authorised FROM ChequeBook WHERE chequeNumber=" & ChequeNumber & "  and Authorised= 1 and Indicator <> 9 ORDER BY BranchCode,Pages,ChequeAlpha,ChequeNumber"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoose", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Progress event raised throughout MarkChequePaidUtilist with a status text, the number of
    ''' accounts to process, the 1-based index of the current account and its number; the first
    ''' raise happens before the account count is known, so both counts are 0 then.
    ''' </summary>
    Public Event MarkChequePaidUtilityEventHandler(ByVal sMsg As String, ByVal intCount As Integer, ByVal intRecordNum As Integer, ByVal lngAcNo As Long)
    ''' <summary>
    ''' Rebuilds cheque paid status from posted transactions between two dates. In order: reject
    ''' future dates and unlisted base types, put the dates in order, build one table name per
    ''' calendar month, reset malformed PaidInd strings and UsedPages, then for each account of the
    ''' base type that has cheque books read each month's cheque transactions, set the leaf's
    ''' character to '1', add one to UsedPages and insert a ChequePaid row if none exists. pAcWise
    ''' restricts both the reset and the account list to pStAcNo..pEndAcNo.
    ''' </summary>
    Public Function MarkChequePaidUtilist(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBaseType As Integer, ByVal pWorkingDate As Date, Optional ByVal pAcWise As Boolean = False, Optional ByVal pStAcNo As Double = 0, Optional ByVal pEndAcNo As Double = 0) As Boolean
        Dim sSql As String
        Dim rstAccountNumbers As DataTable = Nothing
        Dim rstChequeTransactions As DataTable = Nothing
        Dim mTransactions As String
        Dim mChequeNumber As Integer
        Dim mChequeAlpha As String
        Dim mAmount As Decimal
        Dim mTransactionDate As Date

        Dim mMinDate As Date
        Dim sMessage As String
        Dim lngAcNo As Long
        Dim objTrnCount As Object
        Dim rowAc As DataRow, rowCheque As DataRow
        Dim mTrn() As String
        Dim mTrnCount As Integer
        Dim mCounter As Integer

        MarkChequePaidUtilist = False
        Try

            ' Either date after the working date ends the run at once, still returning True, so
            ' the return value alone does not show whether any marking happened.
            If pFromDate > pWorkingDate OrElse pToDate > pWorkingDate Then
                Return True
            End If

            ' Only base types 1 to 4 are processed; any other value returns True with nothing
            ' done.
            If Not pBaseType = 2 And Not pBaseType = 3 And Not pBaseType = 4 And Not pBaseType = 1 Then
                Return True
            End If

            ' Swaps reversed dates so the month loop always runs forward.
            If pToDate < pFromDate Then
                mMinDate = pFromDate
                pFromDate = pToDate
                pToDate = mMinDate

            End If

            mTransactions = ""
            ' Both ends are moved to the first of their month so each month touched by the range
            ' gets exactly one table name. Example: a range from the 20th of January to the 5th of
            ' March of one year yields three names, for January, February and March, each "Trn"
            ' followed by GetMonthName's text for the month and the four-digit year.
            mMinDate = New Date(pFromDate.Year, pFromDate.Month, 1)
            pToDate = New Date(pToDate.Year, pToDate.Month, 1)
            Do While mMinDate <= pToDate
                If mTransactions <> "" Then mTransactions = mTransactions & ","
                mTransactions = mTransactions & "Trn" & GetMonthName(mMinDate.Month, True) & mMinDate.Year
                mMinDate = mMinDate.AddMonths(1)
            Loop
            ' mTrn holds the table names; at least one is always present because the from month is
            ' never after the to month.
            mTrn = mTransactions.Split(","c)

            sMessage = "Fetching accounts records ..."
            RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)

            ' Normalisation before marking: any book whose PaidInd length differs from Pages is
            ' reset to Pages zeros, and UsedPages is set to 0 for books with no '1' in PaidInd, so
            ' the marking below can count each paid leaf once. With pAcWise only accounts in the
            ' given range are touched, otherwise the whole table.
            If pAcWise Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    sSql = "UPDATE ChequeBook SET PaidInd = LPAD('0',Pages,'0') WHERE Pages > 0 " & _
                            "AND LENGTH(PaidInd) <> Pages and acno between " & pStAcNo & " and " & pEndAcNo
                    ExecuteQuery(sSql, False, 180)
                    sSql = "update chequebook " & _
                           " set usedpages = 0" & _
                           " where acno between " & pStAcNo & " and " & pEndAcNo & " and INSTR(paidind, '1', 1) = 0 "
                    ExecuteQuery(sSql, False, 180)
                Else
                    sSql = "UPDATE ChequeBook SET PaidInd = REPLICATE('0',Pages) WHERE Pages > 0 " & _
                            "AND LEN(PaidInd) <> Pages and acno between " & pStAcNo & " and " & pEndAcNo
                    ExecuteQuery(sSql, False, 180)
                    sSql = "update chequebook " & _
                           " set usedpages = 0" & _
                           " where acno between " & pStAcNo & " and " & pEndAcNo & " and charindex('1',paidind,1) = 0 "
                    ExecuteQuery(sSql, False, 180)

                End If
            Else
                If DBType = DataBaseTypeEnum.ORACLE Then
                    sSql = "UPDATE ChequeBook SET PaidInd = LPAD('0',Pages,'0') WHERE Pages > 0 " & _
                            "AND LENGTH(PaidInd) <> Pages"
                    ExecuteQuery(sSql, False, 180)
                    sSql = "update chequebook " & _
                           " set usedpages = 0" & _
                           " where INSTR(paidind, '1', 1) = 0 "
                    ExecuteQuery(sSql, False, 180)
                Else
                    sSql = "UPDATE ChequeBook SET PaidInd = REPLICATE('0',Pages) WHERE Pages > 0 " & _
                            "AND LEN(PaidInd) <> Pages"
                    ExecuteQuery(sSql, False, 180)
                    sSql = "update chequebook " & _
                         " set usedpages = 0" & _
                         " where charindex('1',paidind,1) = 0 "
                    ExecuteQuery(sSql, False, 180)


                End If

            End If

            ' Only accounts of the requested base type that own at least one cheque book are
            ' visited, in account-number order.
            If pAcWise Then
                sSql = "SELECT AcNo FROM Accounts WHERE BaseType = " & pBaseType & " and Acno in(select acno from chequebook) and acno between " & pStAcNo & " and " & pEndAcNo & "  ORDER BY AcNo"
            Else
                sSql = "SELECT AcNo FROM Accounts WHERE BaseType = " & pBaseType & " and Acno in(select acno from chequebook) ORDER BY AcNo"
            End If

            rstAccountNumbers = OpenDataTable(sSql, "Accounts", False)

            ' No accounts means nothing to mark; True is returned and the Finally block still
            ' runs.
            If IsNothing(rstAccountNumbers) OrElse rstAccountNumbers.Rows.Count = 0 Then Return True
            mTrnCount = rstAccountNumbers.Rows.Count
            mCounter = 0

            sMessage = "Fetching accounts records completed."
            RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)

            ' One table with a fixed schema is reused for every month of every account; it is
            ' cleared before each fill so rows of a previous month do not mix in.
            rstChequeTransactions = New DataTable

            With rstChequeTransactions.Columns
                .Add("TrnDate", GetType(Date))
                .Add("Amount", GetType(Decimal))
                .Add("ChequeAlpha", GetType(String))
                .Add("ChequeNumber", GetType(Integer))
            End With

            rstChequeTransactions.TableName = "Cheques"

            For Each rowAc In rstAccountNumbers.Rows

                mCounter = mCounter + 1

                lngAcNo = rowAc("AcNo")

                For mLoop1 = 0 To mTrn.GetUpperBound(0)

                    ' DoEvents keeps the Windows Forms message loop running during this long loop
                    ' so progress can repaint; it runs once per month table and every 25 cheques
                    ' below.
                    System.Windows.Forms.Application.DoEvents()

                    If Not rstChequeTransactions Is Nothing Then
                        rstChequeTransactions.Clear()
                    End If

                    mTransactions = mTrn(mLoop1).Trim

                    ' Cheque transactions of this account in this month table: non-zero cheque
                    ' number, Status 0, Authorised 1, Type below 21 and CrDr above 3.
                    sSql = "SELECT TrnDate,Amount,ChequeAlpha,ChequeNumber FROM " & mTransactions & " WHERE ChequeNumber > 0 AND Status = 0 AND Authorised = 1 AND Type < 21 AND CrDr > 3 AND AcNo = " & lngAcNo
                    sMessage = "Markings cheques as paid for " & mTransactions
                    RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)
                    ' The existing table is passed in to receive the rows under the name
                    ' "Cheques".
                    OpenDataTable(sSql, rstChequeTransactions, "Cheques", False)

                    If IsNothing(rstChequeTransactions) OrElse rstChequeTransactions.Rows.Count = 0 Then Continue For

                    Dim i As Integer
                    Dim intCount As Integer
                    intCount = rstChequeTransactions.Rows.Count
                    i = 0
                    For Each rowCheque In rstChequeTransactions.Rows
                        i = i + 1
                        sMessage = "Markings cheques as paid for " & mTransactions & "  ( " & i & " / " & intCount & " )"
                        RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)

                        If i Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                        mChequeNumber = rowCheque("ChequeNumber")
                        mChequeAlpha = rowCheque("ChequeAlpha").ToString.Trim
                        mTransactionDate = rowCheque("TrnDate")
                        mAmount = rowCheque("Amount")

                        ' Sets the leaf's character to '1' and adds one to UsedPages, guarded by
                        ' the character not already being '1', so a rerun over the same dates
                        ' leaves the book unchanged. Example: book starting at 100, cheque 103,
                        ' PaidInd "00000": position 103 - 100 + 1 = 4; Oracle joins SUBSTR(1,3)
                        ' "000", "1" and SUBSTR from 5 "0" into "00010", and SQL Server's STUFF at
                        ' position 4 gives the same.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            sSql = "UPDATE CHEQUEBOOK SET " & _
                                   "PaidInd = SUBSTR(PaidInd,1," & mChequeNumber & " - ChequeNumber) || '1' || SUBSTR(PaidInd," & mChequeNumber & " - ChequeNumber + 2), " & _
                                   "UsedPages = NVL(UsedPages,0) + 1 " & _
                                   "WHERE AcNo = " & lngAcNo & " AND " & _
                                   mChequeNumber & _
                                   " BETWEEN ChequeNumber AND ChequeNumber + Pages AND SUBSTR(PaidInd," & _
                                   mChequeNumber & " - ChequeNumber + 1,1) <> '1'"
                        Else
                            sSql = "UPDATE CHEQUEBOOK SET " & _
                                    "PaidInd = STUFF(PaidInd," & mChequeNumber & " - ChequeNumber + 1,1,'1'), " & _
                                    "UsedPages = ISNULL(UsedPages,0) + 1 " & _
                                    "WHERE AcNo = " & lngAcNo & " AND " & _
                                    mChequeNumber & _
                                    " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND SUBSTRING(PaidInd," & _
                                    mChequeNumber & " - ChequeNumber + 1,1) <> '1'"
                        End If


                        ExecuteQuery(sSql, False, 180)

                        ' A ChequePaid row is added only when none exists for this account, cheque
                        ' number and series (a null stored series compares as empty), so repeated
                        ' runs do not duplicate rows; the amount is written with two decimals and
                        ' the transaction date becomes the paid date.
                        sSql = "SELECT COUNT(AcNo) FROM ChequePaid WHERE AcNo=" & _
                                lngAcNo & " AND ChequeNo=" & mChequeNumber & " AND " & GetIsNullForSQL() & _
                                "(ChequeAlpha,'')='" & Replace(mChequeAlpha, "'", "''") & "'"

                        objTrnCount = ExecuteScalar(sSql, False)
                        ' A null count is treated the same as zero.
                        If IsDBNull(objTrnCount) OrElse objTrnCount = 0 Then
                            sSql = String.Format("INSERT INTO ChequePaid(AcNo,ChequeAlpha,ChequeNo,Amount,PaidDate) " & _
                                   "VALUES({0},'{1}',{2},{3},'{4}')", _
                                  lngAcNo, Replace(mChequeAlpha, "'", "''"), mChequeNumber, mAmount.ToString("0.00"), GetDateStringForSQL(mTransactionDate, False))
                            ExecuteQuery(sSql, False, 180)
                        End If

                    Next
                    ' Final message for the month reports all its cheques as handled.
                    sMessage = "Markings cheques as paid for " & mTransactions & "  ( " & intCount & " / " & intCount & " )"
                    RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)
                Next

            Next

            sMessage = "Operation Completed Successfully"
            RaiseEvent MarkChequePaidUtilityEventHandler(sMessage, mTrnCount, mCounter, lngAcNo)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChequePaidUtilist", gModuleName, True)
        Finally
            ' Finally clears and disposes both working tables and calls cnClose on every exit,
            ' including the early returns.
            If Not rstAccountNumbers Is Nothing Then
                rstAccountNumbers.Clear()
                rstAccountNumbers.Dispose()
                rstAccountNumbers = Nothing
            End If
            If Not rstChequeTransactions Is Nothing Then
                rstChequeTransactions.Clear()
                rstChequeTransactions.Dispose()
                rstChequeTransactions = Nothing
            End If

            cnClose()

        End Try
    End Function

    ''' <summary>
    ''' For a cheque number, lists every authorised book in the branch covering it, echoing the
    ''' number as ChqNo. A paid row is joined on account and cheque number without comparing series,
    ''' and rows are sorted by PaidDate descending so the latest payment comes first.
    ''' </summary>
    Public Function GetListAllAcnoChequeNoForChqLeft(ByVal lngChequeNo As Integer, ByVal lngBranchId As Integer) As DataTable
        Dim strSql As String = ""
        Try
            strSql = " Select " & lngChequeNo & " as ChqNo,c.AcNo,c.ChequeAlpha, " & _
                     " p.Amount , p.PaidDate  " & _
                      " from ChequeBook c left outer join ChequePaid p  " & _
                      " on  c.acno = p.acno and p.ChequeNo = " & lngChequeNo & _
                      "  where c.BranchCode= " & lngBranchId & _
                      " and (" & lngChequeNo & " between c.ChequeNumber and c.ChequeNumber + c.Pages -1)  " & _
                      " and c.Authorised=1 " & _
                      " Order By p.PaidDate Desc"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllAcnoChequeNoForChqLeft", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the leaf's PaidInd character only when it is '2', so an empty result means the leaf
    ''' is in another state or in no book of the account; callers test the row count. A non-blank
    ''' sQuery is run as given.
    ''' </summary>
    Public Function GetRecordForStopPayTrn(ByRef BranchCode As Integer, ByRef AcNo As Double, ByRef ChequeNumber As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    sQuery = "select substr(paidind," & ChequeNumber & " - chequenumber+1,1) as PidInd from chequebook where acno = " & AcNo & " and  " & ChequeNumber & "  between chequenumber and chequenumber + pages - 1 " & _
                              "  and substr(paidind," & ChequeNumber & " - chequenumber+1,1) ='2'  order by acno "
                Else
                    sQuery = "select substring(paidind," & ChequeNumber & " - chequenumber+1,1) as PidInd from chequebook where acno = " & AcNo & " and  " & ChequeNumber & "  between chequenumber and chequenumber + pages - 1 " & _
                              "  and substring(paidind," & ChequeNumber & " - chequenumber+1,1) ='2'  order by acno "

                End If
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForStopPayTrn", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Leaf lookup with optional filters: a zero branch, account or cheque number means no filter
    ''' on that field, and branch 9999 also means all branches. Issuing operator and supervisor
    ''' alpha codes come through left joins, so books whose users are missing are still listed.
    ''' </summary>
    Public Function GetListForChqLeafQuery(ByVal pBranchCode As Integer, ByVal pChequeNo As Integer, ByVal pAcNo As Long) As DataTable
        Dim sSql As New System.Text.StringBuilder
        Try
            sSql.Append(" SELECT c.Acno,c.ChequeAlpha,c.ChequeNumber,c.Pages,c.UsedPages,c.IssuedDate,c.IssuedOperator,c.IssuedSupervisor,c.Indicator,c.RefDate,c.RefOperator,c.RefSupervisor,c.PaidInd,c.Authorised," & _
                          "u1.AlphaCode as IssOpr, u2.AlphaCode as IssSup " & _
                          " FROM ChequeBook c Left Outer Join Users u1 on c.IssuedOperator=u1.Code " & _
                          "Left Outer Join Users u2 on c.IssuedSupervisor=u2.Code " & _
                          " WHERE c.Authorised= 1 and c.Indicator <> 9 ")

            If pBranchCode <> 0 And pBranchCode <> 9999 Then
                sSql.Append(" and c.BranchCode=" & pBranchCode)
            End If
            If pAcNo <> 0 Then
                sSql.Append(" and c.AcNo=" & pAcNo)
            End If
            If pChequeNo <> 0 Then
                sSql.Append(" and " & pChequeNo & " Between c.ChequeNumber and c.ChequeNumber+c.Pages-1 ")
            End If
            sSql.Append(" ORDER BY c.BranchCode,c.AcNo,c.ChequeAlpha,c.ChequeNumber,c.Pages")

            Return OpenDataTable(sSql.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChqLeafQuery", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the account's books covering the cheque number, with that leaf's PaidInd character as
    ''' Indicator. Rows are ordered by IssuedDate ascending when getBankNature returns BKRDCC and
    ''' descending, newest first, otherwise.
    ''' </summary>
    Public Function GetChequeAlphaListByChqNo(ByVal pAcNo As Long, ByVal pChequeNumber As Integer) As DataTable
        Dim sql, strOrderBy As String
        Try

            If getBankNature() = enumBankCodes.BKRDCC Then
                strOrderBy = ""
            Else
                strOrderBy = " Desc"
            End If

            If DBType = DataBaseTypeEnum.ORACLE Then
                sql = "Select ChequeAlpha, chequenumber, substr(PaidInd, " & pChequeNumber & " - ChequeNumber + 1,1 )" & _
                           " as Indicator, Pages from chequebook where acno=" & pAcNo & " AND " & pChequeNumber & _
                                        " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 Order By IssuedDate" & strOrderBy
            Else
                sql = "Select ChequeAlpha, chequenumber, substring(PaidInd, " & pChequeNumber & " - ChequeNumber + 1,1 )" & _
                    " as Indicator, Pages from chequebook where acno=" & pAcNo & " AND " & pChequeNumber & _
                                 " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 Order By IssuedDate" & strOrderBy
            End If

            Return OpenDataTable(sql, "Accounts", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeAlphaListByChqNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' True when the account, of base type 4 with status other than 9, has a book issued on or
    ''' before the fixed cut-off date written in the query. A positive chequeNo also requires the
    ''' given series, compared as stored, and a book range covering that number; otherwise any such
    ''' book of the account counts.
    ''' </summary>
    Public Function GetValidChqueUnPaid(ByVal Acno As Long, Optional ByVal chequeNo As Integer = 0, Optional ByVal chequeAlpha As String = "") As Boolean
        Dim dt As DataTable
        Dim sql As String = ""
        Try
            sql = "select c.acno from chequebook c inner join accounts a on c.acno = a.acno and a.basetype=4 and a.Status <> 9" & _
                " where c.issueddate <= '31-dec-2008' and c.acno = " & Acno
            If chequeNo > 0 Then
                sql = sql & " and c.chequeAlpha='" & Replace(chequeAlpha, "'", "''") & "' and " & chequeNo & "  BETWEEN c.ChequeNumber AND (c.ChequeNumber + c.Pages - 1)"
            End If
            dt = OpenDataTable(sql, "", True)
            If dt.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidChqueUnPaid", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records a pending request, Authorised 0, to mark a leaf unpaid; UpdateChequeUnPaidMarking
    ''' later passes or rejects it. The entry time is today's date string followed by hour, minute
    ''' and second as unpadded numbers, e.g. 9:5:7. Returns True when ExecuteQuery reports a
    ''' non-zero result.
    ''' </summary>
    Public Function InsertIntoChequeUnPaidMarking(ByVal acno As Long, ByVal chequeNumber As Integer, ByVal chequeAlpha As String, ByVal opr As Integer, ByVal nodeId As Integer) As Boolean
        Dim sbQuery As New System.Text.StringBuilder
        Try
            sbQuery.Append("Insert into ChequeUnPaidMarking(Acno,ChequeAlpha,ChequeNumber,Opr,EntryTime,NodeId,Authorised)")
            sbQuery.Append(" values(" & acno & ",'" & Replace(chequeAlpha, "'", "''") & "'," & chequeNumber & "," & opr & ",'" & GetDateStringForSQL(Now.Date, False) & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & "'," & nodeId & ",0)")

            Return IIf(ExecuteQuery(sbQuery.ToString, True, 180) = 0, False, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoChequeUnPaidMarking", gModuleName, True)
        Finally
            sbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists pending unpaid-marking requests with the operator's alpha code. A non-zero acno
    ''' applies account, cheque number and series filters together, so an acno with the other
    ''' arguments left at their defaults matches only cheque number 0 with an empty series; acno 0
    ''' returns all pending requests.
    ''' </summary>
    Public Function GetChqUnPaidMarkList(Optional ByVal acno As Long = 0, Optional ByVal chqNo As Integer = 0, Optional ByVal chqAlpha As String = "") As DataTable
        Dim sSql As String = ""
        Try
            sSql = "Select Acno,ChequeAlpha,ChequeNumber,Opr,U.AlphaCode ,EntryTime from ChequeUnPaidMarking C inner join Users U on C.Opr = U.Code where c.Authorised=0 "
            If acno <> 0 Then
                sSql = sSql & " and c.acno=" & acno & " and c.ChequeNumber =" & chqNo & " and c.ChequeAlpha='" & Replace(chqAlpha, "'", "''") & "'"
            End If
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChqUnPaidMarkList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Settles a pending unpaid-marking request. passReject 1 first reverses the paid mark, setting
    ''' the leaf's character back to '0' and reducing UsedPages by one only where it is currently
    ''' '1', then stamps the request Authorised 1 with supervisor and node; both statements go in
    ''' one semicolon-separated batch and a single ExecuteQuery call. passReject 2 only stamps the
    ''' request Authorised 9 and leaves the book unchanged.
    ''' </summary>
    Public Function UpdateChequeUnPaidMarking(ByVal passReject As Int16, ByVal acno As Long, ByVal chequeNumber As Integer, ByVal chequeAlpha As String, ByVal opr As Integer, ByVal nodeId As Integer) As Boolean
        Dim sbQuery As New System.Text.StringBuilder
        Try
            Select Case passReject
                Case 1
                    ' Example: book starting at 100 with PaidInd "00010", cheque 103: STUFF at
                    ' position 4 gives "00000" and UsedPages drops by one, the reverse of the
                    ' marking in MarkChequePaidUtilist.
                    sbQuery.Append(" UPDATE CHEQUEBOOK SET " & _
                                      "PaidInd = STUFF(PaidInd," & chequeNumber & " - ChequeNumber + 1,1,'0'), " & _
                                      "UsedPages = ISNULL(UsedPages,0) - 1 " & _
                                      "WHERE AcNo = " & acno & " and chequeAlpha='" & Replace(chequeAlpha, "'", "''") & "' AND " & chequeNumber & _
                                      " BETWEEN ChequeNumber AND ChequeNumber + Pages - 1 AND SUBSTRING(PaidInd," & _
                                       chequeNumber & " - ChequeNumber + 1,1) = '1' ;")
                    sbQuery.Append(" Update ChequeUnPaidMarking set Authorised=1,spr=" & opr & ",AuthorisedNode=" & nodeId)
                    sbQuery.Append(" where acno=" & acno & " and ChequeAlpha='" & Replace(chequeAlpha, "'", "''") & "' and ChequeNumber=" & chequeNumber & " and Authorised=0 ; ")

                Case 2
                    sbQuery.Append(" Update ChequeUnPaidMarking set Authorised=9,spr=" & opr & ",AuthorisedNode=" & nodeId)
                    sbQuery.Append(" where acno=" & acno & " and ChequeAlpha='" & Replace(chequeAlpha, "'", "''") & "' and ChequeNumber=" & chequeNumber & " and Authorised=0 ; ")

            End Select


            Return IIf(ExecuteQuery(sbQuery.ToString, True, 180) = 0, False, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChequeUnPaidMarking", gModuleName, True)
        Finally
            sbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetChequeStatus, returning the leaf's PaidInd character in mPaidInd, or -1
    ''' when the number does not fall in exactly one book. A DBNull PaidInd is turned into an empty
    ''' string by &amp; "" before Mid is applied.
    ''' </summary>
    Public Function GetUnPaidChequeStatus(ByVal mAcNo As Double, ByVal mChequeNo As Integer, ByRef mPaidInd As Int16, ByVal pChequeAlpha As String) As Boolean
        Dim rstCheques As New DataTable
        Try
            Dim RecPos As Int16

            rstCheques = GetRecordForTransaction(0, mAcNo, mChequeNo, pChequeAlpha)
            If rstCheques.Rows.Count = 1 Then
                RecPos = mChequeNo - Val(rstCheques.Rows(0).Item("ChequeNumber") & "")
                mPaidInd = Mid(rstCheques.Rows(0).Item("PaidInd") & "", RecPos + 1, 1)
            Else
                mPaidInd = -1
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnPaidChequeStatus", gModuleName, True)
        Finally
            rstCheques = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts the account's authorised books with indicator not 9 issued in the April-to-March
    ''' financial year containing pWorkingDate. A working date in January to March belongs to the
    ''' year that began the previous April; any later month starts a year ending the next March.
    ''' Example: a working date in February gives April 1 of the previous calendar year through
    ''' March 31 of the working date's year. A Nothing or DBNull scalar is returned as 0.
    ''' </summary>
    Public Function GetNoOfChequbooksIssuedInFinYear(ByVal dblAcNo As Double, ByVal pWorkingDate As Date) As Integer
        Dim sbQuery As New System.Text.StringBuilder
        Dim objTmpCount As Object
        Try
            Dim datFinYrStartDate As Date
            Dim datFinYrEndDate As Date
            If pWorkingDate.Month <= 3 Then
                datFinYrStartDate = DateSerial(pWorkingDate.Year - 1, 4, 1)
                datFinYrEndDate = DateSerial(pWorkingDate.Year, 3, 31)
            Else
                datFinYrStartDate = DateSerial(pWorkingDate.Year, 4, 1)
                datFinYrEndDate = DateSerial(pWorkingDate.Year + 1, 3, 31)
            End If
            sbQuery.Append("select count(*) from chequebook where acno=" & dblAcNo _
                           & " and authorised=1 and indicator<>9 " _
                           & " and IssuedDate between '" & GetDateStringForSQL(datFinYrStartDate, False) _
                           & "' and '" & GetDateStringForSQL(datFinYrEndDate, False) & "' ")
            objTmpCount = ExecuteScalar(sbQuery.ToString, True)
            If objTmpCount Is Nothing OrElse IsDBNull(objTmpCount) Then
                objTmpCount = 0
            End If
            Return objTmpCount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfChequbooksIssuedInFinYear", gModuleName, True)
        Finally
            sbQuery.Length = 0
            sbQuery = Nothing
            objTmpCount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs a cheque book reprint. The INSERT has no column list, so values must follow the table's
    ''' column order exactly: on Oracle a key from SEQ_CHEQUEBOOKREPRINT, then branch, account,
    ''' series, first cheque number, pages, entry time, node and operator; the SQL Server form omits
    ''' the key. Returns True when ExecuteQuery reports a non-zero result.
    ''' </summary>
    Public Function InsertIntoChequeBookRePrint(ByVal branchCode As Integer, ByVal acNo As Long, ByVal chequeNumber As Integer, ByVal chequeAlpha As String, ByVal pages As Integer, ByVal opr As Integer, ByVal nodeId As Integer) As Boolean
        Dim sbQuery As New System.Text.StringBuilder
        Try
            sbQuery.Append("Insert into ChequeBookRePrint values( ")
            If DBType = DataBaseTypeEnum.ORACLE Then
                sbQuery.Append(GetNextSequenceValue("SEQ_CHEQUEBOOKREPRINT") & ",")
                sbQuery.Append(branchCode & "," & acNo & ",'" & Replace(chequeAlpha, "'", "''") & "'," & chequeNumber & "," & pages & ",sysdate," & nodeId & "," & opr & ")")
            Else
                sbQuery.Append(branchCode & "," & acNo & ",'" & Replace(chequeAlpha, "'", "''") & "'," & chequeNumber & "," & pages & ",'" & GetDateStringForSQL(Now.Date, False) & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & "'," & nodeId & "," & opr & ")")
            End If

            Return IIf(ExecuteQuery(sbQuery.ToString, True, 180) = 0, False, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoChequeUnPaidMarking", gModuleName, True)
        Finally
            sbQuery = Nothing
        End Try
    End Function

End Class
