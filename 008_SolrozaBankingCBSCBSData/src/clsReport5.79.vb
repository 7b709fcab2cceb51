' Builds three Crystal Reports documents for the banking back office: branch day-end marking
' status, a provision listing of loan accounts carrying an NPA code, and TDS account entries. Each
' function loads a report template by number through clsCallReport.GetReport, builds SQL from its
' filter arguments, fills a DataTable with OpenDataTable, logs the SQL with AddToLog, binds the
' table as the report's first data source and fills the header text objects. The ByRef flag tells
' the caller whether any rows were found, and an empty result returns Nothing. Errors are rethrown
' through LANVOVEXError with the function name, and the TDS report also stages rows in a temporary
' table that is cleaned up according to the database type.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.ui.webcontrols
Imports System.Transactions

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
Inherits clsCommon

#Region "Global Variable"

#End Region

#Region "Report For GetBranchDayendReport"

    '********************** 248 ****************************
    Public Function GetBranchDayendReport(ByRef blndata As Boolean, ByVal mfromBranch As Integer, ByVal mToBranch As Integer, ByVal stDate As Date, ByVal EnDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, _
    ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        'Purpose  : To Generate BranchDayEnd Marking Report
        'Tables   : BranchDayEnd; Users;branchmaster
        'Arguments: mfromBranch,mToBranch,stDate,EnDate,mBranchCode,mworkingdate
        'Return   : Ok or ErrorNo


        Const cFuncName As String = "GetBranchDayendReport"        'Local Constant Function Name
        Dim strSQL As String = ""

        '---------------------------------------------------------------------------------

        Dim dtTemp As New DataTable()
        Dim ClsCom As New clsCallReport
        Try
            ' Template 13653 must load first. If it does not, Exit Function returns Nothing and
            ' leaves blndata with whatever value the caller passed in.
            If ClsCom.GetReport(13653, RptFileTypeEnum.ExportReport, True) = True Then
                ' Both branches build the same query. Only the way code and alphacode are joined
                ' into "code-alphacode" differs: cast with + on SQL Server, to_char with || on
                ' Oracle.
                If DBType = DataBaseTypeEnum.SQLServer Then
                    ' Each selected branch row is joined to its operator in users and its name in
                    ' branchmaster. The DBUser subquery looks up the operator of the branch 9999
                    ' day-end row on the same trndate.
                    strSQL = " select b.branchcode,m.Name,entrytime,u.Code,u.alphacode,(select cast(u.Code as varchar) + '-' + u.alphacode from BranchDayEnd c,users u where c.opr =u.code and c.trndate=b.trndate and c.branchcode = 9999) as DBUser from BranchDayEnd b,users u,branchmaster m where b.BranchCode =m.code and b.opr =u.code "
                    ' Branch and date ranges use BETWEEN, so both ends are included. For example,
                    ' branches 1 to 5 with the same start and end date list at most one row per
                    ' branch and date.
                    strSQL = strSQL & " and b.branchcode  between " & mfromBranch & " and " & mToBranch & " and trndate between '" & GetDateStringForSQL(stDate) & "' and '" & GetDateStringForSQL(EnDate) & "' "
                Else
                    strSQL = " select b.branchcode,m.Name,entrytime,u.Code,u.alphacode,(select to_char(u.Code) || '-' || u.alphacode from BranchDayEnd c,users u where c.opr =u.code and c.trndate=b.trndate and c.branchcode = 9999) as DBUser from BranchDayEnd b,users u,branchmaster m where b.BranchCode =m.code and b.opr =u.code "
                    strSQL = strSQL & " and b.branchcode  between " & mfromBranch & " and " & mToBranch & " and trndate between '" & GetDateStringForSQL(stDate) & "' and '" & GetDateStringForSQL(EnDate) & "' "
                End If
            Else
                Exit Function
            End If

            dtTemp = OpenDataTable(strSQL, , True)
            ' The SQL is logged only after it has run, so a query that throws is not logged here.
            AddToLog("GetBranchDayendReport", strSQL)
            ' No matching rows means blndata False and a Nothing result, so the caller must check
            ' the flag before using the report.
            If dtTemp.Rows.Count <= 0 Then
                blndata = False
                GetBranchDayendReport = Nothing
                Exit Function
            End If

            ' The data is bound before the header text is set. The report object returned below
            ' carries both.
            ClsCom.m_Report.Database.Tables(0).SetDataSource(dtTemp)

            ' Any error while setting the header text is swallowed. A template that lacks one of
            ' these named objects still returns its data with blndata True.
            Try
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = " Branch Dayend Marking Status For Date " & stDate.ToString("dd/MM/yyyy") & "-" & EnDate.ToString("dd/MM/yyyy") & " as On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
                ' The system date and time come from the clock of the machine running this code,
                ' not from mWorkingDate.
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True
            GetBranchDayendReport = ClsCom.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFuncName, g_modName)
        Finally
            ' Only local references are cleared here. The ReportDocument already assigned as the
            ' return value is still handed to the caller.
            dtTemp = Nothing
            ClsCom = Nothing
        End Try
    End Function

