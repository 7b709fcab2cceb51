''' <summary>
''' Concrete class for CashierTransactions table.
''' </summary>
Partial Public Class dCashierTransactions
    Inherits DataCommon

    Private Const TableName As String = "CashierTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashierTransactions"

    ''' <summary>
    ''' Counts the cashier vouchers of the branch's working date that still wait for authorisation
    ''' (Authorised = 0), for the day-end check. Returns 0 when there are none.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer) As Integer
        Dim cmd As Common.DbCommand = Nothing
        Try
            Dim lWorkingDate As Date = CDate(GetWorkingDate(lgBranchId))
            Dim mark As String = If(DBType = EnumClass.DataBaseTypeEnum.ORACLE, ":", "@")
            cmd = GetDataCommand("select count(*) from " & TableName & " where BranchCode = " & mark & "BranchCode" & _
                                 " and TrnDate = " & mark & "TrnDate and Authorised = 0")
            cmd.Parameters.Add(GetDBParameter(cmd, mark & "BranchCode", System.Data.DbType.Int32, lgBranchId))
            cmd.Parameters.Add(GetDBParameter(cmd, mark & "TrnDate", System.Data.DbType.DateTime, lWorkingDate))
            Dim lCount As Object = cmd.ExecuteScalar()
            If lCount Is Nothing OrElse IsDBNull(lCount) Then Return 0
            Return CInt(lCount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' One cashier voucher by Auto, TrnDate and BranchCode. Auto 0 gives the empty table a new row
    ''' is added to. pFieldList, when not blank, takes the place of the full field list.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Long, ByVal pTrnDate As Date, ByVal pBranchId As Integer, Optional ByVal pFieldList As String = "") As DataTable
        Try
            Return OpenParamTable("select " & FieldList(pFieldList) & " from " & TableName & " where Auto=@Auto and TrnDate=@TrnDate and BranchCode=@BranchCode", _
                                  New String() {"Auto", "TrnDate", "BranchCode"}, New Object() {pAutoNo, pTrnDate, pBranchId})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Long, ByVal pTrnDate As Date, ByVal pBranchId As Integer, Optional ByVal pFieldList As String = "") As DataTable
        Try
            Return OpenParamTable("select " & FieldList(pFieldList) & " from " & TableName & " where DailyAuto=@DailyAuto and TrnDate=@TrnDate and BranchCode=@BranchCode", _
                                  New String() {"DailyAuto", "TrnDate", "BranchCode"}, New Object() {pDailyAuto, pTrnDate, pBranchId})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the rows of dt. A new row without an Auto takes the next number of its branch and
    ''' date (highest Auto above 0, plus 1).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added AndAlso Val(dr("Auto").ToString()) <= 0 Then
                    dr("Auto") = GetNextCashierAuto(CInt(dr("BranchCode")), CDate(dr("TrnDate")), Nothing, Nothing)
                End If
            Next
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Function GetNextCashierAuto(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal cn As Common.DbConnection, ByVal trn As Common.DbTransaction) As Integer
        Dim cmd As Common.DbCommand = NewCommand("select " & GetIsNullForSQL() & "(max(Auto),0)+1 from " & TableName & " where BranchCode=@BranchCode and TrnDate=@TrnDate and Auto > 0", _
                                                 New String() {"BranchCode", "TrnDate"}, New Object() {pBranchId, pTrnDate}, cn, trn)
        Try
            Return CInt(cmd.ExecuteScalar())
        Finally
            cmd.Dispose()
            If cn Is Nothing Then cnClose()
        End Try
    End Function

    ''' <summary>True when cashier number iCashierNo has any voucher in the branch.</summary>
    Public Function IsTrnExistsInCashierNo(ByVal iBranchId As Integer, ByVal iCashierNo As Integer) As Boolean
        Try
            Dim dt As DataTable = OpenParamTable("select count(*) from " & TableName & " where BranchCode=@BranchCode and CashierNumber=@CashierNumber", _
                                                 New String() {"BranchCode", "CashierNumber"}, New Object() {iBranchId, iCashierNo})
            Return dt.Rows.Count > 0 AndAlso Val(dt.Rows(0).Item(0).ToString()) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnExistsInCashierNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The cashier's vouchers of the branch working date that are not yet deleted (status 9).
    ''' </summary>
    Public Function GetListForDeletion(ByVal lgBranchId As Integer, ByVal lgCashierNo As Integer) As DataTable
        Try
            Return OpenParamTable("select * from " & TableName & " where BranchCode=@BranchCode and TrnDate=@TrnDate and CashierNumber=@CashierNumber and " & _
                                  GetIsNullForSQL() & "(Status,0) <> 9 order by Auto", _
                                  New String() {"BranchCode", "TrnDate", "CashierNumber"}, New Object() {lgBranchId, CDate(GetWorkingDate(lgBranchId)), lgCashierNo})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDeletion", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Vouchers of the branch working date held back for authorisation (Authorised 0, status 0),
    ''' with the Operator of their daily voucher.
    ''' </summary>
    Public Function GetListToAuthoriseDivertedTrn(ByVal pBranchId As Integer) As DataTable
        Try
            Return OpenParamTable("select c.*, d.Operator from " & TableName & " c inner join DailyTransactions d on d.Auto = c.DailyAuto and d.TrnDate = c.TrnDate and d.BranchCode = c.BranchCode" & _
                                  " where c.BranchCode=@BranchCode and c.TrnDate=@TrnDate and c.Authorised = 0 and " & GetIsNullForSQL() & "(c.Status,0) = 0 order by c.Auto", _
                                  New String() {"BranchCode", "TrnDate"}, New Object() {pBranchId, CDate(GetWorkingDate(pBranchId))})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseDivertedTrn", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorised cash vouchers of the branch working date (cash credit or debit, CrDr 1 or 4)
    ''' whose denominations are not yet entered: no denomination flag and no cashier voucher.
    ''' </summary>
    Public Function GetListForOnlyDenominationEntry(ByVal pBranchId As Integer) As DataTable
        Try
            Dim sNull As String = GetIsNullForSQL()
            Return OpenParamTable("select d.Auto, d.TrnDate, d.BranchCode, d.Acno, d.CrDr, d.Amount, d.Particulars, d.CurrencyCode, d.Operator, d.ScrollID from DailyTransactions d" & _
                                  " where d.BranchCode=@BranchCode and d.TrnDate=@TrnDate and d.Authorised = 1 and d.CrDr in (1,4) and " & sNull & "(d.DenominationFlag,0) = 0 and " & _
                                  sNull & "(d.CashierAuto,0) = 0 order by d.Auto", _
                                  New String() {"BranchCode", "TrnDate"}, New Object() {pBranchId, CDate(GetWorkingDate(pBranchId))})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForOnlyDenominationEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorised vouchers of the branch working date sent to cashier pTerminalNo (ToCashierNo)
    ''' that the cashier has not yet marked as received.
    ''' </summary>
    Public Function GetListToMarkAsRecdByCashier(ByVal pTerminalNo As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim sNull As String = GetIsNullForSQL()
            Return OpenParamTable("select * from " & TableName & " where BranchCode=@BranchCode and TrnDate=@TrnDate and ToCashierNo=@ToCashierNo and Authorised = 1 and " & _
                                  sNull & "(RecdByCashier,0) = 0 and " & sNull & "(Status,0) = 0 order by Auto", _
                                  New String() {"BranchCode", "TrnDate", "ToCashierNo"}, New Object() {pBranchId, CDate(GetWorkingDate(pBranchId)), pTerminalNo})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkAsRecdByCashier", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Per teller and currency: the drawer now (cC.., Closingbalance), the notes and amount of the
    ''' voucher pCashierAuto (ctC.., Amount), and the teller GL account with its clear balance, so
    ''' the caller can see whether rejecting the voucher leaves the teller short.
    ''' </summary>
    Public Function GetTellerBalanceAfterRejection(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal pCashierAuto As Integer) As DataTable
        Try
            Return OpenParamTable(TellerBalanceSQL("ct.Auto=@Auto"), New String() {"TrnDate", "BranchCode", "Auto"}, New Object() {vTrnDate, lgBranchId, pCashierAuto})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerBalanceAfterRejection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' As GetTellerBalanceAfterRejection, for the cashier vouchers of daily batch pTDBatchNumber.
    ''' TrnAuthoStat Authorised or UnAuthorised limits the daily vouchers to that state; any other
    ''' value takes all. pTakeAllBranches is not used by the query (its one caller passes False).
    ''' </summary>
    Public Function GetTellerBalanceAfterDeletion(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal pTDBatchNumber As Integer, _
                                                  ByVal TrnAuthoStat As TransactionAuthoriseEnum, ByVal pTakeAllBranches As Boolean) As DataTable
        Try
            Dim sWhere As String = "ct.Auto in (select d.CashierAuto from DailyTransactions d where d.TrnDate=@TrnDate and d.BranchCode=@BranchCode and d.TDBatchNumber=@TDBatchNumber"
            If TrnAuthoStat = TransactionAuthoriseEnum.Authorised Then
                sWhere &= " and d.Authorised = 1"
            ElseIf TrnAuthoStat = TransactionAuthoriseEnum.UnAuthorised Then
                sWhere &= " and d.Authorised = 0"
            End If
            Return OpenParamTable(TellerBalanceSQL(sWhere & ")"), New String() {"TrnDate", "BranchCode", "TDBatchNumber"}, New Object() {vTrnDate, lgBranchId, pTDBatchNumber})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerBalanceAfterDeletion", gModuleName)
        End Try
    End Function

    Private Function TellerBalanceSQL(ByVal pWhere As String) As String
        Dim sNull As String = GetIsNullForSQL()
        Dim sCols As New System.Text.StringBuilder
        For Each sDen As String In New String() {"C10000", "C5000", "C2000", "C1000", "C500", "C250", "C200", "C100", "C50", "C25", "C20", "C10", "C5", "C2", "C1", "Coins", "Coin1", "Coin2", "Coin5", "Coin10"}
            sCols.Append(", max(" & sNull & "(c." & sDen & ",0)) as c" & sDen & ", sum(" & sNull & "(ct." & sDen & ",0)) as ct" & sDen)
        Next
        Return "select u.AlphaCode, c.CurrencyCode, max(" & sNull & "(c.ClosingBalance,0)) as Closingbalance, sum(ct.Amount) as Amount," & _
               " max(" & sNull & "(ca.TellerGLAcno,0)) as TellerGLAcNo, max(" & sNull & "(g.ClearBalance,0)) as Clearbalance" & sCols.ToString() & _
               " from " & TableName & " ct inner join Cashier c on c.Code = ct.CashierNumber and c.BranchCode = ct.BranchCode and c.CurrencyCode = ct.CurrencyCode" & _
               " inner join Users u on u.Code = ct.CashierNumber" & _
               " left outer join CashierAccounts ca on ca.CashierId = ct.CashierNumber and ca.CurrencyCode = ct.CurrencyCode" & _
               " left outer join GLPL g on g.Acno = ca.TellerGLAcno" & _
               " where ct.TrnDate=@TrnDate and ct.BranchCode=@BranchCode and " & pWhere & _
               " group by u.AlphaCode, c.CurrencyCode"
    End Function

    ''' <summary>Marks an acknowledged teller-to-teller voucher authorised.</summary>
    Public Function UpdateAutoirseForTellertoTellerTrf(ByVal pAuto As Long, ByVal pAmount As Decimal, ByVal pTrnDate As Date, ByVal pBranchId As Integer, ByVal pCashierID As Integer) As Boolean
        Try
            Return ExecParam("update " & TableName & " set Authorised = 1 where Auto=@Auto and TrnDate=@TrnDate and BranchCode=@BranchCode and Amount=@Amount and CashierID=@CashierID", _
                             New String() {"Auto", "TrnDate", "BranchCode", "Amount", "CashierID"}, New Object() {pAuto, pTrnDate, pBranchId, pAmount, pCashierID}) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAutoirseForTellertoTellerTrf", gModuleName)
        End Try
    End Function

    ''' <summary>Marks a refused teller-to-teller voucher authorised (acknowledged) with the reject status.</summary>
    Public Function UpdateAutoirseForTellertoTellerTrfForReject(ByVal pAuto As Long, ByVal pAmount As Decimal, ByVal pTrnDate As Date, ByVal pBranchId As Integer, ByVal pCashierID As Integer) As Boolean
        Try
            Return ExecParam("update " & TableName & " set Authorised = 1, Status=@Status where Auto=@Auto and TrnDate=@TrnDate and BranchCode=@BranchCode and Amount=@Amount and CashierID=@CashierID", _
                             New String() {"Status", "Auto", "TrnDate", "BranchCode", "Amount", "CashierID"}, _
                             New Object() {CInt(TransactionStatusEnum.Rejected), pAuto, pTrnDate, pBranchId, pAmount, pCashierID}) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAutoirseForTellertoTellerTrfForReject", gModuleName)
        End Try
    End Function

    ''' <summary>Authorises every voucher of the scroll, and voucher pCashierAuto, on that branch and date.</summary>
    Public Function UpdateAutoirseByScrollId(ByVal pTrnDate As Date, ByVal pScrollID As Long, ByVal pCashierAuto As Long, ByVal pBranchId As Integer) As Boolean
        Try
            Return ExecParam("update " & TableName & " set Authorised = 1 where TrnDate=@TrnDate and BranchCode=@BranchCode and (ScrollID=@ScrollID or Auto=@Auto)", _
                             New String() {"TrnDate", "BranchCode", "ScrollID", "Auto"}, New Object() {pTrnDate, pBranchId, pScrollID, pCashierAuto}) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAutoirseByScrollId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The paying leg (option 12) of the teller-to-teller transfer with this scroll id, on the
    ''' latest date that scroll id has.
    ''' </summary>
    Public Function GetRecordByScrollIdForTellertoTellerRev(ByVal pScrollId As Integer) As DataTable
        Try
            Return OpenParamTable("select * from " & TableName & " where ScrollID=@ScrollID and OptionId = 12 and TrnDate = (select max(TrnDate) from " & TableName & " where ScrollID=@ScrollID)", _
                                  New String() {"ScrollID"}, New Object() {pScrollId})
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScrollIdForTellertoTellerRev", gModuleName)
        End Try
    End Function

    ''' <summary>Voucher data of a teller-to-teller transfer: the voucher with the names of both tellers.</summary>
    Public Function GetTellerToTellerTrfVoucherData(ByVal currCode As String, ByVal userId As String, ByVal dailyAuto As Long) As DataTable
        Try
            Return GetVoucherData(currCode, CInt(Val(userId)), dailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerToTellerTrfVoucherData", gModuleName)
        End Try
    End Function

    ''' <summary>Voucher data of a head cashier receipt/payment: the voucher with the names of both tellers.</summary>
    Public Function GetCashierHCRVoucherData(ByVal tellerCurr As String, ByVal OperatorId As Integer, ByVal dailyAuto As Long) As DataTable
        Try
            Return GetVoucherData(tellerCurr, OperatorId, dailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierHCRVoucherData", gModuleName)
        End Try
    End Function

    Private Function GetVoucherData(ByVal pCurrencyCode As String, ByVal pCashierID As Integer, ByVal pDailyAuto As Long) As DataTable
        Return OpenParamTable("select ct.*, u1.AlphaCode as FromAlphaCode, u1.Name as FromName, u2.AlphaCode as ToAlphaCode, u2.Name as ToName from " & TableName & " ct" & _
                              " left outer join Users u1 on u1.Code = ct.CashierNumber left outer join Users u2 on u2.Code = ct.ToCashierNo" & _
                              " where ct.DailyAuto=@DailyAuto and ct.CashierID=@CashierID and UPPER(ct.CurrencyCode)=@CurrencyCode order by ct.TrnDate desc", _
                              New String() {"DailyAuto", "CashierID", "CurrencyCode"}, New Object() {pDailyAuto, pCashierID, (pCurrencyCode & "").Trim().ToUpper()})
    End Function

    ''' <summary>
    ''' +1 when a voucher adds to the drawer (CrDr 1, or option 5, 6 or 14), -1 when it takes
    ''' from it (CrDr 4, or option 8 or 15), 0 otherwise. The receipt test comes first.
    ''' </summary>
    Public Shared Function CashierDrawerSign(ByVal pCrDr As Integer, ByVal pOptionId As Integer) As Integer
        If pCrDr = 1 OrElse pOptionId = 5 OrElse pOptionId = 6 OrElse pOptionId = 14 Then Return 1
        If pCrDr = 4 OrElse pOptionId = 8 OrElse pOptionId = 15 Then Return -1
        Return 0
    End Function

    Private Function FieldList(ByVal pFieldList As String) As String
        If (pFieldList & "").Trim() = "" Then Return GetFieldNames(TableName)
        Return pFieldList
    End Function

    ''' <summary>
    ''' A command for pSQL whose values go as parameters. pSQL marks them "@Name"; on Oracle the
    ''' marks become ":Name". Without cn the command runs on the class connection.
    ''' </summary>
    Private Function NewCommand(ByVal pSQL As String, ByVal pNames() As String, ByVal pValues() As Object, _
                                Optional ByVal cn As Common.DbConnection = Nothing, Optional ByVal trn As Common.DbTransaction = Nothing) As Common.DbCommand
        Dim mark As String = If(DBType = EnumClass.DataBaseTypeEnum.ORACLE, ":", "@")
        If mark <> "@" Then pSQL = pSQL.Replace("@", mark)
        Dim cmd As Common.DbCommand
        If cn Is Nothing Then
            cmd = GetDataCommand(pSQL)
        Else
            cmd = cn.CreateCommand()
            cmd.CommandText = pSQL
            cmd.Transaction = trn
        End If
        For i As Integer = 0 To pNames.Length - 1
            cmd.Parameters.Add(GetDBParameter(cmd, mark & pNames(i), DbTypeOf(pValues(i)), If(pValues(i), DBNull.Value)))
        Next
        Return cmd
    End Function

    Private Shared Function DbTypeOf(ByVal pValue As Object) As System.Data.DbType
        If TypeOf pValue Is Date Then Return System.Data.DbType.DateTime
        If TypeOf pValue Is String Then Return System.Data.DbType.String
        If TypeOf pValue Is Decimal Then Return System.Data.DbType.Decimal
        If TypeOf pValue Is Double OrElse TypeOf pValue Is Single Then Return System.Data.DbType.Double
        If TypeOf pValue Is Long Then Return System.Data.DbType.Int64
        Return System.Data.DbType.Int32
    End Function

    Private Function OpenParamTable(ByVal pSQL As String, ByVal pNames() As String, ByVal pValues() As Object) As DataTable
        Dim cmd As Common.DbCommand = NewCommand(pSQL, pNames, pValues)
        Dim oAdp As Common.DbDataAdapter
        Dim dt As New DataTable(TableName)
        Try
            If TypeOf cmd Is OracleClient.OracleCommand Then
                oAdp = New OracleClient.OracleDataAdapter(CType(cmd, OracleClient.OracleCommand))
            Else
                oAdp = New SqlClient.SqlDataAdapter(CType(cmd, SqlClient.SqlCommand))
            End If
            oAdp.Fill(dt)
            oAdp.Dispose()
            Return dt
        Finally
            cmd.Dispose()
            cnClose()
        End Try
    End Function

    Private Function ExecParam(ByVal pSQL As String, ByVal pNames() As String, ByVal pValues() As Object, _
                               Optional ByVal cn As Common.DbConnection = Nothing, Optional ByVal trn As Common.DbTransaction = Nothing) As Integer
        Dim cmd As Common.DbCommand = NewCommand(pSQL, pNames, pValues, cn, trn)
        Try
            Return cmd.ExecuteNonQuery()
        Finally
            cmd.Dispose()
            If cn Is Nothing Then cnClose()
        End Try
    End Function

End Class
