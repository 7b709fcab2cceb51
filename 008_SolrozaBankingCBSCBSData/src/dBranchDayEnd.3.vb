' Counts, for one branch, rows in several tables (authotrnlist, accounts, customer and
' dailytransactions) that match given authorisation and status flags, fetches similar counts from
' other data classes, and builds per-currency debit and credit totals. Most counters build SQL
' with the branch number concatenated into it and pass it to GetRecordCount. GetRecordCount runs
' the query through OpenDataTable and returns either the first cell or the row count. The other
' counters create a new data object on each call and return the result of its
' GetUnAuthorisedListForDayEnd or GetUnAuthoList. DBType picks between Oracle text (nvl, UPPER)
' and text using IsNull, and every method passes a failure to LANVOVEXError and rethrows the
' result.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class dBranchDayEnd
    Inherits Solroza.Banking.CBS.CBSData.DataCommon



    ''' <summary>
    ''' Runs strQuery through OpenDataTable and turns the result into one Integer. That is either
    ''' the first cell of the first row, as for a scalar such as count(*), or the number of rows
    ''' returned when mRowCount is True. strQuery is only read here, never assigned.
    ''' </summary>
    Public Function GetRecordCount(ByRef strQuery As String, Optional ByVal mRowCount As Boolean = False) As Integer
        Dim dt As DataTable

        Try
            dt = OpenDataTable(strQuery, TableName, True)
            ' A result with no rows skips both reads, so the function returns its default of 0
            ' without touching Rows(0).
            If dt.Rows.Count <> 0 Then
                If mRowCount Then
                    ' Counting rows is what grouped queries need: with GROUP BY each group yields
                    ' one row, so the row count equals the number of groups.
                    GetRecordCount = Val(dt.Rows.Count)
                Else
                    ' Val parses the leading numeric text of the cell, so a count shown as 7 gives
                    ' 7 and text that is not numeric gives 0. Under Option Strict Off, the Double
                    ' from Val is narrowed to Integer implicitly.
                    GetRecordCount = Val(dt.Rows(0).Item(0).ToString)
                End If
            End If
        Catch ex As Exception
            ' Each method in this class ends the same way: the exception goes to LANVOVEXError
            ' with the method name and gModuleName, and whatever that returns is thrown in its
            ' place.
            Throw LANVOVEXError(ex, "GetRecordCount", gModuleName, True)
        Finally
            dt = Nothing
        End Try

    End Function

    Private Function CreditCashUnAuthoVouchers(ByVal BranchID As Integer) As Integer

        Try
            Dim sQuery As String

            ' Counts credit rows (crdr 1) of authotrnlist for the branch that carry no deposit
            ' number, treating both 0 and NULL as missing. Rows with vouchertakenfrom 19 or 13 and
            ' voucher types 156 and 51 are left out, and only type values below 26 are counted.
            sQuery = "select count(*) as Vouchers " & " from authotrnlist where branchcode = " & BranchID
            sQuery = sQuery & " And (depositnumber = 0 Or depositnumber Is null)"
            sQuery = sQuery & " and crdr = 1 and vouchertakenfrom<>19 and vouchertakenfrom<>13 and vouchertype <> 156 and vouchertype <> 51 and type < 26 "     'Cash Deposit Payment Purpose
            CreditCashUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreditCashUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function DebitCashUnAuthoVouchers(ByVal BranchID As Integer) As Integer

        Try
            Dim sQuery As String

            sQuery = "select count(*) as Vouchers " & "from authotrnlist where branchcode = " & BranchID
            ' Only crdr 4 rows that already have a tdbatchnumber (non-zero and not NULL) are
            ' counted. The count is again limited to type below 26 and vouchertakenfrom other than
            ' 19.
            sQuery = sQuery & " and crdr = 4 and (tdbatchnumber <> 0 and tdbatchnumber is not null) and type < 26 and vouchertakenfrom <> 19"
            DebitCashUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DebitCashUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function DebitClearingUnAuthoVouchers(ByVal BranchID As Integer) As Integer

        Try
            Dim sQuery As String

            sQuery = "select count(*) as Vouchers from authotrnlist where branchcode = " & BranchID
            ' Same filter as the crdr 4 count in DebitCashUnAuthoVouchers, applied to crdr 5; the
            ' two queries differ only in that value.
            sQuery = sQuery & " and crdr = 5 and (tdbatchnumber <> 0 and tdbatchnumber is not null) and type < 26 and vouchertakenfrom <> 19"
            DebitClearingUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DebitClearingUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function TermDepositUnAuthoVouchers(ByVal BranchID As Integer) As Integer

        Try
            Dim sQuery As String

            sQuery = "select count(*) as Vouchers " & "from authotrnlist where branchcode = " & BranchID
            ' Unlike the cash and clearing counts, this one has no type limit. It selects by
            ' source instead, with vouchertakenfrom strictly between 50 and 100 (51 to 99 for
            ' whole numbers), across crdr 1, 2, 4 and 5.
            sQuery = sQuery & " and crdr in (1,2,4,5) " & _
                     " and (tdbatchnumber <> 0 and tdbatchnumber is not null)" & _
                     " and (vouchertakenfrom > 50 and vouchertakenfrom < 100)"
            TermDepositUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "TermDepositUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function TransferUnAuthoVouchers(ByVal BranchID As Integer) As Integer
        Try
            Dim sQuery As String
            Dim udtdBankParameter As Solroza.Banking.CBS.CBSData.dBankParameters

            ' A fresh dBankParameters instance is read only for its AllowInCompleteTransferBatch
            ' setting and is released right after.
            udtdBankParameter = New Solroza.Banking.CBS.CBSData.dBankParameters

            sQuery = "select count(distinct scrollid) as Vouchers" & " from authotrnlist where branchcode = " & BranchID
            ' Each scrollid becomes one group, and batches listed in TrfBatchInComplete are left
            ' out. The result set therefore has one row per remaining scroll, and each row holds 1
            ' for a non-null scrollid.
            sQuery = sQuery & " and crdr in (3,6)" & " and ScrollID NOT IN (SELECT TrfBatchId FROM TrfBatchInComplete)" & " group by scrollid "
            ' When incomplete batches are not allowed, a scroll needs more than one row to be
            ' counted. Example: scroll 10 with two rows and scroll 11 with one row give 1 here,
            ' and 2 when the setting is True.
            If udtdBankParameter.AllowInCompleteTransferBatch = False Then
                sQuery = sQuery & " having count(scrollid) > 1 "
            End If
            udtdBankParameter = Nothing
            ' mRowCount is True because the first cell of a grouped row only says 1. Counting the
            ' rows instead gives the number of scrolls.
            TransferUnAuthoVouchers = GetRecordCount(sQuery, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransferUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts authorised daily transactions with no supervisor set (NULL or 0), a status of 0 or
    ''' NULL, and a voucher type other than Interest. Rows with crdr 1 and 4 always qualify. Rows
    ''' with crdr 3 and 6 qualify only with vouchertakenfrom 13, and only when the transaction code
    ''' differs from the branch code or the currency differs from the account's.
    ''' </summary>
    Private Function ValidTrnUnMarkSprVouchers(ByVal BranchID As Integer) As Integer
        'for adding of supervisor column
        Try
            Dim sQuery As String

            ' The two branches build the same query and differ only in the null-handling function:
            ' nvl for Oracle and IsNull otherwise.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                sQuery = _
                       "select count(*) as Vouchers " & _
                       " from accounts a, dailytransactions d" & _
                       " left outer join Users u on u.code=d.operator " & _
                       " where d.Acno = a.Acno And d.AcType = a.AcType " & _
                       " and (d.crdr in (1,4) or (d.crdr in (3,6) and vouchertakenfrom=13 and" & _
                       " (d.transactioncode <> d.branchcode or d.currencycode <> a.currencycode))) " & _
                       " and d.authorised=1 and nvl(d.status,0)=0" & _
                       " and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & _
                       " and (d.supervisor is null or d.supervisor = 0)"
                ' The branch filter is on transactioncode, not branchcode, so a row counts for
                ' BranchID when its transactioncode matches, whatever its branchcode holds.
                sQuery = sQuery & " And d.transactioncode =" & BranchID
            Else
                sQuery = _
                    "select count(*) as Vouchers  " & _
                    " from accounts a, dailytransactions d" & _
                    " left outer join Users u on u.code=d.operator " & _
                    " where d.Acno = a.Acno And d.AcType = a.AcType " & _
                    " and (d.crdr in (1,4) or (d.crdr in (3,6) and vouchertakenfrom=13 and" & _
                    " (d.transactioncode <> d.branchcode or d.currencycode <> a.currencycode)))" & _
                    " and d.authorised=1 and IsNull(d.status,0)=0" & _
                    " and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & _
                    " and (d.supervisor is null or d.supervisor = 0)"
                sQuery = sQuery & "  and d.transactioncode =" & BranchID
            End If
            ValidTrnUnMarkSprVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidTrnUnMarkSprVouchers", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts accounts rows of the branch with processover=1. The authorised flag must be 1 for
    ''' AT_PROCESSOVER_ACCOUNTS and 2 for AT_CLOSE_ACCOUNTS; no other iAcType value sets a query.
    ''' </summary>
    Public Function AccountsUnAuthoVouchers(ByVal BranchID As Integer, ByVal iAcType As Enums.EnumClass.AuthoIDEnum) As Integer

        Try
            Dim sQuery As String = ""

            If iAcType = Enums.EnumClass.AuthoIDEnum.AT_PROCESSOVER_ACCOUNTS Then
                sQuery = "select count(*) from accounts where authorised=1 and processover=1 and branchcode=" & BranchID
            ElseIf iAcType = Enums.EnumClass.AuthoIDEnum.AT_CLOSE_ACCOUNTS Then
                sQuery = "select count(*) from accounts where authorised=2 and processover=1 and branchcode=" & BranchID
            End If
            AccountsUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AccountsUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts customer rows of the branch by authorised flag: 1 for AT_UN_FREEZE_CUSTOMER and 2 for
    ''' AT_Freeze_Customer. No other iCstType value sets a query.
    ''' </summary>
    Public Function CustomersUnAuthoVouchers(ByVal BranchID As Integer, _
                                                ByVal iCstType As Enums.EnumClass.AuthoIDEnum) As Integer

        Try
            Dim sQuery As String = ""

            If iCstType = Enums.EnumClass.AuthoIDEnum.AT_UN_FREEZE_CUSTOMER Then
                sQuery = "select count(*) from customer where authorised=1 and branchcode=" & BranchID
            ElseIf iCstType = Enums.EnumClass.AuthoIDEnum.AT_Freeze_Customer Then
                sQuery = "select count(*) from customer where authorised=2 and branchcode=" & BranchID
            End If
            CustomersUnAuthoVouchers = GetRecordCount(sQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustomersUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Routes the count to one of two data objects according to iChqBkTp; any value other than the
    ''' two cases returns the default 0.
    ''' </summary>
    Private Function ChequeBookUnAuthoVouchers(ByVal BranchID As Integer, ByVal iChqBkTp As Enums.EnumClass.AuthoIDEnum) As Integer
        ' Both objects are created before the Select Case, whichever branch runs, and both
        ' references are cleared in Finally.
        Dim udtdChequeBook As New dChequeBook
        Dim udtdCustomerInwardChqTrn As New dCustomerInwardChqTrn

        Try
            Select Case iChqBkTp
                Case Enums.EnumClass.AuthoIDEnum.chequebookIssue
                    ChequeBookUnAuthoVouchers = udtdChequeBook.GetUnAuthorisedListForDayEnd(BranchID, iChqBkTp)

                Case Enums.EnumClass.AuthoIDEnum.AL_INWARD_CLEARING_STOP_CHEQUE
                    ' This class takes only the branch, not the type value.
                    ChequeBookUnAuthoVouchers = udtdCustomerInwardChqTrn.GetUnAuthorisedListForDayEnd(BranchID)
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChequeBookUnAuthoVouchers", gModuleName, True)
        Finally
            udtdChequeBook = Nothing
            udtdCustomerInwardChqTrn = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Like the other delegating counters, this one creates a new data object per call. It returns
    ''' whatever that object's GetUnAuthorisedListForDayEnd gives for the branch and type, passing
    ''' iSp_RvTp through unchanged.
    ''' </summary>
    Private Function StopPaymentUnAuthoVouchers(ByVal BranchID As Integer, _
                                                ByVal iSp_RvTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdStopPayment As dStopPayment

        Try
            udtdStopPayment = New dStopPayment
            StopPaymentUnAuthoVouchers = udtdStopPayment.GetUnAuthorisedListForDayEnd(BranchID, iSp_RvTp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "StopPaymentUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function LimitAddCorrUnAuthoVouchers(ByVal BranchID As Integer, _
                                                 ByVal iELmtTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtLimitAcc As dLimitAccount

        Try
            udtLimitAcc = New dLimitAccount
            ' The limit object does the counting for the branch and iELmtTp.
            LimitAddCorrUnAuthoVouchers = udtLimitAcc.GetUnAuthorisedListForDayEnd(BranchID, iELmtTp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LimitAddCorrUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function LienNotingCancelUnAuthoVouchers(ByVal BranchID As Integer, _
                                                 ByVal iELienTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtLien As dLien

        Try
            udtLien = New dLien
            ' The lien object does the counting for the branch and iELienTp.
            LienNotingCancelUnAuthoVouchers = udtLien.GetUnAuthorisedListForDayEnd(BranchID, iELienTp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LienNotingCancelUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function StandingInstrUnAuthoVouchers(ByVal BranchID As Integer, _
                                                  ByVal iSITp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdStdInstruction As dStandingInstruction

        Try
            udtdStdInstruction = New dStandingInstruction
            ' The standing-instruction object does the counting for the branch and iSITp.
            StandingInstrUnAuthoVouchers = udtdStdInstruction.GetUnAuthorisedListForDayEnd(BranchID, iSITp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "StandingInstrUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function CashierTrnUnAuthoVouchers(ByVal BranchID As Integer) As Integer
        Dim udtdCshierTrn As dCashierTransactions

        Try
            udtdCshierTrn = New dCashierTransactions
            ' Takes only the branch, with no type value.
            CashierTrnUnAuthoVouchers = udtdCshierTrn.GetUnAuthorisedListForDayEnd(BranchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CashierTrnUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function OCCBookingPurchUnAuthoVouchers(ByVal BranchID As Integer, ByVal iBillsTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdocc As docc

        Try
            udtdocc = New docc
            ' The GetUnAuthoList methods used by these bill counters take the type first and the
            ' branch second, the reverse of this method's parameters.
            OCCBookingPurchUnAuthoVouchers = udtdocc.GetUnAuthoList(iBillsTp, BranchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OCCBookingPurchUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function OBCBkPurchDiscUnAuthoVouchers(ByVal BranchID As Integer, ByVal iBillsTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdocc As dobc

        Try
            udtdocc = New dobc
            OBCBkPurchDiscUnAuthoVouchers = udtdocc.GetUnAuthoList(iBillsTp, BranchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OBCBkPurchDiscUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function OCCOBCReceiveUnAuthoVouchers(ByVal BranchID As Integer, ByVal iBillsTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdOCCOBCReceive As dOCCOBCReceive

        Try
            udtdOCCOBCReceive = New dOCCOBCReceive
            OCCOBCReceiveUnAuthoVouchers = udtdOCCOBCReceive.GetUnAuthoList(iBillsTp, BranchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OCCOBCReceiveUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function ICCBkgCancelUnAuthoVouchers(ByVal BranchID As Integer, ByVal iBillsTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim mCount As Integer
        Dim udtdICC As dICC

        Try
            udtdICC = New dICC
            ' The count is held in mCount and then returned; the instance is released in Finally.
            mCount = udtdICC.GetUnAuthoList(iBillsTp, BranchID)

            ICCBkgCancelUnAuthoVouchers = mCount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ICCBkgCancelUnAuthoVouchers", gModuleName, True)
        Finally
            udtdICC = Nothing
        End Try

    End Function

    Private Function IBCBkgCancelRcvUnAuthoVouchers(ByVal BranchID As Integer, ByVal iBillsTp As Enums.EnumClass.AuthoIDEnum) As Integer
        Dim udtdIBC As dIBC

        Try
            udtdIBC = New dIBC
            IBCBkgCancelRcvUnAuthoVouchers = udtdIBC.GetUnAuthoList(iBillsTp, BranchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IBCBkgCancelRcvUnAuthoVouchers", gModuleName, True)
        End Try

    End Function

    Private Function ICCIBCRemitUnAuthoVouchers(ByVal BranchID As Integer) As Integer
        Dim mCount As Integer
        Dim udtdICCRemittance As dICCRemittance

        Try
            udtdICCRemittance = New dICCRemittance
            ' The remittance lookup takes only the branch.
            mCount = udtdICCRemittance.GetUnAuthoList(BranchID)

            ICCIBCRemitUnAuthoVouchers = mCount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ICCIBCRemitUnAuthoVouchers", gModuleName, True)
        Finally
            udtdICCRemittance = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills two tables for the caller through ByRef: rsTotCrDr with per-currency voucher counts
    ''' and amounts, and rsOpCashCrDr with per-currency opening cash and sums split by crdr. Returns
    ''' True once both are filled. Failures are rethrown, so False is never returned.
    ''' </summary>
    Public Function GetCurrencyWiseEODTotals(ByVal pBranchId As Integer, _
                                             ByRef rsTotCrDr As DataTable, _
                                             ByRef rsOpCashCrDr As DataTable) As Boolean

        Dim dtTemp As New DataTable
        Dim sBrach As String
        Dim sBrach1 As String
        Dim mQuery As String

        Try
            sBrach = ""
            sBrach1 = ""

            ' A positive branch other than 9999 adds the filters; 0, negative values and 9999
            ' leave both strings empty, so every subquery covers all branches. sBrach filters
            ' dailytransactions rows, and sBrach1 filters the accounts rows holding opening
            ' balances.
            If pBranchId > 0 And pBranchId <> 9999 Then
                sBrach = " and d.branchcode=" & pBranchId
                sBrach1 = " and a2.branchcode=" & pBranchId
            End If

            ' The Oracle text uses nvl and compares currency codes through UPPER on both sides, so
            ' differences in case still match. The other text uses IsNull and compares the codes
            ' as stored.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Returns one row per currencycode found in accounttype. Four correlated
                ' subqueries count and sum authorised, non-Interest, non-zero rows with type above
                ' 0 and below 26, taking crdr 1 to 3 as credits and 4 to 6 as debits. Example: 3
                ' credits totalling 500 and 2 debits totalling 200 give crdrvch 5 and crdrdiffamt
                ' 300. crdrtotalv and crdrtotalamt are literal constants on every row.
                mQuery = "select ab.currencycode,ab.crvch,ab.cramt,ab.dramt,ab.drvch," & _
                         "ab.crvch+ab.drvch as crdrvch,(cramt-dramt) as crdrdiffamt from " & _
                         "(select a.currencycode,(select nvl(count(d.amount),0) from dailytransactions d,accounts a1 " & _
                         "where d.acno=a1.acno and d.actype=a1.actype and UPPER(a1.currencycode)=UPPER(a.currencycode) and d.crdr in (1,2,3) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                         "d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and " & _
                         " d.authorised=1 " & sBrach & ")  as crvch,(select nvl(sum(d.amount),0) from dailytransactions d,accounts a1 " & _
                         "where d.acno=a1.acno and d.actype=a1.actype and UPPER(a1.currencycode)=UPPER(a.currencycode) and d.crdr in (1,2,3) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                         "nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 " & _
                         sBrach & ") as cramt,(select nvl(count(d.amount),0) from dailytransactions d,accounts a1 " & _
                         "where d.acno=a1.acno and d.actype=a1.actype and UPPER(a1.currencycode)=UPPER(a.currencycode) and d.crdr in (4,5,6) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                         "d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and " & _
                         " d.authorised=1 " & sBrach & ")  as drvch,(select nvl(sum(d.amount),0) from dailytransactions d,accounts a1 " & _
                         "where d.acno=a1.acno and d.actype=a1.actype and UPPER(a1.currencycode)=UPPER(a.currencycode) and d.crdr in (4,5,6) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                         "nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 " & _
                         sBrach & ") as dramt,0 as crdrtotalv,0.2525 as crdrtotalamt from accounttype a group by currencycode)ab"
            Else
                mQuery = "select ab.currencycode,ab.crvch,ab.cramt,ab.dramt,ab.drvch," & _
                        "ab.crvch+ab.drvch as crdrvch,(cramt-dramt) as crdrdiffamt from " & _
                        "(select a.currencycode,(select isnull(count(d.amount),0) from dailytransactions d,accounts a1 " & _
                        "where d.acno=a1.acno and d.actype=a1.actype and a1.currencycode=a.currencycode and d.crdr in (1,2,3) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                        "d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and " & _
                        " d.authorised=1 " & sBrach & ")  as crvch,(select isnull(sum(d.amount),0) from dailytransactions d,accounts a1 " & _
                        "where d.acno=a1.acno and d.actype=a1.actype and a1.currencycode=a.currencycode and d.crdr in (1,2,3) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                        "IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 " & _
                        sBrach & ") as cramt,(select isnull(count(d.amount),0) from dailytransactions d,accounts a1 " & _
                        "where d.acno=a1.acno and d.actype=a1.actype and a1.currencycode=a.currencycode and d.crdr in (4,5,6) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                        "d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and " & _
                        " d.authorised=1 " & sBrach & ")  as drvch,(select isnull(sum(d.amount),0) from dailytransactions d,accounts a1 " & _
                        "where d.acno=a1.acno and d.actype=a1.actype and a1.currencycode=a.currencycode and d.crdr in (4,5,6) and d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and " & _
                        "IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 " & _
                        sBrach & ") as dramt, 0 as crdrtotalv,0.2525 as crdrtotalamt from accounttype a group by currencycode)ab"
            End If

            dtTemp = OpenDataTable(mQuery, TableName, True)

            ' Copy gives the caller its own table with schema and rows, so disposing dtTemp later
            ' leaves rsTotCrDr intact.
            rsTotCrDr = dtTemp.Copy

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' For each currency in the currency table, row ind 1 holds opening cash. That is
                ' the summed openingbalance of accounts whose acno is the glaccountnumber of
                ' accounttype code 1 in that currency. The row also holds the crdr 1, 2 and 3 sums
                ' in crdrcash, crdrclrg and crdrtrfr. Rows with fritransindicator 1 or more are
                ' left out, with NULL counting as 0, and only the crdr 1 sum excludes Interest
                ' vouchers.
                mQuery = "select 1 as ind,c.code as curr,nvl((select nvl(sum(a2.openingbalance),0) from " & _
                         "accounttype a1,accounts a2 where a1.code=1 and UPPER(a1.currencycode)=UPPER(c.code) and a1.glaccountnumber=a2.acno" & _
                         sBrach1 & "),0) opcash,(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 " & _
                         "And d.Status = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & _
                         sBrach & ") crdrcash,(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 And d.Authorised = 1 " & _
                         "And nvl(d.Status,0) = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & _
                         sBrach & ") crdrclrg,(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1 " & _
                         "And d.Status = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & _
                         sBrach & ") crdrtrfr "
                mQuery = mQuery & " from currency c "
                ' UNION ALL appends the second set of rows without a duplicate check; ind already
                ' keeps the two rows of a currency apart.
                mQuery = mQuery & " UNION ALL "
                ' Row ind 2 reuses the same column names for the crdr 4, 5 and 6 sums, with opcash
                ' fixed at 0. Only the crdr 4 sum excludes Interest vouchers.
                mQuery = mQuery & "select 2 as ind,c.code as curr,0 as opcash,(select nvl(sum(d.amount),0) as " & _
                "amount from dailytransactions d,accounts a Where d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 4 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & sBrach & " ) crdrcash , " & _
                "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 5 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & sBrach & " ) crdrclrg, " & _
                "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 6 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code) " & _
                sBrach & ") crdrtrfr"
                mQuery = mQuery & " from currency c "
                ' Sorting by curr then ind puts each currency's ind 1 row directly before its ind
                ' 2 row.
                mQuery = mQuery & " order by curr,ind"
            Else
                ' Same two-row layout as the Oracle text, written with alias=expression column
                ' syntax and IsNull, and comparing currency codes without UPPER.
                mQuery = "select 1 as ind,c.code as curr, opcash=isnull((select isnull(sum(a2.openingbalance),0) from " & _
                         "accounttype a1,accounts a2 where a1.code=1 and a1.currencycode=c.code and a1.glaccountnumber=a2.acno" & _
                         sBrach1 & "),0), crdrcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 " & _
                         "And d.Status = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & _
                         sBrach & "), crdrclrg=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 And d.Authorised = 1 " & _
                         "And IsNull(d.Status,0) = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & _
                         sBrach & "), crdrtrfr=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         "Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1 " & _
                         "And d.Status = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & _
                         sBrach & ")"
                mQuery = mQuery & " from currency c "
                mQuery = mQuery & " UNION ALL "
                mQuery = mQuery & "select 2 as ind,c.code as curr, 0 as opcash, crdrcash=(select isnull(sum(d.amount),0) as " & _
                "amount from dailytransactions d,accounts a Where d.vouchertype<>" & Enums.EnumClass.VoucherTypesEnum.Interest & " and d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 4 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & sBrach & " ), " & _
                "crdrclrg=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 5 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & sBrach & " ), " & _
                "crdrtrfr=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And " & _
                "d.CrDr = 6 And d.Authorised = 1 And d.Status = 0 and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " & _
                sBrach & ")"
                mQuery = mQuery & " from currency c "
                mQuery = mQuery & " order by curr,ind"
            End If

            dtTemp = Nothing
            dtTemp = New DataTable
            ' The second result replaces dtTemp and is copied out below, for the same reason as
            ' the first.
            dtTemp = OpenDataTable(mQuery, TableName, True)

            rsOpCashCrDr = dtTemp.Copy

            ' Reached only after both tables have been copied out to the caller.
            GetCurrencyWiseEODTotals = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyWiseEODTotals", gModuleName, True)
        Finally
            ' Disposes whatever table dtTemp holds last, on success or failure. The copies handed
            ' to the caller are separate objects.
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
        End Try

    End Function

End Class
