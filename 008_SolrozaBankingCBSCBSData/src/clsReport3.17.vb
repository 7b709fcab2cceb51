' Builds a trial balance as a Crystal Reports document for one branch and a date range. The method
' picks a report layout from the bank nature and the detail, summary and opening-balance flags,
' then loads it through clsCallReport. It composes SQL for that layout: the Nepal path reads
' general-ledger accounts straight from GLPL, and the standard path joins them through the
' balance-sheet grouping tables. It runs the SQL with OpenDataTable and binds the rows to the
' loaded report. The ByRef flag tells the caller whether any rows were found. GetReport must
' succeed before the SQL is built, because the same clsCallReport instance later supplies the
' header text objects and the data source.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport3
    Inherits clsCommon


    ''' <summary>
    ''' Returns the populated ReportDocument, or Nothing with blnData set to False when the query
    ''' yields no rows. mSummry = 1 selects summary layouts. mIncOpeningBal only affects which
    ''' layout is chosen, not the SQL. mSelGroupID filters by final group only on the standard path.
    ''' userid and terminalid are printed together in the page header, and RepTitle fills the
    ''' bank-name text object.
    ''' </summary>
    Public Function GetTrialBalanceNepal(ByRef blnData As Boolean, ByVal mSelGroupID As Short, ByVal mOpeningdate As Date, ByVal mClosingDate As Date _
                                        , ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer _
                                        , ByVal RepTitle As String, ByVal mDetail As Boolean, Optional ByVal mSummry As Short = 0 _
                                         , Optional ByVal mIncOpeningBal As Boolean = True) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Extra where-clause text for the standard path that limits rows to one balance-sheet
        ' final group. It stays empty when no group is selected.
        Dim mFilter As String = String.Empty
        Dim mSQL As String
        Dim mFormatID As Short
        Dim mFRegionDate As String
        Dim mTRegionDate As String
        ' Correlated subquery text for the opening-balance column. It is filled only for a branch
        ' other than HOBRANCHCODE when the closing date is the working date.
        Dim mOpeningBalance As String = String.Empty
        Dim mTrnTableName As String = String.Empty
        Dim mClosingBalance As String = String.Empty
        ' Branch restriction appended to every transaction subquery. It is left blank for the head
        ' office, so postings from all branches are summed there.
        Dim mFilter2 As String = String.Empty
        ' Opening and closing balance columns spliced into the query used when the range does not
        ' end on the working date after an earlier start.
        Dim mAddSQLColumns As String = String.Empty
        Dim mdtTemp As New DataTable
        ' GetReport loads the chosen layout into this object's m_Report, which is later filled
        ' with header text and data and then returned.
        Dim objCallReport As New clsCallReport

        Try  '' For Nepal Trialbalance
            ' And binds tighter than Or in VB, so this reads mDetail Or (mSummry = 1 And
            ' mIncOpeningBal). For example, mDetail True with mIncOpeningBal False still takes a
            ' with-opening layout. mDetail False, mSummry 1 and mIncOpeningBal False falls to the
            ' Else branch and picks a summary layout without opening.
            If ((mDetail) Or (mSummry = 1) And (mIncOpeningBal = True)) Then
                If mSummry = 1 Then
                    ' Each of the four layout choices has a separate Nepal format and standard
                    ' format, chosen by getBankNature.
                    If Me.getBankNature = BankNatureEnum.Nepal Then
                        mFormatID = ReportId.rTrialBalanceNepalSummaryWithOpening
                    Else
                        mFormatID = ReportId.rTrialBalSummaryWithOpening
                    End If
                Else
                    If Me.getBankNature = BankNatureEnum.Nepal Then
                        mFormatID = ReportId.rTrialBalanceNepal
                    Else
                        mFormatID = ReportId.rTrialBal
                    End If
                End If
            Else
                ' The without-opening layouts are reached when mDetail is False and either mSummry
                ' is not 1 or opening balances were not asked for.
                If mSummry = 1 Then
                    If Me.getBankNature = BankNatureEnum.Nepal Then
                        mFormatID = ReportId.rTrialBalanceNepalSummaryWithOutOpening
                    Else
                        mFormatID = ReportId.rTrialBalSummaryWithOutOpening
                    End If
                Else
                    If Me.getBankNature = BankNatureEnum.Nepal Then
                        mFormatID = ReportId.rTrialBalanceNepalWithOutOpening
                    Else
                        mFormatID = ReportId.rTrialBalWithOutOpening
                    End If
                End If
            End If
            ' Query building happens only when the layout loads. The Nepal branch keys accounts by
            ' GLPL.AcNo, and the standard branch keys them by GLHeadFinalMapping.GLAcNo.
            If objCallReport.GetReport(mFormatID, RptFileTypeEnum.CrystalReport, True) Then
                If Me.getBankNature = BankNatureEnum.Nepal Then
                    ' A closing date equal to the working date reads current balances from the
                    ' live ledger tables. Any earlier closing date reads the stored history in
                    ' Balances.
                    If (mClosingDate = mworkingdate) Then
                        ' The head office takes Clearbalance from glpl, and mFilter2 stays blank,
                        ' so the transaction sums cover every branch.
                        If mbranchcode = HOBRANCHCODE Then
                            mClosingBalance = " select Clearbalance from glpl where Acno = gl.AcNo " _
                                               & " and Branchcode = " & mbranchcode & " "
                            mFilter2 = " "
                        Else
                            ' For a branch, both closing and opening balances come from that
                            ' branch's row in branchglpl, and transactions are restricted to the
                            ' branch.
                            mClosingBalance = " select closingbalance from branchglpl where Acno = gl.AcNo " _
                                               & " and Branchcode = " & mbranchcode & " "
                            mOpeningBalance = " select OpeningBalance from branchglpl where Acno = gl.AcNo " _
                                                & " and Branchcode = " & mbranchcode & " "
                            mFilter2 = " and BranchCode = " & mbranchcode & "  "
                        End If

                    Else
                        ' For a past closing date, the closing balance is the Balances row for
                        ' this account and branch dated on or before the closing date. The Oracle
                        ' form uses RowNum = 1 where the other form uses top 1.
                        If DBType = DataBaseTypeEnum.ORACLE Then

                            mClosingBalance = " select closingbalance " _
                            & " from Balances where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                            & " and Branchcode = " & mbranchcode & " And RowNum = 1" _
                             & " order by trndate desc "

                        Else
                            ' Ordering by trndate descending and taking the first row picks the
                            ' latest snapshot not after the closing date. With rows on the 10th
                            ' and 20th of a month and a closing date of the 15th, the row from the
                            ' 10th is used.
                            mClosingBalance = " select top 1 closingbalance " _
                            & " from Balances where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                            & " and Branchcode = " & mbranchcode _
                             & "  order by trndate desc "
                        End If

                        ' The branch filter for past dates follows the same head-office rule as
                        ' the working-date case.
                        If mbranchcode = HOBRANCHCODE Then

                            mFilter2 = "   "

                        Else
                            mFilter2 = " and BranchCode = " & mbranchcode & "  "

                        End If

                    End If

                    ' Detail or summary reports add period credit and debit totals and opening
                    ' balances. Otherwise only a closing-balance list with the region date is
                    ' produced.
                    If ((mDetail = True) Or (mSummry = 1)) Then
                        ' Both dates on the working date read Dailytransactions. Both dates in the
                        ' same month read that month's table from GetTrnMonthTableName. Any other
                        ' range reads MonthlyTransactions.
                        If mOpeningdate = mworkingdate And mClosingDate = mworkingdate Then
                            mTrnTableName = "Dailytransactions"
                        ElseIf Month(mOpeningdate) = Month(mClosingDate) And Year(mOpeningdate) = Year(mClosingDate) Then
                            mTrnTableName = GetTrnMonthTableName(mOpeningdate, True)
                        Else
                            mTrnTableName = "MonthlyTransactions"
                        End If

                        ' If either region date lookup throws, its variable stays unassigned.
                        ' String concatenation then treats it as empty, so the FRegionDate or
                        ' TRegionDate column comes out as an empty literal instead of failing the
                        ' report.
                        Try
                            mFRegionDate = GetRegionDateString(mOpeningdate, True, 1, "", True)
                            mTRegionDate = GetRegionDateString(mClosingDate, True, 1, "", True)
                        Catch ex As Exception
                            'No need to through any error if Region Date String not set for report 
                        End Try

                        ' A range that ends on the working date but starts earlier also needs
                        ' dailytransactions. Derived table g unions per-account totals from the
                        ' chosen table with those from dailytransactions over the same dates. The
                        ' left outer join keeps accounts with no postings, and their credit and
                        ' debit become 0 through the null check.
                        If mClosingDate = mworkingdate And mOpeningdate <> mworkingdate Then

                            If DBType = DataBaseTypeEnum.ORACLE Then

                                ' ChkSumm carries mSummry as a constant column so the layout can
                                ' tell summary from detail. The zero and empty group columns stand
                                ' in for the grouping fields the standard query returns, so both
                                ' paths yield the same column names. Accounts whose status is 9
                                ' are left out.
                                mSQL = " select " & mSummry & " as ChkSumm , " _
                                    & GetIsNullForSQL() & "(g.credit,0) as credit ," _
                                     & GetIsNullForSQL() & "(g.debit,0) as debit  ," _
                                        & GetIsNullForSQL() & "((select OpeningBalance" _
                                        & " from Balances " _
                                        & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                        & " and Branchcode = " & mbranchcode _
                                        & " And RowNum = 1" _
                                        & " order by trndate desc),0) as Openingbalance " _
                                        & " ,(" & mClosingBalance & " ) as Closingbalance   , " _
                                        & " a.name, 0 as Auto , gl.AcNo as AccountNo,0 as FinalGCode,0 as SubGroupcode   , '" & mFRegionDate & "' as FRegionDate  , '" & mTRegionDate & "' as TRegionDate  " _
                                        & ",0 as SubGroupID , 0 as groupID, '' as SubTitle," & "'' as Title,'' as MainTitle   " & "," _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & "  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) _
                                        & "' " & mFilter2 & " and acno = gl.AcNo   and crdr<4" _
                                        & " and  " & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " ),0) as Credit  , " _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & mFilter2 & " and acno = gl.AcNo and crdr>3 and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                        & " as Debit  from  " _
                                        & "GLPL GL left outer join  " _
                                         & "(	select p.acno, sum(p.credit1) as credit ,sum(p.debit1) as debit from " _
                                         & "(select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                         & "sum(case when crdr> 3 then amount else 0 end) as debit1 from " & mTrnTableName _
                                         & "  where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                         & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                         & " " & mFilter2 & " and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " group by acno  union all  " _
                                        & "select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from dailytransactions  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" _
                                        & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 & "  and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0)  between 0 and 25" _
                                        & " group by acno ) p group by p.acno)g  on g.acno = gl.acno,  " _
                                        & "accounts a  where  " _
                                        & "a.Acno = gl.AcNo and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "

                            Else

                                ' Same query as the Oracle form, except the opening balance takes
                                ' the latest Balances row on or before the opening date with top
                                ' 1. Credit sums rows with crdr below 4 and Debit sums rows with
                                ' crdr above 3. Both count only authorised rows with status 0 and
                                ' type 0 to 25.
                                mSQL = " select " & mSummry & " as ChkSumm , " _
                                           & GetIsNullForSQL() & "(g.credit,0) as credit ," _
                                    & GetIsNullForSQL() & "(g.debit,0) as debit  ," _
                                        & GetIsNullForSQL() & "((select top 1 OpeningBalance " _
                                        & " from Balances " _
                                        & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                        & " and Branchcode = " & mbranchcode _
                                        & "  order by trndate desc),0) as Openingbalance  " _
                                        & " ,(" & mClosingBalance & " ) as Closingbalance   , " _
                                        & " a.name, 0 as Auto , gl.AcNo as AccountNo,0 as FinalGCode,0 as SubGroupcode   , '" & mFRegionDate & "' as FRegionDate  , '" & mTRegionDate & "' as TRegionDate  " _
                                        & ",0 as SubGroupID , 0 as groupID, '' as SubTitle," & "'' as Title,'' as MainTitle   " & "," _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & "  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) _
                                        & "' " & mFilter2 & " and acno = gl.AcNo   and crdr<4" _
                                        & " and  " & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " ),0) as Credit  , " _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & mFilter2 & " and acno = gl.AcNo and crdr>3 and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                        & " as Debit  from  " _
                                        & "GLPL GL left outer join  " _
                                         & "(	select p.acno, sum(p.credit1) as credit ,sum(p.debit1) as debit from " _
                                         & "(select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                         & "sum(case when crdr> 3 then amount else 0 end) as debit1 from " & mTrnTableName _
                                         & "  where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                         & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                         & " " & mFilter2 & " and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " group by acno  union all  " _
                                        & "select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from dailytransactions  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" _
                                        & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 & "  and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0)  between 0 and 25" _
                                        & " group by acno ) p group by p.acno)g  on g.acno = gl.acno,  " _
                                        & "accounts a  where    " _
                                        & "a.Acno = gl.AcNo and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                            End If
                        Else
                            ' When both dates are the working date, the live subqueries built
                            ' earlier supply both balances, and the transaction table is
                            ' Dailytransactions.
                            If mClosingDate = mworkingdate And mOpeningdate = mworkingdate Then

                                mAddSQLColumns = " , (" & mOpeningBalance & " ) as Openingbalance , (" & mClosingBalance & " ) as Closingbalance "
                            Else

                                ' For any other range, opening and closing balances each come from
                                ' the latest Balances row on or before their own date. A missing
                                ' row gives 0 through the null check.
                                If DBType = DataBaseTypeEnum.ORACLE Then
                                    mAddSQLColumns = "  ," & GetIsNullForSQL() & "((select OpeningBalance " _
                                                    & " from Balances " _
                                                    & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                                    & " and Branchcode = " & mbranchcode _
                                                    & " And RowNum = 1" _
                                                    & " order by trndate desc),0) as Openingbalance ," _
                                                    & GetIsNullForSQL() & "((select top 1 closingbalance " _
                                                    & " from Balances " _
                                                    & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                                                    & " and Branchcode = " & mbranchcode _
                                                    & " order by trndate desc),0) as Closingbalance "
                                Else
                                    ' Example: with an opening date of the 1st and a closing date
                                    ' of the 28th, the opening column reads the last snapshot up
                                    ' to the 1st and the closing column reads the last snapshot up
                                    ' to the 28th, both for mbranchcode.
                                    mAddSQLColumns = "  ," & GetIsNullForSQL() & "((select top 1 OpeningBalance " _
                                                 & " from Balances " _
                                                 & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                                 & " and Branchcode = " & mbranchcode _
                                                 & "  order by trndate desc),0) as Openingbalance ," _
                                                 & GetIsNullForSQL() & "((select top 1 closingbalance " _
                                                 & " from Balances " _
                                                 & "where Acno = gl.AcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                                                 & " and Branchcode = " & mbranchcode _
                                                 & " order by trndate desc),0) as Closingbalance "
                                End If

                            End If

                            ' This query has no derived table g. Credit and Debit come only from
                            ' mTrnTableName, using the same crdr, authorised, status and type
                            ' conditions as the other queries.
                            mSQL = " select " & mSummry & " as ChkSumm , " _
                                & " a.name, 0 as Auto, gl.AcNo as AccountNo,0 as FinalGCode,0 as SubGroupcode  " _
                                 & ",0 as SubGroupID , 0 as groupID, '' as SubTitle," & "'' as Title,'' as MainTitle  " & mAddSQLColumns & "  , '" & mFRegionDate & "' as FRegionDate  , '" & _
                                 mTRegionDate & "' as TRegionDate  ," & GetIsNullForSQL() & "((select sum(Amount) from " _
                                & mTrnTableName & "  " & "where TrnDate between '" _
                                & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 _
                                & " and acno = gl.AcNo   and crdr<4 and  " _
                                & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " _
                                & GetIsNullForSQL() & "(type,0) between 0 and 25),0) as Credit  , " _
                                & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 & " and acno = gl.AcNo and crdr>3 and  " _
                                 & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                 & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                & " as Debit  from GLPL GL,accounts a  where    " _
                                & "a.Acno = gl.AcNo and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                        End If
                    Else
                        ' A balance-only listing is produced when neither detail nor summary is
                        ' asked for. Cross-joining RegionDateMst on the closing date adds its
                        ' English and region date to each row. If that table has no row for the
                        ' date, the result is empty, and the method returns Nothing with blnData
                        ' False.
                        mSQL = "select rm.EnglishDate ,rm.RegionDate,0 as Auto,a.name " _
                            & ",gl.AcNo as AccountNo,0 as FinalGCode,0 as SubGroupcode  " _
                            & ",0 as SubGroupID , 0 as groupID, '' as SubTitle," & "'' as Title,'' as MainTitle  " _
                            & ",(" & mClosingBalance & " ) as Closingbalance  " _
                            & "from GLPL GL,RegionDateMst rm,Accounts a  where     " _
                            & "rm.EnglishDate = '" & GetDateStringForSQL(mClosingDate, False) & "' and a.Acno = gl.AcNo" _
                            & " and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                    End If
                Else '' For CBS Standard Trialbalance 
                    '' To Check wheathe is Group wise
                    If mSelGroupID <> Nothing Then
                        ' A Short compared with Nothing is compared with 0, so a group ID of 0
                        ' lists every final group. Any other value limits rows to the final group
                        ' whose Auto matches.
                        mFilter = " and bsf.Auto = " & mSelGroupID & " "
                    End If

                    ' Same balance-source rules as the Nepal path, but accounts are matched on
                    ' gl.GLAcNo from GLHeadFinalMapping.
                    If (mClosingDate = mworkingdate) Then
                        If mbranchcode = HOBRANCHCODE Then

                            mClosingBalance = " select Clearbalance from glpl where Acno = gl.GLAcNo " _
                                               & " and Branchcode = " & mbranchcode & " "
                            mFilter2 = " "
                        Else
                            mClosingBalance = " select closingbalance from branchglpl where Acno = gl.GLAcNo " _
                                                & " and Branchcode = " & mbranchcode & " "
                            mOpeningBalance = " select OpeningBalance from branchglpl where Acno = gl.GLAcNo " _
                                                & " and Branchcode = " & mbranchcode & " "
                            mFilter2 = " and BranchCode = " & mbranchcode & "  "
                        End If
                    Else
                        ' For a past closing date, the latest Balances row on or before that date
                        ' for this branch gives the closing balance. The Oracle form uses RowNum =
                        ' 1 and the other form uses top 1.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            mClosingBalance = " select closingbalance " _
                            & " from Balances where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                            & " and Branchcode = " & mbranchcode _
                             & " And RowNum = 1" _
                             & " order by trndate desc "

                        Else
                            mClosingBalance = " select top 1 closingbalance " _
                            & " from Balances where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                            & " and Branchcode = " & mbranchcode _
                             & " order by trndate desc "
                        End If

                        ' The head office gets no branch restriction, and any other branch code
                        ' limits transaction sums to that branch.
                        If mbranchcode = HOBRANCHCODE Then

                            mFilter2 = "   "

                        Else
                            mFilter2 = " and BranchCode = " & mbranchcode & "  "

                        End If

                    End If
                    ' Detail or summary requests produce period movements. Otherwise the
                    ' balance-only listing further down is built.
                    If (((mDetail) Or (mSummry = 1))) Then '' If Summry Report

                        ' Example: opening on the 3rd and closing on the 20th of one month reads
                        ' GetTrnMonthTableName for the opening date. Opening in March and closing
                        ' in April reads MonthlyTransactions.
                        If mOpeningdate = mworkingdate And mClosingDate = mworkingdate Then
                            mTrnTableName = "Dailytransactions"
                        ElseIf Month(mOpeningdate) = Month(mClosingDate) And Year(mOpeningdate) = Year(mClosingDate) Then
                            mTrnTableName = GetTrnMonthTableName(mOpeningdate, True)
                        Else
                            mTrnTableName = "MonthlyTransactions"

                        End If

                        ' A failed region date lookup is swallowed, leaving that column empty in
                        ' the result instead of aborting the report.
                        Try
                            mFRegionDate = GetRegionDateString(mOpeningdate, True, 1, "", True)
                            mTRegionDate = GetRegionDateString(mClosingDate, True, 1, "", True)
                        Catch ex As Exception
                            'No need to through any error if Region Date String not set for report
                        End Try

                        ' For a range ending on the working date, the same g union of the chosen
                        ' table and dailytransactions is left-joined to GLHeadFinalMapping. The
                        ' where-clause then ties each mapping to its final group, sub group and
                        ' head, and applies mFilter.
                        If mClosingDate = mworkingdate And mOpeningdate <> mworkingdate Then
                            If (DBType = DataBaseTypeEnum.ORACLE) Then
                                ' Grouping columns come from the joined tables: final group code,
                                ' sub group code, group ID, balance-sheet type, and the three
                                ' descriptions used as SubTitle, Title and MainTitle.
                                mSQL = " select " & mSummry & " as ChkSumm , " _
                                    & GetIsNullForSQL() & "(g.credit,0) as credit ," _
                                     & GetIsNullForSQL() & "(g.debit,0) as debit  ," _
                                        & GetIsNullForSQL() & "((select OpeningBalance " _
                                        & " from Balances " _
                                        & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                        & " and Branchcode = " & mbranchcode _
                                        & " ANd RowNum = 1 order by trndate desc),0) as Openingbalance  " _
                                        & " ,(" & mClosingBalance & " ) as Closingbalance   , " _
                                        & " a.name, bsf.Auto, gl.GLAcNo as AccountNo,bsf.FinalGroupCode as FinalGCode,bsf.SubGroupCode as SubGroupcode   , '" & mFRegionDate & "' as FRegionDate  , '" & mTRegionDate & "' as TRegionDate  " _
                                        & ",bsf.GroupID as SubGroupID , bh.BalanceSheetType as groupID, BSF.Descr as SubTitle,bs.Descr as Title,bh.Descr as MainTitle   " & "," _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & "  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) _
                                        & "' " & mFilter2 & " and acno = gl.GLAcNo   and crdr<4" _
                                        & " and  " & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " ),0) as Credit  , " _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & mFilter2 & " and acno = gl.GLAcNo and crdr>3 and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                        & " as Debit  from  " _
                                        & "BalanceSheetFinalGroup BSF,BalanceSheetSubGrpEntry BS,BalanceSheetHeadEntry BH,GLHeadFinalMapping GL left outer join  " _
                                        & "(	select p.acno, sum(p.credit1) as credit ,sum(p.debit1) as debit from " _
                                        & "(select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from " & mTrnTableName _
                                        & "  where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & " " & mFilter2 & " and  " _
                                       & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " group by acno  union all  " _
                                        & "select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from dailytransactions  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" _
                                        & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 & "  and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0)  between 0 and 25" _
                                        & " group by acno ) p group by p.acno)g  on g.acno = gl.glacno,  " _
                                        & "accounts a  where BSF.FinalGroupCode = GL.FinalGroupCode " & mFilter & " And bsf.SubGroupCode = GL.SubGroupCode " _
                                        & " and bs.GroupId=BH.Code and BSF.SubGroupCode = bs.SubGroupCode and bsf.GroupID = BH.Code  " _
                                        & "and a.Acno = gl.GLAcNo and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                            Else

                                ' Same as the Oracle form above, but uses top 1 for the opening
                                ' balance lookup in Balances.
                                mSQL = " select " & mSummry & " as ChkSumm , " _
                                    & GetIsNullForSQL() & "(g.credit,0) as credit ," _
                                     & GetIsNullForSQL() & "(g.debit,0) as debit  ," _
                                        & GetIsNullForSQL() & "((select top 1 OpeningBalance " _
                                        & " from Balances " _
                                        & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                        & " and Branchcode = " & mbranchcode _
                                        & "  order by trndate desc),0) as Openingbalance  " _
                                        & " ,(" & mClosingBalance & " ) as Closingbalance   , " _
                                        & " a.name, bsf.Auto, gl.GLAcNo as AccountNo,bsf.FinalGroupCode as FinalGCode,bsf.SubGroupCode as SubGroupcode   , '" & mFRegionDate & "' as FRegionDate  , '" & mTRegionDate & "' as TRegionDate  " _
                                        & ",bsf.GroupID as SubGroupID , bh.BalanceSheetType as groupID, BSF.Descr as SubTitle,bs.Descr as Title,bh.Descr as MainTitle   " & "," _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & "  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) _
                                        & "' " & mFilter2 & " and acno = gl.GLAcNo   and crdr<4" _
                                        & " and  " & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " ),0) as Credit  , " _
                                        & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & mFilter2 & " and acno = gl.GLAcNo and crdr>3 and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                        & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                        & " as Debit  from  " _
                                        & "BalanceSheetFinalGroup BSF,BalanceSheetSubGrpEntry BS,BalanceSheetHeadEntry BH,GLHeadFinalMapping GL left outer join  " _
                                        & "(	select p.acno, sum(p.credit1) as credit ,sum(p.debit1) as debit from " _
                                        & "(select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from " & mTrnTableName _
                                        & "  where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                                        & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' " _
                                        & " " & mFilter2 & " and  " _
                                       & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0) between 0 and 25" _
                                        & " group by acno  union all  " _
                                        & "select acno, sum(case when crdr < 4 then amount else 0 end) as credit1,  " _
                                        & "sum(case when crdr> 3 then amount else 0 end) as debit1 from dailytransactions  " _
                                        & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" _
                                        & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 & "  and  " _
                                        & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(type,0)  between 0 and 25" _
                                        & " group by acno ) p group by p.acno)g  on g.acno = gl.glacno,  " _
                                        & "accounts a  where BSF.FinalGroupCode = GL.FinalGroupCode " & mFilter & " And bsf.SubGroupCode = GL.SubGroupCode " _
                                        & " and bs.GroupId=BH.Code and BSF.SubGroupCode = bs.SubGroupCode and bsf.GroupID = BH.Code  " _
                                        & "and a.Acno = gl.GLAcNo and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                            End If
                        Else
                            ' When both dates equal the working date, the live branchglpl or glpl
                            ' subqueries from above become the balance columns.
                            If mClosingDate = mworkingdate And mOpeningdate = mworkingdate Then

                                mAddSQLColumns = " , (" & mOpeningBalance & " ) as Openingbalance , (" & mClosingBalance & " ) as Closingbalance "
                            Else
                                ' For other ranges, both balance columns are read from Balances
                                ' for this branch, each taking the latest row not after its own
                                ' date.
                                If (DBType = DataBaseTypeEnum.ORACLE) Then
                                    mAddSQLColumns = "  ," & GetIsNullForSQL() & "((select OpeningBalance " _
                                                & " from Balances " _
                                                & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                                & " and Branchcode = " & mbranchcode _
                                                & "  order by trndate desc),0) as Openingbalance ," _
                                                & GetIsNullForSQL() & "((select top 1 closingbalance " _
                                                & " from Balances " _
                                                & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                                                & " and Branchcode = " & mbranchcode _
                                                & " And RowNum = 1 order by trndate desc),0) as Closingbalance "
                                Else

                                    ' Both lookups fall back to 0 when no Balances row exists on
                                    ' or before the date.
                                    mAddSQLColumns = "  ," & GetIsNullForSQL() & "((select top 1 OpeningBalance " _
                                                 & " from Balances " _
                                                 & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'" _
                                                 & " and Branchcode = " & mbranchcode _
                                                 & "  order by trndate desc),0) as Openingbalance ," _
                                                 & GetIsNullForSQL() & "((select top 1 closingbalance " _
                                                 & " from Balances " _
                                                 & "where Acno = gl.GLAcNo and trndate <= '" & GetDateStringForSQL(mClosingDate, False) & "'" _
                                                 & " and Branchcode = " & mbranchcode _
                                                 & " order by trndate desc),0) as Closingbalance "

                                End If
                            End If

                            ' Without g, Credit and Debit sum only mTrnTableName. The result has
                            ' one row per GLHeadFinalMapping row that matches a final group, sub
                            ' group and head, so an account mapped under two final groups appears
                            ' twice.
                            mSQL = " select " & mSummry & " as ChkSumm , " _
                                & " a.name, bsf.Auto, gl.GLAcNo as AccountNo,bsf.FinalGroupCode as FinalGCode,bsf.SubGroupCode as SubGroupcode " _
                                 & " ,bsf.GroupID as SubGroupID , bh.BalanceSheetType as groupID, BSF.Descr as SubTitle,bs.Descr as Title,bh.Descr as MainTitle  " & mAddSQLColumns & "  , '" & mFRegionDate & "' as FRegionDate  , '" & _
                                 mTRegionDate & "' as TRegionDate  ," & GetIsNullForSQL() & "((select sum(Amount) from " _
                                & mTrnTableName & "  " & "where TrnDate between '" _
                                & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & mFilter2 _
                                & " and acno = gl.GLAcNo   and crdr<4 and  " _
                                & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and " _
                                & GetIsNullForSQL() & "(type,0) between 0 and 25),0) as Credit  , " _
                                & GetIsNullForSQL() & "((select sum(Amount) from " & mTrnTableName & " where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " _
                                & mFilter2 & " and acno = gl.GLAcNo and crdr>3 and  " _
                                & GetIsNullForSQL() & "(authorised,0) = 1 and " & GetIsNullForSQL() & "(status,0) = 0" _
                                & " and " & GetIsNullForSQL() & "(type,0) between 0 and 25),0)" _
                                & " as Debit  from " _
                                & "BalanceSheetFinalGroup BSF,BalanceSheetSubGrpEntry BS,BalanceSheetHeadEntry BH,GLHeadFinalMapping GL,accounts a  where BSF.FinalGroupCode " _
                                & "= GL.FinalGroupCode " & mFilter & " And bsf.SubGroupCode = GL.SubGroupCode " _
                                & " and bs.GroupId=BH.Code and BSF.SubGroupCode = bs.SubGroupCode and bsf.GroupID = BH.Code  " _
                                & " and a.Acno = gl.GLAcNo " _
                                & "and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "


                        End If

                    Else
                        ' The balance-only standard listing carries the grouping columns but only
                        ' a closing balance. It depends on a RegionDateMst row for the closing
                        ' date, the same way the Nepal listing does.
                        mSQL = "select rm.EnglishDate ,rm.RegionDate,bsf.Auto,a.name " _
                            & ",gl.GLAcNo as AccountNo,bsf.FinalGroupCode as FinalGCode,bsf.SubGroupCode as SubGroupcode  " _
                            & ",bsf.GroupID as SubGroupID , bh.BalanceSheetType as groupID, BSF.Descr as SubTitle,bs.Descr as Title,bh.Descr as MainTitle  " _
                            & ",(" & mClosingBalance & " ) as Closingbalance  " _
                            & "from BalanceSheetFinalGroup BSF,BalanceSheetSubGrpEntry BS,BalanceSheetHeadEntry BH,GLHeadFinalMapping GL,RegionDateMst rm,Accounts a  where  " _
                            & "BSF.FinalGroupCode " _
                            & "= GL.FinalGroupCode  " & mFilter & "  And bsf.SubGroupCode = GL.SubGroupCode   " _
                            & "and bs.GroupId=BH.Code and BSF.SubGroupCode = bs.SubGroupCode and bsf.GroupID = BH.Code " _
                            & "and rm.EnglishDate = '" & GetDateStringForSQL(mClosingDate, False) & "' and a.Acno = gl.GLAcNo " _
                            & "and " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
                    End If
                End If
            End If
            ' The SQL is logged under the method name before it runs, so a failing statement can
            ' be inspected in the log.
            AddToLog("GetTrialBalanceNepal", mSQL)
            ' OpenDataTable runs the composed SQL, and any error it raises goes to the Catch block
            ' below.
            mdtTemp = OpenDataTable(mSQL, "", True)
            ' No rows means nothing is bound to the report. The caller gets Nothing and blnData
            ' False, and the loaded layout is discarded.
            If mdtTemp.Rows.Count = 0 Then
                blnData = False
                GetTrialBalanceNepal = Nothing
                Exit Function
            End If
            ' Header text objects are looked up by name in section 0 of PageHeaderArea1. Every
            ' layout that can be selected above must contain these names, or the lookup or cast
            ' throws and is rethrown from the Catch block.
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = RepTitle
            '' To Check wheathe is Summry OR Details
            If (((mDetail) Or (mSummry = 1))) Then
                ' The period subtitle is set only for detail or summary layouts. The dates are
                ' converted with the default Date-to-string conversion.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSubTitle"), TextObject).Text = " For the Period From                  " & mOpeningdate & "           To          " & mClosingDate
            End If
            ' gStrRepHeader fills txtRepTitle, so RepTitle appears in the bank-name object rather
            ' than here.
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = gStrRepHeader
            ' text16 shows the user and terminal joined with a slash, for example a terminal of 12
            ' prints as the user ID followed by " / 12".
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' The DataTable is bound to the layout's first table, so the column aliases in the SQL
            ' must match that table's field names.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(mdtTemp)
            blnData = True
            ' Returning m_Report hands the caller the loaded and filled report. blnData True marks
            ' that rows were found.
            GetTrialBalanceNepal = objCallReport.m_Report
            Exit Function
        Catch ex As Exception
            ' Any failure, including a SQL error from OpenDataTable, leaves through LANVOVEXError
            ' with this method's name.
            Throw LANVOVEXError(ex, "GetTrialBalanceNepal", g_modName, True)
        End Try
    End Function
End Class
