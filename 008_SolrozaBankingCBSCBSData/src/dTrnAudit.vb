' Reads and writes TRNAUDIT transaction-audit rows and turns a filtered set of them into a Crystal
' report. Lookups select by AuditSrNo and message ID code, and the reversal variants add a
' retrieval-reference or account-number match plus a two-day trndate window. InsertUpdateRecord
' numbers new rows through GetMaxAuto before saving the whole table with UpdateDataTable. The
' issuer, acquirer and on-us queries share one column list and differ only in their trntype,
' status and date filters. Failures are rethrown wrapped by LANVOVEXError, tagged with
' gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSFunctions
Imports Solroza.Banking.CBS.Enums

Public Class dTrnAudit
    Inherits DataCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call so wrapped exceptions name this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnAudit"

    ''' <summary>
    ''' Used by GetSelectQuery and GetFieldNames to build column lists, and as the name of the
    ''' returned DataTable.
    ''' </summary>
    Protected Const TableName As String = "TRNAUDIT"

    ''' <summary>
    ''' Returns the rows whose AuditSrNo equals pAuditNo and whose msgidcode equals MTI. The numbers
    ''' are concatenated into the SQL unquoted, and the column list comes from GetSelectQuery.
    ''' </summary>
    Public Function GetRecord(ByVal pAuditNo As Double, ByVal MTI As Short) As DataTable
        Dim sSelectString As String
        Try
            GetRecord = New DataTable
            sSelectString = GetSelectQuery(TableName) & " Where AuditSrNo = " & pAuditNo & " and msgidcode = " & MTI
            GetRecord = OpenDataTable(sSelectString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives each newly added row an Auto value, then saves every pending change in one
    ''' UpdateDataTable call. For example, if GetMaxAuto returns 42 and the table holds three Added
    ''' rows, they get 42, 43 and 44 in row order. Modified and deleted rows keep their existing
    ''' Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim r As DataRow
        Dim nextAuto As Integer = 0
        Try
            For Each r In rs.Rows
                If r.RowState = DataRowState.Added Then
                    ' Zero marks "not fetched yet", so the database is queried at most once and
                    ' only when at least one added row exists. GetMaxAuto either returns at least
                    ' 1 or throws, so the zero cannot come back from it.
                    If nextAuto = 0 Then nextAuto = GetMaxAuto()
                    r("Auto") = nextAuto
                    nextAuto = nextAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the largest Auto in TRNAUDIT, for example 42 when the maximum is 41.
    ''' </summary>
    Public Function GetMaxAuto() As Integer
        Try
            Dim sQuery As String
            Dim rs As DataTable
            sQuery = "Select max(auto) as auto from TRNAUDIT"
            rs = OpenDataTable(sQuery, "", True)
            ' MAX over an empty table yields NULL, so numbering starts at 1.
            If IsDBNull(rs.Rows(0).Item(0)) Then
                GetMaxAuto = 1
            Else
                GetMaxAuto = rs.Rows(0).Item("auto") + 1
            End If
        Catch ex As Exception
            GetMaxAuto = 0
            Throw LANVOVEXError(ex, "GetMaxAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same AuditSrNo and MsgIDCode filter as GetRecord, so pReferanceNo is matched
    ''' against the audit serial number. The column list comes from GetFieldNames, and OrgMTI is a
    ''' Long rather than a Short.
    ''' </summary>
    Public Function GetRecordByRefNo(ByVal pReferanceNo As Double, ByVal OrgMTI As Long) As DataTable
        Dim sQuery As String

        Try
            sQuery = "Select " & GetFieldNames(TableName) & " from TRNAUDIT where auditsrno = " & pReferanceNo & " and MsgIDCode = " & OrgMTI
            GetRecordByRefNo = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByRefNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the audit-report query, fills a DataTable from it, and binds that table to report
    ''' 9045 with three header texts set. blndata is set True only when a report is returned. It is
    ''' set False when intDateType is neither 1 nor 2, when no rows match, or when the report cannot
    ''' be loaded, and in those cases Nothing is returned.
    ''' </summary>
    Public Function GetRecordsForDates(ByRef blndata As Boolean, ByVal intDateType As Integer, ByVal TrnOption As Integer, ByVal iStartDate As Object, ByVal iEndDate As Object, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal strdesc As String, Optional ByVal mworkingdate As Date = Nothing, Optional ByVal userid As String = "", Optional ByVal terminalid As Integer = 0, Optional ByVal intBranchcode As Integer = 0, Optional ByVal transactionType As Short = 0, Optional ByVal resultCode As Short = 0, Optional ByVal Trnmode As Short = 0, Optional ByVal pFromBr As Integer = 0, Optional ByVal pToBr As Integer = 0, Optional ByVal ATMId As String = "", Optional ByVal mStartCardNo As Decimal = 0, Optional ByVal mEndCardNo As Decimal = 0, Optional ByVal mStartAcNo As Double = 0.0, Optional ByVal mEndAcNo As Double = 0.0, Optional ByVal mStartStanNo As Double = 0.0, Optional ByVal mEndStanNo As Double = 0.0, Optional ByVal shReportType As Short = 0, Optional ByVal strCurrencycode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As String
        Dim ConStr As String
        ' Chooses which filter set the non-Oracle path adds.
        Dim bankNature As Short = getBankNature()
        Dim objPrinter As clsCallReport
        Dim objData As DataTable
        Dim mCondition As String = String.Empty

        Try
            ' Each range filter is added only when its end value is positive and not below its
            ' start. For example, a start of 100 and an end of 50 adds no filter.
            If mEndCardNo > 0 And mEndCardNo >= mStartCardNo Then
                ' Card numbers are compared as quoted strings, while account and STAN ranges are
                ' compared as numbers.
                mCondition = mCondition & " and tr.CardNo between '" & mStartCardNo & "' and '" & mEndCardNo & "' "
            End If

            If mEndAcNo > 0 And mEndAcNo >= mStartAcNo Then
                mCondition = mCondition & " and tr.Acno between " & mStartAcNo & " and " & mEndAcNo & " "
            End If

            If mEndStanNo > 0 And mEndStanNo >= mStartStanNo Then
                mCondition = mCondition & " and tr.AuditSrNo between " & mStartStanNo & " and " & mEndStanNo & " "
            End If

            ' Report types 1 to 4 test the first eight characters of cardno, taken with the
            ' substring function named by GetSubStringForSQL, against the BIN series. They also
            ' test AcNo against the account codes in mastercardaccounts, and each fixes the
            ' message ID code. Type 5 only fixes the message ID code. Any other value adds
            ' nothing.
            Select Case shReportType
                Case 1 'Visa Tx
                    mCondition = mCondition & " and tr.terminaltype in (select atmid from atmdetails)  and " & GetSubStringForSQL() & "(cardno,1,8) not in (select binseries from mastercardaccounts where binseries is not null)  and tr.AcNo not in (select AccountCode from mastercardaccounts where AccountCode is not null)  and tr.MSGIDCODE = 200"
                Case 2 'Master Tx
                    mCondition = mCondition & "  and tr.terminaltype in (select atmid from atmdetails)  and " & GetSubStringForSQL() & "(cardno,1,8) in (select binseries from mastercardaccounts where binseries is not null)  and tr.AcNo not in (select AccountCode from mastercardaccounts where AccountCode is not null)  and tr.MSGIDCODE = 200"
                Case 3  'Master Savings
                    mCondition = mCondition & "  and " & GetSubStringForSQL() & "(cardno,1,8) in (select binseries from mastercardaccounts where binseries is not null)  and tr.AcNo not in (select AccountCode from mastercardaccounts where AccountCode is not null)  and tr.MSGIDCODE = 200"
                Case 4 'Master Credit Tx
                    mCondition = mCondition & " and tr.terminaltype in (select atmid from atmdetails)  and " & GetSubStringForSQL() & "(cardno,1,8) not in (select binseries from mastercardaccounts where binseries is not null)  and tr.AcNo in (select AccountCode from mastercardaccounts where AccountCode is not null)  and tr.MSGIDCODE = 205"
                Case 5 'VISA BALANCE INQUIRY
                    mCondition = mCondition & " and tr.MSGIDCODE = 100 "
                Case 6 'V.Balance Inq
                    mCondition = mCondition & " "
            End Select
            Dim tmpTblName As String

            ' On Oracle the full SELECT runs directly against TrnAudit. Status 9 is always
            ' excluded, and the bank-nature, currency and temp-table steps below are skipped.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ConStr = " select tr.Trndate,tr.BusinessDate,c.Pan as Pan ,tr.TerminalType ,tr.TrnOption,tr.AuditSrNo as Stan, " & _
                            " tr.RetrievalRefNo,tr.Acno,tr.Crdr,tr.Amount,tr.ActionCode , tr.Status,tr.MsgIdCode," & _
                            "case nvl(tr.Trnmode,0) when 0 then 'Online' when 1 then 'Offline' end trnMode,tr.CardNo " & _
                            " from TrnAudit tr,Customer c,Accounts a " & _
                            " where a.CustomerNumber = c.Code " & _
                            " and tr.acno = a.acno " & _
                            " and tr.status <> 9 "

                ' A branch range takes precedence over a single branch code, and either one limits
                ' rows to terminals listed for those branches in atmdetails.
                If pFromBr > 0 And pToBr > 0 Then
                    ConStr = ConStr & " and tr.terminaltype in (select atmid from atmdetails where branchcode between " & pFromBr & " and " & pToBr & "  ) "
                Else
                    If intBranchcode > 0 Then
                        ConStr = ConStr & " and tr.terminaltype in (select atmid from atmdetails where branchcode = " & intBranchcode & "  ) "
                    End If
                End If
            Else
                ' On other databases, ConStr starts empty and first collects WHERE fragments that
                ' are used to copy matching rows into a temp table.
                Select Case bankNature
                    Case EnumClass.BankNatureEnum.Private
                        ' A resultCode of 999 leaves the action code unfiltered.
                        If resultCode <> 999 Then
                            ConStr = ConStr & " and tr.ActionCode =" & resultCode
                        End If
                        Select Case transactionType
                            Case 1  'Withdrawal
                                ConStr = ConStr & " and tr.MSGIDCODE = 200 "
                            Case 2 'CashDeposit
                                ConStr = ConStr & " and tr.MSGIDCODE = 420 "
                            Case 3 'Balance Inquiry
                        End Select
                        ' A NULL Trnmode counts as 0. Modes 2 and 3 add no filter.
                        Select Case Trnmode
                            Case 0 'Online
                                ConStr = ConStr & " and " & GetIsNullForSQL() & "(tr.Trnmode,0)  = 0 "
                            Case 1 'Offline
                                ConStr = ConStr & " and " & GetIsNullForSQL() & "(tr.Trnmode,0)  = 1 "
                            Case 2 'NoValidation
                            Case 3 'BillPayments
                        End Select
                    Case EnumClass.BankNatureEnum.IslamicBank
                        If resultCode <> 999 Then
                            ConStr = ConStr & " and tr.ActionCode =" & resultCode
                        End If

                        If ATMId <> "" Then
                            ConStr = ConStr & " and tr.terminaltype='" & Replace(ATMId, "'", "''") & "'"
                        End If
                    ' Only this case excludes status 9 in the non-Oracle path.
                    Case Else
                        ConStr = ConStr & " and tr.status <> 9 "
                End Select


                If pFromBr > 0 And pToBr > 0 Then
                    ConStr = ConStr & " and tr.terminaltype in (select atmid from atmdetails where branchcode between " & pFromBr & " and " & pToBr & "  ) "
                Else
                    ' Branch code 9999 is treated like 0 and adds no branch filter.
                    If intBranchcode > 0 AndAlso intBranchcode <> 9999 Then
                        ConStr = ConStr & " and tr.terminaltype in (select atmid from atmdetails where branchcode = " & intBranchcode & "  ) "
                    End If
                End If

                ' On SQL Server, the trndate range covers whole days from 00:00:00 on the start
                ' date to 23:59:59 on the end date.
                If intDateType = 1 Then
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.SQLSERVER
                            ConStr = ConStr & " and tr.trndate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & " 00:00:00' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & " 23:59:59'"
                        Case EnumClass.DataBaseTypeEnum.ORACLE
                            ConStr = ConStr & " and tr.trndate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & "'"
                    End Select
                End If
                If intDateType = 2 Then
                    ConStr = ConStr & " and tr.BusinessDate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & "'"
                End If
                ' The # prefix makes this a SQL Server temporary table. The name joins the 12-hour
                ' time, a random number from 0 to 999 and the terminal ID. For example, 02:15:07
                ' with Rnd 0.4567 and terminal 12 gives #TrnAudit02150745612.
                tmpTblName = "#TrnAudit" & Now.ToString("hhmmss") & "" & Int(Rnd() * 1000) & "" & terminalid

                strSql = ""
                ' The condition "auto > 0" gives the WHERE clause a base to which the collected "
                ' and ..." fragments can be appended.
                strSql = "select * into " & tmpTblName & " from TrnAudit tr where auto > 0 " & ConStr
                ' The temp table must exist before the report query below reads from it.
                ExecuteQuery(strSql, False, 180)

                ' The report query now reads the temp table under the alias tr, so every later
                ' "tr." fragment and mCondition filter that copy.
                ConStr = " select tr.Trndate,tr.BusinessDate,c.Pan as Pan ,tr.TerminalType ,tr.TrnOption,tr.AuditSrNo as Stan, " & _
                            " tr.RetrievalRefNo,tr.Acno,tr.Crdr,tr.Amount,tr.ActionCode , tr.Status,tr.MsgIdCode," & _
                            "case isnull(tr.Trnmode,0) when 0 then 'Online' when 1 then 'Offline' end trnMode,tr.CardNo " & _
                            " from " & tmpTblName & " tr,Customer c,Accounts a " & _
                            " where a.CustomerNumber = c.Code " & _
                            " and tr.acno = a.acno "


                ' The currency filter applies only on this path and compares in upper case, with
                ' quotes doubled.
                If strCurrencycode.Trim() <> "" Then
                    ConStr = ConStr + " and upper(a.currencycode) ='" & Replace(strCurrencycode.Trim().ToUpper(), "'", "''") + "'"
                End If
            End If

            ' Only trndate (1) and BusinessDate (2) filters are supported.
            If intDateType <> 1 And intDateType <> 2 Then
                blndata = False
                Return Nothing
            End If

            ' On Oracle this is the only date filter. On other databases it repeats the filter
            ' already applied to the temp table.
            If intDateType = 1 Then
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.SQLSERVER
                        ConStr = ConStr & " and tr.trndate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & " 00:00:00' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & " 23:59:59'"
                    Case EnumClass.DataBaseTypeEnum.ORACLE
                        ConStr = ConStr & " and tr.trndate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & "'"
                End Select
            End If
            If intDateType = 2 Then
                ConStr = ConStr & " and tr.BusinessDate between '" & CDate(iStartDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(iEndDate).ToString(SQLDATEFORMAT(False)) & "'"
            End If

            ' A TrnOption of 0 means all options.
            If TrnOption <> 0 Then
                ConStr = ConStr & " and tr.trnoption = " & TrnOption
            End If
            ' The card, account, STAN and report-type conditions are appended last, just before
            ' ORDER BY.
            ConStr = ConStr & " " & mCondition
            Select Case intDateType
                Case 1
                    ConStr = ConStr & " order by tr.trndate "
                Case 2
                    ConStr = ConStr & " order by tr.BusinessDate "
            End Select
            objData = OpenDataTable(ConStr, "", True)
            If objData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            objPrinter = New clsCallReport

            ' GetReport returns False when report 9045 cannot be loaded, which yields Nothing.
            If objPrinter.GetReport(9045, EnumClass.RptFileTypeEnum.rftCrystal, True) Then

                ' The query result becomes the data source of the report's first table.
                objPrinter.m_Report.Database.Tables(0).SetDataSource(objData)
                ' Fills three text objects in the page header: the report description, the bank,
                ' branch and city joined by spaces, and "userid / terminalid".
                DirectCast(objPrinter.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strdesc
                DirectCast(objPrinter.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                DirectCast(objPrinter.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return objPrinter.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForDates", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the original transaction for a reversal by STAN, message ID code and retrieval
    ''' reference number, with quotes in the reference doubled.
    ''' </summary>
    Public Function GetRecordForReversal(ByVal OriginalSTAN As Double, ByVal OriginalMTI As Short, ByVal OriginalRefNo As String) As DataTable
        Dim sSelectString As String
        Try
            GetRecordForReversal = New DataTable
            ' Here getdate() - 2 is the server's current time minus two days. For example, a call
            ' at 10:00 on the 5th matches only trndate values after 10:00 on the 3rd.
            sSelectString = "Select " & GetFieldNames(TableName) & " from TRNAUDIT where AuditSrNo = " & OriginalSTAN & " and msgidcode = " & OriginalMTI & _
                    " and retrievalrefno = '" & Replace(OriginalRefNo, "'", "''") & "' and trndate > getdate() - 2 "
            GetRecordForReversal = OpenDataTable(sSelectString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same reversal lookup and two-day window, but it matches the account number instead of the
    ''' retrieval reference.
    ''' </summary>
    Public Function GetRecordForReversalbyACNO(ByVal OriginalSTAN As Double, ByVal OriginalMTI As Short, ByVal OriginalACNO As Double) As DataTable
        Dim sSelectString As String
        Try
            GetRecordForReversalbyACNO = New DataTable
            sSelectString = "Select " & GetFieldNames(TableName) & " from TRNAUDIT where AuditSrNo = " & OriginalSTAN.ToString() & " and msgidcode = " & OriginalMTI.ToString() & _
                    " and acno = " & OriginalACNO.ToString() & " and trndate > getdate() - 2 "
            GetRecordForReversalbyACNO = OpenDataTable(sSelectString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists issuer-side transactions (trntype 1 or 2) for one switch type and one day, ordered by
    ''' Auto.
    ''' </summary>
    Public Function GetIssuerTransactions(ByVal switchType As Short, ByVal dateOption As Short, ByVal fromBusinessDate As Date) As DataTable
        Dim sSelectString As String = String.Empty
        Try
            ' basetype 2, 3 and 4 map to account types 10, 20 and 30, and any other value maps to
            ' 0. crdr 4 shows as 'D' and anything else as 'C', with the raw value kept in crdrInd.
            ' The left joins keep transactions that have no matching account or branch, leaving
            ' those names NULL.
            sSelectString = " select AuditSrNo as STANNo,t.CardNo,RetrievalRefNO as TransSrNo, " & _
                            "case basetype" & _
                            " when  2 then 10" & _
                            " when 3 then 20" & _
                            " when 4 then 30" & _
                            " else 0 end as AccountType,t.acno,a.name,a.branchcode,b.name as BranchName, " & _
                            " 'I' as trnType, case crdr when 4 then 'D' else 'C' end as CRDR,CRDR crdrInd," & _
                            "t.amount,t.trndate,t.trndate as trnTime,channelname as ATMID,Descr as ATMLocation," & _
                            "ActionCode as Responsecode,Auto  as TockenNo  ,t.Msgidcode,t.businessdate,Terminaltype,Trnoption " & _
                            " from trnaudit t " & _
                            " left outer join accounts a on a.acno=t.acno " & _
                            " left outer join branchmaster b on b.code=a.branchcode " & _
                            " where (t.status <> 0 or (t.status = 0 and t.actioncode = 0))  "

            ' dateOption 2 covers the whole calendar day by trndate, and 1 matches BusinessDate
            ' exactly. Any other value adds no date filter.
            Select Case dateOption
                Case 2 'With trndate
                    sSelectString = sSelectString & " and t.trndate between '" & GetDateStringForSQL(fromBusinessDate, False) & " 00:00:00' and '" & GetDateStringForSQL(fromBusinessDate, False) & " 23:59:59' "
                Case 1 'With Businssdate
                    sSelectString = sSelectString & " and t.businessdate = '" & GetDateStringForSQL(fromBusinessDate, False) & "'"
            End Select

            sSelectString = sSelectString & " and t.switchtype = " & switchType & " and t.trntype between 1 and 2 "

            ' Auto increases as rows are inserted, so this ordering follows insertion order.
            sSelectString = sSelectString & " order by auto  "

            GetIssuerTransactions = OpenDataTable(sSelectString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIssuerTransactions", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Same as GetIssuerTransactions except that it keeps only trntype 3. The trnType column is
    ''' still the literal 'I'.
    ''' </summary>
    Public Function GetAcquirerTransactions(ByVal switchType As Short, ByVal dateOption As Short, ByVal fromBusinessDate As Date) As DataTable
        Dim sSelectString As String = String.Empty
        Try
            sSelectString = " select AuditSrNo as STANNo,t.CardNo,RetrievalRefNO as TransSrNo, " & _
                            "case basetype" & _
                            " when  2 then 10" & _
                            " when 3 then 20" & _
                            " when 4 then 30" & _
                            " else 0 end as AccountType,t.acno,a.name,a.branchcode,b.name as BranchName, " & _
                            " 'I' as trnType, case crdr when 4 then 'D' else 'C' end as CRDR,CRDR crdrInd," & _
                            "t.amount,t.trndate,t.trndate as trnTime,channelname as ATMID,Descr as ATMLocation," & _
                            "ActionCode as Responsecode,Auto  as TockenNo  ,t.Msgidcode,t.businessdate,Terminaltype,Trnoption " & _
                            " from trnaudit t " & _
                            " left outer join accounts a on a.acno=t.acno " & _
                            " left outer join branchmaster b on b.code=a.branchcode " & _
                            " where (t.status <> 0 or (t.status = 0 and t.actioncode = 0))  "

            Select Case dateOption
                Case 2 'With trndate
                    sSelectString = sSelectString & " and t.trndate between '" & GetDateStringForSQL(fromBusinessDate, False) & " 00:00:00' and '" & GetDateStringForSQL(fromBusinessDate, False) & " 23:59:59' "
                Case 1 'With Businssdate
                    sSelectString = sSelectString & " and t.businessdate = '" & GetDateStringForSQL(fromBusinessDate, False) & "'"
            End Select

            sSelectString = sSelectString & " and t.switchtype = " & switchType & " and t.trntype = 3 "

            sSelectString = sSelectString & " order by auto  "

            GetAcquirerTransactions = OpenDataTable(sSelectString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcquirerTransactions", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists trntype 1 transactions for one business date and switch type.
    ''' </summary>
    Public Function GetONUSTransactions(ByVal switchType As Short, ByVal fromBusinessDate As Date) As DataTable
        Dim sSelectString As String = String.Empty
        Try
            ' Unlike the issuer and acquirer queries, this drops every status-0 row, always
            ' filters on BusinessDate, and returns no businessdate, Terminaltype or Trnoption
            ' columns.
            sSelectString = " select AuditSrNo as STANNo,t.CardNo,RetrievalRefNO as TransSrNo, " & _
                            "case basetype" & _
                            " when  2 then 10" & _
                            " when 3 then 20" & _
                            " when 4 then 30" & _
                            " else 0 end as AccountType,t.acno,a.name,a.branchcode,b.name as BranchName, " & _
                            " 'I' as trnType, case crdr when 4 then 'D' else 'C' end as CRDR,CRDR crdrInd," & _
                            "t.amount,t.trndate,t.trndate as trnTime,channelname as ATMID,Descr as ATMLocation," & _
                            "ActionCode as Responsecode,Auto  as TockenNo,t.Msgidcode  from trnaudit t " & _
                            " left outer join accounts a on a.acno=t.acno " & _
                            " left outer join branchmaster b on b.code=a.branchcode " & _
                            " where t.status <> 0" & _
                            " and t.businessdate  = '" & GetDateStringForSQL(fromBusinessDate, False) & "' " & _
                            " and t.switchtype = " & switchType & _
                            " and t.trntype = 1 " & _
                            " order by auto  "
            GetONUSTransactions = OpenDataTable(sSelectString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetONUSTransactions", gModuleName, True)
        End Try

    End Function

End Class
