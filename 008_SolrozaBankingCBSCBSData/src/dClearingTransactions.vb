' Selects and posts clearing credit transactions for one branch and clearing date, working on
' authorised rows in ClearingTransactions that have a lot number. The listing and check methods
' build a SQL string from the branch, a date formatted by GetDateStringForSQL, optional clearing
' type and Auto lists, and a status filter chosen by ClearingPostCreditEnum. The balance methods
' add the summed amounts of ready rows to each account's ClearBalance and subtract them from
' PendingClg. The two listing methods read the public fields blnIsEnableHomeClearing and
' bytHomeLocal, so those must be set on the instance before they are called. The balance updates
' write one UPDATE form when DBType is SQL Server and another when it is Oracle.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Public Class dClearingTransactions
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so each rethrown error carries this class's
    ''' identity.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClearingTransactions"
    ''' <summary>
    ''' Used as the name of each returned DataTable and, in GetRsToUpdatePost_Cr, as the table that
    ''' dbHelper.GetSelectQuery builds its select for.
    ''' </summary>
    Protected Const TableName As String = "ClearingTransactions"

  
    ''' <summary>
    ''' When True, both listing methods add a bank filter chosen by bytHomeLocal; when False, no
    ''' filter on IsSelfBank is added at all.
    ''' </summary>
    Public blnIsEnableHomeClearing As Boolean
    ''' <summary>
    ''' Read only when blnIsEnableHomeClearing is True. A value of 1 keeps banks whose IsSelfBank
    ''' (null counted as 0) equals 1; any other value, including 0, keeps all the other banks.
    ''' </summary>
    Public bytHomeLocal As Byte


    Private blnUseMobileServer As Boolean


    '************************************************************************************
    'Method Name : GetIndividualListForPosting_Cr
    'Description : Used for getting Individual Trans. List for Posting Credit (Category Wise)
    '                Used only by Clearing Credit Posting Form.
    'Arguments   : Posting_Cr (Enums.ClearingPostCredit)
    'Return Val  : A DataTable Object.
    '************************************************************************************

    Public Function GetIndividualListForPosting_Cr(ByRef Posting_Cr As Enums.EnumClass.ClearingPostCreditEnum, ByVal lgBranchId As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing) As DataTable
        Dim ssSqlStr As String
        Dim rsList As DataTable
        Dim iClgType1 As Short
        Dim CityCode As Short
        Dim oBranchData As dBranchMaster
        Dim rsBranch As DataTable
        Try
            oBranchData = New dBranchMaster
            ' The branch record is used only for its CityCode. If no row comes back, CityCode
            ' stays 0 and the query then matches only banks and branches with city code 0.
            rsBranch = oBranchData.GetRecord(lgBranchId, Nothing)
            If rsBranch.Rows.Count > 0 Then
                ' A null CityCode is mapped to 0 in the same way as a missing branch row.
                CityCode = IIf(IsDBNull(rsBranch.Rows(0).Item("CityCode")), 0, rsBranch.Rows(0).Item("CityCode"))
            End If

            ' An omitted clearing type becomes 0, which below means "all types, non-return items
            ' only".
            If IsNothing(iClgType) Then
                iClgType1 = 0
            End If

            If Not IsNothing(iClgType) Then
                ' Val turns text such as "3" into 3; text that does not start with a number gives
                ' 0 and is treated like an omitted type.
                iClgType1 = Val(iClgType)
            End If

            'here ct = ClearingTransactions= ct
            ssSqlStr = "select ct.auto,ct.trndate,a.acno,a.name,ct.clgtype, ct.particulars,ct.bankcode,cbk.name,ct.clgbranch,cbr.name, ct.chequenumber,ct.chequedate, ct.amount from clearingtransactions ct,clearingbanks cbk, clearingbranches cbr,accounts a where ct.bankcode=cbk.code and ct.clgbranch=cbr.code and cbr.bankcode=ct.bankcode and a.acno=ct.acno and cbr.citycode=cbk.citycode and ct.authorised=1 and ct.branchcode=" & lgBranchId & " and ct.trndate='" & GetDateStringForSQL(vrClgDate, False) & "' and ct.locktrn=0 and cbk.citycode=" & CityCode & " and cbr.citycode=" & CityCode & " and ct.lotno>0"


            ' The base query joins each transaction to its bank, its clearing branch and its
            ' account, requiring both the bank and the branch to be in the home branch's city,
            ' with locktrn=0 and lotno>0. The three type branches below do not overlap: 0, 6, or
            ' another positive value. A negative type matches none of them, so it adds neither a
            ' type filter nor a return filter.
            If iClgType1 = 0 Then
                ssSqlStr = ssSqlStr & " and (ct.returnindicator=0 or ct.returnindicator is null)"

            End If

            ' Type 6 is handled as a return lot: it keeps only rows with ReturnIndicator=1 and the
            ' fixed voucher type and source values shown, instead of excluding returns.
            If iClgType1 = 6 Then
                ssSqlStr = ssSqlStr & " and ct.returnindicator=1 and ct.vouchertype=" & 1036 & " and ct.vouchertakenfrom=" & 1 & " and ct.clgtype=6"
            End If

            ' For example, iClgType "3" appends the non-return filter and "and ct.clgtype=3".
            If iClgType1 > 0 And iClgType1 <> 6 Then
                ssSqlStr = ssSqlStr & " and (ct.returnindicator=0 or ct.returnindicator is null) and ct.clgtype=" & iClgType1
            End If

            ' GetIsNullForSQL supplies the database's null-replacement function name, so a null
            ' status counts as 0. IsPosted keeps status 0 and IsReadyToPost keeps status 2; any
            ' other enum value adds no status filter.
            If Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsPosted Then
                ssSqlStr = ssSqlStr & " and " & GetIsNullForSQL() & "(ct.status,0)=0"
            ElseIf Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsReadyToPost Then
                ssSqlStr = ssSqlStr & " and " & GetIsNullForSQL() & "(ct.status,0)=2"
            End If

            '*** 02/10/2009 : Added area code in selection criteria
            If blnIsEnableHomeClearing Then
                If bytHomeLocal = 1 Then
                    ' The subquery takes codes from clearingbanks flagged as self bank; with
                    ' bytHomeLocal=1 only those banks remain, and otherwise they are excluded.
                    ssSqlStr = ssSqlStr & "and  ct.BankCode in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)"
                Else
                    ssSqlStr = ssSqlStr & "and  ct.BankCode not in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)"
                End If
            End If
            ssSqlStr = ssSqlStr & " order by ct.auto"
            ' Rows come back in Auto order, and the table is named after ClearingTransactions even
            ' though its columns come from four joined tables.
            rsList = OpenDataTable(ssSqlStr, TableName, True)

        Catch exp As Exception
            ' Any failure, including a failed branch lookup, is wrapped by LANVOVEXError and
            ' rethrown, so the caller never receives a partial table.
            Throw LANVOVEXError(exp, "GetIndividualListForPosting_Cr", gModuleName, True)
        Finally
            ' The Finally block only drops the local references; it closes or disposes nothing.
            If Not rsBranch Is Nothing Then
                rsBranch = Nothing
            End If
            oBranchData = Nothing
        End Try
        Return rsList
    End Function

    ''' <summary>
    ''' Does not delete rows. It sets Status=1 on the authorised DailyTransactions rows of the
    ''' branch, date and scroll whose status is 0 or null. The affected-row count is not checked, so
    ''' True is returned even when nothing matched, and any error is rethrown rather than returning
    ''' False.
    ''' </summary>
    Public Function DeleteDailyTrn_IwdRtn_Vch(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pScrollId As Integer) As Boolean
        Dim ssSQL As String
        Dim iCount As Integer
        Try
            ssSQL = "Update DailyTransactions Set Status=1" & _
            " Where BranchCode=" & pBranchId & _
            " And TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
            " And ScrollId=" & pScrollId & " And (" & GetIsNullForSQL() & "(Status,0)=0 Or Status Is Null)" & _
            " And Authorised=1"
            ' The third argument gives the command a longer timeout than the default, matching the
            ' other bulk updates in this class.
            iCount = ExecuteQuery(ssSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteDailyTrn_IwdRtn_Vch", gModuleName, True)
        End Try
    End Function

    '************************************************************************************
    'Method Name : UpdateBalance
    'Description : Used For Uodate AccountMaster.ClearBalance And AccountMaster.PendingClearing
    '                When Posting is Done For Credit from Release Cleearing Form.
    'Arguments   : ByVal pBranchId As Integer  - Branch Code,
    '              ByVal pTrnDate As Object    - Transaction Date
    '              ByVal pRecNos As String     - Record number of ClearingTransactions
    '                                            Which are going to post.
    'Return Val  : Boolean
    '************************************************************************************
    Public Function UpdateBalance(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecNos As String) As Boolean
        Dim sSql As String
        Dim sSql1 As String
        Dim iCount As Integer

        Try
            sSql1 = ""
            ' pRecNos is passed through GetAutoNoList, and the result is placed inside an IN (...)
            ' list of Auto values in every statement below.
            pRecNos = GetAutoNoList(pRecNos)
            ' Derived table C holds one row per account: the sum of Amount over the chosen ready
            ' rows (status 2, authorised, lotno>0, not returned). For example, rows of 500 and 250
            ' for account 101 give TAcno 101 and TotAmount 750. The update then adds 750 to
            ' ClearBalance and subtracts 750 from PendingClg.
            sSql = "(Select Acno as TAcno,Sum(Amount) as TotAmount" & _
                    " From ClearingTransactions Where BranchCode=" & pBranchId & " And TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                     " And Auto In (" & pRecNos & ") And " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1" & _
                    " And LotNo>0 And (ReturnIndicator=0 or ReturnIndicator Is Null)" & _
                    " Group By Acno) C"


            ' SQL Server accepts UPDATE ... FROM, so the target is joined straight to the derived
            ' table C on Acno.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sSql1 = "Update AccountMaster Set ClearBalance=ClearBalance + C.TotAmount," & _
                                    " PendingClg=PendingClg - C.TotAmount" & _
                                    " From AccountMaster A," & sSql & _
                                    " Where A.Acno=C.TAcno"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then

                ' The Oracle form repeats the same filters in a correlated subquery.
                ' max(A.ClearBalance) wraps the outer column so that it can appear beside Sum in a
                ' grouped select. The outer WHERE limits the update to accounts that have matching
                ' rows; without it, other accounts would get nulls from an empty subquery.
                sSql1 = " update AccountMaster A set (A.ClearBalance,A.PendingClg) = " & _
                        " (Select Sum(c.Amount) + max(A.ClearBalance) as ClearBalance," & _
                        " max(A.PendingClg)- Sum(c.Amount) as PendingClg " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & pBranchId & _
                        " And c.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                        " And c.Auto In (" & pRecNos & ") And NVL(c.Status,0)=2 And c.Authorised=1" & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null) " & _
                        " and c.acno = A.acno Group By c.Acno) " & _
                        " Where  A.Acno in (Select c.Acno " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & pBranchId & _
                        " And c.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                        " And c.Auto In (" & pRecNos & ") And NVL(c.Status,0)=2 And c.Authorised=1 " & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null) " & _
                        " and c.acno = A.acno  Group By c.Acno)"
            End If

            ' If DBType is neither SQL Server nor Oracle, sSql1 is still the empty string set at
            ' the start, and that is what is executed.
            iCount = ExecuteQuery(sSql1, True, 180)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The same per-account totals are then applied to GLPL rows whose Acno matches.
                ' This is a second, separate statement run after the AccountMaster update.
                sSql1 = "Update GLPL Set ClearBalance=ClearBalance + C.TotAmount," & _
                                    " PendingClg=PendingClg - C.TotAmount" & _
                                    " From GLPL A," & sSql & _
                                    " Where A.Acno=C.TAcno"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then

                sSql1 = " update GLPL A set (A.ClearBalance,A.PendingClg) = " & _
                        " (Select Sum(c.Amount) + max(A.ClearBalance) as ClearBalance," & _
                        " max(A.PendingClg)- Sum(c.Amount) as PendingClg " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & pBranchId & _
                        " And c.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                        " And c.Auto In (" & pRecNos & ") And NVL(c.Status,0)=2 And c.Authorised=1" & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null) " & _
                        " and c.acno = A.acno  Group By c.Acno) " & _
                        " Where  A.Acno in (Select c.Acno " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & pBranchId & _
                        " And c.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                        " And c.Auto In (" & pRecNos & ") And NVL(c.Status,0)=2 And c.Authorised=1 " & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null) " & _
                        " and c.acno = A.acno  Group By c.Acno)"
            End If

            iCount = ExecuteQuery(sSql1, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBalance", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the full ClearingTransactions rows for the lot rather than the joined display list.
    ''' Unlike GetIndividualListForPosting_Cr, there is no city filter, and when iClgType is
    ''' omitted, no return-indicator filter is applied either. Locktrn=0 is required only when one
    ''' of the two status values is chosen.
    ''' </summary>
    Public Function GetRsToUpdatePost_Cr(ByRef Posting_Cr As Enums.EnumClass.ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef lgAutoNo As Object = Nothing) As DataTable
        Dim rsList As DataTable
        Dim sWhereStr As New System.Text.StringBuilder

        Try
            sWhereStr.Append(dbHelper.GetSelectQuery(TableName) & " Where Branchcode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & " And Authorised=1 And Lotno>0 ")
            If Not IsNothing(iClgType) Then
                sWhereStr.Append(" And ClgType=" & Val(iClgType))
                ' Type 6 keeps only returned rows with the fixed voucher type and source values;
                ' any other given type keeps only non-returned rows.
                If Val(iClgType) = 6 Then
                    sWhereStr.Append(" And ReturnIndicator=1 And VoucherType=" & 1036 & " And VoucherTakenFrom=" & 1)
                Else
                    sWhereStr.Append(" And (ReturnIndicator=0 OR ReturnIndicator Is NULL)")
                End If
            End If

            ' When lgAutoNo is given, it narrows the result to those Auto numbers after
            ' GetAutoNoList formats them for the IN list.
            If Not IsNothing(lgAutoNo) Then
                'Sending Particular Records
                sWhereStr.Append(" And Auto In (" & GetAutoNoList(lgAutoNo) & ")")
            End If

            ' Here the status filter also adds Locktrn=0; with any other enum value, neither the
            ' status filter nor the lock filter is applied.
            If Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsPosted Then
                sWhereStr.Append(" And " & GetIsNullForSQL() & "(Status,0)=0 And Locktrn=0 ")
            ElseIf Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsReadyToPost Then
                sWhereStr.Append(" And " & GetIsNullForSQL() & "(Status,0)=2 And Locktrn=0 ")
            End If
            '*** 02/10/2009 : Added condition of area code
            If blnIsEnableHomeClearing Then
                If bytHomeLocal = 1 Then
                    ' The same self-bank choice as in GetIndividualListForPosting_Cr, driven by
                    ' the same two public fields.
                    sWhereStr.Append("and BankCode in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)")
                Else
                    sWhereStr.Append("and BankCode not in(select code from clearingbanks where " & GetIsNullForSQL() & "(IsSelfBank,0)=1)")
                End If
            End If

            sWhereStr.Append(" Order By Auto")

            rsList = OpenDataTable(sWhereStr.ToString, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRsToUpdatePost_Cr", gModuleName, True)
        Finally
            sWhereStr = Nothing
        End Try
        Return rsList
    End Function

    ''' <summary>
    ''' Releases clearing in two passes, touching only AccountMaster. First, single-credit rows
    ''' (CreditMultiIndicator null or 0) move their summed Amount to their own Acno. Second,
    ''' multi-credit rows (CreditMultiIndicator=1) move the amounts of their TrnClgMultipleCredit
    ''' lines to each CreditAcno. Errors are rethrown, and True is returned as an Object on success.
    ''' </summary>
    Public Function UpdateBalanceFromReleaseClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Object
        Dim sSql As String
        Dim sSql1 As String
        Dim iCount As Integer
        Dim sExtraWhere As String

        Try
            sExtraWhere = ""
            sSql1 = ""

            ' A missing or blank clearing type adds no type filter; otherwise Val gives, for
            ' example, " And ClgType In (3)" for "3".
            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sExtraWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If


            If Not IsNothing(vrAutoNos) Then
                ' The same blank check applies to the Auto list. sExtraWhere is appended to every
                ' ClearingTransactions filter below, so both passes honour the same type and Auto
                ' limits.
                If Trim(vrAutoNos & "") <> "" Then
                    sExtraWhere = sExtraWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            ' The first-pass totals per Acno also require LockTrn to be 0 or null and the row not
            ' to be a multi-credit row, so no amount is credited by both passes.
            sSql = "(Select Acno as TAcno,Sum(Amount) as TotAmount" & _
                    " From ClearingTransactions Where BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & _
                    " And IsNull(Status,0)=2 And Authorised=1" & _
                    " And LotNo>0 And (ReturnIndicator=0 or ReturnIndicator Is Null) And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator Is Null Or CreditMultiIndicator=0)" & sExtraWhere & _
                    " Group By Acno) C"

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sSql1 = "Update AccountMaster Set ClearBalance=ClearBalance + C.TotAmount," & _
                                    " PendingClg=PendingClg - C.TotAmount" & _
                                    " From AccountMaster A," & sSql & _
                                    " Where A.Acno=C.TAcno"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql1 = " update AccountMaster A set (A.ClearBalance,A.PendingClg) = " & _
                        " (Select Sum(c.Amount) + max(A.ClearBalance) as ClearBalance," & _
                        " max(A.PendingClg)- Sum(c.Amount) as PendingClg " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & BranchID & _
                        " And c.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & _
                        " And NVL(c.Status,0)=2 And c.Authorised=1" & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null)  And (c.LockTrn=0 Or c.LockTrn Is Null) And (c.CreditMultiIndicator Is Null Or c.CreditMultiIndicator=0)" & sExtraWhere & _
                         " and c.acno = A.acno  Group By c.Acno) " & _
                        " Where  A.Acno in (Select c.Acno " & _
                        " From ClearingTransactions c " & _
                        " Where c.BranchCode = " & BranchID & _
                        " And c.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & _
                        " And NVL(c.Status,0)=2 And c.Authorised=1 " & _
                        " And c.LotNo>0 And (c.ReturnIndicator=0 or c.ReturnIndicator Is Null)  And (c.LockTrn=0 Or c.LockTrn Is Null) And (c.CreditMultiIndicator Is Null Or c.CreditMultiIndicator=0)" & sExtraWhere & _
                         " and c.acno = A.acno  Group By c.Acno)"
            End If
            ' The first pass is executed before the second statement is built; both passes reuse
            ' sSql and sSql1.
            iCount = ExecuteQuery(sSql1, True, 180)

            ' The second pass sums TrnClgMultipleCredit amounts per CreditAcno, using only lines
            ' whose Auto belongs to a qualifying multi-credit clearing row of the same branch and
            ' date. For example, one clearing row split into 400 for account 201 and 600 for
            ' account 202 adds 400 and 600 to those accounts' ClearBalance and takes the same
            ' amounts off their PendingClg.
            sSql = "(Select CreditAcno As TAcno,Sum(Amount) As TotAmount" & _
            " From TrnClgMultipleCredit" & _
            " Where Auto In (Select Auto From ClearingTransactions Where IsNull(Status,0)=2 And Authorised=1 And LotNo>0 And " & _
            "CreditMultiIndicator=1 And BranchCode=" & BranchID & " And Trndate='" & GetDateStringForSQL(vrClgDate, False) & "' And (LockTrn=0 Or LockTrn Is Null) " & sExtraWhere & ") And BranchCode=" & BranchID & _
            " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & _
            " Group By CreditAcno) C"


            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sSql1 = "Update AccountMaster Set ClearBalance=ClearBalance + C.TotAmount," & _
                                    " PendingClg=PendingClg - C.TotAmount" & _
                                    " From AccountMaster A," & sSql & _
                                    " Where A.Acno=C.TAcno"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then

                ' The Oracle form follows the same pattern as the first pass: a correlated grouped
                ' subquery, limited by the outer WHERE to accounts that have multi-credit lines.
                ' Here sExtraWhere is also appended to the TrnClgMultipleCredit filter itself.
                sSql1 = " update AccountMaster A set (A.ClearBalance,A.PendingClg) = " & _
                        " (Select Sum(c.Amount) + max(A.ClearBalance) as ClearBalance," & _
                        " max(A.PendingClg)- Sum(c.Amount) as PendingClg " & _
                        " From TrnClgMultipleCredit c" & _
                        " Where  c.Auto In (Select Auto From ClearingTransactions Where NVL(Status,0)=2 And Authorised=1 And LotNo>0 And " & _
                            "CreditMultiIndicator=1 And BranchCode=" & BranchID & " And Trndate='" & GetDateStringForSQL(vrClgDate, False) & "' And (LockTrn=0 Or LockTrn Is Null) " & sExtraWhere & ")" & _
                        " And c.BranchCode = " & BranchID & _
                        " And c.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & sExtraWhere & _
                         " and c.CreditAcno = A.acno  Group By c.CreditAcno) " & _
                        " Where  A.Acno in (Select c.CreditAcno " & _
                        " From TrnClgMultipleCredit c" & _
                        " Where  c.Auto In (Select Auto From ClearingTransactions Where NVL(Status,0)=2 And Authorised=1 And LotNo>0 And " & _
                            "CreditMultiIndicator=1 And BranchCode=" & BranchID & " And Trndate='" & GetDateStringForSQL(vrClgDate, False) & "' And (LockTrn=0 Or LockTrn Is Null) " & sExtraWhere & ")" & _
                            " And c.BranchCode = " & BranchID & _
                            " And c.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & sExtraWhere & _
                        " and c.CreditAcno = A.acno  Group By c.CreditAcno) "
            End If

            iCount = ExecuteQuery(sSql1, True, 180)
            ' Reached only when both statements have run without raising an error.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBalanceFromReleaseClearing", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts and totals the rows a posting or release would act on, returning them through
    ''' pOutTotRcd and pOutTotAmt. When nothing qualifies, sErrMsg is set and False is returned.
    ''' There is no city or self-bank filter, so the totals may include rows that the listing
    ''' methods leave out.
    ''' </summary>
    Public Function CheckDataForPosting_Release(ByVal Posting_Cr As Enums.EnumClass.ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal vrClgDate As Object, ByRef sErrMsg As String, ByRef pOutTotRcd As Integer, ByRef pOutTotAmt As Decimal, Optional ByRef iClgType As Object = Nothing, Optional ByRef lgAutoNo As Object = Nothing) As Boolean
        Dim sSql As String
        Dim rsTemp As DataTable
        Try
            ' The type filter is a plain ClgType match with no special case for type 6. The
            ' non-return condition is added only together with one of the two status choices.
            sSql = "Select Count(*),Sum(Amount) From ClearingTransactions Where Branchcode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & " And Authorised=1 And Lotno>0 "
            If Not IsNothing(iClgType) Then
                sSql = sSql & " And ClgType=" & Val(iClgType)
            End If
            If Not IsNothing(lgAutoNo) Then
                'Sending Particular Records
                sSql = sSql & " And Auto In (" & GetAutoNoList(lgAutoNo) & ")"
            End If
            If Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsPosted Then
                sSql = sSql & " And " & GetIsNullForSQL() & "(Status,0)=0 And Locktrn=0 And (Returnindicator=0 OR Returnindicator Is Null)"
            ElseIf Posting_Cr = Enums.EnumClass.ClearingPostCreditEnum.IsReadyToPost Then
                sSql = sSql & " And " & GetIsNullForSQL() & "(Status,0)=2 And Locktrn=0 And (Returnindicator=0 OR Returnindicator Is Null)"
            End If
            rsTemp = OpenDataTable(sSql, TableName, True)
            ' An empty result and a zero count both give "No Record Found" and False; the output
            ' parameters are then left unchanged.
            If rsTemp.Rows.Count <= 0 Then
                sErrMsg = "No Record Found"
                CheckDataForPosting_Release = False
                Exit Function
            End If

            If Not rsTemp Is Nothing Then
                ' Column 0 is Count(*) and column 1 is Sum(Amount); both are converted implicitly
                ' because Option Strict is Off.
                If rsTemp.Rows(0).Item(0) = 0 Then
                    sErrMsg = "No Record Found"
                    CheckDataForPosting_Release = False
                    Exit Function
                Else
                    pOutTotRcd = rsTemp.Rows(0).Item(0)
                    pOutTotAmt = rsTemp.Rows(0).Item(1)
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDataForPosting_Release", gModuleName, True)
        Finally
            If Not rsTemp Is Nothing Then
                rsTemp = Nothing
            End If
        End Try
    End Function

End Class
