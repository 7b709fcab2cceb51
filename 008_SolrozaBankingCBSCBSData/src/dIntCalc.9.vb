' Calculates credit interest on per-account product rows held in a caller-supplied table, derives
' tax deducted at source on that interest, and records the rows in InterestCalcHistory. It also
' pushes interest totals and apply dates into accountmaster, and reads loan accounts whose
' instalment falls on a working date. Each routine builds SQL text and runs it through
' ExecuteQuery with a 180 second timeout. The branched routines keep separate Oracle and
' non-Oracle dialects chosen by DBType. AddRecToIntCalcHistory must run on a table before
' UpdateSBIntInAcMast, because it adds the CrInterest and TaxOnCrInt columns that
' UpdateSBIntInAcMast sums. Every failure is wrapped by LANVOVEXError and rethrown, so the
' Boolean-returning routines only ever return True.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Partial Public Class dIntCalc
    Inherits DataCommon


#Region "Interest Module Changes"

    ''' <summary>
    ''' Works in five fixed steps on strTemtblName, and each step reads what the previous one wrote:
    ''' add the two columns, compute CrInterest, build a per-account tax table named with a _TDS
    ''' suffix, copy the tax back, then insert every row into InterestCalcHistory. The table name is
    ''' pasted into the SQL unquoted, so it must be a plain identifier, and the name with _TDS
    ''' appended must also be free.
    ''' </summary>
    Public Function AddRecToIntCalcHistory(ByVal strTemtblName As String, _
    ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal strRptDesc As String) As Boolean
        Try
            Dim sSQLQuery As String
            ' Adding a column that already exists raises an error in both databases, so a given
            ' table can pass through this method only once.
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLQuery = "Alter Table " & strTemtblName & " Add (TaxOnCrInt Number(19,4), CrInterest Number(19,4)) "
                ExecuteQuery(sSQLQuery, True, 180)
            Else
                sSQLQuery = "Alter Table " & strTemtblName & " Add TaxOnCrInt money, CrInterest money "
                ExecuteQuery(sSQLQuery, False, 180)
            End If

            ' Oracle has no UPDATE ... FROM, so the value comes from a correlated subquery. The
            ' outer IN repeats the same join, so only accounts meeting the branch minimum balance
            ' are touched, as the join does in the other branch.
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLQuery = "update " & strTemtblName & _
                            " t set CrInterest = (select round(((case when " & GetIsNullForSQL() & "(t.crproduct,0) < 0 then 0 else " & GetIsNullForSQL() & _
                            "(t.crproduct,0) end)*(" & GetIsNullForSQL() & "(t.crRate,0))/1200),2) " & _
                            " from accounts ac, accounttypebranchparameters ab " & _
                            " where t.acno = ac.acno And ac.actype = ab.code" & _
                            " And ac.branchcode = ab.branchcode And ac.currencycode = ab.currencycode" & _
                            " And " & GetIsNullForSQL() & "(t.crproduct,0) >= " & GetIsNullForSQL() & "(ab.MinBalForIntCal, 0)) " & _
                            " where t.acno in " & _
                            " (select t.acno " & _
                            " from accounts ac, accounttypebranchparameters ab," & strTemtblName & " t " & _
                            " where t.acno = ac.acno And ac.actype = ab.code" & _
                            " And ac.branchcode = ab.branchcode And ac.currencycode = ab.currencycode" & _
                            " And " & GetIsNullForSQL() & "(t.crproduct,0) >= " & GetIsNullForSQL() & "(ab.MinBalForIntCal, 0)) "
                ExecuteQuery(sSQLQuery, True, 180)
            Else
                sSQLQuery = "update " & strTemtblName & _
                            " set CrInterest = round(((case when " & GetIsNullForSQL() & "(a.crproduct,0) < 0 then 0 else " & GetIsNullForSQL() & _
                            "(a.crproduct,0) end)*(" & GetIsNullForSQL() & "(a.crRate,0))/1200),2) " & _
                            " from " & strTemtblName & " a, accounts ac, accounttypebranchparameters ab " & _
                            " where a.acno = ac.acno And ac.actype = ab.code" & _
                            " And ac.branchcode = ab.branchcode And ac.currencycode = ab.currencycode" & _
                            " And " & GetIsNullForSQL() & "(a.crproduct,0) >= " & GetIsNullForSQL() & "(ab.MinBalForIntCal, 0) "
                ExecuteQuery(sSQLQuery, False, 180)
            End If

            'Calculating TDS On CrInterest
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Tax is computed per account, not per row. The account's CrInterest values are
                ' summed, multiplied by the smallest matching ITaxRate and divided by 100, then
                ' rounded to MaturityAmountRoundOff decimal places. It applies only where both the
                ' account type and the customer have the TDS flag set to 1, the rate pattern row
                ' ends after the product date, and the total exceeds IT.Limit. For example, a
                ' total of 12000 at rate 10 with limit 10000 gives 1200. max(productdate) marks
                ' the account's latest row.
                sSQLQuery = "create table " & strTemtblName & "_TDS " & _
                    "as select a.acno,max(a.productdate) as productdate, round((sum(" & GetIsNullForSQL() & _
                    "(a.crinterest,0)) * min(" & GetIsNullForSQL() & _
                    "(IT.ITaxRate,0))) / 100," & GetIsNullForSQL() & _
                    "(at.MaturityAmountRoundOff,0)) as TaxOnCrInt " & _
                    " from " & strTemtblName & " a, Customer Cu, ITaxRatePattern IT, accounts ac, AccountType at" & _
                    " where ac.actype=at.code and ac.currencycode=at.currencycode " & _
                    " and " & GetIsNullForSQL() & "(at.calculatetds,0)=1 " & _
                    " and " & GetIsNullForSQL() & "(cu.tds,0)=1 " & _
                    " and a.acno = ac.acno" & _
                    " And ac.customernumber = cu.code " & _
                    " And cu.SBTaxRatePattern = IT.ITaxNo " & _
                    " and IT.endingdate>a.ProductDate " & _
                    " group by a.acno,IT.Limit,at.MaturityAmountRoundOff " & _
                    " having sum(" & GetIsNullForSQL() & "(a.crinterest,0)) > " & GetIsNullForSQL() & "(IT.Limit,0)"
                ExecuteQuery(sSQLQuery, True, 180)
            Else
                ' SELECT ... INTO creates the _TDS table here, just as CREATE TABLE ... AS does in
                ' the Oracle branch.
                sSQLQuery = "select a.acno,max(a.productdate) as productdate, round((sum(" & GetIsNullForSQL() & _
                    "(a.crinterest,0)) * min(" & GetIsNullForSQL() & _
                    "(IT.ITaxRate,0))) / 100," & GetIsNullForSQL() & _
                    "(at.MaturityAmountRoundOff,0)) as TaxOnCrInt into " & strTemtblName & "_TDS " & _
                    " from " & strTemtblName & " a, Customer Cu, ITaxRatePattern IT, accounts ac, AccountType at" & _
                    " where ac.actype=at.code and ac.currencycode=at.currencycode " & _
                    " and " & GetIsNullForSQL() & "(at.calculatetds,0)=1 " & _
                    " and " & GetIsNullForSQL() & "(cu.tds,0)=1 " & _
                    " and a.acno = ac.acno" & _
                    " And ac.customernumber = cu.code " & _
                    " And cu.SBTaxRatePattern = IT.ITaxNo " & _
                    " and IT.endingdate>a.ProductDate " & _
                    " group by a.acno,IT.Limit,at.MaturityAmountRoundOff " & _
                    " having sum(" & GetIsNullForSQL() & "(a.crinterest,0)) > " & GetIsNullForSQL() & "(IT.Limit,0)"
                ExecuteQuery(sSQLQuery, False, 180)
            End If

            ' The join is on acno and the latest productdate, so an account's whole tax lands on
            ' its last product row and its other rows stay null. In the Oracle form, rows with no
            ' match get null from the subquery, which leaves the freshly added column unchanged.
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLQuery = "Update " & strTemtblName & _
                    " a Set a.TaxOnCrInt = (select t.TaxOnCrInt from " & strTemtblName & "_TDS t" & _
                    " where a.acno=t.acno and a.productdate=t.productdate)"
                ExecuteQuery(sSQLQuery, True, 180)
                ' The scratch table is dropped only on this success path. If an earlier step
                ' throws, the _TDS table remains, and the next create of the same name will fail.
                DropTableExist(strTemtblName & "_TDS", True)
            Else
                sSQLQuery = "Update " & strTemtblName & _
                    " Set TaxOnCrInt = t.TaxOnCrInt " & _
                    " from " & strTemtblName & " a, " & strTemtblName & "_TDS t" & _
                    " where a.acno=t.acno and a.productdate=t.productdate"
                ExecuteQuery(sSQLQuery, False, 180)
                DropTableExist(strTemtblName & "_TDS", False)
            End If


            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Only the credit side is recorded. Debit, against-clearing and penal figures are
                ' written as 0, IntApplyDate is null and IntCalcDate is the row's ProductDate.
                ' Oracle takes Auto from SEQ_INTERESTCALCHISTORY, while the other branch leaves
                ' Auto out of the column list. Dates become quoted literals via SQLDATEFORMAT and
                ' usCulture, and single quotes in strRptDesc are doubled so the text stays inside
                ' its literal.
                sSQLQuery = "Insert Into InterestCalcHistory " & _
                            "(Auto,Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern,ProductDate,MonthID,DrawingPower," & _
                 "CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate," & _
                 "PnlInterestAmt,IntCalcDate,IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                 " select SEQ_INTERESTCALCHISTORY.nextval,acno,'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                 " as userinputstdate,'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as userinputenddate,intfromdate, " & _
                 " inttodate, crpattern,productdate,monthid,0 as drawingpower,crproduct,crrate, " & _
                 " " & GetIsNullForSQL() & "(CrInterest,0) as crinterestamt,0 as drproduct, " & _
                 " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                 " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                 " ProductDate as IntCalcDate,null as IntApplyDate,'" & Replace(strRptDesc, "'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                 " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,TaxOnCrInt " & _
                 " from " & strTemtblName
                ExecuteQuery(sSQLQuery, True, 180)
            Else
                sSQLQuery = "Insert Into InterestCalcHistory " & _
                            "(Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern,ProductDate,MonthID,DrawingPower,CrProduct,CrRate," & _
                 "CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate," & _
                 "IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                 " select acno,'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                  " as userinputstdate,'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as userinputenddate,intfromdate, " & _
                  " inttodate, crpattern,productdate,monthid,0 as drawingpower,crproduct,crrate, " & _
                  " " & GetIsNullForSQL() & "(CrInterest,0) as crinterestamt,0 as drproduct, " & _
                  " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                  " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                  " ProductDate as IntCalcDate,null as IntApplyDate,'" & Replace(strRptDesc, "'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                  " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,TaxOnCrInt " & _
                  " from " & strTemtblName
                ExecuteQuery(sSQLQuery, False, 180)
            End If

            ' There is no False result; any failure is rethrown through LANVOVEXError.
            Return True

        Catch ex As Exception
            ' All errors, including those from any of the steps above, leave through this rethrow.
            ' Work from statements that already ran is not undone here.
            Throw LANVOVEXError(ex, "AddRecToIntCalcHistory", gModuleName, True)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Writes each account's summed CrInterest and TaxOnCrInt from the table into accountmaster,
    ''' replacing the stored values rather than adding to them. SUM skips nulls, so rows of 400, 350
    ''' and null give 750, and an account whose rows are all null gets null. Oracle uses correlated
    ''' subqueries limited by the IN list, and the other branch joins a grouped derived table.
    ''' Accounts absent from the table are untouched in both.
    ''' </summary>
    Public Function UpdateSBIntInAcMast(ByVal strTempTblName As String) As Boolean
        Dim oDAccountTypeBR As New dAccountTypeBR
        Dim strSql As String
        Try

            If DBType = DataBaseTypeEnum.ORACLE Then
                strSql = "update accountmaster a set " & _
                        "a.crinterest = (select   sum(CrInterest) as newcrinterest " & _
                                                     " from " & strTempTblName & _
                                                     " where acno=a.acno group by acno), " & _
                                                     " a.TaxOnCrInt = (select sum(TaxOnCrInt) as newTaxOnCrInt " & _
                                                     " from " & strTempTblName & _
                                                     " where acno=a.acno group by acno) " & _
                         " where a.acno in( select acno from " & strTempTblName & " group by acno)"
                ExecuteQuery(strSql, True, 180)
            Else
                strSql = "update accountmaster set " & _
                        "crinterest = a.newcrinterest, TaxOnCrInt = a.newTaxOnCrInt " & _
                        " from " & _
                        " accountmaster am,(select acno, " & _
                        " sum(CrInterest) as newcrinterest, sum(TaxOnCrInt) as newTaxOnCrInt " & _
                        " from " & strTempTblName & " si group by si.acno) a " & _
                        "where am.acno =a.acno"
                ExecuteQuery(strSql, False, 180)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSBIntInAcMast", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' For each selected interest kind, moves that apply date forward to the row's IntToDate. This
    ''' covers accounts in the inclusive acno range that are not status 9, and only where the stored
    ''' date is earlier. A null apply date fails the &lt; comparison, so such rows are not updated.
    ''' The debit update additionally skips rows whose interestinddr is 9.
    ''' </summary>
    Public Function UpdateAccountmasterForIntApplyDate(ByRef pWorkingDate As Date, ByVal pFromAcno As Double, ByVal pToAcno As Double, _
                                                        ByVal pIsDebit As Boolean, ByVal pIsCredit As Boolean, ByVal pIsAgClg As Boolean) As Boolean
        Try
            Dim sSQLQuery As String

            If pIsDebit = True Then
                sSQLQuery = " update accountmaster set drinterestappldate = IntToDate where acno between " & pFromAcno & " and " & pToAcno & " and " & _
                        " acno in(select acno from accounts where acno between " & pFromAcno & " and " & pToAcno & " and status <> 9 ) and drinterestappldate < IntToDate and " & GetIsNullForSQL() & "(interestinddr,0) <> 9 "
                ExecuteQuery(sSQLQuery, True, 180)
                sSQLQuery = " update accountmaster set drinterestappldate = IntToDate where acno between " & pFromAcno & " and " & pToAcno & " and " & _
                        " acno in(select acno from accounts where acno between " & pFromAcno & " and " & pToAcno & " and status <> 9 ) and drinterestappldate < IntToDate and " & GetIsNullForSQL() & "(interestinddr,0) <> 9 "
                ExecuteQuery(sSQLQuery, True, 180)
            End If
            ' Credit and against-clearing updates carry no interestind filter, unlike the debit
            ' one above.
            If pIsCredit = True Then
                sSQLQuery = " update accountmaster set crinterestappldate = IntToDate where acno between " & pFromAcno & " and " & pToAcno & " and " & _
                       " acno in(select acno from accounts where acno between " & pFromAcno & " and " & pToAcno & " and status <> 9 )  and crinterestappldate < IntToDate"
                ExecuteQuery(sSQLQuery, True, 180)
            End If
            If pIsAgClg = True Then
                sSQLQuery = " update accountmaster set agclginterestappldate = IntToDate where acno between " & pFromAcno & " and " & pToAcno & " and " & _
                        " acno in(select acno from accounts where acno between " & pFromAcno & " and " & pToAcno & " and status <> 9 )  and agclginterestappldate < IntToDate "
                ExecuteQuery(sSQLQuery, True, 180)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountmasterForIntApplyDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a type's non-status-9 accounts that have a repayment schedule instalment dated
    ''' pWorkingDate, with branch product code and both apply dates, ordered by AcType then acno.
    ''' Because loanrepaymentsschedule and loandetails are joined without grouping, an account
    ''' appears once per matching instalment and loan row. A null status counts as 0 and is kept.
    ''' </summary>
    Public Function sGetRsForIntCalForBaseType(ByVal bytBaseType As BaseTypeEnum, ByVal pWorkingDate As Date) As DataTable
        Dim stSQLQuery As String

        Try
            stSQLQuery = " Select a.*,b.productcode,am.crinterestappldate," & _
                                "am.drinterestappldate" & _
                                " from  accounts a,accounttypebranchparameters b,accountmaster am ,loanrepaymentsschedule ls,loandetails l" & _
                                " where  a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode " & _
                                " and ls.acno =a.acno and ls.acno =am.acno" & _
                                " and l.acno = a.acno and a.branchcode = b.branchcode " & _
                                " and a.basetype =" & bytBaseType & _
                                " and " & GetIsNullForSQL() & "(a.status,0) <> 9 " & _
                                " and ls.instalmentdate ='" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"

            ' For bank nature 15, rows are restricted to types flagged IntAsPerRepaySch and to
            ' unpaid instalments whose interest exceeds the interest already applied.
            If getBankNature = 15 Then
                stSQLQuery = stSQLQuery + " and b.IntAsPerRepaySch=1"
                stSQLQuery = stSQLQuery + " and " & GetIsNullForSQL() & "(ls.interest,0) - " & GetIsNullForSQL() & "(ls.IntAppAmt,0) > 0   " & _
                                 " and ls.paymentdate is null "

            End If

            ' For bank nature 11, rows need the same flag and installmenttype 0. Any other nature
            ' adds no extra filter.
            If getBankNature = 11 Then
                stSQLQuery = stSQLQuery & " and b.IntAsPerRepaySch=1 and l.installmenttype = 0 "
            End If

            stSQLQuery = stSQLQuery & " order by a.AcType,a.acno "


            ' The result table is named from the inherited TableName property.
            Return OpenDataTable(stSQLQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalForBaseType", gModuleName, True)

        End Try
    End Function


End Class
