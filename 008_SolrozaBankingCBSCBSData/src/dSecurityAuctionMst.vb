' Reads and writes SecurityAuctionMst rows that track auctions of the security held against
' overdue loan accounts. Each account moves through entry, authorisation, cancellation and
' cancellation authorisation. A row's stage is held only in its status and authorised columns:
' entry inserts pending rows, passing sets Authorised, rejecting an entry sets Adjusted,
' cancelling sets DeleteUpdate and UnAuthorised again, and cancel authorisation either confirms
' that or restores Unadjusted. Each list method selects one stage, and each update moves only rows
' from the stage its WHERE clause names. Caller account lists pass through CheckAcNoList before
' reaching SQL, and failures are rethrown through LANVOVEXError.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dSecurityAuctionMst
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region " Class Level Variables"
    'The Name of the Module..
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityAuctionMst"
    ''' <summary>
    ''' Used both as the table whose select list dbHelper builds and as the name given to each
    ''' returned DataTable.
    ''' </summary>
    Protected Const TableName As String = "SecurityAuctionMst"

#End Region

    ''' <summary>
    ''' Accepts only a comma separated list of numbers (optionally negative or with a decimal part)
    ''' or single-quoted strings in which a quote is doubled, with spaces allowed around items and
    ''' commas. It returns the text unchanged so it can go straight into an IN (...) clause.
    ''' Nothing, an empty string, or a list with an empty item such as 101,,102 throws
    ''' ArgumentException, so the calling insert or update never runs. Example: 101, 102 passes;
    ''' 101;102 fails.
    ''' </summary>
    Private Shared Function CheckAcNoList(ByVal pAcNoList As String) As String
        Const Item As String = "(?:-?\d+(?:\.\d+)?|'(?:[^']|'')*')"
        ' \A and \z anchor the pattern to the whole string, so any text after the last valid item
        ' makes the match fail.
        If pAcNoList Is Nothing OrElse Not Regex.IsMatch(pAcNoList, "\A\s*" & Item & "(?:\s*,\s*" & Item & ")*\s*\z") Then
            Throw New ArgumentException("Invalid account number list.", "pAcNoList")
        End If
        Return pAcNoList
    End Function

    ''' <summary>
    ''' Returns the rows whose AutoNo equals pAutoNo.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim strSQL As String
            'Build the SQL Statement..
            strSQL = dbHelper.GetSelectQuery(TableName) & " where AutoNo=" & pAutoNo
            Return (OpenDataTable(strSQL, TableName, True))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Hands the whole table to UpdateDataTable and returns its result; errors are rethrown through
    ''' LANVOVEXError rather than returned as False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return (UpdateDataTable(rs))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#Region "Security Auction Entry"
    ''' <summary>
    ''' Lists accounts of one type and branch that qualify for a new auction entry. The account must
    ''' not be Adjusted, its authorised flag must be UnAuthorised or null, its clear balance must be
    ''' below zero, and its loan must mature strictly before the working date, so a loan maturing on
    ''' the working date itself is left out. SecurityValue sums StockValue over the account's
    ''' non-Adjusted LimitAccount rows and is null when there are none.
    ''' </summary>
    Public Function GetListForAuctionEntry(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal pWorkingDate As DateTime) As DataTable
        Try
            Dim SqlStr As String
            ' The closing NOT IN drops accounts that have a pending row, or an authorised row that
            ' is neither DeleteUpdate nor Adjusted. An account whose earlier entry was rejected,
            ' or whose cancellation was passed, therefore shows up again.
            SqlStr = "select a.Acno,a.Name as AcName,am.ClearBalance,l.Principle,l.LoanMaturityDate,(Select SUM(lm.StockValue) from LimitAccount lm where lm.acno=a.acno and (lm.status is null or lm.status<>" & EnumClass.Status.Adjusted & ") ) as SecurityValue from accounts a ,accountmaster am,LoanDetails L" & _
                        " where a.acno =am.acno and a.acno =l.AcNo and a.AcType=" & pAcType & " and a.branchcode=" & pBranchCode & _
                        " and (a.status is null or a.status<>" & EnumClass.Status.Adjusted & ") and (a.authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " or a.authorised is null)" & _
                        " and am.clearbalance<0" & _
                        " and l.LoanMaturityDate<'" & GetDateStringForSQL(pWorkingDate) & "' " & _
                        " and a.acno not in (Select acno from SecurityAuctionMst where (authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " or (authorised=" & EnumClass.AuthorisedEnum.Authorised & " and status<>" & EnumClass.Status.DeleteUpdate & " and status<>" & EnumClass.Status.Adjusted & ")) ) order by a.acno"
            Return (OpenDataTable(SqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuctionEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one auction row per listed account through INSERT ... SELECT. It copies the current
    ''' clear balance, LimitAccount security total and loan principle as snapshots, and takes
    ''' AuctionDate, entry operator and node from the caller. Because of the inner joins, accounts
    ''' lacking an accountmaster or LoanDetails row are not inserted. Returns True once the
    ''' statement runs, even when no row was inserted.
    ''' </summary>
    Public Function GenerateAuctionEntry(ByVal pWorkingDate As Date, ByVal pEntryOpr As Integer, ByVal pEntryNode As Integer, ByVal pAcNoList As String, ByVal pAuctionDate As DateTime) As Boolean
        Try
            Dim SqlStr As String
            ' Apart from the duplicate check, the caller's account list is the only filter here.
            ' Balance, maturity, type and branch are not checked again. The literal 0,0 for status
            ' and authorised must stay equal to Unadjusted and AuthorisedEnum.UnAuthorised, or
            ' GetListForAuctionEntryAutho will not find the new rows. EntryDate is the working
            ' date, while EntryTime is the database clock.
            SqlStr = "Insert into SecurityAuctionMst (BranchCode,AuctionDate,AcNo,OutstandingBalance,SecurityValue,LoanAmount,EntryDate,EntryOpr,EntryNode,EntryTime,status,authorised)  select a.branchcode,'" & GetDateStringForSQL(pAuctionDate) & "' as AuctionDate,a.Acno,am.ClearBalance as OutstandingBalance,(Select SUM(lm.StockValue) from LimitAccount lm where lm.acno=a.acno and (lm.status is null or lm.status<>" & EnumClass.Status.Adjusted & ") ) as SecurityValue,l.Principle as LoanAmount,'" & GetDateStringForSQL(pWorkingDate) & "'," & pEntryOpr & "," & pEntryNode & "," & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & ",0,0" & _
                        " from accounts a ,accountmaster am,LoanDetails L" & _
                        " where a.acno =am.acno and a.acno =l.AcNo " & _
                        " and a.acno not in (Select acno from SecurityAuctionMst where (authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " or (authorised=" & EnumClass.AuthorisedEnum.Authorised & " and status<>" & EnumClass.Status.DeleteUpdate & " and status<>" & EnumClass.Status.Adjusted & ")) )" & _
                        " and a.acno in (" & CheckAcNoList(pAcNoList) & ")"
            ' Because of the NOT IN check, calling this twice with the same list inserts each
            ' account only once while its first row stays pending or active.
            ExecuteQuery(SqlStr)
            Return True
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GenerateAuctionEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists entries awaiting authorisation for a branch: Unadjusted, UnAuthorised rows whose
    ''' account is not Adjusted. The entry operator's alphacode comes through a left join, so it is
    ''' null when no Users row matches. The balances shown are the values stored at entry, not
    ''' current ones.
    ''' </summary>
    Public Function GetListForAuctionEntryAutho(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim SqlStr As String
            SqlStr = "select sa.autono,a.Acno,a.Name as AcName,sa.OutstandingBalance as ClearBalance,sa.LoanAmount as Principle,sa.SecurityValue,sa.EntryDate,sa.AuctionDate,sa.EntryNode,u1.alphacode as EntryOprAlpha " & _
                    " from accounts a,SecurityAuctionMst sa" & _
                    " Left outer join Users u1 on sa.EntryOpr=u1.code " & _
                    " where (a.status is null or a.status<>" & EnumClass.Status.Adjusted & ") and a.acno =sa.acno and a.branchcode=" & pBranchCode & " and sa.Status=" & EnumClass.Status.Unadjusted & " and sa.Authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " " & _
                    " order by a.acno"
            Return (OpenDataTable(SqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuctionEntryAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects pending entries for the listed accounts. Both paths set Authorised and
    ''' stamp the authorising date, operator, node and database time. A rejection also sets
    ''' Adjusted, which keeps the row out of the cancel and transaction lists and lets the account
    ''' reappear in GetListForAuctionEntry. A passed row stays Unadjusted and becomes visible to
    ''' GetListForAuctionCancel and GetListForAuctionTrn.
    ''' </summary>
    Public Function PassRejectAuctionEntry(ByVal pAuthoType As EnumClass.TransactionPassRejectEnum, ByVal pWorkingDate As Date, ByVal pAuthoOpr As Integer, ByVal pAuthoNode As Integer, ByVal pAcNoList As String) As Boolean
        Dim strSQL As StringBuilder = New StringBuilder()
        Try
            strSQL.Append("Update SecurityAuctionMst Set Authorised=" & EnumClass.AuthorisedEnum.Authorised & ",")
            If pAuthoType = EnumClass.TransactionPassRejectEnum.Reject Then
                strSQL.Append("status=" & EnumClass.Status.Adjusted & ",")
            End If
            strSQL.Append("AuthoDate='" & GetDateStringForSQL(pWorkingDate) & "'," & _
                                " AuthoOpr=" & pAuthoOpr & _
                                ",AuthoNode=" & pAuthoNode & _
                                ",AuthoTime=" & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "")
            ' Only pending rows are touched, so rows already passed, rejected or cancelled for the
            ' same account stay as they are.
            strSQL.Append(" Where Status=" & EnumClass.Status.Unadjusted & " and authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " ")
            ' On a pass, rows entered by the authorising operator are skipped, so one user cannot
            ' both enter and pass an auction; a rejection has no such check. Example: if operator
            ' 5 entered the row and operator 5 passes it, nothing changes, yet True is still
            ' returned.
            If pAuthoType <> EnumClass.TransactionPassRejectEnum.Reject Then
                strSQL.Append(" and EntryOpr<>" & pAuthoOpr)
            End If
            strSQL.Append(" and acno in (" & CheckAcNoList(pAcNoList) & ")")
            'Execute The Statement...
            ExecuteQuery(strSQL.ToString)
            Return True
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "PassRejectAuctionEntry", gModuleName, True)
        End Try
    End Function
#End Region

#Region "Security Auction Cancel"
    ''' <summary>
    ''' Lists authorised, still Unadjusted auctions of one type and branch for cancellation, with
    ''' the entry and authorising operators' alphacodes. Rows with a non-zero DailyAuto are left
    ''' out, and AuctionCancel applies the same test, so only rows whose DailyAuto is null or 0 can
    ''' be cancelled here.
    ''' </summary>
    Public Function GetListForAuctionCancel(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal pWorkingDate As DateTime) As DataTable
        Try
            Dim SqlStr As String
            SqlStr = "select sa.autono,a.Acno,a.Name as AcName,sa.OutstandingBalance as ClearBalance,sa.LoanAmount as Principle,sa.SecurityValue,sa.EntryDate,sa.AuctionDate,sa.AuthoDate,u1.alphacode as EntryOprAlpha,u2.alphacode as EntrySprAlpha " & _
                    " from accounts a,SecurityAuctionMst sa" & _
                    " Left outer join Users u1 on sa.EntryOpr=u1.code" & _
                    " Left outer join Users u2 on sa.AuthoOpr=u2.code " & _
                    " where (a.status is null or a.status<>" & EnumClass.Status.Adjusted & ") and a.acno =sa.acno and a.AcType=" & pAcType & " and a.branchcode=" & pBranchCode & " and sa.status=" & EnumClass.Status.Unadjusted & " and sa.authorised=" & EnumClass.AuthorisedEnum.Authorised & " and (sa.DailyAuto is null or sa.DailyAuto=0)" & _
                    " order by a.acno"
            Return (OpenDataTable(SqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuctionCancel", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Cancels authorised active auctions for the listed accounts by setting DeleteUpdate and
    ''' returning authorised to UnAuthorised, stamping the cancel date, operator, node and database
    ''' time. The row then waits in GetListForAuctionCancelAutho, and while it is unauthorised it
    ''' still blocks a new entry for that account.
    ''' </summary>
    Public Function AuctionCancel(ByVal pWorkingDate As Date, ByVal pCancelOpr As Integer, ByVal pCancelNode As Integer, ByVal pAcNoList As String) As Boolean
        Try
            Dim SqlStr As String
            SqlStr = "Update SecurityAuctionMst Set Authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & ",Status=" & EnumClass.Status.DeleteUpdate & ", CancelDate='" & GetDateStringForSQL(pWorkingDate) & "'," & " CancelOpr=" & pCancelOpr & ",CancelNode=" & pCancelNode & ",CancelTime=" & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "" & " Where Status=" & EnumClass.Status.Unadjusted & " and authorised=" & EnumClass.AuthorisedEnum.Authorised & " and acno in (" & CheckAcNoList(pAcNoList) & ") and (DailyAuto is null or DailyAuto=0)"
            ExecuteQuery(SqlStr)
            Return True
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GenerateAuctionEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists cancellations awaiting authorisation for a branch: DeleteUpdate, UnAuthorised rows
    ''' with no DailyAuto, together with CancelRemarks and the cancelling operator's alphacode.
    ''' </summary>
    Public Function GetListForAuctionCancelAutho(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim SqlStr As String
            SqlStr = "select sa.autono,a.Acno,a.Name as AcName,sa.OutstandingBalance as ClearBalance,sa.LoanAmount as Principle,sa.SecurityValue,sa.EntryDate,sa.AuctionDate,sa.CancelDate, sa.CancelRemarks,sa.CancelNode,u3.alphacode as CancelOprAlpha " & _
                     " from accounts a,SecurityAuctionMst sa" & _
                     " Left outer join Users u3 on sa.CancelOpr=u3.code" & _
                     " where (a.status is null or a.status<>" & EnumClass.Status.Adjusted & ") and a.acno =sa.acno and a.branchcode=" & pBranchCode & " and sa.status=" & EnumClass.Status.DeleteUpdate & " and sa.authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " and (sa.DailyAuto is null or sa.DailyAuto=0)" & _
                      " order by a.acno"
            Return (OpenDataTable(SqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuctionCancelAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects pending cancellations. A pass sets Authorised and keeps DeleteUpdate,
    ''' which ends the auction and makes the account eligible for a new entry. A reject sets
    ''' Authorised and restores Unadjusted, returning the row to the active stage seen by the cancel
    ''' and transaction lists. Both paths write the CancelAuth fields and leave the earlier Autho
    ''' fields untouched.
    ''' </summary>
    Public Function PassRejectAuctionCancel(ByVal pAuthoType As EnumClass.TransactionPassRejectEnum, ByVal pWorkingDate As Date, ByVal pCanelAuthoOpr As Integer, ByVal pCancelAuthoNode As Integer, ByVal pAcNoList As String) As Boolean
        Dim strSQL As StringBuilder = New StringBuilder()
        Try
            strSQL.Append("Update SecurityAuctionMst Set Authorised=" & EnumClass.AuthorisedEnum.Authorised & ",")
            If pAuthoType = EnumClass.TransactionPassRejectEnum.Reject Then
                strSQL.Append("status=" & EnumClass.Status.Unadjusted & ",")
            End If
            strSQL.Append("CancelAuthDate='" & GetDateStringForSQL(pWorkingDate) & "'," & _
                                " CancelAuthOpr=" & pCanelAuthoOpr & _
                                ",CancelAuthNode=" & pCancelAuthoNode & _
                                ",CancelAuthTime=" & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "")
            strSQL.Append(" Where Status=" & EnumClass.Status.DeleteUpdate & " and authorised=" & EnumClass.AuthorisedEnum.UnAuthorised & " and (DailyAuto is null or DailyAuto=0)")
            ' On a pass, cancellations made by the same operator are skipped, as with entries;
            ' anyone may reject.
            If pAuthoType <> EnumClass.TransactionPassRejectEnum.Reject Then
                strSQL.Append(" and CancelOpr<>" & pCanelAuthoOpr)
            End If
            strSQL.Append(" and acno in (" & CheckAcNoList(pAcNoList) & ")")
            'Execute The Statement...
            ExecuteQuery(strSQL.ToString)
            Return True
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "PassRejectAuctionEntry", gModuleName, True)
        End Try
    End Function
#End Region


#Region "Security Auction Transaction Entry"
    ''' <summary>
    ''' Lists active authorised auctions of one type and branch for posting. It adds the account
    ''' currency and the SecurityAuctionGL from the AccountType row matching both type and currency;
    ''' that GL is null when no such row exists. Because the WHERE clause tests sa columns, only
    ''' accounts with a qualifying auction row are returned despite the left join.
    ''' </summary>
    Public Function GetListForAuctionTrn(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal pWorkingDate As DateTime) As DataTable
        Try
            Dim SqlStr As String
            SqlStr = "select sa.autono,a.Acno,a.Name as AcName,sa.OutstandingBalance as ClearBalance,sa.LoanAmount as Principle,sa.SecurityValue,sa.EntryDate,sa.AuctionDate,sa.AuthoDate,u1.alphacode as EntryOprAlpha,u2.alphacode as EntrySprAlpha,at.SecurityAuctionGL,a.currencycode " & _
                    " from accounts a Left outer join SecurityAuctionMst sa on a.acno =sa.acno " & _
                    " Left outer join Users u1 on sa.EntryOpr=u1.code" & _
                    " Left outer join Users u2 on sa.AuthoOpr=u2.code " & _
                    " Left outer join AccountType at on at.Code=a.actype and at.currencycode=a.currencycode " & _
                    " where (a.status is null or a.status<>" & EnumClass.Status.Adjusted & ") and a.AcType=" & pAcType & " and a.branchcode=" & pBranchCode & " and sa.status=" & EnumClass.Status.Unadjusted & " and sa.authorised=" & EnumClass.AuthorisedEnum.Authorised & " and (sa.DailyAuto is null or sa.DailyAuto=0)" & _
                    " order by a.acno"
            Return (OpenDataTable(SqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetListForAuctionCancel", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns auction rows tied to one DailyAuto value, settle date and branch, with all three
    ''' matched exactly; SettleDate is compared against the string from GetDateStringForSQL.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pBranchCode As Integer, ByVal pDailyAuto As Integer, ByVal pTrnDate As Date) As DataTable
        Try
            Dim sqlStr As String
            sqlStr = dbHelper.GetSelectQuery(TableName) & " where DailyAuto=" & pDailyAuto & _
                    " and SettleDate='" & GetDateStringForSQL(pTrnDate) & "'" & _
                    " and BranchCode=" & pBranchCode
            Return (OpenDataTable(sqlStr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

#End Region


End Class
