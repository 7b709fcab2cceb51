' Computes daily credit interest for savings-type accounts and records it in interest history
' tables. It also updates penal interest on EMI repayment schedule rows and loads EMI account-type
' parameters. The daily flow shares tables by name. CreateSbIntTempTableDaily builds a work table
' whose columns match the select text from GenerateSqlForSBIntForDailyProd.
' AddRecToIntCalcHistoryForDaily adds interest columns to that work table, fills a per-run copy of
' InterestCalcHistory day by day and can post per-account totals. GetIntCalcDataForDispRptForDaily
' then reads that copy back for display, with Oracle and SQL Server dialects chosen from DBType
' throughout.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums


Partial Public Class dIntCalc
    Inherits DataCommon

    ''' <summary>
    ''' Changes one schedule row, picked by account number and serial number, and does one of two
    ''' things depending on whether a received amount is passed.
    ''' </summary>
    Public Sub UpdatePenalIntDtFOREMIAc(ByVal pdblAcNo As Double, ByVal intSrNo As Integer, ByVal dtPenalAppDate As Date, ByVal mPenalAmt As Decimal, Optional ByVal mPenalRecAmt As Decimal = 0)
        Const cstrFunctionName As String = "UpdatePenalIntDtFOREMIAc"
        Dim strSql As String
        Try
            ' With no received amount (the default of 0), the penal calculation date is moved to
            ' dtPenalAppDate and mPenalAmt is added to the running PenalAmt. Example: PenalAmt 150
            ' plus mPenalAmt 25 gives 175.
            If mPenalRecAmt = 0 Then
                strSql = "Update loanrepaymentsschedule set lastpenalcalcdate='" & Me.GetDateStringForSQL(dtPenalAppDate, False) & "',PenalAmt = PenalAmt + " & mPenalAmt & " where acno =" & pdblAcNo & " and serialno=" & intSrNo
            Else
                ' Any non-zero received amount only adds to PenalRecv. dtPenalAppDate and
                ' mPenalAmt are ignored, so the last calculation date stays unchanged.
                strSql = "Update loanrepaymentsschedule set PenalRecv = PenalRecv + " & mPenalRecAmt & " where acno =" & pdblAcNo & " and serialno=" & intSrNo
            End If
            Me.ExecuteQuery(strSql, True, 180)
        Catch ex As System.Exception
            ' Every failure is rethrown wrapped with the function and module names, so callers see
            ' a single error path.
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns one DataSet with two tables, "AccountType" and "AccountTypeBrParam", both limited to
    ''' the given base type and to account types flagged for interest on an EMI basis.
    ''' </summary>
    Public Function gDataSetForActypeAndAcTypeBrParameterForEMI(basetype As EnumClass.BaseTypeEnum, Optional ByVal mStrTmpTable As String = "") As DataSet
        Const cstrFunctionName As String = "gDataSetForActypeAndAcTypeBrParameterForEMI"
        Dim mDsAcGroupParams As DataSet
        Dim strSql As String
        Try
            ' A null IntOnEMIBasis counts as 0, so only types with the flag explicitly set to 1
            ' are loaded.
            strSql = "select code,basetype,currencycode,IsITOnDrIntCombOrSep," & _
                     "IsITaxInDrRate,InterestReceivedAccount, InterestPayableAccount," & _
                     "InterestPaidAccount,AgainstClgInterestAccount,PenalInterestAccount, " & _
                     " TDSPayableGLAccount,TaxOnDrIntGLAc,InterestReceivableGLAcno," & _
                     "PenalIntReceivableGLAcno,PenalIntPayableAccount,GenerateInt7RecPayVch," & _
                     "prematureallow,IsBorrowerType,CheckTurnOverForDrIntCalc,NPAReceivable," & _
                     "NPAPayable,AppIntAtTran,odintondeposit,prematurecompounded   From AccountType" & _
                     " where basetype= " & CInt(basetype) & " and " & GetIsNullForSQL() & _
                     "(IntOnEMIBasis,0) = 1 order by code"
            ' The dataset returned here is passed to the second OpenDataSet call, so the branch
            ' parameters are added to this same object.
            mDsAcGroupParams = Me.OpenDataSet("AccountType", strSql, Nothing, False)

            ' A blank or whitespace-only table name selects the unfiltered query.
            If mStrTmpTable.Trim <> "" Then

                ' Joining the named table on branch, type code and currency keeps only the branch
                ' parameter rows whose combination appears in that table.
                strSql = "select a.branchcode,a.code,a.currencycode,mindebitinteresttocharge," & _
                        "taxrateoninterestrate,a.debitinterestroundoff, taxrateoninterestrate, " & _
                        "mininteresttopay, creditinterestroundoff from accounttypebranchparameters a," & _
                        "branchmaster b ,accounttype at," & mStrTmpTable & "  t " & _
                        "where a.branchcode = b.code  " & _
                        " and a.code = at.code  " & _
                        "and a.code=t.Code " & _
                        "and a.CurrencyCode=t.CurrencyCode " & _
                        "and a.BranchCode=t.BranchCode " & _
                        "and  " & _
                        GetIsNullForSQL() & _
                        "(at.IntOnEMIBasis,0) = 1" & _
                        " and at.basetype = " & CInt(basetype)
            Else
                strSql = "select branchcode,a.code,a.currencycode,mindebitinteresttocharge," & _
                            "taxrateoninterestrate, debitinterestroundoff, taxrateoninterestrate, " & _
                            "mininteresttopay, creditinterestroundoff  from accounttypebranchparameters a," & _
                            "branchmaster b ,accounttype at " & _
                            "where a.branchcode = b.code  " & _
                            "and a.code = at.code  " & _
                            "and  " & _
                            GetIsNullForSQL() & _
                            "(at.IntOnEMIBasis,0) = 1" & _
                            " and at.basetype = " & CInt(basetype)


            End If
            ' The ordering is appended after either query, so branch parameters always come sorted
            ' by branch code and then type code.
            strSql = strSql & " order by b.code,a.code"
            Me.OpenDataSet("AccountTypeBrParam", strSql, mDsAcGroupParams, False)
            gDataSetForActypeAndAcTypeBrParameterForEMI = mDsAcGroupParams
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only builds and returns a query for one account type, branch and inclusive account-number
    ''' range. It yields one row per account, with a credit product and rate for the period from
    ''' dtMinProdDay to dtMaxProdDay.
    ''' </summary>
    Public Function GenerateSqlForSBIntForDailyProd(ByVal shtActype As Short, ByVal dtMinProdDay As Date, ByVal dtMaxProdDay As Date, ByVal dblFromAcno As Double, ByVal dblToAcno As Double, ByVal dtCalcDate As Date, ByVal intBranchCode As Integer) As String
        Const cstrFunctionName As String = "GenerateSqlForSBIntForDailyProd"

        Dim strSql As String

        Try
            ' Both forms give the same result columns; only the null and first-row functions
            ' differ, and date formatting differs.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' crProduct is the lowest of several balances: closing and opening balances dated
                ' after dtMinProdDay up to dtMaxProdDay, and the closing balance on dtMinProdDay.
                ' Example: closing 1000 on the first day and a later opening 1000 and closing 800
                ' give 800. With no balance rows, it falls back to the first opening balance after
                ' dtMaxProdDay, then to the account's opening balance or 0. CrRate is rate1 up to
                ' amount1, rate2 up to amount2, otherwise null. It uses the rate pattern whose
                ' dates strictly enclose the period.
                strSql = " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate," & _
                        "a.Monthid,   a.Productdays,a.crProduct,   case when a.crproduct <= c.amount1 then rate1 when    a.crproduct <= c.amount2 then c.rate2 end as CrRate " & _
                        " from( select 1 as auto, a.acno,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntFromDate,'" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntToDate, " & _
                        " nvl(min(am.crpattern),0) as CrPattern,'" & dtCalcDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate, " & dtMinProdDay.Month & " as MonthId," & System.DateTime.DaysInMonth(dtMaxProdDay.Year, dtMaxProdDay.Month) & _
                        "  as ProductDays, NVL(  (select min(minbal.balance) from( " & _
                      " select min(closingBalance) as balance  from balances b where trndate  between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.acno =a.acno " & _
                      " union all  select min(openingbalance) as balance  from balances b where trndate between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and b.acno =a.acno" & _
                      " union all  select min(closingBalance) as balance from balances b where trndate = '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.acno =a.acno) minbal) ,NVL((select * from (select b.openingbalance from balances b " & _
                      " where b.acno = a.acno and  b.trndate > '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' order by b.trndate) where rownum < 2),  min(NVL(a.openingbalance,0)))) as crProduct  " & _
                      " from  accounts a left outer join balances b1 on  a.acno=b1.acno and  b1.trndate between '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                      "inner join accountmaster am on a.acno=  am.acno  where a.acno between " & dblFromAcno & "  and" & " " & dblToAcno & " and a.openingdate <= '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and a.status <> 9" & _
                      "  and NVL(am.crinterestappldate,a.openingdate) <='" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and a.actype= " & shtActype & " and a.branchcode=" & intBranchCode & " group by a.acno ) a " & _
                      " inner join accountmaster am   on a.acno =am.acno left outer join creditratepattern c on am.crpattern=c.code and  c.startingdate < '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and c.endingdate > '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            Else
                ' The SQL Server form uses isnull and top 1 where Oracle uses nvl and rownum.
                strSql = " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' as productdate," & _
                        "a.Monthid,   a.Productdays,a.crProduct,   case when a.crproduct <= c.amount1 then rate1 when    a.crproduct <= c.amount2 then c.rate2 end as CrRate " & _
                        " from( select 1 as auto, a.acno,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' as IntFromDate,'" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "' as IntToDate, " & _
                        " isnull(min(am.crpattern),0) as CrPattern,'" & dtCalcDate.ToString(SQLDATEFORMAT(False)) & "' as productdate, " & dtMinProdDay.Month & " as MonthId," & System.DateTime.DaysInMonth(dtMaxProdDay.Year, dtMaxProdDay.Month) & _
                        "  as ProductDays, isnull(  (select min(minbal.balance) from( " & _
                      " select min(closingBalance) as balance  from balances b where trndate  between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False)) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "' and  b.acno =a.acno " & _
                      " union all  select min(openingbalance) as balance  from balances b where trndate between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False)) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "' and b.acno =a.acno" & _
                      " union all  select min(closingBalance) as balance from balances b where trndate = '" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' and  b.acno =a.acno) minbal) ,isnull((select top 1 b.openingbalance from balances b " & _
                      " where b.acno = a.acno and  b.trndate > '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "' order by b.trndate),  min(isnull(a.openingbalance,0)))) as crProduct  " & _
                      " from  accounts a left outer join balances b1 on  a.acno=b1.acno and  b1.trndate between '" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "' " & _
                      "inner join accountmaster am on a.acno=  am.acno  where a.acno between " & dblFromAcno & "  and" & " " & dblToAcno & " and a.openingdate <= '" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' and a.status <> 9" & _
                      "  and isnull(am.crinterestappldate,a.openingdate) <='" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' and a.actype= " & shtActype & " and a.branchcode=" & intBranchCode & " group by a.acno ) a " & _
                      " inner join accountmaster am   on a.acno =am.acno left outer join creditratepattern c on am.crpattern=c.code and  c.startingdate < '" & dtMinProdDay.ToString(SQLDATEFORMAT(False)) & "' and c.endingdate > '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False)) & "'"
            End If
            ' Nothing is run here; the caller executes the returned text.
            GenerateSqlForSBIntForDailyProd = strSql
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Expects strTemtblName to already hold daily product rows with ProductDate, CrProduct, CrRate
    ''' and, on SQL Server, the autoNew identity. Builds mStrDummTableName as a per-run detail table
    ''' and returns True once every step succeeds.
    ''' </summary>
    Public Function AddRecToIntCalcHistoryForDaily(ByVal strTemtblName As String, ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal strRptDesc As String, ByVal mPartyEffect As Boolean, ByVal mStrDummTableName As String, ByVal mKeyCode As Integer) As Boolean
        Const cstrFunctionName As String = "AddRecToIntCalcHistoryForDaily"

        Dim strSql As String
        Dim dtProdDay As Date
        Try


            ' The two interest columns are added first because the later update and inserts read
            ' them. Running this twice on the same table fails because the columns already exist.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = "Alter Table " & strTemtblName & " Add TaxOnCrInt Number(19,4), CrInterest Number(19,4) "
                ExecuteQuery(strSql, True, 180)
            Else
                strSql = "Alter Table " & strTemtblName & " Add TaxOnCrInt money, CrInterest money "
                ExecuteQuery(strSql, False, 180)
            End If

            ' Days are processed one at a time from the user start date.
            dtProdDay = dtUserInputStDate
            If DBType = DataBaseTypeEnum.SQLServer Then
                ' The always-false condition copies only the structure of InterestCalcHistory,
                ' giving an empty table with identical columns.
                strSql = "Select * into " & mStrDummTableName & " from interestcalchistory where 1=2"
                ExecuteQuery(strSql, False, 180)
                strSql = "alter table " & mStrDummTableName & " add Keycode int "
                ExecuteQuery(strSql, False, 180)
                ' Auto becomes unique in the detail table; the inserts below fill it from autoNew.
                strSql = "alter table " & mStrDummTableName & " add constraint pk_" & mStrDummTableName & "_auto primary key (Auto)"
                ExecuteQuery(strSql, False, 180)
            Else
                strSql = "Select * into " & mStrDummTableName & " from interestcalchistory where 1=2"
                ExecuteQuery(strSql, True, 180)
                strSql = "alter table " & mStrDummTableName & " add Keycode int "
                ExecuteQuery(strSql, True, 180)
                strSql = "alter table " & mStrDummTableName & " add constraint pk_" & mStrDummTableName & "_auto primary key (Auto)"
                ExecuteQuery(strSql, True, 180)
            End If
            ' The end date is inclusive, so a range from the 1st to the 30th runs 30 passes.
            While dtProdDay <= dtUserInputEndDate

                If DBType = DataBaseTypeEnum.Oracle Then

                    ' Daily interest is the non-negative product times the annual percent rate
                    ' divided by 365 times 100, rounded to 2 places. Example: 10000 at 4 gives
                    ' 10000*4/36500 = 1.0959, stored as 1.10. Rows below the branch
                    ' MinBalForIntCal get no value from the subquery, so their CrInterest stays
                    ' null.
                    strSql = "update " & strTemtblName & " t set CrInterest = (select round(((case when " & GetIsNullForSQL() & "(a.crproduct,0) < 0 then 0 else " & GetIsNullForSQL() & _
                                "(a.crproduct,0) end)*(" & GetIsNullForSQL() & "(a.crRate,0))/36500),2)  from " & strTemtblName & " a, accounts ac, accounttypebranchparameters ab " & _
                                " where a.rowid = t.rowid And a.acno = ac.acno And ac.actype = ab.code And ac.branchcode = ab.branchcode And ac.currencycode = ab.currencycode And " & GetIsNullForSQL() & _
                                "(a.crproduct,0) >= " & GetIsNullForSQL() & "(ab.MinBalForIntCal, 0)) where t.productdate = '" & dtProdDay.ToString("dd-MMM-yyyy") & "'"
                Else
                    ' Same formula without rounding, applied only to that day's rows meeting the
                    ' minimum balance for interest.
                    strSql = "update " & strTemtblName & " set CrInterest = ((case when " & GetIsNullForSQL() & "(a.crproduct,0) < 0 then 0 else " & GetIsNullForSQL() & _
                                "(a.crproduct,0) end)*(" & GetIsNullForSQL() & "(a.crRate,0))/36500)  from " & strTemtblName & " a, accounts ac, accounttypebranchparameters ab " & _
                                " where a.acno = ac.acno And ac.actype = ab.code And ac.branchcode = ab.branchcode And ac.currencycode = ab.currencycode And " & GetIsNullForSQL() & _
                                "(a.crproduct,0) >= " & GetIsNullForSQL() & "(ab.MinBalForIntCal, 0) and a.productdate = '" & dtProdDay.ToString("dd-MMM-yyyy") & "'"
                End If

                If DBType = DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery(strSql, False, 180)
                Else
                    ExecuteQuery(strSql, True, 180)
                End If


                ' Copies the day's rows into the detail table and stamps each with mKeyCode and
                ' the report description, with quotes doubled. Debit, clearing and penal fields
                ' are set to 0, so only credit interest is recorded. A null CrInterest becomes 0
                ' here.
                strSql = "Insert Into " & mStrDummTableName & "  (Auto,Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern," & _
                    "ProductDate,MonthID,DrawingPower,CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate," & _
                    "AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate,IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr," & _
                    "InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt,keycode) " & _
                    " select autoNew,acno,'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False)) & "'  as userinputstdate,'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "' as userinputenddate,intfromdate," & _
                    " inttodate, isnull(crpattern,0),productdate,monthid,0 as drawingpower,crproduct,crrate, " & _
                    " IsNull(CrInterest,0) as crinterestamt,0 as drproduct, " & _
                    " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                    " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                    " ProductDate as IntCalcDate,null as IntApplyDate,'" & Replace(strRptDesc, "'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                    " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,TaxOnCrInt, " & mKeyCode & _
                    " from " & strTemtblName & " where productdate = '" & dtProdDay.ToString("dd-MMM-yyyy") & "'"

                If DBType = DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery(strSql, False, 180)
                Else
                    ExecuteQuery(strSql, True, 180)
                End If
                ' Advancing by one day is what ends the loop once the end date is passed.
                dtProdDay = DateAdd(DateInterval.Day, 1, dtProdDay)
            End While

            ' When set, one summary row per account is written to InterestCalcHistory itself.
            ' crproduct and CrInterest are summed over all days, the smallest autoNew becomes
            ' Auto, and the latest product date is used. Example: three days of 1.10 interest post
            ' 3.30. TaxOnCrInt is written as 0 here.
            If mPartyEffect Then
                strSql = "Insert Into InterestCalcHistory (Auto,Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern," & _
                    "ProductDate,MonthID,DrawingPower,CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate," & _
                    "AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate,IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr," & _
                    "InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                    " select min(autoNew),acno,'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False)) & "'  as userinputstdate,'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "' as userinputenddate,min(intfromdate) as intfromdate," & _
                    " max(inttodate) as inttodate, isnull(min(crpattern),0),max(productdate) as Productdate,min(monthid) as monthid,0 as drawingpower,sum(crproduct) as crproduct,min(crrate) as crrate, " & _
                    "  IsNull(sum(CrInterest),0) as crinterestamt,0 as drproduct, " & _
                    " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                    " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                    " max(ProductDate) as IntCalcDate,null as IntApplyDate,'" & Replace(strRptDesc, "'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                    " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,0 as TaxOnCrInt " & _
                    " from " & strTemtblName & " group by acno "


                If DBType = DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery(strSql, False, 180)
                Else
                    ExecuteQuery(strSql, True, 180)
                End If
            End If
            ' The index key matches the report filter on ProductDate and Keycode. The included
            ' columns are the detail-table columns that report reads.
            If DBType = DataBaseTypeEnum.SQLServer Then

                strSql = "create index ix_" & mStrDummTableName & "_Date on " & mStrDummTableName & "(productdate,keycode) include(Acno,crproduct,crrate,crinterestamt,reportdesc,InterestIndCr)"
                ExecuteQuery(strSql, False, 180)
            End If
            ' Failures never reach this line; they are thrown instead of returning False.
            AddRecToIntCalcHistoryForDaily = True

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads the per-run detail table joined to account, type and branch masters, for an inclusive
    ''' account range and product-date range. The result is a table named "InterestCalcReport";
    ''' debit fields are returned as constant 0 or NULL.
    ''' </summary>
    Public Function GetIntCalcDataForDispRptForDaily(ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pReportDesc As String, ByVal mStrDummTableName As String, ByVal mKeyCode As Integer) As DataTable
        Const cstrFunctionName As String = "GetIntCalcDataForDispRptForDaily"

        Dim strSql As String
        Try
            strSql = "select a.acno,a.name,a.branchcode,b.name as brname,a.actype,at.alphacode as acalpha,a.currencycode, " & _
            "c.productdate,0 AS drawingpower,c.crproduct,c.crrate,c.crinterestamt,0 AS drproduct,0 AS drrate,0 AS drinterestamt, am.crpattern," & _
            "a.openingdate as acopeningdate,am.CrInterestApplDate as LastCrIntApplyDate,NULL as LastDrIntApplyDate,c.reportdesc,c.InterestIndCr " & _
            " from accounts a , accountmaster am,accounttype at,branchmaster b," & mStrDummTableName & " c  " & _
            "where a.acno=am.acno and a.actype=at.code and a.currencycode=at.currencycode " & _
             " and a.branchcode=b.code and a.acno=c.acno"

            strSql = strSql & " and a.acno between " & CStr(pFromAcno) & " and " & CStr(pToAcno)
            strSql = strSql & " and c.ProductDate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "'"
            ' A key code of 0 returns rows from every run stored in the detail table.
            If mKeyCode <> 0 Then
                strSql = strSql & " and c.Keycode=" & mKeyCode
            End If
            ' Rows come grouped by branch and account, in insertion order by Auto within each
            ' account.
            strSql = strSql & " order by b.code,a.acno,c.auto"


            If DBType = DataBaseTypeEnum.SQLServer Then
                GetIntCalcDataForDispRptForDaily = OpenDataTable(strSql, "InterestCalcReport", False)
            Else
                GetIntCalcDataForDispRptForDaily = OpenDataTable(strSql, "InterestCalcReport", True)
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Recreates the daily work table from scratch, dropping any table of that name first. Its
    ''' columns follow the order of the select built by GenerateSqlForSBIntForDailyProd.
    ''' </summary>
    Public Sub CreateSbIntTempTableDaily(ByVal strName As String)
        Const cstrFunctionName As String = "CreateSbIntTempTableDaily"

        Dim strSql As String
        Dim lngID As Long
        Try
            ' Dropping first lets the same name be reused across runs without a create error.
            DropTableExist(strName, True)
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The Oracle form gets no identity column here.
                strSql = "CREATE TABLE " & strName & "( Auto Number(10) NULL, Acno number(15) NOT NULL, IntFromDate date NOT NULL, IntToDate date NOT NULL," & _
                "CrPattern number(7) NULL, ProductDate date NULL,MonthID number(5) NULL,ProductDays Number(7) NULL, " & _
                "CrProduct number(17,2) NULL," & vbTab & "CrRate number(7,2) NULL ) "
                ExecuteQuery(strSql, True, 180)
            Else
                strSql = "CREATE TABLE [dbo].[" & strName & "]( [Auto] [int] NULL, [Acno] [numeric](15, 0) NOT NULL, [IntFromDate] [datetime] NOT NULL, [IntToDate] [datetime] NOT NULL," & _
                "[CrPattern] [smallint] NULL, [ProductDate] [datetime] NULL,[MonthID] [tinyint] NULL,[ProductDays] [smallint] NULL, " & _
                "[CrProduct] [money] NULL," & vbTab & "[CrRate] [smallmoney] NULL ) ON [PRIMARY]"
                ExecuteQuery(strSql, False, 180)


                ' The identity is seeded just past the highest Auto in InterestCalcHistory, so
                ' rows posted from this table continue that numbering. Example: max Auto 5000
                ' gives identity(5001,1); an empty history gives 0 and a seed of 1.
                lngID = CLng(Me.ExecuteScalar("select " & GetIsNullForSQL() & "(max(auto),0) from InterestCalcHistory", False))
                strSql = "Alter Table " & strName & " add autoNew int identity(" & lngID + 1 & ",1)"
                ExecuteQuery(strSql, False, 180)
            End If
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, cstrFunctionName, gModuleName, True)
        End Try
    End Sub


End Class
