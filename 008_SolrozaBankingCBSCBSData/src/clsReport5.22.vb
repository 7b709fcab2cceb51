' Builds the credit-clearing bank-wise scroll as a Crystal report, either by handing every
' argument to a stored-procedure variant on SQL Server or by composing detail and summary SQL text
' from the filter arguments. A shared filter string is appended to the detail query and to each
' summary query, so the summary text and the detail rows are drawn under the same conditions. Up
' to three summary passes (account type, transaction type and bank) each produce a fixed-width
' text block. The blocks are joined and written into report formula fields, and the detail rows
' are then bound as the report's data source. CheckedClgTypeList validates the clearing-type list
' before any SQL is built. A temporary table created for monthly runs is dropped in the Finally
' block whenever a name for it was generated.
Imports Solroza.Banking.CBS.CBSData.clsCommon
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports VstlCKBarcode128
Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns the loaded report with its detail rows bound, or Nothing in three cases: the report
    ''' definition cannot be loaded, a summary pass finds no rows, or the detail query is empty.
    ''' blndata is set to False in the first two of those cases and to True on success.
    ''' BookingCreditNormal chooses the source: 1 or 3 read ClearingTransactions, and any other
    ''' value reads daily or monthly transactions joined to trnclgdetails. This method only reads
    ''' mDateStr, into the report title.
    ''' </summary>
    Function GetBankWiseClgScroll(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, _
                            ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, _
                            ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSAmt As Double, ByVal mEAmt As Double, ByVal mClgTypeCond As String, ByVal mintClgType As Short, ByVal mMonthly As Boolean, _
                            ByVal BookingCreditNormal As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByRef mDateStr As String, ByVal mAccountwise As Short, ByVal mSRec As Double, _
                            ByVal mERec As Double, ByVal mSDate As Date, ByVal mEDate As Date, ByVal mAcWise As Boolean, ByVal mTypWise As Boolean, ByVal mBnkWise As Boolean, _
                            ByVal mSelType As String, ByVal mTerminal As Short, ByVal mDetail As Short, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal pDayEB As Integer = 0) _
                             As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsBnk As New DataTable
        Dim rsDetls As New DataTable
        Dim tmpCrQry As String
        Dim clsRep As New clsCallReport
        Dim mClgType As Short
        Dim dataCmd As DataCommon
        Dim tQry As String
        Dim tmpHead As String
        Dim tmpSort As String = ""
        Dim tmpSummType As Short

        Dim maxRecLen As Short
        Dim BSumm As String
        Dim ASumm As String
        Dim tmpJoin As String
        Dim tmpTotalAmt As Decimal
        Dim Totalcount As Integer
        Dim tmpSumQry As String
        Dim tmpStr As String = ""
        Dim tmpStrTrn As String = ""
        Dim tmpStrClgBank As String = ""
        Dim tmpPer As String = ""
        Dim tmpAcSumm As String = ""
        Dim tmpBnkSumm As String = ""
        Dim tmpJoinBnk As String = ""
        Dim tmpStr1 As String = ""
        Dim TmpBinary As Object = ""
        Dim FinalCreateQuery As String = ""
        Dim bnkWiseClgCrBinary As String = ""
        Dim blnDayEB As Boolean = False
        Try

            ' On SQL Server, DataCommon reports whether this report runs through its stored
            ' procedure. When it does, every argument is forwarded unchanged to
            ' GetBankWiseClgScroll_SP and none of the inline SQL below is built; any other
            ' database type always takes the inline path.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                dataCmd = New DataCommon
                blnDayEB = dataCmd.ExecuteByStoredProcedure(EnumClass.StoredProcedureType.Report_BankWiseClgScroll)
                dataCmd = Nothing
                If blnDayEB = True Then
                    Return GetBankWiseClgScroll_SP(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mSacno, mEacno, mSAmt, mEAmt, _
                                                                    mClgTypeCond, mintClgType, mMonthly, BookingCreditNormal, mWorkingDate, mBranchCode, mDateStr, mAccountwise, mSRec, mERec, mSDate, mEDate, mAcWise, mTypWise, mBnkWise, mSelType, _
                                                                    mTerminal, mDetail, Userid, TerminalId, pDayEB)
                End If
            End If

            ' Rejects a malformed clearing-type list before it is concatenated into several WHERE
            ' clauses. The value comes back unchanged, so an empty string still means no
            ' clearing-type filter.
            mClgTypeCond = CheckedClgTypeList(mClgTypeCond)

            ' The currency filter is a BETWEEN on upper-cased, trimmed codes with single quotes
            ' doubled, used when either bound is anything other than ALL in any letter case. For
            ' example, "usd" and "ALL" give between 'USD' and 'ALL'. Otherwise a self-comparison
            ' stands in, so the later " and " concatenations stay valid SQL.
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                tmpStrTrn = " Upper(a.CurrencyCode) between '" & Replace(pFromCurrency.ToUpper.Trim, "'", "''") & "' and '" & Replace(pToCurrency.ToUpper.Trim, "'", "''") & "'"
            Else
                tmpStrTrn = " Upper(a.CurrencyCode) = Upper(a.CurrencyCode) "
            End If

            ' The report definition is loaded by numeric id into clsRep.m_Report; if loading
            ' fails, nothing else runs and blndata is False.
            If (clsRep.GetReport(77, EnumClass.RptFileTypeEnum.CrystalReport, True)) Then

                If mMonthly = True Then
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' The table name joins the clock time, a random number below 1000 and the
                        ' terminal id, which makes a clash between terminals unlikely. Oracle
                        ' needs a real table, so any leftover with the same name is dropped before
                        ' CREATE TABLE ... AS.
                        TmpBinary = "TmpTrnBnkCrClg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        DropTableExist(TmpBinary, True)
                        bnkWiseClgCrBinary = " Create Table " & TmpBinary & " AS "
                    Else
                        ' On SQL Server the '#' prefix makes a session-local temporary table,
                        ' created by a SELECT ... INTO placed between the column list and FROM.
                        TmpBinary = "#TmpTrnBnkCrClg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        FinalCreateQuery = " Into " & TmpBinary & " "
                    End If
                    ' Copies month-table credit rows (crdr=2, type 1 to 25, status not 1,
                    ' authorised) that fall inside every requested range into the temporary table.
                    ' The month table name is derived from mSDate only, while mEDate serves just
                    ' as a date bound.
                    tQry = "  " & bnkWiseClgCrBinary & " select  *  " & FinalCreateQuery & " from " & GetTrnMonthTableName(mSDate, True) & " a   where a.type<26  and a.type>0  and a.CurrencyAmount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " and a.acno>=" & mSacno & " and a.acno <=" & mEacno & " and a.crdr=2  and a.status <> 1 and a.trndate>='" & GetDateStringForSQL(mSDate, False) & "' and  a.trndate<='" & GetDateStringForSQL(mEDate, False) & "'  and a.authorised = 1  and  " & tmpStrTrn & " "

                    ' mSelType is text compared numerically: "0" means every transaction type, and
                    ' any other numeric text restricts a.type to that value.
                    If mSelType <> 0 Then tQry = tQry & " and a.type=" & CInt(mSelType)
                    If mBranchCode <> HOBRANCHCODE Then tQry = tQry & " and a.TransactionCode = " & mBranchCode
                    ' TrnType 1 keeps rows whose SystemGenerated is not 1 (null counts as 0), 2
                    ' keeps only system-generated rows, and any other value applies no filter. The
                    ' same three-way rule is repeated in the detail and summary queries.
                    If TrnType = 1 Then
                        tQry = tQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        tQry = tQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0)=1 "
                    End If

                    ' A terminal value below HOBRANCHCODE selects one entry node; HOBRANCHCODE
                    ' itself means all terminals, matching the title text added later.
                    If mTerminal < HOBRANCHCODE Then tQry = tQry & " and a.entrynode=" & CInt(mTerminal)

                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ExecuteQuery(tQry, True, 180)
                    Else
                        ExecuteQuery(tQry, False, 180)
                    End If
                End If

                ' tmpStrClgBank collects the conditions shared by the detail query and every
                ' summary query. It starts with the type range 1 to 25, written exactly as
                ' "A.Type<26" because the TrnType 2 branch later rewrites that literal text.
                tmpStrClgBank = " and A.Type<26 and A.Type>0 "
                ' Booking (1) and clearing (3) rows come from ClearingTransactions, which holds
                ' bank code, clearing branch and clearing type on the row itself. The leading
                ' constant columns pass the detail and account-wise switches through to the
                ' report.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 3 Then
                    tmpCrQry = "select   " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, a.acno as macno,a.branchcode,p.basetype as basetype, p.alphacode as mactype,t.name as tname, a.trndate,a.clgtype, s.name, "

                    If DeptStatus = 1 Then
                        ' With department reporting on, the department code and description come
                        ' from branchdepartments. Otherwise constants under the same column names
                        ' keep the result shape identical for the report.
                        tmpCrQry = tmpCrQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                    Else
                        tmpCrQry = tmpCrQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                    End If
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        ' Bank and branch labels are scalar subqueries giving the trimmed name
                        ' followed by the code in brackets; for example, name "ABC " with code 12
                        ' gives "ABC (12)". The city of the row's own branch narrows the match,
                        ' and TOP 1 (rownum<2 on Oracle) keeps each subquery to a single value.
                        tmpCrQry = tmpCrQry & " (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode) as cbname,a.clgbranch, (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode) as cbrname, " & _
                        " a.bankcode as bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,a.currencyAmount as amount,a.entrynode, " & _
                        " (select alphacode from users where code = a.operator) as opr, " & _
                        " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,a.actype " & _
                        " from clearingtransactions a,accounts s,accounttype p,transactiontype t "

                    ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' The Oracle form uses || concatenation, varchar(10) and rownum<2 where
                        ' SQL Server uses +, varchar and TOP 1.
                        tmpCrQry = tmpCrQry & " (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar(10)) || ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = a.bankcode and y.code=a.branchcode and rownum <2) as cbname,a.clgbranch, (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar(10)) || ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=a.clgbranch and z.bankcode=a.bankcode and y.code =a.branchcode and rownum < 2) as cbrname, " & _
                        " a.bankcode as bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,a.currencyAmount as amount,a.entrynode, " & _
                        " (select alphacode from users where code = a.operator) as opr, " & _
                        " (select alphacode from users where code = a.supervisor) as spr,a.CurrencyCode,a.actype " & _
                        " from clearingtransactions a,accounts s,accounttype p,transactiontype t "
                    End If


                    If DeptStatus = 1 Then
                        ' The department tables are listed in FROM only together with the join
                        ' conditions added below; an unjoined extra table would multiply every
                        ' row.
                        tmpCrQry = tmpCrQry & ", branchdepartments BrnDept,users as U1"
                    End If
                    ' Joins accounts, account type (matched on code and the account's currency)
                    ' and transaction type, and limits the entering operator to the inclusive
                    ' Fromuser..touser code range.
                    tmpCrQry = tmpCrQry & " where a.acno = s.acno and p.CurrencyCode = s.CurrencyCode  and a.actype = p.code and t.code = a.type and a.operator between " & Fromuser & " and " & touser & " and " & tmpStrTrn
                    If mClgTypeCond <> "" Then tmpCrQry = tmpCrQry & "and a.clgtype in " & mClgTypeCond & " "

                    If TrnType = 1 Then
                        tmpCrQry = tmpCrQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        tmpCrQry = tmpCrQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 "
                    End If

                    If DeptStatus = 1 Then
                        ' Links each row's operator, through the user row U1, to a department.
                        ' DeptSelection 1 narrows the result to the single department DeptVal;
                        ' otherwise every department is reported.
                        tmpCrQry = tmpCrQry & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                        If DeptSelection = 1 Then
                            tmpCrQry = tmpCrQry & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If

                Else
                    ' Normal (2) and any other value read transaction rows whose clearing details
                    ' (type, bank, branch) live in trnclgdetails g, so these columns are taken
                    ' from g rather than from a.
                    tmpCrQry = "select   " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn, a.acno as macno,a.branchcode,p.basetype as basetype,p.alphacode as mactype,  t.name as tname,a.trndate,g.type as clgtype, s.name, "

                    If DeptStatus = 1 Then
                        tmpCrQry = tmpCrQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, "
                    Else
                        tmpCrQry = tmpCrQry & " " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, "
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        tmpCrQry = tmpCrQry & " (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar(10)) || ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = g.bankcode and y.code=a.branchcode and rownum < 2) as cbname,g.branch as clgbranch, (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar(10)) || ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=g.branch and z.bankcode=g.bankcode and y.code =a.branchcode and rownum < 2) as cbrname, " & _
                                    " g.bankcode as bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,a.amount,a.entrynode, " & _
                                    " (select alphacode from users where code = a.operator) as opr, " & _
                                    " (select alphacode from users where code = a.supervisor) as spr,a.currencyCode,a.actype "
                    Else
                        tmpCrQry = tmpCrQry & " (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = g.bankcode and y.code=a.branchcode) as cbname,g.branch as clgbranch, (select top 1 ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbranches z, branchmaster y where z.citycode =y.citycode and z.code=g.branch and z.bankcode=g.bankcode and y.code =a.branchcode) as cbrname, " & _
                                    " g.bankcode as bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,a.amount,a.entrynode, " & _
                                    " (select alphacode from users where code = a.operator) as opr, " & _
                                    " (select alphacode from users where code = a.supervisor) as spr,a.currencyCode,a.actype "
                    End If

                    ' Without the monthly flag, rows come from dailytransactions; with it, they
                    ' come from the month table derived from mSDate.
                    If mMonthly = False Then
                        tmpCrQry = tmpCrQry & " from dailytransactions a,accounts s,accounttype p,transactiontype t,trnclgdetails g "
                        If DeptStatus = 1 Then
                            tmpCrQry = tmpCrQry & ", branchdepartments BrnDept,users as U1 "
                        End If
                    Else
                        tmpCrQry = tmpCrQry & " from " & GetTrnMonthTableName(mSDate, True) & " a,accounts s,accounttype p,transactiontype t,trnclgdetails g "
                        If DeptStatus = 1 Then
                            tmpCrQry = tmpCrQry & ", branchdepartments BrnDept,users as U1 "
                        End If
                    End If

                    ' g is joined on auto, trndate, branchcode and acno, so each transaction
                    ' matches its own clearing-detail row; the summary queries join g on the first
                    ' three of these only.
                    tmpCrQry = tmpCrQry & " where a.acno = s.acno and p.CurrencyCode = s.CurrencyCode and a.Acno = s.acno and  a.actype = p.code and t.code = a.type and a.auto = g.auto and a.trndate = g.trndate and a.branchcode = g.branchcode and a.acno = g.acno and a.operator between " & Fromuser & " and " & touser & "  and " & tmpStrTrn

                    If TrnType = 1 Then
                        tmpCrQry = tmpCrQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        tmpCrQry = tmpCrQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0)=1 "
                    End If
                    If DeptStatus = 1 Then
                        tmpCrQry = tmpCrQry & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                        If DeptSelection = 1 Then
                            tmpCrQry = tmpCrQry & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                    If mClgTypeCond <> "" Then tmpCrQry = tmpCrQry & "and g.type in " & mClgTypeCond & " "
                End If

                ' The list is padded with spaces, so tmpStr is never empty and the clearing-type
                ' heading below is always written. An empty list trims to "" and falls to the
                ' "ALl" case, as does any list with more than one entry.
                tmpStr = " " & mClgTypeCond & " "
                If mTerminal < HOBRANCHCODE Then tmpStrClgBank = tmpStrClgBank & " And A.entryNode=" & CInt(mTerminal)
                ' Keeps credit-side (crdr=2) rows within the amount, auto and account-number
                ' ranges and, optionally, one terminal; every bound is inclusive.
                tmpStrClgBank = tmpStrClgBank & " And A.CurrencyAmount>=" & mSAmt & " And A.CurrencyAmount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " and a.acno>=" & mSacno & " and a.acno <=" & mEacno & " And A.Crdr=2 "

                tmpPer = "Credit Clearing BankWise "

                If BookingCreditNormal = 3 Then
                    tmpPer = tmpPer & " (Clearing) "
                ElseIf BookingCreditNormal = 1 Then
                    tmpPer = tmpPer & " (Booking) "
                ElseIf BookingCreditNormal = 2 Then
                    tmpPer = tmpPer & " (Normal) "
                End If

                ' mintClgType values 1 to 6 name the clearing kind in the title; any other value
                ' adds nothing. For example, BookingCreditNormal 1 with mintClgType 2 gives
                ' "Credit Clearing BankWise  (Booking) Second Clearing".
                Select Case mintClgType
                    Case 1
                        tmpPer = tmpPer & "Normal Clearing"
                    Case 2
                        tmpPer = tmpPer & "Second Clearing"
                    Case 3
                        tmpPer = tmpPer & "High Value Clearing"
                    Case 4
                        tmpPer = tmpPer & "Instrument Clearing"
                    Case 5
                        tmpPer = tmpPer & "Special Clearing"
                    Case 6
                        tmpPer = tmpPer & "Return Clearing"
                End Select

                ' The "As on" date is always mWorkingDate, even for monthly runs, which append
                ' mDateStr just below.
                tmpPer = tmpPer & " As on " & GetDateStringForSQL(mWorkingDate, False) & " For Account Between " & mSacno & " And " & mEacno

                ' Monthly runs accept status 0 or null across mSDate..mEDate. Otherwise
                ' BookingCreditNormal 3, 1 and 2 require status 3, 0 and 2 respectively, on
                ' mWorkingDate alone. The monthly check comes first, so it takes precedence over
                ' the booking choice.
                If mMonthly = True Then
                    tmpStrClgBank = tmpStrClgBank & " And A.TrnDate>='" & GetDateStringForSQL(mSDate, False) & "' AND A.TrnDate<='" & GetDateStringForSQL(mEDate, False) & "' and (" & GetIsNullForSQL() & "(a.status,0)=0 or a.status is null)"
                    tmpPer = tmpPer & " And " & "Date in : " & mDateStr
                ElseIf BookingCreditNormal = 3 Then
                    tmpStrClgBank = tmpStrClgBank & " and " & GetIsNullForSQL() & "(a.status,0)=3 and a.trndate='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                ElseIf BookingCreditNormal = 1 Then
                    tmpStrClgBank = tmpStrClgBank & " and " & GetIsNullForSQL() & "(a.status,0)=0 and a.trndate='" & GetDateStringForSQL(mWorkingDate, False) & "' "
                ElseIf BookingCreditNormal = 2 Then
                    tmpStrClgBank = tmpStrClgBank & " and " & GetIsNullForSQL() & "(a.status,0)=2 and a.trndate='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                End If

                ' For any branch other than HOBRANCHCODE, ClearingTransactions rows are matched on
                ' BranchCode and transaction rows on TransactionCode.
                If mBranchCode <> HOBRANCHCODE Then
                    If BookingCreditNormal = 1 Or BookingCreditNormal = 3 Then
                        tmpStrClgBank = tmpStrClgBank & " and a.BranchCode = " & mBranchCode
                    Else
                        tmpStrClgBank = tmpStrClgBank & " and a.TransactionCode = " & mBranchCode
                    End If
                End If


                If mSelType <> 0 Then tmpStrClgBank = tmpStrClgBank & " and a.type=" & CInt(mSelType)

                tmpStrClgBank = tmpStrClgBank & " and A.Authorised = 1 "

                ' From here the detail query holds every filter; the summary queries append the
                ' same tmpStrClgBank text.
                tmpCrQry = tmpCrQry & tmpStrClgBank

                ' For system-generated rows the type bound widens from 25 to 26. Replace is
                ' case-sensitive by default, so it rewrites only the "A.Type<26" text from
                ' tmpStrClgBank. pDayEB 1 or 2 then limits VoucherTakenFrom to fixed values, and
                ' any other pDayEB adds nothing.
                If TrnType = 2 Then
                    tmpCrQry = Replace(tmpCrQry, "A.Type<26", "A.Type<27")
                    If pDayEB = 1 Then
                        tmpCrQry = tmpCrQry & " and a.VoucherTakenFrom = 195"
                    ElseIf pDayEB = 2 Then
                        tmpCrQry = tmpCrQry & " and a.VoucherTakenFrom in (191,192)"
                    End If
                End If


                ' Account-wise output sorts by currency, base type, account type and account;
                ' otherwise rows sort by bank first. Oracle gets unqualified names here, SQL
                ' Server table-qualified ones.
                If mAccountwise = 1 Then
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        tmpCrQry = tmpCrQry & " order by CurrencyCode,basetype,actype,macno"
                    Else
                        tmpCrQry = tmpCrQry & " order by a.CurrencyCode,basetype,a.actype,macno"
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        tmpCrQry = tmpCrQry & " order by bankcode,basetype,CurrencyCode,actype"
                    Else
                        tmpCrQry = tmpCrQry & " order by bankcode,basetype,a.CurrencyCode,a.actype"
                    End If
                End If
                ' The title says all terminals only when mTerminal equals HOBRANCHCODE; any other
                ' value is printed as a terminal number.
                If mTerminal = HOBRANCHCODE Then
                    tmpPer = tmpPer & ", For All Terminals"
                Else
                    tmpPer = tmpPer & ", For Terminal No: " & CInt(mTerminal)
                End If

                If tmpStr <> "" Then
                    Select Case (tmpStr.ToString.Trim)
                        Case "(1)"
                            tmpHead = "Normal"
                        Case "(2)"
                            tmpHead = "Second Clearing"
                        Case "(3)"
                            tmpHead = "High Value"
                        Case "(4)"
                            tmpHead = "Instrument"
                        Case "(5)"
                            tmpHead = "Special"
                        Case "(6)"
                            tmpHead = "Return"
                        Case Else
                            tmpHead = "ALl"
                    End Select

                    tmpPer = tmpPer & " Clearing Type: " & tmpHead
                End If
                mClgType = 0
                tmpSummType = 0
                If mAcWise = True Then
                    mClgType = 1
                    tmpSummType = 1
                End If
                If mTypWise = True Then
                    If mClgType = 0 Then
                        mClgType = 2
                    End If
                    tmpSummType = 2
                End If
                If mClgType = 0 Then mClgType = 3
                ' tmpSummType is set to 3 here whatever the flags above chose, so the loop below
                ' jumps from pass 2 to pass 3 when bank-wise output is off.
                tmpSummType = 3
                If mDetail = 1 Then
                    mClgType = 3
                    tmpSummType = 3
                End If

                ' Pass 1 summarises by account type, pass 2 by transaction type and pass 3 by
                ' bank. Assigning CrStr inside a VB For loop changes its iteration, so with
                ' mBnkWise False pass 2 becomes pass 3 and the loop ends after it. For example,
                ' mBnkWise False runs passes 1 and 3, and True runs 1, 2 and 3.
                For CrStr As Int16 = 1 To 3
                    BSumm = ""
                    If CrStr = 2 And mBnkWise = False Then
                        CrStr = tmpSummType
                    End If
                    ' Each pass fixes the column order that the formatting code reads by position.
                    ' Item 0 is always the amount; pass 1 then has alphacode, account name and
                    ' count, passes 2 and 3 have a name and a count, and the currency code
                    ' follows.
                    If CrStr = 1 Then
                        BSumm = "A/c Wise Summary :" & vbNewLine & New String("-", 18) & vbNewLine

                        tmpJoin = "Group By p.AlphaCode,p.AccountName,a.CurrencyCode order by a.CurrencyCode"
                        ASumm = "p.AlphaCode,p.AccountName,Count(A.Acno) "
                    ElseIf CrStr = 2 Then
                        BSumm = "Transaction Wise Summary :" & vbNewLine & New String("-", 26) & vbNewLine

                        tmpJoin = "Group By T.Name,T.Code,a.CurrencyCode order by a.CurrencyCode"
                        ASumm = "T.Name,Count(A.ChequeNumber) "
                    Else
                        BSumm = "Bank Wise Summary :" & vbNewLine & New String("-", 18) & vbNewLine
                        ' The bank name join uses trnclgdetails' bank code for transaction rows
                        ' and the row's own bank code for ClearingTransactions. tmpJoinBnk and
                        ' tmpStr1 are set only here, and pass 3 always runs last, so passes 1 and
                        ' 2 carry no bank join.
                        If BookingCreditNormal = 2 Then
                            tmpJoin = "Group By z.name,a.currencyCode order by a.CurrencyCode"
                            ASumm = "z.name as bname,Count(a.ChequeNumber) "
                            tmpJoinBnk = ",clearingbanks z, branchmaster y "
                            tmpStr1 = " and z.citycode = y.citycode and z.code=g.bankcode and y.code = a.branchcode"
                        Else
                            tmpJoin = "Group By z.name,a.currencyCode order by a.CurrencyCode"
                            ASumm = "z.name as bname,Count(a.ChequeNumber) "
                            tmpJoinBnk = ",clearingbanks z, branchmaster y "
                            tmpStr1 = " and z.citycode =y.citycode and z.Code=a.bankcode and y.code = a.branchcode"
                        End If
                    End If

                    tmpSumQry = "Select Sum(A.currencyAmount)as Amount," & ASumm & ",a.currencyCode  "

                    If DeptStatus = 1 Then
                        tmpSumQry = tmpSumQry & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName "
                    Else
                        tmpSumQry = tmpSumQry & " ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName "
                    End If
                    tmpSumQry = tmpSumQry & " From "

                    ' The summary source follows the detail query: the daily or month table for
                    ' BookingCreditNormal 2, and ClearingTransactions otherwise.
                    If BookingCreditNormal = 2 Then
                        tmpSumQry = tmpSumQry & IIf(mMonthly = True, GetTrnMonthTableName(mSDate, True) & " a ", "dailytransactions a ")
                    Else
                        tmpSumQry = tmpSumQry & "ClearingTransactions a "
                    End If
                    If DeptStatus = 1 Then
                        tmpSumQry = tmpSumQry & ", branchdepartments BrnDept,users as U1"
                    End If
                    tmpSumQry = tmpSumQry & tmpJoinBnk
                    If BookingCreditNormal = 2 Then
                        ' Account types with actype above 2 match on code alone, while those with
                        ' actype 2 or less must also match the transaction's currency.
                        tmpSumQry = tmpSumQry & ",accounts s,accounttype p,transactiontype t, trnclgdetails g  Where a.Acno = s.Acno and a.operator between " & Fromuser & " and " & touser & " And  ((a.actype=p.code and a.actype>2) or (a.actype=p.code and a.actype<=2 and a.currencycode=p.currencycode))and a.AcType = p.Code And t.Code = a.Type  and a.auto = g.auto and a.trndate = g.trndate and a.branchcode = g.branchcode " & tmpStr1 & tmpStrClgBank
                    Else
                        tmpSumQry = tmpSumQry & ",accounts s,accounttype p,transactiontype t Where a.Acno = s.Acno and a.operator between " & Fromuser & " and " & touser & " And ((a.actype=p.code and a.actype>2) or (a.actype=p.code and a.actype<=2 and a.currencycode=p.currencycode))and  a.AcType = p.Code And t.Code = a.Type " & tmpStr1 & tmpStrClgBank
                    End If

                    If TrnType = 1 Then
                        tmpSumQry = tmpSumQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 "
                    ElseIf TrnType = 2 Then
                        tmpSumQry = tmpSumQry & " and " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 "
                    End If
                    If DeptStatus = 1 Then
                        tmpSumQry = tmpSumQry & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                        If DeptSelection = 1 Then
                            tmpSumQry = tmpSumQry & " and BrnDept.Code =" & DeptVal & ""
                        End If
                    End If
                    If TrnType = 2 Then
                        tmpSumQry = Replace(tmpSumQry, "A.Type<26", "A.Type<27")
                        If pDayEB = 1 Then
                            tmpSumQry = tmpSumQry & " and a.VoucherTakenFrom = 195 "
                        ElseIf pDayEB = 2 Then
                            tmpSumQry = tmpSumQry & " and a.VoucherTakenFrom in (191,192 ) "
                        End If
                    End If
                    If mClgTypeCond <> "" Then
                        If BookingCreditNormal = 2 Then
                            tmpSumQry = tmpSumQry & " and g.type in " & mClgTypeCond & " "
                        Else
                            tmpSumQry = tmpSumQry & " and a.clgtype in " & mClgTypeCond & " "
                        End If
                    End If
                    ' GROUP BY and ORDER BY are appended last, after every WHERE condition.
                    tmpSumQry = tmpSumQry & tmpJoin
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        rsDetls = OpenDataTable(tmpSumQry, "", True)
                    Else
                        rsDetls = OpenDataTable(tmpSumQry, "", False)
                    End If
                    AddToLog("GetBankWiseClgScroll-Summ", tmpSumQry)
                    ' Any pass that returns no rows ends the whole report with blndata False; the
                    ' Finally block still drops the temporary table.
                    If rsDetls.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If
                    With rsDetls
                        Dim tmpLen As String
                        Dim tmpAnr As String
                        Dim amtstr As String

                        For Each drRow As DataRow In rsDetls.Rows
                            ' tmpLen is the trimmed length of the first text column plus 15. Only
                            ' the pass-3 layout uses this value, while passes 1 and 2 recompute
                            ' it.
                            tmpLen = Len(IIf(IsDBNull(Trim(drRow.Item(1).ToString)), 0, Trim(drRow.Item(1).ToString))) + 15

                            tmpAnr = Trim(IIf(IsDBNull(drRow.Item(1).ToString), "", drRow.Item(1).ToString)) & New String(" ", 57 - tmpLen) & drRow.Item("currencycode").ToString()
                            tmpAnr = tmpAnr & "               " & drRow.Item(2).ToString & New String(" ", 5)


                            ' Amounts are shown with two decimals and later right-aligned in 15
                            ' columns; for example, 1234.5 becomes "1234.50" with 8 leading
                            ' spaces.
                            amtstr = VB6.Format(drRow.Item(0).ToString, "#0.00")

                            If CrStr = 1 Then
                                tmpLen = Len(Trim(drRow.Item(1).ToString)) + 5
                                ' Pass 1 prints the alphacode cut or padded to 5 characters, then
                                ' the account name in brackets with 44 minus its length in spaces,
                                ' then the count right-aligned in 6 columns. For example, "SB",
                                ' "SAVINGS", 42 gives "SB   (SAVINGS)", 37 spaces and "    42". An
                                ' account name over 44 characters or a count over 6 digits makes
                                ' Space negative and raises an exception.
                                tmpAnr = Left(Trim(drRow.Item(1).ToString) + "   ", 5) & "(" & Trim(drRow.Item(2).ToString) & ")" & Space(44 - Len(Trim(drRow.Item(2).ToString)))
                                tmpAnr = tmpAnr & Space(6 - Len(drRow.Item(3).ToString)) & drRow.Item(3).ToString
                            ElseIf CrStr = 2 Then
                                tmpLen = Len(Trim(drRow.Item(1).ToString)) + 15
                                ' Pass 2 pads the name to column 51 (66 minus its length minus
                                ' 15), right-aligns the count in 6 columns and appends the
                                ' currency code. For example, a 9-character name gets 42 spaces; a
                                ' name over 51 characters makes the padding negative, and New
                                ' String throws.
                                tmpAnr = Trim(drRow.Item(1).ToString) & New String(" ", 66 - tmpLen) & Space(6 - Len(drRow.Item(2).ToString)) & drRow.Item(2).ToString & drRow.Item("currencycode").ToString()
                            Else
                                ' Pass 3 pads the bank name as in pass 2 and repeats the count
                                ' padding before the currency code, placing the code further
                                ' right.
                                tmpAnr = Trim(drRow.Item(1).ToString) & New String(" ", 66 - tmpLen) & Space(6 - Len(drRow.Item(2).ToString)) & drRow.Item(2).ToString & Space(6 - Len(drRow.Item(2).ToString)) & drRow.Item("currencycode").ToString()
                            End If

                            ' Each line ends with a space and the amount padded to 15 columns.
                            BSumm = BSumm & tmpAnr & " " & Space(15 - Len(amtstr)) & amtstr & vbNewLine

                            ' maxRecLen keeps the longest formatted line seen across all passes
                            ' and is never reset between them.
                            If maxRecLen = 0 Then
                                maxRecLen = Len(tmpAnr)
                            ElseIf maxRecLen < Len(tmpAnr) Then
                                maxRecLen = Len(tmpAnr)
                            End If

                            tmpTotalAmt = tmpTotalAmt + drRow.Item(0).ToString
                            If CrStr = 1 Then
                                Totalcount = Totalcount + Val(drRow.Item(3).ToString)
                            Else
                                Totalcount = Totalcount + Val(drRow.Item(2).ToString)
                            End If

                        Next

                        ' An 81-dash rule closes the block, and the running amount and count go
                        ' back to zero before the next pass.
                        BSumm = BSumm & New String("-", 81) & vbNewLine

                        tmpTotalAmt = 0
                        Totalcount = 0

                        ' The block is stored by pass number, and a skipped pass leaves its slot
                        ' empty.
                        If CrStr = 1 Then
                            tmpAcSumm = BSumm
                        ElseIf CrStr = 2 Then
                            tmpSort = BSumm
                        Else
                            tmpBnkSumm = BSumm
                            BSumm = ""
                        End If
                    End With
                Next

                ' The summaries are joined in a fixed order (account type, transaction type, bank)
                ' with blank lines between them, so an empty slot leaves only an extra blank line.
                BSumm = tmpAcSumm & vbNewLine & tmpSort & vbNewLine & tmpBnkSumm

                ' Both formula fields receive the same combined text. Any error while setting the
                ' header objects or formulas is ignored, so the report is still filled with data.
                Try

                    CType(clsRep.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtbk"), Engine.TextObject).Text = gStrRepHeader
                    CType(clsRep.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), Engine.TextObject).Text = tmpPer
                    CType(clsRep.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuser"), Engine.TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                    clsRep.m_Report.DataDefinition.FormulaFields("BankSummary").Text = getlinebreak(BSumm)
                    clsRep.m_Report.DataDefinition.FormulaFields("SummaryAc").Text = getlinebreak(BSumm)

                Catch ex As Exception

                End Try

                ' The detail query runs only after every summary pass has returned rows; with no
                ' detail rows, Nothing is returned.
                rsBnk = OpenDataTable(tmpCrQry, "", True)
                AddToLog("GetBankWiseClgScroll", tmpCrQry)
                If rsBnk.Rows.Count <= 0 Then
                    Return Nothing
                End If

                ' Binds the detail rows to the report's first table, which reads them through the
                ' aliases in the detail SELECT.
                clsRep.m_Report.Database.Tables(0).SetDataSource(rsBnk)

                blndata = True
                Return clsRep.m_Report

            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            ' Any failure, including the ArgumentException from CheckedClgTypeList, is wrapped by
            ' LANVOVEXError with the method name and module before it is rethrown.
            Throw LANVOVEXError(ex, "GetBankWiseClgScroll", g_modName, True)
        Finally

            ' Runs on every exit. The temporary table name is set only on the monthly path, so
            ' other runs skip the drop; both DataTables are then cleared and disposed.
            If (TmpBinary <> "") Then
                DropTableExist(TmpBinary, True)
            End If
            If Not IsNothing(rsBnk) Then
                rsBnk.Clear()
                rsBnk.Dispose()
                rsBnk = Nothing
            End If
            If Not IsNothing(rsDetls) Then
                rsDetls.Clear()
                rsDetls.Dispose()
                rsDetls = Nothing

            End If
        End Try
    End Function

    ''' <summary>
    ''' Accepts null or empty unchanged; otherwise requires a bracketed, comma-separated list of
    ''' integers and returns the original string untrimmed. For example, "(1,3)" and " ( 2 ) " pass,
    ''' while "1,3", "(1,x)", "()" and "(1,)" throw an ArgumentException naming mClgTypeCond.
    ''' </summary>
    Private Function CheckedClgTypeList(ByVal pList As String) As String
        If String.IsNullOrEmpty(pList) Then Return pList
        Dim tmpInner As String = pList.Trim
        ' Brackets are checked after trimming, so a whitespace-only list such as " " trims to
        ' nothing and is rejected here.
        If Not (tmpInner.StartsWith("(") AndAlso tmpInner.EndsWith(")")) Then
            Throw New ArgumentException("Invalid clearing type list.", "mClgTypeCond")
        End If
        tmpInner = tmpInner.Substring(1, tmpInner.Length - 2)
        Dim tmpVal As Integer
        ' Each comma-separated piece must parse as an Integer once trimmed, so an empty piece from
        ' "()" or a trailing comma fails.
        For Each tmpPart As String In tmpInner.Split(","c)
            If Not Integer.TryParse(tmpPart.Trim, tmpVal) Then
                Throw New ArgumentException("Invalid clearing type list.", "mClgTypeCond")
            End If
        Next
        Return pList
    End Function
End Class