#End Region


#Region "GetLoanProvisionReport"
    Public Function GetLoanProvisionReport(ByRef blnData As Boolean, ByVal pCurr As String, _
        ByVal pFAcNo As Long, ByVal pTAcNo As Long, ByVal intFromAcType As Integer, ByVal intToAcType As Integer, _
        ByVal pBaseType As String, ByVal mgetDate As Date, ByVal mworkingdate As Date, _
        ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, _
        ByVal StrTitle As String, ByVal mFromNPACode As Integer, ByVal mToNPACode As Integer, _
        ByVal oBasetype As Short) As ReportDocument

        '************ Code 405 ************

        Dim strSql As String = Nothing
        Dim StrGetBaseType As String
        Dim dtTemp As New DataTable
        Dim ClsCom As New clsCallReport
        Dim sCondition As String = String.Empty

        Try

            ' Base type 14 expands to the list "4,5" for the IN clause below. Any other value is
            ' used on its own; 3, for example, becomes "3".
            If oBasetype = 14 Then
                StrGetBaseType = "4,5"
            Else
                StrGetBaseType = CStr(oBasetype)
            End If

            ' The condition always starts with the account-number range, so every later filter is
            ' appended with a leading "and".
            sCondition = " and a.acno between " & pFAcNo & " and " & pTAcNo

            ' The currency filter applies only when a code other than "ALL" is given. Single
            ' quotes are doubled so the value stays one SQL literal.
            If (pCurr <> "ALL") And (pCurr <> "") Then
                sCondition = sCondition & " and a.CurrencyCode = '" & pCurr.Replace("'", "''") & "'"
            End If

            ' If both NPA bounds are nonzero, a range is used; if only the lower bound is set, it
            ' must match exactly. With a lower bound of 0 no NPA filter is added, though the main
            ' query still requires NPACode > 0.
            If mFromNPACode <> 0 And mToNPACode <> 0 Then
                sCondition = IIf(sCondition = "", " And am.NPACode between " & mFromNPACode & " And " & mToNPACode, sCondition & " and am.NPACode BetWeen " & mFromNPACode & " And " & mToNPACode)

            ElseIf mFromNPACode <> 0 Then
                sCondition = IIf(sCondition = "", " And am.NPACode =" & mFromNPACode, sCondition & " and am.NPACode = " & mFromNPACode)

            End If

            ' The account-type range applies only when both bounds are positive. A lower bound of
            ' 0, for example, leaves all account types in.
            If intFromAcType > 0 And intToAcType > 0 Then
                sCondition = sCondition & " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If

            ' Head office and the super controller branch see every branch. Any other branch sees
            ' only its own accounts.
            If (mbranchcode <> HOBRANCHCODE) And (mbranchcode <> BranchConst.SuperControllerBranch) Then
                sCondition = sCondition & " and a.Branchcode = " & mbranchcode
            End If

            ' Template 13655 failing does not exit here. dtTemp stays an empty table, so the row
            ' check below returns Nothing with blnData False.
            If ClsCom.GetReport(13655, RptFileTypeEnum.ExportReport, True) = True Then


                ' This query uses SQL Server syntax (isnull, top 1) and is built the same way
                ' whatever DBType is.
                strSql = " Select a.currencycode,at.accountname, " + _
                    "isnull(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, " + _
                    "am.NPACode ,  ( select  ISNULL(l.Name,'') from" & vbTab & "NPASubCodeMst l " + _
                    "  where(ISNULL(l.NPAcode, 0) = ISNULL(am.NPACode, 0))  and " + _
                    "ISNULL(l.NPASubcode,0) = ISNULL(am.NPASubcode,0))  as NPASubcodeDescr,  " + _
                    " a.BranchCode,isnull(np.classification,'') as npadescr, " + _
                    "a.Acno, at.Alphacode ,a.name,   "

                ' When the report date is the working date, the live clear balance is the
                ' principal.
                If mworkingdate = mgetDate Then
                    strSql += " clearbalance as Principle, "
                    ' USD conversion multiplies by the account currency's notrate and divides by
                    ' the 'usd' notrate, with a null rate read as 1. For example, a balance of 500
                    ' at rate 2 with a usd rate of 1 gives 1000.
                    strSql += " ((clearbalance * (select isnull(notrate,1) from currency where code = a.currencycode))/(select isnull(notrate,1) from currency where code='usd')) PrincipleUSD, "

                Else
                    ' For a past date, the principal is the closing balance on that date. Failing
                    ' that, it is the opening balance of the first later balance row, and failing
                    ' that, the account's opening balance.
                    strSql = strSql + " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(mgetDate) & "'), " & _
                                      " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(mgetDate) & "' order by trndate),a.openingbalance)) as Principle ,"

                    strSql = strSql + " (( (isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(mgetDate) & "'), " & _
                                      " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(mgetDate) & "' order by trndate),a.openingbalance))) * (select isnull(notrate,1) from currency where code = a.currencycode))/(select isnull(notrate,1) from currency where code='usd')) PrincipleUSD, "

                End If

                ' The sanction amount sums LimitAccount rows whose status is not 9. Expiry and
                ' effective dates take the earliest such row with authorised = 0. The NPA
                ' parameter row must match code, subcode, and an account type between startactype
                ' and endactype.
                strSql = strSql + " am.npadate,isnull(np.amtprorate ,0) as NPAProvision,    " + _
                    " isnull((Select sum(Amount) from LimitAccount la where  la.acno = a.acno and isnull(la.status,0) <> 9),0) as sanctionamount, " + _
                    "  (Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate," + _
                    "(Select min(renewaldate) from LimitAccount la where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as LimitExpiryDate ," + _
                    "   (Select min(effectivedate) from LimitAccount la where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as EffectiveDate , " + _
                    " isnull((Select Descr From Accountstatus where code = a.status and langid = 'en-US'),(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus," + _
                    "a.Openingdate AS Openingdate,   " + _
                    " at.code as AcType ,i.descr industrydescr  from accounts a " + _
                    " inner join accountmaster am on a.acno = am.acno inner join accountcodes ac on a.acno = ac.acno " + _
                    " inner join customer cs on a.customernumber = cs.code " + _
                    "left outer join iNPAParameter np on np.code = am.NPACode and ISNULL(np.NPASubcode,0) = ISNULL(am.NPASubcode,0) " + _
                    " and a.actype between startactype and endactype " + _
                    " left outer join loandetails l on l.acno = a.acno " + _
                    " left outer join industry i on ac.industry = i.code and i.langid='en-US' " + _
                    " , Accounttype at  where (at.code = a.actype And  isnull(am.NPACode, 0) > 0)" + _
                     " and at.currencycode = a.currencycode  " + _
                     " and ((IsNull(a.status,0) <> 9) or (IsNull(a.status,0)=9 " + _
                      " and a.Closingdate >= '" & GetDateStringForSQL(mgetDate) & "')) " + sCondition + _
                      " and at.basetype in (" & StrGetBaseType & ") order by am.NPACode, a.acno "


                dtTemp = OpenDataTable(strSql, , True)


            End If

            ' The SQL is logged even when the template failed and no query ran; strSql is then
            ' Nothing.
            AddToLog("GetLoanProvisionReport", strSql)

            If dtTemp.Rows.Count = 0 Then
                blnData = False
                GetLoanProvisionReport = Nothing
                Exit Function
            End If


            ' Unlike the other reports here, these header writes are not guarded. A missing text
            ' object throws and is rethrown through LANVOVEXError.
            CType(ClsCom.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = StrTitle
            CType(ClsCom.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(ClsCom.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid


            ClsCom.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            blnData = True
            GetLoanProvisionReport = ClsCom.m_Report

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetLoanProvisionReport", g_modName)

        End Try

    End Function

#End Region

#Region "GetTDSAcEntryRep"

    Public Function GetTDSAcEntryRep(ByRef blndata As Boolean, ByVal pCurrency As String, ByVal pBaseType As Integer, ByVal fromBrCode As Integer, ByVal ToBrCode As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal stAcNo As Long, ByVal EnAcNo As Long, ByVal mfromDate As Date, ByVal mtoDate As Date, ByVal crDR As Short, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        'Purpose  : To Generate "TDS Entries"
        'Tables   : DailyTransactions;AccountCodes;Customer
        'Arguments: txtcurrencycode,stAcType,EnAcType,stAcNo,EnAcNo,mBranchCode
        'Return   : Ok or erroNo

        Const cFuncName As String = "GetTDSAcEntryRep"        'Local Constant Function Name
        Dim strsql As String = ""
        Dim tempTable As String = Nothing
        Dim sqlBuild As New System.Text.StringBuilder
        Dim dtTemp As New DataTable
        Dim ClsCom As New clsCallReport
        Dim StrQry As String = ""
        Dim strCrDr As String = ""


        Try
            If ClsCom.GetReport(13657, RptFileTypeEnum.ExportReport, True) = True Then


                ' The transaction source depends on the dates. A single day equal to the working
                ' date reads DailyTransactions only. A range inside one month that does not touch
                ' the working date reads that month's table from GetTrnMonthTableName. The same
                ' month ending on the working date adds DailyTransactions with union all.
                If (mfromDate = mtoDate) AndAlso (mfromDate = mWorkingDate) Then

                    StrQry = "(select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from DailyTransactions) a "

                ElseIf (mfromDate <> mWorkingDate) AndAlso (mtoDate <> mWorkingDate) AndAlso (mfromDate.Month = mtoDate.Month) AndAlso (mfromDate.Year = mtoDate.Year) Then
                    StrQry = "(select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from " & GetTrnMonthTableName(mfromDate) & ") a "

                ElseIf (mfromDate <> mWorkingDate) AndAlso (mtoDate = mWorkingDate) AndAlso (mfromDate.Month = mtoDate.Month) AndAlso (mfromDate.Year = mtoDate.Year) Then
                    StrQry = "(select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from DailyTransactions union all select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from " & GetTrnMonthTableName(mfromDate) & ") a "

                ElseIf (mfromDate <> mWorkingDate) AndAlso (mtoDate <> mWorkingDate) Then
                    StrQry = "(select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from MonthlyTransactions) a "
                ElseIf (mfromDate <> mWorkingDate) AndAlso (mtoDate = mWorkingDate) Then
                    StrQry = "(select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from DailyTransactions union all select amount,acno,trndate,status,authorised,actype," + _
                                       "operator,supervisor,crdr,type,branchcode,transactioncode,particulars" + _
                                       " from MonthlyTransactions) a "
                End If

                ' crDR 1 keeps crdr codes below 4, and crDR 2 keeps codes above 3. Any other value
                ' adds no crdr filter.
                Select Case crDR
                    Case 1
                        strCrDr = " and crdr < 4"

                    Case 2
                        strCrDr = " and crdr > 3"
                End Select

                ' The rows copied into the temp table, the same on both databases.
                Dim strCopyFrom As String = " from " & StrQry & " where Status =0 and Authorised =1 " & strCrDr & " and transactioncode between " & fromBrCode & " and " & ToBrCode & " and TrnDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "' and actype between " & pFromAcType & " and " & pToAcType & " and acno between " & stAcNo & " and " & EnAcNo & ""

                Select Case DBType
                    Case DataBaseTypeEnum.SQLServer

                        ' The # prefix makes a session-local SQL Server temp table. The name joins
                        ' the hhmmss time, a random 0–999 and the terminal id; 103015, 427 and 12
                        ' give #TmpTrn10301542712.
                        tempTable = "#TmpTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

                        ' SELECT INTO creates and fills the table in one statement, so the name
                        ' must not already exist in the session.
                        strsql = "select * into " & tempTable & strCopyFrom
                        ExecuteQuery(strsql)

                    Case DataBaseTypeEnum.Oracle

                        ' On Oracle this is an ordinary table. Any table left over with the same
                        ' name is dropped first, and the Finally block removes it with
                        ' DropTempTableExist.
                        tempTable = "TmpTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

                        DropTableExist(tempTable)

                        strsql = " Create Table " & tempTable & " AS select *" & strCopyFrom

                        ExecuteQuery(strsql, True)

                End Select

                ' The staged rows are joined to accounts and then customer. The filters sit in the
                ' inner join's ON clause, which for an inner join keeps the same rows as a WHERE
                ' clause would.
                sqlBuild.Append(" select c.code custno,c.name,a.acno,c.pan,t.trndate,t.amount,t.particulars ")
                sqlBuild.Append(" from " & tempTable & " t  ")
                sqlBuild.Append(" inner join accounts a on t.acno = a.acno ")
                sqlBuild.Append(" and t.Status =0 and t.Authorised =1 " & strCrDr & " and t.TrnDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "' ")
                sqlBuild.Append(" and a.basetype = " & pBaseType)
                sqlBuild.Append(" and a.branchcode between " & fromBrCode & " and " & ToBrCode)
                sqlBuild.Append(" and t.acno between " & stAcNo & " and " & EnAcNo)
                sqlBuild.Append(" and a.actype between " & pFromAcType & " and " & pToAcType)
                sqlBuild.Append(" inner join customer c on a.customernumber = c.code ")
                ' The currency filter applies only when a code other than ALL is given. Both sides
                ' are upper-cased, so "inr" and "INR" match the same accounts.
                If pCurrency.Trim <> "" AndAlso pCurrency.Trim.ToUpper <> "ALL" Then
                    sqlBuild.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                End If
                sqlBuild.Append(" order by t.trndate,a.acno ")

            Else
                ' A failed template load exits here, but the Finally block below still runs its
                ' database cleanup.
                Exit Function
            End If

            dtTemp = OpenDataTable(sqlBuild.ToString, , True)

            AddToLog("GetTDSAcEntryRep", sqlBuild.ToString)

            If dtTemp.Rows.Count <= 0 Then
                blndata = False
                GetTDSAcEntryRep = Nothing
                Exit Function
            End If

            ClsCom.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            ' Header errors are swallowed, as in the day-end report, so the data is still
            ' returned.
            Try
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = " TDS Ac Entries Report From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(ClsCom.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True
            GetTDSAcEntryRep = ClsCom.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFuncName, g_modName)
        Finally
            dtTemp = Nothing
            ClsCom = Nothing
            ' This cleanup runs on success, on an empty result and on error. SQL Server calls
            ' cnClose, while Oracle drops the staged table by name.
            Select Case DBType
                Case DataBaseTypeEnum.SQLServer
                    cnClose()
                Case DataBaseTypeEnum.Oracle
                    DropTempTableExist(tempTable)
            End Select
        End Try


    End Function

#End Region

End Class
