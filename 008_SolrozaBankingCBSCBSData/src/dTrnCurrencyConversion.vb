''' <summary>
''' Stores currency-conversion transactions per branch and tracks whether each has been paid out; it
''' also adjusts settlement fields on auction entries in TrnAuctionEntry. InsertUpdateRecord saves a
''' conversion and gives a new one its number from GetNextAutoID, which counts separately for each
''' branch. GetListForPayment and GetListForOthCurrencyPayment list unpaid conversions into a target
''' currency. UpdatePaymentStatus_Done marks one conversion paid along with the paying cashier
''' entry, and UpdatePaymentStatus_Revers clears the flag for every conversion of that cashier entry
''' on that date. The auction methods set or clear settauthorised and add to or subtract from
''' settamount1 or settamount2, depending on the settlement type.
''' </summary>
Public Class dTrnCurrencyConversion
    Inherits DataCommon

    Private Const gModuleName As String = "dTrnCurrencyConversion"

    ''' <summary>
    ''' When sQuery is Nothing, the row is looked up by auto and branch, selecting the column list
    ''' that dbHelper.GetFieldNames gives for the table. Any other value is used as the whole query
    ''' text.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strsql As String
            If IsNothing(sQuery) Then
                strsql = "Select " & dbHelper.GetFieldNames("TrnCurrencyConversion") & " from TrnCurrencyConversion where auto=" & pAuto & _
                      " and branchcode=" & pBranchCode
            Else
                strsql = sQuery
            End If
            Return OpenDataTable(strsql, "TrnCurrencyConversion", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the conversions paid under one payment cashier entry on a given date in a branch. The
    ''' date becomes a quoted SQL literal through GetDateStringForSQL.
    ''' </summary>
    Public Function GetRecordByPaymentCashierAuto(ByVal pPaymentCashierAuto As Long, ByVal pTrnDate As Date, _
                                         ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strsql As String

            strsql = "Select " & dbHelper.GetFieldNames("TrnCurrencyConversion") & " from TrnCurrencyConversion where PaymentCashierAuto=" & pPaymentCashierAuto & _
                     " and TrnDate ='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
            Return OpenDataTable(strsql, "TrnCurrencyConversion", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPaymentCashierAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as the payment version, matching on the receipt cashier entry instead.
    ''' </summary>
    Public Function GetRecordByReceiptCashierAuto(ByVal pReceiptCashierAuto As Long, ByVal pTrnDate As Date, _
                                         ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strsql As String

            strsql = "Select " & dbHelper.GetFieldNames("TrnCurrencyConversion") & " from TrnCurrencyConversion where ReceiptCashierAuto=" & pReceiptCashierAuto & _
                     " and TrnDate ='" & GetDateStringForSQL(pTrnDate, False) & "' and branchcode=" & pBranchCode
            Return OpenDataTable(strsql, "TrnCurrencyConversion", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByReceiptCashierAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Only the first row is examined. If it is new, it receives the next auto number for
            ' its own branch before saving, so auto is unique within a branch; a row already
            ' stored keeps its auto.
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0).Item("auto") = GetNextAutoID(rs.Rows(0).Item("BranchCode"))
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the largest auto in the branch. The null-replacement function turns a
    ''' branch with no rows into 0, so its first number is 1, while a branch whose maximum is 41
    ''' gets 42.
    ''' </summary>
    Public Function GetNextAutoID(ByVal pBranchID As Integer) As Integer
        Try
            Dim strSql As String
            Dim lngAutoNo As Long
            strSql = "select " & GetIsNullForSQL() & "(max(auto),0)+ 1 as newvalue from trncurrencyconversion where branchcode = " & pBranchID
            lngAutoNo = Val(ExecuteScalar(strSql, True) & "")
            ' A null or non-numeric scalar reads as 0 through Val, and is raised to 1 here.
            If lngAutoNo = 0 Then lngAutoNo = 1
            Return lngAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoID", gModuleName, True)
        End Try
    End Function

    Public Function UpdatePaymentStatus_Done(ByVal pBranchCode As Integer, ByVal pAutoNo As Integer, _
                                   ByVal pTrnDate As Date, ByVal pPaymentCashierAuto As Integer) As Boolean
        Try
            Dim strSql As String
            ' The row is identified by branch, date and auto together. Besides setting the paid
            ' flag, the statement records which payment cashier entry paid it.
            strSql = "update trncurrencyconversion set paymentdone=1,paymentcashierauto=" & pPaymentCashierAuto _
                    & " where branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(pTrnDate, False) _
                    & "' and auto=" & pAutoNo
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function

    Public Function UpdatePaymentStatus_Revers(ByVal pBranchCode As Integer, _
                                   ByVal pTrnDate As Date, ByVal pPaymentCashierAuto As Integer) As Boolean
        Try
            Dim strSql As String
            ' Reversal matches on cashier entry rather than auto, so every conversion in that
            ' branch and date paid under pPaymentCashierAuto goes back to unpaid. The stored
            ' paymentcashierauto is left as it was.
            strSql = "update trncurrencyconversion set paymentdone=0 where branchcode=" & pBranchCode _
                   & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and paymentcashierauto= " & pPaymentCashierAuto
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function

    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Try
            Dim sSql As String
            ' Keeps conversions into the requested currency that are unpaid (paymentdone null or
            ' 0) and not other-currency rows, joining users for the operator's alphacode. The
            ' currency is uppercased on both sides and its single quotes are doubled so it stays
            ' inside the literal. The subquery keeps only conversions whose tdbatchnumber, on the
            ' same date and branch, has at least one daily transaction with status 0, authorised 1
            ' and no delete flag.
            sSql = "select t.auto,t.amount,t.currencycode,t.currencyamount,t.currencyrate,t.tocurrencycode," & _
                   "t.tocurrencyrate,t.convertrate,t.convertamount,t.decimalamount,t.particulars,t.receiptcashierauto," & _
                   "t.entrynode,t.operator,u.alphacode,t.CableConvertAmount,t.DiffExchangeAmount,t.BidderNo,t.LicenseNumber " & _
                   " from trncurrencyconversion t,users u where t.operator=u.code" & _
                   " and t.branchcode=" & pBranchCode & " and UPPER(t.tocurrencycode)='" & Replace(UCase(pCurrencyCode), "'", "''") & "' and" & _
                   " (t.paymentdone is null or t.paymentdone = 0) and (t.isothercurrency is null or t.isothercurrency=0)" & _
                   " and " & GetIsNullForSQL() & "((select count(*) from dailytransactions d where d.tdbatchnumber=t.tdbatchnumber" & _
                   " and d.trndate=t.trndate" & _
                   " and d.branchcode=t.branchcode and d.status = 0 and d.authorised=1 and " & GetIsNullForSQL() & "(d.deleteflag,0)=0),0)" & _
                   " > 0 order by t.auto"
            Return OpenDataTable(sSql, "PaymentList", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName, True)
        End Try
    End Function

    Public Function GetListForOthCurrencyPayment(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Try
            Dim sSql As String
            ' Joins trnothercurrencydetails on date, branch and receipt cashier entry, and returns
            ' that detail's auto and currency as othcurrauto and othcurrency. Unlike
            ' GetListForPayment, it has no isothercurrency filter and no daily-transaction check.
            ' A conversion with several matching detail rows appears once per match.
            sSql = "select t.auto,t.amount,t.currencycode,t.currencyamount,t.currencyrate,t.tocurrencycode," & _
                   "t.tocurrencyrate,t.convertrate,t.convertamount,t.decimalamount,t.particulars,t.receiptcashierauto," & _
                   "t.entrynode,t.operator,u.alphacode,t1.auto as othcurrauto,t1.currencycode as othcurrency from trncurrencyconversion t,users u,trnothercurrencydetails t1" & _
                   " where t.Operator = u.Code And t.TrnDate = t1.TrnDate And t.BranchCode = t1.BranchCode and t.receiptcashierauto=t1.receiptcashierauto and t.branchcode=" & pBranchCode & " and UPPER(t.tocurrencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' and" & _
                   " (t.paymentdone is null or t.paymentdone = 0) order by t.auto"
            Return OpenDataTable(sSql, "CurrencyPaymentList", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForOthCurrencyPayment", gModuleName, True)
        End Try
    End Function

    Function UpdateauctionSettlement(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, _
                                     ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Try
            Dim strSql As String
            ' Sets settauthorised to 1. For type 1 or 2 it also adds decSettleAmt to settamount1
            ' or settamount2, treating a null amount as 0; any other type only sets the flag. For
            ' example, settamount2 of 500 with type 2 and 250 becomes 750.
            strSql = "update TrnAuctionEntry set settauthorised=1"
            If bytSetlleType = 1 Then
                strSql = strSql & ",settamount1 = " & GetIsNullForSQL() & "(settamount1,0) + " & decSettleAmt
            ElseIf bytSetlleType = 2 Then
                strSql = strSql & ",settamount2 = " & GetIsNullForSQL() & "(settamount2,0) + " & decSettleAmt
            End If
            ' The auction entry is matched on auto, auction number and auction date together.
            strSql = strSql & " where auto=" & intAuctionAuto & " and auctionnumber=" & intAuctionNumber & _
                            " and auctiondate='" & GetDateStringForSQL(dtAuctiondate, False) & "'"
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function
    Function UpdateauctionSettlementforPass(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, _
                                   ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Try
            Dim strSql As String
            ' Resets settauthorised to 0 on the matching entry and leaves both settlement amounts
            ' as they are.
            strSql = "update TrnAuctionEntry set settauthorised=0"
            strSql = strSql & " where auto=" & intAuctionAuto & " and auctionnumber=" & intAuctionNumber & _
                            " and auctiondate='" & GetDateStringForSQL(dtAuctiondate, False) & "'"
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function
    Function UpdateauctionSettlementforReject(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, _
                                   ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Try
            Dim strSql As String
            ' Clears the flag and subtracts decSettleAmt from the column chosen by the type. After
            ' UpdateauctionSettlement with the same arguments, a non-null amount returns to its
            ' earlier value: 500 + 250 - 250 = 500.
            strSql = "update TrnAuctionEntry set settauthorised=0"
            If bytSetlleType = 1 Then
                strSql = strSql & ",settamount1 = " & GetIsNullForSQL() & "(settamount1,0) - " & decSettleAmt
            ElseIf bytSetlleType = 2 Then
                strSql = strSql & ",settamount2 = " & GetIsNullForSQL() & "(settamount2,0) - " & decSettleAmt
            End If
            strSql = strSql & " where auto=" & intAuctionAuto & " and auctionnumber=" & intAuctionNumber & _
                            " and auctiondate='" & GetDateStringForSQL(dtAuctiondate, False) & "'"
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function
    Function UpdateauctionSettlementforDirectPass(ByVal intAuctionAuto As Integer, ByVal dtAuctiondate As Date, _
                                   ByVal intAuctionNumber As Integer, ByVal decSettleAmt As Decimal, ByVal bytSetlleType As Byte) As Boolean
        Try
            Dim strSql As String
            ' Adds the amount the same way as UpdateauctionSettlement, but leaves settauthorised
            ' at 0 instead of 1.
            strSql = "update TrnAuctionEntry set settauthorised=0"
            If bytSetlleType = 1 Then
                strSql = strSql & ",settamount1 = " & GetIsNullForSQL() & "(settamount1,0) + " & decSettleAmt
            ElseIf bytSetlleType = 2 Then
                strSql = strSql & ",settamount2 = " & GetIsNullForSQL() & "(settamount2,0) + " & decSettleAmt
            End If
            strSql = strSql & " where auto=" & intAuctionAuto & " and auctionnumber=" & intAuctionNumber & _
                            " and auctiondate='" & GetDateStringForSQL(dtAuctiondate, False) & "'"
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentStatus_Done", gModuleName, True)
        End Try
    End Function
End Class
