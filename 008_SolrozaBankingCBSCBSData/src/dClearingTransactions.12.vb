' Builds and runs SQL over clearing transactions for one branch and date. Most functions select
' authorised, lotted, unlocked rows by voucher kind: loan closing, new FD, new RD, loan
' preclosing, loan subsidy, or salary-due loan payments. Other functions read pending rows for
' authorisation, check for duplicate cheques, read batch and bank codes, stamp premium requests,
' and get the next clearing auto from a stored procedure. Each selector adds optional
' clearing-type and auto-number clauses to a fixed filter before calling OpenDataTable. Every
' auto-number list goes through GetAutoNoList, and errors are rethrown through LANVOVEXError.
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dClearingTransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns loan-closing clearing rows for one branch and date. It differs from the other
    ''' voucher selectors in that it filters on both VoucherTakenFrom and VoucherType and does not
    ''' require FDBookingAuto.
    ''' </summary>
    Public Function GetRsForLCP(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            ' A missing or blank iClgType adds no clearing-type filter. Val reads only the leading
            ' number, so "2,3" yields "ClgType In (2)" and non-numeric text yields 0.
            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sqlWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            ' A missing or blank vrAutoNos adds no auto filter. Otherwise GetAutoNoList rewrites
            ' the list, so "101, '102'" becomes "Auto In (101,102)".
            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            ' Status 2 with Authorised 1, no lock, no credit-multi flag and a positive LotNo
            ' selects rows that are settled and not yet consumed. CDate throws on an unconvertible
            ' vrClgDate, and the date goes in as a quoted literal in SQLDATEFORMAT(False) form.
            sqlStr = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherTakenFrom=" & ClearingTakenFromEnum.LoanClosing & " And VoucherType = " & ClearingVchrTypeEnum.LoanClosing & " And  BranchCode=" & BranchID & " And TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "'" & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForInwardBills", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filters as the loan-closing selector but with the NewFD voucher type and no
    ''' VoucherTakenFrom check. Only rows with FDBookingAuto above zero are returned.
    ''' </summary>
    Public Function GetRsForNewFD(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sqlWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            sqlStr = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType = " & ClearingVchrTypeEnum.NewFD & " And  BranchCode=" & BranchID & " And TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "' and FDBookingAuto > 0 " & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForNewFD", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Matches GetRsForNewFD clause for clause, except that the voucher type is NewRD. It also
    ''' requires FDBookingAuto above zero.
    ''' </summary>
    Public Function GetRsForNewRD(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sqlWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            sqlStr = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType = " & ClearingVchrTypeEnum.NewRD & " And  BranchCode=" & BranchID & " And TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "' and FDBookingAuto > 0 " & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForNewRD", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The voucher type here comes from VoucherTypesEnum, not ClearingVchrTypeEnum. The
    ''' FDBookingAuto above zero condition is kept as in the FD and RD selectors.
    ''' </summary>
    Public Function GetRsForLoanPrecloser(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sqlWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            sqlStr = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType = " & VoucherTypesEnum.vLoanPreclosing & " And  BranchCode=" & BranchID & " And TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "' and FDBookingAuto > 0 " & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLoanPrecloser", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetRsForLoanPrecloser, with VoucherTypesEnum.LoanSubsidy as the voucher type.
    ''' </summary>
    Public Function GetRsForLoanSubsidy(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    sqlWhere = " And ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            sqlStr = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType = " & VoucherTypesEnum.LoanSubsidy & " And  BranchCode=" & BranchID & " And TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "' and FDBookingAuto > 0 " & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLoanSubsidy", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows still awaiting authorisation (status 0, authorised 0) for the given autos,
    ''' date, branch and account. The ByRef arguments are only read, never assigned.
    ''' </summary>
    Public Function GetMultipleSlipClgAutho(ByRef AutoNo As String, ByRef TrnDate As Object, ByRef BranchCode As Integer, ByRef acNo As Long, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            ' When sQuery is supplied it runs as given and every other argument is ignored.
            ' Without it, AutoNo must hold a parseable list, because GetAutoNoList throws on blank
            ' input.
            If IsNothing(sQuery) Then
                sqlStr = dbHelper.GetSelectQuery("clearingtransactions") & " where auto in (" & GetAutoNoList(AutoNo) & ") and trndate='" & GetDateStringForSQL(CDate(TrnDate), False) & "' and branchcode=" & BranchCode & " and acno=" & acNo & " and status=0 and authorised=0 "
            Else
                sqlStr = CStr(sQuery)
            End If
            Return OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultipleSlipClgAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the TD batch number of one daily entry from the monthly transaction table chosen by
    ''' GetTrnMonthTableName for pTrnDate. It returns 0 when no row matches.
    ''' </summary>
    Function GetTDBatchnumberForClgCredit(ByVal pAcno As Double, ByVal pDailyAuto As Integer, ByVal pTrnDate As Object) As Integer
        Try
            Dim sqlStr As String
            Dim TDBatchObj As Object
            Dim TrnTable As String
            TrnTable = GetTrnMonthTableName(CDate(pTrnDate), True)
            ' The vbTab between the auto value and "and" serves as SQL whitespace, so the clause
            ' stays valid.
            sqlStr = "select " & GetIsNullForSQL() & "(tdbatchnumber,0) from " & TrnTable & " where auto = " & pDailyAuto & vbTab & "and  trndate ='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and acno = " & pAcno
            TDBatchObj = ExecuteScalar(sqlStr, True)
            ' No matching row gives Nothing from ExecuteScalar, which maps to 0 like a null
            ' column.
            If IsNothing(TDBatchObj) OrElse IsDBNull(TDBatchObj) Then
                Return 0
            Else
                Return CInt(TDBatchObj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultipleSlipClgAutho", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Looks up the IBB code of the clearing bank whose Code equals pCode. Top 1 guards against
    ''' duplicate codes, and a missing bank returns 0.
    ''' </summary>
    Public Function GetBankIBBCode(ByVal pCode As Integer) As Short
        Try
            Dim scalrObj As Object
            scalrObj = ExecuteScalar("select top 1 " & GetIsNullForSQL() & "(IBBBankCode,0) from ClearingBanks where Code =" & pCode, True)
            If IsNothing(scalrObj) OrElse IsDBNull(scalrObj) Then
                Return 0
            Else
                ' CShort throws on values above 32767, and the error surfaces through
                ' LANVOVEXError.
                Return CShort(scalrObj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSelfBankIBBCode", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts clearing rows that have the same cheque number, bank code, clearing branch
    ''' (clgbranch, not branchcode) and transaction date.
    ''' </summary>
    Public Function IsDuplicateCheque(ByVal chequeNumber As Integer, ByVal bankCode As Integer, ByVal branchCode As Integer, ByVal trnDate As Object) As Boolean
        Dim sqlStr As String = ""
        Try
            sqlStr = "select count(auto) from clearingtransactions  where chequenumber=" & chequeNumber & " and bankcode=" & bankCode & " and clgbranch=" & branchCode & " and trndate='" & GetDateStringForSQL(CDate(trnDate), False) & "'"

            ' The count comes back as Object and is compared late-bound. Any match, including the
            ' row being checked if it is already saved, gives True.
            If ExecuteScalar(sqlStr, True) > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateCheque", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Joins pending clearing rows (status 0, authorised 0) to posted slip-booking lines of one
    ''' batch and branch. The join matches on auto, date, branch and account and adds the payee
    ''' account number. Because errors are rethrown, retTable is always the opened table when the
    ''' function returns.
    ''' </summary>
    Public Function GetSlipBookinClgTranRecords(ByVal BatchAuto As Long, ByVal BranchCode As Integer) As DataTable
        Dim sqlStr As String = ""
        Dim retTable As DataTable = Nothing
        Try
            sqlStr = "select ct.*,csp.PayeeAcNo from clearingtransactions ct  inner join  ClearingSlipBooking csp on ct.auto = csp.clgauto and ct.trndate=csp.trndate   and ct.branchcode= csp.branchcode and ct.acno =csp.acno   and ct.status=0 and ct.authorised=0 and csp.IsPosted=1 and csp.BatchAuto=" & BatchAuto & " AND csp.BranchCode=" & BranchCode
            retTable = OpenDataTable(sqlStr, "ClearingSlipBooking", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookinClgTranRecords", gModuleName, True)
        End Try
        Return retTable
    End Function

    ''' <summary>
    ''' Stamps the clearing date as RecDate on every insurance premium request whose clgauto is in
    ''' the list. An empty or malformed list throws from GetAutoNoList before any update runs.
    ''' </summary>
    Function updatePremiumRec(ByRef vrAutoNos As Object, ByVal vrClgDate As Object) As Boolean
        Dim sqlStr As String
        Try
            sqlStr = "update insurancepremiumrequest set RecDate =' " & GetDateStringForSQL(CDate(vrClgDate), False) & "' where clgauto In (" & GetAutoNoList(vrAutoNos) & ")"
            ExecuteQuery(sqlStr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updatePremiumRec", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns salary-due loan payment records, with key clearing columns, whose clearing entry is
    ''' settled on the given date and branch. Records are linked by RefAuto, RefDate and
    ''' RefBranchCode and limited to ReceivedCrDr 2 and ReceivedInd 1.
    ''' </summary>
    Public Function GetRsForLoanPaymentFromSalaryDue(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim sqlStr As String
            Dim sqlWhere As String
            sqlWhere = ""

            If Not IsNothing(iClgType) Then
                If Trim(iClgType & "") <> "" Then
                    ' The c. prefix is needed because ClgType and Auto could otherwise be
                    ' ambiguous once LoanPaymentFromSalaryDue is joined.
                    sqlWhere = " And c.ClgType In (" & Val(iClgType) & ")"
                End If
            End If

            If Not IsNothing(vrAutoNos) Then
                If Trim(vrAutoNos & "") <> "" Then
                    sqlWhere = sqlWhere & " And c.Auto In (" & GetAutoNoList(vrAutoNos) & ")"
                End If
            End If

            sqlStr = "select l.*,c.ValueAuto,c.Amount,c.EntryNode,c.Operator,c.currencycode,c.ChequeNumber,c.AcNo from ClearingTransactions c, LoanPaymentFromSalaryDue l  where c.trndate=l.RefDate and l.RefAuto=c.Auto and l.ReceivedCrDr=2 and l.ReceivedInd=1 and c.BranchCode=l.RefBranchCode and " & GetIsNullForSQL() & "(c.Status,0)=2 And c.Authorised=1 And (c.LockTrn=0 Or c.LockTrn Is Null) And (c.CreditMultiIndicator=0 Or c.CreditMultiIndicator Is Null) And c.LotNo>0 And  C.BranchCode=" & BranchID & " And C.TrnDate='" & CDate(vrClgDate).ToString(SQLDATEFORMAT(False)) & "' " & sqlWhere
            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLoanPaymentFromSalaryDue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' get the next clg auto based on branch 
    ''' </summary>
    ''' <param name="iBranchId">Branch Id.</param>
    ''' <param name="dTrnDate">Trn Date.</param>
    ''' <returns>Next Clg auto.</returns>
    Public Function GetNextClgAutoBySP(ByVal iBranchId As Integer, ByVal dTrnDate As Date) As Integer
        Dim iNextClgAuto As Integer
        Dim conClearing As Common.DbConnection = Nothing
        Dim cmdClearing As Common.DbCommand
        Try

            ' Opens its own connection for the stored procedure, and the Finally block closes it
            ' whether or not the call succeeds.
            conClearing = cnOpenSP()
            cmdClearing = conClearing.CreateCommand
            cmdClearing.CommandType = CommandType.StoredProcedure
            cmdClearing.CommandText = "VSTL_GetNextClearingAuto"

            Dim i As Int16 = 0
            ' The parameter names carry no @ on Oracle but use @ on SQL Server. Each branch adds a
            ' provider-specific return-value parameter that receives the next auto.
            If DBType = DataBaseTypeEnum.Oracle Then
                cmdClearing.Parameters.Add(GetDBParameter(cmdClearing, "BranchCode", System.Data.DbType.Int32, iBranchId, ParameterDirection.Input))
                cmdClearing.Parameters.Add(GetDBParameter(cmdClearing, "TrnDate", System.Data.DbType.DateTime, dTrnDate, ParameterDirection.Input))
                Dim firstParam As OracleParameter
                firstParam = New OracleParameter
                firstParam.ParameterName = "ReturnValue"
                firstParam.DbType = System.Data.DbType.Int32
                firstParam.Direction = ParameterDirection.ReturnValue
                cmdClearing.Parameters.Add(firstParam)
                cmdClearing.CommandTimeout = 180
                cmdClearing.ExecuteNonQuery()
                ' The value is read only after ExecuteNonQuery. A null return makes CInt
                ' throw, and LANVOVEXError wraps that error.
                iNextClgAuto = CInt(firstParam.Value)
            Else
                cmdClearing.Parameters.Add(GetDBParameter(cmdClearing, "@BranchCode", System.Data.DbType.Int32, iBranchId, ParameterDirection.Input))
                cmdClearing.Parameters.Add(GetDBParameter(cmdClearing, "@TrnDate", System.Data.DbType.DateTime, dTrnDate, ParameterDirection.Input))
                Dim sqlReturnParam As SqlParameter
                sqlReturnParam = New SqlParameter
                sqlReturnParam.ParameterName = "@ReturnValue"
                sqlReturnParam.SqlDbType = SqlDbType.Int
                sqlReturnParam.Direction = ParameterDirection.ReturnValue
                cmdClearing.Parameters.Add(sqlReturnParam)
                cmdClearing.CommandTimeout = 180
                cmdClearing.ExecuteNonQuery()
                iNextClgAuto = CInt(sqlReturnParam.Value)
            End If

            Return iNextClgAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextClgAutoBySP", gModuleName, True)
        Finally
            ' Only an open connection is closed, so a failure inside cnOpenSP, which leaves
            ' conClearing as Nothing, falls through safely.
            If Not IsNothing(conClearing) AndAlso conClearing.State = ConnectionState.Open Then
                conClearing.Close()
            End If
            conClearing = Nothing
            cmdClearing = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Normalises a comma-separated auto-number text into digits-only SQL. Each piece is trimmed of
    ''' spaces, then of single quotes, then parsed as Long and written back in invariant culture.
    ''' </summary>
    Private Function GetAutoNoList(ByVal autoNos As Object) As String
        Dim items As New System.Collections.Generic.List(Of String)
        ' CStr of Nothing or of an empty string yields one empty piece. TryParse rejects that
        ' piece, so an empty list throws instead of producing "In ()".
        For Each part As String In CStr(autoNos).Split(","c)
            Dim autoNo As Long
            ' Any piece that is not a whole number, such as "12;1" or "abc", raises
            ' ArgumentException. Nothing else is passed through to the In clause.
            If Not Long.TryParse(part.Trim().Trim("'"c), autoNo) Then
                Throw New ArgumentException("Invalid auto number list.", "autoNos")
            End If
            items.Add(autoNo.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Example: " 12, '34' ,5" returns "12,34,5", and duplicates are kept as given.
        Return String.Join(",", items.ToArray())
    End Function

End Class
