' Builds Crystal Reports documents for several registers by writing SQL text, loading the rows
' through OpenDataTable, binding them to a layout loaded by clsCallReport and filling header text
' objects. Each report method sets its ByRef flag when rows are found and returns the
' ReportDocument, or Nothing when there are no rows or no layout. The transaction register may
' build a union view and a work table, both with fixed names, over the monthly transaction tables,
' and it drops them when it ends. It also calls itself twice to combine credit and debit results.
' A last helper returns the balance sheet final group list as a plain table.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsReport3
	Inherits clsCommon


    ''' <summary>
    ''' Lists accounts whose qualifying transactions in the date and account range add up to at
    ''' least 1000000, with customer details. It picks the source table from the dates, runs one
    ''' large query and binds the rows to layout 10126. When blnCreditDebitConsol is True it builds
    ''' no report and hands the rows back through dtReturn, which is how the pCrdr = 4 case collects
    ''' its two halves. blnData is only ever set to True, so callers should start it at False.
    ''' </summary>
    Public Function GetTranAsciiRep(ByRef blnData As Boolean, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFDate As Object, ByVal pTDate As Object, ByVal pFAmt As Decimal, ByVal pTAmt As Decimal, ByVal pCrdr As Integer, ByVal WorkingDate As Date, ByVal pUserId As String, ByVal pTerminal As Integer, Optional ByVal TrnLimitAmount As Double = 0, Optional ByVal blnCreditDebitConsol As Boolean = False, Optional ByRef dtReturn As DataTable = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '******************************************************************************
        'This Procedure is used to Get Transaction Register As ASCII Code Print
        '******************************************************************************

        Dim SqlStr As String
        ' Crdr holds the crdr list of the main transactions. DrCrNot holds the crdr list of the
        ' matching transfer legs that the query pulls in through tdbatchnumber.
        Dim Crdr As String = String.Empty
        Dim DrCr As String = String.Empty
        Dim DrCrNot As String = String.Empty
        Dim oRptFile As clsCallReport
        Dim TrnTableName As String
        Dim TempDataTable As DataTable = New DataTable
        Dim dvSort As DataView
        Dim dtCrn As DataTable
        Dim dtDrn As DataTable
        Dim intBaseType As Integer
        Dim strRepHeader As String

        ' pCrdr 1 and 2 each select a single pair of codes and 3 selects both pairs. Any other
        ' value except 4 leaves the lists empty, so the crdr conditions in the SQL have no
        ' operand.
        Try
            intBaseType = Mid(pFAcno, 1, 4)
            If pCrdr = 1 Then
                Crdr = " in (1) "
                DrCr = " (3) "
                DrCrNot = " in  (3) "
            ElseIf pCrdr = 2 Then
                Crdr = " in (4) "
                DrCr = " (6) "
                DrCrNot = " in  (6) "
            ElseIf pCrdr = 3 Then
                Crdr = " in (1,4) "
                DrCr = " (3,6) "
                DrCrNot = " in (3,6) "
            ElseIf pCrdr = 4 Then
                ' The two recursive calls run the full query once for each code pair, with
                ' blnCreditDebitConsol True, so each returns its rows through the ByRef dtCrn or
                ' dtDrn and builds no report. Each inner call creates and drops its own
                ' CashTrnView and tmptable in its Finally block.
                GetTranAsciiRep(blnData, pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 1, WorkingDate, pUserId, pTerminal, TrnLimitAmount, True, dtCrn)
                GetTranAsciiRep(blnData, pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 2, WorkingDate, pUserId, pTerminal, TrnLimitAmount, True, dtDrn)
                ' Merging the two halves and sorting the view by Acno,trndate gives one sequence
                ' per account. The jump to EventExitSub skips the query, which the combined table
                ' has already replaced.
                dtCrn.Merge(dtDrn)
                dvSort = dtCrn.DefaultView
                dvSort.Sort = "Acno,trndate"
                TempDataTable = dvSort.ToTable
                GoTo EventExitSub
            End If

            ' Only a range lying wholly on the working date reads Dailytransactions. A range
            ' inside one calendar month reads that month's table, and any longer range falls
            ' through to the union view below.
            If CDate(pFDate) = WorkingDate And CDate(pTDate) = WorkingDate Then
                TrnTableName = "Dailytransactions"
            ElseIf Month(pFDate) = Month(pTDate) And Year(pFDate) = Year(pTDate) Then
                TrnTableName = GetTrnMonthTableName(pFDate, True)
            Else
                Dim sqlstring As String
                Dim dtmMonth As DateTime
                Dim sqb As Text.StringBuilder

                Try
                    ' Any leftover view or table from an earlier run is dropped first so the
                    ' CREATE statements below do not fail. Errors are swallowed because the
                    ' objects may not exist.
                    DropTableExist("tmptable", True)
                    DropView("CashTrnView", True)
                Catch ex As Exception
                End Try

                sqlstring = ""
                ' The loop starts on the 1st of the first month so the end month is always
                ' reached. For example, a range from the 15th of month M to the 10th of month M+2
                ' visits the 1st of M, M+1 and M+2 and stops at the 1st of M+3, giving three
                ' selects.
                dtmMonth = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)
                sqb = New Text.StringBuilder

                While dtmMonth <= CDate(pTDate)
                    ' Each monthly table name is TRN followed by the abbreviated month name and
                    ' the four-digit year.
                    sqlstring = "TRN" & MonthName(dtmMonth.Month, True) & dtmMonth.Year & " "

                    sqb.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,actype from ")
                    sqb.Append(sqlstring)
                    sqb.Append(" where status = 0 and authorised=1 and acno between " & pFAcno & " and " & pTAcno)
                    sqb.Append(" union ")
                    dtmMonth = DateAdd(DateInterval.Month, 1, dtmMonth)
                End While

                ' Every select is followed by " union ", so trimming the last 6 characters removes
                ' the final "union " and leaves a trailing space. UNION, not UNION ALL, also drops
                ' rows duplicated across months.
                sqlstring = sqb.ToString.Substring(0, sqb.ToString.Length - 6)

                '*********************************************************************'
                '************Create View of Given Dates****************'
                '*********************************************************************'
                Call ExecuteQuery("Create View CashTrnView as " & sqlstring, True, 180)

                '*********************************************************************'
                '***********Creating a Temp Table***********'
                '*********************************************************************'
                '*******TDBatchnumber, authorised And fundstrf columns  are used in where  cluase for replacing delete Batch Transaction statu = 0                *****'

                Select Case DBType
                    ' Oracle copies the view with CREATE TABLE AS SELECT. SQL Server uses SELECT
                    ' INTO and then indexes trndate, Acno and (Type,status), which the main query
                    ' filters and correlates on. tmptable is created only in these two branches.
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        Call ExecuteQuery("Create table tmptable as select * from CashTrnView " & _
                                "where acno between " & pFAcno & " and " & pTAcno, True, 180)
                    Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                        Call ExecuteQuery("Select * into tmptable  from CashTrnView " & _
                                "where acno between " & pFAcno & " and " & pTAcno, True, 180)
                        Call ExecuteQuery(" create index ix_tmptable_trndate on tmptable (trndate);" & _
                                          "create index ix_tmptable_Acno on tmptable (Acno);" & _
                                          "create index ix_tmptable_type on tmptable (Type,status); ", True, 180)
                End Select

                TrnTableName = "tmptable"
            End If

            ' pFAmt and pTAmt appear only in this header text. The query itself uses the fixed
            ' Sum(Amount) threshold of 1000000.
            strRepHeader = "List Of Accounts Done Transaction Amount Between " & pFAmt & " and " & pTAmt & " and Date From : " & CDate(pFDate).ToString("dd-MMM-yyyy") & " and " & CDate(pTDate).ToString("dd-MMM-yyyy") & " With A/c No From " & pFAcno & " and " & pTAcno & ""

            ' The inner subquery finds qualifying accounts. A row qualifies when its crdr is in
            ' Crdr, or when it is a transfer leg with crdr in DrCrNot on a non-HO account whose
            ' tdbatchnumber matches a Crdr row on an HO account with the same date and amount and
            ' a nonzero fundstrf. The subquery groups these rows by acno and keeps accounts
            ' totalling at least 1000000; rows of 600000 and 500000 give 1100000, so that account
            ' is kept. The outer query then lists the same qualifying rows for those accounts,
            ' excludes account types with subtypeind 5, and joins Accounts and Customer for name,
            ' address and Pan.
            SqlStr = " select x.Acno,x.Auto,x.trnDate,x.crdr ,x.Amount,x.CurrencyCode,x.Particulars,a.Name,c.Code,c.ResAddress1, " & _
  "  c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.Pan  " & _
  " from " & TrnTableName & " x  ,Accounts a ,Customer c where x.Acno in (select  " & _
  " Acno from " & TrnTableName & " a  where acno between " & pFAcno & " and " & pTAcno & " " & _
  "  and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and (crdr " & Crdr & _
  " or " & _
  "         (tdbatchnumber in( " & _
  "  select tdbatchnumber from  " & TrnTableName & "  where  crdr " & Crdr & _
  " And type < 26 and status = 0     and trndate = a.trndate and a.amount = amount and " & GetIsNullForSQL() & "(authorised,0)=1 and fundstrf<> 0 " & _
  "  and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and acno in (select hoaccountnumber from branchhoaccounts))   " & _
  " and crdr " & DrCrNot & " and branchcode <> transactioncode and " & _
  "  acno  not in (select hoaccountnumber from branchhoaccounts) " & _
  "   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and acno between " & pFAcno & " and " & pTAcno & " " & _
  "  And type < 21 and status = 0 and " & GetIsNullForSQL() & "(authorised,0)=1  And acno < 9999000000000)  " & _
  ") and   " & GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1 " & _
  "   Group by acno Having Sum(Amount) >= 1000000)  and (x.crdr " & Crdr & _
  "  or " & _
  " " & vbTab & "(x.tdbatchnumber in( " & _
  "  select tdbatchnumber from  " & TrnTableName & "  where  crdr " & Crdr & "" & _
  "  And type < 26 and status = 0     and trndate = x.trndate and x.amount = amount and " & GetIsNullForSQL() & "(authorised,0)=1 and fundstrf<> 0 " & _
  "  and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and acno in (select hoaccountnumber from branchhoaccounts))   " & _
  " and x.crdr " & DrCrNot & " and x.branchcode <> x.transactioncode and " & _
  "   x.acno  not in (select hoaccountnumber from branchhoaccounts) " & _
  "   and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and x.acno between " & pFAcno & " and " & pTAcno & " " & _
  "  And x.type < 21 and x.status = 0 and " & GetIsNullForSQL() & "(x.authorised,0)=1  And x.acno < 9999000000000  " & _
  ")" & _
  "  )and   " & GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1  " & _
  "  and x.acno between " & pFAcno & " and " & pTAcno & " " & _
  " and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
  "  and a.acno = x.acno and a.customerNumber = c.code "

            ' A positive TrnLimitAmount also drops individual rows at or below it. The default 0
            ' leaves every qualifying row in.
            If TrnLimitAmount > 0 Then
                SqlStr += " and x.amount > " & TrnLimitAmount
            End If
            ' Oracle gets unqualified column names in ORDER BY. The other database types get the
            ' x-qualified form.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr += " Order by acno,trnDate  "
            Else
                SqlStr += " Order by x.acno,x.trnDate  "
            End If

            TempDataTable = OpenDataTable(SqlStr, "", True)

            ' In consolidation mode the rows go back to the caller, the function returns Nothing,
            ' and the Finally block leaves the tables undisposed so dtReturn stays usable.
            If blnCreditDebitConsol = True Then
                dtReturn = TempDataTable
                Exit Function
            End If

EventExitSub:
            ' Zero rows return Nothing without setting blnData.
            If TempDataTable.Rows.Count = 0 Then
                Exit Function
            End If

            oRptFile = New clsCallReport
            If oRptFile.GetReport(10126, Enums.EnumClass.RptFileTypeEnum.Transaction, True) = True Then
                oRptFile.m_Report.Database.Tables(0).SetDataSource(TempDataTable)
                Try
                    ' Errors while setting header text are ignored, so a layout missing one of
                    ' these objects still produces the report.
                    CType(oRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = strRepHeader
                    CType(oRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(oRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = pUserId & " / " & pTerminal
                Catch ex As System.Exception
                End Try
            Else
                ' If the layout cannot be loaded, the function returns Nothing and blnData stays
                ' as it was.
                Exit Function
            End If
            blnData = True
            GetTranAsciiRep = oRptFile.m_Report
            Exit Function

        Catch ex As Exception
            ' Every failure is wrapped with the method name and module name and rethrown. The
            ' Finally block still runs.
            Throw LANVOVEXError(ex, "GetTranAsciiRep", g_modName, True)
        Finally

            Try
                ' The view and work table are dropped on every exit, including the
                ' Dailytransactions and single-month paths where they were never created, so
                ' errors here are ignored.
                DropView("CashTrnView", True)
                DropTableExist("tmptable", True)
            Catch ex As Exception
            End Try

            ' Local tables are cleared and disposed only when the rows are not being handed back
            ' through dtReturn.
            If blnCreditDebitConsol = False Then

                If Not TempDataTable Is Nothing Then
                    TempDataTable.Rows.Clear()
                    TempDataTable.Clear()
                    TempDataTable.Dispose()
                    TempDataTable = Nothing
                End If


                If Not dtCrn Is Nothing Then
                    dtCrn.Rows.Clear()
                    dtCrn.Clear()
                    dtCrn.Dispose()
                    dtCrn = Nothing
                End If


                If Not dtDrn Is Nothing Then
                    dtDrn.Rows.Clear()
                    dtDrn.Clear()
                    dtDrn.Dispose()
                    dtDrn = Nothing
                End If


            End If

        End Try


    End Function

    ''' <summary>
    ''' Lists deposits with their projected interest and TDS for one projection end date (ToDate =
    ''' mApplyDate) within the account and deposit number ranges, bound to layout 10123.
    ''' </summary>
    Public Function GetTDSProjectionReport(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDepNo As Integer, ByVal mToDepNo As Integer, ByVal mApplyDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objRptFile As New clsCallReport
        Dim mTitle As TextObject
        Dim dtDepDetails As New DataTable
        Dim sqlstring As String

        Try
            ' Deposits join to TDSProjection on both acno and depositnumber, so each deposit
            ' yields one row per projection row, together with its income tax code, limit and
            ' rate.
            sqlstring = "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, " & _
            "D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate,  D.MaturityDate, D.DepositAmount, " & _
            "D.MaturityAmount, t.Interest, T.TDSAmount , i.descr ,i.Code,i.Limit,i.Rate  " & _
            "From depositmaster d, TDSProjection t , Accounts A , Accounttype at , Incometax i  " & _
            "where at.code = a.actype and a.acno = d.acno " & _
            "And  t.acno = d.acno And t.depositnumber = d.depositnumber and d.itcode = i.code " & _
            "And D.Acno Between " & mFromAcno & " and " & mToAcno & _
            " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & _
            " And ToDate = '" & GetDateStringForSQL(mApplyDate, False) & "'" & _
            " Order By A.Acno, D.DepositNumber"

            dtDepDetails = OpenDataTable(sqlstring, "", True)

            ' With no projection rows it returns Nothing and clears blnData before any layout is
            ' loaded.
            If dtDepDetails.Rows.Count <= 0 Then
                blnData = False
                GetTDSProjectionReport = Nothing
                Exit Function
            End If

            If objRptFile.GetReport(10123, Enums.EnumClass.RptFileTypeEnum.Deposit, True) = True Then
                objRptFile.m_Report.Database.Tables(0).SetDataSource(dtDepDetails)
                ' These text objects are looked up without a guard, so a missing name raises an
                ' error that the Catch below wraps and rethrows. mworkingdate is printed in the
                ' default date format.
                mTitle = objRptFile.m_Report.ReportDefinition.ReportObjects("txtRptTitle")
                mTitle.Text = "TDS Projection Report From A/c " & mFromAcno & " To " & mToAcno & " As On Date : " & mworkingdate
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtBankTitle"), TextObject).Text = gStrRepHeader
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtUserTitle"), TextObject).Text = userid & " / " & terminalid
            End If
            blnData = True
            GetTDSProjectionReport = objRptFile.m_Report

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetTDSProjectionReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts rejected between the two dates, with the reason and the user who rejected
    ''' them, using layout 10176. The account range has defaults of 0, so callers pass both ends to
    ''' get rows; with the defaults the filter becomes between 0 and 0.
    ''' </summary>
    Public Function GetAcRejectReasonReg(ByRef blndata As Boolean, ByVal varFromDate As Date, ByVal varToDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal dblStAcNo As Double = 0, Optional ByVal dblEnAcNo As Double = 0) As ReportDocument
        Dim objRptFile As clsCallReport
        Dim dtRptDetails As New DataTable
        Dim strSqlCmd As String = ""
        Dim strBrCmd As String = ""
        Dim mRepTitle As String = ""

        objRptFile = New clsCallReport
        Try

            ' The head office branch code adds no branch filter, so it sees every branch. Any
            ' other branch sees only its own accounts.
            If mBranchCode <> HOBRANCHCODE Then
                strBrCmd = " and A.branchcode =" & mBranchCode
            End If

            ' The layout is loaded before the query runs, so a missing layout returns Nothing
            ' without touching the database.
            If Not objRptFile.GetReport(10176, Enums.EnumClass.RptFileTypeEnum.General, True) Then
                GetAcRejectReasonReg = Nothing
                Exit Function
            End If

            mRepTitle = "Rejected Account List With Reason Register "

            ' The EN-US culture keeps the month abbreviations in dd-MMM-yyyy English whatever the
            ' thread culture is.
            mRepTitle = mRepTitle & "A/C Reject Between Date : " & varFromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " and " & varToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

            ' Inner joins to users and Accounttype mean a rejection whose Spr or account type has
            ' no match is left out.
            strSqlCmd = "select AR.Acno,A.Name,A.Customernumber,A.BaseType,A.AcType,AR.Reason,AR.Spr,AR.RejectDate, U.AlphaCode, AT.Accountname " & _
                                        " from accountrejectreasons AR,Accounts A,users U,Accounttype AT " & _
                                        " where AR.Acno = A.Acno " & _
                                        " and U.Code = AR.Spr " & _
                                        " and A.AcType = AT.Code " & _
                                        " and AR.RejectDate between  '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' and AR.AcNo Between " & dblStAcNo & " and " & dblEnAcNo & strBrCmd


            ' The final SQL text is logged under the method name before it runs.
            AddToLog("GetAcRejectReasonReg", strSqlCmd)
            dtRptDetails = OpenDataTable(strSqlCmd, "", True)

            If dtRptDetails.Rows.Count <= 0 Then
                blndata = False
                GetAcRejectReasonReg = Nothing
                Exit Function
            End If

            objRptFile.m_Report.Database.Tables(0).SetDataSource(dtRptDetails)

            Try
                CType(objRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"),  TextObject).Text = gStrRepHeader
                CType(objRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"),  TextObject).Text = mRepTitle
                ' The footer prints the working date with the current clock time, not a time taken
                ' from the data.
                CType(objRptFile.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"),  TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objRptFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"),  TextObject).Text = "UserID : " & UserID & " / " & TerminalId

            Catch ex As Exception
            End Try


            blndata = True
            GetAcRejectReasonReg = objRptFile.m_Report

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetAcRejectReasonReg", g_modName, True)
        End Try


    End Function


    ''' <summary>
    ''' Lists locker operation stop history for an account range, selected by mark date, unmark date
    ''' or either, using layout 13488.
    ''' </summary>
    Public Function GetLockerOprStopMarkUnMarkReg(ByRef blndata As Boolean, ByVal varFromDate As Date, ByVal varToDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal pMark_UnMark As Short) As ReportDocument
        Dim objRptFile As clsCallReport
        Dim dtRptDetails As New DataTable
        Dim strSqlCmd As String = ""
        Dim strBrCmd As String = ""
        Dim mRepTitle As String = ""

        objRptFile = New clsCallReport
        Try

            If Not objRptFile.GetReport(13488, Enums.EnumClass.RptFileTypeEnum.General, True) Then
                GetLockerOprStopMarkUnMarkReg = Nothing
                Exit Function
            End If

            ' pMark_UnMark 0 filters on either date, 1 on the mark date and 2 on the unmark date.
            ' Any other value adds no title prefix, no date filter and no branch filter.
            If pMark_UnMark = 0 Then
                mRepTitle = "Locker Operation Stop Mark/UnMark Register for Mark/Un-Mark Date "
            ElseIf pMark_UnMark = 1 Then
                mRepTitle = "Locker Operation Stop Mark Register For Mark Date "
            ElseIf pMark_UnMark = 2 Then
                mRepTitle = "Locker Operation Stop UnMark Register For Un-Mark Date "
            End If

            mRepTitle = mRepTitle & " between " & varFromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " and " & varToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

            ' Left outer joins to users keep history rows whose marking or unmarking user is
            ' missing, for example a stop that has not been unmarked yet. The user code columns
            ' then come back null.
            strSqlCmd = "select LS.BranchCode,LS.Acno,A.Name,A.Customernumber,A.AcType,LS.Auto,LS.StopMarkedBy,LS.StopMarkedDate,LS.StopMarkedTime,LS.MarkReason,LS.StopUnMarkedBy,LS.StopUnMarkedDate,LS.StopUnMarkedTime,LS.UnMarkReason, U1.AlphaCode as StopMarkedUser,U2.AlphaCode as StopUnMarkedUser, AT.Accountname, AT.AlphaCode as AcTypeAlpha " & _
                                                    " from Accounttype AT,Accounts A,LockerOprStopHistory LS " & _
                                                    " Left Outer Join users U1 on U1.Code = LS.StopMarkedBy " & _
                                                    " Left Outer Join users U2 on U2.Code = LS.StopUnMarkedBy " & _
                                                    " where LS.Acno = A.Acno " & _
                                                    " and A.AcType = AT.Code " & _
                                                    " and LS.AcNo Between " & dblStAcNo & " and " & dblEnAcNo

            If mBranchCode <> HOBRANCHCODE Then
                strBrCmd = " and A.branchcode =" & mBranchCode
            End If

            If pMark_UnMark = 0 Then
                ' The branch filter is appended only inside these three branches, together with
                ' the date condition.
                strSqlCmd += strBrCmd & " and  (LS.StopMarkedDate between  '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' " & _
                             " OR LS.StopUnMarkedDate between  '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "') "
            ElseIf pMark_UnMark = 1 Then
                strSqlCmd += strBrCmd & " and  LS.StopMarkedDate between  '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' "
            ElseIf pMark_UnMark = 2 Then
                strSqlCmd += strBrCmd & " and  LS.StopUnMarkedDate between  '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' "
            End If

            AddToLog("GetLockerOprStopMarkUnMarkReg", strSqlCmd)
            dtRptDetails = OpenDataTable(strSqlCmd, "", True)

            If dtRptDetails.Rows.Count <= 0 Then
                blndata = False
                GetLockerOprStopMarkUnMarkReg = Nothing
                Exit Function
            End If

            objRptFile.m_Report.Database.Tables(0).SetDataSource(dtRptDetails)

            Try
                ' These objects are read from the whole report definition rather than from one
                ' page header section. Lookup errors are ignored.
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtbankname"),  TextObject).Text = gStrRepHeader
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtRepTitle"),  TextObject).Text = mRepTitle
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtSysdate"),  TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objRptFile.m_Report.ReportDefinition.ReportObjects("txtuserid"),  TextObject).Text = "UserID : " & UserID & " / " & TerminalId

            Catch ex As Exception
            End Try

            blndata = True
            GetLockerOprStopMarkUnMarkReg = objRptFile.m_Report

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetLockerOprStopMarkUnMarkReg", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every balance sheet final group as Auto and Descr, ordered by description, without
    ''' reaching any report layout.
    ''' </summary>
    Public Function GetListNepalFinalGroup() As DataTable

        Dim sqlstring As String = String.Empty
        sqlstring = "Select Auto,Descr from BalanceSheetFinalGroup order by descr"

        GetListNepalFinalGroup = OpenDataTable(sqlstring, "", True)

    End Function


End Class
