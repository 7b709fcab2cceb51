' Builds the Interest7 report. getInt7 assembles one SQL statement from the currency, base types,
' account or customer range, branch and as-on date. It runs that statement and binds the rows to a
' report definition loaded through clsCallReport. On Oracle the statement is a single WITH/SELECT
' that is read straight into a DataTable. On SQL Server it is a SELECT INTO a uniquely named #
' temporary table, which is indexed, filled in place with GL account names and balances, and read
' back ordered by acno. The bank nature from getBankNature decides how InterestInd7 is derived and
' which GL columns get values, and GetNumericInList rebuilds the base type list before it is
' spliced into the SQL.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.CBSData.clsCommon
Imports Solroza.Banking.CBS.CBSData.basADO
Imports Solroza.Banking.CBS.CBSData.basCBS3
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Web

Imports Solroza.Banking.CBS.Functions.clsFunctions
Imports Solroza.Banking.CBS.Functions.clsSystemFiles
Imports VstlCKBarcode128.VstlCKBarcode128


Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded ReportDocument with rows bound, or Nothing when the account range is
    ''' reversed, no rows match, or the report file cannot be loaded. blndata becomes True only when
    ''' a report is returned and False when there are no rows or the load fails; the reversed-range
    ''' exit leaves it as the caller passed it. fromDate is the as-on date for every historical
    ''' lookup, and mWorkingDate is compared with it to decide whether master values can be used as
    ''' they stand.
    ''' </summary>
    Public Function getInt7(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, _
                                 ByVal currCode As String, ByVal mWorkingDate As Date, ByVal userid As String, _
                                 ByVal terminalid As Integer, ByVal bytBaseType As String, Optional ByVal mForExport As Boolean = False, _
                                 Optional ByVal fromDate As Object = Nothing, Optional ByVal reportOrder As Short = 0, _
                                 Optional ByVal fromCustNo As Long = 0, Optional ByVal toCustNo As Long = 0) As ReportDocument
        'AcNo Range is selected by default
        Dim strSQL As String
        Dim objDataReader As IDataReader
        Dim crvDisplayReport As New clsCallReport
        Dim tblReportData As New DataTable
        Dim tblTemp As New DataTable
        Dim tmpTableName As String
        Dim strReportOption As String = ""
        Dim clsSql As New clsSqlServer
        ' This runs before Try, so a fromDate that cannot convert fails without LANVOVEXError
        ' wrapping and without the Finally cleanup.
        Dim strASONDate As String = GetDateStringForSQL(CDate(fromDate), False)
        Dim bytBankNature As Short = getBankNature()
        Try
            ' The check uses account numbers even when reportOrder selects a customer range, so a
            ' reversed account range ends the call for every order. Exit Function here is inside
            ' Try, so the Finally block still runs.
            If mStartAcNo > mEndAcNo Then
                getInt7 = Nothing
                Exit Function
            End If
            ' bytBaseType is spliced into IN (...) lists, so it is rebuilt from parsed
            ' integers. A non-integer item throws, and LANVOVEXError wraps the exception.
            bytBaseType = GetNumericInList(bytBaseType)
            Dim tmpKey As String = ""
            Dim SubOK As String = ""
            Dim SubNotOK As String = ""
            Dim OpenAccountBalance As Decimal = 0
            Dim oClsBanks As New dBankParameters
            Dim strCultureName As String = ""
            Dim ci As System.Globalization.CultureInfo
            ci = Threading.Thread.CurrentThread.CurrentUICulture
            strCultureName = ci.TextInfo.CultureName
            Dim strSelect As String = ""
            ' Oracle only: the CTE temp holds each account's applied Ind7 figures dated before the
            ' as-on date, sorted newest first. strOracleInd7 reads one row per account from it
            ' with rownum< 2.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = " with temp as (select acno,Ind7Interest,INTAPPLYDATE from intapplieddetails im where im.INTAPPLYDATE<'" & strASONDate & "' order by INTAPPLYDATE desc )"
            End If
            ' Both databases share this column list, and every path appends its InterestInd7
            ' expression after the trailing comma. installments is due minus paid instalments from
            ' loandetails, which is left-joined, so an account with no loan row gets NULL in
            ' installments.
            strSelect = strSelect & " SELECT a.currencycode,a.Acno ,a.Name,am.PenalInterestInd7,am.AccumulatedInt  ,NPAInterest,InterestInd7 OverDueInt,PenalInterestInd7 ExtraInt,InsuranceChg,UnrecoverCharg OtherCharges,(l.dueinstalment-l.paidinstalment) installments, "

            ' Oracle's effective Ind7 interest: the as-on date's applied figure, then the latest
            ' earlier one from temp, then the master value. Selected below and tested again for
            ' nature 11.
            Dim strOracleInd7 As String = "nvl((select Ind7Interest from intapplieddetails im where im.acno = a.acno and  INTAPPLYDATE='" & strASONDate & "' )," & _
                            "  nvl((select Ind7Interest from temp im where im.acno = a.acno  and im.INTAPPLYDATE<'" & strASONDate & "'" & _
                            " and rownum< 2 ),am.InterestInd7))"

            ' The Oracle select ends with the Ind7 column. It has no GL name or amount columns and
            ' no temporary table, so none of the index and update steps below apply to it.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = strSelect & " " & strOracleInd7 & " as InterestInd7 "
            Else
                ' SQL Server picks one of four Ind7 forms by bank nature, and each one ends in a
                ' comma because the GL column list follows. Nature 16 keeps the master
                ' InterestInd7 and adds IntappliedInd7 from Ind7Interest+DrInterest. Take an
                ' account with no row on the as-on date whose latest earlier row holds 40 and 10:
                ' IntappliedInd7 is 50. With no rows at all, it falls back to am.InterestInd7.
                If bytBankNature = 16 Then
                    strSelect = strSelect & " am.InterestInd7 as InterestInd7, isnull((select Ind7Interest+DrInterest from intapplieddetails im where im.acno = a.acno and  INTAPPLYDATE='" & strASONDate & "' )," & _
                            "  isnull((select top 1 Ind7Interest+DrInterest from intapplieddetails im where im.acno = a.acno  and im.INTAPPLYDATE<'" & strASONDate & "'" & _
                            " order by INTAPPLYDATE desc),am.InterestInd7)) as IntappliedInd7 ,"
                ElseIf bytBankNature = 11 Then
                    ' Nature 11 reports zero in InterestInd7. The nature 11 filter appended after
                    ' the WHERE clause still tests the applied Ind7 figure to decide which
                    ' accounts appear.
                    strSelect = strSelect & " 0 as InterestInd7 ,"
                ElseIf bytBankNature = 15 Then
                    ' When the as-on date is the working date, the master value is taken directly
                    ' with no history lookup.
                    If mWorkingDate = fromDate Then
                        strSelect = strSelect & "  am.InterestInd7 as InterestInd7 ,"
                    Else
                        ' Otherwise the value is Duesilentinterest from OverDueHistory on the
                        ' as-on date. Failing that, it comes from the earliest TRNDATE strictly
                        ' after the as-on date (ascending order, top 1), and then from the master
                        ' value. Unlike the other branches, this one looks forward in time rather
                        ' than back.
                        strSelect = strSelect & " isnull((select Duesilentinterest as Ind7Interest from OverDueHistory im where im.acno = a.acno and  TRNDATE ='" & strASONDate & "' )," & _
                            "  isnull((select top 1 Duesilentinterest as Ind7Interest from OverDueHistory im where im.acno = a.acno  and im.TRNDATE >'" & strASONDate & "'" & _
                            " order by TRNDATE),am.InterestInd7)) as InterestInd7 ,"

                    End If
                Else
                    ' Other natures use the same as-on, latest-earlier, master fallback as the
                    ' Oracle expression. Here top 1 with a descending INTAPPLYDATE sort takes the
                    ' place of the temp CTE.
                    strSelect = strSelect & " isnull((select Ind7Interest from intapplieddetails im where im.acno = a.acno and  INTAPPLYDATE='" & strASONDate & "' )," & _
                            "  isnull((select top 1 Ind7Interest from intapplieddetails im where im.acno = a.acno  and im.INTAPPLYDATE<'" & strASONDate & "'" & _
                            " order by INTAPPLYDATE desc),am.InterestInd7)) as InterestInd7 ,"
                End If

                ' Each GL account number column is paired with a blank char(100) name and a money
                ' zero amount. These placeholders fix the column types that SELECT INTO gives the
                ' temporary table, so the updates below have somewhere to write names and
                ' balances. Any pair that no update matches stays blank and zero in the report.
                strSelect = strSelect & " a.actype,a.branchcode,InterestReceivableGLAcno,cast('' as char(100)) as IntRecevbleName,cast(0.00 as money) as GLIntreceivableAmt, " & _
                            " InterestPayableAccount,cast('' as char(100)) as IntPayableName, cast(0.00 as money) as GLIntPayableAmt, " & _
                            " PenalIntReceivableGLAcno,cast('' as char(100)) as PenalIntRecevbleName, cast(0.00 as money)  as GLExtraIntreceivableAmt, " & _
                            " PenalIntPayableAccount,cast('' as char(100)) as PenalIntPayableName, cast(0.00 as money)  as GLExtraIntPayableAmt, " & _
                            " ChargesReceivableAcno,cast('' as char(100)) as ChargesRecevbleName, cast(0.00 as money)  as GLChargesreceivableAmt, " & _
                            " ChargesPayableAcno,cast('' as char(100)) as ChargesPayableName, cast(0.00 as money)  as GLChargesPayableAmt, " & _
                            " NPAReceivable,cast('' as char(100)) as NPAIntRecevbleName, cast(0.00 as money)  as GLNPAIntreceivableAmt, " & _
                            " NPAPayable,cast('' as char(100)) as NPAIntPayableName, cast(0.00 as money)  as GLNPAIntPayableAmt, " & _
                            " InsuranceChgReceivableAcno,cast('' as char(100)) as InsuranceRecevbleName, cast(0.00 as money)  as GLInsurancereceivableAmt, " & _
                            " InsuranceChgPaybleAcno,cast('' as char(100)) as InsurancePayableName, cast(0.00 as money)  as GLInsurancePayableAmt,act.accountname AcTypeDescr,am.interestinddr "
                Randomize()
                ' The first 8 hex characters of a new GUID, with dashes removed, make the name
                ' distinct when the same terminal runs the report twice within one second.
                Dim codeGuidAppend As String = System.Guid.NewGuid().ToString().Replace("-", "").Substring(0, 8)
                ' For terminal 12 the name is "#tmpInt712", then 14 digits for day, month, year,
                ' hour, minute and second (hour on a 12-hour clock), then the 8 GUID characters.
                ' The leading # makes it a SQL Server local temporary table.
                tmpTableName = "#tmpInt7" & (terminalid) & Now.ToString("ddMMyyyyhhmmss") & codeGuidAppend
                ' SELECT INTO fails if the target already exists, so any table left under the same
                ' name is dropped first.
                DropTableExist(tmpTableName, True)
                strSelect = strSelect & " into " & tmpTableName
            End If

            ' The currency test goes into the inner join's ON clause, which for an inner join
            ' filters exactly as a WHERE test would. Quotes in currCode are doubled so the literal
            ' stays closed; the value "ALL" skips the test.
            strSelect = strSelect & " FROM accounts a inner join accountmaster am on a.Acno=am.Acno and a.BranchCode=am.BranchCode "
            If Not currCode = "ALL" Then
                strSelect = strSelect & " and a.currencycode='" & Replace(currCode, "'", "''") & "'"
            End If
            ' The screen path joins accounttype only on code and applies a range by reportOrder.
            ' It never filters by branch, so every branch within the range appears.
            If mForExport = False Then
                strSelect = strSelect & " inner join accounttype act on a.Actype  =act.Code  " & _
                    " left outer join loandetails l on a.acno=l.acno  "
                ' Accounts with status 9 are kept only when their closingdate is after the as-on
                ' date, so accounts closed later still show on a historical run. All other
                ' statuses are always kept.
                strSelect = strSelect & " where (a.status <> 9  OR (a.status = 9  AND A.closingdate >'" & strASONDate & "' )) and a.basetype in( " & bytBaseType & ") "
                ' reportOrder 0 and 2 use the account range and 1 uses fromCustNo..toCustNo. Any
                ' other value adds no range.
                If reportOrder = 0 Then 'BY A/C NO
                    strSelect = strSelect & " and a.acno between " & mStartAcNo & "  and " & mEndAcNo
                Else
                    Select Case reportOrder
                        Case 1 'By Cust No
                            strSelect = strSelect & " and a.customernumber between " & fromCustNo & "  and " & toCustNo
                        Case 2 'By Staff Ac
                            ' For staff accounts, the head office branch adds no range and so
                            ' lists every matching account. Other branches are limited to
                            ' mStartAcNo..mEndAcNo.
                            If mbranchcode <> HOBRANCHCODE Then
                                strSelect = strSelect & " and a.acno between " & mStartAcNo & " and " & mEndAcNo
                            End If
                    End Select
                End If

            Else

                ' The export path ignores both ranges. It requires the base type on accounttype as
                ' well as on accounts, and below it restricts to the caller's branch unless that
                ' branch is the head office.
                strSelect = strSelect & " inner join accounttype act on a.Actype  =act.Code  and act.basetype in( " & bytBaseType & ") left outer join loandetails l on a.acno=l.acno  "
                strSelect = strSelect & " where  (a.status <> 9  OR (a.status = 9  AND A.closingdate >'" & strASONDate & "' )) and a.basetype in( " & bytBaseType & ") "
                If mbranchcode <> HOBRANCHCODE Then
                    strSelect = strSelect & " and a.Branchcode = " & mbranchcode
                End If
            End If
            ' For nature 11 on a date other than the working date, accounts are dropped when the
            ' effective Ind7, penalinterestind7 and accumulatedint are all zero (NULL counts as
            ' zero). The ORDER BY is appended here because nothing else follows on Oracle.
            If bytBankNature = 11 Then
                If Not CDate(fromDate) = mWorkingDate Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strSelect = strSelect & " and not (" & strOracleInd7 & " = 0 and nvl(penalinterestind7,0) = 0 and nvl(accumulatedint,0) = 0) order by a.acno "
                    Else
                        ' This repeats the SQL Server default-nature Ind7 expression so the test
                        ' matches the figure the other natures would show. The InterestInd7 column
                        ' itself stays 0 for nature 11.
                        strSelect = strSelect & " and not (isnull((select Ind7Interest from intapplieddetails im where im.acno = a.acno and  INTAPPLYDATE='" & strASONDate & "' )," & _
                            "   isnull((select top 1 Ind7Interest from intapplieddetails im where im.acno = a.acno  and im.INTAPPLYDATE<'" & strASONDate & "'" & _
                            " order by INTAPPLYDATE desc),am.InterestInd7)) = 0 and isnull(penalinterestind7,0) = 0 and isnull(accumulatedint,0) = 0) order by a.acno "
                    End If
                End If
            End If

            ' On SQL Server the steps must run in this order: SELECT INTO creates the table,
            ' indexes are built on the join columns, the updates fill names and balances, and the
            ' final select reads the result.
            If DBType <> EnumClass.DataBaseTypeEnum.Oracle Then
                ' Nature 15 on a historical date fills only the interest receivable and payable
                ' pairs, and it uses balances as of the as-on date. The other six pairs keep their
                ' blank names and zero amounts.
                If Not CDate(fromDate) = mWorkingDate And bytBankNature = 15 Then
                    ExecuteQuery(strSelect, False, 180)
                    ' Index names embed tmpTableName, which keeps them distinct from indexes on
                    ' other runs' tables.
                    strSelect = "create index ix_" & tmpTableName & "_acno on " & tmpTableName & "(acno,branchcode) "
                    ExecuteQuery(strSelect, False, 180)


                    strSelect = "create index ix_" & tmpTableName & "_InterestReceivableGLAcno on " & tmpTableName & "(InterestReceivableGLAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InterestPayableAccount on " & tmpTableName & "(InterestPayableAccount)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_PenalIntReceivableGLAcno on " & tmpTableName & "(PenalIntReceivableGLAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_PenalIntPayableAccount on " & tmpTableName & "(PenalIntPayableAccount)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_ChargesReceivableAcno on " & tmpTableName & "(ChargesReceivableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_ChargesPayableAcno on " & tmpTableName & "(ChargesPayableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_NPAReceivable on " & tmpTableName & "(NPAReceivable)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_NPAPayable on " & tmpTableName & "(NPAPayable)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InsuranceChgReceivableAcno on " & tmpTableName & "(InsuranceChgReceivableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InsuranceChgPaybleAcno on " & tmpTableName & "(InsuranceChgPaybleAcno)"
                    ExecuteQuery(strSelect, False, 180)

                    ' Names come from accounts matched on acno alone, with no branch condition.
                    strSelect = " update " & tmpTableName & " set  IntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestReceivableGLAcno "
                    ExecuteQuery(strSelect, False, 180)
                    ' The balance is the closingbalance in balances on the as-on date for that
                    ' acno and branch. Failing that, it is the openingbalance of the earliest
                    ' later trndate, and then the current branchglpl closingbalance. With no row
                    ' on the date and a later row opening at 1500.00, the amount is 1500.00. If
                    ' none of the three exists, the amount becomes NULL.
                    strSelect = "update t set GLIntreceivableAmt  = isnull((select closingbalance from balances where acno =T.InterestReceivableGLAcno and branchcode = T.branchcode and trndate = '" & strASONDate & "'), isnull((select top 1 openingbalance from balances where acno =T.InterestReceivableGLAcno  and branchcode = T.BRANCHCODE and trndate > '" & strASONDate & "' order by trndate),(select closingbalance from branchglpl where acno =T.InterestReceivableGLAcno   and branchcode = T.branchcode))) FROM " & tmpTableName & " T "
                    ExecuteQuery(strSelect, False, 180)


                    strSelect = "update " & tmpTableName & " set  IntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestPayableAccount "
                    ExecuteQuery(strSelect, False, 180)

                    ' Same three-step as-on fallback for the interest payable account.
                    strSelect = "update t set GLIntPayableAmt  = isnull((select closingbalance from balances where acno =T.InterestPayableAccount and branchcode = T.branchcode and trndate = '" & strASONDate & "'), isnull((select top 1 openingbalance from balances where acno =T.InterestPayableAccount  and branchcode = T.BRANCHCODE and trndate > '" & strASONDate & "' order by trndate),(select closingbalance from branchglpl where acno =T.InterestPayableAccount   and branchcode = T.branchcode))) FROM " & tmpTableName & " T "
                    ExecuteQuery(strSelect, False, 180)
                Else
                    ' Every other case on SQL Server builds the same indexes and then fills all
                    ' eight name and amount pairs with current balances rather than as-on
                    ' balances.
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_acno on " & tmpTableName & "(acno,branchcode) "
                    ExecuteQuery(strSelect, False, 180)


                    strSelect = "create index ix_" & tmpTableName & "_InterestReceivableGLAcno on " & tmpTableName & "(InterestReceivableGLAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InterestPayableAccount on " & tmpTableName & "(InterestPayableAccount)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_PenalIntReceivableGLAcno on " & tmpTableName & "(PenalIntReceivableGLAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_PenalIntPayableAccount on " & tmpTableName & "(PenalIntPayableAccount)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_ChargesReceivableAcno on " & tmpTableName & "(ChargesReceivableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_ChargesPayableAcno on " & tmpTableName & "(ChargesPayableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_NPAReceivable on " & tmpTableName & "(NPAReceivable)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_NPAPayable on " & tmpTableName & "(NPAPayable)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InsuranceChgReceivableAcno on " & tmpTableName & "(InsuranceChgReceivableAcno)"
                    ExecuteQuery(strSelect, False, 180)
                    strSelect = "create index ix_" & tmpTableName & "_InsuranceChgPaybleAcno on " & tmpTableName & "(InsuranceChgPaybleAcno)"
                    ExecuteQuery(strSelect, False, 180)

                    ' A head office export under nature 11 takes clearbalance from GLPL matched on
                    ' acno only. Rows from different branches that share a GL account therefore
                    ' all get the same amount.
                    If mbranchcode = HOBRANCHCODE And bytBankNature = 11 And mForExport = True Then

                        strSelect = " update " & tmpTableName & " set  IntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestReceivableGLAcno "
                        ExecuteQuery(strSelect, False, 180)


                        ' Each pair needs two statements: the name from accounts, then the amount
                        ' from GLPL. This holds for all eight pairs below.
                        strSelect = "update " & tmpTableName & " set  GLIntreceivableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.InterestReceivableGLAcno=v.acno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  IntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestPayableAccount "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLIntPayableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.InterestPayableAccount = v.acno "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  PenalIntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =PenalIntReceivableGLAcno "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  GLExtraIntreceivableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.PenalIntReceivableGLAcno = v.acno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  PenalIntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =PenalIntPayableAccount "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  GLExtraIntPayableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.PenalIntPayableAccount = v.acno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  ChargesRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =ChargesReceivableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLChargesreceivableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.ChargesReceivableAcno = v.acno  "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  ChargesPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =ChargesPayableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLChargesPayableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.ChargesPayableAcno = v.acno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  NPAIntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =NPAReceivable "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLNPAIntreceivableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.NPAReceivable = v.acno  "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  NPAIntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =NPAPayable "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLNPAIntPayableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.NPAPayable = v.acno "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  InsuranceRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =InsuranceChgReceivableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLInsurancereceivableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.InsuranceChgReceivableAcno = v.acno  "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  InsurancePayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =InsuranceChgPaybleAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLInsurancePayableAmt = v.clearbalance from " & tmpTableName & " t,GLPL  v where t.InsuranceChgPaybleAcno = v.acno "
                        ExecuteQuery(strSelect, False, 180)
                    Else

                        ' The remaining cases match balances on both acno and branchcode, so each
                        ' row gets its own branch's closingbalance.
                        strSelect = " update " & tmpTableName & " set  IntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestReceivableGLAcno "
                        ExecuteQuery(strSelect, False, 180)


                        ' Export reads the Branchglpl table and the screen path reads vBranchglpl.
                        ' The same IIf choice is repeated in each amount update below.
                        strSelect = "update " & tmpTableName & " set  GLIntreceivableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.InterestReceivableGLAcno=v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  IntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =InterestPayableAccount "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLIntPayableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.InterestPayableAccount = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  PenalIntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =PenalIntReceivableGLAcno "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  GLExtraIntreceivableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.PenalIntReceivableGLAcno = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  PenalIntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =PenalIntPayableAccount "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLExtraIntPayableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.PenalIntPayableAccount = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  ChargesRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =ChargesReceivableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLChargesreceivableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.ChargesReceivableAcno = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  ChargesPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =ChargesPayableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLChargesPayableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.ChargesPayableAcno = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  NPAIntRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =NPAReceivable "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLNPAIntreceivableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.NPAReceivable = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  NPAIntPayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =NPAPayable "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLNPAIntPayableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.NPAPayable = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)

                        strSelect = "update " & tmpTableName & " set  InsuranceRecevbleName = a.name from " & tmpTableName & " t,accounts a where a.acno =InsuranceChgReceivableAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLInsurancereceivableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.InsuranceChgReceivableAcno = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  InsurancePayableName = a.name from " & tmpTableName & " t,accounts a where a.acno =InsuranceChgPaybleAcno "
                        ExecuteQuery(strSelect, False, 180)


                        strSelect = "update " & tmpTableName & " set  GLInsurancePayableAmt = v.closingbalance from " & tmpTableName & " t," & IIf(mForExport, "Branchglpl", "vBranchglpl") & " v where t.InsuranceChgPaybleAcno = v.acno and t.branchcode =  v.branchcode "
                        ExecuteQuery(strSelect, False, 180)
                    End If
                End If

                ' The filled temporary table is read back ordered by acno, which restores account
                ' order whatever order the SELECT INTO wrote.
                strSelect = " select * from  " & tmpTableName & " order by acno "
            End If

            ' On Oracle this runs the full built query; on SQL Server it runs only the select from
            ' the temporary table.
            tblReportData = OpenDataTable(strSelect, "", True)
            ' The logged text is the last statement run, under the label "getLimitRegister".
            AddToLog("getLimitRegister", strSelect)
            ' An empty result returns Nothing before any report is loaded. The temporary table is
            ' still dropped in Finally.
            If tblReportData.Rows.Count <= 0 Then
                blndata = False
                getInt7 = Nothing
                Exit Function
            End If
            ' GetReport loads report 10165 into crvDisplayReport.m_Report and returns True when
            ' the file is available. On False the method returns Nothing with blndata False.
            If crvDisplayReport.GetReport(10165, Enums.EnumClass.RptFileTypeEnum.iCBS, True) = True Then

                Try
                    With crvDisplayReport.m_Report
                        ' The whole result table feeds the report's first table. On SQL Server
                        ' that includes the GL name and amount columns; Oracle rows do not have
                        ' them.
                        .Database.Tables(0).SetDataSource(tblReportData)
                        CType(.ReportDefinition.ReportObjects("BankName"), TextObject).Text = gStrRepHeader
                        ' Both dates use the dd/MMM/yyyy pattern in the title, so the requested
                        ' as-on date and the working date appear side by side.
                        CType(.ReportDefinition.ReportObjects("ReportTtl"), TextObject).Text = "Interest7 Report For Date : " & CDate(fromDate).ToString("dd/MMM/yyyy") & " As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                        Try
                            ' The option text is shown, and its header section unsuppressed, only
                            ' when strReportOption is non-blank. Errors from a missing object are
                            ' swallowed.
                            If Not strReportOption.Trim = "" Then
                                CType(.ReportDefinition.ReportObjects("ReportOption"), TextObject).Text = strReportOption
                                If CType(.ReportDefinition.ReportObjects("ReportOption"), TextObject).Text = "" Then
                                    .ReportDefinition.Areas("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = True
                                Else
                                    .ReportDefinition.Areas("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = False
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            ' For natures 15 and 11 the consolidated formula becomes 1 at the head
                            ' office and 0 elsewhere. A report without that formula raises an
                            ' error that is swallowed.
                            If bytBankNature = 15 Or bytBankNature = 11 Then
                                If mbranchcode = HOBRANCHCODE Then
                                    .DataDefinition.FormulaFields("consolidated").Text = 1
                                Else
                                    .DataDefinition.FormulaFields("consolidated").Text = 0
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        ' Today and TimeOfDay give the moment of printing, independent of both
                        ' report dates.
                        CType(.ReportDefinition.ReportObjects("SystemDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(.ReportDefinition.ReportObjects("UserId"), TextObject).Text = "User ID : " & userid & " / " & terminalid
                    End With
                Catch ex As Exception
                End Try
                ' blndata is set True even if a formatting step above failed, since those errors
                ' are swallowed and the bound report is still returned.
                blndata = True
            Else
                blndata = False
                getInt7 = Nothing
                Exit Function
            End If
            ' The same ReportDocument that clsCallReport loaded is returned to the caller.
            getInt7 = crvDisplayReport.m_Report
        Catch ex As Exception
            ' Any failure is rethrown wrapped by LANVOVEXError, and Finally still cleans up.
            Throw LANVOVEXError(ex, "getInt7", g_modName, True)
        Finally
            ' Finally runs on every exit, including each Exit Function. Oracle closes the
            ' connection, and SQL Server drops the temporary table built for this call.
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    cnClose()
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    DropTableExist(tmpTableName, True)
            End Select
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, trims each item, and re-emits it as a plain invariant-culture integer. "
    ''' 3, 04 ,-1" becomes "3,4,-1". Duplicates are kept in order.
    ''' </summary>
    Private Shared Function GetNumericInList(ByVal strValues As String) As String
        Dim lstValues As New System.Collections.Generic.List(Of String)
        For Each strItem As String In strValues.Split(","c)
            Dim intValue As Integer
            ' NumberStyles.Integer accepts surrounding spaces and a leading sign but no decimals,
            ' thousands separators or hex. An empty input, or an empty item as in "1,,2", fails
            ' the parse and throws ArgumentException.
            If Not Integer.TryParse(strItem.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, intValue) Then
                Throw New ArgumentException("Invalid base type list.", "strValues")
            End If
            lstValues.Add(intValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Items are rejoined with bare commas, ready to go inside IN ( ... ).
        Return String.Join(",", lstValues.ToArray())
    End Function
End Class
