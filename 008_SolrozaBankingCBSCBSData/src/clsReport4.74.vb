' Builds Crystal Reports documents for employee loan accounts and locker registers by running SQL
' against the banking tables and binding the resulting DataTable to a report layout. Each method
' asks clsCallReport.GetReport to load a layout by numeric id, fills a DataTable from a query
' built with the caller's ranges, and returns Nothing with blnData set to False when no rows come
' back. When rows exist, it writes the bank header, title and "user / terminal" text into named
' TextObjects, which must exist in the loaded layout, sets the table as the report's data source,
' and returns clsCallReport.m_Report. Any exception is rethrown through LANVOVEXError together
' with the method name and g_modName.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports LanvovexCKBarcode128
Imports System.Transactions
#End Region

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the perquisite interest report for loan accounts of the given base type whose
    ''' employee id and account type fall in the given ranges; blnData tells the caller whether a
    ''' document was produced. With pOnlyDiffInt, each account shows its perquisite interest minus
    ''' the debit interest already charged, instead of the gross perquisite interest.
    ''' </summary>
    Public Function GetPerquisiteReport(ByRef blnData As Boolean, ByVal mFromEmpCode As Integer, ByVal mToEmpCode As Integer, ByVal mFromAcType As Integer _
   , ByVal mToAcType As Integer, ByVal mWorkingDate As Date, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal strTitle As String _
   , ByVal userId As String, ByVal TerminalId As Integer, Optional pOnlyDiffInt As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Dim objCallReportData As New clsCallReport
        Dim StrCode As String = String.Empty
        Dim StrCommonEntry As String
        Dim mstrCodeGen As String = ""
        StrCommonEntry = ""
        Try
            Dim strQry As String
            ' If the layout cannot be loaded, no query runs and dt stays the empty table created
            ' above, so the method returns Nothing.
            If objCallReportData.GetReport(13397, RptFileTypeEnum.RPT_SELECTION, True) = True Then

                If pOnlyDiffInt = True Then
                    ' Subquery p keeps only interestcalchistory rows in the start to end range
                    ' whose ReportDesc matches the row with the highest Auto for that account in
                    ' the same range, so only the latest calculation run is summed. For example,
                    ' rows of 120.4 and 80.3 perquisite interest with 150 of debit interest give
                    ' round(200.7 - 150) = 51 here, or 201 in the other branch. Because p is an
                    ' inner join, accounts with no non-zero perquisite rate in the range are left
                    ' out.
                    strQry = "select cast(EmpID as integer) as EmpId,a.Acno,a.Name,a.branchcode,t.code,t.Alphacode,t.accountname,b.clearbalance,b.silentinterest,l.instalmentamount " _
                        & " ,p.PerquisiteIntrate,p.Perquisiteinterest,(select top 1 rate1 from intratemaster where ratetype = 2 and endingdate > '" & GetDateStringForSQL(mStartDate, False) & "' ) as Rate " _
                        & " from accounts a,accountmaster b,loandetails l,customer c,accounttype t, " _
                         & " (select Acno,round(sum(perquisiteinterest)-sum(drinterestamt),0) as Perquisiteinterest,Max(PerquisiteIntRate) as PerquisiteIntrate   from interestcalchistory i where perquisiteintrate <> 0 " _
                        & "and perquisiteintrate is not null and  productdate between  '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' " _
                         & " and ReportDesc = (select ReportDesc from interestcalchistory i2 where i.Acno=i2.Acno and perquisiteintrate <> 0 " _
                        & " and perquisiteintrate is not null and   productdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and Auto = ( " _
                        & "select max(Auto) from interestcalchistory i3 where i.Acno=i3.acno and perquisiteintrate <> 0 " _
                        & " and perquisiteintrate is not null and   productdate between  '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' " _
                         & " )  )  group by acno) p " _
                          & " where a.acno = b.acno And a.acno = l.acno And a.status <> 9  and t.code between " & mFromAcType & " and " & mToAcType & " and a.basetype = 5 and empid between  " & mFromEmpCode & " and  " & mToEmpCode & " and a.acno = p.acno and t.code = a.actype and t.currencycode = a.currencycode" _
                        & " and c.code = a.customernumber"

                Else
                    ' Same query as above, except that the gross perquisite interest is summed
                    ' with no debit interest subtracted.
                    strQry = "select cast(EmpID as integer) as EmpId,a.Acno,a.Name,a.branchcode,t.code,t.Alphacode,t.accountname,b.clearbalance,b.silentinterest,l.instalmentamount " _
                        & " ,p.PerquisiteIntrate,p.Perquisiteinterest,(select top 1 rate1 from intratemaster where ratetype = 2 and endingdate > '" & GetDateStringForSQL(mStartDate, False) & "' ) as Rate " _
                        & " from accounts a,accountmaster b,loandetails l,customer c,accounttype t, " _
                         & " (select Acno,round(sum(perquisiteinterest),0) as Perquisiteinterest,Max(PerquisiteIntRate) as PerquisiteIntrate   from interestcalchistory i where perquisiteintrate <> 0 " _
                        & "and perquisiteintrate is not null and  productdate between  '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' " _
                         & " and ReportDesc = (select ReportDesc from interestcalchistory i2 where i.Acno=i2.Acno and perquisiteintrate <> 0 " _
                        & " and perquisiteintrate is not null and   productdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and Auto = ( " _
                        & "select max(Auto) from interestcalchistory i3 where i.Acno=i3.acno and perquisiteintrate <> 0 " _
                        & " and perquisiteintrate is not null and   productdate between  '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' " _
                         & " )  )  group by acno) p " _
                          & " where a.acno = b.acno And a.acno = l.acno And a.status <> 9  and t.code between " & mFromAcType & " and " & mToAcType & " and a.basetype = 5 and empid between  " & mFromEmpCode & " and  " & mToEmpCode & " and a.acno = p.acno and t.code = a.actype and t.currencycode = a.currencycode" _
                        & " and c.code = a.customernumber"

                End If

                dt = objCallReportData.OpenDataTable(strQry, dt, "", True)
            End If
            ' Zero rows, whether from the query or from a layout that failed to load, means no
            ' report; the caller must check blnData before using the result.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The object names txtBankName, txtRep and txtuser must match the layout; Item
                ' throws for a missing name, and that exception is wrapped in the Catch below.
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtRep"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userId & " / " & TerminalId
                objCallReportData.m_Report.Database.Tables(0).SetDataSource(dt)
                blnData = True
                Return objCallReportData.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPerquisiteReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists employee loan accounts whose outstanding amount is not zero but is still less than one
    ''' instalment. The ranges and header handling follow the perquisite report, but this layout
    ''' names its bank header object txtBank.
    ''' </summary>
    Public Function GetMonthlyLoanOutStanding(ByRef blnData As Boolean, ByVal mFromEmpCode As Integer, ByVal mToEmpCode As Integer, ByVal mFromAcType As Integer _
    , ByVal mToAcType As Integer, ByVal mWorkingDate As Date, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal strTitle As String _
    , ByVal userId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Dim objCallReportData As New clsCallReport
        Dim StrCode As String = String.Empty
        Dim StrCommonEntry As String
        Dim mstrCodeGen As String = ""
        StrCommonEntry = ""
        Try
            Dim strQry As String
            If objCallReportData.GetReport(13398, RptFileTypeEnum.RPT_SELECTION, True) = True Then

                ' The outstanding amount is abs(clearbalance) plus silentinterest, with null read
                ' as 0. For example, a balance of -3000 with 200 silent interest and an instalment
                ' of 5000 gives 3200, which is included; a total of exactly 0 is excluded. The
                ' trailing * also returns every column of the joined tables after the named ones.
                strQry = "select cast(EmpID as integer) as EMPID,a.Acno,a.Name,a.branchcode,t.Alphacode,t.accountname,b.clearbalance,b.silentinterest,l.instalmentamount,*" _
                    & " from accounts a,accountmaster b,loandetails l,customer c,accounttype t " _
                    & " where a.acno = b.acno And a.acno = l.acno And a.status <> 9 " _
                    & " and t.code = a.actype and t.currencycode = a.currencycode " _
                    & " and c.code = a.customernumber and abs(b.clearbalance) + isnull(silentinterest,0) < l.instalmentamount " _
                    & " and abs(b.clearbalance) + isnull(silentinterest,0) <> 0 " _
                    & " and t.code between " & mFromAcType & " and " & mToAcType & " and a.basetype = 5 and empid between  " & mFromEmpCode & " and  " & mToEmpCode

                dt = objCallReportData.OpenDataTable(strQry, dt, "", True)
            End If
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtRep"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
                CType(objCallReportData.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userId & " / " & TerminalId
                objCallReportData.m_Report.Database.Tables(0).SetDataSource(dt)
                blnData = True
                Return objCallReportData.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthlyLoanOutStanding", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' This function is used to get Locker aCCount Serwial Wise Keywise report
    ''' </summary>
    Public Function GetLockerAccountKeyWiseRegsister(ByRef blndata As Boolean, ByVal mWorkingDate As Object, _
                     ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
                    ByVal ReportTitle As String, ByVal Type As Long) As ReportDocument

        Dim dt As New DataTable
        Dim objCallReportData As New clsCallReport
        Dim StrCODE As String = String.Empty
        Dim StrMan As String = String.Empty
        Try
            Dim strQry As String
            ' Only a non head office branch narrows the lockers to that branch; the head office
            ' code lists all branches.
            If mBranchCode <> HOBRANCHCODE Then
                StrCODE = " and a.branchcode = " & mBranchCode
            End If

            If objCallReportData.GetReport(13401, RptFileTypeEnum.RPT_DIALOGUEBOX, True) = True Then
                ' Type 1 puts the locker number in Field1 and sorts by locker number; any other
                ' value swaps the two fields and their titles and sorts by key. This lets one
                ' layout show either column first. The left outer joins keep lockers that have no
                ' account or account type, with null code columns.
                If Type = 1 Then
                    strQry = " SElect a.LockerNumber as Field1 ,a.PartyKey as Field2 ,c.Code,c.AlphaCode, " _
                           & " 'Locker No' as Field1Title,'Key' as Field2Title " _
                           & " from Locker a left outer join Accounts b on a.acno = b.acno " _
                           & " left outer join AccountType c  on  b.Actype = c.Code  " _
                           & " where " & GetIsNullForSQL() & "(a.Status, 0) <> 9 " & StrCODE & _
                           " Order by a.lockernumber "
                Else
                    strQry = " SElect a.LockerNumber as Field2 ,a.PartyKey as Field1 ,c.Code,c.AlphaCode, " _
                            & " 'Locker No' as Field2Title,'Key' as Field1Title " _
                            & " from Locker a left outer join Accounts b on a.acno = b.acno" _
                            & " left outer join AccountType c  on  b.Actype = c.Code " _
                            & " where " & GetIsNullForSQL() & "(a.Status, 0) <> 9 " & StrCODE & _
                            " Order by a.PartyKey "
                End If


                ' Calls the inherited OpenDataTable rather than the clsCallReport instance used by
                ' the other reports.
                dt = OpenDataTable(strQry, "", True)
            End If
            AddToLog("GetCustomerCardReqResponseList", strQry)
            If dt.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            Else
                ' The header objects are looked up in the first section of the first area of this
                ' layout, not across the whole report definition.
                CType(objCallReportData.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReportTitle
                CType(objCallReportData.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReportData.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & " / " & TerminalId
                objCallReportData.m_Report.Database.Tables(0).SetDataSource(dt)
                blndata = True
                Return objCallReportData.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardReqResponseList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces an employee loan statement for the period by copying matching daily, and when
    ''' needed monthly, transactions into a temporary table. It then joins that table to loandetails
    ''' and computes a running balance per account in memory before binding the rows to the layout.
    ''' intRate is not used in the query; perqRate is written into every row as a constant column.
    ''' </summary>
    Public Function GetLoanInterestStatement(ByRef blnData As Boolean, ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, _
                                           ByVal pFromEmpCode As Long, ByVal pToEmpCode As Long, ByVal fromAcType As Integer, ByVal toAcType As Integer, _
                                            ByVal pFromDate As Date, ByVal pToDate As Date, ByVal intRate As Decimal, ByVal perqRate As Decimal, ByVal pTerminalId As Integer, Optional ByVal pUserId As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim Qry As String
        Dim Qry1 As String = ""
        Dim strQry As String
        Dim dt As New DataTable
        Dim objCallReportData As New clsCallReport
        Dim tempTable As String
        Try

            ' Keeps only letters, digits and underscores from the user id, with null read as
            ' empty, because the value becomes part of a table name.
            Dim safeUserId As String = New String(If(pUserId, "").Where(Function(ch) Char.IsLetterOrDigit(ch) OrElse ch = "_"c).ToArray())
            ' On SQL Server the # prefix makes the table a session local temporary table; Oracle
            ' gets a plain table name with the same terminal and user suffix.
            If DBType = DataBaseTypeEnum.ORACLE Then
                tempTable = "LoanInterestCalRep" & pTerminalId & safeUserId
            Else
                tempTable = "#LoanInterestCalRep" & pTerminalId & safeUserId
            End If
            ' Drops any leftover table of the same name first, because the SELECT INTO below fails
            ' if the table already exists.
            DropTableExist(tempTable, True)

            If objCallReportData.GetReport(13407, RptFileTypeEnum.RPT_DIALOGUEBOX, True) = True Then

                'Today's transactions
                Dim Qry4 As String = ""

                ' Daily part: authorised, non-cancelled employee account transactions with type
                ' below 26 or null, excluding corporate vouchers. The credit and debit columns
                ' split the amount by crdr, with values below 4 as credit. Balance starts as the
                ' account's opening balance and is overwritten later.
                Qry = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype " _
   & " where code=d.type),''),d.particulars, Isnull(t.ChequeNo,d.chequenumber) as chequenumber,d.depositnumber,d.crdr,d.amount," _
   & " d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal, " _
   & " clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno)," _
   & " (select isnull(clearbalance,0) from glpl where acno=a.acno)),0)," _
   & " credit=case when crdr<4  then amount else 0 end,debit=case when crdr>3 then amount else 0 end," _
   & "balance=isnull(a.openingbalance,0), " _
   & " a.basetype as basetype, a.currencycode,at.alphacode ,at.AccountName ,a.EefcaPer, at.code as atype," _
   & "d.ValueDate,  br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId,c.empid" _
   & " into " & tempTable & " " _
   & " from dailytransactions d left outer join  TrnSpl t " _
   & " on d.Auto =t.TrnNo and t.TrnDate = d.TrnDate and t.BranchCOde = d.BranchCOde  ,  " _
   & " accounts a,accounttype at,branchmaster br,Customer C " _
   & " where a.basetype=" & BaseTypeEnum.Employee & " and d.branchcode=br.code and a.actype=at.code" _
   & " and a.currencycode=at.currencycode and d.acno=a.acno and c.code = a.customernumber " _
   & " and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<26 or d.type is null) " _
   & " and c.empid between " & pFromEmpCode & " and " & pToEmpCode & " " _
   & " and a.actype between " & fromAcType & " and " & toAcType & " and d.vouchertype<>" & VoucherTypeEnum.Corporate

                ' Accounts with status 9 are kept only if their closing date is on or after the
                ' period's end date.
                Qry = Qry + " and  (isnull(a.status,0)<>9 or (isnull(a.status,0)=9" _
                    & " and a.closingdate >='" & GetDateStringForSQL(pToDate, False) & "')) "

                If pBranchCode <> HOBRANCHCODE Then
                    Qry = Qry + " and d.branchcode=" & pBranchCode
                End If

                ' Monthly transactions are added only when the period starts or ends before the
                ' working date; those rows are filtered by trndate inside the period.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    Qry1 = Qry1 _
                    & " select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype " _
                    & " where code=m.type),''),m.particulars, Isnull(t.ChequeNo,m.chequenumber) as chequenumber,m.depositnumber,m.crdr,m.amount, " _
                    & " m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal, " _
                    & " m.closingbalance as clbal,credit=case when crdr<4 then amount else 0 end," _
                    & "debit=case   when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype," _
                    & " a.currencycode,at.alphacode,at.AccountName,a.EefcaPer ,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId,c.empid "

                    Qry1 = Qry1 _
                           & " from monthlytransactions m left outer join  TrnSpl t " _
                           & " on m.Auto = t.TrnNo and t.TrnDate = m.TrnDate and t.BranchCOde = m.BranchCOde  ," _
                           & "   accounts a,accounttype at,branchmaster br,Customer C " _
                           & " where a.basetype=" & BaseTypeEnum.Employee & " and m.branchcode=br.code  and " _
                           & " a.actype=at.code and c.code = a.customernumber  and a.currencycode=at.currencycode" _
                           & " and m.acno=a.acno and m.authorised=1 and    " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<26 or m.type is null) " _
                      & " and c.empid between " & pFromEmpCode & " and " & pToEmpCode & " and a.actype between " & fromAcType & " and " & toAcType _
                           & " and m.vouchertype<>" & VoucherTypeEnum.Corporate

                    ' With bank nature 10, a monthly row is also accepted when its value date lies
                    ' in the period. Otherwise the value date must be null or equal to the
                    ' transaction date.
                    If getBankNature() = 10 Then
                        Qry1 = Qry1 & "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and " _
                            & "(m.valuedate is null or (m.valuedate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' ))) "
                    Else
                        Qry1 = Qry1 & "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and " _
                            & "(m.valuedate is null or m.valuedate=m.trndate)) "
                    End If
                    Qry1 = Qry1 & " and  (isnull(a.status,0)<>9 or (isnull(a.status,0)=9 and a.closingdate >='" & GetDateStringForSQL(pToDate, False) & "')) "


                    If pBranchCode <> HOBRANCHCODE Then
                        Qry1 = Qry1 & " and m.branchcode=" & pBranchCode
                    End If

                End If
                ' A period that both starts and ends on the working date uses the daily rows
                ' alone.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    Qry4 = Qry
                    Qry1 = ""
                End If

                ' When a monthly part exists, it is appended with UNION ALL, so the INTO in the
                ' first SELECT creates the table from the combined rows and no duplicates are
                ' removed.
                If Qry1 <> "" Then
                    If Qry <> "" Then
                        Qry4 = Qry & " UNION ALL " & Qry1
                    Else
                        Qry4 = Qry1
                    End If
                End If
                ' The whole statement runs with a 180 second timeout, and the table it creates is
                ' then read by the SELECT built below.
                Qry4 = Qry4 & " order by acno,tdate,recno"
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(Qry4, True, 180)
                Else
                    ExecuteQuery(Qry4, False, 180)
                End If

                ' From and to dates are written as yyyy-MM-dd string columns so the layout can
                ' print the period.
                strQry = " select '" & pFromDate.ToString("yyyy-MM-dd") & "' as  FromDate,'" & pToDate.ToString("yyyy-MM-dd") & "' as  ToDate, a.acno,trntype,particulars,chequenumber,depositnumber,crDR,amount,recno,a.branchcode,name,custno,opbal,clbal,credit,debit,balance,basetype,currencycode,alphacode,AccountName,EefcaPer,atype," _
                            & "bralpha,TdBatchNumber,ScrollId,empid , "

                ' IntRate is the account's rate1 from intratemaster for rate type 2 whose starting
                ' to ending range contains the end date, or 0 when none exists.
                strQry = strQry & "isnull((select top 1 rate1 from intratemaster where acno =a.acno and ratetype=2 and '" & GetDateStringForSQL(pToDate, False) & "' between startingdate and endingdate),0) " _
                                & "IntRate," & perqRate & " perqRate, tdate, ValueDate ,tdate as TrnTemdate, ValueDate as ValueTemdate,InstalmentAmount,Principle,firstInstDate "

                ' The inner join with loandetails drops accounts without a loan detail row.
                ' Sorting by account and then by transaction and value date sets the order the
                ' running balance loop depends on.
                strQry = strQry & " from  " & tempTable & "  a inner join loandetails ld on a.acno = ld.acno " _
                            & " Order by a.acno, TrnTemdate, ValueTemdate "

                dt = OpenDataTable(strQry, "", True)

                ' The running balance starts again from opbal at the first row of each account;
                ' null is read as 0. Credits with crdr below 4 add the amount and all others
                ' subtract it. For example, opbal 1000, a credit of 200 and a debit of 50 give
                ' balances of 1200 and then 1150.
                Dim dr As DataRow
                Dim mCBal As Decimal
                Dim mAcNo As Double
                For Each dr In dt.Rows
                    ' mAcNo starts at 0, so the first row always starts a new balance, and each
                    ' change of account number starts another.
                    If mAcNo = 0 Or mAcNo <> dr.Item("AcNo") Then
                        mCBal = 0
                        mCBal = IIf(IsDBNull(dr.Item("opbal")) = True, 0, dr.Item("opbal"))
                    End If
                    mCBal = mCBal + IIf(dr.Item("CrDr") < 4, dr.Item("Amount"), -dr.Item("Amount"))
                    dr.Item("Balance") = mCBal
                    mAcNo = dr.Item("AcNo")
                Next

                ' This layout's header objects are looked up in the first section of the area
                ' named PageHeaderArea1, and the title is built here from the period rather than
                ' taken from the caller.
                CType(objCallReportData.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReportData.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pUserId & " / " & pTerminalId

                CType(objCallReportData.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Employee Statement Period " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy")
                objCallReportData.m_Report.Database.Tables(0).SetDataSource(dt)
                blnData = True
                Return objCallReportData.m_Report
            Else
                ' Reached only when the layout could not be loaded; the temporary table has
                ' already been dropped, and nothing is queried.
                blnData = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInterestStatement", g_modName, True)
        Finally
            ' Releases the references whether the method returns or throws; the returned report
            ' still holds dt as its data source.
            objCallReportData = Nothing
            dt = Nothing
        End Try

    End Function

End Class
