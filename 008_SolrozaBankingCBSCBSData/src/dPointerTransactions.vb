' Reads and changes rows of the pointertransactions table using the inherited DataCommon helpers.
' Each SQL statement is built as a string, with GetIsNullForSQL and GetDateStringForSQL covering
' the differences between database dialects. Rows are addressed by auto and trndate together with
' a branch column, which is branchcode or rembrcode depending on the method and its indicator. A
' status column tracks each row's state: the list queries return only rows whose status is null or
' 0, and the update methods move rows to 1, to 9 or to a value the caller gives. The sendtogateway
' flag splits open rows into two separate work lists.
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Data

Public Class dPointerTransactions
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that every wrapped exception rethrown from this class names its
    ''' source.
    ''' </summary>
    Protected Const gModuleName As String = "dPointerTransactions"
    
    ''' <summary>
    ''' Loads one row by the composite key auto, trndate and branchcode. When the caller supplies
    ''' sQuery, that text is run as it is and the three key arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strQuery As String
            If IsNothing(sQuery) Then
                ' The column list comes from dbHelper.GetFieldNames, so the select follows the
                ' table definition. The date is formatted by GetDateStringForSQL and wrapped in
                ' quotes.
                strQuery = "Select " & dbHelper.GetFieldNames("PointerTransactions") & " from PointerTransactions where auto=" & pAuto & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
            Else
                strQuery = sQuery
            End If
            GetRecord = OpenDataTable(strQuery, "PointerTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes every pending change in rs through UpdateDataTable and returns its result. Rows(0) is
    ''' read first, so an empty table throws, and that error is rethrown wrapped.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            If rs.Rows(0).RowState = DataRowState.Added Then
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest referencenumber for the remitting branch plus one. When the branch has
    ''' no rows, the null max falls back to 1 through the isnull function. Example: a max of 41
    ''' returns 42.
    ''' </summary>
    Private Function GetNextReferenceNumber(ByVal pRemBrCode As Integer) As Double
        Try
            Dim stReferenceNumber As String
            Dim nReferenceNumber As Double
            stReferenceNumber = CStr(pRemBrCode) & "0000001"
            Dim strQuery As String
            strQuery = "select " & GetIsNullForSQL() & "(max(referencenumber)+1,1) from pointertransactions where rembrcode=" & pRemBrCode
            nReferenceNumber = CDbl(ExecuteScalar(strQuery, True))
            GetNextReferenceNumber = nReferenceNumber

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextReferenceNumber", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists open rows for square-off. The join to accounts supplies the account name and the join
    ''' to branchmaster supplies the remitting branch name, so a row whose acno or rembrcode has no
    ''' match is not returned.
    ''' </summary>
    Public Function GetListToSquareOFF(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Double, ByVal pTrnDate As Date, ByVal pCrDr As Int16, ByVal pSendToGateway As Boolean) As DataTable
        Try
            Dim strQuery As String
            strQuery = "select p.auto,p.trndate,p.branchcode,p.rembrcode,b.name as rembrname,p.acno,a.name,p.crdr,p.amount,p.beneficiaryname,p.referencenumber,p.vouchertype,p.vouchertakenfrom,p.scrollid,p.tdbatchnumber," & _
            "p.refdailyautono,p.currencycode,p.currencyamount,p.currencyrate  " & _
            "from pointertransactions p,accounts a,branchmaster b where p.acno=a.acno and p.rembrcode=b.code "
            ' A branch code of 0 or less, or exactly 9999, adds no branch filter, so rows from all
            ' branches come back. Example: 12 appends p.branchcode=12.
            If pBranchCode > 0 And pBranchCode <> 9999 Then
                strQuery = strQuery & " and p.branchcode=" & pBranchCode
            End If
            ' A zero or negative acno or amount leaves that filter out. When an amount is given it
            ' must match exactly; it is not used as a minimum.
            If pAcno > 0 Then
                strQuery = strQuery & " and p.acno=" & pAcno
            End If
            If pAmount > 0 Then
                strQuery = strQuery & " and p.amount=" & pAmount
            End If
            If pCrDr = 1 Then
            Else
            End If
            ' Rows closed with status 1 by UpdateCreditAmount or UpdateGatewayStatus, and rows set
            ' to 9 by DeleteTrans, drop out of this list.
            strQuery = strQuery & " and (p.status is null or p.status=0)"
            ' The two lists never overlap: true returns only rows flagged 1, and false returns
            ' rows flagged 0 or null.
            If pSendToGateway Then
                strQuery = strQuery & " and p.sendtogateway=1"
            Else
                strQuery = strQuery & " and (p.sendtogateway=0 or p.sendtogateway is null)"
            End If
            strQuery = strQuery & " order by p.auto"
            GetListToSquareOFF = OpenDataTable(strQuery, "PointerList", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSquareOFF", gModuleName, True)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Adds pCrAmount to the row's running creditamount, closes the row once the total reaches
    ''' amount, and stamps refdailydate with the branch's working date. Example: amount 1000 with
    ''' creditamount 600 and pCrAmount 400 totals 1000, so status becomes 1. With pCrAmount 300 the
    ''' total is 900 and status keeps its old value.
    ''' </summary>
    Public Function UpdateCreditAmount(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pCrAmount As Decimal) As Boolean
        Try
            Dim strQuery As String
            Dim tmpWorkDate As Date
            strQuery = "select workingdate from branchmaster where code=" & pBranchCode
            Dim rsTemp As DataTable
            rsTemp = OpenDataTable(strQuery, "BranchMaster", True)
            ' If the branch is not found, tmpWorkDate keeps the default Date value, and that value
            ' is what gets written into refdailydate.
            If rsTemp.Rows.Count > 0 Then
                tmpWorkDate = CDate(rsTemp.Rows(0)("WorkingDate"))
            End If
            ' In SQL, the CASE reads the old creditamount just as the SET does, so both see the
            ' same sum. The row is closed in this same statement that adds the credit.
            strQuery = "update pointertransactions set refdailydate='" & GetDateStringForSQL(tmpWorkDate, False) & "',creditamount=" & GetIsNullForSQL() & "(creditamount,0) + " & pCrAmount & ",status=case when " & GetIsNullForSQL() & "(creditamount,0) + " & pCrAmount & " >=Amount then 1 else status end where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
            Call ExecuteQuery(strQuery, True, 180)
            UpdateCreditAmount = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCreditAmount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same open-row listing as GetListToSquareOFF, with refdailydate and the cancelrefauto and
    ''' cancelrefdate link columns added. pInd chooses which branch column the branch filter applies
    ''' to.
    ''' </summary>
    Public Function GetListToCancellEntries(ByVal pInd As Int16, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As Date, ByVal pCrDr As Int16, ByVal pSendToGateway As Boolean) As DataTable
        Try
            Dim strQuery As String
            strQuery = "select p.auto,p.trndate,p.branchcode,p.rembrcode,b.name as rembrname,p.acno,a.name,p.crdr,p.amount,p.beneficiaryname,p.referencenumber,p.vouchertype,p.vouchertakenfrom," & _
            "p.scrollid,p.tdbatchnumber,p.refdailyautono,p.refdailydate,p.currencycode,p.currencyamount,p.currencyrate,p.cancelrefauto,p.cancelrefdate " & _
            "from pointertransactions p,accounts a,branchmaster b where p.acno=a.acno and p.rembrcode=b.code "
            If pBranchCode > 0 And pBranchCode <> 9999 Then
                ' pInd 1 filters on the remitting branch (rembrcode) and pInd 2 on branchcode. Any
                ' other value adds no branch filter, even when the branch code is valid.
                If pInd = 1 Then
                    strQuery = strQuery & " and p.rembrcode=" & pBranchCode
                ElseIf pInd = 2 Then
                    strQuery = strQuery & " and p.branchcode=" & pBranchCode
                End If
            End If
            If pAcno > 0 Then
                strQuery = strQuery & " and p.acno=" & pAcno
            End If
            If pAmount > 0 Then
                strQuery = strQuery & " and p.amount=" & pAmount
            End If
            strQuery = strQuery & " and (p.status is null or p.status=0)"
            If pSendToGateway Then
                strQuery = strQuery & " and p.sendtogateway=1"
            Else
                strQuery = strQuery & " and (p.sendtogateway=0 or p.sendtogateway is null)"
            End If
            strQuery = strQuery & " order by p.auto"
            GetListToCancellEntries = OpenDataTable(strQuery, "PointerTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToCancelEntries", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Flags rows with sendtogateway=1, matching them by auto, trndate and rembrcode, so
    ''' pBranchCode must be the remitting branch. pInd 1 reopens the row and records its
    ''' cancellation link. pInd 2 flags the row and, when pCancelAuto is positive, its linked row
    ''' too. Any other pInd runs no update but still returns True.
    ''' </summary>
    Public Function UpdateGatewayStatus(ByVal pInd As Int16, ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pCancelAuto As Integer, ByVal pCancelDate As Date, ByVal pUpdateStatusFlag As Boolean) As Boolean
        Try
            Dim strQuery As String
            Dim tmpWorkDate As Date
            ' The working date is used only on the pInd 2 path that closes rows. If no
            ' branchmaster row matches, it stays at the default Date.
            strQuery = "select workingdate from branchmaster where code=" & pBranchCode
            Dim rsTemp As DataTable
            rsTemp = OpenDataTable(strQuery, "BranchMaster", True)
            If rsTemp.Rows.Count > 0 Then
                tmpWorkDate = CDate(rsTemp.Rows(0)("WorkingDate"))
            End If
            If pInd = 1 Then
                'When an amount is requested for Cancellation(Update the Status as 0 and update the cancelauto and canceldate only)
                strQuery = "update pointertransactions set  status=0,sendtogateway=1,cancelrefauto=" & pCancelAuto & ",cancelrefdate='" & GetDateStringForSQL(pCancelDate, False) & "' where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and rembrcode=" & pBranchCode
                ' With status 0 and sendtogateway 1, the row now matches the selection made by
                ' GetDayEndListForCancelSQUAREOFF.
                Call ExecuteQuery(strQuery, True, 180)
            ElseIf pInd = 2 Then
                'When an amount is canceled(Update the Status as 1 and update the refdailydate as workingdate only)
                strQuery = "update pointertransactions set sendtogateway=1 where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and rembrcode=" & pBranchCode
                ' With pUpdateStatusFlag set, the plain flag update is replaced by one that also
                ' closes the row with status 1 and stamps refdailydate. Without the flag, the row
                ' stays open and flagged, so it still shows in the day-end list.
                If pUpdateStatusFlag = True Then
                    strQuery = "update pointertransactions set refdailydate='" & GetDateStringForSQL(tmpWorkDate, False) & "', status=1,sendtogateway=1 where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and rembrcode=" & pBranchCode
                End If
                Call ExecuteQuery(strQuery, True, 180)
                'Update cancelref entry also
                If pCancelAuto > 0 Then
                    ' The linked row is found by pCancelAuto and pCancelDate under the same
                    ' rembrcode. It gets the same flag-only update or closing update as the main
                    ' row.
                    strQuery = "update pointertransactions set sendtogateway=1 where auto=" & pCancelAuto & " and trndate='" & GetDateStringForSQL(pCancelDate, False) & "' and rembrcode=" & pBranchCode
                    If pUpdateStatusFlag = True Then
                        strQuery = "update pointertransactions set refdailydate='" & GetDateStringForSQL(tmpWorkDate, False) & "', status=1,sendtogateway=1 where auto=" & pCancelAuto & " and trndate='" & GetDateStringForSQL(pCancelDate, False) & "' and rembrcode=" & pBranchCode
                    End If
                    Call ExecuteQuery(strQuery, True, 180)
                End If
            End If
            UpdateGatewayStatus = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGatewayStatus", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the branch's PTRREFNO counter in branchrunningnumbers plus one, and gives 1 when the
    ''' counter is missing or null. Example: a lastrunningno of 57 returns 58. With
    ''' pblnUpdateBrRunNo set, 58 is stored and the next call returns 59. Without it, repeated calls
    ''' return the same number.
    ''' </summary>
    Public Function GetNextBrRunningNo(ByVal pBranchCode As Integer, ByVal pblnUpdateBrRunNo As Boolean) As Double
        Try
            Dim ltempVal As Double = 1
            Dim strTemp As String
            strTemp = "select " & GetIsNullForSQL() & "(max(" & GetIsNullForSQL() & "(lastrunningno,0)),0)+1 from branchrunningnumbers where UPPER(runningnocode)='PTRREFNO' and branchcode=" & pBranchCode
            ltempVal = ExecuteScalar(strTemp, True)
            ' The query already yields at least 1 for a missing or null counter; this line handles
            ' a result of zero.
            If ltempVal = 0 Then ltempVal = 1
            If pblnUpdateBrRunNo = True Then
                ' Only an existing PTRREFNO row is updated. If the branch has no such row, nothing
                ' is stored and every call returns 1. UPPER makes the code match whatever its
                ' case.
                strTemp = "update branchrunningnumbers set lastrunningno=" & ltempVal & " where branchcode=" & pBranchCode & " and UPPER(runningnocode)='PTRREFNO'"
                Call ExecuteQuery(strTemp, True, 180)
            End If
            GetNextBrRunningNo = ltempVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBrRunningNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets status 9 on every row of a batch, matched by trndate, tdbatchnumber and branchcode,
    ''' rather than deleting them. Those rows then fall out of each list query here, because the
    ''' lists read only status null or 0.
    ''' </summary>
    Public Function DeleteTrans(ByVal pRemBrCode As Integer, ByVal pBrCode As Integer, ByVal pTDBatchNumber As Integer, ByVal pTrnDate As Date) As Boolean
        Try
            Dim strQuery As String
            strQuery = "update pointertransactions set status=9 where trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and tdbatchnumber=" & pTDBatchNumber & " and branchcode=" & pBrCode
            Call ExecuteQuery(strQuery, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteTrans", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every open row flagged for the gateway, across all branches and ordered by
    ''' branchcode. Each row carries RemBrGateWayAcno, the acno of the row it links to through
    ''' cancelrefauto and cancelrefdate at the remitting branch; this is null when there is no
    ''' linked row.
    ''' </summary>
    Public Function GetDayEndListForCancelSQUAREOFF(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date) As DataTable
        Try
            Dim strQuery As String
            ' Oracle takes the column alias after the subquery, while the other dialect uses the
            ' name=subquery form. Both versions select the same rows.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = "select (select p1.acno from pointertransactions p1 where p1.auto=p.cancelrefauto and p1.trndate=p.cancelrefdate and p1.branchcode=p.rembrcode) RemBrGateWayAcno,p.* from pointertransactions p where (p.status is null or p.status=0) and p.sendtogateway=1 order by p.branchcode "
            Else
                strQuery = "select RemBrGateWayAcno=(select p1.acno from pointertransactions p1 where p1.auto=p.cancelrefauto and p1.trndate=p.cancelrefdate and p1.branchcode=p.rembrcode),p.* from pointertransactions p where (IsNull(p.status,0)=0 or p.status is null) and p.sendtogateway=1 order by p.branchcode "
            End If
            GetDayEndListForCancelSQUAREOFF = OpenDataTable(strQuery, "PointerTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDayEndListForCancelSQUAREOFF", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists open rows like GetListToSquareOFF, but without the sendtogateway filter and only for
    ''' accounts whose glpl accountnature is 18 or 19, found by joining on acno.
    ''' </summary>
    Public Function GetListToSplitEntries(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As Date) As DataTable
        Try
            Dim strQuery As String
            strQuery = "select p.auto,p.trndate,p.branchcode,p.rembrcode,b.name as rembrname,p.acno,a.name,p.crdr,p.amount,p.beneficiaryname,p.referencenumber,p.vouchertype,p.vouchertakenfrom,p.scrollid,p.tdbatchnumber," & _
            "p.refdailyautono,p.currencycode,p.currencyamount,p.currencyrate from pointertransactions p,accounts a,branchmaster b,glpl g where a.acno=g.acno and p.acno=a.acno and p.rembrcode=b.code and g.accountnature in (18,19) "
            If pBranchCode > 0 And pBranchCode <> 9999 Then
                strQuery = strQuery & " and p.branchcode=" & pBranchCode
            End If
            If pAcno > 0 Then
                strQuery = strQuery & " and p.acno=" & pAcno
            End If
            If pAmount > 0 Then
                strQuery = strQuery & " and p.amount=" & pAmount
            End If
            strQuery = strQuery & " and (p.status is null or p.status=0)"
            strQuery = strQuery & " order by p.auto"
            GetListToSplitEntries = OpenDataTable(strQuery, "PointerTransactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSplitEntries", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest auto below 100100000 plus one, so autos at or above that value never
    ''' move this sequence. An empty range gives 1. Example: a max of 5230 returns 5231.
    ''' </summary>
    Public Function GetNextAutoID() As Integer
        Try
            Dim nNextAuto As Integer
            Dim strQuery As String
            strQuery = "select " & GetIsNullForSQL() & "(max(auto),0)+1 from pointertransactions where auto<100100000"
            nNextAuto = ExecuteScalar(strQuery, True)
            If nNextAuto = 0 Then nNextAuto = 1
            GetNextAutoID = nNextAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoID", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes pStatus to a single row. Indicator 1 matches the branch on branchcode and any other
    ''' value matches on rembrcode, so the same auto and trndate can hit different rows depending on
    ''' the indicator.
    ''' </summary>
    Public Function MarkStatus(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pStatus As Int16, ByVal Indicator As Int16) As Boolean
        Try
            Dim strQuery As String
            If Indicator = 1 Then
                strQuery = "update pointertransactions set status=" & pStatus & "  where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
                Call ExecuteQuery(strQuery, True, 180)
            Else
                strQuery = "update pointertransactions set status=" & pStatus & "  where auto=" & pAutoNo & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and rembrcode=" & pBranchCode
                Call ExecuteQuery(strQuery, True, 180)

            End If
            MarkStatus = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatus", gModuleName, True)
        End Try

    End Function

End Class
