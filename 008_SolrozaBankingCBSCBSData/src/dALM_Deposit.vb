' Builds a deposit query report for the dALM data class. GetDepositQuery turns branch, scheme,
' account, customer, date and amount ranges into one shared SQL filter, picks a query text by
' database type and grouping mode, and loads the result into a DataTable. That table is bound to a
' Crystal report obtained through clsCallReport, together with header texts and formula values.
' The ByRef flag tells the caller whether a report came back, and errors are rethrown wrapped.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' Returns the filled ReportDocument and sets blndata True only when the query returns at least
    ''' one row and the report loads; otherwise blndata is False and Nothing is returned. intDepClub
    ''' selects the row layout (0, 1 or 2), and detSumm is passed through as a constant column and
    ''' into the title.
    ''' </summary>
    Public Function GetDepositQuery(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal dblStAcno As Long, ByVal dblEnAcNo As Long, ByVal varStDepDate As Object, ByVal varEnDepDate As Object, ByVal curStDepAmt As Decimal, ByVal curEnDepAmt As Object, ByVal lngStCustNo As Integer, ByVal lngEnCustNo As Integer, ByVal intDepClub As Short, ByVal WorkingDate As Date, ByVal BankName As String, ByVal BranchName As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal sStAcType As String = "", Optional ByVal sEnAcType As String = "", Optional ByVal detSumm As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim sCondition As String
            ' oCR holds the loaded report in m_Report, which is configured below and returned to
            ' the caller.
            Dim oCR As clsCallReport = New clsCallReport
            Dim oDS As New DataTable
            Dim strsql As String
            ' The filter fragment starts with "and" so it can be appended after each query's fixed
            ' WHERE joins, and the same fragment is reused by every query variant below; values
            ' are written into it as literals.
            sCondition = " and a.acno between " & dblStAcno & " and " & dblEnAcNo
            sCondition = sCondition & " and c.customernumber between " & lngStCustNo & " and " & lngEnCustNo
            ' Both dates are inclusive bounds, formatted with the pattern that
            ' SQLDATEFORMAT(False) returns and quoted as text.
            sCondition = sCondition & " and a.depositdate between '" + CDate(varStDepDate).ToString(SQLDATEFORMAT(False)) + "' and '" + CDate(varEnDepDate).ToString(SQLDATEFORMAT(False)) + "'"
            ' The amount range is half-open: with curStDepAmt 1000 and curEnDepAmt 5000, a 4999.99
            ' deposit is included and a 5000 deposit is not. CDec turns the Object upper bound
            ' into a Decimal before it is written.
            sCondition = sCondition & " and a.depositamount >= " & curStDepAmt
            sCondition = sCondition & " and a.depositamount < " & CDec(curEnDepAmt)
            ' Branch and scheme filter on depositmaster columns, while the customer range above
            ' filters on accounts.
            sCondition = sCondition & " and a.branchcode between " & lngStBranch & " and " & lngEnBranch & " and a.scheme between " & intStAcType & " and " & intEnAcType

            ' strsql stays empty when DBType matches none of the branches or intDepClub is not 0,
            ' 1 or 2.
            strsql = ""
            ' The Oracle variants use nvl and compare currency codes through UPPER, so a case
            ' difference does not drop a row; they join no customer table and emit no intDepClub
            ' column. Rows whose account or deposit status is 9 are excluded, and a null status
            ' counts as 0, so such rows are kept.
            If DBType = DataBaseTypeEnum.Oracle Then
                If intDepClub = 0 Then
                    ' Mode 0 returns one row per deposit, tagged 'D' and ordered by account then
                    ' deposit number. Balance treats null amounts as zero: deposit 10000 plus
                    ' interest 800, less paid 300, withdrawal 500 and tax 80, gives 9920.
                    strsql = "select " & detSumm & " detSumm, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn,  a.Acno, a.depositnumber as DepNo, a.DepositAmount as DepAmt, a.InterestAmount as IntAmt,  a.InterestPaid as IntPaid, a.CummulativeTax as Tds, a.PartWithdrawal as PartWith,  a.MaturityAmount as MatAmt,(nvl(DepositAmount,0) + nvl(InterestAmount,0)) -  (nvl(InterestPaid,0) + nvl(PartWithdrawal,0) + nvl(CummulativeTax,0)) as Balance,c.customernumber as Custno, c.Name, 'D' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount  from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode)  and nvl(c.status,0) <>9 and nvl(a.status,0) <>9 " & sCondition & " Order by a.acno, a.depositnumber"
                ElseIf intDepClub = 1 Then
                    ' Mode 1 sums the amount columns, tags rows 'A' and orders by account. Because
                    ' a.acno, a.depositnumber and the dates are all group keys, each sum covers
                    ' only rows sharing those values, and Balance is built from the summed parts.
                    strsql = "select " & detSumm & " detSumm, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn, a.Acno, a.depositnumber as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(nvl(DepositAmount,0)) + sum(nvl(InterestAmount,0))) -  (sum(nvl(InterestPaid,0)) + sum(nvl(PartWithdrawal,0)) + sum(nvl(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'A' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount  from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode)  and nvl(c.status,0) <>9 and nvl(a.status,0) <>9 " & sCondition & " group by  c.branchcode,c.actype,b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name,a.depositdate,a.maturitydate,a.installmentamount order by a.acno"
                ElseIf intDepClub = 2 Then
                    ' Mode 2 uses the same grouping as mode 1 but tags rows 'C' and orders by
                    ' customer number.
                    strsql = " select  " & detSumm & " detSumm, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn,  a.acno as Acno, a.depositnumber as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(nvl(DepositAmount,0)) + sum(nvl(InterestAmount,0))) - (sum(nvl(InterestPaid,0)) + sum(nvl(PartWithdrawal,0)) + sum(nvl(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'C' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount  from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode)  and nvl(c.status,0) <>9 and nvl(a.status,0) <>9 " & sCondition & " group by  c.branchcode,c.actype,b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name,a.depositdate,a.maturitydate,a.installmentamount order by c.customernumber"
                End If
            ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                ' The SQL Server variants also join customer on c.customernumber = d.code to add
                ' residence address and phone columns; as an inner join, a deposit whose customer
                ' number has no customer row is left out. They compare currency codes directly and
                ' add intDepClub as a constant column.
                If intDepClub = 0 Then
                    strsql = "select  " & detSumm & " detSumm," & intDepClub & " intDepClub, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn,  a.Acno, a.depositnumber as DepNo, a.DepositAmount as DepAmt, a.InterestAmount as IntAmt,  a.InterestPaid as IntPaid, a.CummulativeTax as Tds, a.PartWithdrawal as PartWith,  a.MaturityAmount as MatAmt,  (isnull(DepositAmount,0) + isnull(InterestAmount,0)) -  (isnull(InterestPaid,0) + isnull(PartWithdrawal,0) + isnull(CummulativeTax,0)) as Balance,  c.customernumber as Custno, c.Name, 'D' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin,d.resphone1,d.cellphone  from depositmaster a, accounttype b, accounts c,customer d  Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode and c.customernumber = d.code  and Isnull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " Order by a.acno, a.depositnumber"
                ElseIf intDepClub = 1 Then
                    ' Every customer column is also a group key, since a grouped select can only
                    ' return grouped or aggregated columns.
                    strsql = "select  " & detSumm & " detSumm," & intDepClub & " intDepClub, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn,  a.Acno, a.depositnumber as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(isnull(DepositAmount,0)) + sum(isnull(InterestAmount,0))) -  (sum(isnull(InterestPaid,0)) + sum(isnull(PartWithdrawal,0)) + sum(isnull(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'A' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin,d.resphone1,d.cellphone  from depositmaster a, accounttype b, accounts c,customer d  Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode and c.customernumber = d.code   and IsNull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " group by  c.branchcode,c.actype,b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name,a.depositdate,a.maturitydate,a.installmentamount,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin,d.resphone1,d.cellphone order by a.acno"
                ElseIf intDepClub = 2 Then
                    ' Same as mode 1 but tagged 'C' and ordered by customer number; the text is
                    ' split across two concatenated literals.
                    strsql = " select  " & detSumm & " detSumm," & intDepClub & " intDepClub, c.branchcode,c.actype actypecode,b.alphacode as actype, a.acno as AtyAcn,  a.acno as Acno, a.depositnumber as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(isnull(DepositAmount,0)) + sum(isnull(InterestAmount,0)))" &
                 " -  (sum(isnull(InterestPaid,0)) + sum(isnull(PartWithdrawal,0)) + sum(isnull(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'C' as ClubOn,a.depositdate,a.maturitydate,a.installmentamount,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin,d.resphone1,d.cellphone  from depositmaster a, accounttype b, accounts c,customer d  Where a.Scheme = b.Code And a.Acno = c.Acno  and c.currencycode = b.currencycode and c.customernumber = d.code   and IsNull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " group by  c.branchcode,c.actype,b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name,a.depositdate,a.maturitydate,a.installmentamount,d.resaddress1,d.resaddress2,d.resaddress3,d.rescity,d.respin,d.resphone1,d.cellphone order by c.customernumber"
                End If
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                If intDepClub = 0 Then
                    strsql = "select b.alphacode as actype, a.acno as AtyAcn,  a.Acno, a.depositnumber as DepNo, a.DepositAmount as DepAmt, a.InterestAmount as IntAmt,  a.InterestPaid as IntPaid, a.CummulativeTax as Tds, a.PartWithdrawal as PartWith,  a.MaturityAmount as MatAmt,  (isnull(DepositAmount,0) + isnull(InterestAmount,0)) -  (isnull(InterestPaid,0) + isnull(PartWithdrawal,0) + isnull(CummulativeTax,0)) as Balance,  c.customernumber as Custno, c.Name, 'D' as ClubOn from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno  and c.currencycode = b.currencycode  and IsNull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " Order by a.acno, a.depositnumber"
                ElseIf intDepClub = 1 Then
                    strsql = "select b.alphacode as actype, a.acno as AtyAcn,  a.Acno, a.depositnumber as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(isnull(DepositAmount,0)) + sum(isnull(InterestAmount,0))) -  (sum(isnull(InterestPaid,0)) + sum(isnull(PartWithdrawal,0)) + sum(isnull(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'A' as ClubOn  from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno  and c.currencycode = b.currencycode  and IsNull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " group by b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name order by a.acno"
                ElseIf intDepClub = 2 Then
                    strsql = " select ' ' as actype, 0 as AtyAcn,  0 as Acno, 0 as DepNo, sum(a.DepositAmount) as DepAmt,  sum(a.InterestAmount) as IntAmt, sum(a.InterestPaid) as IntPaid,  sum(a.CummulativeTax) as Tds, sum(a.PartWithdrawal) as PartWith,  sum(a.MaturityAmount) as MatAmt,  (sum(isnull(DepositAmount,0)) + sum(isnull(InterestAmount,0))) - " &
                        " (sum(isnull(InterestPaid,0)) + sum(isnull(PartWithdrawal,0)) + sum(isnull(CummulativeTax,0))) as Balance,  c.customernumber as Custno, c.Name, 'C' as ClubOn  from depositmaster a, accounttype b, accounts c  Where a.Scheme = b.Code And a.Acno = c.Acno  and c.currencycode = b.currencycode  and IsNull(c.status,0) <>9 and IsNull(a.status,0) <>9 " & sCondition & " group by b.alphacode,a.acno,a.depositnumber,c.customernumber,c.name order by c.customernumber"
                End If
            End If

            ' OpenDataTable runs the chosen text, and its result replaces the empty table created
            ' above.
            oDS = OpenDataTable(strsql, oDS, TableName, True)
            ' An empty result stops before any report is loaded.
            If oDS.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' If GetReport does not succeed, the method returns Nothing with blndata False even
            ' though rows were found.
            If oCR.GetReport(9055, RptFileTypeEnum.Crystal2011, True) Then
                Try
                    ' The same table feeds the DepositQuerySumm.rpt subreport; any exception from
                    ' opening or binding it is ignored, so the main report is still bound.
                    oCR.m_Report.OpenSubreport("DepositQuerySumm.rpt").Database.Tables(0).SetDataSource(oDS)
                Catch ex As Exception

                End Try

                oCR.m_Report.Database.Tables(0).SetDataSource(oDS)
                ' StAmt and EnAmt both get empty formula text, and the amount range appears in
                ' neither these formulas nor the title.
                oCR.m_Report.DataDefinition.FormulaFields("StAmt").Text = ""
                oCR.m_Report.DataDefinition.FormulaFields("EnAmt").Text = ""

                ' With Option Strict Off, the Short intDepClub is converted implicitly to formula
                ' text, so the report receives "0", "1" or "2".
                oCR.m_Report.DataDefinition.FormulaFields("fDepClub").Text = intDepClub
                ' These header lookups depend on the area name, its first section and the object
                ' names inside the report file.
                CType(oCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrname"), TextObject).Text = BankName & " " & BranchName & " " & cityname
                ' Example: intDepClub 1, detSumm 0 and branches 1 to 5 give "Deposit Query  A/c No
                ' Wise  Report ( Summary ) For Branch 1 to 5 , AcType ..." followed by the dates.
                ' Any intDepClub other than 0 or 1 is titled Customer No Wise, and any detSumm
                ' other than 1 is titled Summary. The account types shown come from sStAcType and
                ' sEnAcType, not from the numeric scheme range used in the query.
                CType(oCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReptitle"), TextObject).Text = "Deposit Query " & IIf(intDepClub = 0, " Deposit No Wise ", IIf(intDepClub = 1, " A/c No Wise ", " Customer No Wise ")) & " Report (" & IIf(detSumm = 1, " Detail ", " Summary ") & ") For Branch " & lngStBranch & " to " & lngEnBranch & " , AcType " & sStAcType & " to " & sEnAcType & " , " & " Deposit Date " & CDate(varStDepDate).ToString("dd/MMM/yyyy") & " To " & CDate(varEnDepDate).ToString("dd/MMM/yyyy") & " AS On " & WorkingDate.ToString("dd/MMM/yyyy")
                CType(oCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User ID" & userid & "/ Terminalid :" & terminalid

            Else
                blndata = False
                Return Nothing
            End If
            ' Reached only after a non-empty table is bound to a loaded report; the caller
            ' receives the ReportDocument held by oCR.
            blndata = True
            Return oCR.m_Report

        Catch ex As Exception
            ' Every failure, including query and report binding errors, is rethrown through
            ' LANVOVEXError with this method and module name.
            Throw LANVOVEXError(ex, "GetDepositQuery", gModuleName, True)
        End Try
    End Function

End Class
