' Builds Crystal Reports documents for three banking listings: accounts whose last qualifying
' transaction is at least a given number of months old, zero-balance accounts opened within a date
' window, and returned clearing cheques for one transaction date. Each method writes SQL text that
' differs between Oracle and the other database type and reads it through OpenDataTable. When no
' rows come back, the method sets blnData to False and returns Nothing. Otherwise it loads a
' numbered template through clsCallReport, binds the rows to the template's first table and fills
' page-header text objects from gStrRepHeader and the caller's title, user and terminal. The
' overdue report keeps its state in a physical table, TempAdVanceOverDuePending, which it builds
' before the main query and drops in its Finally block.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
    Inherits clsCommon
	
	''' <summary>
	''' Lists accounts in the range whose newest transaction at the branch is at least DiffInMonth
	''' months before mWorkingDate. Only transactions that are authorised, have status 0, have CrDr
	''' of 3 or less and fall on or before the working date count. blnData is an output flag that
	''' tells the caller whether a report was produced.
	''' </summary>
	Public Function GetAdvanceOverDuePendingMonthReport(ByRef blnData As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Double, ByVal DiffInMonth As Double, ByVal BranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As ReportDocument

        Dim strSql As String
        Dim Rst As New DataTable
        Dim objCall As New clsCallReport

        Try
            ' A reversed range returns Nothing without assigning blnData, so the caller keeps the
            ' value it passed in. The Finally block still runs.
            If mStartAcNo > mEndAcNo Then
                GetAdvanceOverDuePendingMonthReport = Nothing
                Exit Function
            End If

            ' On Oracle, DeleteDummyTable first removes any leftover copy, and CREATE TABLE AS
            ' SELECT then builds one row per account holding its last qualifying date. The other
            ' branch uses SELECT INTO, which creates the table itself.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DeleteDummyTable("TempAdVanceOverDuePending")
                ExecuteQuery("create table TempAdVanceOverDuePending  as Select max(p.TrnDate) as LastTrnDate ,p.Acno" & _
                     " from MonthlyTransactions p where p.Acno between  " & mStartAcNo & "  and  " & _
                     mEndAcNo & " and p.CrDr <= 3  and p.Status  = 0" & _
                     " and p.Authorised = 1  and  p.TrnDate <= '" & GetDateStringForSQL(mWorkingDate) & "'" & _
                     " and p.BranchCode = " & BranchCode & "  Group by p.Acno ")

                ' MONTHS_BETWEEN returns a fractional count. A last transaction two and a half
                ' months before the working date gives about 2.5, which passes a threshold of 2
                ' and appears as 2.5 in the DiffInMonth column.
                strSql = "Select a.Acno,NVL(a.Name,'') as Name ,NVL(b.ClearBalance,0) as ClearBalance,p.LastTrnDate as  LastTransactionDate ," & _
                     " MONTHS_BETWEEN('" & GetDateStringForSQL(mWorkingDate) & "',p.LastTrnDate) as DiffInMonth " & _
                     "  from Accounts a,AccountMaster b,TempAdVanceOverDuePending p where a.Acno between  " & mStartAcNo & "  and  " & _
                              mEndAcNo & " and a.Acno = b.Acno And a.status <> 9 " & _
                               " and a.AcNo = p.AcNo" & _
                               " and MONTHS_BETWEEN('" & GetDateStringForSQL(mWorkingDate) & "',p.LastTrnDate) >= " & DiffInMonth & " Order by a.AcNo "

            Else
                ExecuteQuery( _
                      "Select max(p.TrnDate) as LastTrnDate ,p.Acno into TempAdVanceOverDuePending" & _
                       " from MonthlyTransactions p where p.Acno between  " & mStartAcNo & "  and  " & _
                       mEndAcNo & " and p.CrDr <= 3  and p.Status  = 0" & _
                       " and p.Authorised = 1  and  p.TrnDate <= '" & GetDateStringForSQL(mWorkingDate) & "'" & _
                       " and p.BranchCode = " & BranchCode & "  Group by p.Acno ")


                ' datediff(mm, ...) counts month boundaries crossed, not elapsed months. A last
                ' transaction on the final day of one month and a working date on the first day of
                ' the next give 1, so the same threshold can list different accounts than the
                ' Oracle path does.
                strSql = "Select a.Acno,isnull(a.Name,'') as Name ,isnull(b.ClearBalance,0) as ClearBalance,p.LastTrnDate as  LastTransactionDate ," & _
                              " datediff(mm,p.LastTrnDate,'" & GetDateStringForSQL(mWorkingDate) & "') as DiffInMonth " & _
                               "  from Accounts a,AccountMaster b,TempAdVanceOverDuePending p where a.Acno between  " & mStartAcNo & "  and  " & _
                              mEndAcNo & " and a.Acno = b.Acno And a.status <> 9 " & _
                               " and a.AcNo = p.AcNo" & _
                                " and datediff(mm,p.LastTrnDate,'" & GetDateStringForSQL(mWorkingDate) & "') >= " & DiffInMonth & " Order by a.AcNo "

            End If
            
            ' The join to the temp table is an inner join, so an account with no qualifying
            ' transaction at all never appears, however long it has been idle.
            Rst = OpenDataTable(strSql)
            ' An empty result clears blnData and returns Nothing. The Finally drop still runs.
            If Rst.Rows.Count <= 0 Then
                blnData = False
                GetAdvanceOverDuePendingMonthReport = Nothing
                Exit Function
            End If
            ' GetReport loads template 10259 as an RPT file into objCall.m_Report. If it fails,
            ' blnData becomes False and Nothing is returned.
            If objCall.GetReport(10259, EnumClass.RptFileTypeEnum.RPT) Then
                ' Crystal matches the template's fields to the DataTable by column name, so the
                ' aliases in the SELECT must stay as they are.
                objCall.m_Report.Database.Tables(0).SetDataSource(Rst)
                ' Header objects are looked up by name in section 1 of PageHeaderArea1. If one is
                ' missing, the exception is swallowed, the remaining header assignments are
                ' skipped and the report is still returned.
                Try
                    With objCall.m_Report

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = RepTitle

                        ' Prints as "User ID : " followed by the user, a slash and the terminal,
                        ' for example "User ID : abc / 3".
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("UserId"), TextObject).Text = "User ID : " & userid & " / " & terminalid

                    End With
                Catch ex As Exception

                End Try
                blnData = True
                GetAdvanceOverDuePendingMonthReport = objCall.m_Report
            Else
                blnData = False
                GetAdvanceOverDuePendingMonthReport = Nothing
                Exit Function
            End If
        Catch ex1 As Exception
            ' Any failure is wrapped by LANVOVEXError with a label and the module name and
            ' rethrown to the caller.
            Throw LANVOVEXError(ex1, "getRefAccountBalance", g_modName)
        Finally
            ' The drop runs on every exit path, including the early returns. This lets the next
            ' SQL Server run create the table again with SELECT INTO.
            ExecuteQuery("Drop Table TempAdVanceOverDuePending")
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts in the number range whose balance is zero and whose opening date lies between
    ''' FromDate and ToDate. pBaseType chooses between two query shapes, and the currency, branch
    ''' and account-type arguments narrow the rows.
    ''' </summary>
    Public Function GetZeroBalanceReport(ByRef blnData As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal FromDate As Date, ByVal ToDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String, Optional ByVal pBaseType As Integer = 0, Optional ByVal pCurrency As String = "", Optional ByVal mStartBranchCode As Integer = 0, Optional ByVal mEndBranchCode As Integer = 0, Optional ByVal mStartAcType As Integer = 0, Optional ByVal mEndAcType As Integer = 0) As ReportDocument
        Dim rst As DataTable
        Dim objCall As clsCallReport
        Dim SqlStr As String
        Try

            ' Base type 6 reads only Accounts. It skips account numbers that appear in
            ' depositmaster with a status other than 9, and it tests and reports openingbalance
            ' instead of ClearBalance.
            If pBaseType = 6 Then
                SqlStr = " select BranchCode,AcNo,Name as AccountName,OpeningDate, " & _
                          " openingbalance as Balance " & _
                          " from accounts a where acno not in(select acno from depositmaster where status <> 9) and status <> 9 " & _
                          " and AcNo >= " & mStartAcNo & " and AcNo <= " & mEndAcNo & " and OpeningDate >= '" & GetDateStringForSQL(FromDate) & "' and OpeningDate <= '" & GetDateStringForSQL(ToDate) & "' and "
                ' GetIsNullForSQL supplies the database's null-replacement function, so a null
                ' opening balance counts as zero and the account is listed.
                SqlStr = SqlStr & GetIsNullForSQL() & "(openingbalance,0) = 0 " & _
                         " and basetype=" & pBaseType

                ' An empty currency or "ALL" leaves the currency unfiltered. Single quotes are
                ' doubled so a quote inside the code cannot end the SQL literal.
                If pCurrency <> "" And pCurrency <> "ALL" Then
                    SqlStr = SqlStr & " and currencycode='" & pCurrency.Replace("'", "''") & "' "
                End If
                ' The branch and account-type ranges are always applied. If a caller leaves the
                ' optional bounds at 0, this becomes "between 0 and 0" and only rows with code 0
                ' match.
                SqlStr = SqlStr & " and a.branchcode between " & mStartBranchCode & " and " & mEndBranchCode
                SqlStr = SqlStr & " and a.actype between " & mStartAcType & " and " & mEndAcType
            Else
                ' The other base types join AccountMaster and test ClearBalance instead. A null
                ' status is treated as 0, so it is not excluded as 9 is.
                SqlStr = " SElect a.BranchCode,a.AcNo,a.Name as AccountName,a.OpeningDate, " & GetIsNullForSQL() & "(b.ClearBalance,0) as Balance " & _
                         " From Accounts a,AccountMaster b where a.AcNo = b.AcNo And " & _
                         GetIsNullForSQL() & "(status, 0) <> 9 And " & GetIsNullForSQL() & "(b.ClearBalance,0) = 0" & _
                         " and a.AcNo >= " & mStartAcNo & " and a.AcNo <= " & mEndAcNo & " and a.OpeningDate >= '" & GetDateStringForSQL(FromDate) & "' and a.OpeningDate <= '" & GetDateStringForSQL(ToDate) & "'"

                ' A pBaseType of 0 means no base-type filter at all.
                If pBaseType > 0 Then
                    SqlStr = SqlStr & " and a.basetype=" & pBaseType
                End If

                If pCurrency <> "" And pCurrency <> "ALL" Then
                    SqlStr = SqlStr & " and a.currencycode='" & pCurrency.Replace("'", "''") & "' "
                End If
                SqlStr = SqlStr & " and a.branchcode between " & mStartBranchCode & " and " & mEndBranchCode
                SqlStr = SqlStr & " and a.actype between " & mStartAcType & " and " & mEndAcType
            End If


            rst = New DataTable
            rst = OpenDataTable(SqlStr)
            ' An empty table sets blnData to False and returns before any template is loaded.
            If rst.Rows.Count = 0 Then
                blnData = False
                GetZeroBalanceReport = Nothing
                Exit Function
            End If


            objCall = New clsCallReport
            ' Template 10289 is requested with GetReport's default file type. If it fails, Nothing
            ' is returned without touching blnData.
            If objCall.GetReport(10289) Then
                objCall.m_Report.Database.Tables(0).SetDataSource(rst)
                Try
                    With objCall.m_Report

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = RepTitle

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("UserId"), TextObject).Text = "User ID : " & userid & " / " & terminalid

                    End With
                Catch ex As Exception

                End Try
                blnData = True
            Else
                GetZeroBalanceReport = Nothing
                Exit Function
            End If

            ' Here blnData is set a second time, after the header block, and the bound report is
            ' returned.
            blnData = True
            GetZeroBalanceReport = objCall.m_Report
        Catch ex1 As Exception
            ' The exception is wrapped with a label and the module name and rethrown.
            Throw LANVOVEXError(ex1, "GetRDDueRegisterReport", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns one of three reports. repType 1 with ownBranch 1 gives a per-branch count and total
    ''' from Outwardreturn on template 13379. Any other repType 1 lists individual Outwardreturn
    ''' cheques, and other repType values list clearing transactions marked as returns; both of
    ''' these use template 10292.
    ''' </summary>
    Public Function GetClearingReturnList(ByRef blnData As Boolean, ByVal mFrBrcode As Short, ByVal mToBrcode As Short, ByVal mDetail As Short, ByVal mTrnDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal mRepTitle As String, Optional ByVal repType As Short = 0, Optional ByVal ownBranch As Short = 0) As ReportDocument
        Dim mstrSql As String
        Dim rsBranch As New DataTable
        Dim objCall As New clsCallReport

        Dim SqlStr As New Text.StringBuilder

        Try
            ' The template is loaded before the query is built. The ElseIf that loads 10292 is
            ' evaluated only when this summary case does not apply.
            If repType = 1 AndAlso ownBranch = 1 Then
                If (objCall.GetReport(13379)) Then

                    SqlStr.Append(" select count(c.chequeno) chequenumber,sum(c.amount) Amount,b.code branchCode,b.name branchName ")
                    SqlStr.Append(" from Outwardreturn C, clearingbanks cb,branchmaster b ,clearingbranches cr ")
                    SqlStr.Append(" where c.bankcode=cb.code and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and b.code=c.branchcode  ")
                    SqlStr.Append(" and b.citycode=cb.citycode and c.branchcode between " & mFrBrcode & " and " & mToBrcode & _
                                  " And c.trndate='" & GetDateStringForSQL(mTrnDate) & "'")
                    ' A null clearing branch becomes 0 and must still match a clearingbranches row
                    ' for the same bank, or the cheque drops out. Rows are grouped and ordered by
                    ' branch code.
                    SqlStr.Append(" and cb.clghouse1= '1' and cr.BankCode = c.BankCode and " & GetIsNullForSQL() & "(c.ClgBranchCode,0) = cr.Code group by b.Code ,b.name  order by b.Code ")

                    rsBranch = OpenDataTable(SqlStr.ToString)
                Else
                    GetClearingReturnList = Nothing
                    Exit Function
                End If
            ElseIf objCall.GetReport(10292) Then

                Select Case repType
                    Case 1
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' mDetail is repeated as a constant column named mDetails on every
                            ' row, so the template can read it as data.
                            SqlStr.Append(" select " & mDetail & " as mDetails," & GetIsNullForSQL() & "(c.ClgBranchCode,0) ClgBranch,cr.Name, ")
                            ' SORTCODE is the city code followed by the bank code and clearing
                            ' branch code, each left-padded with zeros to 3 digits. Bank 7 becomes
                            ' 007. The blanks that cast to char(10) adds to the city code are
                            ' trimmed.
                            SqlStr.Append(" rtrim(ltrim(cast(b.citycode as char(10)))) || lpad(rtrim(ltrim(cast(c.bankcode as char(10)))),3,'0') ")
                            ' A null clearing branch becomes 0 and is padded to "000".
                            SqlStr.Append(" || lpad(rtrim(ltrim(cast(" & GetIsNullForSQL() & "(c.clgbranchCode,0) as char(10)))),3,'0')  as SORTCODE ,   ")
                            SqlStr.Append(" c.bankcode,cb.name as Bname,c.chequeno chequenumber,c.amount,'' lotno,c.BranchCode,  ")
                            ' PRESBKBR uses the same three-part layout from the branch's own
                            ' clearing bank and branch codes. City 400, bank 12 and branch 5 give
                            ' "400012005".
                            SqlStr.Append(" rtrim(ltrim(cast(b.citycode as char(10)))) || LPAD(rtrim(ltrim(cast(b.selfbankclg as char(10)))),3,'0') ")
                            SqlStr.Append(" || LPAD(rtrim(ltrim(cast(b.selfbranchclg as char(10)))),3,'0')  as PRESBKBR,'' TrnCode  ")
                            SqlStr.Append(" from Outwardreturn C, clearingbanks cb,branchmaster b ,accounts at,clearingbranches cr ")
                            SqlStr.Append(" where c.bankcode=cb.code and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and b.code=c.branchcode  ")
                            SqlStr.Append(" and b.citycode=cb.citycode and c.acno=at.acno  and c.branchcode between " & mFrBrcode & " and " & mToBrcode & _
                                 " And c.trndate='" & GetDateStringForSQL(mTrnDate) & "'")
                            SqlStr.Append(" and cb.clghouse1= '1' and cr.BankCode = c.BankCode and " & GetIsNullForSQL() & "(c.ClgBranchCode,0) = cr.Code order by c.amount ")
                        Else
                            ' The SQL Server form pads with Right('0000000' + value, 3). Bank 7
                            ' gives '00000007', whose last three characters are '007'. The city
                            ' code is not trimmed after convert to char(3), so a shorter city code
                            ' keeps its trailing blanks inside SORTCODE.
                            SqlStr.Append(" select " & mDetail & " as mDetails," & GetIsNullForSQL() & "(c.ClgBranchCode,0) ClgBranch,cr.Name, ")
                            SqlStr.Append(" convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),c.bankcode))),3) ")
                            SqlStr.Append(" + Right('0000000' + rtrim(ltrim(convert(char(3)," & GetIsNullForSQL() & "(c.clgbranchCode,0)))),3)  as SORTCODE ,   ")
                            SqlStr.Append(" c.bankcode,cb.name as Bname,c.chequeno chequenumber,c.amount,'' lotno,c.BranchCode,  ")
                            SqlStr.Append(" convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbankclg))),3) ")
                            ' Only this SQL Server form also returns the cheque's account number
                            ' and account name.
                            SqlStr.Append(" + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbranchclg))),3)  as PRESBKBR,'' TrnCode,c.acno,at.name as AcName   ")
                            SqlStr.Append(" from Outwardreturn C, clearingbanks cb,branchmaster b ,accounts at,clearingbranches cr ")
                            SqlStr.Append(" where c.bankcode=cb.code and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and b.code=c.branchcode  ")
                            SqlStr.Append(" and b.citycode=cb.citycode and c.acno=at.acno  and c.branchcode between " & mFrBrcode & " and " & mToBrcode & _
                                 " And c.trndate='" & GetDateStringForSQL(mTrnDate) & "'")
                            SqlStr.Append(" and cb.clghouse1= '1' and cr.BankCode = c.BankCode and " & GetIsNullForSQL() & "(c.ClgBranchCode,0) = cr.Code order by c.amount ")
                        End If
                    ' All other repType values read clearingtransactions rows with crdr 2,
                    ' clearing type 6, returnindicator 1, locktrn 0 and type below 26 or equal to
                    ' 30, dated mTrnDate.
                    Case Else
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                            SqlStr.Append(" select " & mDetail & " as mDetails, c.ClgBranch,cr.Name, ")
                            SqlStr.Append(" rtrim(ltrim(cast(b.citycode as char(10)))) || LPAD(rtrim(ltrim(CAST(c.bankcode as char(10)))),3,'0') ")
                            SqlStr.Append(" || LPAD(rtrim(ltrim(cast(c.clgbranch as char(10)))),3,'0')  as SORTCODE ,   ")
                            SqlStr.Append(" c.bankcode,cb.name as Bname,c.chequenumber,c.amount,c.lotno,c.BranchCode,  ")
                            SqlStr.Append(" rtrim(ltrim(cast(b.citycode as char(10)))) || LPAD(rtrim(ltrim(cast(b.selfbankclg as char(10)))),3,'0') ")
                            SqlStr.Append(" || LPAD(rtrim(ltrim(cast(b.selfbranchclg as char(10)))),3,'0')  as PRESBKBR,MT.TrnCode  ")
                            SqlStr.Append(" from clearingtransactions c,clearingbanks cb,branchmaster b ,accounttype at, MICRTransactionCode MT , clearingbranches cr  ")
                            SqlStr.Append(" where c.bankcode=cb.code ")
                            ' NVL(c.status,10)=0 excludes a null status on Oracle. The SQL Server
                            ' form instead accepts ISNULL(c.status,0) between 0 and 2, which also
                            ' admits null and statuses 1 and 2.
                            SqlStr.Append(" and NVL(c.status,10)=0 and c.crdr=2 and c.authorised=1 and (c.type<26 or c.type=30) ")
                            SqlStr.Append(" and b.code=c.branchcode and b.citycode=cb.citycode and c.AcType=at.Code and at.BaseType=MT.BaseType ")
                            ' The correlated subquery keeps only the lowest TrnCode for each base
                            ' type, so each transaction yields one row. Through the inner join, a
                            ' base type with no MICR code removes its transactions from the list.
                            SqlStr.Append(" and MT.TrnCode = (select min(m2.TrnCode) from MICRTransactionCode m2 where m2.BaseType=MT.BaseType) ")
                            SqlStr.Append(" and c.locktrn=0  and c.branchcode between " & mFrBrcode & " and " & mToBrcode & " And ((c.trndate='" & GetDateStringForSQL(mTrnDate) & "' and c.clgtype=6) ) ")
                            SqlStr.Append(" and cb.clghouse1= '1'  And c.ClgType in (6) and (c.returnindicator=1 ) and cr.BankCode = c.BankCode and c.ClgBranch = cr.Code  ")
                        Else

                            SqlStr.Append(" select " & mDetail & " as mDetails, c.ClgBranch,cr.Name, ")
                            SqlStr.Append(" convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),c.bankcode))),3) ")
                            SqlStr.Append(" + Right('0000000' + rtrim(ltrim(convert(char(3),c.clgbranch))),3)  as SORTCODE ,   ")
                            SqlStr.Append(" c.bankcode,cb.name as Bname,c.chequenumber,c.amount,c.lotno,c.BranchCode,  ")
                            SqlStr.Append(" convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbankclg))),3) ")
                            SqlStr.Append(" + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbranchclg))),3)  as PRESBKBR, ")
                            ' The Oracle branch joins MICRTransactionCode on the lowest code per
                            ' base type. This subquery takes a single code per base type,
                            ' and without an order by, which one it takes is not fixed.
                            SqlStr.Append(" (select top 1 MT.TrnCode  from MICRTransactionCode MT where basetype=at.basetype) TrnCode ")
                            ' Left outer joins keep transactions that have no matching clearing
                            ' branch or account; their Name and AcName come back null. The Oracle
                            ' form drops such transactions through inner joins.
                            SqlStr.Append(",c.acno,a.name as AcName from clearingbanks cb,branchmaster b ,accounttype at, clearingtransactions c  left outer join clearingbranches cr on c.ClgBranch = cr.Code  and cr.BankCode = c.BankCode ")
                            SqlStr.Append(" left outer join Accounts a on c.acno=a.acno ")
                            SqlStr.Append(" where c.bankcode=cb.code ")
                            SqlStr.Append(" and ISNULL(c.status,0) between 0 and 2 and c.crdr=2 and c.authorised=1 and (c.type<26 or c.type=30) ")
                            SqlStr.Append(" and b.code=c.branchcode and b.citycode=cb.citycode and c.AcType=at.Code  ")
                            SqlStr.Append(" and c.locktrn=0  and c.branchcode between " & mFrBrcode & " and " & mToBrcode & " And ((c.trndate='" & GetDateStringForSQL(mTrnDate) & "' and c.clgtype=6) ) ")
                            SqlStr.Append(" and cb.clghouse1= '1'  And c.ClgType in (6) and (c.returnindicator=1 ) ")
                        End If
                End Select

                ' This shared execution serves both repType shapes built under template 10292.
                rsBranch = OpenDataTable(SqlStr.ToString)
            Else
                GetClearingReturnList = Nothing
                Exit Function
            End If
            ' The built SQL is logged only after a successful load and query. The early Nothing
            ' returns above skip the log.
            AddToLog("GetClearingReturnList", SqlStr.ToString)
            ' No rows means blnData is False and Nothing is returned.
            If rsBranch.Rows.Count = 0 Then
                blnData = False
                GetClearingReturnList = Nothing
                Exit Function
            End If


            Try
                ' This template's header objects are in section 0, not section 1, and carry their
                ' own names. If one is missing, the empty Catch skips the rest and the report is
                ' still returned.
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = mRepTitle
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                ' The date prints as two-digit day, abbreviated month name and four-digit year.
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = mTrnDate.ToString("dd-MMM-yyyy")
            Catch ex1 As Exception

            End Try

            ' The data is bound after the headers are filled. blnData is then set to True and the
            ' report is returned.
            objCall.m_Report.Database.Tables(0).SetDataSource(rsBranch)
            blnData = True
            GetClearingReturnList = objCall.m_Report
        Catch ex1 As Exception
            Throw LANVOVEXError(ex1, "GetClearingReturnList", g_modName)
        Finally
            SqlStr = Nothing

        End Try

    End Function
End Class
