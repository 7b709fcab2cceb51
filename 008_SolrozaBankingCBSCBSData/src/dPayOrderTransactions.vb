' Data access for pay-order instruments held in PayOrderTransactions. Lookups run by scroll number
' and date, or by branch, account and instrument number. When a direct match finds nothing, the
' instrument lookups query TrnRemitDetails rows with sub-transaction code 'BC' to recover the
' transaction date and then search again. Other methods list instruments for printing, count
' unprinted ones, clear a payment when a transfer is cancelled, and find the issuing branch. Dates
' pass through GetDateStringForSQL, and null substitution uses the function name from
' GetIsNullForSQL.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.Enums
Public Class dPayOrderTransactions
    Inherits DataCommon

    Protected Shadows Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPayOrderTransactions"
    Protected Shadows Const TableName As String = "PayOrderTransactions"

    ''' <summary>
    ''' All three keys must match: the scroll number (Auto), the transaction date and the branch.
    ''' The arguments are ByRef but are only read.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer, ByRef TrnDate As Object, ByRef BranchCode As Integer,
                              Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " From PayOrderTransactions Where Auto=" & AutoNo & _
                 " AND TrnDate='" & GetDateStringForSQL(TrnDate, False) & "' AND BranchCode=" & BranchCode
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordForTrans(ByVal BranchID As Integer, ByVal AcNo As Double, ByVal TrnDate As Object, _
                               ByVal InstrumentNo As Integer, Optional ByRef sQuery As Object = Nothing, Optional ByVal pCheckTrndate As Boolean = True) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                ' A row matches when the branch either issued the instrument (branchcode) or paid
                ' it (PaidByBranch).
                strSQL = "select " & dbHelper.GetFieldNames(TableName) & " from payordertransactions where (PaidByBranch=" & _
                         BranchID & " or branchcode=" & BranchID & ") " & _
                         " and acno=" & AcNo & " and trnDate='" & _
                         GetDateStringForSQL(TrnDate, False) & "' and instrumentnumber=" & InstrumentNo
            Else
                strSQL = sQuery
            End If
            Dim dt As DataTable = OpenDataTable(strSQL, TableName, True)
            ' The fallback looks up the 'BC' remittance entry for the same instrument, branch and
            ' account. The date filter is added only when pCheckTrndate is True, so a caller can
            ' find an instrument whose date it does not know.
            If dt.Rows.Count = 0 Then
                Dim tSQL As String
                tSQL = "select trndate from trnremitdetails where subtrcode='BC' and instrumentnumber=" & InstrumentNo & " and branchcode=" & BranchID

                If pCheckTrndate = True Then
                    tSQL = tSQL & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' "
                End If

                tSQL = tSQL & " and acno=" & AcNo

                Dim edt As DataTable = OpenDataTable(tSQL, TableName, True)
                If edt.Rows.Count = 0 Then
                    ' With no remittance entry, the empty remit result is returned. Its columns
                    ' are those of that query, not of PayOrderTransactions.
                    Return edt
                End If
                ' Only the first remittance row's date is used. A null date becomes "", which
                ' fails IsDate, so the retry then runs without a date filter.
                Dim iTrnDate As Object = IIf(IsDBNull(edt.Rows(0)("TrnDate")), "", edt.Rows(0)("TrnDate"))
                ' The retry matches only the issuing branchcode, not PaidByBranch.
                strSQL = "select " & dbHelper.GetFieldNames(TableName) & " from payordertransactions where branchcode=" & BranchID & " and instrumentnumber=" & InstrumentNo
                strSQL = strSQL & " and acno=" & AcNo
                If IsDate(iTrnDate) Then
                    strSQL = strSQL & " and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'"
                End If
                Return OpenDataTable(strSQL, TableName, True)
            End If

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForTrans", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Joins each pay order to its daily transaction on auto and trndate. Pay orders pass when
    ''' their status is null, 0 or PayOrder and the daily row's status is 0 or null. printdesc comes
    ''' back as an empty column.
    ''' </summary>
    Public Function GetListForPrinting(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal PrintStatus As EnumClass.PrintInstrumentEnum, ByVal pAcno As Double, Optional ByRef FromAutoNo As Object = Nothing, Optional ByRef ToAutoNo As Object = Nothing) As DataTable
        Try
            Dim strSQL As String = "select p.trndate,p.auto,p.favouring,p.amount,p.instrumentnumber,p.printedstatus,'' " & _
            "as printdesc,p.acno,p.alphaseries from payordertransactions p,dailytransactions d " & _
            " where p.auto=d.auto and p.trndate =d.trndate and  (p.status is null or " & GetIsNullForSQL() & _
            "(p.status,0)=0 or p.status=" & EnumClass.TranStatusEnum.PayOrder & ")" & _
                           " and p.branchcode=" & iBranchId & " and " & GetIsNullForSQL() & "(d.status,0) =0  and p.acno=" & pAcno
            ' The "& """ turns a missing BankShortName setting into an empty string before
            ' ToUpper. For one configured bank, the query also picks up instruments dated on the
            ' branch's holidays between its lasttrndate and workingdate, not just vTrnDate.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then
                strSQL = strSQL & " and (p.trndate =  '" & GetDateStringForSQL(vTrnDate, False) & "'" & _
                     " or p.trndate in(select holidaydate from calender c,branchmaster b " & _
                     " where c.branchcode = b.code" & _
                     " and holidaydate between lasttrndate and workingdate and b.code = " & iBranchId & " )) "
            Else
                strSQL = strSQL & _
                        " and p.trndate = '" & GetDateStringForSQL(vTrnDate, False) & "' "
            End If

            ' PrintStatus 0 keeps unprinted rows (null or 0), and 1 keeps printed rows. Any other
            ' value adds no print filter.
            If PrintStatus = 0 Then
                strSQL = strSQL & " and (" & GetIsNullForSQL() & "(printedstatus,0)=0 or printedstatus is null)"
            ElseIf PrintStatus = 1 Then
                strSQL = strSQL & " and " & GetIsNullForSQL() & "(printedstatus,0)=1"
            End If
            Dim intFromNo As Integer, intToNo As Integer
            ' For Islamic banks, a daily row whose crdr is 1 is kept only when its
            ' denominationflag is nonzero.
            If getBankNature() = EnumClass.BankNatureEnum.IslamicBank Then
                strSQL = strSQL & " and (d.crdr <> 1 or (d.crdr = 1 and d.denominationflag <> 0)) "
            End If
            ' Either bound alone selects a single scroll number. For example, FromAutoNo 5 with no
            ' ToAutoNo gives "between 5 and 5", and bounds of 5 and 9 give "between 5 and 9".
            If Not IsNothing(FromAutoNo) Then
                intFromNo = CInt(FromAutoNo)
                If Not IsNothing(ToAutoNo) Then
                    intToNo = CInt(ToAutoNo)
                Else
                    intToNo = CInt(FromAutoNo)
                End If
                strSQL = strSQL & " and p.auto between " & intFromNo & " and " & intToNo
            ElseIf Not IsNothing(ToAutoNo) Then
                intToNo = CInt(ToAutoNo)
                intFromNo = intToNo
                strSQL = strSQL & " and p.auto between " & intFromNo & " and " & intToNo
            End If
            strSQL = strSQL & " order by p.auto"

            Dim dt As DataTable = OpenDataTable(strSQL, TableName, True)
            ' No matching rows yields Nothing rather than an empty table, so callers must test for
            ' Nothing.
            If dt.Rows.Count > 0 Then
                Return dt
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPrinting", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The branch filter also covers every branch whose ParentBranch is pBranchId. pAcno 0 skips
    ''' the account filter, and the default pTrnDate "" fails IsDate and skips the date filter. With
    ''' pIsForPayment, only unpaid rows (Paymentdate null) are kept, narrowed to pTrnAmt when it is
    ''' nonzero.
    ''' </summary>
    Public Function GetRecordByInstrNo(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, Optional ByRef pAcno As Double = 0, Optional ByRef pTrnDate As Object = "", _
                                     Optional ByRef sQuery As Object = Nothing, Optional ByVal pIsForPayment As Boolean = False, Optional ByVal pTrnAmt As Decimal = 0) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "select " & dbHelper.GetFieldNames(TableName) & " from payordertransactions where (BranchCode=" & pBranchId & " OR BranchCode IN(SELECT " & _
                         GetIsNullForSQL() & "(Code,0) FROM BranchMaster WHERE ParentBranch=" & pBranchId & ")) and instrumentnumber=" & pInstrNo
                If pAcno > 0 Then strSQL &= " and acno=" & pAcno
                If IsDate(pTrnDate) Then strSQL &= " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
                If pIsForPayment Then
                    strSQL &= " and Paymentdate is null "
                    If pTrnAmt <> 0 Then
                        strSQL &= " and Amount =" & pTrnAmt
                    End If

                End If
            Else
                strSQL = sQuery
            End If

            Dim dt As DataTable = OpenDataTable(strSQL, TableName, True)

            ' The fallback also runs for a caller-supplied sQuery. It recovers the date from the
            ' 'BC' remittance entry of the same branch group, instrument and optional account,
            ' without any date filter.
            If dt.Rows.Count = 0 Then
                Dim tSQL As String
                tSQL = "select trndate from trnremitdetails where subtrcode='BC' and instrumentnumber=" & pInstrNo & " and (BranchCode=" & pBranchId & " OR BranchCode IN(SELECT " & _
                         GetIsNullForSQL() & "(Code,0) FROM BranchMaster WHERE ParentBranch=" & pBranchId & ")) "
                If pAcno > 0 Then tSQL &= " and acno=" & pAcno
                dt = OpenDataTable(tSQL, TableName, True)

                If dt.Rows.Count = 0 Then
                    Return dt
                End If

                ' The first remittance row's date drives the retry. A null date becomes "", so the
                ' retry has no date filter. The retry also drops the unpaid and amount filters
                ' that pIsForPayment added.
                Dim iTrnDate As Object = IIf(IsDBNull(dt.Rows(0)("TrnDate")), "", dt.Rows(0)("TrnDate"))
                strSQL = "select " & dbHelper.GetFieldNames(TableName) & " from payordertransactions where (BranchCode=" & pBranchId & " OR BranchCode IN(SELECT " & _
                         GetIsNullForSQL() & "(Code,0) FROM BranchMaster WHERE ParentBranch=" & pBranchId & ")) And instrumentnumber = " & pInstrNo
                If pAcno > 0 Then strSQL &= " and acno=" & pAcno
                If IsDate(iTrnDate) Then strSQL &= " and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'"
                Return OpenDataTable(strSQL, TableName, True)

            End If

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByInstrNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pScrollId is matched against Auto on the given working date.
    ''' </summary>
    Public Function GetPayOrderDBC(ByVal pScrollId As Integer, ByVal PworkingDate As Object) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select " & dbHelper.GetFieldNames(TableName) & " from  PayOrderTransactions where Auto =  " & pScrollId & " and trnDate = '" & GetDateStringForSQL(PworkingDate, False) & "'  order by auto"
            Return OpenDataTable(strSQL, "GetPayOrderDBC", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBatchNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns grid rows only for instruments that are already printed, whose 'BC' remittance entry
    ''' matches on auto, branch, account and instrument number. The branch's Printing-type
    ''' RemitBrParameters row for the account must have NoCorrectionAfterPrint 0 or null. An iAmount
    ''' or InstrumentNo of 0 leaves that filter out.
    ''' </summary>
    Public Function GetRecordForTransGrid(ByVal BranchID As Integer, ByVal AcNo As Double, ByVal TrnDate As Object, _
                               ByVal InstrumentNo As Integer, ByVal iAmount As Decimal) As System.Data.DataTable
        Dim strSQL As String
        Try
            strSQL = " Select POD.Auto, POD.AcNo, AM.Name As AccountName, POD.Favouring, POD.Amount " & _
                     " From PayorderTransactions POD, Accounts AM, TrnRemitDetails TRD, RemitBrParameters RP  " & _
                     " Where POD.BranchCode = " & BranchID & " And POD.AcNo = " & AcNo & " And POD.TrnDate='" & _
                     GetDateStringForSQL(TrnDate, False) & "' " & " And POD.AcNo = AM.AcNo And POD.AcNo = RP.AccountCode And TRD.AcNo = AM.AcNo" & _
                     " And TRD.AcNo = RP.AccountCode" & _
                     " And RP.AccountCode = AM.AcNo " & _
                     " And POD.Auto = TRD.Auto And POD.BranchCode = TRD.BranchCode And POD.AcNo = TRD.AcNo" & _
                     " And POD.InstrumentNumber = TRD.InstrumentNumber " & _
                     " And TRD.SubtrCode = 'BC' And POD.BranchCode = RP.BranchCode " & _
                     " And (" & GetIsNullForSQL() & "(POD.PrintedStatus,0) = 1 And " & GetIsNullForSQL() & _
                     "(RP.NoCorrectionAfterPrint,0) = 0) "

            strSQL = strSQL & " And RP.Type = " & RemitBrParameterEnum.Printing

            If iAmount <> 0 Then
                strSQL = strSQL & " And POD.Amount = " & iAmount
            End If

            If InstrumentNo <> 0 Then
                strSQL = strSQL & " And POD.InstrumentNumber = " & InstrumentNo
            End If
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForTrans", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Counts unprinted instruments for one branch and date, using the same pay-order status rule
    ''' as GetListForPrinting but without the daily-transaction join.
    ''' </summary>
    Public Function GetTotalNonPrintedInstrument(ByVal iBranchId As Integer, ByVal vTrnDate As Object) As Integer
        Dim strSQL As String
        Try
            strSQL = "select  Count(*) from payordertransactions" & _
                " where (status is null or " & _
                     GetIsNullForSQL() & "(status,0)=0 or status=" & EnumClass.TranStatusEnum.PayOrder & _
                     ") and branchcode=" & iBranchId & _
                             " and trndate = '" & GetDateStringForSQL(vTrnDate, False) & "' "
            strSQL = strSQL & " and (" & GetIsNullForSQL() & "(printedstatus,0)=0 or printedstatus is null)"
            Dim dt As DataTable = OpenDataTable(strSQL, TableName, True)
            If dt.Rows.Count > 0 Then
                ' A null count is reported as 0. Otherwise the first column of the single result
                ' row is returned as the count.
                If IsDBNull(dt.Rows(0).Item(0)) Then Return 0
                Return dt.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNonPrintedInstrument", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Marks the instrument unpaid again by setting status to 0 and clearing paymentdate. Only rows
    ''' for this account and instrument whose payment date equals dtpaymentDate are affected.
    ''' </summary>
    Public Sub UnPaidPayOrderAtTransferCancel(ByVal dblAcno As Double, ByVal lngInstrumentno As Long, ByVal dtpaymentDate As Date)
        Dim tSQL As String
        Try
            tSQL = "Update payordertransactions set status=0,paymentdate=null where acno =" & dblAcno & " and InstrumentNumber=" & lngInstrumentno & " and PaymentDate ='" & GetDateStringForSQL(dtpaymentDate, False) & "'"
            ExecuteQuery(tSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnPaidPayOrderAtTransferCancel", gModuleName, True)
        End Try
    End Sub
    Public Function GetIssueBranch(ByVal BranchID As Integer, ByVal AcNo As Double, ByVal TrnDate As Object, _
                                 ByVal InstrumentNo As Integer) As Integer
        Try

            Dim retVal As Object
            Dim strSQL As String
            Try
                ' Finds the instrument that BranchID paid on TrnDate and reads the branch that
                ' issued it.
                strSQL = "select branchcode from payordertransactions where trndate ='" & GetDateStringForSQL(TrnDate, False) & "' and paidbybranch= " & BranchID & _
                        " and acno = " & AcNo & " And instrumentnumber = " & InstrumentNo
                retVal = ExecuteScalar(strSQL, True)
                ' No row or a null branchcode yields 0, so 0 means the issuing branch is unknown.
                If IsNothing(retVal) OrElse IsDBNull(retVal) Then Return 0
                Return CInt(retVal)
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetIssueBranch", gModuleName, True)
            End Try
        Finally
        End Try
    End Function


End Class
