' Builds SQL for one branch's clearing entries, runs it, and lists, locks, releases or dates those
' entries. Each method puts a base statement together with optional filters and runs it through
' OpenDataTable or ExecuteQuery from DataCommon. Any failure is wrapped by LANVOVEXError and
' rethrown. Comma-separated record numbers always pass through ToAutoNumberList before they go
' into an IN clause. Null handling, date literals and row limits come from GetIsNullForSQL,
' GetDateStringForSQL and DBType, so the same code serves Oracle and other databases. For one set
' of Status 2 entries, UpdateCrDateFromReleaseClg has to run before MarkReleaseStatusInClearing.
' Otherwise nothing is left for it to date.
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Partial Public Class dClearingTransactions
    Inherits DataCommon

#Region "                                        Class Level Variables                                                 "
    'Class Level Variables - Mandatory

    ' Class Constant Variables

    'Class Level Variables - Add other objects here
#End Region
    ''' <summary>
    ''' Turns a loosely typed, comma-separated list into a normalised list for an SQL IN clause. A
    ''' Nothing argument becomes an empty string through the &amp; "" concatenation. An empty or
    ''' all-blank input returns an empty string.
    ''' </summary>
    Private Shared Function ToAutoNumberList(ByVal pList As Object) As String
        ' Values keep their input order and duplicates are kept. "4,4" stays "4,4".
        Dim mValues As New System.Collections.Generic.List(Of String)
        ' Each non-blank part must parse as a whole number, or a FormatException or
        ' OverflowException is thrown before any SQL runs. Blank parts are dropped, so " 12,
        ' ,007,45" becomes "12,7,45".
        For Each mPart As String In Trim(pList & "").Split(","c)
            If mPart.Trim() <> "" Then
                ' Parsing and printing with the invariant culture keeps the list free of group
                ' separators and signs other than the leading minus.
                mValues.Add(Long.Parse(mPart.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", mValues.ToArray())
    End Function
    ''' <summary>
    ''' Lists one day's clearing entries for correction or deletion. mSQL collects the optional
    ''' range filters, pSQL holds the base join, and iInd picks the authorisation state.
    ''' </summary>
    Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Short, ByVal pTrnDate As Object, ByVal pBranchId As Integer, ByVal pFromNode As Integer, ByVal pToNode As Integer, ByVal pFromRecNo As Integer, ByVal pToRecNo As Integer, ByVal pFromAmt As Decimal, ByVal pToAmt As Decimal, Optional ByVal pChequeNumber As Long = 0) As DataTable
        Dim mSQL As String
        Dim pSQL As String
        Try
            mSQL = ""
            'Selective Only
            If pFromNode > 0 Then
                ' Each range follows the same rule, and so do record numbers and amounts below. A
                ' From value of 0 turns the filter off. A To value of 0 means an exact match.
                ' Otherwise the range is an inclusive BETWEEN. pFromNode 3 with pToNode 0 gives
                ' "C.EntryNode=3", and 3 with 7 gives "C.EntryNode Between 3 And 7". If From is 0
                ' and To is not, no filter is added.
                If pToNode = 0 Then
                    mSQL = " And C.EntryNode=" & pFromNode
                Else
                    mSQL = " And C.EntryNode Between " & pFromNode & " And " & pToNode
                End If
            End If

            If pFromRecNo > 0 Then
                ' C.Auto is the clearing entry number, which also sets the output order below.
                If pToRecNo = 0 Then
                    mSQL = mSQL & " And C.Auto=" & pFromRecNo
                Else
                    mSQL = mSQL & " And C.Auto Between " & pFromRecNo & " And " & pToRecNo
                End If
            End If

            If pFromAmt > 0 Then
                If pToAmt = 0 Then
                    mSQL = mSQL & " And C.Amount=" & pFromAmt
                Else
                    mSQL = mSQL & " And C.Amount Between " & pFromAmt & " And " & pToAmt
                End If
            End If

            If pChequeNumber > 0 Then
                ' A null ChequeNumber is read as 0. Because only positive cheque numbers add this
                ' filter, entries without a cheque number drop out once it is used.
                mSQL = mSQL & " AND " & GetIsNullForSQL() & "(C.ChequeNumber,0)=" & pChequeNumber
            End If

            ' Accounts, TransactionType and Users are inner joins. An entry whose account, type
            ' code or operator code has no matching row is left out. Only rows of this branch on
            ' pTrnDate whose Status is null or 0 are read.
            pSQL = "Select " &
                    "C.Auto" & ",A.Acno,A.Name,C.DepositNumber" & "," &
                    "T.Name" & " AS " & "TranType" & "," &
                    "C.ChequeNumber" & "," &
                    "C.Amount" & "," &
                    "U.AlphaCode" & ", C.EntryNode,C.Type,C.Operator,C.VoucherType,C.VoucherTakenFrom,C.CreditMultiIndicator" &
                    ",C.Currencycode,C.CurrencyRate,C.CurrencyAmount" & " " &
                    "From" & " ClearingTransactions" & " C, Accounts A,TransactionType T,Users U Where C.Acno = A.Acno And C.BranchCode = " & pBranchId & " And C.Type = T.Code And C.Operator = U.Code And " _
                   & GetIsNullForSQL() & "(C.Status,0)=0 And C.TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'"

            ' 1 gives unauthorised entries. 2 gives authorised entries not in a lot and not
            ' flagged deleted. 3 gives authorised entries flagged deleted, not in a lot, excluding
            ' Type 51. Any other value applies no authorisation filter.
            If iInd = 1 Then
                pSQL = pSQL & " And C.Authorised=0"
            ElseIf iInd = 2 Then
                pSQL = pSQL & " And C.Authorised=1 And (C.LotNo=0 Or C.LotNo Is Null) And (C.DeleteFlag=0 Or C.DeleteFlag Is Null)"
            ElseIf iInd = 3 Then
                pSQL = pSQL & " And C.Authorised=1 And (C.LotNo=0 Or C.LotNo Is Null) And C.DeleteFlag=1 And C.Type<>51"
            End If
            ' The range filters come after the authorisation clause, and rows are ordered by entry
            ' number.
            pSQL = pSQL & mSQL & " Order By C.Auto"

            GetListForTrnCorrection_Deletion = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            ' Every method here wraps the exception with its own name and gModuleName and rethrows
            ' it. A failure reaches callers as an exception, never as an empty table or a False
            ' result.
            Throw LANVOVEXError(ex, "GetListForTrnCorrection_Deletion", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the distinct bank and clearing-branch pairs that still have locked entries (locktrn=1)
    ''' for the branch, ordered by bank code. The caller chooses credit-cleared or other entries
    ''' through intForPostingCredit.
    ''' </summary>
    Public Function GetListForUnlockBankBranch(ByVal lngBranchCode As Integer, ByVal intForPostingCredit As EnumClass.ClearingPostCreditEnum) As DataTable
        Dim pSQL As String
        Try
            ' Status 0 is used for CreditCleared and Status 2 otherwise. The city code joins
            ' resolve bank and clearing-branch names within the branch's own city. DISTINCT
            ' returns one row per bank and clearing branch.
            pSQL = "select distinct a.bankcode,b.name as bankname,a.clgbranch,c.name as clgbranchname from clearingtransactions a,clearingbanks b,clearingbranches c, branchmaster d where a.bankcode=b.code and a.branchcode=d.code and b.citycode=d.citycode and a.bankcode=c.bankcode and a.clgbranch=c.code and d.citycode=c.citycode and  locktrn=1 and a.status=" & IIf(intForPostingCredit = EnumClass.ClearingPostCreditEnum.CreditCleared, 0, 2) & " and a.branchcode=" & lngBranchCode & " order by a.bankcode"

            ' A locked entry whose bank or clearing branch has no row for the branch's city is
            ' missed by the inner joins and does not appear.
            GetListForUnlockBankBranch = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnlockBankBranch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Adjusts the four shadow balance columns of one loan account in a single UPDATE. pIndType 1
    ''' adds and 2 subtracts. Each column moves by its own amount.
    ''' </summary>
    Public Function UpdateShadowValuesInLoan(ByVal pIndType As Short, ByVal pAcno As Double, ByVal pShadowPrin As Decimal, ByVal pShadowInt As Decimal, ByVal pShadowCharges As Decimal, ByVal pShadowPenal As Decimal) As Boolean
        Dim pSQL As String
        Try
            pSQL = ""
            ' Debit adds the amounts to the shadow columns and Credit subtracts them. Null columns
            ' count as 0, so a credit of 500 on a null ShadowPrinciple leaves -500.
            If pIndType = 1 Then 'Debit
                ' With ShadowPrinciple at 250, a debit with pShadowPrin 1000 leaves 1250.
                ' pShadowInt, pShadowPenal and pShadowCharges change their own columns in the same
                ' statement.
                pSQL = "Update LoanDetails Set ShadowPrinciple=" & GetIsNullForSQL() & "(ShadowPrinciple,0) + " & pShadowPrin & ", ShadowInterest=" & GetIsNullForSQL() & "(ShadowInterest,0) + " & pShadowInt & ",ShadowPenal=" & GetIsNullForSQL() & "(ShadowPenal,0) + " & pShadowPenal & ", ShadowCharges=" & GetIsNullForSQL() & "(ShadowCharges,0) + " & pShadowCharges & " Where Acno=" & pAcno
            ElseIf pIndType = 2 Then 'Credit
                pSQL = "Update LoanDetails Set ShadowPrinciple=" & GetIsNullForSQL() & "(ShadowPrinciple,0) - " & pShadowPrin & ", ShadowInterest=" & GetIsNullForSQL() & "(ShadowInterest,0) - " & pShadowInt & ",ShadowPenal=" & GetIsNullForSQL() & "(ShadowPenal,0) - " & pShadowPenal & ", ShadowCharges=" & GetIsNullForSQL() & "(ShadowCharges,0) - " & pShadowCharges & " Where Acno=" & pAcno
            End If
            ' The count ExecuteQuery returns is not looked at. A matching statement returns True
            ' even if no LoanDetails row has that Acno.
            Call ExecuteQuery(pSQL, True, 180)
            UpdateShadowValuesInLoan = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateShadowValuesInLoan", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Moves qualifying clearing entries of one branch and clearing date to Status 3. The optional
    ''' clearing-type and entry-number filters narrow the rows. iClgType and vrAutoNos are only
    ''' read, though they are passed ByRef.
    ''' </summary>
    Public Function MarkReleaseStatusInClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Boolean
        ' //    Written On DAte 11-JAN-2007
        Dim pSQL As String
        Dim mSQL As String
        Dim mRetVal As Integer

        Try
            '   Cases to be updated
            'Set Status=3"for transactions with   Status=2
            '          And   Authorised=1
            '          And   LotNo<>0
            '          And  (LockTrn=0 Or LockTrn = .Null.)

            mSQL = ""
            ' With no clearing type, or a blank one, every clearing type on the date stays in
            ' scope.
            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    ' Val reads only the leading number, so "3,4" filters on ClgType 3 alone.
                    mSQL = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    ' A non-numeric entry number throws inside ToAutoNumberList, before the update
                    ' runs, and ends up as the wrapped exception.
                    mSQL = mSQL & " And Auto In (" & ToAutoNumberList(vrAutoNos) & ")"
                End If
            End If
            ' Only authorised, lotted, unlocked entries move from Status 2 to 3. The result is
            ' True even when no row changed.
            pSQL = "Update ClearingTransactions Set Status=3 Where Status=2 And Authorised=1 And LotNo>0 And (LockTrn=0 Or LockTrn Is Null)" &
                   " And BranchCode=" & BranchID &
                   " And TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'"
            ' The optional filters come last, so they narrow the Status, lot and lock conditions
            ' above and never widen them.
            pSQL = pSQL & mSQL
            ' mRetVal holds what ExecuteQuery returns, but nothing checks it.
            mRetVal = ExecuteQuery(pSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkReleaseStatusInClearing", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Both passes select only Status 2 entries. Once MarkReleaseStatusInClearing has moved them to
    ''' 3, this method finds nothing to update.
    ''' </summary>
    Public Function UpdateCrDateFromReleaseClg(ByVal BranchID As Integer, ByVal vrClgDate As Object, ByVal pCreditDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Boolean
        Dim pSQL As String
        Dim mSQL As String
        Dim pSetDateSQL As String
        Dim pGetDateSQL As String
        Dim mRetVal As Integer
        Try
            ' Writes pCreditDate into TrnClgDetails in two passes over the same qualifying
            ' clearing entries. The first pass covers single-credit entries and the second covers
            ' multiple-credit entries. Both use the same clearing-type and entry-number filters.
            mSQL = ""
            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    mSQL = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    mSQL = mSQL & " And Auto In (" & ToAutoNumberList(vrAutoNos) & ")"
                End If
            End If

            '------------------------------------------------------------
            'Update only Status 2 Credit Rectifing Cases
            '------------------------------------------------------------
            pSQL = "Select ValueAuto From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2" &
                   " And Authorised=1 And LotNo>0 And (CreditMultiIndicator Is Null Or CreditMultiIndicator=0) And BranchCode=" & BranchID &
                   " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "' And (LockTrn=0 or LockTrn Is Null)" & mSQL
            ' Only the first matching ValueDate is used (rownum<2 or Top 1). If matching entries
            ' carry different value dates, the detail rows on the other dates are not updated. If
            ' nothing matches, the subquery is null and no row is updated.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle form uses NVL, and the other form uses IsNull. Both have the same
                ' conditions as the ValueAuto subquery, so the date comes from the same set of
                ' entries.
                pGetDateSQL = "select * from (Select  ValueDate From ClearingTransactions Where NVL(Status,0)=2" &
                            " And Authorised=1 And BranchCode=" & BranchID & " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" &
                            " And LotNo>0 And (CreditMultiIndicator Is Null Or CreditMultiIndicator=0)" &
                            " And (LockTrn=0 or LockTrn Is Null)" & mSQL & " ) where rownum<2 "
            Else
                pGetDateSQL = "Select Top 1 ValueDate From ClearingTransactions Where IsNull(Status,0)=2" &
                            " And Authorised=1 And BranchCode=" & BranchID & " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" &
                            " And LotNo>0 And (CreditMultiIndicator Is Null Or CreditMultiIndicator=0)" &
                            " And (LockTrn=0 or LockTrn Is Null)" & mSQL
            End If

            ' Single-credit pass: ClearingTransactions.ValueAuto points at TrnClgDetails.Auto,
            ' limited to the value date found above.
            pSetDateSQL = "Update TrnClgDetails Set CreditDate='" & GetDateStringForSQL(CDate(pCreditDate), False) & "' Where" &
                          " BranchCode=" & BranchID & " And Auto In (" & pSQL & ")" &
                          " And TrnDate=(" & pGetDateSQL & ")"
            ' Detail rows are matched on TrnDate equal to the clearing entry's ValueDate, not on
            ' vrClgDate. ValueAuto 812 with ValueDate D updates the TrnClgDetails row with Auto
            ' 812 and TrnDate D, if one exists.
            mRetVal = ExecuteQuery(pSetDateSQL, True, 180)

            '-------------------------------------------------------------
            'Update only ClgTypewise or Selective Status 2 Credit multiple Entries
            'by Item Value Date 9-JULY-2003
            '-------------------------------------------------------------
            pSQL = "Select ValueAuto From TrnClgMultipleCredit Where Auto In (Select Auto From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2" &
                   " And AUthorised=1 And LotNo>0 And CreditMultiIndicator=1" &
                   " And BranchCode=" & BranchID &
                   " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" &
                   " And (LockTrn=0 Or LockTrn Is Null) " & mSQL & ")" &
                   " And BranchCode=" & BranchID &
                   " And TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'"

            ' In the multiple-credit pass, the filters in mSQL apply to the parent
            ' ClearingTransactions rows. An Auto filter therefore picks clearing entries, and all
            ' their TrnClgMultipleCredit lines come with them. Those lines must also share the
            ' branch and clearing date.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pGetDateSQL = "select * from (Select  ValueDate From TrnClgMultipleCredit Where Auto In" &
               " (Select Auto From ClearingTransactions Where NVL(Status,0)=2" &
                " And AUthorised=1 And LotNo>0 And CreditMultiIndicator=1" &
                " And BranchCode=" & BranchID &
                 " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" &
                 " And (LockTrn=0 Or LockTrn Is Null) " & mSQL & ")" &
                 " And BranchCode=" & BranchID &
                 " And TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "') where rownum < 2"

            Else
                pGetDateSQL = "Select Top 1 ValueDate From TrnClgMultipleCredit Where Auto In" &
               " (Select Auto From ClearingTransactions Where IsNull(Status,0)=2" &
                " And AUthorised=1 And LotNo>0 And CreditMultiIndicator=1" &
                " And BranchCode=" & BranchID &
                 " And Trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" &
                 " And (LockTrn=0 Or LockTrn Is Null) " & mSQL & ")" &
                 " And BranchCode=" & BranchID &
                 " And TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'"
            End If

            pSetDateSQL = "Update TrnClgDetails Set CreditDate='" & GetDateStringForSQL(CDate(pCreditDate), False) & "' Where" &
                          " BranchCode=" & BranchID & " And Auto In (" & pSQL & ")" &
                          " And TrnDate=(" & pGetDateSQL & ")"
            ' Neither update's count is checked. The method returns True whenever both statements
            ' run, including when they touch no rows.
            mRetVal = ExecuteQuery(pSetDateSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCrDateFromReleaseClg", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets the credit date on chosen TrnClgDetails rows of one branch and transaction date. A
    ''' pRecNos of "5, 9" becomes "Auto In (5,9)".
    ''' </summary>
    Public Function UpdateCreditDateInClearing(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecNos As String, ByVal pCreditDate As Object) As Boolean
        Dim pSetDateSQL As String
        Dim pTrnNo As Integer
        Try
            ' Record numbers are TrnClgDetails Auto values. They go through ToAutoNumberList, so a
            ' non-numeric entry throws before the update runs.
            pSetDateSQL = "Update TrnClgDetails Set CreditDate='" & GetDateStringForSQL(CDate(pCreditDate), False) & "' Where" &
                          " BranchCode=" & pBranchId & " And TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' " &
                          "And Auto In (" & ToAutoNumberList(pRecNos) & ")"
            ' pTrnNo holds what ExecuteQuery returns. The result is True whenever the statement
            ' runs.
            pTrnNo = ExecuteQuery(pSetDateSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCreditDateInClearing", gModuleName, True)
        End Try
    End Function
    'This function is implemented to handle Loans thru clearing . This allows for marking (Passing) of clearing loan transcation.
    'Update of Clearing Loan Transcation Similar behaviour as in voucher is passed(M_T_VOUCHER RELEASE's marking)
    Public Function GetRsForLoanReleaseMarking(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Dim pSQL As String
        Dim mSQL As String

        ' Picks only single-credit release vouchers (CreditMultiIndicator 0 or null).
        ' Multiple-credit entries are read by GetRsForLoanAdvReleaseMarkingForMultipleClg.
        Try
            ' The clearing-type and entry-number filters follow the same rules as in
            ' MarkReleaseStatusInClearing.
            mSQL = ""
            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    mSQL = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    mSQL = mSQL & " And Auto In (" & ToAutoNumberList(vrAutoNos) & ")"
                End If
            End If
            ' Account-type flags default to 0 when null, so callers always get a number.
            pSQL = "Select c.*," & GetIsNullForSQL() & "(t.appintattran,0) as appintattran," & GetIsNullForSQL() & "(t.IntOnEMIBasis,0) as IntOnEMIBasis " &
                  " From ClearingTransactions c,accounttype t" &
                  " Where c.actype=t.code and  " & GetIsNullForSQL() & "(Status,0)=2" &
                   " And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null)" &
                   " And LotNo>0 And VoucherType=" & CType(VoucherTypesEnum.iVT_ReleaseVoucher, Short) &
                   " And  BranchCode=" & BranchID &
                   " And TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'" & mSQL
            ' Each row is a full clearing entry (c.*) plus two account-type flags. VoucherType is
            ' compared with the release-voucher enum value cast to Short. The inner join to
            ' accounttype leaves out entries whose actype has no row.
            GetRsForLoanReleaseMarking = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLoanReleaseMarking", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the multiple-credit lines of one branch and clearing date whose credit account has
    ''' base type pBasetype. Each line comes back with a column set like a clearing entry, so
    ''' callers can mark it the same way as single-credit release vouchers.
    ''' </summary>
    Public Function GetRsForLoanAdvReleaseMarkingForMultipleClg(ByVal BranchID As Integer, ByVal vrClgDate As Object, ByVal pBasetype As Short, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Dim pSQL As String
        Dim mSQL As String

        Try
            mSQL = ""
            ' c.Auto here is the TrnClgMultipleCredit Auto, which holds the parent clearing entry
            ' number. Filtering on it keeps every credit line of the chosen entries.
            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    mSQL = mSQL & " And c.Auto In (" & ToAutoNumberList(vrAutoNos) & ")"
                End If
            End If
            ' Several values come from the credit line itself: Acno from creditAcno, Amount with
            ' null read as 0, CurrencyAmount, ValueAuto and ValueDate. Status 0, CrDr 2 and
            ' VoucherType 32 are fixed values. The loan recovery split comes from trnloandetails
            ' matched on ValueAuto and ValueDate, and is null when no row matches.
            pSQL = "Select  " & _
                    "c.Auto,c.TrnDate,c.BranchCode,c.creditAcno as Acno,s.DepositNumber,0 as Status" & "," & "s.Type" & "," & "s.ClgType" & ",2 as CrDr," & _
            GetIsNullForSQL() & "(c.Amount,0) Amount,s.BankCode,s.ClgBranch,s.CreditMultiIndicator,s.Marking" & "," & _
                    "s.ReasonCode,s.ReturnIndicator,s.ReturnCharges," & _
                    "s.Particulars,s.DrawerName,s.LocalHome,a.AcType,s.LedgerNumber,s.ChequeNumber,s.ChequeAlpha,s.ChequeDate,s.GovtHead,s.GovtSubHead,s.RefNo,s.RefDesc,s.PartyName," & _
                     "s.PassingIndicator,s.LoanAdjIndicator,s.FriTransIndicator,s.VoucherNumber,s.VoucherTakenFrom,32 as VoucherType,s.ScrollID,s.TDBatchNumber,s.AdviceFlag,s.SystemGenerated,s.CorrectionInd,s.CorrectionTime,s.CorrectionOperator,s.CorrectionAuthoriser,s.CorrectionNode," & _
                    "c.ValueAuto,c.ValueDate,s.PrintedInPassBook,s.LockTrn,s.EntryTime,s.EntryNode,s.AuthorisationTime,s.AuthorisationNode,s.Operator,s.Supervisor,s.Authorised,s.ChannelID,s.ChannelSubID,s.LotNo,s.LotDate,s.LotMerged,s.RejectCode, k.RecPrinciple as LoanRecPrinciple,k.RecCharges as LoanRecCharges,k.RecInterest as LoanRecInterest,k.RecPenal as LoanRecPenal,s.UtilServiceType,s.UtilBillNo,s.UtilBillDate,s.UtilRefDate,s.GovtFromDate,s.GovtToDate,s.FundsTrf,s.ReturnPattern,s.ReturnSubPattern,s.DeleteFlag,s.CurrencyCode,s.CurrencyRate,c.amount as CurrencyAmount," & _
                      GetIsNullForSQL() & "(t.appintattran,0) as appintattran," & GetIsNullForSQL() & "(t.IntOnEMIBasis,0) as IntOnEMIBasis " & _
                    " From accounttype t,accounts a,TRNCLGMULTIPLECREDIT  c  left outer join trnloandetails k on c.valueauto = k.dailyauto and c.valuedate =k.trndate  " & _
                    " left outer join clearingtransactions s on 1=2  " & "Where a.acno= c.CreditAcno and " & _
                    " a.actype=t.code  And  c.BranchCode=" & BranchID & " And c.TrnDate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "' and a.basetype = " & pBasetype & " " & _
                     " " & mSQL
            ' The join to clearingtransactions on 1=2 never matches, so every s. column is null.
            ' That join only supplies the clearing-entry column names for the result.
            GetRsForLoanAdvReleaseMarkingForMultipleClg = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLoanAdvReleaseMarkingForMultipleClg", gModuleName, True)
        End Try
    End Function
End Class
