' Supplies the queries behind service-charge calculation, in four groups. The first reads charge
' set-up: the BrGradeAcTypeCharges row, the account's per-group column, the sub-pattern rule and
' slabs, and the PL account. The second counts or sums an account's activity over a date range,
' mostly by adding a DailyTransactions figure to a MonthlyTransactions or month-table figure. The
' third turns Balances rows into day counts below a minimum, an average debit balance, an unused
' limit or a sum of balance times days. The fourth builds work tables: CreateTempTableForMinBal,
' CreateUnionForTrn, GenerateDataForchargesNew and CreateTableForSingleVch. These must exist
' before FindAcEntriesInPeriod (temp-table mode), FindAllNoOfWithdrawalsEntry,
' GetRecordForMinimumBal or GetAvgBalForAc read them.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.CommonClass
Imports Solroza.Banking.CBS.CustomerDetails

''' <summary>
''' Data access for service-charge calculation. Each method builds SQL for SQL Server or Oracle,
''' runs it through the DataCommon helpers and rethrows any error through LANVOVEXError tagged with
''' the method name and gModuleName.
''' </summary>
Public Class dChargeCalc
    Inherits DataCommon
    ''' <summary>
    ''' Name given to most DataTables returned here; a few methods pass an empty name or
    ''' "PendingCharges" to OpenDataTable instead.
    ''' </summary>
    Private Const TableName As String = "ChargeCalc"
    ''' <summary>
    ''' Passed to every LANVOVEXError call, so a rethrown error names this class as well as the
    ''' method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargeCalc"
    ''' <summary>
    ''' Declared as Object, so StartDate and EndDate accept any value without conversion. A caller
    ''' that reads them back must convert the value itself.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object
    ''' <summary>
    ''' Account numbers are Doubles here, matching the Double pAcno parameters of several methods.
    ''' Other methods take Decimal account numbers instead.
    ''' </summary>
    Private mvarStartAcNo As Double
    Private mvarEndAcNo As Double
    Private mvarStartBranch As Integer
    Private mvarEndBranch As Integer
    Private mvarStartAcType As Integer
    Private mvarEndAcType As Integer
    Private mvarChargesNo As Integer
    Private mvarAcType As Integer
    ''' <summary>
    ''' Month-length table filled in New, indexed 1 to 12 by month number.
    ''' </summary>
    Private LDay() As Byte
    ''' <summary>
    ''' Plain pass-through to mvarStartDate with no validation or conversion; EndDate and the range
    ''' properties below follow the same pattern.
    ''' </summary>
    Public Property StartDate() As Object
        Get
            StartDate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
        End Set
    End Property
    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)
            mvarEndDate = Value
        End Set
    End Property
    Public Property StartAcNo() As Double
        Get
            StartAcNo = mvarStartAcNo
        End Get
        Set(ByVal Value As Double)
            mvarStartAcNo = Value
        End Set
    End Property
    Public Property EndAcno() As Double
        Get
            EndAcno = mvarEndAcNo
        End Get
        Set(ByVal Value As Double)
            mvarEndAcNo = Value
        End Set
    End Property
    Public Property StartBranch() As Integer
        Get
            StartBranch = mvarStartBranch
        End Get
        Set(ByVal Value As Integer)
            mvarStartBranch = Value
        End Set
    End Property
    Public Property EndBranch() As Integer
        Get
            EndBranch = mvarEndBranch
        End Get
        Set(ByVal Value As Integer)
            mvarEndBranch = Value
        End Set
    End Property
    Public Property StartAcType() As Integer
        Get

            StartAcType = mvarStartAcType
        End Get
        Set(ByVal Value As Integer)
            mvarStartAcType = Value
        End Set
    End Property
    Public Property EndAcType() As Integer
        Get
            EndAcType = mvarEndAcType
        End Get
        Set(ByVal Value As Integer)

            mvarEndAcType = Value
        End Set
    End Property

    ''' <summary>
    ''' Picks the charge-configuration rows for charge pChgNo in one of four ways: no account,
    ''' account with currency match, account without currency match, or a caller-supplied type and
    ''' grade. Every branch returns the same eight column names, so callers read the result the same
    ''' way whichever branch ran.
    ''' </summary>
    Public Function GetAcNoBrGradeAcTypeChg(ByVal pAcno As Double, ByVal pChgNo As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pActype As Short = 0, Optional ByVal pBrGrade As Short = 0) As DataTable
        Dim StrSql As String
        Try

            ' With no account, BranchCode is echoed from pBranchCode and AcType is forced to 0.
            ' Only charge rows whose actype is 0 or null match, and there is no branch-grade
            ' filter, so one row per grade can come back.
            If pAcno = 0 Then
                StrSql = " Select " & pBranchCode & " as BranchCode,0 as acType,c.PatternNo,c.PLAcNo,c.Frequency,c.LastApplDate,c.chargesNo,c.branchgrade " & _
                         " from  " & _
                         " BrGradeAcTypeCharges c " & _
                         " where c.chargesNo = " & pChgNo & " and (c.actype = 0 or c.actype is null)   "
            Else
                ' When charges are set per account type, the account's type, its branch's grade
                ' and its currency must all match a charge row. An account with no matching
                ' currency row yields an empty table.
                If getAcTypeWiseCharges() Then
                    StrSql = " Select a.BranchCode,a.AcType,c.PatternNo,c.PLAcNo,c.Frequency,c.LastApplDate,c.chargesNo,c.branchgrade  " & _
                            " from accounts a, BranchMaster b ,  BrGradeAcTypeCharges c " & _
                            " where a.AcNo = " & pAcno & " and c.chargesNo = " & pChgNo & " and a.branchcode = b.code " & _
                            " and a.actype = c.actype " & _
                            " and b.branchgrade = c.branchgrade " & _
                            " and  a.currencycode = c.currencycode "
                ElseIf pActype = 0 Then
                    ' Reached only when the account-type-wise setting is off and pActype is 0. The
                    ' account's own type and branch grade come from accounts and BranchMaster, and
                    ' currency is not compared.
                    StrSql = " Select a.BranchCode,a.AcType,c.PatternNo,c.PLAcNo,c.Frequency,c.LastApplDate,c.chargesNo,c.branchgrade  " & _
                           " from accounts a, BranchMaster b ,  BrGradeAcTypeCharges c " & _
                           " where a.AcNo = " & pAcno & " and c.chargesNo = " & pChgNo & " and a.branchcode = b.code " & _
                           " and a.actype = c.actype " & _
                           " and b.branchgrade = c.branchgrade "
                Else
                    ' Uses pActype and pBrGrade as given and echoes pBranchCode and pActype as
                    ' columns, so pAcno serves only to avoid the first branch. Example: pChgNo 5,
                    ' pActype 3, pBrGrade 2 reads the charge-5 rows for type 3 and grade 2.
                    StrSql = " Select " & pBranchCode & " as BranchCode," & pActype & "  as AcType,c.PatternNo,c.PLAcNo,c.Frequency,c.LastApplDate,c.chargesNo,c.branchgrade  " & _
                           " from BrGradeAcTypeCharges c " & _
                           " where " & _
                           "c.chargesNo = " & pChgNo & " and c.actype = " & pActype & "  and c.branchgrade =  " & pBrGrade
                End If
            End If
            ' An empty table is a normal result when no configuration matches, so callers must
            ' check Rows.Count before reading row 0.
            GetAcNoBrGradeAcTypeChg = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcNoBrGradeAcTypeChg", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Two queries. The first finds the charge's GroupCode in chargesmaster, and the second reads
    ''' the one accountmaster column for that group for the account. The result is a one-column
    ''' table, with no rows if the account has no accountmaster row.
    ''' </summary>
    Public Function GetAcNoSubPattern(ByVal pAcno As Double, ByVal pChgNo As Integer) As DataTable
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Try
            StrSql = GetSelectQuery("chargesmaster") & " where chargesno = " & pChgNo
            rsTemp = OpenDataTable(StrSql, TableName, True)
            Dim pGrpCode As ChgGroupEnum
            ' A charge number absent from chargesmaster is treated as group None.
            If rsTemp.Rows.Count <> 0 Then
                ' Concatenating "" turns a null GroupCode into an empty string, which Val reads as
                ' 0.
                pGrpCode = Val(rsTemp.Rows(0)("GroupCode") & "")
            Else
                pGrpCode = ChgGroupEnum.None
            End If

            ' Each charge group maps to exactly one accountmaster column, such as Closing to
            ' ClosingCharges or StopPayment to StopPaymentCharges. Adding a group means adding a
            ' branch here.
            If pGrpCode = ChgGroupEnum.Closing Then
                StrSql = " Select ClosingCharges "
            ElseIf pGrpCode = ChgGroupEnum.BookIndent Then
                StrSql = " Select BCIssueCharges "
            ElseIf pGrpCode = ChgGroupEnum.ChqBook Then
                StrSql = " Select ChequeBookIssueCharges "
            ElseIf pGrpCode = ChgGroupEnum.clgret Then
                StrSql = " Select ClgReturnCharges "
            ElseIf pGrpCode = ChgGroupEnum.DemandDraft Then
                StrSql = " Select DDIssueCharges "
            ElseIf pGrpCode = ChgGroupEnum.FolioCharges Then
                StrSql = " Select FolioCharges "
            ElseIf pGrpCode = ChgGroupEnum.ObCheque Then
                StrSql = " Select OBCCharges "
            ElseIf pGrpCode = ChgGroupEnum.OurCheque Then
                StrSql = " Select OCCCharges "
            ElseIf pGrpCode = ChgGroupEnum.Statements Then
                StrSql = " Select StatmentPrinting "
            ElseIf pGrpCode = ChgGroupEnum.StopPayment Then
                StrSql = " Select StopPaymentCharges "
            End If
            ' The selected column is completed with the account filter, so the column chosen above
            ' and this FROM clause together form the query.
            StrSql = StrSql & " from accountmaster   where acno = " & pAcno
            GetAcNoSubPattern = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcNoSubPattern", gModuleName, True)
        Finally
            ' Only releases the local reference; the returned table is a different object.
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the matching chargessubpattern rows and also copies four fields of the first row
    ''' into the ByRef arguments. The caller gets both the table and ready-converted values.
    ''' </summary>
    Public Function GetPatSubPatTypeRule(ByVal pPatNo As Object, ByVal pSubPatNo As String, ByRef pWhlMthly As ChgCalcBasisEnum, ByRef pRoundOff As Single, ByRef pApplyAmtType As Short, ByRef pBaseType As Short) As DataTable
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Try
            ' Both keys are compared as quoted strings, with single quotes doubled, so pPatNo can
            ' be any object that concatenates to text.
            StrSql = GetSelectQuery("chargessubpattern") & " where patternno = '" & Replace(pPatNo & "", "'", "''") & _
            "'  and SubPatternNo = '" & Replace(pSubPatNo & "", "'", "''") & "' "
            rsTemp = OpenDataTable(StrSql, TableName, True)
            GetPatSubPatTypeRule = rsTemp
            ' No matching rule resets all four outputs, and the caller sees ChgCalcBasisEnum.None
            ' with zeros rather than any values it passed in.
            If rsTemp.Rows.Count = 0 Then
                pWhlMthly = ChgCalcBasisEnum.None
                pRoundOff = 0
                pApplyAmtType = 0
                pBaseType = 0
            Else
                ' Each field goes through Val on its text form, so a null becomes 0. Period is
                ' cast straight into ChgCalcBasisEnum.
                pWhlMthly = Val(rsTemp.Rows(0)("Period") & "")
                pRoundOff = Val(rsTemp.Rows(0)("RoundOff") & "")
                pApplyAmtType = Val(rsTemp.Rows(0)("ApplyAmtType") & "")
                pBaseType = Val(rsTemp.Rows(0)("BaseType") & "")
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatSubPatTypeRule", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every slab row for the pattern and sub-pattern pair with the same quoting as
    ''' GetPatSubPatTypeRule. The query has no ORDER BY, so slab order is whatever the database
    ''' returns.
    ''' </summary>
    Public Function GetPatSubPatSlabs(ByVal pPatNo As Object, ByVal pSubPatNo As String) As DataTable
        Dim StrSql As String
        Try
            StrSql = GetSelectQuery("chargessubpatternslab") & " where patternno = '" & Replace(pPatNo & "", "'", "''") & _
            "'  and SubPatternNo = '" & Replace(pSubPatNo & "", "'", "''") & "' "
            GetPatSubPatSlabs = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatSubPatSlabs", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts an account's entries between two dates, inclusive at both ends. It reads either the
    ''' live transaction tables or a work table built beforehand.
    ''' </summary>
    Public Function FindAcEntriesInPeriod(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date, Optional ByVal pIsFromAvgBal As Boolean = False, Optional ByVal pStrTmpTable As String = "") As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntCnt As Integer
        Try
            ' Default mode adds two counts. DailyTransactions rows need only a status of 0 or
            ' null, while MonthlyTransactions rows must also be Authorised=1. Example: 3 daily
            ' rows and 10 authorised monthly rows give 13.
            If pIsFromAvgBal = False Then
                ' Dates are formatted with SQLDATEFORMAT(False) and usCulture, so the literal does
                ' not change with the thread's culture.
                StrSql = " Select count(*) from dailytransactions " & _
                " where trnDate between '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                "' " & " and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & " and " & GetIsNullForSQL() & "(Status,0) = 0 " & _
                " and AcNo = " & pAcno

                rsTemp = OpenDataTable(StrSql, TableName, True)

                ' count(*) with no GROUP BY always yields one row, so the zero branch covers only
                ' an unexpected empty result.
                If rsTemp.Rows.Count <> 0 Then
                    pEntCnt = Val(rsTemp.Rows(0)(0) & "")
                Else
                    pEntCnt = 0
                End If
                StrSql = " Select count(*) from monthlytransactions " & _
                " where trnDate between '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                "' " & " and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & " and " & GetIsNullForSQL() & "(Status,0) = 0 and Authorised=1 " & _
                " and AcNo = " & pAcno
                rsTemp = OpenDataTable(StrSql, TableName, True)
                If rsTemp.Rows.Count <> 0 Then
                    pEntCnt = pEntCnt + Val(rsTemp.Rows(0)(0) & "")
                End If
            Else
                ' Work-table mode reads only pStrTmpTable, which must already exist, for example
                ' one built by FindAcEntriesInPeriodGlobal. Type 26 rows are excluded here but not
                ' in the default mode.
                StrSql = " Select count(*) from " & pStrTmpTable & _
                 " where trnDate between '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                 "' " & " and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & " and Status = 0 and Authorised=1 and type <> 26 " & _
                 " and AcNo = " & pAcno
                rsTemp = OpenDataTable(StrSql, TableName, True)
                If rsTemp.Rows.Count <> 0 Then
                    pEntCnt = pEntCnt + Val(rsTemp.Rows(0)(0) & "")
                End If
            End If
            FindAcEntriesInPeriod = pEntCnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindAcEntriesInPeriod", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sums cheque-book leaves issued to an account in the period. The inner query groups
    ''' authorised books by account and page count, and pages times the number of books gives the
    ''' leaves per group. Example: two 25-page books and one 50-page book give 50 + 50 = 100.
    ''' </summary>
    Public Function FindLeavesUsedInPeriod(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date) As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntcnt As Integer
        Try
            ' The AcNo filter sits outside the inner grouping, so the inner query groups every
            ' account's books before one account is picked.
            StrSql = " select sum(TotalLeaf)  as TotalLeaf from " & _
            "(Select acno,pages * count(*) as TotalLeaf from chequebook " & _
            " where IssuedDate between '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
            "' " & " and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & _
            "' and authorised = 1 " & _
            " group by acno,pages) a" & _
            " where AcNo = " & pAcno & " group by acno "
            rsTemp = OpenDataTable(StrSql, TableName, True)
            ' An account with no authorised books in the range produces no row at all because of
            ' the outer GROUP BY, which this branch turns into 0.
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = Val(rsTemp.Rows(0)(0) & "")
            Else
                pEntcnt = 0
            End If
            FindLeavesUsedInPeriod = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindLeavesUsedInPeriod", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts days, or months when pPerMonthChgReq is set, on which the account's stored closing
    ''' balance was below pMinAmt. A check of today's live balance against WithBalLimit can add or
    ''' supply one day.
    ''' </summary>
    Public Function GetNoOfDaysBelowMinAmt(ByVal pAcno As Decimal, ByVal pMinAmt As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, Optional ByVal pPerMonthChgReq As Boolean = False, Optional ByVal pCheckWithBalOnly As Boolean = False) As Integer
        Dim vDtBnkWrkDt As Date
        Dim clsBranchMaster As New dBranchMaster
        Dim rsTemp As New DataTable
        Dim pClearbal As Decimal
        Dim pWithBalLimit As Decimal
        Try
            Dim StrSql As String
            Dim pEntcnt As Integer

            pEntcnt = 0
            ' The dBranchMaster record for code 9999 supplies the bank working date. If it is
            ' missing, vDtBnkWrkDt keeps the default Date, and every working-date comparison below
            ' fails.
            rsTemp = clsBranchMaster.GetRecord(9999, Nothing)
            If rsTemp.Rows.Count <> 0 Then
                vDtBnkWrkDt = rsTemp.Rows(0)("WorkingDate")
            End If

            StrSql = " Select clearbalance,withballimit from accountmaster where acno =  " & pAcno
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pClearbal = Val(rsTemp.Rows(0)("CLearBalance") & "")
                pWithBalLimit = Val(rsTemp.Rows(0)("WithBalLimit") & "")
                ' When the period ends on the working date and today's clear balance is under
                ' WithBalLimit, today is pre-counted as 1.
                If vDtBnkWrkDt = pEndDate And Val(rsTemp.Rows(0)("CLearBalance") & "") < Val(rsTemp.Rows(0)("WithBalLimit") & "") Then
                    pEntcnt = 1
                End If
            End If
            ' A one-day period on the working date returns just that flag without reading
            ' Balances.
            If vDtBnkWrkDt = pStartDate And vDtBnkWrkDt = pEndDate Then
                GetNoOfDaysBelowMinAmt = pEntcnt
                Exit Function
            End If
            ' Per-month mode counts distinct month and year pairs having at least one low day.
            ' Example: three low days in one month and one in another give 2. The two database
            ' branches differ only in how month and year are extracted.
            If pPerMonthChgReq = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    StrSql = " select count(*) from (Select count(a.acno) as TotalRec,to_number(to_char(trndate,'mm')) as tMonth,to_number(to_char(trndate,'yyyy')) tYear " & _
                     " from Balances a where  a.acno = " & pAcno & " and  a.TrnDate between " & _
                     " '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                     " and a.closingbalance < " & pMinAmt & " group by to_number(to_char(trndate,'mm')),to_number(to_char(trndate,'yyyy'))) a "
                Else
                    StrSql = " select count(*) from (Select count(a.acno) as TotalRec,month(trndate) as tMonth,year(trndate) tYear " & _
                    " from Balances a where  a.acno = " & pAcno & " and  a.TrnDate between " & _
                    " '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                    " and a.closingbalance < " & pMinAmt & " group by month(trndate),year(trndate)) a "
                End If
            Else
                ' Day mode counts Balances rows below pMinAmt. Unlike several other methods, these
                ' date literals omit usCulture.
                StrSql = " Select count(a.acno) from Balances a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                " and a.closingbalance < " & pMinAmt
            End If
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                ' A zero or null count keeps the pre-counted 1 from above. With pCheckWithBalOnly,
                ' the same clear-balance test is applied again when the period ends on the working
                ' date.
                If rsTemp.Rows(0).IsNull(0) = True Or Val(rsTemp.Rows(0)(0) & "") = 0 Then
                    If pCheckWithBalOnly Then
                        If vDtBnkWrkDt = pEndDate Then
                            If pClearbal < pWithBalLimit Then
                                pEntcnt = 1
                            End If
                        End If
                    End If
                Else
                    ' A non-zero count replaces the pre-counted value rather than adding to it.
                    ' Example: 4 low days in Balances plus a low balance today returns 4.
                    pEntcnt = rsTemp.Rows(0)(0)
                End If
            End If
            GetNoOfDaysBelowMinAmt = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfDaysBelowMinAmt", gModuleName, True)
        Finally
            ' Only drops the reference to the helper used for the working-date lookup.
            clsBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts rows in DailyTransactions plus MonthlyTransactions for the account and range whose
    ''' crdr equals TransactionModeEnum.TClg. Neither status nor authorisation is filtered.
    ''' </summary>
    Public Function FindNoOfCashWithdrawals(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntcnt As Integer
        Try
            StrSql = " Select count(*) from DailyTransactions a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " and a.crdr =  " & TransactionModeEnum.TClg
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = Val(rsTemp.Rows(0)(0) & "")
            Else
                pEntcnt = 0
            End If

            StrSql = " Select count(*) from MonthlyTransactions a where  a.acno = " & pAcno & _
               " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                   "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
               " and a.crdr =  " & TransactionModeEnum.TClg

            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = pEntcnt + Val(rsTemp.Rows(0)(0) & "")
            End If
            FindNoOfCashWithdrawals = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashWithdrawals", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same two-table count as FindNoOfCashWithdrawals, but matching crdr TransactionModeEnum.TDep,
    ''' again with no status or authorisation filter.
    ''' </summary>
    Public Function FindNoOfCashDeposits(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntcnt As Integer
        Try
            StrSql = " Select count(*) from DailyTransactions a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " and a.crdr =  " & TransactionModeEnum.TDep
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = Val(rsTemp.Rows(0)(0) & "")
            Else
                pEntcnt = 0
            End If
            StrSql = " Select count(*) from MonthlyTransactions a where  a.acno = " & pAcno & _
              " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                  "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
              " and a.crdr =  " & TransactionModeEnum.TDep
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = pEntcnt + Val(rsTemp.Rows(0)(0) & "")
            End If

            FindNoOfCashDeposits = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of Balances days below pMinAmt in the range, not a 0 or 1 flag; any
    ''' non-zero value means at least one low day.
    ''' </summary>
    Public Function FindIsBelowMinInPrd(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pMinAmt As Decimal) As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntcnt As Integer
        Try
            StrSql = " Select count(*) from Balances a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
               " and a.closingbalance < " & pMinAmt
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = Val(rsTemp.Rows(0)(0) & "")
            Else
                pEntcnt = 0
            End If
            FindIsBelowMinInPrd = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindIsBelowMinInPrd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Averages the account's debit (negative) closing balances over the days of the period. A
    ''' debit carries forward across days with no Balances row until a credit balance appears.
    ''' </summary>
    Public Function GetAvgDrBalForPrd(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date) As Decimal
        Dim strSql As String
        Dim rsBalance As New DataTable
        Dim intBalCntr As Short
        Dim intTotalDays As Integer
        Dim idx As Object
        Dim pTotalBal As Decimal
        Dim pCloseBal, pPrevDrbal As Object
        Dim rsTemp As DataRow
        Dim arrDrBal() As String
        Try
            ' The divisor is the day difference, so a period from day 1 to day 11 gives 10. The
            ' array has one slot more than that, indexed by day offset from pStartDate.
            intTotalDays = DateDiff(DateInterval.Day, pStartDate, pEndDate)
            ReDim arrDrBal(intTotalDays)
            ' Slots 0 to intTotalDays-1 start at 0, so a day with no Balances row looks like a
            ' zero balance.
            For idx = 0 To UBound(arrDrBal) - 1
                arrDrBal(idx) = 0
            Next
            strSql = " Select ClosingBalance,trndate from balances " & _
                " where Acno = " & pAcno & " and trndate between '" & _
                pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                "  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            rsBalance = OpenDataTable(strSql, TableName, True)
            ' No Balances rows in the range means no debit to average, so the result is 0.
            If rsBalance.Rows.Count = 0 Then

                GetAvgDrBalForPrd = 0
                Exit Function
            End If
            ' Each stored closing balance lands in the slot for its day offset.
            For Each rsTemp In rsBalance.Rows
                intBalCntr = DateDiff(DateInterval.Day, pStartDate, rsTemp(1))
                arrDrBal(intBalCntr) = rsTemp(0)
            Next
            pPrevDrbal = 0
            ' Walks the days in order. A negative balance is added and remembered, a zero slot
            ' re-adds the remembered debit, and a positive balance clears it. A stored balance of
            ' exactly 0 is handled like a missing day.
            For idx = 0 To UBound(arrDrBal) - 1
                If arrDrBal(idx) < 0 Then
                    pPrevDrbal = arrDrBal(idx)
                    pTotalBal = pTotalBal + pPrevDrbal
                ElseIf arrDrBal(idx) = 0 Then
                    If pPrevDrbal < 0 Then
                        arrDrBal(idx) = pPrevDrbal
                        pTotalBal = pTotalBal + pPrevDrbal
                    End If
                ElseIf arrDrBal(idx) > 0 Then
                    arrDrBal(idx) = 0
                    pPrevDrbal = 0
                End If
            Next
            ' Example: 10 days, -100 on offset 0 and +50 on offset 4. Offsets 0 to 3 contribute
            ' -400 and the rest 0, so the result is -40. The value is never positive.
            GetAvgDrBalForPrd = pTotalBal / intTotalDays
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgDrBalForPrd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unused overdraft limit: the sanctioned limit at pEndDate minus the average debit used over
    ''' the period, floored at 0.
    ''' </summary>
    Public Function GetUnUtilLimitForPrd(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDate As Date, ByVal pEndDate As Date) As Decimal
        Dim clsLimit As New dLimit
        Dim pLimit As Decimal
        Dim pAvgDrBal As Decimal
        Try
            pLimit = clsLimit.GetLimitDetails(pAcno, pBranchCode, LimitAccessEnum.Sanc, pEndDate)
            pAvgDrBal = GetAvgDrBalForPrd(pAcno, pStartDate, pEndDate)
            ' The average debit is zero or negative, so negating it gives the amount drawn.
            ' Example: limit 100000 and average -40000 give 60000, while an average of -120000
            ' gives 0.
            If pLimit > (-pAvgDrBal) Then
                GetUnUtilLimitForPrd = pLimit - (-pAvgDrBal)
            Else
                GetUnUtilLimitForPrd = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUtilLimitForPrd", gModuleName, True)
        Finally
            clsLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills LDay with days per month for months 1 to 12, leaving index 0 at 0. February is fixed
    ''' at 28 whatever the year.
    ''' </summary>
    Public Sub New()
        LDay = New Byte(12) {}
        LDay(1) = 31
        LDay(2) = 28
        LDay(3) = 31
        LDay(4) = 30
        LDay(5) = 31
        LDay(6) = 30
        LDay(7) = 31
        LDay(8) = 31
        LDay(9) = 30
        LDay(10) = 31
        LDay(11) = 30
        LDay(12) = 31
    End Sub
    ''' <summary>
    ''' WHERE 1=2 returns no rows but carries the ChargesApplDetails column layout. Rows can be
    ''' added to it and saved through InsertUpdateRecord.
    ''' </summary>
    Public Function GetRsForPaidDetails() As DataTable
        Try
            Dim StrSql As String
            StrSql = GetSelectQuery("ChargesApplDetails") & " where 1= 2 "
            GetRsForPaidDetails = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPaidDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Applied-charge rows within inclusive ranges of apply date, account number and branch code.
    ''' </summary>
    Public Function fGetListForChgPaidDtls(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pStartBrCode As Integer, ByVal pEndBrCode As Integer, ByVal pStartAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        Dim StrSql As String
        Try
            StrSql = GetSelectQuery("ChargeApplDetails") & " where ApplyDate between '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and  '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                            & " and Acno between " & pStartAcNo & " and " & pEndAcNo & " and branchcode between " & pStartBrCode & " and " & pEndBrCode
            fGetListForChgPaidDtls = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetListForChgPaidDtls", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Hands the caller's table to UpdateDataTable and returns its result. Which rows are inserted
    ''' or updated follows each row's state in dt.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Empty table with the pendingCharges layout, named "PendingCharges", for building new
    ''' pending-charge rows.
    ''' </summary>
    Public Function GetPendingRs() As DataTable
        Try
            Dim StrSql As String
            StrSql = GetSelectQuery("pendingCharges") & " where 1 = 2"
            GetPendingRs = OpenDataTable(StrSql, "PendingCharges", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingRs", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the PL account for a charge from its grade, account type and optional currency; the
    ''' first matching row wins.
    ''' </summary>
    Public Function GetPlAcNoForChg(ByVal pChargesNo As EnumCharges.ChargesEnum, ByVal pIntAcType As Short, ByVal pIntBrGrade As Short, Optional ByVal pCurrencyCode As String = "") As Double
        Dim rsTemp As New DataTable
        '''''' to find placno
        Try
            Dim StrSql As String
            StrSql = " Select PlAcNo from BrGradeAcTypeCharges  where  BranchGrade = " & pIntBrGrade & " and chargesNo = " & pChargesNo
            ' Account type 0 also matches rows whose actype is null, the same convention as
            ' GetAcNoBrGradeAcTypeChg.
            If pIntAcType = 0 Then
                StrSql = StrSql & " and (actype=0 or actype is null)"
            Else
                StrSql = StrSql & " and actype=" & pIntAcType
            End If
            ' A blank currency code skips the currency filter. Otherwise it is trimmed,
            ' upper-cased and quote-escaped before comparison.
            If pCurrencyCode.Trim <> "" Then
                StrSql += " and currencycode='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' "
            End If
            rsTemp = OpenDataTable(StrSql, TableName, True)
            ' When no row matches, the function ends without assigning a value and returns the
            ' Double default 0.
            If rsTemp.Rows.Count <> 0 Then
                GetPlAcNoForChg = Val(rsTemp.Rows(0)(0) & "")
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPlAcNoForChg", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds sTmpTable from MonthlyTransactions for an account range, taking rows strictly after
    ''' mStartDate with status 0 or null, type below 26 and not one of the listed types. The two
    ''' databases use different create syntax and different success rules.
    ''' </summary>
    Public Function CreateTempTableForMinBal(ByVal sTmpTable As String, ByVal mFromAcNo As Double, ByVal mToAcno As Double, ByVal mStartDate As Date) As Boolean
        Dim StrSql As String
        Try
            ' Any earlier table of that name is removed first, through a different helper for each
            ' database.
            If DBType = DataBaseTypeEnum.SQLServer Then
                DropTempTableExist(sTmpTable, False)
            Else
                DropTableExist(sTmpTable, True)
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                StrSql = "Create Table " & sTmpTable & " as " & _
               "select acno,TrnDate , crdr, amount, OpeningBalance, AuthorisationTime, Auto  from MonthlyTransactions where nvl(status, 0) = 0" & _
               " and type < 26 and type not in(13,14,15,16,17,20,21) and acno between " & mFromAcNo & " and " & mToAcno & _
               "  and TrnDate > '" & mStartDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                ' On Oracle, a zero return from ExecuteQuery ends the function with False; any
                ' other return gives True.
                If ExecuteQuery(StrSql, True, 180) = 0 Then
                    Exit Function
                End If
                CreateTempTableForMinBal = True
                Exit Function
            Else
                StrSql = "select acno,TrnDate , crdr, amount, OpeningBalance, AuthorisationTime, Auto  into " & sTmpTable & _
              " from MonthlyTransactions where isnull(status, 0) = 0" & _
              " and type < 26 and type not in(13,14,15,16,17,20,21) and acno between " & mFromAcNo & " and " & mToAcno & _
              "  and TrnDate > '" & mStartDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                ' On SQL Server, SELECT INTO returns True only when ExecuteQuery reports a
                ' non-zero value; otherwise the function falls through and returns False.
                If ExecuteQuery(StrSql, False, 180) <> 0 Then
                    CreateTempTableForMinBal = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTempTableForMinBal", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Runs a query the caller has already built, typically over the table from
    ''' CreateTempTableForMinBal, and returns it under an empty table name.
    ''' </summary>
    Public Function GetRecordForMinimumBal(ByVal strQuery As String) As DataTable
        Try
            GetRecordForMinimumBal = OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForMinimumBal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Drops strTableName only if the catalog lists it as a user table: TAB on Oracle, sysobjects
    ''' type 'U' on SQL Server. A missing table is not an error.
    ''' </summary>
    Public Sub DeleteDummyTable(ByVal strTableName As String)
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                StrSql = "select * from TAB where TABTYPE = 'TABLE' AND tname = '" & Replace(strTableName & "", "'", "''") & "'"
            Else
                StrSql = "select * from sysobjects where TYPE = 'U' AND name = '" & Replace(strTableName & "", "'", "''") & "'"
            End If
            rsTemp = OpenDataTable(StrSql, "", True)
            If rsTemp.Rows.Count <> 0 Then
                StrSql = "drop table " & strTableName
                ExecuteQuery(StrSql, True, 180)
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteDummyTable", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds mStrTmptable with the authorised, status-0 transactions of one branch and account
    ''' type, for later counts such as FindAcEntriesInPeriod in work-table mode. Errors are reported
    ''' under the name FindAcEntriesInPeriod.
    ''' </summary>
    Public Sub FindAcEntriesInPeriodGlobal(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal mStrTmptable As String, ByVal mLastApplDate As Date, ByVal pStDate As Date, ByVal pEndDate As Date)
        Dim SqlStr As String
        Try
            If DBType = DataBaseTypeEnum.SQLServer Then
                DropTempTableExist(mStrTmptable, False)
            Else
                DropTableExist(mStrTmptable, True)
            End If

            ' On Oracle the table unions all of DailyTransactions and MonthlyTransactions for the
            ' branch and type, with no date limit.
            If DBType = DataBaseTypeEnum.Oracle Then
                SqlStr = "Create Table " & mStrTmptable & " as " & _
                         "select a.* from " & _
                         " (select auto,trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated from dailytransactions where status = 0" & _
                         " and authorised =1 and actype = " & pAcType & "  and branchcode = " & pBranchCode & " union all " & _
                         " select auto,trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated from monthlytransactions where status = 0 and authorised = 1 and actype = " & pAcType & " and branchcode = " & pBranchCode & " ) a "
                ExecuteQuery(SqlStr, True, 180)
            Else
                ' On SQL Server, CreateUnionForTrn reads from one year before the earlier of
                ' mLastApplDate and pStDate up to pEndDate. Example: a last application date later
                ' than pStDate makes the year-back window start from pStDate.
                If IsDate(mLastApplDate) And IsDate(pStDate) Then
                    If mLastApplDate > pStDate Then
                        CreateUnionForTrn(pStDate.AddYears(-1), pEndDate, pBranchCode, mStrTmptable, pAcType)
                    Else
                        CreateUnionForTrn(mLastApplDate.AddYears(-1), pEndDate, pBranchCode, mStrTmptable, pAcType)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindAcEntriesInPeriod", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Total collected in the range on accounts whose ppfagentcode is pAgent and whose accounts
    ''' status is not 9, summed over monthly and daily rows for one branch. The outer null-to-0
    ''' always yields one row, with 0 when nothing matched.
    ''' </summary>
    Public Function GetAgentWiseCollectionForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Dim StrSql As String
        Try
            ' pfromDate and pToDate go through CDate, so a value that is not date-convertible
            ' raises an error, which LANVOVEXError wraps.
            StrSql = "select " & GetIsNullForSQL() & "(sum(a.deposit),0) as Deposit" & _
            " from  " & _
            "(select sum(Amount)  as Deposit from monthlytransactions where acno in(select a.acno from accountmaster a,accounts s where a.acno=s.acno and a.ppfagentcode " & _
            " = " & pAgent & " and " & GetIsNullForSQL() & "(s.status,0) <> 9) " & _
            " and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & _
            "' and type<26 and status = 0  and BranchCode = " & pBranchCode & _
            " union all " & _
            " select sum(Amount)  as Deposit from dailytransactions where acno in(select a.acno from accountmaster a,accounts s where a.acno=s.acno and a.ppfagentcode " & _
            " = " & pAgent & " and " & GetIsNullForSQL() & "(s.status,0) <> 9) " & _
            " and BranchCode = " & pBranchCode & _
            " and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & _
            "' and type<26 and status = 0) a "
            GetAgentWiseCollectionForPeriod = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentWiseCollectionForPeriod", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Total deposited in the range on deposits whose agent is pAgent and whose scheme has
    ''' schemenature 'B', joined on account and deposit number. The monthly part also accepts a null
    ''' transaction status, while the daily part requires status 0.
    ''' </summary>
    Public Function GetBrokerageForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable

        Dim StrSql As String
        Try
            StrSql = "select " & GetIsNullForSQL() & "(sum(a.deposit),0) as Deposit " & _
             "from   " & _
             "(select sum(t.amount) as Deposit from depositmaster d,monthlytransactions t " & _
             " where(d.acno = t.acno And d.depositnumber = t.depositnumber) " & _
             " and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & _
             "' and d.agent= " & pAgent & " and d.branchcode = " & pBranchCode & " and scheme in(select code from accounttype where schemenature='B')  " & _
             " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and " & GetIsNullForSQL() & "(t.status,0) = 0 and t.type<26  " & _
             " union all " & _
             "select sum(t.amount) as Deposit from depositmaster d,dailytransactions t " & _
             " where d.acno = t.acno And d.depositnumber = t.depositnumber And d.agent= " & pAgent & " and d.branchcode = " & pBranchCode & " and scheme in(select code from accounttype where schemenature='B')  " & _
             " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and t.status = 0 and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and t.type<26) a "
            GetBrokerageForPeriod = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBrokerageForPeriod", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same total as GetBrokerageForPeriod, but for every agent in the branch, with status 0
    ''' required in both parts.
    ''' </summary>
    Public Function GetGovtBondDepositForPeriod(ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable

        Dim StrSql As String
        Try
            StrSql = "select " & GetIsNullForSQL() & "(sum(a.deposit),0) as Deposit " & _
             "from   " & _
             "(select sum(t.amount) as Deposit from depositmaster d,monthlytransactions t " & _
             " where(d.acno = t.acno And d.depositnumber = t.depositnumber) " & _
             " and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & _
             "' and d.branchcode = " & pBranchCode & " and scheme in(select code from accounttype where schemenature='B')  " & _
             " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and t.status = 0 and t.type<26  " & _
             " union all " & _
             "select sum(t.amount) as Deposit from depositmaster d,dailytransactions t " & _
             " where d.acno = t.acno And d.depositnumber = t.depositnumber and d.branchcode = " & pBranchCode & " and scheme in(select code from accounttype where schemenature='B')  " & _
             " and " & GetIsNullForSQL() & "(d.status,0) <> 9 and t.status = 0 " & _
             " and trndate between '" & CDate(pfromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and t.type<26) a "
            GetGovtBondDepositForPeriod = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtBondDepositForPeriod", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Counts cheque-clearing entries for an account by unioning one pair of counts per month table
    ''' and one pair over DailyTransactions, then summing them. Each pair is direct entries on the
    ''' account plus entries reached through a fund-transfer scroll.
    ''' </summary>
    Public Function FindNoOfChequeDeposit(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Integer
        Dim strTableName As String
        Dim pTmpDate As Date
        Dim StrSqlUnion As String = ""
        Dim rsTemp As New DataTable
        Dim StrSql As String
        Dim pEntcnt As Integer
        Dim pMnthDate As Date

        Try
            ' Scanning starts the day after pStartDate. If that day is not before pEndDate, the
            ' loop never runs, no union is built and the result is 0.
            pMnthDate = pStartDate.AddDays(1)
            Do While pMnthDate < pEndDate
                ' The slice for this month ends at month end, capped at pEndDate. Example: from
                ' day 28 of one month to day 15 two months later gives three slices: the rest of
                ' the first month, the whole next month, then days 1 to 15.
                pTmpDate = DateSerial(pMnthDate.Year, pMnthDate.Month, (System.DateTime.DaysInMonth(pMnthDate.Year, pMnthDate.Month)))

                If pTmpDate > pEndDate Then
                    pTmpDate = pEndDate
                End If

                ' The month table to read comes from GetTrnMonthTableName for the slice's month.
                strTableName = GetTrnMonthTableName(pMnthDate, True)
                If StrSqlUnion.Trim = "" Then

                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' First count: clearing rows joined to crdr-2 month-table rows on auto,
                        ' date and branch, for the account itself, where the account number does
                        ' not start with 9999.
                        StrSqlUnion = " Select count(t.Auto) as TotalRec from trnclgdetails t," & _
                                strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                                " and d.crdr = 2 and t.branchcode = d.branchcode and to_number(Substr(t.acno,1,4))<> 9999  and  t.acno = " & pAcno & _
                                " and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                        'for check with the ContraAc which is equal to current Acno in Cr Transaction for as Debit Indent
                        StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t," & _
                                strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                                " and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and left(t.acno,4) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3 )" & _
                                "	and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and nvl(d.status,0)=0 "
                    Else
                        StrSqlUnion = " Select count(t.Auto) as TotalRec from trnclgdetails t," & _
                               strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                               " and d.crdr = 2 and t.branchcode = d.branchcode and (left(t.acno,4))<> 9999  and  t.acno = " & pAcno & _
                               " and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                               "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                        'for check with the ContraAc which is equal to current Acno in Cr Transaction for as Debit Indent
                        StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t," & _
                                strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                                " and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and left(t.acno,4) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3 )" & _
                                "	and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and isnull(d.status,0)=0 "
                    End If
                Else
                    If DBType = DataBaseTypeEnum.Oracle Then
                        StrSqlUnion = StrSqlUnion & " union all  Select count(t.auto) TotalRec from trnclgdetails t," & _
                               strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                               " and d.crdr = 2 and t.branchcode = d.branchcode and to_number(substr(t.acno,1,4))<> 9999  and  t.acno = " & pAcno & _
                               " and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                               "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                        StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t," & _
                                strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                                " and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and to_number(substr(t.acno,4)) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3)" & _
                                "	and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and nvl(d.status,0)=0 "
                    Else
                        ''''Union all- a record considered missing so that two record will not find with same amount
                        StrSqlUnion = StrSqlUnion & " union all  Select count(t.auto) TotalRec from trnclgdetails t," & _
                              strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                              " and d.crdr = 2 and t.branchcode = d.branchcode and left(t.acno,4)<> 9999  and  t.acno = " & pAcno & _
                              " and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                              "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                        StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t," & _
                                strTableName & " d  where  t.auto= d.auto and t.trndate = d.trndate" & _
                                " and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and left(t.acno,4) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3)" & _
                                "	and  t.TrnDate between  '" & pMnthDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pTmpDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and isnull(d.status,0)=0 "
                    End If
                End If
                ' The next slice starts on the 1st of the following month.
                pMnthDate = pMnthDate.AddMonths(1)
                pMnthDate = DateSerial(pMnthDate.Year, pMnthDate.Month, 1)
            Loop
            ' Reached only when at least one month slice was added; the DailyTransactions pair
            ' then covers the whole pStartDate to pEndDate range.
            If StrSqlUnion.ToString().Trim <> "" Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    StrSqlUnion = StrSqlUnion & " union all  Select count(t.auto) TotalRec from trnclgdetails t,dailytransactions d  where  t.auto= d.auto" & _
                    " and t.trndate = d.trndate and d.crdr = 2 and t.branchcode = d.branchcode and to_number(substr(t.acno,1,4))<> 9999  and  t.acno = " & pAcno & _
                               " and  t.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                               "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                    ' The scroll lookup here still reads strTableName, the last month table named
                    ' in the loop.
                    StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t,dailytransactions d  where  t.auto= d.auto" & _
                                " and t.trndate = d.trndate and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and to_number(substr(t.acno,4)) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3)" & _
                                "	and  t.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and nvl(d.status,0)=0 "

                Else
                    StrSqlUnion = StrSqlUnion & " union all  Select count(t.auto) TotalRec from trnclgdetails t,dailytransactions d  where  t.auto= d.auto" & _
                    " and t.trndate = d.trndate and d.crdr = 2 and t.branchcode = d.branchcode and left(t.acno,4)<> 9999  and  t.acno = " & pAcno & _
                               " and  t.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                               "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                    StrSqlUnion = StrSqlUnion & " union all Select count(t.auto) TotalRec from trnclgdetails t,dailytransactions d  where  t.auto= d.auto" & _
                                " and t.trndate = d.trndate and d.crdr = 2 and t.branchcode = d.branchcode and d.fundstrf = 1 and d.transactioncode = d.branchcode" & _
                                "	and left(t.acno,4) =  9999  and  t.acno = d.acno  and d.scrollid  = " & _
                                "(select scrollid from " & strTableName & " where scrollid  = d.scrollid and fundstrf = 1 and transactioncode <> branchcode and " & _
                                "acno = " & pAcno & " and  TrnDate = t.trndate and crdr = 3)" & _
                                "	and  t.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and isnull(d.status,0)=0 "
                End If

                ' Sums the TotalRec of every union part, with null mapped to 0, so the query
                ' returns a single number.
                StrSql = "select " & GetIsNullForSQL() & "(sum(a.TotalRec),0) as TotalRec from (" & StrSqlUnion & ") a"
                rsTemp = OpenDataTable(StrSql, TableName, True)
                If rsTemp.Rows.Count <> 0 Then
                    pEntcnt = Val(rsTemp.Rows(0)(0) & "")
                Else
                    pEntcnt = 0
                End If
            Else
                pEntcnt = 0
            End If

            FindNoOfChequeDeposit = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfChequeDeposit", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' For the account's unauthorised, status-0 daily entries with crdr 5 and type below 21,
    ''' returns their total plus WithBalLimit minus clear balance. The value is returned only when
    ''' clear balance is below that total and the result is positive; otherwise 0.
    ''' </summary>
    Public Function GetBalanceForCashDepForClgTrans(ByVal pAcno As Decimal) As Decimal
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim mClgDrTrnTotal As Decimal
        Try
            ' Example: pending total 5000, WithBalLimit 500 and clear balance 3000 give 2500. With
            ' a clear balance of 6000, the HAVING clause removes the row, so the result is 0.
            StrSql = " select (sum(d.amount) + " & GetIsNullForSQL() & "(a.withballimit,0) - " & _
                      GetIsNullForSQL() & "(a.clearbalance,0)) as  BalForCharges  from dailytransactions d,accountmaster a where a.acno=d.acno and d.authorised <> 1 and d.status = 0 and d.crdr = 5" & _
                      "	and d.type <21  and  d.acno = " & pAcno & _
                      " group by d.acno,a.clearbalance,a.withballimit having  a.clearbalance < sum(d.amount) and (sum(d.amount)+ " & GetIsNullForSQL() & "(a.withballimit,0) - " & GetIsNullForSQL() & "(a.clearbalance,0) ) > 0  "
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                mClgDrTrnTotal = Val(rsTemp.Rows(0)(0) & "")
            Else
                mClgDrTrnTotal = 0
            End If
            GetBalanceForCashDepForClgTrans = mClgDrTrnTotal
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForCashDepForClgTrans", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns either the amount of crdr TClg rows or, when mAllDebit is set, the count of rows
    ''' with crdr TClg or higher. Both modes require type below 21, type other than tFreeze and
    ''' status 0. The count is still returned as a Decimal.
    ''' </summary>
    Public Function FindTotalCashWithdrawals(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pStrTableName As String, Optional ByVal mAllDebit As Boolean = False) As Decimal
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pAmount As Decimal
        Try
            ' With a table name, only that table is read, by the single query run at the end.
            If pStrTableName.Trim <> "" Then
                If mAllDebit = False Then
                    StrSql = " Select Sum(Amount) from " & pStrTableName & " a where  a.acno = " & pAcno & _
                                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and a.crdr =  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                Else
                    StrSql = " Select Count(Amount) from " & pStrTableName & " a where  a.acno = " & pAcno & _
                                    " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                        "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                    " and a.crdr >=  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                    ' For banks of nature jB, count mode also leaves out rows with
                    ' vouchertakenfrom 1008 and system-generated rows.
                    If getBankNature() = EnumTranBank.jB Then
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.vouchertakenfrom,0) <> 1008 and " & GetIsNullForSQL() & _
                        "(a.systemgenerated,0) <> 1"
                    End If
                End If
            Else
                ' Without a table name, DailyTransactions is read here and MonthlyTransactions by
                ' the query at the end, and the two results are added. Example: 2 daily and 5
                ' monthly matches in count mode give 7.
                If mAllDebit = False Then
                    StrSql = " Select Sum(Amount) from DailyTransactions a where  a.acno = " & pAcno & _
                                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and a.crdr =  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                Else
                    StrSql = " Select Count(Amount) from DailyTransactions a where  a.acno = " & pAcno & _
                                  " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                  "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                  " and a.crdr >=  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                    If getBankNature() = EnumTranBank.jB Then
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.vouchertakenfrom,0) <> 1008 and " & GetIsNullForSQL() & _
                        "(a.systemgenerated,0) <> 1 "
                    End If
                End If
                rsTemp = OpenDataTable(StrSql, TableName, True)
                If rsTemp.Rows.Count <> 0 Then
                    pAmount = Val(rsTemp.Rows(0)(0) & "")
                Else
                    pAmount = 0
                End If
                If mAllDebit = False Then
                    StrSql = " Select Sum(Amount) from MonthlyTransactions a where  a.acno = " & pAcno & _
                                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and a.crdr =  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                Else
                    StrSql = " Select Count(Amount) from MonthlyTransactions a where  a.acno = " & pAcno & _
                                 " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                 "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                 " and a.crdr >=  " & TransactionModeEnum.TClg & " And a.type < 21" & " and a.Type <> " & TransactionTypeEnum.tFreeze & " And A.status = 0"
                    If getBankNature() = EnumTranBank.jB Then
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.vouchertakenfrom,0) <> 1008 and " & GetIsNullForSQL() & _
                        "(a.systemgenerated,0) <> 1 "
                    End If
                End If
            End If
            ' Runs whichever query was built last and adds it to pAmount, which is still 0 in the
            ' table-name path.
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pAmount += Val(rsTemp.Rows(0)(0) & "")
            End If
            FindTotalCashWithdrawals = pAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindTotalCashWithdrawals", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums authorised, status-0, type-below-21 amounts for the account: crdr TClg when
    ''' pIsWithdrawal is set, otherwise crdr TDep. The result adds an optional DailyTransactions
    ''' part to a monthly or work-table part.
    ''' </summary>
    Public Function FindCashDeposits(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, Optional ByVal blnIncludeTodayTrn As Boolean = False, Optional ByVal pIsWithdrawal As Boolean = False, Optional ByVal pTrnTable As String = "") As Decimal
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pAmount As Decimal
        Try
            ' DailyTransactions is read only when blnIncludeTodayTrn is set; otherwise pAmount
            ' starts at 0.
            If blnIncludeTodayTrn Then
                If pIsWithdrawal Then
                    StrSql = " Select Sum(Amount) from DailyTransactions a where  a.acno = " & pAcno & _
                                    " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                        "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                    " and a.crdr =  " & TransactionModeEnum.TClg & " And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & "(a.authorised,0)=1"
                Else
                    StrSql = " Select Sum(Amount) from DailyTransactions a where  a.acno = " & pAcno & _
                                   " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                       "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                   " and a.crdr =  " & TransactionModeEnum.TDep & " And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & "(a.authorised,0)=1"
                End If

                rsTemp = OpenDataTable(StrSql, TableName, True)
                If rsTemp.Rows.Count <> 0 Then
                    pAmount = Val(rsTemp.Rows(0)(0) & "")
                Else
                    pAmount = 0
                End If
            End If
            If pIsWithdrawal Then
                If pTrnTable.Trim = "" Then
                    StrSql = " Select Sum(Amount) from MonthlyTransactions a where  a.acno = " & pAcno & _
                                     " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                         "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                     " and a.crdr =  " & TransactionModeEnum.TClg & " And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & "(a.authorised,0)=1"
                Else
                    ' With a work table in withdrawal mode, the total is the account's crdr 4 rows
                    ' plus its crdr 6 rows. A crdr 6 row counts only if its tdbatchnumber appears
                    ' on a fund-transfer crdr 4 row in the same table and range, from any account.
                    StrSql = "  select sum(amount) from " & _
                            " (Select Sum(Amount) as Amount from " & pTrnTable.Trim & "" & _
                                     " a where  a.acno = " & pAcno & _
                                     " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                         "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                     "  and a.crdr =  4 And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & _
                                     "(a.authorised,0)=1 " & _
                           "	union all  select sum(Amount) as Amount  from " & _
                           pTrnTable.Trim & "  a where a.acno = " & pAcno & " and a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                           "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                           " and a.crdr =  6 And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & "(a.authorised,0)=1 and tdbatchnumber in(" & _
                           " select tdbatchnumber from " & pTrnTable.Trim & "  a where  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                           "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                           " and a.crdr =  4 And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & _
                           "(a.authorised,0)=1 and fundstrf<> 0 ) ) a "
                End If

            Else
                ' Deposit mode always reads MonthlyTransactions; pTrnTable applies only to
                ' withdrawals.
                StrSql = " Select Sum(Amount) from MonthlyTransactions a where  a.acno = " & pAcno & _
                                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and a.crdr =  " & TransactionModeEnum.TDep & " And a.type < 21" & " and " & GetIsNullForSQL() & "(A.status,0) = 0 and " & GetIsNullForSQL() & "(a.authorised,0)=1"
            End If
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pAmount += Val(rsTemp.Rows(0)(0) & "")
            End If

            FindCashDeposits = pAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindCashDeposits", gModuleName, True)
        End Try
    End Function



    ''' <summary>
    ''' Sums the account's authorised, status-0 daily entries with crdr 3 or 6, type below 26 and
    ''' fritransindicator below 2. Only entries posted from branch intBranchCode, a branch other
    ''' than the account's own, count. The account's type must not be 1 or 2.
    ''' </summary>
    Public Function GetInterBranchTrnAmt(ByVal pAcno As Decimal, ByVal intBranchCode As Integer) As Decimal
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Try
            Dim ObjAmt As Object
            Dim SqlStr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                SqlStr = "select sum(d.Amount) as Amount " & _
                " from dailytransactions d inner join accounts a on d.acno =a.acno " & _
                " Where d.Acno = " & pAcno & " and d.TransactionCode <> d.branchcode And d.actype " & _
                " not in (1,2) and d.crdr in (3,6)  And d.status = 0 And d.authorised = 1 And d.type  < 26 And nvl(d.fritransindicator, 0) < 2" & _
                " and d.TransactionCode = " & intBranchCode

            Else
                SqlStr = "select sum(d.Amount)  as Amount" & _
                " from dailytransactions d inner join accounts a on d.acno =a.acno " & _
                " Where d.Acno = " & pAcno & " and d.TransactionCode <> d.branchcode And d.actype " & _
                " not in (1,2) and d.crdr in (3,6)  And d.status = 0 And d.authorised = 1 And d.type  < 26 And isnull(d.fritransindicator, 0) < 2" & _
                " and d.TransactionCode = " & intBranchCode
            End If
            ' A sum over no rows comes back as DBNull, and no result at all as Nothing; both give
            ' 0.
            ObjAmt = ExecuteScalar(SqlStr, True)
            If IsNothing(ObjAmt) Or IsDBNull(ObjAmt) Then
                GetInterBranchTrnAmt = 0
                Exit Function
            Else
                GetInterBranchTrnAmt = ObjAmt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBranchTrnAmt", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the account's WithBalLimit and the minimum-balance settings of its account type in
    ''' its branch, with nulls as 0. It is empty when the account or the branch parameter row is
    ''' missing.
    ''' </summary>
    Public Function getChgCalTypeForNepal(ByVal dblAcno As Double) As DataTable
        Dim pDTAcc As New DataTable
        Try
            Dim StrSql As String
            StrSql = "select am.acno,am.branchcode," & _
                   GetIsNullForSQL() & "(am.withballimit,0) as withballimit," & _
                       GetIsNullForSQL() & "(minimumbalance,0) as minimumbalance ," & _
                        GetIsNullForSQL() & "(minbalchgtype,0) as  minbalchgtype from  accountmaster am,accounts a ,accounttypebranchparameters at" & _
            " where(a.acno = am.acno And  am.acno = " & dblAcno & " and a.actype=at.code and a.branchcode=at.branchcode )"
            pDTAcc = OpenDataTable(StrSql, TableName, True)
            getChgCalTypeForNepal = pDTAcc
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChgCalTypeForNepal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Computes a commitment charge: the period share of the limit or drawing power at the
    ''' commitment rate, less the amounts already charged in the range. Each time it charges, it
    ''' records a row in CommitmentChg.
    ''' </summary>
    Public Function GetCommitmentChargesBRISAREL(ByVal mAcno As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mPart As Integer, _
                                             ByVal pMaxDrPower As Decimal, ByVal blnAvg As Boolean, ByVal mPeriod As Integer, _
                                             Optional ByVal mForDP As Boolean = False, Optional ByVal mISForProjection As Boolean = False, _
                                             Optional ByVal mWorkingdate As Object = Nothing) As Decimal

        Dim rsData As New DataTable
        Dim mLimitAmount As Decimal
        Dim pUnUtlAmt As Decimal
        Dim mTodLimitAmt As Decimal
        Dim mMinDrPower As Decimal
        Dim strSql As String = ""
        Dim mTodateLimit As Decimal
        Dim rsLimit As New DataTable
        Dim mInterestrate As Decimal
        Dim mRetcount As Integer
        Dim pTrnSqlTbl As String
        Dim clsIntRateMaster As dIntRateMaster
        Try
            ' Adds up active limits (status not 9, todatint 0) effective on or before ToDate,
            ' giving the total limit and the total drawing power.
            strSql = "select " & GetIsNullForSQL() & "(sum(Amount),0) as Limit," & GetIsNullForSQL() & "(sum(Drawingpower),0) as DP  from limitaccount where acno = " & _
                        mAcno & " and status <> 9 and isnull(todatint,0) = 0 and effectivedate <='" & GetDateStringForSQL(ToDate, False) & _
                        "'"
            rsData = OpenDataTable(strSql, "", True)
            If rsData.Rows.Count = 0 Then
                mTodateLimit = 0
            Else
                mLimitAmount = Val(rsData.Rows(0)(0) & "")
                mMinDrPower = Val(rsData.Rows(0)(1) & "")
            End If
            ' With no positive limit there is nothing to charge, so the method returns 0 before
            ' any other query.
            If mLimitAmount <= 0 Then
                'If there is no limit then exits the function
                GetCommitmentChargesBRISAREL = 0
                Exit Function
            End If
            rsData = Nothing

            ' Amount already charged in the range: debit-side monthly rows whose particulars
            ' mention DUE INTEREST but not Extra, or whose type is 21.
            strSql = "select " & GetIsNullForSQL() & "(sum(Amount),0) from monthlytransactions where acno = " & mAcno & _
                        " and trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and ((particulars like '%DUE INTEREST%' and particulars not like '%Extra%') or (type =21)) and crdr > 3 and status = 0 and type < 26 "
            rsData = OpenDataTable(strSql, "", True)
            If rsData.Rows.Count = 0 Then
                mTodateLimit = 0
            Else
                mTodateLimit = Val(rsData.Rows(0)(0) & "")
            End If

            clsIntRateMaster = New dIntRateMaster
            ' The rate is Rate1 of the commitment-type interest rate at ToDate; a missing or zero
            ' rate means no charge.
            rsLimit = clsIntRateMaster.GetRecord(mAcno, InterestRateTypeEnum.Com, ToDate, Nothing)
            If rsLimit.Rows.Count > 0 Then
                mInterestrate = Val(rsLimit.Rows(0)("Rate1") & "")
            Else
                GetCommitmentChargesBRISAREL = 0
                Exit Function
            End If
            If mInterestrate = 0 Then
                GetCommitmentChargesBRISAREL = 0
                Exit Function
            End If
            If mForDP = True Then
                ' The base is drawing power when mForDP is set, otherwise the limit, spread over
                ' mPart periods and rounded to a whole Integer. Example: limit 1200000, rate 2 and
                ' mPart 12 give 1200000 × 2 / 1200 = 2000.
                mRetcount = Math.Round((mMinDrPower * mInterestrate) / (mPart * 100), 0)
            Else
                mRetcount = Math.Round((mLimitAmount * mInterestrate) / (mPart * 100), 0)
            End If

            ' If more than the computed charge is already charged, the method returns 0 and
            ' records nothing. An equal amount falls through, records a row and returns 0.
            If mTodateLimit > mRetcount Then
                GetCommitmentChargesBRISAREL = 0
                Exit Function
            Else
                'put the records in the commitment charges indicator table to show the all charges detail at the commmitment charges indicatin screen
                If mISForProjection = True Then
                    ' Values are inserted by position, so the statement depends on CommitmentChg's
                    ' column order; mRetcount fills two columns. The last value is 1 for a
                    ' projection and 2 otherwise.
                    strSql = "insert into CommitmentChg values(" & gBranchCode(mAcno) & "," & mAcno & ",'" & CType(mWorkingdate, Date).ToString(SQLDATEFORMAT(False)) & "'," & _
                             mLimitAmount & "," & mMinDrPower & "," & mRetcount & "," & mInterestrate & "," & mRetcount & "," & mTodateLimit & _
                             ",1)"
                Else
                    strSql = "insert into CommitmentChg values(" & gBranchCode(mAcno) & "," & mAcno & ",'" & CType(mWorkingdate, Date).ToString(SQLDATEFORMAT(False)) & "'," & _
                            mLimitAmount & "," & mMinDrPower & "," & mRetcount & "," & mInterestrate & "," & mRetcount & "," & mTodateLimit & _
                            ",2)"
                End If
                ExecuteQuery(strSql, True, 180)

                ' Example: computed 2000 with 500 already charged returns 1500.
                GetCommitmentChargesBRISAREL = mRetcount - mTodateLimit
                Exit Function

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommitmentChargesBRISAREL", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same day or month count as GetNoOfDaysBelowMinAmt, with SQL Server syntax only. The
    ''' difference is the pCheckWithBalOnly fallback, which tests the balance as it stood at
    ''' pEndDate rather than today's.
    ''' </summary>
    Public Function GetNoOfDaysBelowMinAmtForSingleVch(ByVal pAcno As Decimal, ByVal pMinAmt As Decimal, ByVal pStartDate As Date, _
                                                       ByVal pEndDate As Date, Optional ByVal pPerMonthChgReq As Boolean = False, _
                                                       Optional ByVal pCheckWithBalOnly As Boolean = False) As Integer
        Dim vDtBnkWrkDt As Date
        Dim clsBranchMaster As New dBranchMaster
        Dim rsTemp As New DataTable
        Dim pClearbal As Decimal
        Dim pWithBalLimit As Decimal
        Try
            Dim StrSql As String
            Dim pEntcnt As Integer

            pEntcnt = 0
            rsTemp = clsBranchMaster.GetRecord(9999, Nothing)
            If rsTemp.Rows.Count <> 0 Then
                vDtBnkWrkDt = rsTemp.Rows(0)("WorkingDate")
            End If

            StrSql = " Select clearbalance,withballimit from accountmaster where acno =  " & pAcno
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pClearbal = Val(rsTemp.Rows(0)("CLearBalance") & "")
                pWithBalLimit = Val(rsTemp.Rows(0)("WithBalLimit") & "")
                If vDtBnkWrkDt = pEndDate And Val(rsTemp.Rows(0)("CLearBalance") & "") < Val(rsTemp.Rows(0)("WithBalLimit") & "") Then
                    pEntcnt = 1
                End If
            End If
            ' A one-day period on the working date still returns only the live-balance flag
            ' without reading Balances.
            If vDtBnkWrkDt = pStartDate And vDtBnkWrkDt = pEndDate Then
                GetNoOfDaysBelowMinAmtForSingleVch = pEntcnt
                Exit Function
            End If
            If pPerMonthChgReq = True Then
                StrSql = " select count(*) from (Select count(a.acno) as TotalRec,month(trndate) as tMonth,year(trndate) tYear " & _
                        " from Balances a where  a.acno = " & pAcno & " and  a.TrnDate between " & _
                        " '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                        " and a.closingbalance < " & pMinAmt & " group by month(trndate),year(trndate)) a "
            Else
                StrSql = " Select count(a.acno) from Balances a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                " and a.closingbalance < " & pMinAmt
            End If
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                If rsTemp.Rows(0).IsNull(0) = True Or Val(rsTemp.Rows(0)(0) & "") = 0 Then
                    If pCheckWithBalOnly Then
                        ' The balance at the end of the period is the opening balance of the first
                        ' Balances row after pEndDate, or the current clear balance when no later
                        ' row exists. Example: the next row opens at 400 with WithBalLimit 500, so
                        ' 1 is returned.
                        StrSql = "select isnull((select top 1 OpeningBalance from   Balances where Acno =" & pAcno & " and trndate >'" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate),(select clearbalance from AccountMaster where Acno =" & pAcno & "))"
                        Dim obj As Object = ExecuteScalar(StrSql, True)
                        Dim pClrBalance As Decimal
                        If IsNothing(obj) Or IsDBNull(obj) Then
                            pClrBalance = 0
                        Else
                            pClrBalance = obj
                        End If

                        If pClrBalance < pWithBalLimit Then
                            pEntcnt = 1
                        End If
                    End If
                Else
                    ' As in GetNoOfDaysBelowMinAmt, a non-zero count replaces the pre-counted
                    ' value instead of adding to it.
                    pEntcnt = rsTemp.Rows(0)(0)
                End If
            End If
            GetNoOfDaysBelowMinAmtForSingleVch = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfDaysBelowMinAmtForSingleVch", gModuleName, True)
        Finally
            clsBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts status-0 rows with crdr TClg or higher, type below 26 and type not 15, in
    ''' DailyTransactions plus mStrTmptable. The work table must already exist.
    ''' </summary>
    Public Function FindAllNoOfWithdrawalsEntry(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal mStrTmptable As String) As Integer
        Dim StrSql As String
        Dim rsTemp As New DataTable
        Dim pEntcnt As Integer
        Try
            StrSql = " Select count(*) from DailyTransactions a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " and a.crdr >=  " & TransactionModeEnum.TClg & " and a.status = 0 and a.type < 26  and a.type <> 15 "
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = Val(rsTemp.Rows(0)(0) & "")
            Else
                pEntcnt = 0
            End If

            StrSql = " Select count(*) from " & mStrTmptable & " a where  a.acno = " & pAcno & _
               " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                   "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
               " and a.crdr >=  " & TransactionModeEnum.TClg & " and a.status = 0 and a.type < 26  and a.type <> 15 "
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                pEntcnt = pEntcnt + Val(rsTemp.Rows(0)(0) & "")
            End If
            FindAllNoOfWithdrawalsEntry = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindAllNoOfWithdrawalsEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' One row of account, customer, ledger and loan attributes. Left joins leave missing
    ''' AccountMaster, GLPL, Customer or LoanDetails columns null. The inner join to AccountType on
    ''' type and currency returns no row when no such type exists.
    ''' </summary>
    Public Function GetAccountDetails(ByVal pAcNo As Double) As DataTable
        Try
            Dim StrSql As String
            StrSql = "Select A.AcNo,A.Status,A.BaseType,AM.CallBackStatus,A.AllowAccessFromOtherBranch,AT.SchemeNature, " & _
                " A.Authorised,A.ProcessOver,A.CustomerNumber,c.AuthorityToOperate,c.Death,c.IsNPA,c.InSolvent,c.BaseType as CustomerBaseType," & _
                " G.OperatedByBranchCode,G.InterBranchAllowed,L.Principle,G.AccountNature,A.CurrencyCode," & _
                " AT.AlphaCode AcTypeAlpha,A.Name AcName,AT.DrAllowedAfterInsExpired From Accounts A" & _
                " Left Outer Join AccountMaster AM on A.Acno=AM.AcNo Left Outer Join GLPL G on A.AcNo=G.AcNo" & _
                " Left Outer Join Customer C on A.CustomerNumber=C.Code Left Outer Join LoanDetails L on A.AcNo=L.AcNo" & _
                " Inner Join AccountType AT on A.AcType=AT.Code and A.currencycode=AT.currencycode " & _
                " where A.AcNo=" & pAcNo
            GetAccountDetails = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds a SQL Server table of authorised status-0 transactions for one branch, optionally one
    ''' account type, from mFromDate to mToDate. It reads the first-month table, the
    ''' Trn&lt;Mon&gt;&lt;Year&gt; month tables and, when mToDate is the working date, that day's
    ''' dailytransactions. There is no Try here, so errors reach the caller without LANVOVEXError.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mBranchcode As Integer, ByVal strTmpTableName As String, Optional ByVal pAcType As Integer = 0) As Boolean
        Dim mMonthStart, mMonthEnd, mTmpDate As Date
        Dim StrSql, strTrnTable As String
        Dim mWorkingDate As Date
        Dim clsLoanDetails As dLoanDetails
        Dim rsTemp As New DataTable
        Dim strFirstTable As String = ""

        clsLoanDetails = New dLoanDetails
        ' The branch working date decides at the end whether today's DailyTransactions rows are
        ' included.
        mWorkingDate = GetWorkingDate(mBranchcode)
        ' Any existing table of this name is dropped so the work table is rebuilt from scratch on
        ' each call.
        rsTemp = clsLoanDetails.OpenDataTable("Select * From Sysobjects where Name = '" & strTmpTableName & "'", rsTemp, "", False)
        If rsTemp.Rows.Count > 0 Then
            ExecuteQuery("Drop TABLE " & strTmpTableName & "", False, 180)
        End If
        ' SELECT INTO with WHERE 1=2 copies the DailyTransactions column layout without rows. The
        ' source auto column is not copied.
        ExecuteQuery("SELECT trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated into " & strTmpTableName & " From DAILYTRANSACTIONS WHERE 1=2", False, 180)
        ' The table's own identity auto numbers inserted rows 1, 2, 3 and so on, so the primary
        ' key added at the end does not rely on source auto values being unique across tables.
        ExecuteQuery("alter table " & strTmpTableName & " add auto int identity(1,1)", False, 180)
        If rsTemp IsNot Nothing Then
            rsTemp.Rows.Clear()
            rsTemp.Clear()
            rsTemp = Nothing
        End If
        rsTemp = clsLoanDetails.OpenDataTable("Select * From BankParameters ", rsTemp, "", False)
        If rsTemp.Rows.Count > 0 Then
            mTmpDate = mFromDate
            ' The first-month table named in BankParameters is read from mFromDate to mToDate when
            ' it exists. mFromDate then moves one day forward for the month-table loop.
            strFirstTable = rsTemp.Rows(0)("FirstMthTrntableName")
            If rsTemp IsNot Nothing Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp = Nothing
            End If
            rsTemp = clsLoanDetails.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & strFirstTable & "'", rsTemp, "", False)
            If rsTemp.Rows.Count > 0 Then
                StrSql = " INSERT INTO " & strTmpTableName & _
                    " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated From " & strFirstTable & _
                    " where status = 0 and authorised = 1 and vouchertype <> 1054  and branchcode = " & mBranchcode & _
                    " and trndate between '" & GetDateStringForSQL(mTmpDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and auto>0 and acno>0"
                If pAcType > 0 Then
                    StrSql = StrSql & " and actype=" & pAcType
                End If
                ExecuteQuery(StrSql, False, 180)
                mFromDate = DateAdd(DateInterval.Day, 1, mTmpDate)
            End If
        End If
        Do While mFromDate <= mToDate
            ' Month tables are named "Trn", the short month name, then the four-digit year.
            ' MonthName uses the current culture, so the names depend on it.
            strTrnTable = "Trn" & MonthName(Month(mFromDate), True) & Year(mFromDate)
            ' Each month table is read from its 1st, even when mFromDate falls mid-month, up to
            ' month end or mToDate.
            mMonthStart = New Date(mFromDate.Year, mFromDate.Month, 1)
            mMonthEnd = New Date(mFromDate.Year, mFromDate.Month, Date.DaysInMonth(mFromDate.Year, mFromDate.Month))
            If mMonthEnd > mToDate Then
                mMonthEnd = mToDate
            End If
            If rsTemp IsNot Nothing Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp = Nothing
            End If
            ' A month table that does not exist is skipped without error, leaving a gap in the
            ' data.
            rsTemp = clsLoanDetails.OpenDataTable("Select * From Sysobjects where Xtype = 'U' and Name = '" & strTrnTable & "'", rsTemp, "", False)
            If rsTemp.Rows.Count > 0 Then
                StrSql = " INSERT INTO " & strTmpTableName & _
                    " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated From " & strTrnTable & _
                    " where status = 0 and authorised = 1 and vouchertype <> 1054 and branchcode = " & mBranchcode & _
                    " and trndate between '" & GetDateStringForSQL(mMonthStart, False) & "' and '" & GetDateStringForSQL(mMonthEnd, False) & "' and auto>0 and acno>0"
                If pAcType > 0 Then
                    StrSql = StrSql & " and actype=" & pAcType
                End If
                ExecuteQuery(StrSql, False, 180)
            End If
            ' The next month is entered on its 1st, so the loop test compares that day against
            ' mToDate.
            mFromDate = DateAdd(DateInterval.Month, 1, mMonthStart)
        Loop
        ' Today's unposted entries come from DailyTransactions only when the range ends exactly on
        ' the branch working date.
        If mToDate = mWorkingDate Then
            StrSql = " INSERT INTO " & strTmpTableName & _
                " select trndate,branchcode,Acno,Depositnumber,status,type,crdr,amount,particulars,scrollid,tdbatchnumber,authorised,fundstrf,vouchertakenfrom,systemgenerated From dailytransactions" & _
                " where status = 0 and authorised = 1 and vouchertype <> 1054 and branchcode = " & mBranchcode & _
                " and trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "' and auto>0 and acno>0"
            If pAcType > 0 Then
                StrSql = StrSql & " and actype=" & pAcType
            End If
            ExecuteQuery(StrSql, False, 180)
        End If
        ' The primary key on (Auto, acno, trndate) is added after all inserts, so rows are loaded
        ' before the constraint exists.
        ExecuteQuery("alter table " & strTmpTableName & " add constraint pk_" & strTmpTableName & " primary key (Auto, acno, trndate)", False, 180)
        CreateUnionForTrn = True
    End Function

    ''' <summary>
    ''' Returns one account's sum of closing balance times days held over the period; it does not
    ''' divide by the day count. Example: 1000 held for 10 days and 2000 for 20 days give 50000.
    ''' </summary>
    Public Function GenerateDataForSBAvgBal(ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal dblFromAcno As Double) As Decimal
        Dim dtStartDate, dtWorkingDate As Date
        Dim StrSql, strTmpTable As String
        Dim objBalance As Object
        Try
            ' The "#" prefix makes this a SQL Server temporary table named per account, visible
            ' only to this connection.
            strTmpTable = "#tmpchg" & dblFromAcno
            dtWorkingDate = getBankWorkingDate()
            DropTableExist(strTmpTable, True)
            StrSql = "select * into " & strTmpTable & " from balances where 1=2"
            ExecuteQuery(StrSql, False, 180)
            dtStartDate = dtUserInputStDate
            ' When the working date falls after the start and on or before the end, stored
            ' balances stop the day before the end date, and the end date is covered by the
            ' working-date row added next.
            If dtWorkingDate <= dtUserInputEndDate And dtWorkingDate > dtStartDate Then
                StrSql = "insert into " & strTmpTable & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode and a.status <> 9 " & _
                    " and b.trndate between '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' and '" & GetDateStringForSQL(dtUserInputEndDate.AddDays(-1), False) & "' " & _
                    " and b.acno = " & dblFromAcno
            Else
                StrSql = "insert into " & strTmpTable & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode  and a.status <> 9 " & _
                    " and b.trndate between '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' and '" & GetDateStringForSQL(dtUserInputEndDate, False) & "' " & _
                    " and b.acno = " & dblFromAcno
            End If
            ExecuteQuery(StrSql, False, 180)
            If dtWorkingDate <= dtUserInputEndDate Then
                ' The live balance becomes a row dated on the working date, but only if the
                ' account has a status-0 daily entry today.
                StrSql = "insert into " & strTmpTable & " select a.Acno,'" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' as Trndate,b.openingbalance,Clearbalance as Closingbalance,a.branchcode" & _
                    " from accountmaster a,accounts b where a.acno = b.acno and b.status <> 9 and a.acno = " & dblFromAcno & _
                    " and a.acno in(select acno from dailytransactions where  trndate = '" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' and status = 0 and type<26)"
                ExecuteQuery(StrSql, False, 180)
            End If
            ' If the earliest row is not on the start date and the account opened on or before it,
            ' a start-date row is added. Its closing balance is set to that earliest row's opening
            ' balance. Example: the first row on day 5 opening at 800 makes 800 cover days 1 to 4.
            StrSql = "insert into " & strTmpTable & "  select acno, '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' , openingbalance, openingbalance, branchcode  from " & strTmpTable & _
                "  where acno = " & dblFromAcno & " and  trndate = ( Select min(trndate) from " & strTmpTable & "  b where " & strTmpTable & " .acno = b.acno)" & _
                " and acno in ( select a.acno from " & strTmpTable & "  a, accounts b  where b.openingdate <= '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                " and a.acno = b.acno and a.openingbalance <> 0  group by a.acno having min(trndate) <> '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "')"
            ExecuteQuery(StrSql, False, 180)
            ' A start-date row for an account opened after the start is moved to its opening date,
            ' so days before opening do not count.
            StrSql = "Update " & strTmpTable & " set trndate = openingdate from accounts where accounts.acno = " & strTmpTable & ".acno and trndate = '" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "' and openingdate >'" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "alter table " & strTmpTable & " add nexttrndate datetime"
            ExecuteQuery(StrSql, False, 180)
            ' Each row's balance holds until the account's next row date.
            StrSql = "Update " & strTmpTable & " set nexttrndate = (Select min(trndate) from " & strTmpTable & " c  where c.acno = " & strTmpTable & ".acno  and c.trndate > " & strTmpTable & ".trndate) "
            ExecuteQuery(StrSql, False, 180)
            ' The last row runs to the day after dtUserInputEndDate, so the end day counts.
            ' Example: last change on the 28th with end on the 30th gives 3 days.
            StrSql = "Update " & strTmpTable & " set nexttrndate = '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "' where nexttrndate is null"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "alter table " & strTmpTable & " add days int,Balance money"
            ExecuteQuery(StrSql, False, 180)
            ' An account with no rows at all gets one row from its opening balance. It runs from
            ' the start date, or from the opening date if later, to the day after the end.
            StrSql = "insert into " & strTmpTable & " (acno, trndate, openingbalance, closingbalance, BranchCode, nexttrndate) Select acno, case when openingdate < '" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "' then '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' else isnull(Openingdate,'" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "') end, openingbalance, openingbalance, branchcode, '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & _
                "'  from accounts  where acno= " & dblFromAcno & " and  acno not in (Select acno from " & strTmpTable & " ) and  status <> 9"
            ExecuteQuery(StrSql, False, 180)
            ' Day counts come from the row date to the next row date; balance times days is summed
            ' below, with nulls as 0.
            StrSql = "Update " & strTmpTable & " set days = datediff(day, trndate, nexttrndate) "
            ExecuteQuery(StrSql, False, 180)
            StrSql = "update " & strTmpTable & " set balance =ISNULL(ClosingBalance,0) * ISNULL(days,0) "
            ExecuteQuery(StrSql, False, 180)
            objBalance = ExecuteScalar("select SUM(Balance) as Balance from " & strTmpTable & " ", True)
            If IsNothing(objBalance) OrElse IsDBNull(objBalance) Then
                GenerateDataForSBAvgBal = 0
                Exit Function
            End If
            GenerateDataForSBAvgBal = CDec(CDbl(objBalance))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDataForSBAvgBal", gModuleName, True)
        Finally
            ' The connection is closed even on error, which ends the session that owns the
            ' temporary table.
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the GenerateDataForSBAvgBal steps for every base type 2, non-closed account of one
    ''' branch and account type. It leaves the per-row Balance (closing balance times days) in
    ''' strTemtblName for GetAvgBalForAc rather than summing it.
    ''' </summary>
    Public Function GenerateDataForchargesNew(ByVal strTemtblName As String, ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal mBranchcode As Integer, ByVal mActype As Integer) As Boolean
        Dim dtStartDate As Date
        Dim lngMaxAuto As Long
        Dim dtWorkingDate As Date
        Dim StrSql As String
        Try
            dtWorkingDate = getBankWorkingDate()
            lngMaxAuto = ExecuteScalar("select " & GetIsNullForSQL() & "(max(auto),0) from InterestCalcHistory", True)
            DropTableExist(strTemtblName, True)
            StrSql = "select * into " & strTemtblName & " from balances where 1=2"
            ExecuteQuery(StrSql, False, 180)
            dtStartDate = dtUserInputStDate
            If dtWorkingDate <= dtUserInputEndDate And dtWorkingDate > dtStartDate Then
                StrSql = "insert into " & strTemtblName & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode and a.basetype = 2 and a.actype = " & mActype & _
                    " and a.status <> 9 and a.branchcode = " & mBranchcode & " and b.trndate between '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & _
                    "' and '" & GetDateStringForSQL(dtUserInputEndDate.AddDays(-1), False) & "'  "
            Else
                StrSql = "insert into " & strTemtblName & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode and a.basetype = 2 and a.actype = " & mActype & _
                    " and a.status <> 9 and a.branchcode = " & mBranchcode & " and b.trndate between '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & _
                    "' and '" & GetDateStringForSQL(dtUserInputEndDate, False) & "' "
            End If
            ExecuteQuery(StrSql, False, 180)
            If dtWorkingDate <= dtUserInputEndDate Then
                ' Today's live balances are added for accounts of this type that have a status-0
                ' daily entry on the working date.
                StrSql = "insert into " & strTemtblName & " select a.Acno,'" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' as Trndate,b.openingbalance,Clearbalance as Closingbalance,a.branchcode" & _
                    " from accountmaster a,accounts b where a.acno = b.acno and b.status <> 9 and b.actype = " & mActype & _
                    " and a.acno in(select acno from dailytransactions where  actype = " & mActype & " and trndate = '" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' and status = 0 and type<26)"
                ExecuteQuery(StrSql, False, 180)
            End If
            StrSql = "insert into " & strTemtblName & "  select acno, '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' , openingbalance, openingbalance, branchcode  from " & strTemtblName & _
                "  where  trndate = ( Select min(trndate) from " & strTemtblName & "  b where " & strTemtblName & " .acno = b.acno)" & _
                " and acno in ( select a.acno from " & strTemtblName & "  a, accounts b  where b.openingdate <= '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                " and a.acno = b.acno and a.openingbalance <> 0  group by a.acno having min(trndate) <> '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "')"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "Update " & strTemtblName & " set trndate = openingdate from accounts where accounts.acno = " & strTemtblName & ".acno and trndate = '" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "' and openingdate >'" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "alter table " & strTemtblName & " add nexttrndate datetime"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "Update " & strTemtblName & " set nexttrndate = (Select min(trndate) from " & strTemtblName & " c  where c.acno = " & strTemtblName & ".acno  and c.trndate > " & strTemtblName & ".trndate) "
            ExecuteQuery(StrSql, False, 180)
            StrSql = "Update " & strTemtblName & " set nexttrndate = '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "' where nexttrndate is null"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "alter table " & strTemtblName & " add days int,Balance money"
            ExecuteQuery(StrSql, False, 180)
            ' Accounts of the branch with base type 2 and no rows get a single row built from
            ' their opening balance, as in the single-account version.
            StrSql = "insert into " & strTemtblName & " (acno, trndate, openingbalance, closingbalance, BranchCode, nexttrndate) Select acno, case when openingdate < '" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "' then '" & dtStartDate.ToString(SQLDATEFORMAT(False)) & "' else isnull(Openingdate,'" & _
                dtStartDate.ToString(SQLDATEFORMAT(False)) & "') end, openingbalance, openingbalance, branchcode, '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & _
                "'  from accounts  where  acno not in (Select acno from " & strTemtblName & " ) and branchcode = " & mBranchcode & " and basetype = 2 and status <> 9"
            ExecuteQuery(StrSql, False, 180)
            StrSql = "Update " & strTemtblName & " set days = datediff(day, trndate, nexttrndate) "
            ExecuteQuery(StrSql, False, 180)
            StrSql = "update " & strTemtblName & " set balance =ISNULL(ClosingBalance,0) * ISNULL(days,0) "
            ExecuteQuery(StrSql, False, 180)
            ' The acno index serves the per-account sums read through GetAvgBalForAc.
            StrSql = "create index ix_" & strTemtblName & "_acno on " & strTemtblName & "(acno) "
            ExecuteQuery(StrSql, False, 180)
            GenerateDataForchargesNew = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDataForchargesNew", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Balance column for one account in a table built by GenerateDataForchargesNew,
    ''' giving balance times days; no rows gives 0.
    ''' </summary>
    Public Function GetAvgBalForAc(ByVal pAcno As Double, ByVal strTemtblName As String) As Double
        Try
            Dim objBalance As Object = ExecuteScalar("select SUM(Balance) as Balance from " & strTemtblName & " where acno = " & pAcno, True)
            If IsNothing(objBalance) OrElse IsDBNull(objBalance) Then
                GetAvgBalForAc = 0
                Exit Function
            End If
            GetAvgBalForAc = CDbl(objBalance)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalForAc", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes the caller's charge rows to a new table, fills account names on SQL Server, and reads
    ''' back the rows grouped with FinalApplChg summed. The table is dropped afterwards. Example:
    ''' two identical rows with charges 10 and 15 come back as one row with 25.
    ''' </summary>
    Public Function CreateTableForSingleVch(ByRef dt As DataTable) As DataTable
        Dim strTableName As String = Nothing
        Try
            Dim StrSql As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The name carries the time to hundredths of a second, so calls within the same
                ' hundredth build the same name.
                strTableName = "tmpSingleVch" & Now.ToString("HHmmssff")
                StrSql = "Create Table " & strTableName & " (  PatternNo	nvarchar2(20),  SubPatternNo nvarchar2(20),  EffFrom Date,  EffTo Date,  ApplAmtType nvarchar2(100), " & _
                    " SlabFrom	Numeric(19,4),  SlabTo	Numeric(19,4),  FlatCharge	Numeric(19,4),  Fixed	Numeric(19,4),  BaseType int,  Free int, " & _
                    " PerUnitCharge	Numeric(19,4),  BlockNo int,  CalculatedCharges	Numeric(19,4),  MinCharges	Numeric(19,4),  MaxCharges	Numeric(19,4), " & _
                    " AcNo 	Numeric(15,0),  PLAcNo Numeric(15,0),  FinalApplChg	Numeric(19,4),  BrGrade	nvarchar2(10),  ChargeDesc nvarchar2(1000), " & _
                    " ChargesNo int, BranchCode int, AcName nvarchar2(2000), CalcNoOfEnt Numeric(19,4), CalcBasicAmt Numeric(19,4), CalcTotalChg Numeric(19,4))"
            Else
                ' On SQL Server the "##" prefix makes the table a global temporary table.
                strTableName = "##tmpSingleVch" & Now.ToString("HHmmssff")
                StrSql = "Create Table " & strTableName & " (  PatternNo	nvarchar(20),  SubPatternNo nvarchar(20),  EffFrom DateTime,  EffTo DateTime,  ApplAmtType nvarchar(100), " & _
                    " SlabFrom	money,  SlabTo	money,  FlatCharge	money,  Fixed	money,  BaseType int,  Free int, " & _
                    " PerUnitCharge	money,  BlockNo int,  CalculatedCharges	money,  MinCharges	money,  MaxCharges	money, " & _
                    " AcNo 	Numeric(15,0),  PLAcNo Numeric(15,0),  FinalApplChg	money,  BrGrade	nvarchar(10),  ChargeDesc nvarchar(1000), " & _
                    " ChargesNo int, BranchCode int, AcName nvarchar(2000), CalcNoOfEnt money, CalcBasicAmt money, CalcTotalChg money)"
            End If
            ExecuteQuery(StrSql, False, 180)
            ' Setting the table name makes UpdateDataTableOpenConn write dt's rows into the new
            ' table.
            dt.TableName = strTableName
            UpdateDataTableOpenConn(dt)
            If DBType = DataBaseTypeEnum.SQLServer Then
                ' Names are copied from accounts only on SQL Server; on Oracle, AcName keeps
                ' whatever dt held.
                StrSql = "update b set acname =a.name from " & strTableName & " b,accounts a where b.acno=a.acno "
                ExecuteQuery(StrSql, False, 180)
            End If
            StrSql = "Select PatternNo, SubPatternNo, EffFrom, EffTo, ApplAmtType, SlabFrom, SlabTo, FlatCharge, Fixed, " & _
                " BaseType, Free, PerUnitCharge, BlockNo, CalculatedCharges, MinCharges, MaxCharges, AcNo, PLAcNo, " & _
                " SUM(FinalApplChg) as FinalApplChg, BrGrade, ChargeDesc, ChargesNo, BranchCode, AcName,CalcNoOfEnt,CalcBasicAmt,CalcTotalChg " & _
                " From " & strTableName & " group by PatternNo, SubPatternNo, EffFrom, EffTo, ApplAmtType, SlabFrom, SlabTo, FlatCharge, Fixed, " & _
                " BaseType, Free, PerUnitCharge, BlockNo, CalculatedCharges, MinCharges, MaxCharges, AcNo, PLAcNo, " & _
                " BrGrade, ChargeDesc, ChargesNo, BranchCode, AcName,CalcNoOfEnt,CalcBasicAmt,CalcTotalChg"
            CreateTableForSingleVch = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTableForSingleVch", gModuleName, True)
        Finally
            ' Runs on success and on error, so the table never outlives the call; the connection
            ' is closed after the drop.
            DropTableExist(strTableName, True)
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Counts locker operations on the account in the range, joined to a locker account that is not
    ''' status 9.
    ''' </summary>
    Public Function GetNoOfOperationinPeriod(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Decimal
        Dim rsTemp As New DataTable
        Dim objCount As Object
        Dim StrSql As String
        Try
            StrSql = "select  count(*) NoOfOpr from lockeroperation l,lockeraccount a  " & _
                " where l.acno =a.acno and l.lockertype = a.lockertype and l.lockernumber=a.lockernumber and l.acno = " & pAcno & _
                " and l.trndate  between  '" & pStartDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and a.status <> 9 "
            objCount = ExecuteScalar(StrSql, True)
            If IsNothing(objCount) OrElse IsDBNull(objCount) Then
                GetNoOfOperationinPeriod = 0
                Exit Function
            End If
            GetNoOfOperationinPeriod = CDec(objCount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfOperationinPeriod", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads NoofFreeOpr from lockerparameter, with null as 0. An empty table also gives 0, since
    ''' ExecuteScalar then returns nothing.
    ''' </summary>
    Public Function GetFreeLockerOperation() As Short
        Try
            Dim objTotal As Object
            Dim StrSql As String
            StrSql = "select " & GetIsNullForSQL() & "(NoofFreeOpr,0) as Total from lockerparameter  "
            objTotal = ExecuteScalar(StrSql, True)
            If IsNothing(objTotal) OrElse IsDBNull(objTotal) Then
                GetFreeLockerOperation = 0
                Exit Function
            End If
            GetFreeLockerOperation = CShort(objTotal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFreeLockerOperation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same counting rules as GetNoOfDaysBelowMinAmt, but the caller supplies the working date,
    ''' clear balance and WithBalLimit, so no branch or account lookup runs. If vDtBnkWrkDt is left
    ''' at its default, the working-date checks never match.
    ''' </summary>
    Public Function GetNoOfDaysBelowMinAmtNew(ByVal pAcno As Decimal, ByVal pMinAmt As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, _
                                              Optional ByVal pPerMonthChgReq As Boolean = False, Optional ByVal pCheckWithBalOnly As Boolean = False, _
                                              Optional ByVal vDtBnkWrkDt As Date = Nothing, Optional ByVal mClearbal As Decimal = 0, _
                                              Optional ByVal mWithBalLimit As Decimal = 0) As Integer
        Dim clsBranchMaster As dBranchMaster
        Dim rsTemp As New DataTable
        clsBranchMaster = New dBranchMaster
        Try
            Dim StrSql As String
            Dim pEntcnt As Integer

            pEntcnt = 0
            If vDtBnkWrkDt = pEndDate And mClearbal < mWithBalLimit Then
                pEntcnt = 1
            End If
            If vDtBnkWrkDt = pStartDate And vDtBnkWrkDt = pEndDate Then
                GetNoOfDaysBelowMinAmtNew = pEntcnt
                Exit Function
            End If
            If pPerMonthChgReq = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    StrSql = " select count(*) from (Select count(a.acno) as TotalRec,to_number(to_char(trndate,'mm')) as tMonth,to_number(to_char(trndate,'yyyy')) tYear " & _
                     " from Balances a where  a.acno = " & pAcno & " and  a.TrnDate between " & _
                     " '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                     " and a.closingbalance < " & pMinAmt & " group by to_number(to_char(trndate,'mm')),to_number(to_char(trndate,'yyyy'))) a "
                Else
                    StrSql = " select count(*) from (Select count(a.acno) as TotalRec,month(trndate) as tMonth,year(trndate) tYear " & _
                    " from Balances a where  a.acno = " & pAcno & " and  a.TrnDate between " & _
                    " '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                    " and a.closingbalance < " & pMinAmt & " group by month(trndate),year(trndate)) a "
                End If
            Else
                StrSql = " Select count(a.acno) from Balances a where  a.acno = " & pAcno & _
                " and  a.TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & _
                    "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                " and a.closingbalance < " & pMinAmt
            End If
            rsTemp = OpenDataTable(StrSql, TableName, True)
            If rsTemp.Rows.Count <> 0 Then
                If rsTemp.Rows(0).IsNull(0) = True Or Val(rsTemp.Rows(0)(0) & "") = 0 Then
                    If pCheckWithBalOnly Then
                        If vDtBnkWrkDt = pEndDate Then
                            If mClearbal < mWithBalLimit Then
                                pEntcnt = 1
                            End If
                        End If
                    End If
                Else
                    ' A non-zero count replaces the pre-counted value, as in the other day-count
                    ' versions.
                    pEntcnt = rsTemp.Rows(0)(0)
                End If
            End If
            GetNoOfDaysBelowMinAmtNew = pEntcnt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfDaysBelowMinAmtNew", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Plain average of the stored closing balances in the range, so each Balances row weighs the
    ''' same whatever the gap to the next row. Example: rows of 100 and 300 give 200. No rows gives
    ''' 0.
    ''' </summary>
    Public Function GetAvgBalForAcBRISAREL(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date) As Double
        Try
            Dim objBalance As Object
            objBalance = ExecuteScalar("select avg(ClosingBalance) as Balance from balances where acno = " & pAcno & _
                " and TrnDate between  '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'", True)
            If IsNothing(objBalance) OrElse IsDBNull(objBalance) Then
                GetAvgBalForAcBRISAREL = 0
                Exit Function
            End If
            GetAvgBalForAcBRISAREL = CDbl(objBalance)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalForAcBRISAREL", gModuleName, True)
        Finally
        End Try
    End Function

End Class
