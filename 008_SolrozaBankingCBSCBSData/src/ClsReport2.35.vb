' Builds the transfer-scroll tally report. It selects scroll transactions with crdr 3 or 6 and
' applies filters for authorisation, currency, type, branch, terminal, department, section, user
' group and account type. For each row it attaches the scroll's summed crdr 3 and crdr 6 amounts
' and binds the rows to a Crystal report. When the TransferScroll stored-procedure setting is on,
' the work goes to GetTrnTallyRep_SP instead. For a scroll date other than the working date,
' matching rows are first copied into a temporary table, which the Finally block drops. Numeric
' list inputs pass through ToNumericList, and text inputs have single quotes doubled before
' concatenation.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums


Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' Returns the loaded report and sets blndata to True only when the query yields rows. If
    ''' report 124 cannot be loaded it returns Nothing. If there are no rows, control reaches the
    ''' end of the function, which returns Nothing and leaves blndata unchanged. mAuthorised 1 or 2,
    ''' mBatchTally 1 or 2 and iOrderBy 1 or 2 each select a filter or ordering; other values apply
    ''' none.
    ''' </summary>
    Public Function GetTrnTallyRep(ByRef blndata As Boolean, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pTrnType As String, ByVal mBatchTally As Short, ByVal mAuthorised As Short, ByVal mScrollDate As Date, ByVal mTerminalNo As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal showsecondDate As Boolean = False, Optional ByVal sBType As String = "", Optional ByVal sSchType As String = "", Optional ByVal mFromBranch As Integer = 0, Optional ByVal mToBranch As Integer = 0, Optional ByVal mScrollDateTo As Date = #12:00:00 AM#, Optional ByVal iOrderBy As Short = 1, Optional ByVal blnSectionWise As Boolean = False, Optional ByVal IOpr As Integer = 0, Optional ByVal blnUserGroupWise As Boolean = False, Optional ByVal mGroup As String = "", Optional ByVal mSubGroup As String = "", Optional ByVal singleEntry As Short = 1, Optional ByVal acNo As Long = 0, Optional ByVal crDr As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lsql As String
        Dim rsMemTrn As String = ""
        Dim rsCurrency As String = ""
        Dim rsTempTrn As String = ""
        Dim rsDailyTrn As String = ""
        Dim rsActualMonth As String
        Dim mRepObj As New clsCallReport
        Dim DbCmmn As DataCommon
        Dim rsTrnTrial As New System.Data.DataTable
        '---------------Find is SP is enabled------------
        Dim isCallSP As Boolean = False

        ' Holds the name of the null-replacement function for the current database, so each use is
        ' written as IsNullForSQL & "(column,0)".
        Dim IsNullForSQL As String = GetIsNullForSQL()

        Try
            ' The default midnight Date means no end date was given, so the range collapses to the
            ' single scroll date.
            If IsNothing(mScrollDateTo) OrElse mScrollDateTo = #12:00:00 AM# Then
                mScrollDateTo = mScrollDate
            End If

            DbCmmn = New DataCommon
            ' When this setting is on, none of the SQL below is built. The stored-procedure path
            ' receives the defaulted end date but not iOrderBy or the later optional arguments.
            isCallSP = DbCmmn.ExecuteByStoredProcedure(EnumClass.StoredProcedureType.TransferScroll)
            DbCmmn = Nothing


            '------------------SP call----------------
            If isCallSP = True Then
                Return GetTrnTallyRep_SP(blndata, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pTrnType, mBatchTally, mAuthorised, mScrollDate, mTerminalNo, mWorkingDate, mBranchCode, userid, terminalid, showsecondDate, sBType, sSchType, mFromBranch, mToBranch, mScrollDateTo)
            End If
            '--------------------------------------

            Dim rAuth As String = ""
            ' rAuth is reused in the temp-table fill, in the crdr3amt and crdr6amt subqueries and
            ' in the outer filter, so all of them count the same authorisation state.
            If mAuthorised = 1 Then
                rAuth = " and mt.authorised=1 "
            ElseIf mAuthorised = 2 Then
                rAuth = " and mt.authorised=0 "
            End If

            ' rsCurrency filters on the accounts alias m and is used only in the outer query; the
            ' temp-table fill uses rsMtCurrency on mt instead.
            If UCase(pFromCurrency) <> "ALL" Then
                rsCurrency = " and UPPER(m.CurrencyCode) = '" & pFromCurrency.ToUpper().Replace("'", "''") & "'"
            End If
            If UCase(pTrnType) <> "ALL" Then
                ' ToNumericList throws on any non-numeric item, so a bad type value fails before
                ' any SQL runs.
                rsTempTrn = " and mt.Type  = " & ToNumericList(pTrnType) & ""
            Else
                ' This always-true clause keeps rsTempTrn non-empty, so the same concatenation
                ' works whether or not a type was chosen.
                rsTempTrn = " and mt.type = mt.type "
            End If

            ' A past scroll date reads month tables through a temporary table; the working date
            ' reads Dailytransactions directly in the Else branch.
            If mScrollDate <> mWorkingDate Then
                Dim rs As String
                Dim rsMemTrn1 As String = ""
                Dim rsMemTrn2 As String = ""
                ' This is the month table for the start date; its name is later replaced textually
                ' to produce the queries for the other tables.
                rsActualMonth = GetTrnMonthTableName(mScrollDate, True)
                Dim rsMtCurrency As String = ""

                '------taking into account multiple months
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle gets a real table, named from the 12-hour clock time, a random 0–999
                    ' and the terminal id, and dropped first if it exists. For example, 02:15:30
                    ' with 417 and terminal 5 gives TempTransTally0215304175. SQL Server uses a #
                    ' session temp table instead.
                    rsMemTrn = "TempTransTally" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    DropTableExist(rsMemTrn, True)
                Else
                    rsMemTrn = "#TempTransTally" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                End If

                If UCase(pFromCurrency) <> "ALL" Then
                    rsMtCurrency = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper().Replace("'", "''") & "'"
                End If

                '------------------------Creating Temp Table

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The table-creating clause is kept in rs so the Replace calls below can strip
                    ' it from the union copies.
                    rs = "Create Table " & rsMemTrn & " AS "
                    lsql = rs & "select   mt.amount,mt.Acno,mt.acType,mt.Crdr,mt.ScrollId,mt.BranchCode,mt.Status,mt.tdbatchnumber, " & _
                    " mt.Type,mt.Authorised ,mt.TrnDate,mt.EntryNode, " & _
                    " mt.Operator,mt.Supervisor,mt.Auto,mt.CurrencyCode,mt.Particulars,mt.TransactionCode,mt.VoucherTakenFrom " & _
                    " from " & rsActualMonth & " mt  " & _
                    " where nvl(mt.ScrollId,0) > 0 and (mt.crdr = 3 or mt.crdr = 6) and nvl(mt.status,0) = 0 and " & _
                    " mt.Type < 26 and mt.TrnDate between '" & GetDateStringForSQL(mScrollDate, False) & "' and " & _
                    "'" & GetDateStringForSQL(mScrollDateTo, False) & "' " & rAuth & " " & rsTempTrn & " " & rsMtCurrency & " "


                Else
                    ' SQL Server uses SELECT ... INTO, and rs is placed between the column list
                    ' and FROM.
                    rs = " into " & rsMemTrn & " "
                    lsql = " select   mt.amount,mt.Acno,mt.acType,mt.Crdr,mt.ScrollId,mt.BranchCode,mt.Status,mt.tdbatchnumber, " & _
                    " mt.Type,mt.Authorised ,mt.TrnDate,mt.EntryNode, " & _
                    " mt.Operator,mt.Supervisor,mt.Auto,mt.CurrencyCode,mt.Particulars,mt.TransactionCode,mt.VoucherTakenFrom " & rs & _
                    " from " & rsActualMonth & " mt  " & _
                    " where " & IsNullForSQL & "(mt.ScrollId,0) > 0 and (mt.crdr = 3 or mt.crdr = 6) and " & IsNullForSQL & "(mt.status,0) = 0 and " & _
                    " mt.Type < 26 and mt.TrnDate between '" & GetDateStringForSQL(mScrollDate, False) & "' and " & _
                    "'" & GetDateStringForSQL(mScrollDateTo, False) & "' " & rAuth & " " & rsTempTrn & " " & rsMtCurrency & " "


                End If


                '---------15-12-2015 "1056"
                lsql &= " And mt.VoucherTakenFrom not in (" & 13 & "," & 1056 & ") "
                ' A terminal equal to HOBRANCHCODE or 0 means all terminals; the same rule is
                ' repeated for the outer query.
                If mTerminalNo <> HOBRANCHCODE AndAlso mTerminalNo <> 0 Then
                    lsql = lsql & " and mt.entryNode=" & mTerminalNo
                End If

                If mScrollDate.Month <> mScrollDateTo.Month OrElse mScrollDate.Year <> mScrollDateTo.Year Then
                    ' The date range spans two months, so the same query is repeated against the
                    ' second month's table, named from its first day (the end date itself may be
                    ' the working date, which maps to Dailytransactions). Removing rs strips
                    ' the INTO or CREATE TABLE clause, so only the first SELECT creates the temp
                    ' table. A range covering more than two months still reads only the first and
                    ' last month tables.
                    rsMemTrn1 = " Union " & lsql.Replace(rs, "").Replace(rsActualMonth, GetTrnMonthTableName(New Date(mScrollDateTo.Year, mScrollDateTo.Month, 1), True))

                End If

                ' When the range ends on the working date, the current day's rows from
                ' Dailytransactions are added. Union (not Union All) means rows identical in every
                ' selected column are stored once.
                If mScrollDateTo = mWorkingDate Then
                    rsMemTrn2 = " Union " & lsql.Replace(rs, "").Replace(rsActualMonth, "Dailytransactions")

                End If
                ' For a range running from one month into the next and ending on the working date,
                ' this yields the first month table, the second month table and Dailytransactions
                ' in a single statement.
                lsql = lsql & rsMemTrn1 & rsMemTrn2


                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(lsql, True, 180)
                Else
                    ExecuteQuery(lsql, False, 180)
                End If

                ' The whole report query is wrapped as a derived table mt, so the computed
                ' crdr3amt and crdr6amt can be compared in an outer WHERE for mBatchTally.
                lsql = "select * from (" & _
                       " select  mt.BranchCode, m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr "

                ' Without department mode, constant department columns are still emitted, so the
                ' report's fields always exist.
                If DeptStatus = 1 Then
                    lsql = lsql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                Else
                    lsql = lsql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                End If

                ' With showsecondDate, each row looks up its region date by transaction date;
                ' otherwise an empty string fills the column.
                If showsecondDate Then
                    lsql = lsql & " , (Select RegionDate from regiondatemst where englishdate = mt.trndate) as rtrndate "
                Else
                    lsql = lsql & " , '' as rtrndate "
                End If

                ' Each row carries the totals of its whole scroll, summed over the temp table for
                ' the same scroll id, branch and date, with 0 when no row matches. For example,
                ' crdr 3 rows of 500 and 300 and a crdr 6 row of 800 give 800 and 800, so the
                ' scroll counts as tallied.
                lsql = lsql & " , mt.trndate," & "(" _
                         & "select " _
                         & IsNullForSQL _
                         & "(sum(b.amount), 0) " _
                         & "from " _
                         & rsMemTrn & " b " _
                         & "where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " _
                         & "and b.scrollid>0 and " _
                         & " b.crdr=3 and " _
                         & IsNullForSQL _
                         & "(b.status,0)=0 and b.type<26 " & rAuth & " and b.trndate=mt.trndate) as crdr3amt," _
                         & "(select " _
                         & IsNullForSQL _
                         & "(sum(b.amount), 0) from " _
                         & rsMemTrn & " b " _
                         & "where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " _
                         & "and b.scrollid>0 and " _
                         & " b.crdr=6 and " _
                         & IsNullForSQL _
                         & "(b.status,0)=0 and b.type<26 " & rAuth & " and b.trndate=mt.trndate) as crdr6amt, " _
                         & " mt.acno as macno,a.alphacode as mactype," _
                         & "(select alphacode from users where code = mt.operator) as operator, " _
                         & "(select alphacode from users where code = mt.supervisor) as supervisor, " _
                         & " mt.entrynode , mt.auto,m.currencyCode,mt.Particulars" & "" & IIf(blnUserGroupWise = True, ",UG.GroupName,UG.SubGroupName", "") & " from " & rsMemTrn & " mt, accounttype a, accounts m "
                ' These tables are comma-joined here; their join conditions are appended after the
                ' branch filter, in the blocks for DeptStatus, blnSectionWise and
                ' blnUserGroupWise.
                If DeptStatus = 1 Then
                    lsql = lsql & ", branchdepartments BrnDept,users U1"
                End If

                If blnSectionWise = True Then
                    lsql = lsql & ",users US"
                End If

                If blnUserGroupWise = True Then
                    lsql = lsql & ",UserGroupMapping UG "
                End If

                ' The outer filter repeats the scroll, crdr, status, type and date conditions on
                ' the temp table and links accounts by account number and currency.
                lsql = lsql & " where mt.actype = a.code and UPPER(a.CurrencyCode) = UPPER(m.CurrencyCode) " _
                              & "and m.acno = mt.acno and mt.scrollid > 0  " & rsCurrency & " " & rsTempTrn & " " _
                              & "and (mt.crdr = 3 or mt.crdr = 6) and " _
                              & IsNullForSQL _
                              & "(mt.status,0)=0 and mt.type<26 " & rAuth & " and mt.trndate" _
                              & " between '" _
                              & GetDateStringForSQL(mScrollDate, False) _
                              & "' and '" _
                              & GetDateStringForSQL(mScrollDateTo, False) _
                              & "'"
            Else
                ' rsDailyTrn is set only on this path; the batch subquery uses it to choose
                ' between Dailytransactions and the temp table.
                rsDailyTrn = "Dailytransactions"
                lsql = "select * from (" & _
                       " select  mt.BranchCode, m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr "

                If DeptStatus = 1 Then
                    lsql = lsql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                Else
                    lsql = lsql & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                End If

                If showsecondDate Then
                    lsql = lsql & " , (Select RegionDate from regiondatemst where englishdate = mt.trndate) as rtrndate "
                Else
                    lsql = lsql & " , '' as rtrndate "
                End If

                ' Unlike the month-table path, these per-scroll sums do not match on trndate,
                ' since Dailytransactions is read without a date condition.
                lsql = lsql & " ,mt.trndate, (select " _
                        & IsNullForSQL _
                        & "(sum(b.Amount), 0) " _
                        & "from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " _
                        & "and b.scrollid>0 and b.crdr=3 and " _
                        & IsNullForSQL _
                        & "(b.status,0)=0 and b.type<26 " & rAuth & ") as crdr3amt, " _
                        & "(select " _
                        & IsNullForSQL _
                        & "(sum(b.Amount), 0) " _
                        & "from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode " _
                        & "and b.scrollid>0 and b.crdr=6 and " _
                        & IsNullForSQL _
                        & "(b.status,0)=0 and b.type<26 " & rAuth & ") as crdr6amt, mt.acno as macno,a.alphacode as mactype, " _
                        & "(select alphacode "

                lsql = lsql & " from users"

                lsql = lsql & " where code = mt.operator "
                lsql = lsql & " ) as operator,"
                lsql = lsql & "(select alphacode from users where code = mt.supervisor) as supervisor, " _
                    & "mt.entrynode , mt.auto,m.currencyCode,mt.Particulars" & "" & IIf(blnUserGroupWise = True, ",UG.GroupName,UG.SubGroupName", "") & " from dailytransactions mt, accounttype a, accounts m "

                If DeptStatus = 1 Then
                    lsql = lsql & ", branchdepartments BrnDept,users U1"
                End If

                If blnSectionWise = True Then
                    lsql = lsql & ",users US"
                End If

                If blnUserGroupWise = True Then
                    lsql = lsql & ",UserGroupMapping UG "
                End If

                ' This path also requires mt.actype = m.actype, which the month-table path does
                ' not.
                lsql = lsql & " where UPPER(a.currencycode)=UPPER(m.currencycode) and mt.actype=m.actype " _
                              & "and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0 " & rsCurrency & "  " & rsTempTrn & " and " _
                              & " (mt.crdr = 3 or mt.crdr = 6) and " _
                              & IsNullForSQL _
                              & "(mt.status,0)=0 and mt.type<26 " & rAuth & ""
            End If

            'Transfer scroll is to be shown branchwise
            If (mFromBranch <> 0 And mToBranch <> 0) Then
                ' The branch range applies only when both bounds are non-zero; otherwise a single
                ' branch filters, unless it is the head office, which sees every branch.
                lsql = lsql & " and mt.transactioncode between  " & mFromBranch & " And " & mToBranch
            Else
                If mBranchCode <> HOBRANCHCODE Then
                    lsql = lsql & " and mt.TransactionCode =" & mBranchCode
                End If
            End If

            '---------15-12-2015 "1056"
            lsql &= " And mt.VoucherTakenFrom not in (" & 13 & "," & 1056 & ") "
            ' Unlike the temp-table fill, this terminal filter also applies on the working-date
            ' path.
            If mTerminalNo <> HOBRANCHCODE AndAlso mTerminalNo <> 0 Then
                lsql = lsql & " and mt.entryNode=" & mTerminalNo
            End If
            If DeptStatus = 1 Then
                ' Department mode ties the operator to a user row and that user's department.
                ' DeptSelection 1 narrows to the department DeptVal.
                lsql = lsql & " and u1.userdeptcode=BrnDept.Code  and U1.code = mt.operator"
                If DeptSelection = 1 Then
                    lsql = lsql & " and BrnDept.Code =" & DeptVal & ""
                End If
            End If

            If blnSectionWise = True Then
                ' Section mode keeps rows whose operator's HODCode equals IOpr.
                lsql = lsql & " and US.code = mt.operator"
                lsql = lsql & " and US.HODCode =" & IOpr

            End If

            If blnUserGroupWise = True Then
                ' Group names are trimmed and compared in upper case. An empty subgroup means any
                ' subgroup of the group.
                lsql = lsql & " and mt.operator = UG.Code and UPPER(UG.GroupName)='" & mGroup.Trim.ToUpper.Replace("'", "''") & "' "
                If mSubGroup.Trim <> "" Then
                    lsql = lsql & " and UPPER(UG.SubGroupName)='" & mSubGroup.Trim.ToUpper.Replace("'", "''") & "' "
                End If
            End If

            ' With no base type or scheme filter, nothing is added.
            If sBType.Trim = "" And sSchType.Trim = "" Then

            Else
                ' Keeps rows whose batch number appears in a batch on the same transaction code
                ' and date that touches a qualifying account. Null batch numbers become 0, so all
                ' unbatched rows match one another.
                lsql = lsql & " and " & IsNullForSQL & "(mt.tdbatchnumber,0) in (select " & IsNullForSQL & "(tdbatchnumber,0) tdbatchnumber from " & IIf(UCase(rsDailyTrn) = UCase("Dailytransactions"), "Dailytransactions", rsMemTrn) & " d1, accounts a1, accounttype at1 where d1.acno=a1.acno and d1.transactioncode=mt.transactioncode and d1.trndate=mt.trndate and a1.actype=at1.code and UPPER(a1.currencycode)=UPPER(at1.currencycode) "

                ' Base types alone filter by basetype; scheme natures alone require basetype 6.
                ' When both are given, either list qualifies, and no basetype 6 restriction
                ' applies.
                If sBType.Trim <> "" And sSchType.Trim = "" Then
                    lsql = lsql & " and at1.basetype in (" & ToNumericList(sBType) & ") "
                ElseIf sBType.Trim = "" And sSchType.Trim <> "" Then
                    lsql = lsql & " and at1.basetype=6 and at1.schemenature in (" & ToNumericList(sSchType) & ") "
                Else
                    lsql = lsql & " and (at1.basetype in (" & ToNumericList(sBType) & ") or at1.schemenature in (" & ToNumericList(sSchType) & ")) "
                End If

                ' For a single account, crDr 1 keeps batches where that account has crdr below 4,
                ' and 2 keeps those above 3. Any other value keeps both sides.
                If singleEntry = 1 AndAlso acNo > 0 Then
                    Select Case crDr
                        Case 1
                            lsql = lsql & " and d1.crdr < 4  "
                        Case 2
                            lsql = lsql & " and d1.crdr > 3  "
                    End Select
                    lsql = lsql & " and d1.acno =" & acNo
                End If
                lsql = lsql & " )"
                ' In single-account mode, head-office accounts listed in BranchHoAccounts are
                ' removed from the output rows.
                If singleEntry = 1 AndAlso acNo > 0 Then
                    lsql = lsql & " and mt.acno not in (select Hoaccountnumber from BranchHoAccounts) "
                End If
            End If
            ' Closes the derived table, so the tally filter and ordering below act on the computed
            ' columns.
            lsql = lsql & " ) mt "
            ' Tallied keeps scrolls whose two sums are equal and un-tallied keeps unequal ones.
            ' Any other value keeps all scrolls.
            If mBatchTally = 1 Then
                lsql = lsql & " where mt.crdr3amt = mt.crdr6amt "
            ElseIf mBatchTally = 2 Then
                lsql = lsql & " where mt.crdr3amt <> mt.crdr6amt "

            End If
            ' Other iOrderBy values leave the rows unordered in SQL; the same value is also passed
            ' to the report's OrderBy formula.
            If iOrderBy = 1 Then
                lsql = lsql & " order by mt.trndate,mt.scrollid,mt.auto "
            ElseIf iOrderBy = 2 Then
                lsql = lsql & " order by mt.trndate,mt.CurrencyCode,mt.scrollid,mt.auto "
            End If
            AddToLog("GetTrnTallyRep", lsql)
            rsTrnTrial = OpenDataTable(lsql, "", True)
            If rsTrnTrial.Rows.Count > 0 Then

                ' If report 124 fails to load, the method returns Nothing, and Finally still drops
                ' the temp table.
                If mRepObj.GetReport(124, EnumClass.RptFileTypeEnum.CrystalReport2003, True) = True Then

                    ' Builds the "Region Date-… To -…" suffix used in the titles below.
                    Dim rDateRange As String = GetRegionDateString(mScrollDate, showsecondDate, mRepObj.mByteReportType, "Region Date-", True)
                    Dim rDateRange1 As String = GetRegionDateString(mScrollDateTo, showsecondDate, mRepObj.mByteReportType, " To -", True)
                    rDateRange = rDateRange & rDateRange1
                    mRepObj.m_Report.Database.Tables(0).SetDataSource(rsTrnTrial)
                    CType(mRepObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    ' The difference field is always hidden in this report.
                    mRepObj.m_Report.ReportDefinition.Sections(0).ReportObjects("fdDifference").ObjectFormat.EnableSuppress = True
                    'store at summary tally report top on 01-10-2016 as per mail by Manager Operations
                    Try
                        ' The tally title is set first and then wrapped with the authorisation
                        ' prefix and the date range. The surrounding Try ignores any error here,
                        ' so a layout lacking these objects still renders.
                        If mBatchTally = 1 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Transfer Scroll (Tallied)"
                        ElseIf mBatchTally = 2 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Transfer Scroll (Un-Tallied)"
                        ElseIf mBatchTally = 3 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Transfer Scroll"
                        End If
                        If mAuthorised = 1 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ("Authorised " & CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text & " " & mScrollDate.ToString("dd/MM/yyyy") & " To " & mScrollDateTo.ToString("dd/MM/yyyy") & " " & rDateRange)
                        ElseIf mAuthorised = 2 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ("Un-authorised " & CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text & " " & mScrollDate.ToString("dd/MM/yyyy") & " To " & mScrollDateTo.ToString("dd/MM/yyyy") & " " & rDateRange)
                        ElseIf mAuthorised = 3 Then
                            CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ("Authorised & Un-authorised " & CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text & " " & mScrollDate.ToString("dd/MM/yyyy") & " To " & mScrollDateTo.ToString("dd/MM/yyyy") & " " & rDateRange)
                        End If
                        ' Areas 10 and 2 are addressed by index and shown only for a branch range
                        ' not ending at head office.
                        If (mFromBranch <> 0 And mToBranch <> 0 And mToBranch <> HOBRANCHCODE) Then
                            mRepObj.m_Report.ReportDefinition.Areas(10).Sections(0).SectionFormat.EnableSuppress = False ' date wise totals display areas 
                            mRepObj.m_Report.ReportDefinition.Areas(2).Sections(0).SectionFormat.EnableSuppress = False  ' total  areas 
                        End If
                        mRepObj.m_Report.DataDefinition.FormulaFields("OrderBy").Text = iOrderBy
                    Catch ex As Exception
                    End Try
                    ' These objects are outside the inner Try, so a layout without them fails
                    ' through the outer Catch.
                    CType(mRepObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(mRepObj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                Else
                    Return Nothing
                End If
                blndata = True
                Return mRepObj.m_Report
            End If
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with this method and module name.
            Throw LANVOVEXError(ex, "GetTrnTallyRep", g_modName, True)
        Finally
            ' Finally runs on every exit, including the early Return Nothing and rethrown errors.
            If Not IsNothing(rsTrnTrial) Then
                rsTrnTrial.Clear()
                rsTrnTrial.Dispose()
                rsTrnTrial = Nothing
            End If
            ' rsMemTrn is empty on the working-date path, so a drop is attempted only when a temp
            ' table name was made.
            If rsMemTrn <> "" Then
                DropTableExist(rsMemTrn, True)
            End If
            mRepObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits the comma list, parses each trimmed item as a Long with invariant culture and rejoins
    ''' it without spaces. For example, " 2, +10" gives "2,10". An empty item or non-number raises
    ''' FormatException, and a value beyond Long raises OverflowException.
    ''' </summary>
    Private Function ToNumericList(ByVal value As String) As String
        Dim parts As String() = value.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function


End Class
