' Builds a Crystal Reports loan statement for a range of loan accounts, optionally narrowed by a
' customer number range. It first reads one definition row per account and limit. It then walks
' the distinct account numbers, gathering each account's authorised transactions for the period.
' Each amount is split into principal, interest, penal and charge buckets and collected in one
' shared transaction table, rsTLnTrn. Lien deposits and gold securities are loaded after the loop.
' A detailed or summary report template is then chosen, its tables and subreports are bound, and
' its header text objects are filled.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports System
Imports VstlCKBarcode128.Barcode128

Partial Public Class dDCBTdStatement
    Inherits clsCommon
    ''' <summary>
    ''' Returns the loaded ReportDocument, or Nothing when no account matches or the report template
    ''' cannot be loaded. blnData is set to True only when a report is returned; on any other exit
    ''' it keeps the caller's value. mReportOption 1 selects by account range alone, and any other
    ''' value also applies the customer range. mFromDate, mToDate and mWorkingDate together decide
    ''' which transaction tables are read.
    ''' </summary>
    Public Function GetDCBLoanStatement(ByRef blnData As Boolean, ByVal mFromAcNo As Double, ByVal mToAcNo As Double, ByVal mFromCustNo As Long, ByVal mToCustNo As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mReportOption As Integer, ByVal mDtlRep As Boolean, ByVal mClose As Boolean, ByVal mNilStatPrint As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        ' clsCallReport loads a report template through GetReport and exposes it as m_Report,
        ' which is bound and returned at the end.
        Dim objLn As New clsCallReport
        Dim rsLnDef = New DataTable
        Dim rsLnDefNillPrint = New DataTable
        Dim rsBal = New DataTable
        Dim rsLnTrn = New DataTable
        Dim rsTemp As New DataTable
        Dim rsTLnTrn = New DataTable
        Dim rsLoan As New DataTable
        Dim rsLoanTrn As New DataTable
        Dim rsSecurityLoan As New DataTable
        Dim rsGoldLoan As New DataTable
        Dim strSelect As String = ""
        Dim strSQL As String
        Dim strTrnSQL, strSql2 As String
        Dim lngAccNo As Long
        Dim dblBalance As Double
        Dim strCrDr As String
        Dim strWhere As String
        Dim dr As DataRow
        Dim I, j As Integer
        Dim intCol, intRow As Integer
        Dim lngSerNo As Integer
        Dim mTable As DataTable

        Dim mCurCulture As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture()
        'Currently used culture name is saved
        Dim mCultureName As String = mCurCulture.TextInfo.CultureName

        Try
            ' Account definition query: one row per account and limit number, built from left
            ' joins, so missing lookups give nulls instead of dropping the account. Only rows with
            ' Ac.Authorised = 0 are kept. Ordering by account then limit keeps rows for the same
            ' account next to each other, which the per-account loop below depends on.
            strSQL = "Select Distinct T.AccountName as LoanHead, C.Code as CustomerNumber, A.Acno,A.acno as AcNo1," _
                   & "T.AlphaCode,C.Name,  C.MemberNo, C.NoOfShares,C.sex, C.ResAddress1 as RAdd1, " _
                   & " C.ResAddress2 as RAdd2, " _
                   & " C.ResAddress3 as RAdd3, " _
                   & " C.ResCity as RCity, C.ResPin as RPin, O.Descr as Occupation, p.Descr as Purpose, " _
                   & " ct.Descr as Category, NPA.Descr as NPAStatus, m.NPADate," _
                   & "L.NumberOfInst,  L.InstalmentAmount, L.InstallmentType," _
                   & " LMT.DrawingPower,LMT.SanctionDate, LMT.DocumentDate, I.descr as Industry ,ps.Descr as SubPurpose,lmt.Limitnumber from AccountMaster A " _
                   & " left outer join AccountCodes Ad on A.acno=Ad.acno" _
                   & " left outer join Accounts AC on A.acno=AC.acno" _
                   & " left outer join Customer C on Ac.CustomerNumber = C.Code" _
                   & " left outer join AccountType T on Ac.AcType = T.Code" _
                   & " left outer join AccountMaster M on a.acno = m.acno " _
                   & " left outer join Occupation O on c.Occupation = O.code " _
                   & " left outer join Purpose P on Ad.Purpose = p.code " _
                   & " left outer join Category CT on c.Category = CT.Code " _
                   & " left outer join NPA NPA on M.NPACode = NPA.Code " _
                   & " left outer join LoanDetails L on a.acno = l.acno " _
                   & " left outer join LimitAccount LMT on a.acno = LMT.acno " _
                   & " left outer join Industry I on ad.Industry = I.code " _
                   & " left outer join subPurpose ps on Ad.SubPurpose = ps.code " _
                  & " Where Ac.Authorised = 0 "


            ' Range values are concatenated straight into the SQL as numbers. Option 1 filters on
            ' account number only, while any other option requires both the customer range and the
            ' account range to match.
            If mReportOption = 1 Then
                strSQL = strSQL & " And A.Acno between " & mFromAcNo & " and " & mToAcNo
            Else
                strSQL = strSQL & " And Ac.CustomerNumber between " & mFromCustNo & " and " & mToCustNo _
                        & "and A.Acno between " & mFromAcNo & " and " & mToAcNo
            End If

            ' Accounts with status 9 are left out unless mClose is set. IsNull makes a null status
            ' count as 0, so such accounts stay in.
            If mClose = False Then
                strSQL = strSQL & " And IsNull(Ac.Status,0) <> 9 "
            End If

            strSQL = strSQL & " order by a.acno,lmt.limitnumber"

            rsLnDef = OpenDataTable(strSQL, "", True)
            ' With no matching accounts the function ends here with Nothing, and blnData keeps its
            ' incoming value.
            If rsLnDef.Rows.Count <= 0 Then
                GetDCBLoanStatement = Nothing
                Exit Function
            End If

            ' When nil statements are requested, rsLnDefNillPrint gets the same column names and
            ' types as rsLnDef so that it can stand in as the main report source.
            If mNilStatPrint = True Then
                For I = 0 To rsLnDef.Columns.Count - 1
                    With rsLnDefNillPrint
                        .Columns.Add(rsLnDef.Columns(I).ColumnName, rsLnDef.Columns(I).DataType)
                    End With
                Next
            End If

            ' lngAccNo starts at 0 and holds the last account handled. Rows for 101/limit 1,
            ' 101/limit 2 and 102 therefore cause only two passes, one for 101 and one for 102,
            ' because the second 101 row matches lngAccNo and is skipped.
            For i = 0 To rsLnDef.Rows.Count - 1
                If lngAccNo <> rsLnDef.Rows(i)("Acno") Then
                    ' The 1=2 condition returns no rows and only yields the column layout. rsLnTrn
                    ' is thus reset to an empty table for each account before that account's rows
                    ' are added.
                    strSQL = "Select 0 as OpeningBalance,d.TrnDate as TrnDate, d.Acno, d.CrDr, d.Amount," _
                            & " d.VoucherType, d.Amount as Principle ,d.Amount as RecPrinciple,d.Amount as RecInterest, d.Amount as RecPenal," _
                            & "d.Amount as  RecCharges ,l.firstInstDate as  intApplyTillDate, d.type, T.instrumentfrom " _
                            & " From LoanDetails L,DailyTransactions D Left Outer join TrnRemitDetails T" _
                            & " on D.Acno=T.instrumentfrom " _
                            & " where 1=2 "

                    rsLnTrn = OpenDataTable(strSQL, "", True)

                    ' The balance is reset and the account is remembered before any queries run,
                    ' so a failed balance lookup cannot carry over the previous account's figure.
                    dblBalance = 0
                    lngAccNo = rsLnDef.Rows(i)("AcNo")


                    ' When the period is exactly the working day, only dailyTransactions are read.
                    ' Any other period unions monthlyTransactions with dailyTransactions so that
                    ' posted and current-day entries both appear. Dates are compared as strings in
                    ' SQLDATEFORMAT, so only the date part matters.
                    If mFromDate.ToString(SQLDATEFORMAT(False)) = mToDate.ToString(SQLDATEFORMAT(False)) And _
                    mToDate.ToString(SQLDATEFORMAT(False)) = mWorkingDate.ToString(SQLDATEFORMAT(False)) Then

                        ' Same-day union in three parts. The first part is the account's own
                        ' entries, excluding types 21 and 26. The second part is entries whose
                        ' TrnRemitDetails.InstrumentFrom is this account, reported under that
                        ' account number while ACN keeps the original account. The third part is
                        ' type 26 entries with voucher type 24. The trailing order by sorts the
                        ' whole union by date.
                        strTrnSQL = "Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType," _
                        & "L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on T.instrumentfrom=D.Acno " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.status = 0 And d.Authorised = 1 and d.type not in (21,26) " _
                        & " And d.acno = " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , T.InstrumentFrom as ACNo, d.CrDr, d.Amount," _
                        & " d.VoucherType,L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1  and d.type not in (21,26) " _
                        & " And T.InstrumentFrom =" & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType," _
                        & "L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1  and d.type=26 and d.vouchertype=24 " _
                        & " And d.acno = " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "' order by d.TrnDate "
                    Else
                        ' Multi-day union. The pattern of own entries, remittance-linked entries
                        ' and type 26/voucher 24 entries is repeated for both the monthly and the
                        ' daily transaction tables. Every part is restricted to Status 0,
                        ' Authorised 1 and the requested date range.
                        strTrnSQL = "Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType, " _
                        & "L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from monthlyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1 and d.type not in (21,26) " _
                        & " And d.acno =  " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & "union all Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType," _
                        & " L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges,  0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1 and d.type not in (21,26)" _
                        & " And d.acno =  " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , T.Instrumentfrom as AcNo, d.CrDr, d.Amount," _
                        & " d.VoucherType,L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from monthlyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1  and d.type not in (21,26)" _
                        & " And T.Instrumentfrom = " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , T.Instrumentfrom as ACNo, d.CrDr, d.Amount, d.VoucherType,L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1 and d.type not in (21,26) " _
                        & " And T.Instrumentfrom =  " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType," _
                        & "L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from monthlyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1 and d.type=26 and d.vouchertype=24 " _
                        & " And d.acno =  " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        strTrnSQL = strTrnSQL & " union all Select d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType," _
                        & "L.RecPrinciple,L.RecInterest,L.RecPenal,L.RecCharges, 0 as OpeningBalance,d.acno as ACN,d.type,T.Instrumentfrom " _
                        & " from dailyTransactions D Left Outer join TrnRemitDetails T" _
                        & " on D.Acno=T.instrumentfrom " _
                        & " Left Outer join TrnLoanDetails  L on D.Acno=L.Acno " _
                        & " Where d.Status = 0 And d.Authorised = 1 and d.type=26 and d.vouchertype=24 " _
                        & " And d.acno =  " & lngAccNo _
                        & " and d.TrnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" _
                        & mToDate.ToString(SQLDATEFORMAT(False)) & "' order by d.TrnDate "
                    End If

                    'To fetch opening balance for the selected period
                    strWhere = "Select Isnull(ClosingBalance,0) as OpeningBalance From Balances " _
                                    & "Where trnDate = '" & DateAdd(DateInterval.Day, -1, _
                                    mFromDate).ToString(SQLDATEFORMAT(False)) & "' and Acno=" _
                                    & CStr(lngAccNo)
                    ' The opening balance is the Balances closing balance of the day before
                    ' mFromDate. For a period starting on the 10th, the closing balance of the 9th
                    ' is used.
                    rsBal = OpenDataTable(strWhere, "", True)

                    ' Only a single matching row is trusted. No row, or more than one, gives an
                    ' opening balance of 0.
                    If rsBal.Rows.Count = 1 Then
                        dblBalance = Val(rsBal.Rows(0)("OpeningBalance"))
                    Else
                        dblBalance = 0
                    End If

                    With rsTemp
                        rsTemp = OpenDataTable(strTrnSQL, "", True)
                        ' Each fetched row is copied into the account's rsLnTrn row. Every row
                        ' carries the same opening balance, and Principle is always 0 here.
                        If rsTemp.Rows.Count > 0 Then
                            For j = 0 To rsTemp.Rows.Count - 1
                                dr = rsLnTrn.NewRow
                                dr("OpeningBalance") = dblBalance
                                dr("Trndate") = rsTemp.Rows(j)("trndate")
                                dr("AcNo") = rsTemp.Rows(j)("AcNo")
                                dr("Amount") = rsTemp.Rows(j)("Amount")
                                dr("crdr") = rsTemp.Rows(j)("crdr")
                                dr("VoucherType") = rsTemp.Rows(j)("VoucherType")
                                dr("Principle") = 0

                                ' For accounts where GetBaseType returns 5, the row's own entries
                                ' take the principal, interest, penal and charge split from
                                ' TrnLoanDetails. A type 26 entry with voucher type 24 goes wholly
                                ' to interest instead. Remittance-linked rows, whose AcNo differs
                                ' from ACN, also go wholly to interest.
                                If GetBaseType(dr("AcNo")) = 5 Then
                                    If dr("AcNo") = rsTemp.Rows(j)("acn") Then
                                        If dr("VoucherType") = 24 And rsTemp.Rows(j)("Type") = 26 Then
                                            dr("recprinciple") = 0
                                            dr("recinterest") = rsTemp.Rows(j)("Amount")
                                            dr("RecPenal") = 0
                                            dr("reccharges") = 0
                                        Else
                                            dr("recprinciple") = rsTemp.Rows(j)("recprinciple")
                                            dr("recinterest") = rsTemp.Rows(j)("recinterest")
                                            dr("RecPenal") = rsTemp.Rows(j)("RecPenal")
                                            dr("reccharges") = rsTemp.Rows(j)("reccharges")
                                        End If
                                    Else
                                        dr("recprinciple") = 0
                                        dr("recinterest") = rsTemp.Rows(j)("Amount")
                                        dr("RecPenal") = 0
                                        dr("reccharges") = 0
                                    End If
                                ElseIf dr("crdr") < 4 Then
                                    If dr("AcNo") = rsTemp.Rows(j)("InstrumentFrom") Then
                                        dr("recprinciple") = 0
                                        dr("recinterest") = rsTemp.Rows(j)("Amount")
                                        dr("RecPenal") = 0
                                        dr("reccharges") = 0
                                    Else
                                        dr("recprinciple") = rsTemp.Rows(j)("Amount")
                                        dr("recinterest") = 0
                                        dr("RecPenal") = 0
                                        dr("reccharges") = 0
                                    End If
                                Else
                                    dr("recprinciple") = 0
                                    dr("recinterest") = 0
                                    dr("RecPenal") = 0
                                    dr("reccharges") = 0
                                End If
                                ' intApplyTillDate is filled per row from GetIntRecDate for that
                                ' row's account number, replacing the first instalment date column
                                ' used only for the layout.
                                dr("intApplyTillDate") = GetIntRecDate(rsTemp.Rows(j)("AcNo"))
                                dr("Type") = rsTemp.Rows(j)("Type")
                                dr("InstrumentFrom") = rsTemp.Rows(j)("InstrumentFrom")
                                rsLnTrn.Rows.Add(dr)
                            Next
                            ' UpdateDataTable is called once per account, after all of its rows
                            ' are added.
                            UpdateDataTable(rsLnTrn)
                        End If
                    End With

                    If IsNothing(rsLoan) Then
                        Exit Function
                    End If
                    OpenDataTable("select * from loandetails where acno=" & lngAccNo, "", True)
                    If rsLoan.Rows.Count = 1 Then
                        lngSerNo = rsLoan.Rows(0)("DueInst")
                    End If

                    ' Same empty-schema trick as above. It is used only to create rsTLnTrn's
                    ' columns, which holds the combined rows of every account.
                    strSql2 = "Select 0 as OpeningBalance,d.TrnDate as TrnDate, d.Acno, d.CrDr, d.Amount, d.VoucherType, d.Amount as Principle" _
                    & " ,d.Amount as RecPrinciple,d.Amount as RecInterest, d.Amount as RecPenal,d.Amount as  RecCharges" _
                    & " ,l.firstInstDate as  intApplyTillDate, d.type, T.instrumentfrom " _
                    & " From LoanDetails L,DailyTransactions D Left Outer join TrnRemitDetails T" _
                    & " on D.Acno=T.instrumentfrom " _
                    & " where 1=2 "

                    If IsNothing(rsTLnTrn) Then
                        Exit Function
                    End If
                    ' The schema is built only while rsTLnTrn still has no columns. Rows from
                    ' every account therefore accumulate in one table, which later feeds the
                    ' rptLoanTrn subreport.
                    If rsTLnTrn.Columns.Count = 0 Then rsTLnTrn = OpenDataTable(strSql2, "", True)

                    With rsLnTrn
                        If .Rows.Count > 0 Then
                            ' The nil-print column copy is repeated only if those columns were not
                            ' already added before the loop.
                            If mNilStatPrint = True And rsLnDefNillPrint.Columns.Count = 0 Then
                                For intCol = 0 To rsLnDef.Columns.Count - 1
                                    With rsLnDefNillPrint
                                        .Columns.Add(rsLnDef.Columns(intCol).ColumnName, rsLnDef.Columns(intCol).DataType)
                                    End With
                                Next
                            End If

                            Dim DRR As DataRow

                            ' Each account row is copied field by field into the shared table, so
                            ' rsLnTrn can be replaced for the next account without losing data.
                            For intRow = 0 To rsLnTrn.Rows.Count - 1

                                DRR = rsTLnTrn.NewRow

                                    DRR("OpeningBalance") = .Rows(intRow)("OpeningBalance")
                                    DRR("Trndate") = .Rows(intRow)("Trndate")
                                    DRR("AcNo") = .Rows(intRow)("AcNo")
                                    DRR("crdr") = .Rows(intRow)("crdr")
                                    DRR("Amount") = .Rows(intRow)("Amount")
                                    DRR("VoucherType") = .Rows(intRow)("VoucherType")
                                    DRR("Principle") = .Rows(intRow)("Principle")
                                    DRR("recprinciple") = .Rows(intRow)("recprinciple")
                                    DRR("recinterest") = .Rows(intRow)("recinterest")
                                    DRR("RecPenal") = .Rows(intRow)("RecPenal")
                                    DRR("reccharges") = .Rows(intRow)("reccharges")
                                    DRR("intApplyTillDate") = .Rows(intRow)("intApplyTillDate")
                                    DRR("Type") = .Rows(intRow)("Type")
                                    DRR("InstrumentFrom") = .Rows(intRow)("InstrumentFrom")
                                    rsTLnTrn.Rows.Add(DRR)

                            Next
                            UpdateDataTable(rsTLnTrn)
                        Else
                            ' An account with no transactions in the period still gets one
                            ' placeholder row so that it shows on the statement. The row carries
                            ' the opening balance dated mToDate, zero amounts and buckets, and a
                            ' null interest date. InsertAt 0 places each such row at the top of
                            ' the shared table.
                            rsTLnTrn.Rows.InsertAt(rsTLnTrn.NewRow, 0)
                            rsTLnTrn.Rows(0)("OpeningBalance") = dblBalance
                            rsTLnTrn.Rows(0)("Trndate") = mToDate.ToString(SQLDATEFORMAT(False))
                            rsTLnTrn.Rows(0)("AcNo") = lngAccNo
                            rsTLnTrn.Rows(0)("crdr") = 0
                            rsTLnTrn.Rows(0)("Amount") = 0
                            rsTLnTrn.Rows(0)("VoucherType") = 0
                            rsTLnTrn.Rows(0)("Principle") = 0
                            rsTLnTrn.Rows(0)("recprinciple") = 0
                            rsTLnTrn.Rows(0)("recinterest") = 0
                            rsTLnTrn.Rows(0)("RecPenal") = 0
                            rsTLnTrn.Rows(0)("reccharges") = 0
                            rsTLnTrn.Rows(0)("intApplyTillDate") = System.DBNull.Value
                            rsTLnTrn.Rows(0)("Type") = 0
                            UpdateDataTable(rsTLnTrn)
                        End If
                    End With
                End If
            Next

            If rsLnDef.Rows.Count = 0 Then
                Exit Function
            End If

            ' Unless nil statements are requested, the report is skipped when the shared
            ' transaction table ended up empty.
            If mNilStatPrint = False Then
                If rsTLnTrn.Rows.Count <= 0 Then
                    GetDCBLoanStatement = Nothing
                    Exit Function
                End If
            End If

            ' Loads deposits held under lien for loans in the selected range, skipping lien
            ' indicator 9. Scalar subqueries resolve the deposit scheme's alpha code and the
            ' loan's account type name and alpha code through Accounts. The loan's last
            ' disbursement date, principal and first instalment date come from LoanDetails. The
            ' result replaces rsLoan and feeds the rptSecurityDepositLoan subreport.
            strSQL = "Select  N.AcNo As Acno,N.LienForAccount As LoanAc1," _
                    & "N.DepositNumber,  " _
                    & "DepositAlpha=(Select AlphaCode From AccountType Where Code = D.Scheme)," _
                    & "/* D.Name As DepName, D.DepositAmount,D.DepositDate,D.ReceiptNumber,D.MaturityDate, */" _
                    & " N.LienForAccount As LoanAc,  LoanName=(Select AccountName From AccountType Where Code in" _
                    & "(Select Q.AcType From AccountMaster P ,Accounts Q where P.acno=Q.Acno and Q.Acno=N.LienForAccount)), " _
                    & " LoanAlpha=(Select AlphaCode From AccountType Where Code in" _
                    & "(Select Q.AcType From AccountMaster P ,Accounts Q where P.acno=Q.Acno and Q.Acno=N.LienForAccount)), " _
                    & " LoanAlphaDescr=(Select AccountName From AccountType Where Code in" _
                    & "(Select Q.AcType From AccountMaster P ,Accounts Q where P.acno=Q.Acno and Q.Acno=N.LienForAccount)), " _
                    & " l.LastDisbDate, l.Principle, l.FirstInstDate From  Lien  N,LoanDetails L,DepositMaster D, AccountMaster A,Accounts G  " _
                    & " Where n.AcNo = D.AcNo" _
                    & " And n.DepositNumber = D.DepositNumber" _
                    & " And A.acno = g.Acno " _
                    & " And N.LienForAccount = L.Acno " _
                    & " And L.Acno = A.Acno " _
                    & " And N.Indicator <> 9 "

            If mReportOption = 1 Then
                strSQL = strSQL & " And N.LienForAccount Between " & mFromAcNo & " and " & mToAcNo
            Else
                strSQL = strSQL & " And G.Customernumber between " & mFromCustNo & " and " & mToCustNo _
                        & " And N.LienForAccount Between " & mFromAcNo & " and " & mToAcNo
            End If
            rsLoan = OpenDataTable(strSQL, "", True)

            ' Repayment schedule rows ordered by instalment date. InstallmentAmount adds balance
            ' principal and interest with nulls taken as 0, so 1000 principal and 45 interest give
            ' 1045.
            strSql2 = "Select L.Acno,L.InstalmentDate As DueDate," _
                    & "InstallmentAmount =(Isnull(L.BalancePrincipal,0) + Isnull(L.Interest,0))  From LoanRepaymentsSchedule L Left Outer join AccountMaster A On L.Acno = A.Acno Left Outer join Accounts G On L.Acno = G.Acno "

            If mReportOption = 1 Then
                strSql2 = strSql2 & " Where L.Acno BETWEEN " & mFromAcNo & " AND " & mToAcNo
            Else
                strSql2 = strSql2 & " Where G.Customernumber BETWEEN " & mFromCustNo & " And " & mToCustNo _
                            & " And L.Acno BETWEEN " & mFromAcNo & " AND " & mToAcNo
            End If
            strSql2 = strSql2 & " Order By L.InstalmentDate "
            rsSecurityLoan = OpenDataTable(strSql2, "", True)

            ' Gold security rows for the selected accounts. The received and delivered columns
            ' read the same quantity and weight fields. OldValue is quantity times net weight
            ' times BooleanRate, so 2 bags of 10 at a rate of 300 give 6000. Rows whose limit or
            ' account has status 9 are excluded. The result is ordered by sanction date and feeds
            ' the rptGoldLoanStockListing3 subreport.
            strSql2 = "select a.acno as Acno,g.Name as PName,c.Alphacode,c.Code as AcType," _
                    & "a.LimitNumber, a.Serialnumber,a.Itemname, BagsRec=isnull(quantity,0), BagsDeli= isnull(quantity,0), NetRec=isnull(NetWeight,0), " _
                    & " NetDeli=isnull(NetWeight,0) , GrosRec=isnull(GrossWeight,0), GrosDeli=isnull(GrossWeight,0), 0  as NewValue,(a.quantity *" _
                    & " A.NetWeight * a.BooleanRate) as OldValue, " _
                    & " l.SanctionDate as securityDate,a.BagNo,a.MarketValue, Balance=(a.quantity * A.NetWeight * a.BooleanRate)-(a.quantity * A.NetWeight * a.BooleanRate),c.accountname " _
                    & " from GoldSecurityView a " _
                    & " Left Outer join AccountMaster b on a.acno = b.acno " _
                    & " Left Outer join Accounts g on g.acno = B.Acno " _
                    & " Left Outer join Accounttype c on g.AcType = c.Code " _
                    & " Left Outer join limitAccount l on a.acno = l.acno and l.limitnumber = a.limitnumber " _
                    & " where l.Status <> 9 And g.status <> 9 "

            If mReportOption = 1 Then
                strSql2 = strSql2 & " And a.acno Between " & mFromAcNo & " and " & mToAcNo
            Else
                strSql2 = strSql2 & " And G.CustomerNumber between " & mFromCustNo & " and " & mToCustNo _
                        & " And a.acno Between " & mFromAcNo & " and " & mToAcNo
            End If
            strSql2 = strSql2 & " Order by l.sanctiondate"
            rsGoldLoan = OpenDataTable(strSql2, "", True)

            ' mDtlRep picks template 11175, which binds only the main table and the transaction
            ' subreport. Otherwise template 11176 is used, which adds the lien deposit and gold
            ' security subreports.
            If mDtlRep = True Then

                ' If the detailed template cannot be loaded, the function returns Nothing and
                ' blnData is left unchanged.
                If objLn.GetReport(11175, RptFileTypeEnum.rptFileCPT, True) = False Then
                    Exit Function
                End If
                ' The main section shows the nil-print table when mNilStatPrint is set, and
                ' otherwise the account definition rows.
                objLn.m_Report.Database.Tables(0).SetDataSource(IIf(mNilStatPrint = True, rsLnDefNillPrint, rsLnDef))
                If mDtlRep = True Then objLn.m_Report.Subreports("rptLoanTrn").Database.Tables(0).SetDataSource(rsTLnTrn)

                ' The title uses the working date in a fixed dd/MM/yyyy pattern, so it does not
                ' follow the thread culture.
                DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Statement As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                ' User and terminal print as one string, such as "admin / 7".
                DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId

                If mReportOption = 1 Then
                    DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "A/c No Between " & mFromAcNo & " - " & mToAcNo
                Else
                    DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Customer No Between " & mFromCustNo & " - " & mToCustNo & " and " & "A/c No Between " & mFromAcNo & " - " & mToAcNo
                End If

                GetDCBLoanStatement = objLn.m_Report
                blnData = True

            Else

                ' A failure to load the summary template ends the method without a report. The
                ' function then returns Nothing and blnData stays unchanged.
                If objLn.GetReport(11176, RptFileTypeEnum.rptFileCPT, True) = True Then
                    objLn.m_Report.Database.Tables(0).SetDataSource(IIf(mNilStatPrint = True, rsLnDefNillPrint, rsLnDef))
                    If mDtlRep = True Then objLn.m_Report.Subreports("rptLoanTrn").Database.Tables(0).SetDataSource(rsTLnTrn)

                    ' Lien deposits from rsLoan, as reloaded after the loop, feed the security
                    ' deposit subreport.
                    objLn.m_Report.Subreports("rptSecurityDepositLoan").Database.Tables(0).SetDataSource(rsLoan)

                    objLn.m_Report.Subreports("rptGoldLoanStockListing3").Database.Tables(0).SetDataSource(rsGoldLoan)

                    DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Statement As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                    DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId

                    If mReportOption = 1 Then
                        DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "A/c No Between " & mFromAcNo & " - " & mToAcNo
                    Else
                        DirectCast(objLn.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Customer No Between " & mFromCustNo & " - " & mToCustNo & " and " & "A/c No Between " & mFromAcNo & " - " & mToAcNo
                    End If

                    GetDCBLoanStatement = objLn.m_Report
                    blnData = True
                End If

            End If

        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module names and
            ' rethrown, so callers never get a partly bound report.
            Throw LANVOVEXError(ex, "GetDCBLoanStatement", g_modName, True)
        End Try

    End Function

End Class
