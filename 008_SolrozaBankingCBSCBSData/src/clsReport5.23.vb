' Builds the credit clearing Crystal report. GetCreditClearing loads report 46 and assembles, as
' SQL text for SQL Server or Oracle, one detail query and two grouped summary queries (by account
' type and by transaction type). It fills the main report and two subreports, then sets the title,
' user and date text objects. On SQL Server it first asks DataCommon whether the stored-procedure
' path applies, and if so returns GetCreditClearing_SP's result instead. A monthly run first
' copies the filtered month-table rows into a temporary table named in mPKeyTmp, which later
' queries read and the Finally block drops. ApplyTrnType2 rewrites each finished query for
' system-generated runs, so it depends on the exact criteria text built earlier.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Data.OracleClient

Imports System.Transactions


Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBHelper

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns the loaded report with its data bound, or Nothing; blndata is set True on success
    ''' and False when report 46 cannot be loaded or the account-type summary is empty.
    ''' BookingCreditNormal picks the source and status: 1 reads clearingtransactions with status 0
    ''' (Booking), 3 reads status 3 (Clearing), 2 reads status 2 through the detail rows
    ''' (Normal-Posted). mMonthly switches the source to the month table for the mSMonth..mEMonth
    ''' range. mDateStr is only written into the title.
    ''' </summary>
    Public Function GetCreditClearing(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSAmt As Double, ByVal mEAmt As Double, ByVal mClgTypeCond As String, ByVal mintClgType As Short, ByVal mMonthly As Boolean, ByVal BookingCreditNormal As Short, ByVal mWorkingDate As Date, _
        ByVal mBranchCode As Integer, ByRef mDateStr As String, ByVal mAccountwise As Short, ByVal mSRec As Double, ByVal mERec As Double, ByVal mSMonth As Object, ByVal mEMonth As Object, ByVal mSelType As Short, ByVal mTerminal As Short, ByVal mDetail As Short, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal mblnBnkWiseTotal As Boolean = False, Optional ByVal mblnAcWise As Boolean = False, Optional ByVal mblnTrnTypeWise As Boolean = False, Optional ByVal mblnBankWise As Boolean = False, _
        Optional ByVal pDayEB As Integer = 0, _
        Optional ByVal pIncludeOtherBranchChq As Boolean = False, Optional pInclueOtherBr As Boolean = False, Optional ByVal selectedUserList As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim dt As New DataTable
        ' Reused for both summaries: first the account-type totals, then the transaction-type
        ' totals, each bound to its subreport before the next query overwrites this variable.
        Dim MultipleVouchers As New DataTable
        Dim RetObj As New clsCallReport
        ' Shared WHERE tail appended to the detail query and to both summary queries, so a filter
        ' added here reaches all three result sets.
        Dim mTrnCriteria As String = ""
        Dim mCity As Integer
        Dim mClgTypeStr As String = ""
        Dim mClgtypes As String
        Dim StrTitle As String

        ' Padded copy of the bare clearing-type list such as "  (1,2) ", kept after mClgTypeCond
        ' is turned into a predicate; the exact-text tests against "(3)" and "(0,1,2,3,4,5,6)"
        ' compare its trimmed form.
        Dim ClgTypeCond As String = ""

        Dim Str As String
        Dim subStr As String
        Dim Str1 As String = ""
        Dim subStr1 As DataTable

        Dim srtsystemUser As String
        Dim srtsystemUserName As String = ""
        Dim srtsystemUser_Name As String = ""
        Dim mStrCriteria As String

        Dim mQry As String
        Dim QrytPart As String = ""
        Dim mQry3 As String = ""
        Dim mQry4 As String = ""

        Dim mblnOldData As Boolean
        Dim SqlObj As New clsSqlServer
        ' Stays empty unless a monthly run builds a temporary table; the Finally block drops a
        ' table only when this holds a name.
        Dim mPKeyTmp As String = ""
        Dim tempTrnScreditclg As String = ""
        Dim DBObj As DataCommon
        mQry = ""

        mStrCriteria = ""
        Dim isNull As String

        ' Name of the database's null-replacement function, spliced before "(a.SystemGenerated,0)"
        ' and "(a.status,0)"; the later Replace calls rebuild the same text with it, so both sides
        ' must use this one value to match.
        isNull = GetIsNullForSQL()

        Dim mstrUserList As String = ""
        Try

            ' A supplied user list is rebuilt from integers only: "'12', 15,x" becomes "
            ' a.operator in (12,15)", and entries that do not parse are dropped. If none parse,
            ' the list is empty "()". Without a list, the inclusive range Fromuser..touser is
            ' used.
            If selectedUserList.Trim().Length > 0 Then
                Dim userCodes As New List(Of String)
                For Each userCode As String In selectedUserList.Split(","c)
                    Dim parsedCode As Integer
                    If Integer.TryParse(userCode.Trim().Trim("'"c), parsedCode) Then userCodes.Add(parsedCode.ToString())
                Next
                mstrUserList = " a.operator in (" & String.Join(",", userCodes) & ")"
            Else
                mstrUserList = " a.operator between " & Fromuser & " and " & touser
            End If

            ' Rebuilds the clearing-type list from integers. For example " ('1', 2 ) " trims to
            ' "'1', 2 ", splits into "'1'" and " 2 ", and becomes "(1,2)". This canonical,
            ' space-free form is what the later exact comparisons with "(3)" and "(0,1,2,3,4,5,6)"
            ' rely on.
            If Not String.IsNullOrWhiteSpace(mClgTypeCond) Then
                Dim clgCodes As New List(Of String)
                For Each clgCode As String In mClgTypeCond.Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
                    Dim parsedClg As Integer
                    If Integer.TryParse(clgCode.Trim().Trim("'"c), parsedClg) Then clgCodes.Add(parsedClg.ToString())
                Next
                mClgTypeCond = "(" & String.Join(",", clgCodes) & ")"
            End If


            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                DBObj = New DataCommon
                ' The flag returned for the GetCreditClearing procedure type decides whether the
                ' stored-procedure variant handles the whole request.
                mblnOldData = DBObj.ExecuteByStoredProcedure(EnumClass.StoredProcedureType.GetCreditClearing)
                DBObj = Nothing

                If mblnOldData = True Then
                    ' Receives the already normalised mClgTypeCond; leaving through Exit Function
                    ' still runs Finally, where mPKeyTmp is empty, so nothing is dropped.
                    GetCreditClearing = GetCreditClearing_SP(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mSacno, mEacno, mSAmt, mEAmt, mClgTypeCond, mintClgType, mMonthly, BookingCreditNormal, mWorkingDate, _
                       mBranchCode, mDateStr, mAccountwise, mSRec, mERec, mSMonth, mEMonth, mSelType, mTerminal, mDetail, Userid, TerminalId, _
                       mblnBnkWiseTotal, mblnAcWise, mblnTrnTypeWise, mblnBankWise, pDayEB, pIncludeOtherBranchChq)
                    Exit Function
                End If

            End If

            ' Reads the branch's city code; a NULL value gives 0, and with no row mCity keeps its
            ' default of 0.
            subStr1 = OpenDataTable("select citycode from branchmaster where code=" & mBranchCode, "", True)
            If subStr1.Rows.Count Then mCity = CInt(IIf(IsDBNull(subStr1.Rows(0).Item("CityCode")), 0, subStr1.Rows(0).Item("CityCode")))
            ' If either bound is not "ALL" (case-insensitive), the two codes form an inclusive
            ' text range with quotes doubled; From "ALL" and To "USD" therefore becomes between
            ' 'ALL' and 'USD'. Otherwise an always-true comparison keeps the following " and "
            ' joins valid.
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                mStrCriteria = " a.Currencycode between '" & Replace(pFromCurrency, "'", "''") & "' and '" & Replace(pToCurrency, "'", "''") & "'"
            Else
                mStrCriteria = " a.CurrencyCode = a.CurrencyCode "
            End If

            ' Every query and report step below runs only when report 46 loads; otherwise the Else
            ' branch returns Nothing with blndata False.
            If RetObj.GetReport(46, EnumClass.RptFileTypeEnum.Rpt, True) Then

                ' Bare "(1,2)" form, later used for the h.type filter on the union half of the
                ' monthly detail query.
                mClgTypeStr = mClgTypeCond

                If mClgTypeCond <> "" Then
                    ClgTypeCond = "  " & mClgTypeCond & " "
                    ' For Normal-Posted the type is tested on the detail row's g.type, otherwise
                    ' on a.clgtype; "(1,2)" becomes " and a.clgtype in (1,2)".
                    If BookingCreditNormal <> 2 Then
                        mClgTypeCond = " and a.clgtype in " & mClgTypeCond
                    Else
                        mClgTypeCond = " and g.type in " & mClgTypeCond & ""
                    End If
                End If

                ' A monthly run first copies the candidate rows from the month table into a
                ' temporary table, so the later joins run against that smaller set.
                If mMonthly = True Then

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ' The Oracle name joins a prefix, the 12-hour time as hhmmss, a number
                        ' from 0 to 999 and the terminal: 03:04:05 with Rnd 0.4567 and terminal 7
                        ' gives "TmpTrnSCreditClg0304054567". Any table of that name is dropped
                        ' first so CREATE TABLE AS can succeed.
                        mPKeyTmp = "TmpTrnSCreditClg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        DropTableExist(mPKeyTmp, True)
                        tempTrnScreditclg = " Create Table " & mPKeyTmp & " AS "
                    Else
                        ' The '#' prefix makes a SQL Server local temporary table, filled by
                        ' SELECT ... INTO placed between the select list and FROM.
                        mPKeyTmp = "#TmpTrnSCreditClg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        QrytPart = " Into " & mPKeyTmp & " "

                    End If

                    ' Copies month-table rows (table chosen from mSMonth) with type 1 to 25, crdr
                    ' 2, status other than 1, authorised 1, and amount, record number, account,
                    ' date and currency inside the requested ranges; all bounds are inclusive.
                    mQry3 = " " & tempTrnScreditclg & " select  *  " & QrytPart & " from " & GetTrnMonthTableName(mSMonth, True) & " a  " & _
                   " where a.type<26  and a.type>0 " & _
                     " and a.CurrencyAmount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & _
                   " and a.acno>=" & mSacno & " and a.acno <=" & mEacno & " and a.crdr=2 " & _
                   "  and a.status <> 1 and a.trndate>='" & GetDateStringForSQL(mSMonth, False) & "' and  a.trndate<='" & GetDateStringForSQL(mEMonth, False) & "' " & _
                  " and a.authorised = 1 and " & mStrCriteria & " "

                    If mSelType <> 0 Then
                        mQry3 = mQry3 & " and a.type=" & mSelType
                    End If

                    ' The head office branch sees every branch; any other branch sees only its own
                    ' rows.
                    If mBranchCode <> HOBRANCHCODE Then
                        mQry3 = mQry3 & " and a.branchcode = " & mBranchCode
                    End If

                    ' TrnType 1 keeps user entries and 2 keeps only system-generated ones, taking
                    ' in type 26 as the queries below do; any other value keeps both. A NULL
                    ' SystemGenerated counts as 0.
                    If TrnType = 1 Then
                        mQry3 = mQry3 & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        mQry3 = mQry3 & " and " & isNull & "(a.SystemGenerated,0)=1 "
                        mQry3 = Replace(mQry3, "a.type<26", "a.type<27")
                    End If

                    ' A terminal number below HOBRANCHCODE restricts rows to that entry node;
                    ' HOBRANCHCODE itself means all terminals, as the title text later states.
                    If mTerminal < HOBRANCHCODE Then
                        mQry3 = mQry3 & " and a.entrynode=" & mTerminal
                    End If


                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        Call ExecuteQuery(mQry3, True, 180)
                    Else
                        Call ExecuteQuery(mQry3, False, 180)
                    End If

                End If

                ' Booking and Clearing detail rows come straight from clearingtransactions, plus a
                ' union half from the temporary table for a monthly Clearing run.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 3 Then

                    ' mDetail and mAccountwise are emitted as the constant columns SummaryDetail
                    ' and ACTrn, so every detail row carries the layout options chosen for the
                    ' run.
                    mQry = " select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, a.branchcode,a.acno macno, p.basetype,a.actype as atype," & _
                                   "p.alphacode as mactype, " & _
                                   " s.name,t.name as tname,a.trndate,a.clgtype as type,a.bankcode,0 BatchAuto, "

                    Str = mQry

                    ' Both branches emit the same four department columns (real codes when
                    ' DeptStatus is 1, otherwise 0 and a blank), keeping the column list identical
                    ' for the report and for the union half.
                    If DeptStatus = 1 Then
                        Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                    Else
                        Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                    End If

                    ' Bank and branch names are looked up by the bank code and the city of the
                    ' transaction's branch; Oracle takes the first match with rownum < 2, SQL
                    ' Server with top 1.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        Str = Str & " (select ltrim(rtrim(z.name)) from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode and rownum < 2) as cname, " & _
                              "(select ltrim(rtrim(z.name)) from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode and rownum < 2) as bname, " & _
                              " a.clgbranch as branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.CurrencyAmount as amount, " & _
                              " " & isNull & "(h.creditsingleslip,'') as creditsingleslip , h.creditvoucherrefer,a.entrynode as node, " & _
                              " a.creditmultiindicator," & isNull & "(h.amount,0) as MultiCrAmt, " & _
                              " (select alphacode from users where code = a.operator) as opr, " & _
                              " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,h.creditacno,CRAC.Name CreditAcName " & _
                              " from clearingtransactions a "
                    Else
                        Str = Str & " (select top 1 ltrim(rtrim(z.name)) from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode) as cname, " & _
                              "(select top 1 ltrim(rtrim(z.name)) from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode) as bname, " & _
                                  " a.clgbranch as branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.CurrencyAmount as amount, " & _
                                  " isnull(h.creditsingleslip,'') as creditsingleslip , h.creditvoucherrefer,a.entrynode as node, " & _
                                  " a.creditmultiindicator,isnull(h.amount,0) as MultiCrAmt, " & _
                                  " (select alphacode from users where code = a.operator) as opr, " & _
                                  " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,h.creditacno,CRAC.Name CreditAcName " & _
                                  " from clearingtransactions a "
                    End If

                    If DeptStatus = 1 Then
                        ' The inner join to branchdepartments drops rows whose operator has no
                        ' matching department, so department mode can return fewer rows than the
                        ' plain report.
                        Str = Str & " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                    End If


                    ' h is the optional multiple-credit row matched on auto, trndate and
                    ' branchcode; CRAC gives the credit account's name and only joins a closed
                    ' account (status 9) whose closing date is on or after the start date. The
                    ' text ends at mStrCriteria, so mTrnCriteria is appended later with its own
                    ' leading " and".
                    Str = Str & " LEFT OUTER JOIN trnclgmultiplecredit h ON a.auto=h.auto AND a.trndate=h.trndate AND a.branchcode=h.branchcode" & _
                                " LEFT OUTER JOIN Accounts CRAC on h.creditacno = CRAC.ACNO and (CRAC.Status <> 9 or ( CRAC.Status = 9 and CRAC.ClosingDate >= '" & GetDateStringForSQL(mSMonth, False) & "')) " & _
                                " ,accounts s, accounttype p,transactiontype t " & _
                                " where a.acno = s.acno and p.currencyCode = s.CurrencyCode" & _
                                " and  p.code = s.actype and t.code = a.type and " & mstrUserList & " and " & _
                          " " & mStrCriteria


                    If TrnType = 1 Then
                        Str = Str & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        Str = Str & " and " & isNull & "(a.SystemGenerated,0)=1 "
                    End If

                    If DeptStatus = 1 Then
                        ' DeptSelection 1 narrows department mode to the single department
                        ' DeptVal.
                        If DeptSelection = 1 Then
                            Str = Str & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If

                    If mMonthly = True Then

                        ' Inside the Booking/Clearing branch this is true only for Clearing, which
                        ' adds the UNION ALL half over the temporary table.
                        If BookingCreditNormal = 2 Or BookingCreditNormal = 3 Then

                            ' This select must match the first half's columns in number and order
                            ' for UNION ALL; type, bank and branch come from the detail row h, and
                            ' the slip and voucher columns are blank.
                            mQry4 = " union all select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, a.branchcode,a.acno as macno," & _
                                        " p.basetype,a.actype as atype,p.alphacode as mactype, " & _
                                        " s.name,t.name as tname,a.trndate,h.type as type,h.bankcode,0 BatchAuto, "

                            If DeptStatus = 1 Then
                                mQry4 = mQry4 & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                            Else
                                mQry4 = mQry4 & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                            End If

                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                mQry4 = mQry4 & " (select ltrim(rtrim(z.name)) from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = h.bankcode and y.code=a.branchcode and rownum < 2) as cname, " & _
                                        "(select ltrim(rtrim(z.name)) from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=h.branch and z.bankcode=h.bankcode and y.code =a.branchcode and rownum < 2) as bname, " & _
                                        " h.branch as branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.CurrencyAmount as amount, " & _
                                        " ''as creditsingleslip , '' as creditvoucherrefer,a.entrynode as node, " & _
                                        " h.creditmultiindicator, 0 as MultiCrAmt," & _
                                        " (select alphacode from users where code = a.operator) as opr, " & _
                                        " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,h.acno creditacno,CRAC.Name CreditAcName " & _
                                        " from " & mPKeyTmp & " a "
                            Else

                                mQry4 = mQry4 & " (select top 1 ltrim(rtrim(z.name)) from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = h.bankcode and y.code=a.branchcode) as cname, " & _
                                        "(select top 1 ltrim(rtrim(z.name)) from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=h.branch and z.bankcode=h.bankcode and y.code =a.branchcode) as bname, " & _
                                       " h.branch as branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.CurrencyAmount as amount, " & _
                                       " ''as creditsingleslip , '' as creditvoucherrefer,a.entrynode as node, " & _
                                       " h.creditmultiindicator, 0 as MultiCrAmt," & _
                                       " (select alphacode from users where code = a.operator) as opr, " & _
                                       " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,h.acno creditacno,CRAC.Name CreditAcName " & _
                                       " from " & mPKeyTmp & " a "
                            End If


                            If DeptStatus = 1 Then
                                mQry4 = mQry4 & " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                            End If

                            ' In this half h is trnclgdetails rather than trnclgmultiplecredit,
                            ' and the credit account comes from h.acno.
                            mQry4 = mQry4 & " LEFT OUTER JOIN trnclgdetails h ON a.auto=h.auto AND a.trndate=h.trndate AND a.branchcode=h.branchcode " & _
                                        " LEFT OUTER JOIN Accounts CRAC on h.acno = CRAC.ACNO and (CRAC.Status <> 9 or ( CRAC.Status = 9 and CRAC.ClosingDate >= '" & GetDateStringForSQL(mSMonth, False) & "')) " & _
                                        " ,accounts s, accounttype p,transactiontype t " & _
                                        " where a.acno = s.acno and p.currencyCode = s.CurrencyCode" & _
                                        " and  p.code = s.actype and t.code = a.type and " & mstrUserList & " and " & _
                                      " " & mStrCriteria
                            ' Filters this half on the detail row's type using the bare list kept
                            ' before mClgTypeCond was rewritten.
                            If mClgTypeStr <> "" Then
                                mQry4 = mQry4 & " and h.type in " & mClgTypeStr
                            End If


                            If TrnType = 1 Then
                                Str = Str & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                            ElseIf TrnType = 2 Then
                                Str = Str & " and " & isNull & "(a.SystemGenerated,0) =1 "
                            End If

                            If DeptStatus = 1 Then
                                If DeptSelection = 1 Then
                                    mQry4 = mQry4 & " and BrnDept.Code =" & DeptVal & ""
                                End If
                            End If


                        End If

                    End If

                Else


                    ' Normal-Posted, or any value other than 1 and 3, reads type, bank, branch and
                    ' credit account from the detail rows g.
                    If mMonthly = True Then

                        mQry = " select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, " & _
                                " a.branchcode,a.acno as macno,p.basetype,a.actype as atype," & _
                                " p.alphacode as mactype, " & _
                                " s.name, t.name as tname,a.trndate,g.type,g.bankcode,0 BatchAuto, "

                        Str = mQry

                        If DeptStatus = 1 Then
                            Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                        Else
                            Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                        End If


                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' Bank and branch names carry their code in brackets, so bank name X
                            ' with code 12 shows as "X (12)"; Oracle concatenates with || and SQL
                            ' Server with +.
                            Str = Str & " (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar) || ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = g.bankcode and y.code=a.branchcode and rownum < 2) as cname, " & _
                              "(select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar) || ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=g.branch and z.bankcode=g.bankcode and y.code =a.branchcode and rownum < 2) as bname, " & _
                              " g.branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.amount, " & _
                              " 0 as creditsingleslip , ' ' as creditvoucherrefer, a.entrynode as node, " & _
                              " 0 as creditmultiindicator,0 as MultiCrAmt, " & _
                              " (select alphacode from users where code = a.operator) as opr, " & _
                              " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,g.acno creditacno,CRAC.Name CreditAcName " & _
                              " "
                        Else
                            Str = Str & " (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = g.bankcode and y.code=a.branchcode) as cname, " & _
                             "(select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=g.branch and z.bankcode=g.bankcode and y.code =a.branchcode) as bname, " & _
                             " g.branch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.amount, " & _
                             " 0 as creditsingleslip , ' ' as creditvoucherrefer, a.entrynode as node, " & _
                             " 0 as creditmultiindicator,0 as MultiCrAmt, " & _
                             " (select alphacode from users where code = a.operator) as opr, " & _
                             " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,g.acno creditacno,CRAC.Name CreditAcName " & _
                             " "
                        End If

                        ' The comma join to trnclgdetails g, with its match on auto, trndate and
                        ' branchcode in the WHERE clause, makes g required: temporary-table rows
                        ' without a detail row are left out. The CRAC outer join hangs off g.
                        Str = Str & "from " & mPKeyTmp
                        Str = Str & " a,accounts s, accounttype p,transactiontype t,trnclgdetails g LEFT OUTER JOIN Accounts CRAC on g.acno = CRAC.ACNO and (CRAC.Status <> 9 or ( CRAC.Status = 9 and CRAC.ClosingDate >= '" & GetDateStringForSQL(mSMonth, False) & "')) "

                        If DeptStatus = 1 Then
                            ' Department tables are comma-joined here, and their join conditions
                            ' are added to the WHERE clause below.
                            Str = Str & " , users u1 , branchdepartments BrnDept "
                        End If
                        Str = Str & " where a.acno = s.acno and a.acno = s.acno and p.currencyCOde = s.CurrencyCode" & _
                              " and  p.code = s.actype and t.code = a.type  and a.auto = g.auto and a.trndate = g.trndate and a.branchcode = g.branchcode and " & mstrUserList & " and " & _
                          mStrCriteria

                        If TrnType = 1 Then
                            Str = Str & " and " & isNull & "(a.SystemGenerated,0)<>1 "
                        ElseIf TrnType = 2 Then
                            Str = Str & " and " & isNull & "(a.SystemGenerated,0) =1 "
                        End If

                        If DeptStatus = 1 Then
                            Str = Str & " and a.Operator=u1.Code and u1.userdeptcode=BrnDept.Code"
                            If DeptSelection = 1 Then
                                Str = Str & " and BrnDept.Code =" & DeptVal & ""
                            End If
                        End If

                    Else

                        ' The daily variant left-joins g, so clearing rows without a detail row
                        ' still appear with NULL g columns.
                        mQry = " select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, " & _
                                " a.branchcode,a.acno as macno,p.basetype,a.actype as atype," & _
                                " p.alphacode as mactype, " & _
                                " s.name, t.name as tname,a.trndate,a.type,a.bankcode,0 BatchAuto, "

                        Str = mQry

                        If DeptStatus = 1 Then
                            Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                        Else
                            Str = mQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                        End If

                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            Str = Str & " (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar) || ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode and rownum < 2) as cname, " & _
                              "(select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar) || ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode and rownum < 2) as bname, " & _
                              " a.clgbranch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.amount, " & _
                              " 0 as creditsingleslip , ' ' as creditvoucherrefer, a.entrynode as node, " & _
                              " 0 as creditmultiindicator,0 as MultiCrAmt, " & _
                              " (select alphacode from users where code = a.operator) as opr, " & _
                              " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode "
                        Else

                            Str = Str & " (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode) as cname, " & _
                             "(select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode) as bname, " & _
                             " a.clgbranch,a.auto as autono,a.particulars,a.chequenumber,a.chequedate,a.amount, " & _
                             " 0 as creditsingleslip , ' ' as creditvoucherrefer, a.entrynode as node, " & _
                             " 0 as creditmultiindicator,0 as MultiCrAmt, " & _
                             " (select alphacode from users where code = a.operator) as opr, " & _
                             " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,g.acno creditacno,CRAC.Name CreditAcName  "
                        End If


                        Str = Str & " from clearingTransactions a "

                        If DeptStatus = 1 Then
                            Str = Str & " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                        End If

                        Str = Str & "  left outer join trnclgdetails g on a.auto = g.auto and a.trndate = g.trndate and a.branchcode = g.branchcode" & _
                                  " LEFT OUTER JOIN Accounts CRAC on g.acno = CRAC.ACNO and (CRAC.Status <> 9 or ( CRAC.Status = 9 and CRAC.ClosingDate >= '" & GetDateStringForSQL(mSMonth, False) & "'))" & _
                          " ,accounts s, accounttype p,transactiontype t " & _
                          " where a.acno = s.acno and a.acno = s.acno and p.currencyCOde = s.CurrencyCode" & _
                          " and  p.code = s.actype and t.code = a.type and " & mstrUserList & "  and " & _
                          " " & mStrCriteria


                        If TrnType = 1 Then
                            Str = Str & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                        ElseIf TrnType = 2 Then
                            Str = Str & " and " & isNull & "(a.SystemGenerated,0) =1 "
                        End If

                        If DeptStatus = 1 Then
                            If DeptSelection = 1 Then
                                Str = Str & " and BrnDept.Code =" & DeptVal & ""
                            End If
                        End If

                    End If

                End If

                StrTitle = "Credit Clearing "
                ' Keeps types 1 to 25; the exact text "a.type<26" is the anchor ApplyTrnType2
                ' rewrites to take in type 26.
                mTrnCriteria = mTrnCriteria & " and a.type<26  and a.type>0 "

                ' With other-branch cheques, a row passes if its account is in range, or if it
                ' belongs to mBranchCode with an account outside the range. With range 100..200
                ' and branch 5, account 150 passes from any branch and account 900 passes only
                ' from branch 5.
                If Not mMonthly And BookingCreditNormal = 1 And pIncludeOtherBranchChq = True Then

                    mTrnCriteria = mTrnCriteria & " and a.CurrencyAmount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec
                    mTrnCriteria = mTrnCriteria & " and ((a.acno>=" & mSacno & " and a.acno <=" & mEacno & ") or (a.branchcode = " & mBranchCode & " and a.acno not between " & mSacno & " and " & mEacno & ")) and a.crdr=2 "

                Else

                    mTrnCriteria = mTrnCriteria & " and a.CurrencyAmount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & _
                                     " and a.acno>=" & mSacno & " and a.acno <=" & mEacno & " and a.crdr=2 "

                End If

                If mTerminal < HOBRANCHCODE Then
                    mTrnCriteria = mTrnCriteria & " and a.entrynode=" & mTerminal
                End If

                ' Status and date rules per mode: monthly runs exclude status 1 within the date
                ' range, Clearing needs status 3, Booking needs status 0, both within the dates,
                ' and Normal-Posted needs status 2 with no date range here. A NULL status counts
                ' as 0.
                If mMonthly = True Then
                    mTrnCriteria = mTrnCriteria & " and a.status <> 1 and a.trndate>='" & GetDateStringForSQL(mSMonth, False) & "' and  a.trndate<='" & GetDateStringForSQL(mEMonth, False) & "'"
                ElseIf BookingCreditNormal = 3 Then
                    StrTitle = StrTitle & " (Clearing) "

                    mTrnCriteria = mTrnCriteria & " and " & isNull & "(a.status,0)=3 and a.trndate >='" & GetDateStringForSQL(mSMonth, False) & "' and  a.trndate<='" & GetDateStringForSQL(mEMonth, False) & "'"
                ElseIf BookingCreditNormal = 1 Then
                    StrTitle = StrTitle & " (Booking) "

                    mTrnCriteria = mTrnCriteria & "and " & isNull & "(a.status,0)=0 and a.trndate >='" & GetDateStringForSQL(mSMonth, False) & "' and  a.trndate<='" & GetDateStringForSQL(mEMonth, False) & "'"
                ElseIf BookingCreditNormal = 2 Then
                    StrTitle = StrTitle & " (Normal-Posted) "

                    mTrnCriteria = mTrnCriteria & " and " & isNull & "(a.status,0)=2 "
                    ' Normal-Posted filters on a.ClgType here because its mClgTypeCond targets
                    ' g.type and is not appended to this criteria text below.
                    If ClgTypeCond <> "" Then
                        mTrnCriteria = mTrnCriteria & " and a.ClgType in " & ClgTypeCond & "  "
                    End If
                End If

                ' Values outside 1 to 6 add no clearing name to the title.
                Select Case mintClgType
                    Case 1
                        StrTitle = StrTitle & "Normal Clearing"
                    Case 2
                        StrTitle = StrTitle & "Second Clearing"
                    Case 3
                        StrTitle = StrTitle & "High Value Clearing"
                    Case 4
                        StrTitle = StrTitle & "Instrument Clearing"
                    Case 5
                        StrTitle = StrTitle & "Special Clearing"
                    Case 6
                        StrTitle = StrTitle & "Return Clearing"
                End Select

                StrTitle = StrTitle & " As on Date " & mWorkingDate & " For Account Between " & mSacno & " And " & mEacno

                If mBranchCode <> HOBRANCHCODE Then
                    mTrnCriteria = mTrnCriteria & " and a.branchcode = " & mBranchCode
                End If

                If mSelType <> 0 Then
                    mTrnCriteria = mTrnCriteria & " and a.type=" & mSelType
                End If

                ' Must stay the last criterion with this exact spacing, because ApplyTrnType2
                ' finds " and a.authorised = 1 " and inserts its voucher-source filter after it.
                mTrnCriteria = mTrnCriteria & " and a.authorised = 1 "

                ' Completes the first (or only) half of the detail query with the shared criteria.
                Str = Str & mTrnCriteria

                ' For a monthly Clearing run the detail becomes first half + type filter + union
                ' half + criteria again, so both halves get the same filters. mTrnCriteria then
                ' takes the type filter too, so the summaries built below are limited to the same
                ' clearing types.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 3 Then
                    If mMonthly = True Then
                        Str = Str & mClgTypeCond & mQry4 & mTrnCriteria
                    Else
                        Str = Str & mClgTypeCond & " "
                    End If
                    If BookingCreditNormal <> 2 Then
                        mTrnCriteria = mTrnCriteria & mClgTypeCond & " "
                    End If

                End If


                ' The ORDER BY comes after any union and sorts the whole result, by account when
                ' mAccountwise is 1 and otherwise by record number; the Oracle form names the
                ' select-list aliases.
                If mAccountwise = 1 Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        Str = Str & "order by macno,CurrencyCode,basetype,atype"
                    Else
                        Str = Str & "order by a.acno,a.CurrencyCode,p.basetype,a.actype"
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        Str = Str & "order by autono,CurrencyCode,basetype,atype,node"
                    Else
                        Str = Str & "order by a.auto,a.CurrencyCode,p.basetype,a.actype,a.entrynode"
                    End If
                End If

                StrTitle = StrTitle & " And Date Selected is " & mDateStr

                If mTerminal = HOBRANCHCODE Then
                    StrTitle = StrTitle & ", For All Terminals"
                Else

                    StrTitle = StrTitle & ", For Terminal No: " & mTerminal

                End If

                ' Only a single-code list from 1 to 6 gets a name; several codes, including the
                ' full list, show "ALl".
                If ClgTypeCond <> "" Then
                    If ClgTypeCond.ToString.Trim = "(1)" Then
                        mClgtypes = "Normal"
                    ElseIf ClgTypeCond.ToString.Trim = "(2)" Then
                        mClgtypes = "Second Clearing"
                    ElseIf ClgTypeCond.ToString.Trim = "(3)" Then
                        mClgtypes = "High Value"
                    ElseIf ClgTypeCond.ToString.Trim = "(4)" Then
                        mClgtypes = "Instrument"
                    ElseIf ClgTypeCond.ToString.Trim = "(5)" Then
                        mClgtypes = "Special"
                    ElseIf ClgTypeCond.ToString.Trim = "(6)" Then
                        mClgtypes = "Return"
                    Else
                        mClgtypes = "ALl"
                    End If

                    StrTitle = StrTitle & " Clearing Type: " & mClgtypes

                End If

                ' The row loop below reads these columns by position: 0 is the sum, 2 the account
                ' name, 3 the alpha code and 4 the count. The two aggregates share the alias
                ' "amount", so names cannot tell them apart.
                srtsystemUser = "select sum(a.currencyAmount)as amount,a.actype,p.accountname,p.alphacode,count(a.currencyAmount)as amount,a.currencyCode "

                If DeptStatus = 1 Then
                    srtsystemUser = srtsystemUser & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                Else
                    srtsystemUser = srtsystemUser & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                End If

                srtsystemUser = srtsystemUser & " from "

                ' Booking and Normal-Posted summaries read clearingtransactions directly, even in
                ' a monthly run.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 2 Then

                    mClgTypeCond = Replace(mClgTypeCond, "g.type", "a.type")

                    srtsystemUser = srtsystemUser & " clearingtransactions a "

                    If DeptStatus = 1 Then
                        srtsystemUser = srtsystemUser & " LEFT OUTER JOIN users u1 ON a.Operator=u1.Code INNER JOIN branchdepartments BrnDept ON u1.userdeptcode=BrnDept.Code "
                    End If

                    ' Account types above 2 match on code alone, while types 2 and below must also
                    ' match the transaction's currency.
                    srtsystemUser = srtsystemUser & " LEFT OUTER JOIN trnclgmultiplecredit h ON a.auto=h.auto AND a.trndate=h.trndate AND a.branchcode=h.branchcode" & _
                                    " ,accounts s, accounttype p where a.acno = s.acno and " & _
                                 " ((a.actype=p.code and a.actype>2) or (a.actype=p.code and a.actype<=2 and a.currencycode=p.currencycode))" & _
                                 "and p.code = s.actype and p.currencycode = s.currencycode  and " & _
                                 mstrUserList & " " & mTrnCriteria


                    If TrnType = 1 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0)<>1 "
                    ElseIf TrnType = 2 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0)=1 "
                    End If

                    If DeptStatus = 1 Then
                        If DeptSelection = 1 Then
                            srtsystemUser = srtsystemUser & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If


                Else

                    ' Clearing and other modes total from the detail rows: the temporary table
                    ' when monthly, otherwise dailytransactions joined to TrnClgDetails.
                    If mMonthly = True Then
                        srtsystemUser = srtsystemUser & mPKeyTmp & " a,accounttype p, TrnClgDetails g "
                        If DeptStatus = 1 Then
                            srtsystemUser = srtsystemUser & ", branchdepartments BrnDept,users as U1"
                        End If
                        srtsystemUser = srtsystemUser & " where p.code=a.actype "

                        If DeptStatus = 1 Then
                            srtsystemUser = srtsystemUser & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                            If DeptSelection = 1 Then
                                srtsystemUser = srtsystemUser & " and BrnDept.Code =" & DeptVal & ""
                            End If
                        End If

                        srtsystemUser = Replace(srtsystemUser, "" & isNull & "(a.status,0)=3", "" & isNull & "(a.status,0)=0")

                    Else

                        ' For clearing type "(3)" or the full list, ClearingTransactions c is
                        ' joined so its status can be read: a clearing row points at its daily
                        ' entry, and so at that entry's TrnClgDetails row, through ValueAuto and
                        ' ValueDate. The c.clgType text is appended straight after the join and so
                        ' becomes part of that ON clause. It limits which c rows join, not which
                        ' rows are summed.
                        If ClgTypeCond.ToString.Trim = "(3)" Or ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then
                            srtsystemUser = srtsystemUser & "dailytransactions a,accounttype p, TrnClgDetails g left outer join ClearingTransactions c on g.auto = c.valueauto and g.trndate = c.valuedate and g.branchcode = c.branchcode "
                            If mMonthly = False Then
                                If ClgTypeCond.ToString.Trim = "(3)" Then
                                    srtsystemUser = srtsystemUser & " and c.clgType in (3)"
                                ElseIf ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then
                                    srtsystemUser = srtsystemUser & " and c.clgType in (0,1,2,3,4,5,6)"
                                End If
                            End If
                        Else
                            srtsystemUser = srtsystemUser & "dailytransactions a,accounttype p, TrnClgDetails g "
                        End If

                        If DeptStatus = 1 Then
                            srtsystemUser = srtsystemUser & ", branchdepartments BrnDept,users as U1"
                        End If

                        srtsystemUser = srtsystemUser & " where p.code=a.actype "

                        ' -- important as we are fetching from TRNCLGDETAILS
                        If TrnType = 1 Then
                            srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                        ElseIf TrnType = 2 Then
                            srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0)=1 "
                        End If

                        If DeptStatus = 1 Then
                            srtsystemUser = srtsystemUser & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                            If DeptSelection = 1 Then
                                srtsystemUser = srtsystemUser & " and BrnDept.Code =" & DeptVal & ""
                            End If
                        End If

                    End If

                    ' Ties each row to its detail row on auto, trndate and branchcode, then
                    ' applies the user filter and the shared criteria.
                    srtsystemUser = srtsystemUser & " and a.auto = g.auto and a.trndate = g.trndate and a.branchcode = g.branchcode " & _
                                                    "  and " & mstrUserList & " " & mTrnCriteria

                    ' The clearing-type filter taken into mTrnCriteria now tests the detail row,
                    ' so " and a.clgtype in (1,2)" becomes " and g.type in (1,2)".
                    srtsystemUser = Replace(srtsystemUser, "a.clgtype", "g.type")

                    ' Moves the status test to the joined clearing row c. For "(3)" only c.status
                    ' 3 passes. For the full list, status 3 or 0 passes, and since c is
                    ' outer-joined, a detail row with no matching c has NULL status, counts as 0,
                    ' and is kept.
                    If mMonthly = False Then

                        If ClgTypeCond.ToString.Trim = "(3)" Then
                            srtsystemUser = Replace(srtsystemUser, "" & isNull & "(a.status,0)=3", "" & isNull & "(c.status,0)=3")
                        ElseIf ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then

                            srtsystemUser = Replace(srtsystemUser, "" & isNull & "(a.status,0)=3", "( " & isNull & "(c.status,0)=3 or " & isNull & "(c.status,0)=0 )")
                        End If

                    End If

                End If

                ' p.basetype is grouped though not selected, so an account type and currency can
                ' give one row per base type; department mode also groups by department.
                If DeptStatus = 1 Then
                    srtsystemUser = srtsystemUser & " group by BrnDept.code,BrnDept.descr,p.basetype,a.actype,p.accountname,p.alphacode,a.currencyCode "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        srtsystemUser = srtsystemUser & " order by CurrencyCode,Actype "
                    Else
                        srtsystemUser = srtsystemUser & " order by a.CurrencyCode,a.Actype "
                    End If
                Else
                    srtsystemUser = srtsystemUser & " group by p.basetype,a.actype,p.accountname,p.alphacode,a.currencyCode  "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        srtsystemUser = srtsystemUser & " order by CurrencyCode,Actype "
                    Else
                        srtsystemUser = srtsystemUser & " order by a.CurrencyCode,a.Actype "
                    End If
                End If

                ' Applied after GROUP BY and ORDER BY are added; the rewrite only touches the
                ' criteria text, so its position in the string does not matter.
                If TrnType = 2 Then
                    srtsystemUser = ApplyTrnType2(srtsystemUser, pDayEB)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    MultipleVouchers = OpenDataTable(srtsystemUser, "", True)
                Else
                    MultipleVouchers = OpenDataTable(srtsystemUser, "", False)
                End If

                AddToLog("GetCreditClearing-Summ", srtsystemUser)

                ' An empty account-type summary ends the run: blndata becomes False, the function
                ' returns Nothing, and Finally still drops any temporary table.
                If MultipleVouchers.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function
                End If

                ' Any failure to bind the subreport, for example when the report has no subreport
                ' of that name, is ignored and the run goes on.
                Try
                    RetObj.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(MultipleVouchers)
                Catch ex As Exception

                End Try

                Dim mAcBalance As Double = 0
                Dim mNoofVchrs As Integer = 0

                ' Each line is the account name padded or cut to 20 characters, the alpha code to
                ' 10, then " - ", the currency, the count right-aligned in 5 and the sum in 15
                ' with two decimals. Count 3 and sum 1500.5 end as "    3" and "        1500.50".
                For Each dr As DataRow In MultipleVouchers.Rows

                    srtsystemUserName = Left(dr(2) + Space(20), 20) & " " & Left(dr(3) + Space(10), 10)
                    srtsystemUser_Name = " - " & dr("currencycode") & Right(Space(5) & dr(4).ToString, 5) & " " & Right(Space(15) & (CDbl(dr(0))).ToString("#############0.00"), 15)


                    Str1 = Str1 & srtsystemUserName & " " & srtsystemUser_Name & vbCrLf

                    mNoofVchrs = mNoofVchrs + dr(4)
                    mAcBalance = mAcBalance + dr(0)

                Next

                ' Holds the account-type text for the AcSummary formula; the counters are zeroed
                ' before the transaction-type loop adds into them again.
                subStr = Str1
                mNoofVchrs = 0
                mAcBalance = 0

                ' This is Summary Part which has to be changed

                srtsystemUser = "select sum(a.currencyAmount)as amount,t.name,count(a.currencyAmount)as amount,a.CurrencyCode "

                ' Second summary, totals per transaction-type name and currency. Its loop reads
                ' column 0 as the sum, 1 as the name and 2 as the count, and it carries the same
                ' department columns as the first.
                If DeptStatus = 1 Then
                    srtsystemUser = srtsystemUser & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                Else
                    srtsystemUser = srtsystemUser & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                End If


                srtsystemUser = srtsystemUser & " From "

                ' Booking and Normal-Posted read clearingtransactions; their shared criteria are
                ' added together with the GROUP BY below.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 2 Then

                    srtsystemUser = srtsystemUser & "clearingtransactions a, transactiontype t"

                    If DeptStatus = 1 Then
                        srtsystemUser = srtsystemUser & ", branchdepartments BrnDept,users as U1"
                    End If

                    srtsystemUser = srtsystemUser & " where a.type=t.code " & _
                                                    " and " & mstrUserList & " "

                    If TrnType = 1 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0) =1 "
                    End If

                    If DeptStatus = 1 Then
                        srtsystemUser = srtsystemUser & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                        If DeptSelection = 1 Then
                            srtsystemUser = srtsystemUser & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If

                Else

                    ' Other modes total from the detail rows, with the same optional outer join to
                    ' ClearingTransactions c as the account-type summary.
                    If mMonthly = True Then
                        srtsystemUser = srtsystemUser & mPKeyTmp & " a,transactiontype t, TrnClgDetails g "
                    Else

                        If ClgTypeCond.ToString.Trim = "(3)" Or ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then
                            srtsystemUser = srtsystemUser & "dailytransactions a,transactiontype t, TrnClgDetails g  left outer join ClearingTransactions c on g.auto = c.valueauto and g.trndate = c.valuedate and g.branchcode = c.branchcode  "

                            If mMonthly = False Then
                                If ClgTypeCond.ToString.Trim = "(3)" Then
                                    srtsystemUser = srtsystemUser & " and c.clgType in (3) "
                                ElseIf ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then
                                    srtsystemUser = srtsystemUser & " and c.clgType in (0,1,2,3,4,5,6) "
                                End If
                            End If
                        Else
                            srtsystemUser = srtsystemUser & "dailytransactions a,transactiontype t, TrnClgDetails g "
                        End If


                    End If

                    If DeptStatus = 1 Then
                        srtsystemUser = srtsystemUser & ", branchdepartments BrnDept,users as U1"
                    End If

                    ' These branches add mTrnCriteria here, and the GROUP BY step below appends it
                    ' once more, so these queries carry the shared criteria twice.
                    srtsystemUser = srtsystemUser & " where a.type=t.code and a.auto = g.auto" & _
                                                    " and a.trndate = g.trndate and a.branchcode = g.branchcode  and " & mstrUserList & " " & mTrnCriteria


                    If TrnType = 1 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        srtsystemUser = srtsystemUser & " and " & isNull & "(a.SystemGenerated,0) =1 "
                    End If

                    If DeptStatus = 1 Then
                        srtsystemUser = srtsystemUser & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                        If DeptSelection = 1 Then
                            srtsystemUser = srtsystemUser & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If

                End If


                ' The shared criteria, including the clearing-type filter, sit right before GROUP
                ' BY, so each row is one transaction-type name in one currency.
                If DeptStatus = 1 Then
                    srtsystemUser = srtsystemUser & mTrnCriteria & " group by BrnDept.code,BrnDept.descr,t.name,a.currencyCode "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        srtsystemUser = srtsystemUser & " order by CurrencyCode "
                    Else
                        srtsystemUser = srtsystemUser & " order by a.CurrencyCode "

                    End If

                Else
                    srtsystemUser = srtsystemUser & mTrnCriteria & " group by t.name,a.currencyCode "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        srtsystemUser = srtsystemUser & " order by CurrencyCode "
                    Else
                        srtsystemUser = srtsystemUser & " order by a.CurrencyCode "
                    End If
                End If

                srtsystemUserName = ""

                srtsystemUser_Name = ""
                Str1 = ""

                ' Outside Booking and Normal-Posted, the clearing-type filter is moved to the
                ' detail row's g.type, as in the first summary.
                If BookingCreditNormal <> 1 And BookingCreditNormal <> 2 Then
                    srtsystemUser = Replace(srtsystemUser, "a.clgtype", "g.type")
                End If

                ' Changes text only where "(a.status,0)=3" appears, that is in a daily Clearing
                ' run; other modes pass through unchanged.
                If mMonthly = False Then

                    If ClgTypeCond.ToString.Trim = "(3)" Then
                        srtsystemUser = Replace(srtsystemUser, "" & isNull & "(a.status,0)=3", "" & isNull & "(c.status,0)=3")
                    ElseIf ClgTypeCond.ToString.Trim = "(0,1,2,3,4,5,6)" Then

                        srtsystemUser = Replace(srtsystemUser, "" & isNull & "(a.status,0)=3", "(" & isNull & "(c.status,0)=3 or " & isNull & "(c.status,0)=0)")
                    End If

                End If

                If TrnType = 2 Then
                    srtsystemUser = ApplyTrnType2(srtsystemUser, pDayEB)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    MultipleVouchers = OpenDataTable(srtsystemUser, "", True)
                Else
                    MultipleVouchers = OpenDataTable(srtsystemUser, "", False)
                End If

                AddToLog("GetCreditClearing-Summ", srtsystemUser)
                Try
                    RetObj.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(MultipleVouchers)
                Catch ex As Exception

                End Try
                ' Lines use the type name padded or cut to 25 characters, then the currency, a
                ' 5-wide count and a 15-wide two-decimal sum, as in the account-type lines.
                If MultipleVouchers.Rows.Count <> 0 Then

                    For Each drVchr As DataRow In MultipleVouchers.Rows

                        srtsystemUserName = Left(drVchr(1) + Space(25), 25)
                        srtsystemUser_Name = " - " & drVchr("currencycode") & Right(Space(5) & drVchr(2).ToString, 5) & " " & Right(Space(15) & (CDbl(drVchr(0))).ToString("#############0.00"), 15)

                        Str1 = Str1 & srtsystemUserName & srtsystemUser_Name & vbCrLf
                        mAcBalance = mAcBalance + drVchr(0)
                        mNoofVchrs = mNoofVchrs + drVchr(2)

                    Next

                    ' GetLineBreak converts the vbCrLf-separated lines for the formula field; with
                    ' no rows the field is set empty so no old summary text remains.
                    RetObj.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = GetLineBreak(Str1)

                Else

                    RetObj.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = ""

                End If

                ' These text objects are set outside any inner Try, so a report missing one of
                ' them fails the whole call through the outer Catch.
                CType(RetObj.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(RetObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrTitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")

                Try
                    ' Only the system date and time object may be missing; that failure is
                    ' ignored.
                    CType(RetObj.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception
                End Try

                CType(RetObj.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId

                ' Fills the account-type formula from the text kept at subStr.
                RetObj.m_Report.DataDefinition.FormulaFields("AcSummary").Text = GetLineBreak(subStr)


                ' The detail query gets the same system-generated rewrite as both summaries, so
                ' the three result sets stay consistent.
                If TrnType = 2 Then
                    Str = ApplyTrnType2(Str, pDayEB)
                End If

                AddToLog("GetCreditClearing", Str)

                ' The detail rows run last, after both summaries have been bound.
                dt = OpenDataTable(Str, "", True)

                ' With no detail rows the result is Nothing even though the summaries were filled.
                If dt.Rows.Count <= 0 Then
                    GetCreditClearing = Nothing
                    Exit Function
                End If

                ' Only here is the main table bound and the report handed back, with blndata True.
                RetObj.m_Report.Database.Tables(0).SetDataSource(dt)
                GetCreditClearing = RetObj.m_Report

                blndata = True

            Else

                ' Report 46 could not be loaded, so no query was built or run.
                blndata = False
                GetCreditClearing = Nothing

            End If
        Catch Ex As Exception

            ' Every error is rethrown through LANVOVEXError, and Finally still runs.
            Throw LANVOVEXError(Ex, "GetCreditClearing", g_modName, True)

        Finally

            ' Runs on success, early exit and exception alike, so a temporary table from a monthly
            ' run is always dropped once its name was set.
            If mPKeyTmp.Trim <> "" Then
                DropTableExist(mPKeyTmp, True)
            End If

            ' Only the local wrapper is released; a returned m_Report stays referenced by the
            ' caller.
            RetObj = Nothing

            ' The local data tables are emptied and disposed on every exit path, including errors.
            If Not IsNothing(dt) Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            If Not IsNothing(subStr1) Then
                subStr1.Clear()
                subStr1.Dispose()
                subStr1 = Nothing
            End If


            If Not IsNothing(MultipleVouchers) Then
                MultipleVouchers.Clear()
                MultipleVouchers.Dispose()
                MultipleVouchers = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' The system-generated (TrnType 2) rewrite of a finished query: "a.type<26" becomes
    ''' "a.type<27", and pDayEB 1 or 2 adds the VoucherTakenFrom filter after
    ''' " and a.authorised = 1 ". Used for both summaries and the detail query.
    ''' </summary>
    Private Shared Function ApplyTrnType2(ByVal sql As String, ByVal pDayEB As Integer) As String
        ' Plain text replacement: "a.type<26  and a.type>0" becomes "a.type<27  and a.type>0",
        ' taking in type 26. A query without that text is left as it is.
        sql = Replace(sql, "a.type<26", "a.type<27")
        ' pDayEB 1 adds a single voucher source and 2 adds two; any other value adds nothing.
        ' Replace changes every occurrence, so both halves of a union detail query get the filter.
        ' Without the exact anchor text, no filter is added.
        If pDayEB = 1 Then
            sql = Replace(sql, " and a.authorised = 1 ", " and a.authorised = 1 and a.VoucherTakenFrom = 195 ")
        ElseIf pDayEB = 2 Then
            sql = Replace(sql, " and a.authorised = 1 ", " and a.authorised = 1 and a.VoucherTakenFrom in (191,192 ) ")
        End If
        ' Returns the rewritten text; the method keeps no state, so it can be applied to each
        ' query on its own.
        Return sql
    End Function

End Class
