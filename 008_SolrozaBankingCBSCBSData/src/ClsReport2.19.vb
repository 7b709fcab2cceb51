' Builds the transaction summary Crystal report for a date range and a range of branch codes. It
' produces either per-mode branch totals or a per-account listing grouped under trial-balance
' heads. The single method first loads the report file. It then picks one of many near-identical
' SQL statements, chosen by database type, whether the working date falls inside the range, Type
' and CrdrType, and runs it once to copy the matching postings into a temporary table. A second
' query groups that table; in the trial-balance path the grouped rows are reshaped in memory into
' one row per account with credit, debit and net amounts. The result is bound to the report's
' first table, and the Finally block drops the temporary table on every exit once its name has
' been made.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Web

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns a Crystal report summarising authorised, non-cancelled transactions from Stdate to
    ''' EnDate for branch codes mBranchCode through ToBranchCode. CrDr codes 1 to 3 are Cash,
    ''' Clearing and Transfer credits. Codes 4 to 6 are the same modes as debits. Returns Nothing,
    ''' leaving blndata unchanged, when the report file cannot be loaded. Sets blndata to False and
    ''' returns Nothing when no rows match.
    ''' </summary>
    Public Function GetTransactionDurationWise _
                    (ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal CrdrType As Integer, ByVal CurCode As String, ByVal mWorkingDate As Date, ByVal Type As Integer, ByVal mBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal trialBalHeadWise As Boolean = False, Optional ByVal detailSummary As Int16 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Each branch below assigns this fresh. The CrdrType 1 branches then append to it in
        ' several steps, and the finished statement runs exactly once at the ExecuteQuery call.
        Dim mSQl As String
        ' Starts empty so the Finally block can tell whether a temporary table name was ever made.
        ' It is assigned only after the report file loads.
        Dim TempTab As String = ""
        ' First holds the grouped query result. In the trial-balance path it is then replaced by
        ' the per-account table. Its row count decides whether a report is returned.
        Dim dt As New DataTable
        Dim dr As DataRow
        ' Rows of dt for one branch, mode label and currency inside the trial-balance loops.
        Dim drAcNo() As DataRow
        ' Loads the report file through GetReport and exposes the loaded document as m_Report,
        ' which is what this function returns.
        Dim objReport As New clsCallReport
        ' Chooses which report layout GetReport loads. It is set to one of two values below,
        ' depending on trialBalHeadWise.
        Dim ReportIndex As Integer = 0
        ' Empty by default. Appending it to every WHERE clause therefore adds nothing outside the
        ' trial-balance path.
        Dim stracno As String = ""
        ' Source for the non-daily half of every query. It is replaced by a per-month table name
        ' when the range stays inside one month.
        Dim Table As String
        ' Passed to AddToLog and to the wrapped exception so that log entries and errors name this
        ' function.
        Const ModName As String = "GetTransactionDurationWise"

        ' Used when the range spans more than one month.
        Table = "MonthlyTransactions"
        ' Any exception in the body, including a failing SQL statement, goes to the Catch below.
        ' There it is wrapped and rethrown after Finally has run.
        Try
            ' Set first so that every exit without a report, such as a failed GetReport, returns
            ' Nothing.
            GetTransactionDurationWise = Nothing
            ' trialBalHeadWise decides the report layout here. After the temporary table is
            ' filled, it also decides which second query runs and whether the rows are reshaped
            ' per account.
            If trialBalHeadWise Then
                ' The trial-balance layout uses its own report index and restricts accounts
                ' through stracno.
                ReportIndex = 13597
                ' Starts with " and" so it can be appended after any WHERE clause. It applies to
                ' both sources of the union and limits rows to accounts that have a glpl row with
                ' balancesheettype above 0.
                stracno = " and acno in (select acno from glpl where balancesheettype > 0)  "
            Else
                ' Summary layout. stracno stays empty, so no account filter is applied.
                ReportIndex = 10127
            End If
            ' Everything below runs only when the report file loads. Otherwise the function
            ' returns Nothing.
            If objReport.GetReport(ReportIndex, RptFileTypeEnum.CrystalReport, True) = True Then


                ' A range inside one calendar month reads the month table named from EnDate. For
                ' example, 3 Mar to 28 Mar uses the March table. 3 Mar to 2 Apr stays on
                ' MonthlyTransactions.
                If Month(Stdate) = Month(EnDate) And Year(EnDate) = Year(Stdate) Then
                    ' The name returned here is pasted unquoted into every FROM clause below. It
                    ' must therefore be a valid table name on the current database.
                    Table = GetTrnMonthTableName(EnDate, True)
                End If
                ' The two database branches differ in how the temporary table is made. Oracle uses
                ' CREATE TABLE ... AS SELECT on an ordinary table, and SQL Server uses SELECT ...
                ' INTO a # table. The filters are the same in both.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Time, a random part and the terminal id are combined to lower the chance
                    ' that two sessions pick the same table name. "hh" is the 12-hour clock.
                    TempTab = "TemTransDurWise" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    ' CREATE TABLE fails if the name already exists, so a leftover table with this
                    ' name is dropped first.
                    DropTableExist(TempTab, True)

                    ' Dailytransactions is unioned in only when the working date lies inside the
                    ' inclusive range. Otherwise only Table is read.
                    If mWorkingDate >= Stdate And mWorkingDate <= EnDate Then
                        ' Type 0 matches only the exact CrDr code. Any other Type also takes code
                        ' + 3, so credits and debits of one mode come together. For example,
                        ' CrdrType 2 with Type 1 selects codes 2 and 5, Clearing credit and debit.
                        If Type = 0 Then

                            ' CrdrType 20 takes every mode. 10 takes only credit codes up to 3. 15
                            ' takes only debit codes above 3. These three branches ignore Type.
                            If CrdrType = 20 Then
                                ' Each query keeps both date bounds and both branch bounds
                                ' inclusive. It requires authorised = 1 and treats a null status
                                ' as 0 through the function name GetIsNullForSQL returns for the
                                ' current database. It also admits type below 27 or null. Dates go
                                ' in as quoted strings from GetDateStringForSQL.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno & " Union all " & _
                                " Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit-only variant. CrDr <= 3 is applied to both halves of the
                                ' union, so only Cash, Clearing and Transfer credits are copied.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <= 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)   " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <=3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & "  and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit-only variant. CrDr > 3 is applied to both halves, so codes
                                ' 4 to 6, and any higher code, are copied.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' Any CrdrType other than 20, 10 or 15 is used directly as the
                                ' CrDr code and concatenated as a number. For example, 4 with Type
                                ' 0 selects Cash debits only.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Voucher type 1038 is excluded only for CrdrType 1, and on both
                                ' halves of the union. The same condition is repeated in every
                                ' database, date and Type branch, so a change here must be made in
                                ' all of them.
                                If CrdrType = 1 Then
                                    ' Appended after stracno, so the condition ends the first
                                    ' SELECT's WHERE clause before "Union all" is added on the
                                    ' next step.
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                                ' UNION ALL keeps every row from both sources. A posting present
                                ' in both Table and Dailytransactions would be counted twice in
                                ' the totals.
                                mSQl = mSQl & " Union all" & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Repeats the exclusion on the Dailytransactions half. Without it,
                                ' daily rows of that voucher type would still reach the Cash
                                ' credit totals.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If

                        Else
                            ' Type other than 0 with the working date in range. The 20, 10 and 15
                            ' branches match the Type 0 ones, and only the last branch pairs a
                            ' code with code + 3.
                            If CrdrType = 20 Then
                                ' Same combined all-mode query as the Type 0 CrdrType 20 branch.
                                ' Type has no effect on it.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & "and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Same credit-only query as in the Type 0 branch, written with the
                                ' condition in parentheses.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <=3) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)   " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <=3)  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Same debit-only query as in the Type 0 branch.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr >3) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr >3)  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' CrdrType + 3 is computed in VB before concatenation. For
                                ' example, CrdrType 1 yields "(CrDr = 1 or CrDr = 4)", which is
                                ' Cash credit and Cash debit.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ") and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                                ' Here code 1 is paired with code 4. The voucher type exclusion
                                ' therefore removes those vouchers from Cash debits as well as
                                ' Cash credits.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                                ' The daily half repeats the same code pair and filters so both
                                ' sources select the same kind of rows.
                                mSQl = mSQl & "   Union all" & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ")  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Applies the same exclusion to the daily half. Both halves must
                                ' carry it or the totals would mix filtered and unfiltered rows.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If
                        End If
                    Else
                        ' The working date is outside the range, so only Table is read.
                        If Type = 0 Then
                            ' Without Dailytransactions, each branch below is a single SELECT with
                            ' no union.
                            If CrdrType = 20 Then
                                ' Every mode within the range, read from Table alone.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit codes up to 3 only, from Table.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <= 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit codes above 3 only, from Table.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' A single exact code from Table. For example, CrdrType 2 selects
                                ' Clearing credits only.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Only an exact CrdrType of 1 gets the voucher type exclusion.
                                ' Debit codes passed directly never do.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If

                        Else
                            ' Type other than 0 with Table only. The 20, 10 and 15 branches read
                            ' the same rows as with Type 0.
                            If CrdrType = 20 Then
                                ' Identical in effect to the Type 0 all-mode query from Table.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Same credit-only filter as the Type 0 branch, with parentheses.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <= 3 ) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Same debit-only filter as the Type 0 branch, with parentheses.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr > 3 ) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' Code pair from Table only. For example, CrdrType 3 selects codes
                                ' 3 and 6, Transfer credit and debit.
                                mSQl = "Create table " & TempTab & " as " & _
                                "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ") and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                                ' As in the other paired branches, CrdrType 1 here covers codes 1
                                ' and 4. Both therefore lose voucher type 1038.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The '#' prefix makes a SQL Server local temporary table. It is visible only
                    ' to the connection that created it, so the queries reading it must run on
                    ' that same connection.
                    TempTab = "#TemTransactionDurationWise" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

                    ' The working date is outside the range, so only Table is read.
                    If mWorkingDate >= Stdate And mWorkingDate <= EnDate Then
                        ' This block runs when the working date lies inside the range, so Table
                        ' and Dailytransactions are both read. Type 0 again matches only the exact
                        ' code.
                        If Type = 0 Then
                            ' All modes, both sources.
                            If CrdrType = 20 Then
                                ' SELECT INTO with UNION ALL puts INTO on the first SELECT. The
                                ' whole union fills the temporary table.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & "  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit codes only. With SELECT INTO, the new table takes its
                                ' column names from the first SELECT of the union.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <= 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <=3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & "  and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit codes only, from both sources.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)   " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' Exact code from Table. The union is completed below, after the
                                ' optional voucher type condition has been added to this first
                                ' half.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno
                                ' The exclusion must land before "Union all" so it belongs to the
                                ' first SELECT.
                                If CrdrType = 1 Then
                                    ' Same condition as in the Oracle branch, kept in step with
                                    ' it.
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                                ' Adds the daily half with the same code and filters.
                                mSQl = mSQl & " Union all" & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' The daily half gets its own copy of the exclusion.
                                If CrdrType = 1 Then
                                    ' Without this line, daily vouchers of type 1038 would still
                                    ' count toward Cash credits.
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If

                        Else
                            ' Type other than 0 with the working date in range, for SQL Server.
                            If CrdrType = 20 Then
                                ' All modes from both sources. Type has no effect here.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & "  from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & "and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit codes only, both sources.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <=3) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <=3)  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit codes only, both sources.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr >3) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr >3)  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' Code pair, for example 2 and 5 for Clearing. The union is
                                ' finished after the optional exclusion.
                                mSQl = "Select AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ") and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)  " & stracno
                                ' Applies to both codes 1 and 4 because they are selected together
                                ' here.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                                ' Daily half with the same code pair.
                                mSQl = mSQl & " Union all " & _
                                " SElect AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode from Dailytransactions where trndate >= '" & GetDateStringForSQL(Stdate, False) & "' and trndate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ")  and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Mirrors the exclusion on the daily half.
                                If CrdrType = 1 Then
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If
                        End If
                    Else
                        ' Working date outside the range on SQL Server. Each branch is a single
                        ' SELECT ... INTO from Table.
                        If Type = 0 Then
                            ' All modes, Table only.
                            If CrdrType = 20 Then
                                ' No union here, so INTO is simply part of the one SELECT.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit codes only.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr <= 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit codes only.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr > 3 and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' A single exact code.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and CrDr = " & CrdrType & " and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Only code 1 gets the exclusion in the Type 0 path.
                                If CrdrType = 1 Then
                                    ' Placed after stracno, at the end of the only WHERE clause.
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If

                        Else
                            ' Type other than 0, Table only.
                            If CrdrType = 20 Then
                                ' Same rows as the Type 0 all-mode query.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) " & stracno
                            ElseIf CrdrType = 10 Then
                                ' Credit codes only, in parentheses.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr <= 3 ) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            ElseIf CrdrType = 15 Then
                                ' Debit codes only, in parentheses.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr > 3 ) and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                            Else
                                ' Code pair from Table, for example 1 and 4 for Cash.
                                mSQl = "Select  AcNo,TrnDate,Amount,CrDr,BranchCode,CurrencyCode into " & TempTab & " from " & Table & _
                                " where TrnDate >= '" & GetDateStringForSQL(Stdate, False) & "' and TrnDate <= '" & GetDateStringForSQL(EnDate, False) & "' and (CrDr = " & CrdrType & " or CrDr = " & CrdrType + 3 & ") and BranchCode >= " & mBranchCode & " and BranchCode <= " & ToBranchCode & " and authorised = 1 and " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null)" & stracno
                                ' Covers both codes of the Cash pair.
                                If CrdrType = 1 Then
                                    ' Last step of statement building; mSQl is complete after
                                    ' this.
                                    mSQl = mSQl & " and vouchertype <> 1038 "
                                End If
                            End If
                        End If
                    End If
                End If

                ' The statement runs once here to create and fill TempTab. Every later read of
                ' TempTab depends on this succeeding, and a failure goes straight to the Catch.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The same True flag is passed to DropTableExist and OpenDataTable in this
                    ' function. The SQL Server call below passes False instead.
                    ExecuteQuery(mSQl, True, 180)
                Else
                    ' SELECT INTO creates the table itself. Unlike the Oracle branch, no drop is
                    ' done before it.
                    ExecuteQuery(mSQl, False, 180)
                End If
                ' Trial-balance path. The grouped rows are reshaped into one row per account
                ' carrying both credit and debit amounts. The other path hands the grouped query
                ' to the report unchanged.
                If trialBalHeadWise Then
                    ' Left empty when CurCode is "All", which puts no currency condition into the
                    ' grouped query.
                    Dim mstrLast As String = ""
                    ' Output table of this path. It gets its columns only when the grouped query
                    ' returned rows.
                    Dim dtTrfNil As New DataTable
                    ' Distinct branch codes in TempTab, the outer loop of the reshaping.
                    Dim dtBranchCode As New DataTable
                    ' Distinct mode labels in TempTab, the middle loop.
                    Dim dtCrDr As New DataTable
                    ' Distinct currencies in TempTab, the inner loop.
                    Dim dtCurrency As New DataTable
                    Dim drbranchcode As DataRow
                    Dim drCrDr As DataRow
                    Dim drCurrency As DataRow
                    ' Last account number emitted in the current branch, mode and currency group.
                    ' 0 means none yet.
                    Dim lngAcNo As Long
                    Dim intI As Int16

                    ' The literal "All" means no currency filter. Any other value is quote-escaped
                    ' and matched exactly.
                    If CurCode <> "All" Then
                        ' Doubling each single quote keeps a quote inside CurCode within the SQL
                        ' string literal.
                        mstrLast = " and b.CurrencyCode = '" & Replace(CurCode, "'", "''") & "'"
                    End If

                    ' The mode label folds codes 1/4, 2/5 and 3/6 together. TrnType separates them
                    ' again: codes up to 3 are Credit, the rest are Debit. The inner joins drop
                    ' accounts with no glpl row or no balance sheet subgroup.
                    mSQl = " select bs.auto TrialBalHeadAuto,bs.descr TrialBalHeadName,b.AcNo,a.name,(case when b.CrDr = 1 then 'Cash' when b.CrDr = 2 then 'Clearing' when b.CrDr = 3 then 'Transfer' when b.Crdr = 4 then 'Cash' when b.Crdr = 5 then 'Clearing' when b.Crdr = 6 then 'Transfer' end ) as CrDr  ,(case when b.Crdr <=3 then 'Credit' else 'Debit' end ) as TrnType,Count(b.AcNo) As TotalAccount,Sum(b.Amount) as TotalAmount,b.BranchCode,b.CurrencyCode  from " & TempTab & " b ,accounts a inner join glpl g on a.acno = g.acno  inner join balancesheetsubgroupmst bs on g.subgroupauto = bs.auto  where a.acno = b.acno " & mstrLast & " Group by b.BranchCode,b.crdr,b.CurrencyCode,bs.auto,bs.descr,b.acno,a.name order by b.acno "

                    ' The full statement is logged under ModName before it runs.
                    AddToLog(ModName, mSQl)
                    ' Grouping by account as well as branch, numeric CrDr and currency gives at
                    ' most one row per account for each code, once per head it joins to. An
                    ' account with Cash credits and Cash debits gets two rows with the same 'Cash'
                    ' label.
                    dt = OpenDataTable(mSQl, "", True)
                    ' An empty result skips column setup and the loops, and leads to the no-data
                    ' return below.
                    If dt.Rows.Count > 0 Then
                        ' Columns are added only when the query returned rows. Otherwise dtTrfNil
                        ' stays empty with no columns, and the row check further down returns
                        ' Nothing.
                        dtTrfNil.Columns.Add(New DataColumn("BranchCode", GetType(Integer)))
                        ' Holds the mode label Cash, Clearing or Transfer, not the numeric code.
                        dtTrfNil.Columns.Add(New DataColumn("CrDr", GetType(String)))
                        ' Currency code as stored in TempTab.
                        dtTrfNil.Columns.Add(New DataColumn("CurrencyCode", GetType(String)))
                        ' bs.auto must fit in Int16. A value above 32767 fails when the row is
                        ' filled.
                        dtTrfNil.Columns.Add(New DataColumn("TrialBalHeadAuto", GetType(Int16)))
                        ' Head description from balancesheetsubgroupmst.
                        dtTrfNil.Columns.Add(New DataColumn("TrialBalHeadName", GetType(String)))
                        ' Long, matching lngAcNo, which is compared against this value to detect a
                        ' change of account.
                        dtTrfNil.Columns.Add(New DataColumn("AcNo", GetType(Long)))
                        ' Account name from accounts.
                        dtTrfNil.Columns.Add(New DataColumn("Name", GetType(String)))
                        ' Summed debit amount for this account and mode, or 0 when there was none.
                        dtTrfNil.Columns.Add(New DataColumn("DrAmount", GetType(Decimal)))
                        ' Summed credit amount for this account and mode, or 0 when there was
                        ' none.
                        dtTrfNil.Columns.Add(New DataColumn("CrAmount", GetType(Decimal)))
                        ' Filled from the two amount columns once both are known.
                        dtTrfNil.Columns.Add(New DataColumn("NetBalance", GetType(Decimal)))
                        ' Receives the detailSummary argument on every row, so the value reaches
                        ' the report with the data.
                        dtTrfNil.Columns.Add(New DataColumn("DetailSummary", GetType(Int16)))

                        ' These distinct values come from the temp table, not from dt. A
                        ' combination filtered out by the currency condition just yields no rows
                        ' below.
                        dtBranchCode = OpenDataTable("select distinct branchcode from " & TempTab, "", True)
                        ' Uses the same CASE as the grouped query, so these labels match dt's CrDr
                        ' column text exactly. A code outside 1 to 6 gives a null label here.
                        dtCrDr = OpenDataTable("select distinct case when b.CrDr = 1 then 'Cash' when b.CrDr = 2 then 'Clearing' when b.CrDr = 3 then 'Transfer' when b.Crdr = 4 then 'Cash' when b.Crdr = 5 then 'Clearing' when b.Crdr = 6 then 'Transfer' end CrDr from " & TempTab & " b ", "", True)
                        ' Distinct currencies, read from TempTab before any currency filter.
                        dtCurrency = OpenDataTable("select distinct CurrencyCode from " & TempTab, "", True)
                        ' Every branch, mode label and currency in TempTab is tried. Combinations
                        ' with no rows in dt add nothing.
                        For Each drbranchcode In dtBranchCode.Rows
                            ' One pass per mode label, each covering both the credit and the debit
                            ' code of that mode.
                            For Each drCrDr In dtCrDr.Rows
                                ' Innermost loop. Each pass selects and emits the accounts for one
                                ' branch, mode and currency.
                                For Each drCurrency In dtCurrency.Rows

                                    ' Rows are grouped by the numeric CrDr, so one mode label
                                    ' matches both the credit code and the debit code. For
                                    ' example, 'Cash' matches codes 1 and 4. An account can
                                    ' therefore appear here as a Credit row and a Debit row.
                                    drAcNo = dt.Select("branchcode=" & drbranchcode("branchcode") & " and crdr='" & drCrDr("CrDr") & "' and currencycode='" & drCurrency("currencycode") & "'")

                                    ' Reset for each branch, mode and currency. The query is
                                    ' ordered by b.acno, so an account's credit and debit rows sit
                                    ' next to each other. Only the first row of each account makes
                                    ' an output row. With any other order, the same account could
                                    ' be emitted twice.
                                    lngAcNo = 0
                                    ' When the group is empty, Length - 1 is -1 and the loop body
                                    ' never runs.
                                    For intI = 0 To drAcNo.Length - 1
                                        ' Compares a Long with an Object column value. This
                                        ' compiles through late binding, which Option Strict Off
                                        ' allows.
                                        If lngAcNo <> drAcNo(intI)("AcNo") Then
                                            ' One output row per account. Its identity and head
                                            ' columns are copied from whichever of the account's
                                            ' rows comes first in the group.
                                            dr = dtTrfNil.NewRow
                                            ' Branch code of the current group.
                                            dr("BranchCode") = drAcNo(intI)("BranchCode")
                                            ' Mode label, the same for all rows in the group.
                                            dr("CrDr") = drAcNo(intI)("CrDr")
                                            dr("CurrencyCode") = drAcNo(intI)("CurrencyCode")
                                            dr("TrialBalHeadAuto") = drAcNo(intI)("TrialBalHeadAuto")
                                            dr("TrialBalHeadName") = drAcNo(intI)("TrialBalHeadName")
                                            ' Account number of this output row. It is also the
                                            ' value stored in lngAcNo after the row is added.
                                            dr("AcNo") = drAcNo(intI)("AcNo")
                                            dr("Name") = drAcNo(intI)("Name")
                                            Dim drSearch() As DataRow
                                            ' Only the first match is used. A missing Credit row
                                            ' leaves CrAmount at 0.
                                            drSearch = dt.Select("branchcode=" & drbranchcode("branchcode") & " and crdr='" & drCrDr("CrDr") & "' and currencycode='" & drCurrency("currencycode") & "' and acno=" & drAcNo(intI)("AcNo") & " and trntype='Credit'")
                                            ' The lookup adds account and TrnType to the group
                                            ' filter, so it finds this account's Credit row for
                                            ' the same mode.
                                            If drSearch.Length > 0 Then
                                                ' TotalAmount is the summed Amount from the grouped
                                                ' query, covering every credit posting of this
                                                ' account in this mode.
                                                dr("CrAmount") = drSearch(0)("TotalAmount")
                                            Else
                                                dr("CrAmount") = 0
                                            End If

                                            ' Only the first match is used. A missing Debit row
                                            ' leaves DrAmount at 0.
                                            drSearch = dt.Select("branchcode=" & drbranchcode("branchcode") & " and crdr='" & drCrDr("CrDr") & "' and currencycode='" & drCurrency("currencycode") & "' and acno=" & drAcNo(intI)("AcNo") & " and trntype='Debit'")
                                            If drSearch.Length > 0 Then
                                                ' Same summed amount, taken from the Debit row.
                                                dr("DrAmount") = drSearch(0)("TotalAmount")
                                            Else
                                                dr("DrAmount") = 0
                                            End If

                                            ' Credit minus debit. For example, credits of 5000 and
                                            ' debits of 1200 give a NetBalance of 3800, and a
                                            ' debit-only account comes out negative.
                                            dr("NetBalance") = dr("CrAmount") - dr("DrAmount")
                                            ' The same value goes on every row of the output.
                                            dr("DetailSummary") = detailSummary

                                            ' Each account yields one output row for each branch,
                                            ' mode and currency combination it appears in.
                                            dtTrfNil.Rows.Add(dr)
                                            ' Recording the account stops its other row, credit or
                                            ' debit, from producing a second output row in this
                                            ' group.
                                            lngAcNo = drAcNo(intI)("AcNo")
                                        End If
                                    Next
                                Next
                            Next
                        Next
                    End If
                    ' From here dt holds one row per account, with separate credit, debit and net
                    ' amounts, instead of the grouped query result.
                    dt = dtTrfNil
                Else
                    ' The literal "All" means no currency filter. Any other value is quote-escaped
                    ' and matched exactly.
                    If CurCode = "All" Then
                        ' Renaming the BanchName alias changes the column name the report
                        ' receives. One row per branch, currency and numeric CrDr code, so credit
                        ' and debit of a mode stay separate rows.
                        mSQl = " select (case when b.CrDr = 1 then 'Cash' when b.CrDr = 2 then 'Clearing' when b.CrDr = 3 then 'Transfer' when b.Crdr = 4 then 'Cash' when b.Crdr = 5 then 'Clearing' when b.Crdr = 6 then 'Transfer' end ) as CrDr  ,(case when b.Crdr <=3 then 'Credit' else 'Debit' end ) as TrnType,Count(b.AcNo) As TotalAccount,Sum(b.Amount) as TotalAmount,b.BranchCode,b.CurrencyCode,a.Name as BanchName from " & TempTab & " b ,BranchMaster a where a.Code = b.BranchCode Group by b.BranchCode,b.CurrencyCode,b.crdr,a.Name"
                    Else
                        ' Same grouping as the "All" query, with an added exact currency
                        ' condition.
                        mSQl = " select (case when b.CrDr = 1 then 'Cash' when b.CrDr = 2 then 'Clearing' when b.CrDr = 3 then 'Transfer' when b.Crdr = 4 then 'Cash' when b.Crdr = 5 then 'Clearing' when b.Crdr = 6 then 'Transfer' end ) as CrDr ,(case when b.Crdr <=3 then 'Credit' else 'Debit' end ) as TrnType,Count(b.AcNo) As TotalAccount,Sum(b.Amount) as TotalAmount,b.BranchCode,b.CurrencyCode,a.Name as BanchName from " & TempTab & " b ,BranchMaster a where b.CurrencyCode = '" & Replace(CurCode, "'", "''") & "' and a.Code = b.BranchCode Group by b.BranchCode,b.CurrencyCode,b.crdr,a.Name"
                    End If

                    ' Logged under ModName before execution, as in the trial-balance path.
                    AddToLog(ModName, mSQl)
                    ' Returns one row per branch, currency and numeric CrDr code, each with a row
                    ' count and an amount sum.
                    dt = OpenDataTable(mSQl, "", True)
                End If

                ' No rows means blndata is False and Nothing is returned. Exit Function inside Try
                ' still runs Finally, so the temporary table is dropped.
                If dt.Rows.Count <= 0 Then
                    ' Tells the caller there was nothing to show even though the report file
                    ' loaded.
                    blndata = False
                    ' The loaded report is not returned when there are no rows.
                    GetTransactionDurationWise = Nothing
                    ' Leaves through Finally, which drops TempTab.
                    Exit Function
                End If
                ' The first report table takes dt, whose columns differ between the trial-balance
                ' and summary paths.
                objReport.m_Report.Database.Tables(0).SetDataSource(dt)
                ' Errors setting the header text boxes are ignored. A report file without these
                ' objects is still returned, showing its design-time text.
                Try
                    ' Header text comes from gStrRepHeader, a value set outside this function.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                    ' Concatenating Date values formats them with the current culture.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Transaction Summary " & Stdate & " To " & EnDate
                    ' Shows the caller's user id and terminal id, joined by a slash.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                Catch ex As Exception
                End Try
                ' Set only after the data source has been bound, so True always comes with a
                ' returned report.
                blndata = True


                ' Returns the document held by objReport. Clearing objReport in Finally drops only
                ' that wrapper reference, and the caller keeps the document.
                GetTransactionDurationWise = objReport.m_Report
            End If
            ' Reached after a returned report and also after a failed GetReport.
            dt = Nothing
        Catch ex As Exception
            ' Wrapped and rethrown. Finally still drops the temporary table.
            Throw LANVOVEXError(ex, ModName, g_modName, True)
        Finally
            ' TempTab stays empty when GetReport fails, so nothing is dropped in that case.
            If Not TempTab.Trim = "" Then
                ' Runs on every exit once a name was made, including the no-data return and after
                ' an exception. Each call therefore removes the table it created.
                DropTableExist(TempTab, True)
            End If
            ' Releases the wrapper reference whether or not a report was returned.
            objReport = Nothing
        End Try
    End Function
End Class
