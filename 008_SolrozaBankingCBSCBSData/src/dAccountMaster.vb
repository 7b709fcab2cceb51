' Reads and updates per-account balance, interest, limit, NPA and turnover fields, mostly in
' AccountMaster, for callers above this data layer. Each method builds SQL text by concatenation
' and runs it through the inherited helpers OpenDataTable, ExecuteQuery, ExecuteScalar or
' UpdateDataTable. DBType picks Oracle or the other dialect where syntax differs, and
' GetIsNullForSQL supplies the null-coalescing function name. NPA work is linked across methods:
' MarkAccountNPA stamps LastNPACalDate, and GetNPAAcListForDayEnd compares that stamp with the
' working date. Every public method except UpdateCreditDebitTurnOver rethrows failures wrapped by
' LANVOVEXError with gModuleName and its own name.
Imports System.Text
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dAccountMaster
    Inherits DataCommon
    ''' <summary>
    ''' Used as the DataTable name passed to OpenDataTable and as the source table in GetRecord.
    ''' Many queries name accountmaster literally, so changing this constant does not retarget them.
    ''' </summary>
    Private Const TableName As String = "AccountMaster"
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in the catch blocks, so a logged error can be
    ''' traced back to this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountMaster"

    ''' <summary>
    ''' Fetches the monthly minimum balance and the withdrawal balance limit for one account into
    ''' the ByRef arguments. With no matching row it returns False and leaves both outputs
    ''' unchanged. A null column becomes 0, so a True result with 0 can mean either a stored zero or
    ''' no value. MonthMinBal is written by UpdateMonthMinimumBalance and WithBalLimit by
    ''' UpdateMinimumBalance.
    ''' </summary>
    Public Function GetMonthMinAndWithBalLimit(pAcno As Long, ByRef pMonthMinBal As Decimal, ByRef pWithBal As Decimal) As Boolean
        Dim dt As New DataTable
        Dim sql As String = "select monthminbal,withballimit from accountmaster where acno=" & pAcno
        Try
            dt = OpenDataTable(sql, dt, TableName)
            If dt.Rows.Count = 0 Then
                Return False
            Else
                If dt.Rows(0).IsNull("WithBalLimit") Then
                    pWithBal = 0
                Else
                    pWithBal = dt.Rows(0)("WithBalLimit")
                End If
                If dt.Rows(0).IsNull("MonthMinBal") Then
                    pMonthMinBal = 0
                Else
                    pMonthMinBal = dt.Rows(0)("MonthMinBal")
                End If
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthMinAndWithBalLimit", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the AccountMaster row for AcNo, or runs sQuery exactly as given when it is
    ''' non-empty, in which case AcNo plays no part. AcNo is ByRef but is not changed here.
    ''' </summary>
    Public Function GetRecord(ByRef AcNo As Long, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim sSql As String
            If sQuery = "" Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AcNo
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists balance and interest columns for a block of accounts, starting at AcNo, whose status
    ''' (null read as 0) equals AcStatus. Each row is joined to the branch parameters for its type
    ''' and currency, and a non-empty sQuery replaces the whole query.
    ''' </summary>
    Public Function GetBalanceInterestList(AcNo As Long, AcStatus As Int16, Optional sQuery As String = "") As DataTable
        Try
            ' The upper bound keeps the first seven digits of AcNo and fills the rest with nines.
            ' For example, 1234001000123 gives "1234" & "001" & "999999" = 1234001999999, so the
            ' range covers every account from AcNo up to the end of its seven-digit prefix.
            Dim sAcNo As String = Mid(AcNo, 1, 4) & Mid(AcNo, 5, 3) & "999999"
            Dim sSql As String
            If sQuery = "" Then
                ' The joins sit in the WHERE clause, so an account with no matching
                ' accounttypebranchparameters row for its branch, type and currency drops out.
                ' UPPER makes the currency match ignore case.
                sSql = "select a.acno,b.name,a.branchcode,b.actype,c.live, b.openingbalance,a.clearbalance,a.crinterest,a.drinterest, " _
                        & "a.penalinterest,b.status " _
                        & "from accountmaster a,accounts b, accounttypebranchparameters c " _
                        & "where a.acno=b.acno and " & GetIsNullForSQL() & "(b.status,0)=" & CStr(AcStatus) _
                        & " and c.branchcode=a.branchcode and c.code=b.actype and " _
                        & "UPPER(b.currencycode)=UPPER(c.currencycode) and b.acno between " & AcNo & " and " & sAcNo
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceInterestList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the linked deposit account number (flexiacno) and its computed outstanding amount
    ''' (flexibalance) for AcNo, taken from the tdlink rows of that account.
    ''' </summary>
    Public Function GetFlexiDetails(AcNo As Long) As DataTable
        Try
            ' The branch code derived from the account number limits both AccountMaster and
            ' tdlink, so a link row stored under a different branch is not returned.
            Dim iBrCode As Integer = gBranchCode(AcNo)
            Dim sSql As String
            ' The Oracle query uses nvl and the other dialect uses isnull. Both queries compute
            ' the same figure, so a change to one must be copied to the other.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' flexibalance adds up, over the linked account's deposit rows whose status is not
                ' 9, DepositAmount - PartWithdrawal + InterestAmount - PartwithdrawalDue -
                ' InterestPaid + PartwithdrawalPaid - CummulativeTax + PartwithdrawalTax +
                ' ExcessInterest, with each null taken as 0. For example, a deposit of 10000 with
                ' 500 interest and 200 interest paid gives 10300. With no qualifying rows, the
                ' outer coalesce gives 0.
                sSql = " select nvl(t.tdlinkaccount, 0) as flexiacno, " _
                    & " nvl((select sum((nvl(d.DepositAmount, 0) - nvl(d.PartWithdrawal, 0) + nvl(d.InterestAmount, 0) - nvl(d.PartwithdrawalDue, 0) - nvl(d.InterestPaid, 0) + nvl(d.PartwithdrawalPaid, 0) - nvl(d.CummulativeTax, 0) + nvl(d.PartwithdrawalTax, 0) + nvl(d.ExcessInterest, 0))) from depositmaster d where d.acno = t.TDLinkAccount and nvl(d.status,0) <> 9 group by d.acno), 0) as flexibalance " _
                    & " from accountmaster a, tdlink t " _
                    & " Where a.Acno = t.Acno and a.acno = " & AcNo & " and a.branchcode = " & iBrCode _
                    & " and t.branchcode = " & iBrCode & " and t.acno = " & AcNo & " order by t.acno "
            Else
                sSql = " select isnull(t.tdlinkaccount, 0) as flexiacno, " _
                    & " isnull((select sum((isnull(d.DepositAmount, 0) - isnull(d.PartWithdrawal, 0) + isnull(d.InterestAmount, 0) - isnull(d.PartwithdrawalDue, 0) - isnull(d.InterestPaid, 0) + isnull(d.PartwithdrawalPaid, 0) - isnull(d.CummulativeTax, 0) + isnull(d.PartwithdrawalTax, 0) + isnull(d.ExcessInterest, 0))) from depositmaster d where d.acno = t.TDLinkAccount and IsNull(d.status,0) <> 9 group by d.acno), 0) as flexibalance " _
                    & " from accountmaster a, tdlink t " _
                    & " Where a.Acno = t.Acno and a.acno = " & AcNo & " and a.branchcode = " & iBrCode _
                    & " and t.branchcode = " & iBrCode & " and t.acno = " & AcNo & " order by t.acno "
            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFlexiDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Hands the caller's edited DataTable to UpdateDataTable and returns whatever that helper
    ''' reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the customer number and clear balance for one account. It returns True only when
    ''' exactly one joined row comes back. With zero or several rows, execution reaches the end of
    ''' the function, so the default False is returned and the ByRef outputs keep their incoming
    ''' values.
    ''' </summary>
    Public Function AccountSearch(mAcNo As Int64, ByRef mAmount As Double, ByRef mCustno As Int32) As Boolean
        Dim dt As DataTable
        Try
            Dim strsql As String = "select a.customernumber,am.clearbalance from accounts a,accountmaster am " _
                                & " where a.acno=am.acno and a.acno=" & mAcNo
            dt = OpenDataTable(strsql)
            If dt.Rows.Count = 1 Then
                ' A null column becomes 0. Otherwise the value is converted implicitly to the
                ' Int32 or Double output.
                mCustno = IIf(IsDBNull(dt.Rows(0)("customernumber")) = True, 0, dt.Rows(0)("customernumber"))
                mAmount = IIf(IsDBNull(dt.Rows(0)("clearbalance")) = True, 0, dt.Rows(0)("clearbalance"))
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AccountSearch", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' With both branch bounds above zero, only that inclusive branch range is returned. Otherwise
    ''' every row is returned; for example, (3, 0) gives all branches.
    ''' </summary>
    Public Function GetRangeOfRecords(Optional ByVal pStBrCode As Integer = 0, Optional ByVal pEndBrCode As Integer = 0) As DataTable
        Dim dt As New DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery("accountmaster")
            If pStBrCode > 0 And pEndBrCode > 0 Then
                sSql = sSql & " where branchcode between " & pStBrCode & " and " & pEndBrCode
            End If
            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetRangeOfRecords, the branch range always applies here, so (0, 0) matches only
    ''' branchcode 0. Rows are ordered by acno for sequential processing.
    ''' </summary>
    Public Function GetAcRecordsForChargesApply(ByVal pFBrCode As Integer, ByVal pTBrCode As Integer) As DataTable
        Dim dt As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery("accountmaster") & " where branchcode between " & pFBrCode & " and " & pTBrCode & " order by acno"
            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcRecordsForChargesApply", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Computes pending (status 0, authorised = 0, type below 26) credit and debit totals for one
    ''' account. Both outputs are reset to 0 first, so they are never left holding a caller's
    ''' earlier value.
    ''' </summary>
    Public Sub GetShadowBalances(AcNo As Long, ByRef ShadowCR As Decimal, ByRef ShadowDR As Decimal)
        Dim dt As New DataTable
        ShadowCR = 0
        ShadowDR = 0
        Try
            ' Rows with crdr below 4 form the credit side. The coalesce inside the query makes the
            ' single result row 0 instead of null when nothing matches, so the assignment below
            ' never receives DBNull.
            Dim sSql As String = "select " & GetIsNullForSQL() & "(sum(amount),0) from dailytransactions where " _
                                    & "crdr < 4 and status = 0 and authorised = 0 and type < 26 and acno =  " & AcNo
            dt = OpenDataTable(sSql, TableName)
            If dt.Rows.Count > 0 Then
                ShadowCR = dt.Rows(0)(0)
            End If
            ' The debit side adds two coalesced subtotals: pending dailytransactions with crdr
            ' above 3, and RTGSOutTransactions debiting this account with Authorised 0 and Status
            ' not 9. For example, 500 + 200 gives ShadowDR 700. The derived table needs the alias
            ' tab to be valid SQL.
            sSql = "select sum(Amount) from ("
            sSql = sSql & "select " & GetIsNullForSQL() & "(sum(amount),0) as Amount from dailytransactions where " _
                                    & "crdr > 3  and status = 0 and authorised = 0 and type < 26 and acno =  " & AcNo
            sSql = sSql & " union all  SELECT " & GetIsNullForSQL() & "(sum(TransAmount),0) as Amount  FROM RTGSOutTransactions where DrAcNo  = " & AcNo & " and Status <> 9 and Authorised  = 0 ) tab "
            dt = OpenDataTable(sSql, TableName)
            If dt.Rows.Count > 0 Then
                ShadowDR = dt.Rows(0)(0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShadowBalances", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the NPA fields of one account and copies the code onto its customer. The UPDATE chosen
    ''' depends on whether the account already has an npadate, whether pDrIntIndicator is positive,
    ''' and on pNPACode. The function returns True whenever no exception occurs.
    ''' </summary>
    Public Function MarkAccountNPA(ByVal pAcno As Double, ByVal pNPACode As Integer, ByVal pNPADate As Date, ByVal pNPAAmt As Double, _
                                   ByVal pDrIntIndicator As Integer, Optional ByVal intNPASubCode As Integer = 0) As Boolean
        Dim lastNPACalDt As DateTime
        Try
            ' For one specific bank-nature value, the indicator is forced to 2, so the
            ' pDrIntIndicator > 0 branches always run for that bank.
            If getBankNature = BankNatureEnum.TALNORIO_CO_OPERATIVE_BANK_LTD_HUBLI Then
                pDrIntIndicator = 2
            End If
            Dim strsql As String
            Dim ObjDt As DataTable
            ' The current npadate decides between first-time marking and re-marking an account
            ' that already carries a date.
            strsql = "select npadate from accountmaster where acno=" & pAcno
            ObjDt = OpenDataTable(strsql, TableName)

                If (ObjDt.Rows.Count > 0) Then
                    ' A null npadate is mapped to Date.MinValue, the same value an unassigned
                    ' DateTime holds. So both a null date and a missing row lead into the
                    ' first-time branch below.
                    lastNPACalDt = IIf(IsDBNull(ObjDt.Rows(0)("NpaDate")) = True, Date.MinValue, ObjDt.Rows(0)("NpaDate"))
                End If
            ' In Visual Basic, comparing a Date with Nothing tests for Date.MinValue.
            If lastNPACalDt = Nothing Then
                If pDrIntIndicator > 0 Then
                    ' Code 1 writes npa=0 and any other code writes npa=1. Within both statements,
                    ' the IIf writes npadate as pNPADate only for codes above 1 and Null
                    ' otherwise. For example, code 1 clears the date, code 3 stores it, and code 0
                    ' takes the npa=1 branch with a null date.
                    If pNPACode = 1 Then
                        strsql = "update accountmaster set interestinddr=" & pDrIntIndicator & ",npa=0,npacode=" & pNPACode _
                                & IIf(pNPACode > 1, ",npadate='" & Format(pNPADate, SQLDATEFORMAT) & "'", ",npadate=Null") _
                                & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    Else
                        strsql = "update accountmaster set interestinddr=" & pDrIntIndicator & ",npa=1,npacode=" & pNPACode _
                                & IIf(pNPACode > 1, ",npadate='" & Format(pNPADate, SQLDATEFORMAT) & "'", ",npadate=Null") _
                                & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    End If
                Else
                    ' With no positive indicator, the statement depends on getBankNature: 11 keeps
                    ' npa=0, 19 sets npa=1, and any other value sets npa=0 and also zeroes
                    ' npainterest. interestinddr is written as 0 in all three.
                    If getBankNature = 11 Then
                        strsql = "update accountmaster set interestinddr=0,npa=0,npacode=" & pNPACode _
                                & IIf(pNPACode > 1, ",npadate='" & Format(pNPADate, SQLDATEFORMAT) & "'", ",npadate=Null") _
                                & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno

                    ElseIf getBankNature = 19 Then
                        strsql = "update accountmaster set interestinddr=0,npa=1,npacode=" & pNPACode _
                                & IIf(pNPACode > 1, ",npadate='" & Format(pNPADate, SQLDATEFORMAT) & "'", ",npadate=Null") _
                                & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    Else
                        strsql = "update accountmaster set interestinddr=0,npa=0,npainterest=0,npacode=" & pNPACode _
                                & IIf(pNPACode > 1, ",npadate='" & Format(pNPADate, SQLDATEFORMAT) & "'", ",npadate=Null") _
                                & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    End If

                End If
            Else
                ' When a date already exists, npadate is cleared only for code 1. Any other code
                ' leaves it as it is, so the first NPA date survives a move between codes above 1.
                If pDrIntIndicator > 0 Then

                    If pNPACode = 1 Then
                        strsql = "update accountmaster set interestinddr=" & pDrIntIndicator & ",npa=0,npacode=" & pNPACode & ",NPADate=Null" & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno

                    Else
                        strsql = "update accountmaster set interestinddr=" & pDrIntIndicator & ",npa=1,npacode=" & pNPACode & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    End If
                Else
                    ' Without a positive indicator, npainterest is zeroed as well as
                    ' interestinddr, whatever the bank nature.
                    If pNPACode = 1 Then
                        strsql = "update accountmaster set interestinddr=0,npainterest=0,npa=0,npacode=" & pNPACode & ",NPADATE=Null" & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    Else
                        strsql = "update accountmaster set interestinddr=0,npainterest=0,npa=1,npacode=" & pNPACode & ",LastNPACalDate='" & pNPADate.ToString(SQLDATEFORMAT) & "' where acno=" & pAcno
                    End If
                End If
            End If
            ' Every path writes LastNPACalDate = pNPADate. GetNPAAcListForDayEnd relies on this
            ' stamp to skip accounts already processed for that working date.
            ExecuteQuery(strsql)
            Dim blnRes As Boolean = True
            If blnRes = True Then
                ' The customer is found through accounts.customernumber, and the three statements
                ' run in order. First the code is set. Then the date is filled only if the
                ' customer has none, which keeps the earliest date. Finally the date is cleared
                ' for codes 1 or below. For example, code 3 on a customer with no date sets it,
                ' and a later call with code 1 clears it.
                strsql = "update customer set npacode=" & pNPACode & " where code=(select customernumber from accounts where acno=" & pAcno & ")"
                ExecuteQuery(strsql)

                strsql = "update customer set npadate ='" & Format(pNPADate, SQLDATEFORMAT) & "' where code=(select customernumber from accounts where acno=" & pAcno & ") and npadate is null"
                ExecuteQuery(strsql)

                If pNPACode <= 1 Then
                    strsql = "update customer set npadate =null where code=(select customernumber from accounts where acno=" & pAcno & ")"
                    ExecuteQuery(strsql)
                End If
            End If
            ObjDt = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAccountNPA", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Clears npa, npacode and npadate to null and npainterest to 0 in one statement. The two flags
    ''' optionally add interestinddr=0 and interestind7=0 to that statement. Unlike MarkAccountNPA,
    ''' the customer row is not touched.
    ''' </summary>
    Public Function UnMarkAccountNPA(ByVal pAcno As Double, ByVal bChgDrIndTo0From2 As Boolean, ByVal bChgIntInd7AmtToZero As Boolean, ByVal pWorkingDate As Date) As Boolean
        Try
            Dim strsql As String = "update accountmaster set npa=null,npacode=null,npadate=null,npainterest=0"
            If bChgDrIndTo0From2 Then
                strsql = strsql & ",interestinddr=0"
            End If
            If bChgIntInd7AmtToZero Then
                strsql = strsql & ",interestind7=0"
            End If
            strsql = strsql & " where acno=" & pAcno
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnMarkAccountNPA", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes the projected code to the account and then to its owning customer, as two separate
    ''' statements.
    ''' </summary>
    Public Function MarkAccountNPAProjected(ByVal pAcno As Double, ByVal pNPAPrjoectedCode As Integer) As Boolean
        Try
            Dim strsql As String
            strsql = "update accountmaster set NPAProjectedCode=" & pNPAPrjoectedCode & " where acno=" & pAcno
            ExecuteQuery(strsql)
            strsql = "update customer set NPAProjectedCode=" & pNPAPrjoectedCode & " where code=(select customernumber from accounts where acno=" & pAcno & ")"
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAccountNPAProjected", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Resets NPAProjectedCode to 0 on the account only; the customer's projected code stays as it
    ''' was.
    ''' </summary>
    Public Function UnMarkAccountNPAProjected(ByVal pAcno As Double, ByVal pWorkingDate As Date) As Boolean
        Try
            Dim strsql As String = "update accountmaster set NPAProjectedCode=0"
            strsql = strsql & " where acno=" & pAcno
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnMarkAccountNPAProjected", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns candidate accounts that are not yet NPA, in actual or projection mode. Both modes
    ''' join accounts to AccountMaster and to AccountType on code and currency. They also require
    ''' the type not to be NPA-exempted (null read as 0), account status not 9, authorised 0, and
    ''' basetype 3, 4 or 5. Rows come ordered by acno.
    ''' </summary>
    Public Function GetNonNPAAcListForDayEnd(ByVal pDayInd As Integer, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, Optional ByVal blnProjection As Boolean = False, _
            Optional ByVal pFromBranchCode As Long = 0, Optional ByVal pToBranchCode As Long = 0, Optional ByVal pFromAcType As Integer = 0, Optional ByVal pToAcType As Integer = 0) As DataTable
        Try
            Dim sSql As String
            ' Actual mode selects accounts with npa null or 0 and a negative clear balance.
            If blnProjection = False Then
                sSql = "select a.acno,a.name,a.currencycode,a.basetype,am.* from accounts a,accountmaster am, AccountType at where a.actype=at.code and a.currencycode=at.currencycode" _
                     & " and " & GetIsNullForSQL() & "(at.IsNPAExempted,0)=0 and a.acno=am.acno and " _
                    & GetIsNullForSQL() & "(a.status,0)<>9 and a.authorised=0 and (am.npa is null or am.npa=0) and a.basetype in (3,4,5) and am.clearbalance<0 "
                ' A branch or type range is added only when both of its bounds are positive. For
                ' example, from 2 to 0 gives no branch filter at all.
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 Then
                    sSql = sSql & " and a.branchcode between " & pFromBranchCode & " and " & pToBranchCode & ""
                End If
                If pFromAcType > 0 AndAlso pToAcType > 0 Then
                    sSql = sSql & " and a.actype between " & pFromAcType & " and " & pToAcType & ""
                End If
                sSql = sSql & " order by a.acno"
            Else
                ' Projection mode tests NPAProjectedCode null or 0 instead of npa.
                sSql = "select a.acno,a.name,a.currencycode,a.basetype,am.* from accounts a,accountmaster am, AccountType at where a.actype=at.code and a.currencycode=at.currencycode" _
                     & " and " & GetIsNullForSQL() & "(at.IsNPAExempted,0)=0 and a.acno=am.acno and " _
                    & GetIsNullForSQL() & "(a.status,0)<>9 and a.authorised=0 and (am.NPAProjectedCode is null or am.NPAProjectedCode=0) and a.basetype in (3,4,5) "
                ' When getBankNature returns 11, accounts with a non-negative balance but a
                ' nonzero interestind7 are also selected. For any other value, only negative
                ' balances qualify.
                If getBankNature = 11 Then
                    sSql = sSql & " and (am.clearbalance<0 " _
                                   & "  or (am.clearbalance >=0 and " & GetIsNullForSQL() & "(am.Interestind7,0) <> 0)) "
                Else
                    sSql = sSql & " and am.clearbalance<0 "
                End If
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 Then
                    sSql = sSql & " and a.branchcode between " & pFromBranchCode & " and " & pToBranchCode & ""
                End If
                If pFromAcType > 0 AndAlso pToAcType > 0 Then
                    sSql = sSql & " and a.actype between " & pFromAcType & " and " & pToAcType & ""
                End If
                sSql = sSql & " order by a.acno"
            End If

            Dim dt As DataTable = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNonNPAAcListForDayEnd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns accounts already classified, with the same account status, authorisation and
    ''' basetype rules as GetNonNPAAcListForDayEnd but no type-exemption join.
    ''' </summary>
    Public Function GetNPAAcListForDayEnd(ByVal pDayInd As Integer, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, Optional ByVal blnProjection As Boolean = False, _
            Optional ByVal pFromBranchCode As Long = 0, Optional ByVal pToBranchCode As Long = 0, Optional ByVal pFromAcType As Integer = 0, Optional ByVal pToAcType As Integer = 0) As DataTable
        Try
            Dim sSql As String
            ' Actual mode needs npacode above 1 and a lastnpacaldate that is null or earlier than
            ' pWorkingDate. Because MarkAccountNPA stamps that date, running again on the same
            ' working date skips accounts already handled.
            If blnProjection = False Then
                sSql = "select a.acno,a.name,a.currencycode,a.basetype,am.* from accounts a,accountmaster am where a.acno=am.acno and " _
                    & GetIsNullForSQL() & "(a.status,0)<>9 and a.authorised=0 and am.npacode>1 and a.basetype in (3,4,5) " _
                    & "and (am.lastnpacaldate is null or am.lastnpacaldate<'" & pWorkingDate.ToString(SQLDATEFORMAT) & "') "
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 Then
                    sSql = sSql & " and a.branchcode between " & pFromBranchCode & " and " & pToBranchCode & ""
                End If
                If pFromAcType > 0 AndAlso pToAcType > 0 Then
                    sSql = sSql & " and a.actype between " & pFromAcType & " and " & pToAcType & ""
                End If
                sSql = sSql & "order by a.acno"
            Else
                ' Projection mode selects any NPAProjectedCode above 0 and applies no date filter.
                sSql = "select a.acno,a.name,a.currencycode,a.basetype,am.* from accounts a,accountmaster am where a.acno=am.acno and " _
                   & GetIsNullForSQL() & "(a.status,0)<>9 and a.authorised=0 and am.NPAProjectedCode>0 and a.basetype in (3,4,5) "
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 Then
                    sSql = sSql & " and a.branchcode between " & pFromBranchCode & " and " & pToBranchCode & ""
                End If
                If pFromAcType > 0 AndAlso pToAcType > 0 Then
                    sSql = sSql & " and a.actype between " & pFromAcType & " and " & pToAcType & ""
                End If
                sSql = sSql & " order by a.acno"
            End If
            Dim dt As DataTable = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAAcListForDayEnd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the other accounts of the same customer whose npa (null read as 0) is 1, leaving
    ''' pAcno itself out. With no row or a null count, the function returns its default 0.
    ''' </summary>
    Public Function GetNPAAccountCount(ByVal pAcno As Double) As Integer
        Try
            Dim sSql As String = "select count(*) from accounts a,accountmaster am where a.acno=am.acno and a.customernumber=" _
                        & "(select a1.customernumber from accounts a1 where a1.acno=" & pAcno & ") and a.acno<>" & pAcno _
                        & " and " & GetIsNullForSQL() & "(am.npa,0)=1"
            Dim dt As DataTable = OpenDataTable(sSql, TableName)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)(0)) Then
                    GetNPAAccountCount = Val(dt.Rows(0)(0))
                End If
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAAccountCount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the clear balance of a ledger or customer account. An account number of 0 and a
    ''' number with no row both give 0.
    ''' </summary>
    Public Function GetOnlyClearBalance(ByVal pAcno As Double) As Decimal
        Dim obj As Object
        Try
            If pAcno = 0 Then
                Return 0
            Else
                Dim strSQL As String
                ' Digits five to seven of the account number pick the table: a value of 1 or 2
                ' reads GLPL, anything else reads AccountMaster. For example, 1234001000123 gives
                ' "001", which is 1, so GLPL is read; 1234015000123 gives 15, so AccountMaster is
                ' read. A number shorter than seven digits makes Substring throw, and the catch
                ' rethrows that.
                If CInt(CStr(pAcno).Substring(4, 3)) = 1 OrElse CInt(CStr(pAcno).Substring(4, 3)) = 2 Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "select nvl(clearbalance,0) from GLPL where acno=" & pAcno
                    Else
                        strSQL = "select isnull(clearbalance,0) from GLPL where acno=" & pAcno
                    End If
                Else
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "select nvl(clearbalance,0) from accountmaster where acno=" & pAcno
                    Else
                        strSQL = "select isnull(clearbalance,0) from accountmaster where acno=" & pAcno
                    End If
                End If
                ' The coalesce in the SQL keeps a found row from returning null, so the IsNothing
                ' test only has to cover the case of no row.
                obj = ExecuteScalar(strSQL, True)
                If IsNothing(obj) Then
                    Return 0
                Else
                    Return CDec(obj)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyClearBalance", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the lifetime, cash and monthly turnover columns from today's authorised
    ''' transactions, in six ordered steps. Later steps add to or subtract from values set by
    ''' earlier ones, so the steps cannot be reordered or run alone.
    ''' </summary>
    Public Function UpdateCreditDebitTurnOver(ByVal pWorkingDate As Date) As Boolean
        Dim strsql As String = ""
        Try
            ' For one specific bank-nature value, strsql becomes an extra filter excluding one
            ' voucher type. It is appended to every dailytransactions and Trn subquery below, so
            ' all turnover figures ignore those vouchers.
            If getBankNature() = BankNatureEnum.DRANOTRA_KOOTA_URBAN_COP_BANK_KENGERI Then
                strsql = " and VoucherType<>" & VoucherTypesEnum.TransactionRestrictedForNPAManualBatch
            End If
            ' Step 1 zeroes the four turnover columns only for accounts that have authorised (1),
            ' status 0, type below 26 transactions today. Other accounts keep their values.
            Dim sQuery As String = "update AccountMaster set CrTurnOver = 0, DrTurnOver = 0, CrCashTurnOver = 0, " _
                & " DrCashTurnOver = 0 where acno in (select distinct acno from dailytransactions " _
                & " where status = 0 and authorised = 1 and type < 26 " & strsql & " )"
            ExecuteQuery(sQuery)


            ' Step 2 restores those same accounts from a table named Master plus the working date
            ' as yyyyMMdd, which holds the totals before today. Oracle uses a correlated SET,
            ' which gives nulls for an account with no row there. The other dialect uses an UPDATE
            ' … FROM join, which leaves such accounts at 0.
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " update AccountMaster am set (CrTurnOver,DrTurnOver,CrCashTurnOver,DrCashTurnOver)= " _
                        & "(select NVL(m.CrTurnOver,0),NVL(m.DrTurnOver,0),NVL(m.CrCashTurnOver,0),NVL(m.DrCashTurnOver,0) " _
                        & "From Master" & pWorkingDate.ToString("yyyyMMdd") & " m where am.acno = m.acno) " _
                        & "WHERE am.acno in (select distinct acno from dailytransactions " _
                        & " where status = 0 and authorised = 1 and type < 26 " & strsql & " )"
            Else
                sQuery = " update AccountMaster set CrTurnOver = isnull(m.CrTurnOver,0), " _
                        & "DrTurnOver = isnull(m.DrTurnOver,0), CrCashTurnOver = isnull(m.CrCashTurnOver,0), " _
                        & " DrCashTurnOver = isnull(m.DrCashTurnOver,0)  from AccountMaster am, " _
                        & "Master" & pWorkingDate.ToString("yyyyMMdd") & " m where am.acno = m.acno" _
                        & " and am.acno in (select distinct acno from dailytransactions " _
                        & " where status = 0 and authorised = 1 and type < 26 " & strsql & " )"
            End If
            ExecuteQuery(sQuery)

            ' Updating the current day transactions
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Step 3 adds today's sums. Credits come from crdr below 4 and debits from crdr
                ' above 3; cash credits are crdr 1 and cash debits crdr 4. Account numbers at or
                ' above 9999000000000 are excluded. Each union branch gives one row per account
                ' with zeros elsewhere, and the outer GROUP BY folds them together. For example,
                ' 1000 at crdr 1, 300 at crdr 2 and 200 at crdr 4 give credits 1300, debits 200,
                ' crcash 1000 and drcash 200. The same derived table is repeated in the WHERE so
                ' only accounts with today's rows are updated.
                sQuery = " update AccountMaster am set (CrTurnOver,DrTurnOver,CrCashTurnOver,DrCashTurnOver) = " _
                & "(SELECT NVL(CrTurnOver,0) + t.credits,NVL(DrTurnOver,0) + t.debits,NVL(CrCashTurnOver,0) + t.crcash,NVL(DrCashTurnOver,0) + t.drcash " _
                & " from (  select acno, sum(credits) as credits, sum(debits) as debits, sum(crcash) as crcash, sum(drcash) as drcash " _
                & " from ( select acno, sum(trnamount) as credits, cast(0 as numeric(17,2)) as debits, cast(0 as numeric(17,2)) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 and acno < 9999000000000 and crdr < 4 " & strsql _
                & "  group by acno ) c " _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, sum(trnamount) as " _
                & " debits, cast(0 as numeric(17,2)) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr > 3 " & strsql _
                & "  group by acno ) c" _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, cast(0 as numeric(17,2)) as debits, sum(trnamount) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr = 1 " & strsql _
                & "  group by acno ) c " _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, cast(0 as numeric(17,2)) as debits, cast(0 as numeric(17,2)) as crcash, sum(trnamount) as drcash " _
                & " from (select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr = 4 " & strsql _
                & "  group by acno ) c " _
                & " group by acno ) b group by acno) t " _
                & " where t.acno = am.acno) " _
                & " where am.acno in ( SELECT am.AcNo " _
                & " from AccountMaster am,(  select acno, sum(credits) as credits, sum(debits) as debits, sum(crcash) as crcash, sum(drcash) as drcash " _
                & " from ( select acno, sum(trnamount) as credits, cast(0 as numeric(17,2)) as debits, cast(0 as numeric(17,2)) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 and acno < 9999000000000 and crdr < 4 " & strsql _
                & "  group by acno ) c " _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, sum(trnamount) as " _
                & " debits, cast(0 as numeric(17,2)) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr > 3 " & strsql _
                & "  group by acno ) c" _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, cast(0 as numeric(17,2)) as debits, sum(trnamount) as crcash, cast(0 as numeric(17,2)) as drcash " _
                & " from ( select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr = 1 " & strsql _
                & "  group by acno ) c " _
                & " group by acno " _
                & " union all " _
                & " select acno, cast(0 as numeric(17,2)) as credits, cast(0 as numeric(17,2)) as debits, cast(0 as numeric(17,2)) as crcash, sum(trnamount) as drcash " _
                & " from (select acno, NVL(sum(amount),0) as trnamount " _
                & " from dailytransactions " _
                & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and type is not null and type < 26 " _
                & " and acno < 9999000000000 and crdr = 4 " & strsql _
                & "  group by acno ) c " _
                & " group by acno ) b group by acno) t where t.acno = am.acno)"
            Else
                ' This dialect also adds the cash sums to CrQtrCashTurnOver and drQtrCashTurnOver.
                ' It leaves out of debits the rows with vouchertakenfrom 183, unless their type is
                ' 15. The Oracle statement above does neither.
                sQuery = " update AccountMaster set CrTurnOver = isnull(CrTurnOver,0) + t.credits," _
               & " DrTurnOver = isnull(DrTurnOver,0) + t.debits, CrCashTurnOver = isnull(CrCashTurnOver,0) + t.crcash," _
               & " DrCashTurnOver = isnull(DrCashTurnOver,0) + t.drcash  ,CrQtrCashTurnOver= isnull(CrQtrCashTurnOver,0) + t.crcash" _
               & " ,drQtrCashTurnOver= isnull(drQtrCashTurnOver,0) + t.drcash   " _
               & " from AccountMaster am, ( " _
               & " select acno, sum(credits) as credits, sum(debits) as debits, sum(crcash) as crcash, sum(drcash) as drcash " _
               & " from ( select acno, sum(trnamount) as credits, cast(0 as money) as debits, cast(0 as money) as crcash, cast(0 as money) as drcash " _
               & " from ( select acno, isnull(sum(amount),0) as trnamount " _
               & " from dailytransactions " _
               & " where isnull(status,0) = 0 and isnull(authorised,0)=1 and type is not null and type < 26 and acno < 9999000000000 and crdr < 4 " & strsql _
               & "  group by acno ) c " _
               & " group by acno " _
               & " union all " _
               & " select acno, cast(0 as money) as credits, sum(trnamount) as " _
               & " debits, cast(0 as money) as crcash, cast(0 as money) as drcash " _
               & " from ( select acno, isnull(sum(amount),0) as trnamount " _
               & " from dailytransactions " _
               & " where isnull(status,0) = 0 and isnull(authorised,0)=1 and type is not null and type < 26 " _
               & " and acno < 9999000000000 and crdr > 3 and (vouchertakenfrom <> 183" _
               & " OR TYPE =15) " & strsql _
               & "  group by acno ) c" _
               & " group by acno " _
               & " union all " _
               & " select acno, cast(0 as money) as credits, cast(0 as money) as debits, sum(trnamount) as crcash, cast(0 as money) as drcash " _
               & " from ( select acno, isnull(sum(amount),0) as trnamount " _
               & " from dailytransactions " _
               & " where isnull(status,0) = 0 and isnull(authorised,0)=1 and type is not null and type < 26 " _
               & " and acno < 9999000000000 and crdr = 1 " & strsql _
               & "  group by acno ) c " _
               & " group by acno " _
               & " union all " _
               & " select acno, cast(0 as money) as credits, cast(0 as money) as debits, cast(0 as money) as crcash, sum(trnamount) as drcash " _
               & " from (select acno, isnull(sum(amount),0) as trnamount " _
               & " from dailytransactions " _
               & " where isnull(status,0) = 0 and isnull(authorised,0)=1 and type is not null and type < 26 " _
               & " and acno < 9999000000000 and crdr = 4 " & strsql _
               & "  group by acno ) c " _
               & " group by acno ) b group by acno) t" _
               & " where t.acno = am.acno "
            End If
            ExecuteQuery(sQuery)
            ' Step 4 subtracts from CrTurnOver today's debit rows with vouchertakenfrom 183 and a
            ' type other than 15. The text is written in UPDATE … FROM form and is replaced for
            ' Oracle just below.
            sQuery = " update AccountMaster set CrTurnOver = isnull(CrTurnOver,0) - t.trnamount" _
                        & " from AccountMaster am, " _
                        & " (select acno, isnull(sum(amount),0) as trnamount " _
                        & " from dailytransactions " _
                        & " where isnull(status,0) = 0 and isnull(authorised,0)=1 and " _
                        & " type is not null and type < 26 " _
                        & " and acno < 9999000000000 and crdr > 3 and vouchertakenfrom = 183" _
                        & " AND TYPE <> 15" _
                        & " group by acno)  t where t.acno = am.acno "
            ' The Oracle form subtracts through a correlated subquery. It is limited by the IN
            ' list to accounts that have such rows, so the others keep their CrTurnOver.
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " update AccountMaster am set CrTurnOver = NVL(am.CrTurnOver,0) - " _
                        & " (select NVL(sum(d.amount),0) from dailytransactions d " _
                        & " where NVL(d.status,0) = 0 and NVL(d.authorised,0)=1 and " _
                        & " d.type is not null and d.type < 26 " _
                        & " and d.acno < 9999000000000 and d.crdr > 3 and d.vouchertakenfrom = 183" _
                        & " AND d.TYPE <> 15 and d.acno = am.acno)" _
                        & " where am.acno in (select acno from dailytransactions " _
                        & " where NVL(status,0) = 0 and NVL(authorised,0)=1 and " _
                        & " type is not null and type < 26 " _
                        & " and acno < 9999000000000 and crdr > 3 and vouchertakenfrom = 183" _
                        & " AND TYPE <> 15)"
            End If
            ExecuteQuery(sQuery)
            ' Step 5 zeroes the monthly turnover of every account with a positive acno and
            ' branchcode, so the month-to-date recompute starts clean.
            sQuery = "update AccountMaster set CrMonthlyTurnOver=0, DrMonthlyTurnOver=0 where acno > 0 and branchcode > 0 "
            ExecuteQuery(sQuery, True, 300)
            ' Step 6 rebuilds month-to-date totals from the monthly table named Trn plus the short
            ' month name plus the year. It covers the first of the working month through the
            ' working date, plus dailytransactions dated the working date. SUM(Amount-Amount)
            ' makes a zero column of the same type so all four union branches match. For example,
            ' 5000 of credits in the month table plus 700 today gives CrMonthlyTurnOver 5700.
            If DBType = DataBaseTypeEnum.Oracle Then
                sQuery = " Update AccountMaster am  set (CrMonthlyTurnOver,DrMonthlyTurnOver) = " _
                    & " (Select NVL(SUM(ab1.CrTot),0), NVL(SUM(ab1.DrTot),0) " _
                    & " From    (Select ab.AcNo,SUM(ab.Cr) CrTot,SUM(ab.Dr) DrTot " _
                    & "   From        (select acno,SUM(Amount) Cr,SUM(Amount-Amount) Dr from Trn" _
                    & GetMonthName(pWorkingDate.Month, True) & pWorkingDate.Year _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate between '" _
                    & GetDateStringForSQL(New DateTime(pWorkingDate.Year, pWorkingDate.Month, 1)) & "' and '" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr<4 " _
                    & "group by acno        Union all        select acno,SUM(Amount) Cr,SUM(Amount-Amount) Dr from Dailytransactions" _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate='" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr<4" _
                    & " group by acno" _
                    & "        Union all        select acno,SUM(Amount-Amount) Cr,SUM(Amount) Dr from Trn" _
                    & GetMonthName(pWorkingDate.Month, True) & pWorkingDate.Year _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate between '" _
                    & GetDateStringForSQL(New DateTime(pWorkingDate.Year, pWorkingDate.Month, 1)) & "' and '" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr>3 " _
                    & "group by acno        Union all        select acno,SUM(Amount-Amount) Cr,SUM(Amount) Dr from Dailytransactions" _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate='" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr>3" _
                    & " group by acno) ab" _
                    & "        group by ab.acno) ab1" _
                    & "    where am.acno = ab1.acno " _
                    & " ) "
            Else
                ' Here only accounts with month activity are updated, and the rest keep the 0 set
                ' in step 5. The Oracle form updates every row, but NVL over an empty SUM also
                ' gives 0.
                sQuery = " Update AccountMaster " _
                    & " set CrMonthlyTurnOver = ab1.CrTot, DrMonthlyTurnOver = ab1.DrTot " _
                    & " from AccountMaster am, " _
                    & " (Select ab.AcNo,SUM(ab.Cr) CrTot,SUM(ab.Dr) DrTot" _
                    & "  From        (select acno,SUM(Amount) Cr,SUM(Amount-Amount) Dr from Trn" _
                    & GetMonthName(pWorkingDate.Month, True) & pWorkingDate.Year _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate between '" _
                    & GetDateStringForSQL(New DateTime(pWorkingDate.Year, pWorkingDate.Month, 1)) & "' and '" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr<4 " _
                    & "group by acno        Union all        select acno,SUM(Amount) Cr,SUM(Amount-Amount) Dr from Dailytransactions" _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate='" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr<4" _
                    & " group by acno" _
                    & "        Union all        select acno,SUM(Amount-Amount) Cr,SUM(Amount) Dr from Trn" _
                    & GetMonthName(pWorkingDate.Month, True) & pWorkingDate.Year _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate between '" _
                    & GetDateStringForSQL(New DateTime(pWorkingDate.Year, pWorkingDate.Month, 1)) & "' and '" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr>3 " _
                    & "group by acno        Union all        select acno,SUM(Amount-Amount) Cr,SUM(Amount) Dr from Dailytransactions" _
                    & " where Status=0 and Authorised=1 and type<26 " & strsql & " and TrnDate='" _
                    & GetDateStringForSQL(pWorkingDate) & "' and CrDr>3" _
                    & " group by acno) ab" _
                    & "        group by ab.acno) ab1" _
                    & "  where am.acno = ab1.acno "
            End If
            ExecuteQuery(sQuery)
            Return True
        Catch ex As Exception
            ' The error is passed to LANVOVEXError but not rethrown, so a failure returns False.
            ' Statements that already ran stay applied.
            LANVOVEXError(ex, "UpdateCreditDeitTurnOver", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the opening balance from the accounts table. With no row, Return Nothing converts to 0
    ''' for a Decimal, the same result the coalesce gives for a null column.
    ''' </summary>
    Public Function GetOnlyOpeningBalance(ByVal pAcno As Double) As Decimal
        Dim dt As DataTable
        Try
            Dim sSql As String = "select " & GetIsNullForSQL() & "(openingbalance,0) as OPBal from accounts where acno=" & pAcno
            dt = OpenDataTable(sSql, "AcMst")
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Return dt.Rows(0)(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyOpeningBalance", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one acknowledgement row. Single quotes in the remarks are doubled, so text such as
    ''' it's stays inside the SQL literal. iReceivDate may be any value CDate accepts; one that
    ''' cannot be converted throws, and the catch rethrows it.
    ''' </summary>
    Public Function InsertRecordInLetterAck(ByVal iAccountNo As Double, ByVal iReceivDate As Object, ByVal iRemarks As String, ByVal iReceiveOpr As Int16) As Boolean
        Dim sSql As String = ""
        Try
            sSql = " Insert Into LetterAcknowledgment(AcNo,ReceiveDate,Remarks,ReceiveOpr) Values " _
            & "(" & iAccountNo & ",'" & CDate(iReceivDate).ToString(SQLDATEFORMAT) & "','" & Replace(iRemarks, "'", "''") & "'," & CStr(iReceiveOpr) & ")"
            ExecuteQuery(sSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFlexiDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Totals two figures across all accounts of one customer. Both are built from UNION ALL
    ''' queries whose branches each return one coalesced row, summed with DataTable.Compute.
    ''' </summary>
    Public Sub GetTotalBalanceAndCreditAmountForMonth(ByVal pCustNo As Double, ByVal pWorkingDate As Date, ByRef mBalance As Decimal, ByRef mCreditAmount As Decimal, _
                                                           Optional ByVal blnIsClearingCredit As Boolean = False, Optional ByVal monthYearTurnOver As Int16 = 0)
        Dim dt As DataTable
        Dim strIsNull As String = GetIsNullForSQL()
        Dim strsql As String
        Try
            ' mBalance adds the AccountMaster clear balances, today's authorised credits (crdr
            ' below 4) and, when blnIsClearingCredit is True, authorised clearing amounts. For
            ' example, 10000 + 2000 + 500 gives 12500.
            strsql = "SELECT " & strIsNull & "(SUM(ClearBalance),0) as Balance" _
                   & " FROM AccountMaster WHERE AcNo in (Select AcNo from Accounts where CustomerNumber=" & pCustNo & " )" _
                   & " " & " UNION all " _
                   & " SELECT " & strIsNull & "(SUM(Amount),0) as Balance FROM dailytransactions" _
                   & " WHERE Status=0 and " & strIsNull & "(Authorised,0) =1 and type < 26 and crdr < 4 " _
                   & "And AcNo in (Select AcNo from Accounts where CustomerNumber=" & pCustNo & " ) "

            If blnIsClearingCredit = True Then
                strsql = strsql & "UNION all SELECT " & strIsNull & "(sum(amount),0)  as Balance" _
                      & "  From ClearingTransactions where " & strIsNull & "(status,0)=0  and " _
                      & strIsNull & "(Authorised,0) =1 and Acno in(select Acno from Accounts where CustomerNumber =" & pCustNo & ")"
            End If

            dt = OpenDataTable(strsql)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Compute returns an Object, which is converted implicitly to the Decimal output.
                mBalance = dt.Compute("SUM(Balance)", "")
            Else
                mBalance = 0
            End If
            ' The first part of mCreditAmount depends on monthYearTurnOver: 1 sums
            ' crmonthlyturnover and 2 sums crturnover, both over accounts with status not 9.
            ' Today's credits and the optional clearing amounts are then added in the same way as
            ' for mBalance.
            If monthYearTurnOver = 1 Then
                strsql = " select " & strIsNull & "(sum(crmonthlyturnover),0) as Balance from accountmaster" _
                        & " where AcNo in (Select AcNo from Accounts where status <> 9  and CustomerNumber=" & pCustNo & " ) "
            ElseIf monthYearTurnOver = 2 Then
                strsql = " select " & strIsNull & "(sum(crturnover),0) as  Balance from accountmaster" _
                 & " where AcNo in (Select AcNo from Accounts where status <> 9 and CustomerNumber=" & pCustNo & " )"
            End If

            strsql = strsql & " UNION all " _
                   & " SELECT " & strIsNull & "(SUM(Amount),0) as Balance FROM dailytransactions" _
                   & " WHERE   Status=0 and " & strIsNull & "(Authorised,0) =1  and type < 26 and crdr < 4 " _
                   & "And AcNo in (Select AcNo from Accounts where CustomerNumber=" & pCustNo & " ) "

            If blnIsClearingCredit = True Then
                strsql = strsql & "UNION all SELECT " & strIsNull & "(sum(amount),0)  as Balance" _
                      & "  From ClearingTransactions where " & strIsNull & "(status,0)=0  and " _
                      & strIsNull & "(Authorised,0) =1 and Acno in(select Acno from Accounts where CustomerNumber =" & pCustNo & ")"
            End If
            dt = OpenDataTable(strsql)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                mCreditAmount = dt.Compute("SUM(Balance)", "")
            Else
                mCreditAmount = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalBalanceAndCreditAmountForMonth", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Subtracts the given amounts from four interest columns, reading nulls as 0. Each column that
    ''' falls below zero is then clamped back to 0. For example, penalinterest 100 minus 150 becomes
    ''' -50 and then 0. The clamps only work if they run after the subtraction.
    ''' </summary>
    Public Sub UpdateAcInterest(ByVal dblAcno As Double, ByVal decPenalInt As Decimal, ByVal decInd7Int As Decimal, ByVal decDrInt As Decimal, Optional ByVal decRevInt As Decimal = 0)
        Dim strsql As String
        Try
            strsql = "Update Accountmaster set penalinterest = " & GetIsNullForSQL() & "(penalinterest,0) - " & decPenalInt & _
                      ",interestind7 = " & GetIsNullForSQL() & "(interestind7,0) - " & decInd7Int & _
                      ", DrInterest = " & GetIsNullForSQL() & "(DrInterest,0) - " & decDrInt & _
                      ",revInterestInd7 =" & GetIsNullForSQL() & "(revInterestInd7,0) - " & decRevInt & _
                      "  where acno =" & dblAcno
            ExecuteQuery(strsql)
            strsql = "Update accountmaster set penalinterest =0 where acno =" & dblAcno & " and penalinterest < 0"
            ExecuteQuery(strsql)
            strsql = "Update accountmaster set interestind7 =0 where acno =" & dblAcno & " and interestind7 < 0"
            ExecuteQuery(strsql)
            strsql = "Update accountmaster set DrInterest =0 where acno =" & dblAcno & " and DrInterest < 0"
            ExecuteQuery(strsql)
            strsql = "Update accountmaster set revInterestInd7 =0 where acno =" & dblAcno & " and revInterestInd7 < 0"
            ExecuteQuery(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcInterest", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites DrInterest with the given value, whereas UpdateAcInterest subtracts from it.
    ''' </summary>
    Public Sub UpdateDrInterest(ByVal dblAcno As Double, ByVal decDrInt As Decimal)
        Try
            Dim strsql As String = "Update Accountmaster set DrInterest = " & decDrInt & _
                                 "  where acno =" & dblAcno
            ExecuteQuery(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcInterest", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Stamps LastReceivableRecDate for one account, formatted with SQLDATEFORMAT.
    ''' </summary>
    Public Sub UpdateAcLastReceivableRecDate(ByVal dblAcno As Double, ByVal dtReceivableDate As Date)
        Try
            Dim strsql As String = "Update Accountmaster set LastReceivableRecDate = '" & dtReceivableDate.ToString(SQLDATEFORMAT) & _
                                 "' where acno =" & dblAcno
            ExecuteQuery(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcInterest", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sets WithBalLimit for accounts at one branch in the type range that have status not 9 and
    ''' ProcessOver = 1. Accounts are split into three cheque-book groups, and each group is updated
    ''' only when its flag is True.
    ''' </summary>
    Public Sub UpdateMinimumBalance(ByVal iBranchCode As Integer, ByVal sAcType As Integer, ByVal eAcType As Integer, _
                         ByVal WithChequeBook As Boolean, ByVal WithChequeBookAmount As Decimal, _
                         ByVal WithoutChequeBook As Boolean, ByVal WithoutChequeBookAmount As Decimal, _
                         ByVal WithParChequeBook As Boolean, ByVal WithParChequeBookAmount As Decimal)
        Try

            Dim strsql As String
            ' This group is accounts with a ChequeBook row of ChequeType 1 whose Indicator is null
            ' or not 9.
            If WithParChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set WithBalLimit = " & WithParChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and ChequeType=1 )"
                ExecuteQuery(strsql)
            End If
            ' This group is accounts with a ChequeType null-or-0 book, minus those that also hold
            ' a ChequeType 1 book. An account with both types therefore belongs only to the first
            ' group, whatever order the statements run in.
            If WithChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set WithBalLimit = " & WithChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and (ChequeType is null or ChequeType=0) ) " _
                    & " And AcNo Not In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and ChequeType=1 )"
                ExecuteQuery(strsql)
            End If
            ' This group is accounts with no ChequeBook row at the branch whose Indicator is null
            ' or not 9. An account whose every book has Indicator 9 therefore falls here.
            If WithoutChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set WithBalLimit = " & WithoutChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo Not In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) )"
                ExecuteQuery(strsql)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMinimumBalance", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same three-group selection as UpdateMinimumBalance, but writes monthminbal, the
    ''' column that GetMonthMinAndWithBalLimit reads back.
    ''' </summary>
    Public Sub UpdateMonthMinimumBalance(ByVal iBranchCode As Integer, ByVal sAcType As Integer, ByVal eAcType As Integer, _
                         ByVal WithChequeBook As Boolean, ByVal WithChequeBookAmount As Decimal, _
                         ByVal WithoutChequeBook As Boolean, ByVal WithoutChequeBookAmount As Decimal, _
                         ByVal WithParChequeBook As Boolean, ByVal WithParChequeBookAmount As Decimal)
        Try
            Dim strsql As String
            If WithParChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set monthminbal = " & WithParChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and ChequeType=1 )"
                ExecuteQuery(strsql)
            End If
            If WithChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set monthminbal = " & WithChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and (ChequeType is null or ChequeType=0) ) " _
                    & " And AcNo Not In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) and ChequeType=1 )"
                ExecuteQuery(strsql)
            End If
            If WithoutChequeBook = True Then
                strsql = " Update AccountMaster " _
                    & " Set monthminbal = " & WithoutChequeBookAmount _
                    & " Where AcNo In (Select AcNo From Accounts Where AcType Between " & sAcType & " And " & eAcType _
                    & " And BranchCode = " & iBranchCode & " And Status <> 9" _
                    & " And ProcessOver = 1) " _
                    & " And AcNo Not In (Select AcNo From ChequeBook" _
                    & " Where BranchCode = " & iBranchCode & " and (Indicator is null or Indicator<>9) )"
                ExecuteQuery(strsql)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMinimumBalance", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the accounts of one branch and type range opened before openingDate, with their
    ''' drinterest. A null status counts as open. The filters sit in the inner join's ON clause,
    ''' which for an inner join gives the same rows as a WHERE.
    ''' </summary>
    Public Function GetDrInterestEntryData(ByVal branchCode As Integer, ByVal openingDate As Date, ByVal currencyCode As String, ByVal fromAcType As Integer, ByVal toActype As Integer) As DataTable
        Dim sql As New StringBuilder
        Try
            sql.Append(" select a.acno,a.name acname,am.drinterest,a.OpeningDate  ")
            sql.Append(" from accounts a inner join  accountmaster am on a.acno = am.acno ")
            sql.Append(" and a.branchcode = " & branchCode & " and " & GetIsNullForSQL() & "(a.status,0) <> 9  ")
            sql.Append(" and a.actype between " & fromAcType & " and  " & toActype)
            sql.Append(" and a.OpeningDate < '" & GetDateStringForSQL(openingDate) & "' ")
            Return OpenDataTable(sql.ToString)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDrInterestEntryData", gModuleName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses updateString as acno,amount pairs separated by &amp; and sends all the updates as one
    ''' batch. For example, "1001,50.25&amp;1002,0" gives two UPDATE statements. Val reads the
    ''' leading number, so non-numeric text becomes 0. An item without a comma makes the (1) index
    ''' throw, and the catch rethrows it.
    ''' </summary>
    Public Function UpdateDrInterest(ByVal updateString As String) As Boolean
        Dim sql As New StringBuilder
        Dim iAcno As Long
        Dim drInterest As Decimal = 0
        Try
            Dim arr() As String = Split(updateString, "&")
            For i As Integer = 0 To arr.Length - 1
                drInterest = Val(Split(arr(i), ",")(1))
                iAcno = Val(Split(arr(i), ",")(0))
                sql.Append(" Update AccountMaster set DrInterest= " & drInterest _
                           & " where acno=" & iAcno & " ;")
            Next
            ' Oracle runs the semicolon-separated statements inside a begin … end block; the other
            ' dialect takes them as one batch.
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery("begin " & sql.ToString & " end;")
            Else
                ExecuteQuery(sql.ToString)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDrInterest", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves InterestInd7 into revInterestInd7, then zeroes InterestInd7 and the loan's
    ''' DueSilentInterest. The copy must run before the zeroing, or the saved amount would be 0.
    ''' </summary>
    Public Function SetInt7ToNull(ByVal dblacno As Double) As Boolean
        Try
            Dim strsql As String
            strsql = "Update accountmaster set revInterestInd7 =InterestInd7 where acno =" & dblacno
            ExecuteQuery(strsql, False)
            strsql = "Update accountmaster set InterestInd7=0 where acno =" & dblacno
            ExecuteQuery(strsql, False)
            strsql = "Update loandetails set DueSilentInterest=0 where acno =" & dblacno
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetInt7ToNull", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw InterestInd7. No row or a null value gives 0; anything else is converted
    ''' implicitly to Decimal.
    ''' </summary>
    Public Function GetInt7Amount(ByVal dblacno As Double) As Decimal
        Dim obj As Object
        Try
            Dim strsql As String = "select InterestInd7 from accountmaster  where acno =" & dblacno
            obj = ExecuteScalar(strsql, False)
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetInt7ToNull", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the account's basetype converted to Byte, or 0 when no row is found.
    ''' </summary>
    Public Function GetBaseType(ByVal pAcno As Double) As Byte
        Dim obj As Object
        Try
            Dim strsql As String = "select basetype from accountmaster where acno=" & pAcno
            obj = ExecuteScalar(strsql, True)
            If IsNothing(obj) Then
                Return 0
            Else
                Return obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds report rows for deposits made at one branch between sDate and eDate whose
    ''' per-account, per-date total falls within sAmount to eAmount. It creates a temporary view
    ''' over the monthly transaction tables and a temporary table of candidate rows, then filters
    ''' that table by group totals.
    ''' </summary>
    Public Function GetDepositExcelFileGenerationdata(ByVal sDate As DateTime, ByVal eDate As DateTime, ByVal iBranchCode As Integer, ByVal StrAcType As String, ByVal sAmount As Decimal, ByVal eAmount As Decimal) As DataTable
        Dim sSql As String = ""
        Dim dt As DataTable
        Dim sqlCommand As New StringBuilder
        Dim dtDate As DateTime
        Dim strTrn As String = ""
        ' The loop starts on the first of sDate's month so that every monthly table touched by the
        ' range is visited.
        dtDate = DateSerial(sDate.Year, sDate.Month, 1)
        Dim strTmpTable As String
        ' A GUID-based view name keeps concurrent calls from colliding; only the first 20 hex
        ' characters are used.
        Dim strView As String = "vDepExcel" & Guid.NewGuid().ToString("N").Substring(0, 20)
        Try

            ' In the non-Oracle dialect, the # prefix makes SELECT INTO create a session-local
            ' temporary table. Oracle gets a plain name with a time and random suffix.
            If DBType = DataBaseTypeEnum.Oracle Then
                strTmpTable = "tmpAbTenLac" & Now.ToString("hhmmss") & Int((Rnd() * 1000))
            Else
                strTmpTable = "#tmpAboveTenLac" & Now.ToString("hhmmss") & Int((Rnd() * 1000))
            End If

            ' One SELECT is added per month while the month start is not after eDate. For example,
            ' sDate on the 15th of January and eDate on the 10th of March visit January, February
            ' and March, then stop at April.
            Do While dtDate <= eDate
                strTrn = "TRN" & MonthName(dtDate.Month, True) & dtDate.Year & " "
                sqlCommand.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,DepositNumber,AcType from ")
                sqlCommand.Append(strTrn)
                sqlCommand.Append(" where status = 0 and authorised=1 ")
                ' UNION, not UNION ALL, drops rows that are exact duplicates across the monthly
                ' tables.
                sqlCommand.Append(" union ")
                dtDate = DateAdd(DateInterval.Month, 1, dtDate)
            Loop
            ' Dropping the last six characters removes "union " from the final " union " piece. If
            ' the first of sDate's month is after eDate, the builder is empty and Substring
            ' throws.
            strTrn = sqlCommand.ToString.Substring(0, sqlCommand.ToString.Length - 6)
            ExecuteQuery("Create View " & strView & " as " & strTrn)

            ' SJCount is the number of joint names plus one. SSTATUS maps BaseType 1 to 'I' and 3
            ' to 'C'. PMODE is 'R' for deposit status 3, otherwise crdr 1 gives 'C' and 3 gives
            ' 'T'. Unmatched cases yield null. Only INR credit rows of a deposit that fall on its
            ' deposit, renewal or date-of-deposit date are kept.
            sSql = " Select (Select Count(*) + 1 From JointNames Where AcNo = M.AcNo And DepositNumber = M.DepositNumber) SJCount, " _
                    & " A.Name SNAME, 'NG' As SNG, " _
                    & " Case C.BaseType When 1 Then 'I' When 3 Then 'C' End SSTATUS, C.Pan SPAN, C.BirthDate SDOB, CN.MiddleName SFNAME, " _
                    & " C.ResAddress1 SADD, C.ResAddress2 SROAD, C.ResCity SCITY, DI.Descr SDISTRICT, ST.Name SSTATE, C.ResPin SPIN, " _
                    & " M.Amount SAMOUNT, " _
                    & " Case DM.status when 3 then 'R' Else " _
                    & " Case M.crdr When 1 then 'C' " _
                    & " when 3 then 'T' End End PMODE, " _
                    & " DM.DepositDate DPSTDATE, DM.MaturityDate MATUREDATE, DM.InterestRate ROI, DM.AcNo SACNO, C.Code CUSTID, M.Trndate MTrnDate " _
                    & " Into " & _
                    strTmpTable _
                    & " From " & strView & " M, Accounts A, Customer C " _
                    & " Left Outer Join CustomerNames CN On C.Code = CN.Code  " _
                    & " Left Outer Join Cities CI On C.ResCityCode = CI.Code " _
                    & " Left Outer Join District DI On CI.RefDISTCode = DI.Code And LangId = 'en-GB' " _
                    & " Left Outer Join States ST On CI.State = ST.Code, " _
                    & " DepositMaster DM " _
                    & " Where A.Customernumber = C.Code " _
                    & " And ( M.TrnDate = DM.RenewalDate Or M.TrnDate = DM.DateOfDeposit Or M.TrnDate = DM.DepositDate) And M.AcNo = DM.AcNo And M.DepositNumber = DM.DepositNumber " _
                    & " And A.BaseType = " & AccountBaseTypeEnum.Deposit _
                    & " And (" & GetIsNullForSQL() & "(DM.Status,0) <> 9  Or (" & GetIsNullForSQL() & "(DM.Status,0) = 9 And DM.ClosingDate > '" _
                    & GetDateStringForSQL(sDate) & "')) " _
                    & " And M.CrDr < 4 And M.Type < 21 " _
                    & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 And M.Authorised = 1 And " & GetIsNullForSQL() & "(M.Status,0) = 0 " _
                    & " And DM.DepositDate Between '" & GetDateStringForSQL(sDate) & "' And '" & GetDateStringForSQL(eDate) & "'" _
                    & " And M.AcNo = A.AcNo And M.AcType = A.AcType And M.BranchCode = " & iBranchCode _
                    & " And A.CurrencyCode = 'INR' " _
                     & If(StrAcType.Trim = "", "", " And DM.Scheme In ( " & BuildSchemeCodeList(StrAcType) & " )")

            ' This SELECT INTO creates and fills the temporary table, so it must finish before the
            ' grouped query below reads it.
            ExecuteQuery(sSql, False)

            sSql = ""
            ' Groups the candidates by account and deposit date, keeps groups whose total SAMOUNT
            ' lies within sAmount to eAmount, and joins back to return every row of those groups.
            ' For example, 600000 and 500000 on the same account and date total 1100000, which a
            ' 1000000-to-2000000 range keeps.
            sSql = " Select * From " & strTmpTable & " A, " _
                 & " (Select SACNO, DPSTDATE from " & strTmpTable _
                 & " Group By SACNO, DPSTDATE Having Sum(SAMOUNT) Between " & sAmount & " And " & eAmount _
                 & " ) B Where A.SACNO = B.SACNO And A.DPSTDATE = B.DPSTDATE Order By A.SACNO, A.DPSTDATE "
            dt = OpenDataTable(sSql, dt)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositExcelFileGenerationdata", gModuleName, True)
        Finally
            ' The view is dropped on both success and failure. Any error from the drop is
            ' swallowed, so it cannot replace the result or the original exception.
            Try
                ExecuteQuery("Drop View " & strView)
            Catch ex1 As Exception

            End Try
        End Try
    End Function
    ''' <summary>
    ''' Turns a comma list into a plain list of integers. Spaces and single quotes around each item
    ''' are stripped; for example, "'101', 102" gives "101,102". Any item that is not an integer,
    ''' including an empty one from a trailing comma, throws ArgumentException. It is called only
    ''' when the list is not blank.
    ''' </summary>
    Private Function BuildSchemeCodeList(ByVal pList As String) As String
        Dim codes As New System.Collections.Generic.List(Of String)
        For Each item As String In pList.Split(","c)
            Dim code As Long
            If Not Long.TryParse(item.Trim().Trim("'"c).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid scheme code list.", "StrAcType")
            End If
            codes.Add(code.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", codes.ToArray())
    End Function

    ''' <summary>
    ''' Sums today's authorised (1), status 0, type below 26 credits (crdr below 4) for one account.
    ''' A null result becomes 0 before the implicit Decimal conversion.
    ''' </summary>
    Public Function GetTodaysCreditTotal(ByVal AcNo As Long) As Decimal
        Try
            Dim sSql As String
            Dim obj As Object
            sSql = "select " & GetIsNullForSQL() & "(sum(amount),0) from dailytransactions where " _
                    & "crdr < 4 and status = 0 and authorised = 1 and type < 26 and acno =  " & AcNo
            obj = ExecuteScalar(sSql)
            If obj Is Nothing OrElse IsDBNull(obj) Then
                obj = 0
            End If
            Return obj
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysCreditTotal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Does the same as GetTodaysCreditTotal but for debit rows (crdr above 3).
    ''' </summary>
    Public Function GetTodaysDebitTotal(ByVal AcNo As Long) As Decimal
        Try
            Dim sSql As String
            Dim obj As Object
            sSql = "select " & GetIsNullForSQL() & "(sum(amount),0) from dailytransactions where " _
                    & "crdr > 3  and status = 0 and authorised = 1 and type < 26 and acno =  " & AcNo
            obj = ExecuteScalar(sSql)
            If obj Is Nothing OrElse IsDBNull(obj) Then
                obj = 0
            End If
            Return obj
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysDebitTotal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists open accounts of one type and branch with a zero clear balance and no interestind7,
    ''' drinterest or penalinterestind7 outstanding (nulls read as 0), which makes them candidates
    ''' for closing.
    ''' </summary>
    Public Function GetAccountsWithZeroBalForClose(ByVal pAcType As Integer, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strsql As String
            strsql = " select a.Acno,Name,ClearBalance,a.openingdate,a.status from accountmaster am,accounts a where a.acno =am.acno and a.status <> 9 and am.clearbalance = 0 " _
                    & " and actype = " & pAcType & " and " & GetIsNullForSQL() & "(interestind7,0) = 0 and " & GetIsNullForSQL() _
                    & "(drinterest,0)=0 and " & GetIsNullForSQL() & "(penalinterestind7 , 0 )= 0 and a.branchcode = " & pBranchCode & "  order by a.acno "
            Return OpenDataTable(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountsWithZeroBalForClose", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists deposit-backed accounts of one type and branch as closing candidates. The deposit
    ''' amount is returned under the name clearBalance so callers can share the column with
    ''' GetAccountsWithZeroBalForClose.
    ''' </summary>
    Public Function GetPigmyAcWithZeroBalForClose(ByVal pAcType As Integer, ByVal pBranchCode As Integer, Optional ByVal pForcloseDep As Boolean = False) As DataTable
        Try
            Dim strsql As String
            ' With pForcloseDep, this selects accounts with a deposit at status 9 and no deposit
            ' of status other than 9 under scheme pAcType.
            If pForcloseDep Then
                strsql = " select a.Acno,Name,DepositAmount as clearBalance,a.openingdate,a.status from Depositmaster am,accounts a where a.acno =am.acno and a.status <> 9 and am.status =  9 " _
                    & " and actype = " & pAcType & " and a.branchcode = " & pBranchCode & " and a.acno not in(select acno from depositmaster where status <>9 and scheme = " & pAcType & ")  order by a.acno "
            Else
                ' Otherwise it selects open deposits where DepositAmount minus PartWithdrawal is 0
                ' and no interest has been credited or paid.
                strsql = " select a.Acno,Name,DepositAmount as clearBalance,a.openingdate,a.status from Depositmaster am,accounts a where a.acno =am.acno and a.status <> 9 and am.status <> 9 " _
                    & " and " & GetIsNullForSQL() & "(DepositAmount,0)-" & GetIsNullForSQL() & "(PartWithdrawal,0) = 0 and " _
                    & GetIsNullForSQL() & "(interestamount,0) = 0 and " & GetIsNullForSQL() & "(InterestPaid,0) = 0  " _
                    & "and actype = " & pAcType & " and a.branchcode = " & pBranchCode & "  order by a.acno "
            End If

            Return OpenDataTable(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPigmyAcWithZeroBalForClose", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the NPA column (null read as 0), not npacode. Going through CDec before CShort handles
    ''' whatever numeric type ExecuteScalar returns.
    ''' </summary>
    Public Function GetNPACode(ByVal AcNo As Long) As Int16
        Try
            Dim sSql As String
            Dim obj As Object
            sSql = "select " & GetIsNullForSQL() & "(NPA,0) from accountmaster where acno =  " & AcNo
            obj = ExecuteScalar(sSql)
            If obj Is Nothing OrElse IsDBNull(obj) Then
                obj = 0
            End If
            Return CShort(CDec(obj))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPACode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Moves an interest amount between due and silent interest, keeping AccountMaster.interestind7
    ''' and loandetails in step. The forward call adds to interestind7, sets interestinddr to 2, and
    ''' shifts the amount from dueinterest to duesilentinterest. For example, 100 takes dueinterest
    ''' from 500 to 400 and duesilentinterest from 0 to 100.
    ''' </summary>
    Public Sub Updateinterestind7(ByVal dblAcno As Double, ByVal decInterestAmt As Decimal, Optional ByVal blnReverse As Boolean = False)
        Dim strsql As String

        Try
            ' Reversal applies the opposite signs to both tables and returns early, leaving
            ' interestinddr as it was.
            If blnReverse Then

                strsql = "update accountmaster set  interestind7=  " & GetIsNullForSQL() & "(interestind7,0) - " & decInterestAmt & " where acno = " & dblAcno
                ExecuteQuery(strsql)

                strsql = "update  loandetails set dueinterest  = " & GetIsNullForSQL() & "(dueinterest,0)  + " & decInterestAmt & _
                         ",duesilentinterest = " & GetIsNullForSQL() & " (duesilentinterest,0) -" & decInterestAmt & _
                         " where acno =" & dblAcno

                ExecuteQuery(strsql)
                Return
            End If
            strsql = "update accountmaster set  interestind7= " & GetIsNullForSQL() & "(interestind7,0) + " & decInterestAmt & ",interestinddr =2  " _
                     & " where acno = " & dblAcno


            ExecuteQuery(strsql)

            strsql = "update  loandetails set dueinterest  = " & GetIsNullForSQL() & "(dueinterest,0) - " & decInterestAmt & _
                     ",duesilentinterest =" & GetIsNullForSQL() & "(duesilentinterest,0) + " & decInterestAmt & _
                     " where acno =" & dblAcno

            ExecuteQuery(strsql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Updateinterestind7", gModuleName, True)
        End Try
    End Sub


    ''' <summary>
    ''' Writes 1 or 0 into accounts.AllowAccessFromOtherBranch according to blnAllow.
    ''' </summary>
    Public Sub UpdateAllowAccessFromOtherBranch(ByVal dblAcno As Double, ByVal blnAllow As Boolean)
        Try
            Dim strsql As String
            If Not blnAllow Then
                strsql = "update accounts set  AllowAccessFromOtherBranch=0 where acno = " & dblAcno
            Else
                strsql = "update accounts set  AllowAccessFromOtherBranch=1 where acno = " & dblAcno
            End If
            ExecuteQuery(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAllowAccessFromOtherBranch", gModuleName, True)
        End Try
    End Sub
End Class
