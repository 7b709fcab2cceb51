' Reads and updates rows of the TrnCashInTransit table and adds rows to CashInTransitAlert. Rows
' are keyed by auto number and transaction date, together with either the originating branchcode
' or the remitting rembrcode. Each method builds its SQL text by concatenation, runs it through
' the inherited OpenDataTable or ExecuteQuery helpers, and rethrows any failure wrapped by
' LANVOVEXError with a method label and gModuleName. The columns sendtobranch, recdbybranch,
' sendtogateway and status decide which list a row appears in. The listing methods pick rows by
' those columns, and MarkRecdByBranch, UpdateGatewayStatus and MarkStatus are the methods that
' change them.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dTrnCashInTransit : Inherits DataCommon

    ''' <summary>
    ''' Passed as the module name to every LANVOVEXError call in this class, so a wrapped error
    ''' names the class it came from.
    ''' </summary>
    Const gModuleName As String = "dTrnCashInTransit"

    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, _
                              ByVal pBranchCode As Integer, _
                              Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQL As String

        Try
            ' When the caller supplies sQuery, that text is run as given and the three key
            ' parameters are ignored. Otherwise one row is selected by auto, trndate and
            ' branchcode, with the columns listed by GetFieldNames.
            If IsNothing(sQuery) Then
                sSQL = "Select " & GetFieldNames("TrnCashInTransit") & _
                        " from TrnCashInTransit where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
            Else
                sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, "TrnCashInTransit", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves whatever row changes the caller made in rs through the inherited UpdateDataTable. No
    ''' Auto values are assigned here before saving.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Marks one row, keyed by auto, originating branchcode and trndate, as received by the branch.
    ''' When pblnUpdateStatus is True it also sets status to 1, so the row no longer matches the
    ''' status 0 or null filter of the lists below.
    ''' </summary>
    Public Function MarkRecdByBranch(ByVal pOrgAutoNo As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, _
                                     ByVal pCrAmount As Decimal, ByVal pblnUpdateStatus As Boolean) As Boolean
        Dim sSQL As String
        Try
            sSQL = "update trncashintransit set recdbybranch=1 "
            If pblnUpdateStatus Then
                sSQL = "update trncashintransit set recdbybranch=1,status=1 "
            End If
            sSQL = sSQL & " where auto=" & pOrgAutoNo & " and branchcode=" & pBranchCode & _
                            " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
            ExecuteQuery(sSQL, True, 180)
            ' Returns True once the update has run, whatever number of rows it touched; a failure
            ' only surfaces as the rethrown exception.
            MarkRecdByBranch = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "MarkRecdByBranch", gModuleName, True)
        End Try
    End Function

    Public Function GetListForRecdMarkingByBranch(ByVal pAcno As Double, ByVal pRemBranchCode As Integer, ByVal pTrnDate As Date, _
                                                  ByVal pCurrencyCode As String, ByVal pInd As Short, ByVal pSendToGateway As Boolean, ByVal pTrnAmount As Decimal) As DataTable
        Dim sSQL As String
        Try
            ' Only pending rows qualify: status 0 or null, sent to the branch, not yet received
            ' and not sent to the gateway. The accounts and branchmaster joins supply the account
            ' name and the remitting branch name.
            sSQL = "select p.auto,p.trndate,p.branchcode,p.rembrcode,b.name as rembrname,p.acno,a.name,p.crdr,p.amount," & _
                    " p.beneficiaryname,p.referencenumber,p.vouchertype,p.vouchertakenfrom,p.scrollid,p.tdbatchnumber,p.refdailyautono," & _
                    "p.CurrencyCode , p.currencyamount, p.currencyrate, p.refcashierauto" & _
                    " from trncashintransit p,accounts a,branchmaster b where p.acno=a.acno " & _
                    "and p.rembrcode=b.code and (" & GetIsNullForSQL() & "(p.status,0)=0 or p.status is null) " & _
                    "and p.sendtobranch=1 and (p.recdbybranch=0 or p.recdbybranch is null) and (p.sendtogateway=0 or p.sendtogateway is null)"


            ' With no account number, the filter falls back to the glpl accounts operated by
            ' pRemBranchCode with accountnature 35. If pRemBranchCode is also 0, the subquery
            ' looks for OperatedByBranchCode=0.
            If pAcno > 0 Then
                sSQL = sSQL & " and p.acno=" & pAcno
            Else
                sSQL = sSQL & " and p.Acno in (select Acno from glpl where OperatedByBranchCode=" & pRemBranchCode & " and accountnature=" & 35 & ")"
            End If


            ' pRemBranchCode is matched against p.branchcode, the same value the glpl subquery
            ' above uses for OperatedByBranchCode.
            If pRemBranchCode > 0 Then
                sSQL = sSQL & " and p.branchcode=" & pRemBranchCode
            End If
            ' Quotes are doubled so the currency code stays one SQL string literal. A blank or
            ' all-space code adds no filter.
            If Trim(pCurrencyCode) <> "" Then
                sSQL = sSQL & " and p.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
            End If
            ' A date that IsDateNull treats as null leaves the date open, so rows of every date
            ' are returned, oldest first by the order by clause.
            If Not IsDateNull(pTrnDate) Then
                sSQL = sSQL & " and p.trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
            End If
            ' The amount must match exactly; zero or a negative amount means any amount.
            If pTrnAmount > 0 Then
                sSQL = sSQL & " and p.amount=" & pTrnAmount
            End If

            sSQL = sSQL & " order by p.trndate"

            GetListForRecdMarkingByBranch = OpenDataTable(sSQL, "TrnCashInTransitList", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListForRecdMarkingByBranch", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Flags rows keyed by auto, trndate and remitting rembrcode as sent to the gateway. pInd 1
    ''' resets status to 0 and records the cancelling entry's auto and date. pInd 2 sets
    ''' sendtogateway, and with pUpdateStatusFlag it also sets status 1 and refdailydate. Any other
    ''' pInd runs no update but still returns True.
    ''' </summary>
    Public Function UpdateGatewayStatus(ByVal pInd As Short, ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, _
                                        ByVal pCancelAuto As Integer, ByVal pCancelDate As Date, _
                                        ByVal pUpdateStatusFlag As Boolean) As Boolean
        Dim dt As DataTable, sSQL As String
        Dim mWorkingDate As Date
        Try
            ' The branch working date is read first because the pInd 2 status update writes it
            ' into refdailydate. If no branch row is found, mWorkingDate keeps the default Date
            ' value.
            sSQL = "select workingdate from branchmaster where code=" & pBranchCode
            dt = OpenDataTable(sSQL, "BranchMaster", True)
            If dt.Rows.Count > 0 Then
                mWorkingDate = dt.Rows.Item(0).Item("WorkingDate")
            End If
            If pInd = 1 Then
                sSQL = "update trncashintransit set  status=0,sendtogateway=1,cancelrefauto=" & pCancelAuto & _
                       ",cancelrefdate='" & GetDateStringForSQL(pCancelDate, False) & _
                       "' where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                       "' and rembrcode=" & pBranchCode
                ExecuteQuery(sSQL, True, 180)
            ElseIf pInd = 2 Then
                sSQL = "update trncashintransit set sendtogateway=1 where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                       "' and rembrcode=" & pBranchCode
                If pUpdateStatusFlag = True Then
                    sSQL = "update trncashintransit set refdailydate='" & GetDateStringForSQL(mWorkingDate, False) & "', status=1,sendtogateway=1 where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                         "' and rembrcode=" & pBranchCode
                End If
                ExecuteQuery(sSQL, True, 180)

                ' The row named by pCancelAuto and pCancelDate, under the same rembrcode, gets the
                ' same update as the original row. A pCancelAuto of 0 or less skips it.
                If pCancelAuto > 0 Then
                    sSQL = "update trncashintransit set sendtogateway=1 where auto=" & pCancelAuto & " and trndate='" & GetDateStringForSQL(pCancelDate, False) & _
                           "' and rembrcode=" & pBranchCode
                    If pUpdateStatusFlag = True Then
                        sSQL = "update trncashintransit set refdailydate='" & GetDateStringForSQL(mWorkingDate, False) & "', status=1,sendtogateway=1 where auto=" & pCancelAuto & " and trndate='" & GetDateStringForSQL(pCancelDate, False) & _
                               "' and rembrcode=" & pBranchCode
                    End If
                    ExecuteQuery(sSQL, True, 180)
                End If
            End If

            UpdateGatewayStatus = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateGatewayStatus", gModuleName, True)
        End Try
    End Function


    Public Function GetDayEndListForCancelSQUAREOFF(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim sSQL As String
        Try
            ' Returns every row of every branch that is still at status 0 or null and has been
            ' sent to the gateway, ordered by branchcode. The correlated subquery fetches the
            ' account of the row named by cancelrefauto and cancelrefdate, looked up with this
            ' row's rembrcode as its branchcode, as RemBrGateWayAcno. That column is null when no
            ' such row exists.
            sSQL = "select (select p1.acno from trncashintransit p1 where p1.auto=p.cancelrefauto and p1.trndate=p.cancelrefdate and p1.branchcode=p.rembrcode) RemBrGateWayAcno, " & _
                   " p.* from trncashintransit p where (" & GetIsNullForSQL() & "(p.status,0)=0) and p.sendtogateway=1 order by p.branchcode "
            GetDayEndListForCancelSQUAREOFF = OpenDataTable(sSQL, "PendingList", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetDayEndListForCancelSQUAREOFF", gModuleName, True)
        End Try
    End Function

    Public Function GetListToCancellEntries(ByVal pInd As Short, ByVal pBranchCode As Integer, ByVal pAcno As Double, _
                                            ByVal pAmount As Decimal, ByVal pTrnDate As Date, ByVal pCrDr As Short, _
                                            ByVal pSendToGateway As Boolean) As DataTable
        Dim sSQL As String
        Try
            sSQL = "select p.auto,p.trndate,p.branchcode,p.rembrcode,b.name as rembrname,p.acno,a.name,p.crdr,p.amount," & _
                   "p.beneficiaryname,p.referencenumber,p.vouchertype,p.vouchertakenfrom,p.scrollid,p.tdbatchnumber,p.refdailyautono," & _
                   "p.refdailydate,p.currencycode,p.currencyamount,p.currencyrate,p.cancelrefauto,p.cancelrefdate" & _
                   ",p.refcashierauto " & _
                   " from trncashintransit p,accounts a,branchmaster b where p.acno=a.acno " & _
                   "and p.rembrcode=b.code "

            ' pInd chooses whether pBranchCode matches rembrcode (1) or branchcode (2). Any other
            ' pInd, a code of 0 or less, or 9999 leaves the branch open. Example: pInd 2 with
            ' pBranchCode 12 appends " and p.branchcode=12".
            If pBranchCode > 0 And pBranchCode <> 9999 Then '9999-All branches
                If pInd = 1 Then
                    sSQL = sSQL & " and p.rembrcode=" & pBranchCode
                ElseIf pInd = 2 Then
                    sSQL = sSQL & " and p.branchcode=" & pBranchCode
                End If
            End If

            If pAcno > 0 Then
                sSQL = sSQL & " and p.acno=" & pAcno
            End If
            If pAmount > 0 Then
                sSQL = sSQL & " and p.amount=" & pAmount
            End If

            ' Only open, unreceived rows qualify. pSendToGateway then picks either rows already
            ' sent to the gateway or rows not yet sent, so the two settings return disjoint sets.
            sSQL = sSQL & " and (p.status is null or p.status=0) and (p.recdbybranch=0 or p.recdbybranch is null)"
            If pSendToGateway Then
                sSQL = sSQL & " and p.sendtogateway=1"
            Else
                sSQL = sSQL & " and (p.sendtogateway=0 or p.sendtogateway is null)"
            End If

            sSQL = sSQL & " order by p.auto"

            GetListToCancellEntries = OpenDataTable(sSQL, "CancelList", True)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListToCancelEntries", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status to pStatus on one row matched by auto and trndate. Indicator 1 matches the
    ''' branch against the originating branchcode, and any other value matches it against the
    ''' remitting rembrcode.
    ''' </summary>
    Public Function MarkStatus(ByVal pOrgAutoNo As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, _
                                ByVal pStatus As Short, ByVal Indicator As Short) As Boolean
        Dim sSQL As String
        Try
            If Indicator = 1 Then
                sSQL = "update trncashintransit set status=" & pStatus & " where auto=" & pOrgAutoNo & " and branchcode=" & pBranchCode & _
                       " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"

            Else
                sSQL = "update trncashintransit set status=" & pStatus & " where auto=" & pOrgAutoNo & " and rembrcode=" & pBranchCode & _
                           " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
            End If

            ExecuteQuery(sSQL, True, 180)
            MarkStatus = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "MarkStatus", gModuleName, True)
        End Try
    End Function

    ' Inserts data into the CashInTransitAlert table
    Public Function InsertCashInTransitAlert(ByVal branchCode As Integer, ByVal acno As Long, ByVal cashierTranScrollId As Long, _
                                              ByVal dailyAuto As Long, ByVal trnType As Short, ByVal cashInAmt As Double, _
                                              ByVal transactionLimit As Double, ByVal insuranceLimit As Double, _
                                              ByVal excessCashInAmt As Double, ByVal opr As Integer, ByVal currency As String, _
                                               ByVal mWorkingDate As Object) As Boolean
        Dim sSQL As String = ""

        Try
            ' Each batch takes an exclusive lock on CashInTransitAlert before reading max(auto)+1,
            ' so two concurrent inserts cannot compute the same Auto. An empty table starts at 1.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "declare Auto int; begin lock table CashInTransitAlert in exclusive mode; "
                sSQL = sSQL & " select nvl(max(auto),0) + 1 into Auto from CashInTransitAlert; "
                ' The VALUES list is positional, so its order must follow the column order of
                ' CashInTransitAlert.
                sSQL = sSQL & "insert into CashInTransitAlert values(Auto," & branchCode & "," & acno & _
                        "," & trnType & "," & cashInAmt & "," & transactionLimit & "," & insuranceLimit & ","
                ' Oracle stamps the alert with the database server's sysdate. The other branch
                ' sends the client clock formatted as MM/dd/yyyy HH:mm:ss.
                sSQL = sSQL & excessCashInAmt & ",sysdate," & opr & ",'" & Replace(currency, "'", "''") & "'," & cashierTranScrollId & "," & _
                        dailyAuto & ",'" & GetDateStringForSQL(mWorkingDate, False) & "' ); end;"
            Else
                sSQL = "declare @Auto as bigint; begin tran;"
                sSQL = sSQL & " select @Auto=isnull(max(auto),0) + 1 from CashInTransitAlert with (tablockx, holdlock); "
                sSQL = sSQL & "insert into CashInTransitAlert values(@Auto," & branchCode & "," & acno & _
                        "," & trnType & "," & cashInAmt & "," & transactionLimit & "," & insuranceLimit & ","
                sSQL = sSQL & excessCashInAmt & ",'" & Date.Now.ToString("MM/dd/yyyy HH:mm:ss") & "'," & opr & ",'" & Replace(currency, "'", "''") & "'," & cashierTranScrollId & "," & _
                        dailyAuto & ",'" & GetDateStringForSQL(mWorkingDate, False) & "' ); commit tran;"
            End If

            ' Returns True only when ExecuteQuery reports a count above zero. An error is rethrown
            ' rather than returned as False.
            If ExecuteQuery((sSQL), True, 180) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertCashInTransitAlert", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByCashierAuto(ByVal pCashierAutoNo As Integer, ByVal pTrnDate As Date, ByVal pRemBrCode As Integer) As DataTable
        Dim sSQL As String
        Try
            ' Finds the transit rows tied to a cashier entry by RefCashierAuto, trndate and
            ' remitting RemBrcode.
            sSQL = "Select " & GetFieldNames("TrnCashInTransit") & _
                               " from TrnCashInTransit where RefCashierAuto=" & pCashierAutoNo & _
                               " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and RemBrcode=" & pRemBrCode
            GetRecordByCashierAuto = OpenDataTable(sSQL, "TrnCashInTransit", True)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

End Class
