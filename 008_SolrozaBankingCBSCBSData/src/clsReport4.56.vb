' Builds two Crystal Reports documents. The first runs a loan or cash-credit account query over an
' account-number range and groups it by area, refinance, director or authority code. The second
' binds a table the caller supplies to a dot-matrix clearing voucher layout. Both load their
' layout through clsCallReport.GetReport, write named header text objects, bind one DataTable to
' the first report table, and return the report with blnData set, or Nothing. For loans, the
' per-terminal overdue table must be filled by Loan_OverDue_Calculation_Table before the query
' runs, because the query joins that table by name.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the report with blnData True when rows exist. An empty result sets blnData False and
    ''' returns Nothing. A failed overdue calculation or layout load returns Nothing and leaves
    ''' blnData at the caller's value. mLoan picks the loan query or the cash-credit query.
    ''' iDirectorWise 1 and 2 pick director or authority grouping, and any other value falls back to
    ''' chkAreaWise. mOverdue 0 applies no overdue filter.
    ''' </summary>
    Public Function GETAreaWiseInTroDucerWiseNew(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, _
                                                ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                                ByVal chkAreaWise As Boolean, ByVal Stitle As String, ByVal mLoan As Boolean, _
                                                ByVal mbranchcode As Short, ByVal FCode As Short, ByVal TCode As Short, _
                                                Optional ByVal mOverdue As Short = 0, Optional ByVal iDirectorWise As Short = 0) As ReportDocument
        Dim rs As DataTable = Nothing
        Dim dt As New DataTable
        Dim sqlstring As String = String.Empty
        Dim mCond As String = String.Empty
        Dim mCond1 As String = String.Empty
        Dim sqlstring2 As String = String.Empty
        Dim mCount2 As Integer
        Dim mOver_PrinDue As Decimal
        Dim mOver_PrinRecovered As Decimal
        Dim mOver_IntDue As Decimal
        Dim mOver_IntRecovered As Decimal
        Dim mOver_PenDue As Decimal
        Dim mOver_PenRecovered As Decimal
        Dim mOver_ChgDue As Decimal
        Dim mOver_ChgRecovered As Decimal
        Dim mTotal As Decimal
        Dim tOver_IntRecovered As Decimal
        Dim mBalance As Decimal
        Dim mOverDueDate As Date
        Dim clsRpt As New clsCallReport
        Dim tableName As String
        Dim tNpaCond As String
        Dim str As String = ""
        Dim str2 As String = String.Empty
        Dim strSQLAccountCode As String = String.Empty
        Try
            Dim langCode As String = ""
            ' The current thread's UI culture name goes to GetSubQueryForLang, which supplies the
            ' source for the account status description.
            Dim cul As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            langCode = cul.TextInfo.CultureName
            ' Each branch adds the group table aliased L to the FROM list, adding the Lac alias
            ' where needed. It also adds a join that keeps L.Code between FCode and TCode,
            ' inclusive. For example, chkAreaWise True with FCode 3 and TCode 7 joins location on
            ' the customer's Location and keeps codes 3 to 7. Grcode is selected from l.code, so
            ' the report groups by whichever table is chosen.
            If iDirectorWise = 1 Then
                strSQLAccountCode = "accountcodes Lac, DirectorMaster L"
                mCond = " and a.Acno=Lac.acno and Lac.DirectorCode = L.Code and L.Code between " & FCode & " and " & TCode & " "
            ElseIf iDirectorWise = 2 Then
                strSQLAccountCode = "accountcodes Lac, authority L"
                mCond = " and a.Acno=Lac.acno and Lac.authority = L.Code and L.Code between " & FCode & " and " & TCode & " "
            Else
                If chkAreaWise = True Then
                    strSQLAccountCode = "location L"
                    ' Area grouping joins through the customer row c1 instead of accountcodes, so
                    ' no Lac alias is needed. This fragment has no leading space and relies on the
                    ' space the query places before mCond.
                    mCond = "and l.code=c1.Location and l.code between " & FCode & " and " & TCode & " "
                Else
                    strSQLAccountCode = "accountcodes Lac, refinance l"
                    mCond = " and a.Acno=Lac.acno and Lac.refinance = l.code and l.code between " & FCode & " and " & TCode & " "
                End If
            End If

            ' A bank nature of 11 adds npasubcode to the NPA parameter join. Any other value
            ' matches on NPACode alone.
            If getBankNature() = 11 Then
                tNpaCond = " b.NPACode = inp.Code And b.npasubcode = inp.npasubcode"
            Else
                tNpaCond = " b.NPACode = inp.Code "
            End If
            If mLoan = True Then
                ' The overdue table must be filled before the query below reads it. On failure,
                ' control jumps to ErrPart and the function returns Nothing.
                If Not Loan_OverDue_Calculation_Table(mFromAcno, mToAcno, mTotal, mOver_PrinDue, mOver_PrinRecovered, mOver_ChgRecovered, mOver_IntDue, mOver_IntRecovered, mBalance, tOver_IntRecovered, mOver_PenDue, mOver_PenRecovered, mCount2, mOverDueDate, mOver_ChgDue, str, mWorkingDate, mTerminalId, True, 0) Then
                    GoTo ErrPart
                End If
                ' On SQL Server the name gets the # prefix of a temporary table. Elsewhere it is a
                ' plain table name per terminal, so terminal 5 reads LoanOverDue5.
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    tableName = "#LoanOverDue" & mTerminalId
                Else
                    tableName = "LoanOverDue" & mTerminalId
                End If
                ' Filter 1 keeps loans whose Overdue is positive, and filter 2 keeps zero or
                ' negative. p comes from a left outer join, so a loan with no overdue row has a
                ' null Overdue and fails both comparisons. Only mOverdue 0 keeps such loans.
                If mOverdue = 1 Then
                    str2 = " and p.Overdue > 0"
                ElseIf mOverdue = 2 Then
                    str2 = " and p.Overdue <= 0"
                End If
                sqlstring = " select b.DrInterestApplDate , l.code as Grcode, a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," _
                & GetIsNullForSQL() & "(c1.REsPhone1,'') as ResPhone1," & GetIsNullForSQL() & "(c1.ResPhone2,'') as ResPhone2,   (select descr from " & GetSubQueryForLang("AccountStatus", langCode) & " where code = a.Status) as acstatus ,  c1.ResCity, "


                ' With iDirectorWise -1 the group table's Name column is aliased as Descr, so the
                ' report reads a Descr column either way.
                If iDirectorWise = -1 Then
                    sqlstring = sqlstring & " l.Name As Descr, "
                Else
                    sqlstring = sqlstring & " l.Descr, "
                End If

                ' Oracle has no TOP, so the single-row subqueries use Rownum <= 1 there and TOP 1
                ' on SQL Server. AdvanceDate is taken from a disbursement row with a positive
                ' actual amount. Each overdue component is due minus recovered with nulls counted
                ' as zero: DuePrinciple 5000 and RecPrinciple 3000 give OverduePrin 2000.
                ' OverDueAmt is totdue minus totrec from overdue-table rows with overdueinstall of
                ' at least 0.
                sqlstring = sqlstring & " inp.Classification as NPA ," & GetIsNullForSQL() & "(b.InterestInd7,0) as IRLBAL,ir.Rate1, " _
                    & " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, "", "top 1 ") & "actualdate from  DisbursementSchedule S where s.acno=a.acno and s.actualamount>0 " & IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, " and Rownum <=1", " ") & ") as AdvanceDate , " _
                    & " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, "", "top 1 ") _
                    & "sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 " _
                    & IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, " and Rownum <=1", " ") & ") as SanctionDate, " _
                    & " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9) as drawingpowerL , " _
                    & " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9) as StockValue , " _
                    & " ln.loanmaturitydate as DueDate , " _
                    & " b.ClearBalance as BALANCE,b.NPADate,ln.instalmentAmount as Inst_Amt,p.Overdue as OverDueAmt,0 as AdvanceAmt,(" & GetIsNullForSQL() & "(ln.DuePrinciple,0)-" & GetIsNullForSQL() & "(ln.RecPrinciple,0)) as OverduePrin,(" & GetIsNullForSQL() & "(ln.DueInterest,0)-" & GetIsNullForSQL() & "(ln.RecInterest,0)) as OverdueInt,(" & GetIsNullForSQL() & "(ln.DuePenal,0)-" & GetIsNullForSQL() & "(ln.RecPenal,0)) as OverduePenal,(" & GetIsNullForSQL() & "(ln.DueCharges,0)-" & GetIsNullForSQL() & "(ln.RecCharges,0)) as OverdueChg " _
                    & " ,C1.ResPhone1,C1.ResPhone2 " _
                    & " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP," & strSQLAccountCode & ",IntRateMaster IR  " _
                    & " ,customer c1 " _
                    & " ,loandetails Ln " _
                    & " left outer join ( select acno,(lo.totdue - lo.totrec) as Overdue " _
                    & "  from " & tableName & " lo   where lo.overdueinstall >= 0 )p on p.acno = Ln.Acno " _
                    & " where " _
                    & " a.Acno=b.Acno and  A.Actype = At.Code and  " _
                    & " c1.Code=a.CustomerNumber and a.Acno=ln.acno and " & GetIsNullForSQL() & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & mCond1 & " " & " and " & tNpaCond & " and a.basetype = " & EnumClass.BaseTypeEnum.LoanAccounts & " " _
                    & " " & mCond & " and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & str2 & " "
            Else
                ' Cash credit counts as overdue (1) when the renewal date is before the working
                ' date or the total drawing power is below the absolute balance. Filter 2 needs
                ' both opposite conditions, and both include equality.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    If mOverdue = 1 Then
                        ' The drawing-power sum counts only limit rows whose todatint is zero or
                        ' null, but the renewal-date subquery does not apply that condition. An
                        ' account with no qualifying limit row gets nulls from both subqueries and
                        ' passes neither filter.
                        str2 = " and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL() & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        str2 = "and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL() & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                Else
                    If mOverdue = 1 Then
                        str2 = " and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        str2 = "and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                End If
                ' The cash-credit query repeats the loan query's leading columns, so the same
                ' report layout binds either result.
                sqlstring = "select b.DrInterestApplDate ,l.code as Grcode,a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," _
               & GetIsNullForSQL() & "(c1.REsPhone1,'') as ResPhone1," & GetIsNullForSQL() & "(c1.ResPhone2,'') as ResPhone2,  (select descr from " & GetSubQueryForLang("AccountStatus", langCode) & " where AccountStatus.code = a.Status) as acstatus ,  c1.ResCity, "


                If iDirectorWise = -1 Then
                    sqlstring = sqlstring & " l.Name As Descr, "
                Else
                    sqlstring = sqlstring & " l.Descr, "
                End If

                sqlstring = sqlstring & " inp.Classification as NPA ," & GetIsNullForSQL() & "(b.InterestInd7,0) as IRLBAL,ir.Rate1, "

                ' For cash credit the dates come from limit rows with status not 9 and todatint
                ' zero. EffectiveDate serves as AdvanceDate and renewaldate serves as DueDate, in
                ' place of the disbursement schedule and loan maturity used for loans.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sqlstring = sqlstring _
                  & " (select EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as AdvanceDate , " _
                  & " (select sanctiondate from limitaccount where  acno = a.acno and " _
                  & GetIsNullForSQL() & "(status,0)<>9 and " _
                  & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as SanctionDate, " _
                  & " (select renewaldate  from limitaccount where  acno = a.acno and " _
                  & GetIsNullForSQL() & "(status,0)<>9 and " _
                  & GetIsNullForSQL() & "(todatint,0)=0 and Rownum <=1) as DueDate , "
                    ' OverDueAmt takes the whole ClearBalance, sign included, when the renewal
                    ' date is before the working date. Otherwise, when drawing power is below the
                    ' absolute balance, it takes the excess. For example, drawing power 100000 and
                    ' balance -130000 give -(100000 - 130000) = 30000. Instalment and the overdue
                    ' components are fixed at 0 because no schedule applies. This date literal
                    ' comes from SQLDATEFORMAT rather than GetDateStringForSQL.
                    sqlstring = sqlstring _
                        & " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) as drawingpowerL , " _
                        & " (select  sum(StockValue) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) as StockValue , " _
                        & " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " _
                        & " case when (select renewaldate from  LimitAccount where acno=a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and RowNum<=1) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance  when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) < abs(b.ClearBalance) then  " _
                        & " -((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) - abs(b.clearbalance))  else 0 end as OverDueAmt, 0 as AdvanceAmt,0 as OverduePrin,0 as OverdueInt,0 as OverduePenal,0 as OverdueChg " _
                        & " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & strSQLAccountCode _
                        & " ,IntRateMaster IR  ,customer c1  where  a.Acno=b.Acno AND A.Actype = At.Code and   c1.Code=a.CustomerNumber and " _
                        & GetIsNullForSQL() & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & mCond1 & "   and " & tNpaCond & "  and a.basetype = " & EnumClass.BaseTypeEnum.CashCredit & "  " & mCond & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & str2 & " "
                Else
                    ' The SQL Server form of the same date columns uses TOP 1 instead of RowNum.
                    sqlstring = sqlstring & " (select top 1 EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as AdvanceDate ,  (select  top 1 sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as SanctionDate,  (select  top 1 renewaldate  from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(todatint,0)=0) as DueDate , "
                    ' This form applies the same OverDueAmt rule as the Oracle branch, with TOP 1
                    ' on the renewal-date subquery.
                    sqlstring = sqlstring _
                        & " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) as drawingpowerL , " _
                        & " (select  sum(StockValue) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) as StockValue , " _
                        & " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " _
                        & " case when (select top 1 renewaldate from  LimitAccount where acno=a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance  when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) < abs(b.ClearBalance) then  " _
                        & " -((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " _
                        & GetIsNullForSQL() & "(status,0)<>9 and " _
                        & GetIsNullForSQL() & "(todatint,0)=0) - abs(b.clearbalance))  else 0 end as OverDueAmt, 0 as AdvanceAmt " _
                        & " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & strSQLAccountCode _
                        & " ,IntRateMaster IR  ,customer c1  where  a.Acno=b.Acno AND A.Actype = At.Code and   c1.Code=a.CustomerNumber and " _
                        & GetIsNullForSQL() & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & mCond1 & "   and " & tNpaCond & "  and a.basetype = " & EnumClass.BaseTypeEnum.CashCredit & "  " & mCond & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & str2 & " "
                End If
            End If

            ' This condition is appended to whichever query was built. It keeps each account's
            ' RateType 2 interest row whose period contains the working date, with both ends
            ' inclusive. An account with no such row drops out, and one with two matching rows
            ' appears twice.
            sqlstring = sqlstring & " and '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' between ir.startingdate and ir.endingdate "

            rs = OpenDataTable(sqlstring, rs, "", True)

            ' blnData lets callers tell an empty result (False) from a layout failure, where it
            ' stays at the caller's value.
            If rs.Rows.Count <= 0 Then
                blnData = False
                GETAreaWiseInTroDucerWiseNew = Nothing
                GoTo ErrPart
            End If

            ' The InTroDucerWise layout is loaded as a Crystal report, and the result is bound to
            ' its first table only.
            If (clsRpt.GetReport(REPORT_HEADER.InTroDucerWise, EnumClass.RptFileTypeEnum.CrystalReport, True) = True) Then
                clsRpt.m_Report.Database.Tables(0).SetDataSource(rs)
                ' The header assignments have their own Try with an empty Catch. If a text object
                ' or formula is missing, the remaining assignments are skipped, but the report is
                ' still returned with its data bound.
                Try
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = Stitle
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects.Item("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    ' The printed system date is the machine's current date in dd/MM/yyyy form,
                    ' not mWorkingDate.
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                    ' The group formula points at the Grcode column, which the query fills from
                    ' l.code. It refers to the report table by the name AreaWise.
                    clsRpt.m_Report.DataDefinition.FormulaFields.Item("GrpField1").Text = "{AreaWise.Grcode}"
                Catch ex As Exception
                End Try
            Else
                GETAreaWiseInTroDucerWiseNew = Nothing
                GoTo ErrPart
            End If
            blnData = True
            ' The caller receives m_Report itself. Clearing the local references afterwards leaves
            ' the returned document intact.
            GETAreaWiseInTroDucerWiseNew = clsRpt.m_Report
            rs = Nothing
            clsRpt = Nothing
        Catch ex As Exception
            ' The wrapped exception is tagged with the name GETAreaWiseInTroDucerWise and the
            ' module name in g_modName.
            Throw LANVOVEXError(ex, "GETAreaWiseInTroDucerWise", g_modName, True)
        End Try
' Every early exit jumps here, outside the Try, and returns whatever value was already assigned.
ErrPart:
    End Function
    ''' <summary>
    ''' Binds the caller's table without inspecting it, so blnData becomes True whenever the layout
    ''' loads, even for an empty table. This method never sets blnData False, so on layout failure
    ''' the caller's value remains.
    ''' </summary>
    Public Function GetIWOWClearingData(ByRef blnData As Boolean, ByVal dt As Data.DataTable, _
                ByVal mworkingdate As DateTime, ByVal mbranchcode As Short, ByVal userid As String, _
                ByVal terminalid As Integer, ByVal StrTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsRpt As New clsCallReport

        Try
            If (clsRpt.GetReport(REPORT_HEADER.OutWardClearingVoucher, EnumClass.RptFileTypeEnum.DotMatrix, True) = True) Then
                ' Header objects are looked up by name in the first section of PageHeaderArea1. A
                ' missing name throws and is rethrown through LANVOVEXError, unlike the swallowed
                ' lookups in the other report.
                CType(clsRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrTitle
                CType(clsRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                ' The date is mworkingdate under VB's default string conversion. The time is the
                ' machine clock's current time of day in HH:mm form.
                CType(clsRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mworkingdate & " Time : " & TimeOfDay.ToString("HH:mm")
                clsRpt.m_Report.Database.Tables(0).SetDataSource(dt)
            Else
                ' A layout that fails to load returns Nothing through ErrPart.
                GetIWOWClearingData = Nothing
                GoTo ErrPart
            End If
            blnData = True
            GetIWOWClearingData = clsRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIWOWClearingData", g_modName, True)
        End Try
ErrPart:
    End Function
End Class
