' Holds data-layer routines for daily transactions: a guarantee margin lookup, a multi-account
' statement builder, an alert-pool writer that picks up a customer's cell number and email, and a
' check of secured and unsecured loan limits against a customer's share value. Each routine builds
' SQL text by concatenation and changes the syntax for Oracle or SQL Server by testing DBType and
' calling GetIsNullForSQL. The text runs through OpenDataTable, ExecuteQuery or ExecuteScalar. The
' statement builder needs a fixed order of calls on one work table: drop it, create and fill it,
' read it, then drop it again. Errors pass through LANVOVEXError. Three of the routines rethrow,
' while the alert writer returns False and fills poutErrMsg.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration
Partial Public Class dDailytransactions
	Inherits DataCommon

    ''' <summary>
    ''' Returns the margin on an unauthorised guarantee, computed as Amount times Marginpct divided
    ''' by 100 and rounded to 2 places. For example, Amount 250000 and Marginpct 10 give 25000.00.
    ''' Appending "" and calling Val turns a null column into 0, so a null Amount or Marginpct
    ''' yields 0.
    ''' </summary>
    Public Function GetMarginAmountForRefAcno(ByVal pRefAcno As Double) As [Decimal]

        Dim sSql As String = ""
        Dim dt As DataTable
        Try
            ' GetIsNullForSQL supplies the null-replacing function name that is put in front of
            ' each "(column,0)". The rows must have a non-zero status, authorised 0, and the given
            ' reference account number.
            sSql = "Select referenceacno,Amount,Marginpct from guaranteeissue where " & GetIsNullForSQL() & "(Status,0) <> 0 and " & GetIsNullForSQL() & "(authorised,0)=0 and " & GetIsNullForSQL() & _
                   "(referenceacno,0) =" & pRefAcno
            dt = OpenDataTable(sSql, TableName, True)
            ' When several guarantees share the reference, only the first returned row counts.
            ' With no rows the margin is 0.
            If dt.Rows.Count > 0 Then
                Return Math.Round(Val(dt.Rows(0)("Amount") & "") * Val(dt.Rows(0)("Marginpct") & "") / 100, 2)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMarginAmountForRefAcno", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds statement lines for every account from pFromAc to pToAc that is queued in
    ''' TodayStmtPrnAcs. It stages them in a work table named per terminal, reads the table back,
    ''' and drops it. Daily rows join only when pToDate equals pWorkingDate. Monthly rows join
    ''' whenever pToDate is on or before pWorkingDate.
    ''' </summary>
    Public Function GetStatementListForMultipleAcFreqWise(ByVal pBranchCode As Integer, _
    ByVal pWorkingDate As Date, ByVal pFromAc As Long, ByVal pToAc As Long, _
    ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, _
    ByVal pTerminalId As Integer, ByVal pUserId As Integer, Optional ByVal mIsByFreq As Boolean = False) As DataTable

        Dim sTempTable As String
        Dim sAltTable As String = ""
        Dim sSql As String = ""
        Dim sQuery As String = ""
        Dim dt As New DataTable

        Try
            ' Each terminal gets its own work table through the pTerminalId suffix, so parallel
            ' runs do not share rows. On SQL Server the name carries a # prefix.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                sTempTable = "#PartyStmtTemp" & pTerminalId
            Else
                sTempTable = "PartyStmtTemp" & pTerminalId
            End If
            ' Clears any table left by an earlier run on this terminal. Both CREATE TABLE AS on
            ' Oracle and SELECT INTO on SQL Server fail when the target already exists.
            DropTableExist(sTempTable, True)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each row fills exactly one of credit and debit: crdr below 4 puts the amount in
                ' credit and anything above 3 puts it in debit. balance starts from the account's
                ' opening balance. clbal comes from accountmaster, then falls back to glpl, then
                ' to 0.
                sSql = "Create Table " & sTempTable & " as select d.acno as acno,d.trndate as tdate," & _
                "NVL((select name from transactiontype where code=d.type),'') trntype,d.particulars, " & _
                "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode," & _
                "a.name,a.customernumber as custno, a.openingbalance as opbal,NVL(NVL((select NVL(clearbalance,0) from accountmaster" & _
                " where acno=a.acno),(select NVL(clearbalance,0) from glpl where acno=a.acno)),0) clbal, " & _
                "case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount " & _
                "else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                "a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha,d.type " & _
                " from dailytransactions d,accounts a left outer join Customer c on a.customernumber=c.code  " & _
                ",accounttype at,branchmaster br " & _
                "where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                "and d.authorised=1 and NVL(d.status,0)=0 and (d.type<27 or d.type is null) and d.acno between " & pFromAc & " and " & pToAc

                ' Keeps only accounts that are queued in TodayStmtPrnAcs with status 0. It drops
                ' every account that has an IOReturn row whose status is not 9.
                sSql = sSql & " and d.acno in (select acno from TodayStmtPrnAcs where status = 0) " & _
                " and d.acno not in(select Acno from IOReturn where status <> 9) "


            Else
                ' SQL Server puts the INTO clause inside the select and names columns with
                ' alias=expression. The column list and order match the Oracle branch, so the
                ' later UNION ALL with the monthly select lines up.
                sSql = " select d.acno as acno,d.trndate as tdate," & _
        "trntype=isnull((select name from transactiontype where code=d.type),''),d.particulars, " & _
                " d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode," & _
        "a.name,a.customernumber as custno,  a.openingbalance as opbal,clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster" & _
                " where acno=a.acno),(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), " & _
                " credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then " & _
                "amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                " a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha,d.type into " & sTempTable & _
                " from dailytransactions d,accounts a left outer join Customer c on a.customernumber=c.code , accounttype at,branchmaster br " & _
                " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                "and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)  and d.acno between " & pFromAc & " and " & pToAc

                sSql = sSql & " and d.acno in (select acno from TodayStmtPrnAcs where status = 0) " & _
                " and d.acno not in(select Acno from IOReturn where status <> 9) "

            End If
            ' When pCloseInd is 0, accounts with status 9 are left out. Any other value keeps
            ' them.
            If pCloseInd = 0 Then
                sSql = sSql & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If
            ' The branch filter is added only when pFromAc or pToAc is above its literal threshold
            ' and pBranchCode is not 9999. Otherwise rows from every branch are kept.
            If pFromAc > 9999001000000.0 Or pToAc > 999900100000.0 Then
                If pBranchCode <> 9999 Then
                    sSql = sSql & " and d.branchcode=" & pBranchCode
                End If
            End If

            ' A to-date on or before the working date takes rows from monthlytransactions too. These
            ' run from each account's own statementdate up to pToDate.
            If pToDate <= pWorkingDate Then
                ' When pToDate equals pWorkingDate, the monthly select is joined to the daily
                ' query, which already carries the create or INTO. In that case the monthly part
                ' must not create the table itself. When pToDate is earlier, the monthly select
                ' alone creates the table.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    If pToDate = pWorkingDate Then
                    Else
                        sAltTable = "Create Table " & sTempTable & " as"
                    End If
                    ' Monthly rows take opbal and clbal from monthlytransactions rather than from
                    ' the account. The window runs from each account's own statementdate through
                    ' pToDate, both ends included. For example, an account with statementdate on
                    ' day 1 and pToDate on day 15 contributes its rows from days 1 to 15.
                    sAltTable = sAltTable & " Select m.acno as acno,m.trndate as tdate,NVL((select " & _
                    "name from transactiontype where code=m.type),'') trntype,m.particulars, " & _
                    "m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode," & _
                    "a.name,a.customernumber as custno, " & _
                    "m.openingbalance as opbal,m.closingbalance as clbal,case when crdr<4 then" & _
                    " amount else 0 end credit,case when crdr>3 then amount else 0 end debit," & _
                    "NVL(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha ,m.type" & _
                    " from monthlytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                    " where m.branchcode=br.code and  a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 " & _
                    "and NVL(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                    " and m.acno between " & pFromAc & " and " & pToAc & _
                    " and m.trndate between a.statementdate and '" & GetDateStringForSQL(pToDate, False) & "'"
                    If pCloseInd = 0 Then
                        sAltTable = sAltTable & " and nvl(a.status,0)<>9"
                    End If

                    ' Applies the same TodayStmtPrnAcs and IOReturn rules to the monthly rows,
                    ' here through a.acno.
                    sAltTable = sAltTable & " and a.acno in (select acno from TodayStmtPrnAcs where status = 0) " & _
                " and a.acno not in(select Acno from IOReturn where status <> 9) "
                Else
                    ' This is the SQL Server form of the monthly select. The INTO clause has to
                    ' sit between the column list and FROM, so it is inserted conditionally before
                    ' the FROM text is appended.
                    sAltTable = "select m.acno as acno,m.trndate as tdate,trntype=isnull((select" & _
                           " name from transactiontype where code=m.type),''),m.particulars, " & _
                           " m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode," & _
                           "a.name,a.customernumber as custno,  m.openingbalance " & _
                           "as opbal,m.closingbalance as clbal,credit=case when crdr<4 then amount " & _
                           "else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                           " a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.type "
                    If pToDate = pWorkingDate Then
                    Else
                        sAltTable = sAltTable & " into " & sTempTable
                    End If
                    sAltTable = sAltTable & " from monthlytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                                            " where m.branchcode=br.code  and  a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 " & _
                                            "and IsNull(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                                            " and m.acno between " & pFromAc & " and " & pToAc & _
                                            " and m.trndate between a.statementdate and '" & GetDateStringForSQL(pToDate, False) & "'"
                    If pCloseInd = 0 Then
                        sAltTable = sAltTable & " and IsNull(a.status,0)<>9"
                    End If
                    sAltTable = sAltTable & " and a.acno in (select acno from TodayStmtPrnAcs where status = 0) " & _
                " and a.acno not in(select Acno from IOReturn where status <> 9) "
                End If

                ' Repeats the daily branch rule against m.branchcode, so both halves of a union
                ' are filtered the same way.
                If pFromAc > 9999001000000.0 Or pToAc > 999900100000.0 Then
                    If pBranchCode <> 9999 Then
                        sAltTable = sAltTable & " and m.branchcode=" & pBranchCode
                    End If
                End If

            End If
            ' With pToDate equal to the working date, the query is the daily select, then UNION
            ' ALL, then the monthly select. With pToDate earlier, the query is the monthly select
            ' alone.
            If pToDate = pWorkingDate Then
                sQuery = sSql
            End If
            If sAltTable <> "" Then
                If sQuery <> "" Then
                    sQuery = sQuery & " UNION ALL " & sAltTable
                Else
                    sQuery = sAltTable
                End If
            End If
            ' On a union, the ORDER BY applies to the combined result that fills the work table.
            sQuery = sQuery & " order by acno,tdate,recno"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ExecuteQuery(sQuery, False, 180)
            Else
                ExecuteQuery(sQuery, True, 180)
            End If

            ' The read-back orders rows by customer number first, so each customer's accounts come
            ' together, followed by date and record number within each account.
            sQuery = "select * from " & sTempTable & " order by CustNo,acno,tdate,recno"
            dt = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAcFreqWise", g_modName, True)
        Finally
            ' Runs on success and on failure, so the per-terminal table never outlives the call.
            ' sTempTable is set before anything in the Try block can throw.
            If sTempTable.Trim <> "" Then
                DropTableExist(sTempTable, True)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Adds one row to the alert pool for an account's customer. The mobile channel is set when a
    ''' cell number exists, and the email channel when the customer has an email other than "@". It
    ''' returns False with poutReasonInd 1 when no customer is linked. It returns True without
    ''' writing anything when neither channel applies. Otherwise it returns the result of
    ''' dAlerts.InsertUpdateRecord.
    ''' </summary>
    Public Function MarkEntryInAlertPoolForWithoutTrnAmount(ByVal pAcno As Double, _
                                                            ByVal pAmount As Decimal, _
                                                            ByVal pCrDr As Integer, _
                                                            ByVal pTrnDate As Object, _
                                                            ByVal pTerminalId As Long, _
                                                            ByVal pUserID As Integer, _
                                                            ByVal pTrnActualTime As Object, _
                                                            ByVal pBankName As String, _
                                                             ByRef poutErrMsg As String, _
                                                            ByRef poutReasonInd As Integer, _
                                                            ByVal blnIsDepositAccount As Boolean, _
                                                            ByVal pVchType As EnumClass.VoucherTypesEnum, _
                                                            Optional ByVal blnMessage As Boolean = False, _
                                                            Optional ByVal strMessage As String = "") As Boolean
        Dim blnCreateEntry As Boolean
        Dim dt As DataTable = Nothing
        Dim dtAlert As DataTable
        Dim dRow As DataRow
        Dim dblClearBal As Double
        Dim strMobileNumber As String
        Dim iProviderID As Integer
        Dim lCustNo As Long
        Dim sSQL As String
        Dim sCurrencyCode As String
        Dim sBankShortName As String
        Dim dAlert As dAlerts
        Dim dBank As dBankParameters
        Dim sEmaild As String

        Dim iBankNature As Short = getBankNature()

        Try
            poutErrMsg = ""

            ' Non-deposit accounts read clearbalance from accountmaster and exclude basetype 1.
            ' Deposit accounts read depositamount from depositmaster and require basetype 6. The
            ' credit and debit branches here build identical text.
            If Not blnIsDepositAccount Then
                If pCrDr > 3 Then
                    sSQL = "select " & GetIsNullForSQL() & "(am.clearbalance,0),a.customernumber,a.currencycode,cu.EmailID" & _
                                " from accounts a,accountmaster am,accounttype at,Customer cu " & _
                                "where a.customernumber=cu.code and a.acno=am.acno and a.actype=at.code" & _
                                " and a.basetype<>1 and a.currencycode=at.currencycode" & _
                                " and a.acno=" & pAcno & " " & _
                                " and a.customernumber>0 "
                Else
                    sSQL = "select " & GetIsNullForSQL() & "(am.clearbalance,0),a.customernumber,a.currencycode,cu.EmailID" & _
                                " from accounts a,accountmaster am,accounttype at,Customer cu " & _
                                "where a.customernumber=cu.code and a.acno=am.acno and a.actype=at.code" & _
                                " and a.basetype<>1 and a.currencycode=at.currencycode" & _
                                " and a.acno=" & pAcno & " " & _
                                " and a.customernumber>0 "
                End If
            Else
                If pCrDr > 3 Then
                    sSQL = "select " & GetIsNullForSQL() & "(d.depositamount,0),a.customernumber,a.currencycode,cu.EmailID" & _
                                    " from accounts a,depositmaster d,accounttype at,Customer cu " & _
                                    "where a.customernumber=cu.code and a.acno=d.acno and a.actype=at.code" & _
                                    " and a.basetype=6 and a.currencycode=at.currencycode" & _
                                    " and a.acno=" & pAcno & " " & _
                                    " and a.customernumber>0 "
                Else
                    sSQL = "select " & GetIsNullForSQL() & "(d.depositamount,0),a.customernumber,a.currencycode,cu.EmailID" & _
                                    " from accounts a,depositmaster d,accounttype at,Customer cu " & _
                                    "where a.customernumber=cu.code and a.acno=d.acno and a.actype=at.code" & _
                                    " and a.basetype=6 and a.currencycode=at.currencycode" & _
                                    " and a.acno=" & pAcno & " " & _
                                    " and a.customernumber>0 "
                End If
            End If
            dt = OpenDataTable(sSQL, "", True)
            ' Continues only with a row whose customernumber is present and non-zero. A missing
            ' account or a customer number of 0 returns False with reason 1.
            If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 AndAlso Not dt.Rows(0).IsNull("customernumber") AndAlso Not dt.Rows(0).Item("customernumber") = 0 Then
                dblClearBal = dt.Rows(0)(0)
                lCustNo = dt.Rows(0)("customernumber")
                sCurrencyCode = dt.Rows(0)("currencycode") & ""
                ' A null EmailID becomes an empty string through DBNull.ToString, which later
                ' counts as having no email.
                sEmaild = dt.Rows(0)("EmailID").ToString().Trim()
            Else
                poutReasonInd = 1
                poutErrMsg = "customer not found"
                Return False
            End If
            ' Fetches at most one cell number, using rownum < 2 on Oracle and Top 1 on SQL Server.
            ' Numbers that are null or '0', and rows with a provider code of 0 or less, are
            ' skipped.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "Select C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = " & lCustNo & " and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0'" & _
                " and C.ProviderID>0 and rownum < 2"
            Else
                sSQL = "Select Top 1 C.CellNo,C.ProviderId,P.Descr from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and" & _
                " C.CustId = " & lCustNo & " and " & GetIsNullForSQL() & "(C.CellNo,'0')<>'0'" & _
                " and C.ProviderID>0 "
            End If
            dt = OpenDataTable(sSQL, "", True)
            ' ProviderId is read when a cell row exists, either because it has a non-empty number
            ' or because the customer has a usable email. An email of exactly "@" counts as none.
            If (dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not dt.Rows(0).IsNull("CellNo") AndAlso dt.Rows(0).Item("CellNo").ToString() <> "") OrElse _
               ((dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso sEmaild.Length > 0) And Not sEmaild = "@") Then
                iProviderID = Val(dt.Rows(0)("ProviderId") & "")
            End If
            ' Whether the mobile server is enabled decides how dAlerts is constructed, and so
            ' where the alert row is written.
            dBank = New dBankParameters
            blnUseMobileServer = dBank.IsMobileServerEnable()
            dAlert = New dAlerts(blnUseMobileServer)
            ' The table returned here provides the column layout for NewRow. The new row is added
            ' to it only at the end, once a channel has been chosen.
            dtAlert = dAlert.GetRecord(0, Nothing, Nothing)
            dRow = dtAlert.NewRow
            dRow("CustomerNumber") = lCustNo
            dRow("acno") = pAcno
            ' Sets the mobile fields only when a non-empty cell number was found. Otherwise
            ' ProviderID is forced to 0 and MobileAlert is left unset.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not dt.Rows(0).IsNull("CellNo") AndAlso dt.Rows(0).Item("CellNo").ToString() <> "" Then
                strMobileNumber = CStr(dt.Rows(0)("CellNo"))
                dRow("MobileNumber") = strMobileNumber
                dRow("ProviderID") = iProviderID
                dRow("MobileAlert") = 1
                blnCreateEntry = True
            Else
                dRow("ProviderID") = 0
            End If

            dRow("Message") = strMessage
            dRow("Priority") = 1
            dRow("EntryDate") = pTrnDate
            dRow("NodeID") = pTerminalId
            dRow("UserID") = pUserID
            ' The email subject is a leading space, "Alert", the account number and the bank short
            ' name. For example, account 1001 with short name XYZ gives " Alert 1001 XYZ".
            ' AlertBankShortName is used when it is set and non-empty, and BankShortName
            ' otherwise.
            If sEmaild.Length > 0 And Not sEmaild = "@" Then
                dRow("Email") = sEmaild
                dRow("EmailAlert") = 1
                If Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso _
                    ConfigurationManager.AppSettings("AlertBankShortName").ToString().Length > 0 Then
                    sBankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
                Else
                    sBankShortName = ConfigurationManager.AppSettings("BankShortName")
                End If
                dRow("EmailSubject") = " " & "Alert" & " " & pAcno & " " & sBankShortName
                blnCreateEntry = True
            End If
            ' blnCreateEntry becomes True only through the mobile or email branch. With neither,
            ' nothing is written and the call still reports success.
            If blnCreateEntry Then
                dtAlert.Rows.Add(dRow)
                Return dAlert.InsertUpdateRecord(dtAlert)
            Else
                blnCreateEntry = False
                Return True
            End If
        Catch ex As Exception
            ' The wrapped error is not thrown. The caller learns of the failure only through the
            ' False return and the Err.Description appended to poutErrMsg.
            basGen.LANVOVEXError(ex, "MakeEntryInAlertPool", g_modName, True)
            poutErrMsg = poutErrMsg & Err.Description
            Return False
        Finally
            dBank = Nothing
            dAlert = Nothing
            ' dtAlert is still Nothing if the failure happened before GetRecord, so the check
            ' keeps the cleanup from throwing inside Finally.
            If dtAlert IsNot Nothing Then
                dtAlert.Rows.Clear()
                dtAlert.Dispose()
                dtAlert = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a new loan amount fits the customer's share value. It adds the customer's
    ''' existing limits from accounts whose type has IsOpenEndedFD 1 or 2 to the new amount weighted
    ''' by a bank percentage, then compares the total to TotalValueOfShares. iReturnMsg receives the
    ''' reason when the result is False.
    ''' </summary>
    Public Function CheckSecureUnSecureAndCustomerShareLimit(ByVal iAcNo As Long, ByVal iAmount As Decimal, ByVal iWorkingDate As Date, ByVal iCustNo As Long, _
                                                            ByVal iAcType As Short, ByVal iSecureUnSecureType As Short, ByRef iReturnMsg As String) As Boolean
        Dim dBankParam As dBankParameters = New dBankParameters
        Dim bytDPForRenewDate As Boolean
        Dim bytDPForStockRenewalDate As Boolean
        Dim intDPRenewDateLimit As Integer
        Dim StrTemp As String
        Dim SBRenew As StringBuilder
        Dim dTbl As DataTable
        Dim dAvailLimit As Decimal
        Dim decSecureLimit As Decimal, decUnSecureLimit As Decimal
        Dim decTotalSecureLimit As [Decimal]
        Dim dblShareValue As Decimal = 0

        Try
            ' Fills the two renewal flags and the grace period in days. These decide which date
            ' filters go into StrTemp.
            Call dBankParam.GetDPChekingDetails(bytDPForRenewDate, bytDPForStockRenewalDate, intDPRenewDateLimit)
            ' Limits count only when both renewaldate and docrenewaldate are present and, after
            ' adding the grace days, fall on or after the working date. For example, with 30 grace
            ' days, a renewal on day 10 counts up to working day 40.
            If bytDPForRenewDate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrTemp = " and renewaldate is not null  and (RenewalDate + " & intDPRenewDateLimit & ") > ='" & GetDateStringForSQL(iWorkingDate, False) & _
                              "' and docrenewaldate is not null and (DocRenewaldate + " & intDPRenewDateLimit & ") >='" & GetDateStringForSQL(iWorkingDate, False) & "' "
                Else
                    StrTemp = " and renewaldate is not null " & _
                                " and DATEADD(day," & intDPRenewDateLimit & ",RenewalDate)>='" & GetDateStringForSQL(iWorkingDate, False) & _
                                "' and docrenewaldate is not null and DATEADD(day," & intDPRenewDateLimit & ",docrenewaldate)>='" & GetDateStringForSQL(iWorkingDate, False) & "' "
                End If

            End If
            ' StrTemp may still be Nothing here, and VB's & treats Nothing as an empty string. A
            ' stock renewal date must be null, or must be within the grace period with todatint 0.
            If bytDPForStockRenewalDate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrTemp = StrTemp & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & intDPRenewDateLimit & ") >='" & GetDateStringForSQL(iWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                Else
                    StrTemp = StrTemp & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & intDPRenewDateLimit & ",stockrenewaldate)>='" & GetDateStringForSQL(iWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If

            End If

            SBRenew = New StringBuilder
            ' Only the first BankParameters row is read, for SecurePer and UnSecurePer.
            dTbl = OpenDataTable(" Select " & GetIsNullForSQL() & "(SecurePer,0) As SecurePer, " & GetIsNullForSQL() & "(UnSecurePer,0) As UnSecurePer, " & GetIsNullForSQL() & "(CustLimit,0) As CustLimit From BankParameters", "", True)
            ' StrTemp is appended to both limit sums. When the renewal checks are on, expired
            ' limits drop out of the existing totals.
            decSecureLimit = ExecuteScalar(" Select " & GetIsNullForSQL() & "(Sum(Amount),0) As Secure From LimitAccount Where AcNo In (Select AcNo From Accounts A,AccountType B Where A.AcType = B.Code And A.CurrencyCode= B.Currencycode And IsOpenEndedFD = 1 and CustomerNumber = " & iCustNo & " And Status <> 9 ) And " & GetIsNullForSQL() & "(Status,0) <> 9 " _
                                                    & StrTemp, True)
            decUnSecureLimit = ExecuteScalar(" Select " & GetIsNullForSQL() & "(Sum(Amount),0) As Secure From LimitAccount Where AcNo In (Select AcNo From Accounts A,AccountType B Where A.AcType = B.Code And A.CurrencyCode= B.Currencycode And IsOpenEndedFD = 2 and CustomerNumber = " & iCustNo & " And Status <> 9 ) And " & GetIsNullForSQL() & "(Status,0) <> 9 " _
                                                        & StrTemp, True)

            dblShareValue = ExecuteScalar(" Select " & GetIsNullForSQL() & "(TotalValueOfShares,0) As TotalValueOfShares From Customer Where Code = " & iCustNo, True)

            ' Type 0 passes without any comparison. Type 1 weights the new amount by SecurePer,
            ' and type 2 by UnSecurePer. For example, existing limits of 40000 and 10000, an
            ' amount of 100000 and SecurePer 20 give 70000, which fails against shares worth
            ' 60000.
            If iSecureUnSecureType = 0 Then
                Return True
            ElseIf iSecureUnSecureType = 1 Then
                decTotalSecureLimit = decSecureLimit + decUnSecureLimit + (iAmount * dTbl.Rows(0)("SecurePer")) / 100
            ElseIf iSecureUnSecureType = 2 Then
                decTotalSecureLimit = decSecureLimit + decUnSecureLimit + (iAmount * dTbl.Rows(0)("UnSecurePer")) / 100
            End If

            ' SCB banks also reject when existing limits plus the unweighted amount exceed 500000.
            ' For example, 50000 plus 460000 gives 510000, which is refused even when the share
            ' value is large.
            If getBankNature() = BankNatureEnum.SCB Then
                If decTotalSecureLimit > dblShareValue Or decSecureLimit + decUnSecureLimit + iAmount > 500000 Then
                    iReturnMsg = "Not Allowed : Nominal Members Loan Limit exceeds."
                    Return False
                End If
                Return True
            Else
                If decTotalSecureLimit > dblShareValue Then
                    Dim BankName As String = CStr(ConfigurationManager.AppSettings("BankShortName") & "").ToUpper()
                    ' The available limit is the amount the share value supports, minus the
                    ' existing limits. For example, shares of 60000 at 20 percent support 300000,
                    ' and existing limits of 50000 leave 250000.
                    If BankName = "RCBL" OrElse getBankNature() = BankNatureEnum.SCB1 Then
                        If iSecureUnSecureType = 1 Then
                            dAvailLimit = ((dblShareValue * 100) / dTbl.Rows(0)("SecurePer")) - (decSecureLimit + decUnSecureLimit)
                        Else
                            dAvailLimit = ((dblShareValue * 100) / dTbl.Rows(0)("UnSecurePer")) - (decSecureLimit + decUnSecureLimit)
                        End If
                        iReturnMsg = "Secure, Unsecure amount And Customer Limit Not Enough. Share Value : " & dblShareValue.ToString("0.00") & ". Available Limit : " & dAvailLimit.ToString("0.00")
                    Else
                        iReturnMsg = "Secure, Unsecure amount And Customer Limit Not Enough."
                    End If
                    Return False
                Else
                    Return True
                End If
            End If

        Catch ex As Exception
            ' Errors are wrapped and rethrown, so a database failure reaches the caller as an
            ' exception rather than as a False result.
            Throw LANVOVEXError(ex, "CheckSecureUnSecureAndCustomerShareLimit", g_modName, True)
        End Try
    End Function

End Class
