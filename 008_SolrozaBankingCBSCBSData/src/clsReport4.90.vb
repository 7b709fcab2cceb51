' Builds a Crystal report of loan or cash-credit accounts, grouped by director, authority,
' location or refinance code. GetSanctionAuthoritywiseRep first picks the grouping table and its
' join, then builds one of two SQL queries. For loans it first fills a per-terminal overdue table
' through Loan_OverDue_Calculation_Table and outer-joins that table; for cash-credit accounts it
' works out the overdue amount from LimitAccount rows inside the query. Both queries get the same
' interest-rate date filter and run through OpenDataTable. The rows are then bound to a report
' loaded by clsCallReport, whose header texts and group formula are set. blnData tells the caller
' whether any rows were found.
#Region "Option Statements"
Option Explicit On
#End Region

#Region "Imports Directives"
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization
#End Region

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Global Variables"
#End Region

    ''' <summary>
    ''' Returns the loaded report, or Nothing when no row matches or the report cannot be loaded.
    ''' mLoan chooses the loan query over the cash-credit one. FCode and TCode bound the group codes
    ''' and mFromAcno and mToAcno bound the account numbers. mOverdue 1 keeps only overdue accounts,
    ''' 2 keeps only accounts that are not overdue, and any other value applies no overdue filter.
    ''' mOdueInst is used only on the loan path.
    ''' </summary>
    Public Function GetSanctionAuthoritywiseRep(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal chkAreaWise As Boolean, ByVal Stitle As String, ByVal mLoan As Boolean, ByVal mbranchcode As Short, ByVal FCode As Short, ByVal TCode As Short, Optional ByVal mOverdue As Short = 0, Optional ByVal iDirectorWise As Short = 0, Optional ByVal mOdueInst As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim mSql As String = String.Empty

            Dim mOverduePRN As Decimal
            Dim mOverdueInt As Decimal
            Dim mOverduePNL As Decimal
            Dim mOverdueCharges As Decimal
            Dim mODDate As DateTime
            Dim mODAmt As Decimal
            Dim mODInst As Decimal
            Dim mODInstAmt As Decimal
            Dim mODAmt1 As Integer
            Dim mAdvPRN As Decimal
            Dim mAdvINT As Decimal
            Dim mAdvPNL As Decimal
            Dim mAdvCharges As Decimal
            ' obj loads the report file and holds the ReportDocument in m_Report, which becomes
            ' the return value.
            Dim obj As New clsCallReport
            Dim Cnt As Integer
            Dim dttable As DataTable
            Dim cond1 As String
            Dim poverdue As String = ""
            Dim mSQLstring As String
            Dim mRSTEMPpACCOUNT1 As New DataTable
            Dim culturename As String
            Dim scname As String = ""
            Dim ardesc As String = String.Empty
            Dim cond2 As String = String.Empty
            Dim gbcode As String = String.Empty
            ' Holds the name of the per-terminal overdue table that Loan_OverDue_Calculation_Table
            ' fills. The loan query reads it as its p subquery.
            Dim cnt_tbl_LoanOverDue As String

            ' The current UI culture name is passed to GetSubQueryForLang, which builds the source
            ' of the account-status description subquery.
            culturename = ""
            Dim info As CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            culturename = info.TextInfo.CultureName

            ' gbcode adds the grouping table as alias L, and scname joins it and limits its code
            ' to FCode..TCode. The order matters: the director and authority choices win even when
            ' chkAreaWise is set. Area-wise joins location to the customer's Location. Every other
            ' choice goes through accountcodes (alias Lac) by account number. Whichever table is
            ' chosen, its code comes out as Grcode.
            If iDirectorWise = 1 Then
                gbcode = "accountcodes Lac, DirectorMaster L"
                scname = " and a.Acno=Lac.acno and Lac.DirectorCode = L.Code and L.Code between " & FCode & " and " & TCode & " "
            ElseIf iDirectorWise = 2 Then
                gbcode = "accountcodes Lac, authority L"
                scname = " and a.Acno=Lac.acno and Lac.authority = L.Code and L.Code between " & FCode & " and " & TCode & " "
            ElseIf chkAreaWise = True Then
                gbcode = "location L"
                scname = "and l.code=c1.Location and l.code between " & FCode & " and " & TCode & " "
            Else
                gbcode = "accountcodes Lac, refinance l"
                scname = " and a.Acno=Lac.acno and Lac.refinance = l.code and l.code between " & FCode & " and " & TCode & " "
            End If

            ' When getBankNature() returns 11, the NPA parameter row must also match on
            ' npasubcode, not just on NPACode.
            If getBankNature() = 11 Then
                cond1 = " b.NPACode = inp.Code And b.npasubcode = inp.npasubcode"
            Else
                cond1 = " b.NPACode = inp.Code "
            End If

            If mLoan = True Then

                ' The overdue table must exist before the query below can join it. If the call
                ' returns False, Exit Function returns Nothing and leaves blnData as the caller
                ' passed it.
                If Not Loan_OverDue_Calculation_Table(mFromAcno, mToAcno, mODInst, mODInstAmt, mOverduePRN, mOverdueInt, mOverduePNL, mOverdueCharges, mAdvPRN, mAdvINT, mAdvPNL, mAdvCharges, mODAmt1, mODDate, mODAmt, poverdue, mWorkingDate, mTerminalId, True, 0) Then Exit Function

                ' With DBType 1 the name gets a # prefix, the temporary-table form. Otherwise a
                ' plain table named with the terminal number is read.
                If DBType = 1 Then
                    cnt_tbl_LoanOverDue = "#LoanOverDue" & mTerminalId
                Else
                    cnt_tbl_LoanOverDue = "LoanOverDue" & mTerminalId
                End If

                ' p is outer-joined, so an account with no overdue row (or fewer overdue
                ' instalments than mOdueInst) has a null Overdue. Both filters below drop such an
                ' account; only mOverdue 0 keeps it.
                If mOverdue = 1 Then
                    cond2 = " and p.Overdue > 0"
                ElseIf mOverdue = 2 Then
                    cond2 = " and p.Overdue <= 0"
                End If

                ' Phone columns default to an empty string when null.
                mSql = " select b.DrInterestApplDate , l.code as Grcode, a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," & GetIsNullForSQL() & "(c1.REsPhone1,'') as ResPhone1," & _
                        GetIsNullForSQL() & "(c1.ResPhone2,'') as ResPhone2,   (select descr from " & GetSubQueryForLang("AccountStatus", culturename) & " where code = a.Status) as acstatus ,  c1.ResCity, "

                ' The director table exposes Name where the other grouping tables expose Descr. It
                ' is aliased to Descr so the report always receives the same column.
                If iDirectorWise = 1 Then
                    mSql = mSql + " l.Name As Descr, "
                Else
                    mSql = mSql + " l.Descr, "
                End If

                ' In each subquery below, rows of LimitAccount with status 9 (null counted as 0)
                ' are ignored. The single-value subqueries use TOP 1, or ROWNUM <= 1 on Oracle, so
                ' each returns one row. Each overdue part is due minus recovered with nulls taken
                ' as 0, for example DuePrinciple 5000 and RecPrinciple 3000 give OverduePrin 2000.
                mSql = mSql & " inp.Classification as NPA ," & GetIsNullForSQL() & "(b.InterestInd7,0) as IRLBAL,ir.Rate1, " & _
                        " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "", "top 1 ") & "actualdate from  DisbursementSchedule S where s.acno=a.acno and s.actualamount>0 " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " and Rownum <=1", " ") & ") as AdvanceDate , " & _
                        " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "", "top 1 ") & "sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " and Rownum <=1", " ") & ") as SanctionDate, " & _
                        " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9) as drawingpowerL , " & _
                        " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9) as StockValue , " & _
                        " ln.loanmaturitydate as DueDate , " & _
                        " b.ClearBalance as BALANCE,b.NPADate,ln.instalmentAmount as Inst_Amt,p.Overdue as OverDueAmt,0 as AdvanceAmt" & _
                        ",(" & GetIsNullForSQL() & "(ln.DuePrinciple,0)-" & GetIsNullForSQL() & "(ln.RecPrinciple,0)) as OverduePrin" & _
                        ",(" & GetIsNullForSQL() & "(ln.DueInterest,0)-" & GetIsNullForSQL() & "(ln.RecInterest,0)) as OverdueInt" & _
                        ",(" & GetIsNullForSQL() & "(ln.DuePenal,0)-" & GetIsNullForSQL() & "(ln.RecPenal,0)) as OverduePenal" & _
                        ",(" & GetIsNullForSQL() & "(ln.DueCharges,0)-" & GetIsNullForSQL() & "(ln.RecCharges,0)) as OverdueChg " & _
                        " ,C1.ResPhone1,C1.ResPhone2 " & _
                        " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP," & gbcode & ",IntRateMaster IR  " & _
                        " ,customer c1 " & _
                        " ,loandetails Ln " & _
                        " left outer join ( select acno,(lo.totdue - lo.totrec) as Overdue " & _
                        "  from " & cnt_tbl_LoanOverDue & " lo   where lo.overdueinstall >= " & mOdueInst & " )p on p.acno = Ln.Acno " & _
                        " where " & _
                        " a.Acno=b.Acno and  A.Actype = At.Code and  " & _
                        " c1.Code=a.CustomerNumber and a.Acno=ln.acno and " & GetIsNullForSQL() & "(a.Status,0)<>9  " & ardesc & " " & _
                        " and " & cond1 & " and a.basetype = " & EnumClass.BaseTypeEnum.LoanAccounts & " " & _
                        " " & scname & " and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & cond2 & " "

            Else

                ' For cash-credit accounts, overdue means the renewal date is before the working
                ' date or the drawing power is less than the absolute balance. Filter 2 needs both
                ' the opposite tests, and both include equality.
                If DBType = 2 Then
                    ' This branch uses Oracle syntax (RowNum, NVL); the ISNULL/TOP 1 branch below
                    ' applies the same tests. GetDateStringForSQL makes the working-date literal
                    ' that the renewal date is compared against.
                    If mOverdue = 1 Then
                        cond2 = " and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL() & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        cond2 = "and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL() & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                Else
                    If mOverdue = 1 Then
                        cond2 = " and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        cond2 = "and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                End If

                ' The cash-credit query has to return the same column names as the loan query so
                ' the same report can use it. Instalment amount is 0 and advance date comes from
                ' LimitAccount.EffectiveDate.
                mSql = "select b.DrInterestApplDate ,l.code as Grcode,a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," & GetIsNullForSQL() & "(c1.REsPhone1,'') as ResPhone1," & _
                        GetIsNullForSQL() & "(c1.ResPhone2,'') as ResPhone2,  (select descr from " & GetSubQueryForLang("AccountStatus", culturename) & " where AccountStatus.code = a.Status) as acstatus ,  c1.ResCity, "

                If iDirectorWise = 1 Then
                    mSql = mSql + " l.Name As Descr, "
                Else
                    mSql = mSql + " l.Descr, "
                End If

                mSql = mSql + " inp.Classification as NPA ," & GetIsNullForSQL() & "(b.InterestInd7,0) as IRLBAL,ir.Rate1, "
                ' DBType 2 limits each single-value subquery with Rownum <= 1 instead of TOP 1.
                ' Only rows with todatint 0 (null counted as 0) are read here.
                If DBType = 2 Then
                    mSql = mSql + " (select EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as AdvanceDate , " & _
                            " (select sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as SanctionDate, " & _
                            " (select renewaldate  from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as DueDate , "
                    ' OverDueAmt takes the first true case. A renewal date before the working date
                    ' gives the whole ClearBalance with its sign. Otherwise, drawing power below
                    ' the absolute balance gives the excess. For example, drawing power 100000 and
                    ' balance -120000 give -(100000 - 120000) = 20000; if neither case holds, the
                    ' result is 0.
                    mSql = mSql + " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as drawingpowerL , " & _
                                  " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as StockValue , " & _
                                  " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " & _
                                  " case when (select renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and RowNum<=1) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance " & _
                                  " when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) < abs(b.ClearBalance) then   " & _
                                  "-((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) - abs(b.clearbalance)) " & _
                                  " else 0 end as OverDueAmt, 0 as AdvanceAmt" & _
                        ",0 as OverduePrin" & _
                        ",0 as OverdueInt" & _
                        ",0 as OverduePenal" & _
                        ",0 as OverdueChg " & _
                        " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & gbcode & " ,IntRateMaster IR  " & _
                                 ",customer c1  where  a.Acno=b.Acno AND A.Actype = At.Code and   c1.Code=a.CustomerNumber and " & GetIsNullForSQL() & "(a.Status,0)<>9  " & ardesc & "   and " & cond1 & "  and a.basetype = " & 4 & "  " & scname & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & cond2 & " "
                Else
                    ' Same columns as the Oracle branch, using TOP 1 subqueries.
                    mSql = mSql + " (select top 1 EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as AdvanceDate , " & _
                            " (select  top 1 sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as SanctionDate, " & _
                            " (select  top 1 renewaldate  from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as DueDate , "
                    ' The OverDueAmt CASE follows the same order as in the Oracle branch. The
                    ' renewal-date case is tested before the drawing-power case.
                    mSql = mSql + " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as drawingpowerL , " & _
                                  " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as StockValue , " & _
                                  " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " & _
                                  " case when (select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance " & _
                                  " when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) < abs(b.ClearBalance) then   " & _
                                  "-((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) - abs(b.clearbalance)) " & _
                                  " else 0 end as OverDueAmt, 0 as AdvanceAmt" & _
                        "  from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & gbcode & " ,IntRateMaster IR  " & _
                                 ",customer c1  where  a.Acno=b.Acno AND A.Actype = At.Code and   c1.Code=a.CustomerNumber and " & GetIsNullForSQL() & "(a.Status,0)<>9 " & ardesc & "   and " & cond1 & "  and a.basetype = " & 4 & "  " & scname & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & cond2 & " "

                End If
            End If

            ' Appended to whichever query was built, this keeps only the type-2 IntRateMaster row
            ' whose start to end period contains the working date. An account with no such row
            ' drops out of the report.
            mSql = mSql + " and '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' between ir.startingdate and ir.endingdate "
            dttable = OpenDataTable(mSql, dttable, "", True)

            ' An empty result sets blnData to False before returning Nothing, so the caller can
            ' tell "no data" apart from a report.
            If dttable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            Else
                ' If the report cannot be loaded, Nothing is returned and blnData is left
                ' unchanged.
                If obj.GetReport(13582, EnumClass.RptFileTypeEnum.FILE_RPT, True) = True Then


                    ' The whole result is bound to the report's first table.
                    obj.m_Report.Database.Tables(0).SetDataSource(dttable)
                    ' Any failure while setting a text object is swallowed, so the assignments
                    ' after it are skipped and the report is still returned. The group formula
                    ' points at Grcode, so the report groups by the code of whichever grouping
                    ' table was chosen above.
                    Try
                        CType(obj.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = Stitle
                        CType(obj.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                        ' The printed system date is the machine's current date in dd/MM/yyyy
                        ' form, not mWorkingDate.
                        CType(obj.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        obj.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{AreaWise.Grcode}"
                    Catch ex As Exception

                    End Try

                Else
                    Return Nothing
                End If
            End If

            ' Reached only when rows exist and the report loaded; every other path has already
            ' returned.
            blnData = True
            GetSanctionAuthoritywiseRep = obj.m_Report
            dttable = Nothing
            obj = Nothing

        Catch ex As Exception
            ' Errors from any step, including the SQL, are rethrown through LANVOVEXError with this
            ' method's name and g_modName.
            Throw LANVOVEXError(ex, "GetSanctionAuthoritywiseRep", g_modName, True)
        End Try
    End Function

End Class
