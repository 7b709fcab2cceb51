' Builds a Crystal Reports document that lists one branch's loan or cash-credit accounts, grouped
' by customer area, refinance, director or authority code, with balances, limits, NPA
' classification, interest rate and overdue amounts. The single function assembles the SQL text
' from fragments chosen by its flags and the database type (SQL Server or Oracle), runs it through
' OpenDataTable, then runs a second query for surety names over the same account-number range. For
' loans it first calls Loan_OverDue_Calculation_Table; the main query then reads a LoanOverDue
' table whose name carries the terminal id. Both result tables are bound to report 10163 and its
' rptSuretyName.rpt subreport, and the header text objects are filled before the document is
' returned.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns the filled report, or Nothing in three cases: the loan overdue calculation fails,
    ''' the main query returns no rows, or the report cannot be loaded. blnData is set to True on
    ''' success and to False only for the no-rows case, so in the other two cases it keeps the
    ''' caller's value. iDirectorWise 1 or 2 takes precedence over chkAreaWise. mOverdue 0 applies
    ''' no overdue filter, 1 keeps overdue accounts and 2 keeps the rest.
    ''' </summary>
    Public Function GETAreaWiseInTroDucerWise(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal chkAreaWise As Boolean, ByVal Stitle As String, ByVal mLoan As Boolean, ByVal mbranchcode As Short, ByVal FCode As Short, ByVal TCode As Short, Optional ByVal mOverdue As Short = 0, Optional ByVal iDirectorWise As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim RepObj As New clsCallReport
        Dim strSQL, strCondition, strCond As String
        Dim mMonthly_Interest, mQuarterly_Interest, mAdvance_Recovery, mOvrDueRecoveredAmount, mOverDue_Recovery As Decimal
        Dim mDepositOverDueInterest, mPenalInterest, mPostPenalInterest, mPenalInt_Accumulated, mDepositOverDueAmount As Decimal
        Dim mOverDueInstallments As Integer
        Dim mOverDueFromDate As Date
        Dim mOverDueAmount As Decimal
        Dim g_Temp_Pr As String
        Dim DtReptDataset As DataTable
        Dim dsSuretyName As String = String.Empty
        strCond = String.Empty
        Dim StrSQLREF As String = String.Empty
        Dim strOverdue As String = String.Empty
        Dim strcond1 As String = String.Empty
        Dim aProfession As String = ""
        Dim DtSurety As New DataTable
        Try
            Dim strculture As String = ""
            strculture = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName

            ' StrSQLREF becomes the extra FROM tables, always aliased l and sometimes Lac, and
            ' strCond joins them to the account and keeps l.code within FCode to TCode inclusive.
            ' For example, FCode 3 and TCode 7 keeps codes 3 through 7. Area grouping joins
            ' location through the customer row c1 rather than through accountcodes. Both strings
            ' are spliced into whichever query is built later, so alias l must exist in every
            ' choice.
            If iDirectorWise = 1 Then
                StrSQLREF = "accountcodes Lac, DirectorMaster L"
                strCond = " and a.Acno=Lac.acno and Lac.DirectorCode = L.Code and L.Code between " & FCode & " and " & TCode & " "
            ElseIf iDirectorWise = 2 Then
                StrSQLREF = "accountcodes Lac, AUTHORITY L"
                strCond = " and a.Acno=Lac.acno and Lac.AUTHORITY = L.Code and L.Code between " & FCode & " and " & TCode & " "
            Else
                If chkAreaWise = True Then
                    StrSQLREF = "location L"
                    strCond = "and l.code=c1.Location and l.code between " & FCode & " and " & TCode & " "
                Else
                    StrSQLREF = "accountcodes Lac, refinance l"
                    strCond = " and a.Acno=Lac.acno and Lac.refinance = l.code and l.code between " & FCode & " and " & TCode & " "
                End If
            End If

            ' When getBankNature returns 11, the NPA parameter row must also match on the sub
            ' code. strCondition is placed in the WHERE clause after an "and", so it must stay a
            ' bare condition.
            If getBankNature() = 11 Then
                strCondition = " b.NPACode = inp.Code And b.npasubcode = inp.npasubcode"
            Else
                strCondition = " b.NPACode = inp.Code "
            End If
            If mLoan = True Then
                Dim blnTable As Object
                ' The many ByRef arguments come back filled but are not used later in this method;
                ' only the success result matters here. blnTable is an Object, so If Not blnTable
                ' converts it to a Boolean. On failure, Exit Function returns Nothing without
                ' touching blnData.
                blnTable = Loan_OverDue_Calculation_Table( _
                                 mFromAcno, _
                                 mToAcno, _
                                 mMonthly_Interest, _
                                 mQuarterly_Interest, _
                                 mAdvance_Recovery, _
                                 mOvrDueRecoveredAmount, _
                                 mOverDue_Recovery, _
                                 mDepositOverDueInterest, _
                                 mPenalInterest, _
                                 mPostPenalInterest, _
                                 mPenalInt_Accumulated, _
                                 mDepositOverDueAmount, _
                                 mOverDueInstallments, _
                                 mOverDueFromDate, _
                                 mOverDueAmount, _
                                 aProfession, _
                                 mWorkingDate, _
                                 mTerminalId, _
                                 True, _
                                 0)
                If Not blnTable Then Exit Function
                ' On SQL Server a '#' prefix names a temporary table. For terminal 5 the name is
                ' "#LoanOverDue5", and on Oracle it is "LoanOverDue5". Because the name carries
                ' the terminal id, each terminal reads its own table.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    g_Temp_Pr = "" & "#" & "LoanOverDue" & mTerminalId
                Else
                    g_Temp_Pr = "" & "" & "LoanOverDue" & mTerminalId
                End If

                ' p.Overdue comes from a left outer join, so an account with no LoanOverDue row
                ' has NULL there. Both NULL > 0 and NULL <= 0 are unknown in SQL, so such accounts
                ' drop out under filters 1 and 2 but stay under filter 0.
                If mOverdue = 1 Then
                    strcond1 = " and p.Overdue > 0"
                ElseIf mOverdue = 2 Then
                    strcond1 = " and p.Overdue <= 0"
                End If

                ' The loan query and the cash-credit query produce the same column names, so
                ' either result binds to the same report table. The cash-credit branch fills the
                ' loan-only instalment columns with zeros.
                StrSQL = " select b.DrInterestApplDate , l.code as Grcode, a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," & GetIsNullForSQL & "(c1.REsPhone1,'') as ResPhone1," & GetIsNullForSQL & "(c1.ResPhone2,'') as ResPhone2,   " & _
                                    "(select descr from " & GetSubQueryForLang("AccountStatus", strculture) & " where code = a.Status) as acstatus ,  c1.ResCity, "
                ' For director grouping the description comes from l.Name and is aliased Descr, so
                ' the report always sees a Descr column.
                If iDirectorWise = 1 Then
                    StrSQL &= " l.Name As Descr, "
                Else
                    StrSQL &= " l.Descr, "
                End If
                ' Each single-row subquery gets "top 1" on SQL Server or "Rownum <=1" on Oracle
                ' through IIf, and the other dialect gets an empty fragment. drawingpowerL and
                ' StockValue are sums over every limit row whose status is not 9. OverDueAmt is
                ' totdue minus totrec from LoanOverDue rows with overdueinstall >= 0.
                StrSQL = StrSQL & " inp.Classification as NPA ," & GetIsNullForSQL & "(b.InterestInd7,0) as IRLBAL,ir.Rate1, " & _
                     " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "", "top 1 ") & "actualdate from  DisbursementSchedule S where s.acno=a.acno and s.actualamount>0 " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " and Rownum <=1", " ") & ") as AdvanceDate , " & _
                     " (select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "", "top 1 ") & "sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " and Rownum <=1", " ") & ") as SanctionDate, " & _
                    " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9) as drawingpowerL , " & _
                    " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9) as StockValue , " & _
                     " ln.loanmaturitydate as DueDate , " & _
                     " b.ClearBalance as BALANCE,b.NPADate,ln.instalmentAmount as Inst_Amt,p.Overdue as OverDueAmt,0 as AdvanceAmt " & _
                        " ,C1.ResPhone1,C1.ResPhone2,ln.numberofinst,ln.dueinstalment,ln.paidinstalment,ln.firstinstdate," & GetIsNullForSQL & "(ln.dueprinciple,0) dueprinciple," & GetIsNullForSQL & "(ln.dueinterest,0) dueinterest," & GetIsNullForSQL & "(ln.recinterest,0) recinterest," & GetIsNullForSQL & "(ln.recprinciple,0) recprinciple " & _
                        " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP," & StrSQLREF & _
                        ",IntRateMaster IR  " & _
                        " ,customer c1 " & _
                        " ,loandetails Ln " & _
                        " left outer join ( select acno,(lo.totdue - lo.totrec) as Overdue " & _
                        "  from " & g_Temp_Pr & " lo   where lo.overdueinstall >= 0 )p on p.acno = Ln.Acno " & _
                        " where " & _
                        " a.Acno=b.Acno and  A.Actype = At.Code and  " & _
                        " c1.Code=a.CustomerNumber and a.Acno=ln.acno and " & GetIsNullForSQL & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & strOverdue & " " & _
                        " and " & strCondition & " and a.basetype = " & EnumClass.BaseTypeEnum.LoanAccounts & " " & _
                        " " & strCond & " and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & "  and " & mToAcno & " " & strcond1 & " "


            Else
                ' For cash credit, filter 1 keeps accounts whose renewal date has passed or whose
                ' balance exceeds drawing power. Filter 2 needs both the reverse conditions,
                ' and both include equality.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle limits the single renewal-date row with RowNum, while SQL Server uses
                    ' top 1. Example with a working date of 31/03: a renewal date of 15/03 is
                    ' earlier, so filter 1 keeps the account. With a renewal date of 30/04, a
                    ' drawing power of 100000 and a balance of -120000, abs gives 120000, which
                    ' exceeds 100000, so filter 1 still keeps it.
                    If mOverdue = 1 Then
                        strcond1 = " and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) " & _
                                   "or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        strcond1 = "and ( ((select renewaldate from  LimitAccount where acno=a.acno and RowNum<=1 and " & GetIsNullForSQL & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) " & _
                                   "and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and NVL(status,0)<>9 and NVL(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                Else
                    If mOverdue = 1 Then
                        strcond1 = " and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9) < '" & GetDateStringForSQL(mWorkingDate, False) & "' ) " & _
                                   "or ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) < abs(b.ClearBalance))) "
                    ElseIf mOverdue = 2 Then
                        strcond1 = "and ( ((select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' ) " & _
                                   "and ((select  sum(DrawingPower) from limitaccount where  acno = a.acno and ISNULL(status,0)<>9 and isnull(todatint,0)=0) >= abs(b.ClearBalance))) "
                    End If
                End If
                ' This starts the cash-credit query, which has the same leading columns as the
                ' loan query. The strings that follow fill the loan-only columns with constants so
                ' the column set still matches.
                StrSQL = "select b.DrInterestApplDate ,l.code as Grcode,a.BaseType, at.code,at.AlphaCode, a.acno,a.name,c1.ResAddress1,c1.ResAddress2," & GetIsNullForSQL & "(c1.REsPhone1,'') as ResPhone1," & GetIsNullForSQL & "(c1.ResPhone2,'') as ResPhone2,  " & _
                             "(select descr from " & GetSubQueryForLang("AccountStatus", strculture) & " where AccountStatus.code = a.Status) as acstatus ,  c1.ResCity, "
                If iDirectorWise = 1 Then
                    StrSQL &= " l.Name As Descr, "
                Else
                    StrSQL &= " l.Descr, "
                End If
                StrSQL = StrSQL & " inp.Classification as NPA ," & GetIsNullForSQL & "(b.InterestInd7,0) as IRLBAL,ir.Rate1,0 numberofinst,0 dueinstalment,0 paidinstalment,'' firstinstdate,0 dueprinciple,0 dueinterest,0 recinterest,0 recprinciple, "
                ' The two dialect branches below differ only in how they limit the limit-account
                ' subqueries to one row. The date literal is formatted with SQLDATEFORMAT and
                ' compared as a quoted string.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSQL = StrSQL & " (select EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0 and Rownum <=1) as AdvanceDate , " & _
                             " (select sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0 and Rownum <=1) as SanctionDate, " & _
                             " (select renewaldate  from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0 and Rownum <=1) as DueDate , "
                    ' In OverDueAmt the renewal test comes first, so an expired limit reports the
                    ' whole ClearBalance even when the account is also over its drawing power.
                    ' Otherwise the excess is -(drawing power - abs(balance)). For example,
                    ' drawing power 100000 with a balance of -120000 gives -(100000 - 120000) =
                    ' 20000. Any other case gives 0.
                    StrSQL = StrSQL & " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as drawingpowerL , " & _
                                      " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as StockValue , " & _
                                      " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " & _
                                      " case when (select renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9 and RowNum<=1) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance " & _
                                      " when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) < abs(b.ClearBalance) " & _
                                      "then   -((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) - abs(b.clearbalance)) " & _
                                      " else 0 end as OverDueAmt, 0 as AdvanceAmt " & _
                                      " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & StrSQLREF & " ,IntRateMaster IR " & _
                                      " ,customer c1 " & _
                                      " where " & _
                                      " a.Acno=b.Acno AND A.Actype = At.Code and  " & _
                                      " c1.Code=a.CustomerNumber and " & GetIsNullForSQL & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & strOverdue & "  " & _
                                      " and " & strCondition & " " & _
                                      " and a.basetype = " & EnumClass.BaseTypeEnum.Cash & " " & _
                                      " " & strCond & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & " " & _
                                      " and " & mToAcno & " " & strcond1 & " "
                Else
                    ' This is the SQL Server form of the Oracle text above, with "top 1" in place
                    ' of Rownum. Changes to columns or conditions must be made in both branches,
                    ' or the two databases will return different report data.
                    StrSQL = StrSQL & " (select top 1 EffectiveDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as AdvanceDate , " & _
                             " (select  top 1 sanctiondate from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as SanctionDate, " & _
                             " (select  top 1 renewaldate  from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as DueDate , "
                    StrSQL = StrSQL & " (select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as drawingpowerL , " & _
                                      " (select  sum(StockValue) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) as StockValue , " & _
                                      " b.ClearBalance as BALANCE,b.NPADate,0 as Inst_Amt, " & _
                                      " case when (select top 1 renewaldate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL & "(status,0)<>9) < '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' then b.ClearBalance " & _
                                      " when (select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) < abs(b.ClearBalance) " & _
                                      "then   -((select  sum(DrawingPower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL & "(status,0)<>9 and " & GetIsNullForSQL & "(todatint,0)=0) - abs(b.clearbalance)) " & _
                                      " else 0 end as OverDueAmt, 0 as AdvanceAmt " & _
                                      " from Accounts a ,accountmaster b,accounttype At,iNPAParameter INP, " & StrSQLREF & " ,IntRateMaster IR " & _
                                      " ,customer c1 " & _
                                      " where " & _
                                      " a.Acno=b.Acno AND A.Actype = At.Code and  " & _
                                      " c1.Code=a.CustomerNumber and " & GetIsNullForSQL & "(a.Status,0)<>9 and a.BranchCode= " & mbranchcode & " " & strOverdue & "  " & _
                                      " and " & strCondition & " " & _
                                      " and a.basetype = " & EnumClass.BaseTypeEnum.Cash & " " & _
                                      " " & strCond & "  and ir.Acno=a.Acno and ir.RateType=2 and a.acno between " & mFromAcno & " " & _
                                      " and " & mToAcno & " " & strcond1 & " "
                End If
            End If
            ' Appended to whichever query was built, this keeps only interest-rate rows whose
            ' start-to-end range contains the working date. An account with no such row drops out
            ' of the report. An account with several matching rows appears once per row.
            StrSQL = StrSQL & " and '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' between ir.startingdate and ir.endingdate "
            ' An empty result ends the call with blnData False and no report object.
            DtReptDataset = OpenDataTable(StrSQL, DtReptDataset, "", True)
            If DtReptDataset.Rows.Count <= 0 Then
                blnData = False
                GETAreaWiseInTroDucerWise = Nothing
                Exit Function
            End If
            ' The surety query is bounded only by the account-number range, not by the rows the
            ' main query kept, so it can return sureties for accounts that are absent from the
            ' main table. Its joins are inner joins, so a surety whose customer location has no
            ' matching row in the localized location table is left out.
            dsSuretyName = "select sa.acno,c.name as SuretyName,c.ResAddress1 as Suretyaddress1, c.ResAddress2 as suretyAddress2,c.ResCity as SuretyCITY " & _
                             " from SuretyAccount SA , SuretyMaster SM,customer c,"
            dsSuretyName = dsSuretyName & GetSubQueryForLang("location", strculture) & " where Sa.SuretyCode = sm.Auto And sm.custno = c.code  " & _
                           "and c.location = location.code and sa.acno between " & mFromAcno & "  and " & mToAcno
            DtSurety = OpenDataTable(dsSuretyName, DtSurety, "", True)
            ' GetReport loads report 10163 as an .rpt file. Table 0 of the main report takes the
            ' account rows, and the subreport named rptSuretyName.rpt takes the surety rows.
            If (RepObj.GetReport(10163, EnumClass.RptFileTypeEnum.Rpt, True)) = True Then
                RepObj.m_Report.Database.Tables(0).SetDataSource(DtReptDataset)
                RepObj.m_Report.Subreports.Item("rptSuretyName.rpt").Database.Tables(0).SetDataSource(DtSurety)


                ' Errors while setting the header objects, such as a missing text object, are
                ' ignored so that the report is still returned.
                Try
                    CType(RepObj.m_Report.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(RepObj.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = Stitle
                    CType(RepObj.m_Report.ReportDefinition.ReportObjects.Item("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    ' The system date printed here is the machine's current date, not
                    ' mWorkingDate.
                    CType(RepObj.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                    ' Grouping uses the Grcode column, which holds l.code, so the report groups by
                    ' whichever area, refinance, director or authority table was chosen above.
                    RepObj.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{AreaWise.Grcode}"

                Catch ex As System.Exception
                End Try

            Else
                GETAreaWiseInTroDucerWise = Nothing
                Exit Function
            End If
            ' blnData becomes True only on this path, after both tables are bound.
            blnData = True
            GETAreaWiseInTroDucerWise = RepObj.m_Report
            DtReptDataset = Nothing
            RepObj = Nothing
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with this method and the
            ' module name.
            Throw LANVOVEXError(ex, "GETAreaWiseInTroDucerWise", g_modName, True)
        End Try
    End Function
End Class
