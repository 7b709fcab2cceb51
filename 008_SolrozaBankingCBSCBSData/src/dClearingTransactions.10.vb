' Builds and runs the SQL for cheque clearing slips and for slip bookings and their summaries,
' against the ClearingTransactions and ClearingSlipBooking tables. BuildRecordSetForSlips turns
' pipe-separated UI selections into WHERE clauses, after ToNumberList has normalised the
' comma-separated code lists that go into IN lists. Slip booking rows get their Auto and BatchAuto
' keys from the two GetNext functions, which read MAX+1 from ClearingSlipBooking.
' InsertUpdateSlipBooking calls those GetNext functions before saving, and the Update functions
' later patch batch totals and clearing or daily links by key. Every method wraps failures with
' LANVOVEXError and rethrows them, so callers see one error type.
Partial Public Class dClearingTransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns the authorised, unlocked, unreturned-status clearing cheques for the given branches
    ''' and cities that match the date/type pairs, clearing houses, clearing types, approved banks
    ''' and branches, and optional lots. Rows are ordered by entry time and then Auto. A SelType of
    ''' 0 gives the plain column set. Any other value adds SORTCODE, PRESBKBR and TrnCode, whose SQL
    ''' differs between Oracle and the other database.
    ''' </summary>
    Public Function BuildRecordSetForSlips(ByVal pBranchList As String, _
    ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, _
    ByVal vrClgType As String, _
        ByVal vrBkApprStr As String, ByVal vrBrApprStr As String, ByVal strLots As String, ByVal pCityCode As String, Optional ByVal SelType As Int16 = 0) As DataTable
        'vrBkDateClgTpLst is a "|" separated list of date^clearing type pairs, vrClgHsLst is a "|" separated
        'list of ClgHouse numbers and vrClgType is a "|" separated list of the clearing types selected
        'during the slip print.
        Dim counter As Long
        Dim SQL, ClauseString As String
        Dim vrClTp, vrClgDtTp, vrClgHouse As Object
        Dim sp As Long
        Dim vrclgtp As Integer
        Dim bChDt As Boolean = False
        Dim strTmp As String
        Dim vrRtType As Integer
        Try
            ' Each comma list is rewritten as plain invariant integers before it is pasted into an
            ' IN (...). An entry that is not an integer makes ToNumberList throw, and the Catch
            ' below rethrows it.
            pBranchList = ToNumberList(pBranchList)
            pCityCode = ToNumberList(pCityCode)
            vrBkApprStr = ToNumberList(vrBkApprStr)
            vrBrApprStr = ToNumberList(vrBrApprStr)
            strLots = ToNumberList(strLots)
            If SelType = 0 Then
                ' Both branches of SQL share the same core filters: status null or 0, crdr=2,
                ' authorised=1, type below 26 or equal to 30, locktrn=0, the bank's city in the
                ' city list, and the branch in the same city as the bank. The clearing branch is
                ' matched on bank, code and city, with nulls treated as 0.
                SQL = "select c.TrnDate as TransactionDate, c.AcNo as AccountNo, " & _
                       "c.bankcode,cb.name,c.chequenumber,c.amount,c.lotno,c.BranchCode  " & _
                       ",b.Name as BranchName ,c.ClgBranch as ClgBranchCode ,clgbr.name as ClgBranchName  from  " & _
                       " ClearingBranches clgbr ,clearingtransactions c,clearingbanks cb," & _
                       "branchmaster b where c.bankcode=cb.code " & _
                       "and cb.citycode in (" & pCityCode & ") and " & GetIsNullForSQL() & "(c.status,0)=0 and c.crdr=2 " & _
                       "and c.authorised=1 and (c.type<26 or c.type=30) " & _
                       "and b.code=c.branchcode " & _
                        "and b.citycode=cb.citycode " & _
                       "and c.locktrn=0 and " & GetIsNullForSQL() & "(clgbr.BankCode,0) = " & GetIsNullForSQL() & "(c.BankCode ,0) " & _
                       " and " & GetIsNullForSQL() & "(clgbr.Code,0) = " & GetIsNullForSQL() & "(c.ClgBranch,0) and " & _
                       "" & GetIsNullForSQL() & "(clgbr.cityCode,0) = " & GetIsNullForSQL() & "(cb.citycode ,0) "
            Else
                'trncode & acType added for Bank Applicable Charges
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' SORTCODE is the city code followed by the bank code and the clearing branch,
                    ' each left-padded with zeros to 3 digits. For example, city 400, bank 12 and
                    ' clearing branch 5 give "400012005". PRESBKBR is built the same way from the
                    ' branch's own selfbankclg and selfbranchclg. Oracle takes the last 3
                    ' characters with SUBSTR/LENGTH.
                    SQL = "select c.TrnDate as TransactionDate," & _
                       "c.AcNo as AccountNo, " & _
                       " TO_CHAR(b.citycode) || SUBSTR('0000000' || RTRIM(LTRIM(TO_CHAR(c.bankcode))), LENGTH('0000000' || RTRIM(LTRIM(TO_CHAR(c.bankcode)))) - 3 +1, 3) || SUBSTR('0000000' || RTRIM(LTRIM(TO_CHAR(c.clgbranch))), LENGTH('0000000' || RTRIM(LTRIM(TO_CHAR(c.clgbranch)))) - 3 +1, 3) as SORTCODE, " & _
                       " c.bankcode,cb.name,c.chequenumber,c.amount,c.lotno,c.BranchCode,NVL(MT.TrnCode, 0) as TrnCode,b.Name as BranchName," & _
                       "c.ClgBranch as ClgBranchCode,clgbr.name as ClgBranchName, " & _
                       " TO_CHAR(b.citycode) || SUBSTR('0000000' || RTRIM(LTRIM(TO_CHAR(b.selfbankclg))), LENGTH('0000000' || RTRIM(LTRIM(TO_CHAR(b.selfbankclg)))) - 3 +1, 3) || SUBSTR('0000000' || RTRIM(LTRIM(TO_CHAR(b.selfbranchclg))), LENGTH('0000000' || RTRIM(LTRIM(TO_CHAR(b.selfbranchclg)))) - 3 +1, 3) as PRESBKBR " & _
                       " from  " & _
                       " ClearingBranches clgbr , clearingtransactions c,clearingbanks cb,branchmaster b ,accounttype at left outer join " & _
                       " MICRTransactionCode MT on  (at.BaseType=nvl(MT.BaseType,0) " & _
                       "  and at.basetype <> 1)  where c.bankcode=cb.code " & _
                       "and cb.citycode in (" & pCityCode & ") and nvl(c.status,0)=0 and c.crdr=2 " & _
                       "and c.authorised=1 and (c.type<26 or c.type=30) " & _
                       "and b.code=c.branchcode " & _
                       "and b.citycode=cb.citycode and c.AcType=at.Code  " & _
                       "and c.locktrn=0  " & _
                       "and nvl(clgbr.BankCode,0) = nvl(c.BankCode ,0) " & _
                       " and nvl(clgbr.Code,0) = nvl(c.ClgBranch,0)  and " & _
                       "nvl(clgbr.cityCode,0) = nvl(cb.citycode ,0) "
                Else
                    ' Same columns as the Oracle query, using convert and Right for the zero
                    ' padding. The left join to MICRTransactionCode leaves TrnCode as 0 when the
                    ' account type's base type is 1 or has no match.
                    SQL = "select c.TrnDate as TransactionDate,c.AcNo as AccountNo, " & _
                    "convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),c.bankcode))),3) + Right('0000000' + rtrim(ltrim(convert(char(3),c.clgbranch))),3)  as SORTCODE , " & _
                    " c.bankcode,cb.name,c.chequenumber,c.amount,c.lotno,c.BranchCode, " & _
                    " convert(char(3),b.citycode ) + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbankclg))),3) + Right('0000000' + rtrim(ltrim(convert(char(3),b.selfbranchclg))),3)  as PRESBKBR," & GetIsNullForSQL() & "(MT.TrnCode,0) as TrnCode ,b.Name as BranchName , c.ClgBranch as ClgBranchCode ,clgbr.name as ClgBranchName  from  " & _
                    " ClearingBranches clgbr , clearingtransactions c,clearingbanks cb,branchmaster b ,accounttype at left outer join " & _
                    " MICRTransactionCode MT on  (at.BaseType=isnull(MT.BaseType,0) " & _
                    "  and at.basetype <> 1)  where c.bankcode=cb.code " & _
                    "and cb.citycode in (" & pCityCode & ") and ISNULL(c.status,0)=0 and c.crdr=2 " & _
                    "and c.authorised=1 and (c.type<26 or c.type=30) " & _
                    "and b.code=c.branchcode " & _
                    "and b.citycode=cb.citycode and c.AcType=at.Code  " & _
                    "and c.locktrn=0  " & _
                    "and ISNULL(clgbr.BankCode,0) = ISNULL(c.BankCode ,0) " & _
                    " and ISNULL(clgbr.Code,0) = ISNULL(c.ClgBranch,0) and " & _
                       "ISNULL(clgbr.cityCode,0) = ISNULL(cb.citycode ,0) "
                End If
            End If
            SQL = SQL & " and c.branchcode in (" & pBranchList & ")"
            ClauseString = ""

            ' The rest of the WHERE clause is collected in ClauseString, which starts with "(" so
            ' that the OR-ed date/type pairs are grouped before the AND-ed filters that follow.
            SQL = SQL & " And "
            ClauseString = "("

            'Date & ClearingType processing
            vrClTp = Split(vrBkDateClgTpLst, "|")
            ' The list is expected to end with "|", so Split gives one empty trailing element and
            ' only indexes 0 to UBound-1 are real entries. For example, "d1^1|d2^3|" gives UBound
            ' 2 and two pairs. A string with no "|" gives UBound 0, and the date filter becomes
            ' 1=1.
            If UBound(vrClTp) <> 0 Then
                sp = UBound(vrClTp)
            Else
                sp = 0
            End If
            If sp > 0 Then
                For counter = 0 To sp - 1
                    vrClgDtTp = Split(vrClTp(counter), "^")
                    ' Each entry must be date^type. The date is formatted by GetDateStringForSQL
                    ' and the type is forced through CLng, so a missing "^" part or a non-numeric
                    ' type raises an exception here.
                    ClauseString = ClauseString & "(c.trndate='" & GetDateStringForSQL(vrClgDtTp(0), False) & "' and c.clgtype=" & CLng(vrClgDtTp(1)).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "
                    If counter <> UBound(vrClTp) - 1 Then
                        ClauseString = ClauseString & " or "
                    Else
                        ClauseString = ClauseString & ")"
                    End If
                Next
            Else
                ClauseString = ClauseString & "1=1)"
            End If

            'ClgHouse Processing
            vrClgHouse = Split(vrClgHsLst, "|")
            ' Clearing house numbers 1 to 4 each add an AND on their own clghouse flag, so
            ' choosing several houses requires the bank to be flagged for all of them. Other
            ' numbers add nothing. Like the date list, the last element after the trailing "|" is
            ' skipped.
            If UBound(vrClgHouse) <> 0 Then
                For counter = 0 To UBound(vrClgHouse) - 1
                    If vrClgHouse(counter) = 1 Then 'cbClgHs1
                        ClauseString = ClauseString & " and cb.clghouse1= '1' "
                    End If
                    If vrClgHouse(counter) = 2 Then 'cbClgHs2
                        ClauseString = ClauseString & " and cb.clghouse2= '1' "
                    End If
                    If vrClgHouse(counter) = 3 Then 'cbClgHs3
                        ClauseString = ClauseString & " and cb.clghouse3= '1' "
                    End If
                    If vrClgHouse(counter) = 4 Then 'cbClgHs4
                        ClauseString = ClauseString & " and cb.clghouse4= '1' "
                    End If

                Next
            End If

            'Clg Type Processing
            vrClTp = Split(vrClgType, "|")
            If UBound(vrClTp) <> 0 Then
                bChDt = False
                ' Codes 1 to 5 and 6 are collected into a ClgType IN list with a trailing comma.
                ' vrclgtp remembers whether any of codes 1 to 5 was chosen, and vrRtType whether
                ' return type 6 was chosen. Both start at 0.
                strTmp = " And c.ClgType in ("
                For counter = 0 To UBound(vrClTp) - 1
                    If vrClTp(counter) = 1 Then ' cbNormal
                        strTmp = strTmp & "1,"
                        vrclgtp = vrClTp(counter)
                    End If
                    If vrClTp(counter) = 2 Then 'cbSecond
                        strTmp = strTmp & "2,"
                        vrclgtp = vrClTp(counter)
                    End If
                    If vrClTp(counter) = 3 Then 'cbhighvalue
                        strTmp = strTmp & "3,"
                        vrclgtp = vrClTp(counter)
                    End If
                    If vrClTp(counter) = 4 Then 'cbinstrument
                        strTmp = strTmp & "4,"
                        vrclgtp = vrClTp(counter)
                    End If
                    If vrClTp(counter) = 5 Then 'cbspecial
                        strTmp = strTmp & "5,"
                        vrclgtp = vrClTp(counter)
                    End If
                    If vrClTp(counter) = 6 Then 'cbReturn
                        strTmp = strTmp & "6,"
                        vrRtType = vrClTp(counter)
                    End If
                Next
                ' Both a return type and a normal type were chosen, so returnindicator may be 1, 0
                ' or null. For example, "1|6|" gives "in (1,6) and (c.returnindicator=1 or (...0
                ' or null))".
                If vrRtType = 6 And vrclgtp <> 0 Then
                    strTmp = Left(strTmp, Len(strTmp) - 1)
                    strTmp = strTmp & ") and (c.returnindicator=1 or (c.returnindicator=0 or c.returnindicator is null)) "
                ElseIf vrRtType = 6 Then
                    strTmp = Left(strTmp, Len(strTmp) - 1)
                    strTmp = strTmp & ") and (c.returnindicator=1 ) "
                Else
                    ' No return type was chosen, so returned cheques are excluded. Each branch
                    ' first strips the trailing comma left by the loop above.
                    strTmp = Left(strTmp, Len(strTmp) - 1)
                    strTmp = strTmp & ") and (c.returnindicator=0 or c.returnindicator is null)"
                End If
                ClauseString = ClauseString & strTmp
            End If

            ' vrBkApprStr and vrBrApprStr are always applied as IN lists, while the lot filter is
            ' added only when strLots is non-empty.
            SQL = SQL & ClauseString & " and c.bankcode in (" & vrBkApprStr & ")" & " and c.clgbranch in (" & vrBrApprStr & ")"
            If strLots <> "" Then
                SQL = SQL & " and c.lotno in (" & strLots & ")"
            End If
            SQL = SQL & " order by c.entrytime,c.auto"

            BuildRecordSetForSlips = OpenDataTable(SQL, "", True)

        Catch objException As Exception
            Throw LANVOVEXError(objException, "BuildRecordSetForSlips", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Splits the list on commas, trims each part, parses it as a Long and rebuilds it with single
    ''' commas. For example, " 3, 07 " becomes "3,7". Null or empty input is returned unchanged, and
    ''' any non-integer part throws.
    ''' </summary>
    Private Function ToNumberList(ByVal pList As String) As String
        If String.IsNullOrEmpty(pList) Then Return pList
        Dim parts() As String = pList.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Returns each distinct transaction date for the branch that has authorised, status 0 or null
    ''' rows with a positive lot number. The result is grouped so that each date appears once.
    ''' </summary>
    Public Function GetBookingDateList(ByVal BranchID As Integer) As DataTable
        Try
            Dim Query As String = "select trndate from clearingtransactions where branchcode=" & BranchID & " and authorised=1"
            Query = Query & " and " & GetIsNullForSQL() & "(status,0)=0  and lotno > 0 group by trndate"
            Return OpenDataTable(Query, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBookingDateList", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Assigns keys to new rows and saves the table. The first Added row takes Auto from
    ''' GetNextAutoForSlipBooking, and each later Added row takes the previous value plus 1, so one
    ''' database read covers the whole batch. Rows that are not Added keep their keys. A null or
    ''' empty table returns True without touching the database.
    ''' </summary>
    Public Function InsertUpdateSlipBooking(ByVal dt As DataTable, Optional ByRef pAuto As Int32 = 0, Optional ByRef pBatchAuto As Int32 = 0) As Boolean
        Dim bOK As Boolean = False
        ''A situation where table can be Nothing, Skip Action
        If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return True
        Dim ID As Int32 = 0
        Dim BID As Int64 = 0
        Try
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If ID = 0 Then
                        ID = GetNextAutoForSlipBooking()
                    Else
                        ID = ID + 1
                    End If
                    ' A batch number is fetched only once, at the first Added row that has no
                    ' positive BatchAuto. Every such row then shares it, while rows that already
                    ' carry a positive BatchAuto keep their own.
                    If BID = 0 Then
                        If IsDBNull(dr("BatchAuto")) OrElse CType(dr("BatchAuto"), Long) <= 0 Then
                            BID = GetNextBatchAutoForSlipBooking()
                        End If
                    End If

                    If IsDBNull(dr("BatchAuto")) OrElse CType(dr("BatchAuto"), Long) <= 0 Then
                        dr("BatchAuto") = BID
                    End If
                    dr("Auto") = ID
                    ' The ByRef outputs hold the last Added row's Auto and the shared BID.
                    ' pBatchAuto stays 0 when every Added row brought its own BatchAuto.
                    pAuto = ID
                    pBatchAuto = BID
                End If
            Next
            ' changed for RTGS awaiting Pan Card issue on 18-Jul-2015
            dt.TableName = "ClearingSlipBooking"
            bOK = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateSlipBooking", gModuleName, True)
        Finally
            ' Only this method's local reference is cleared, because dt is passed ByVal; the
            ' caller's table is unaffected.
            If Not dt Is Nothing Then dt = Nothing
        End Try
        Return bOK
    End Function

    Public Function GetNextAutoForSlipBooking() As Long
        Dim Auto As Long = 1
        Try
            Dim objResult As Object
            ' MAX is null-coalesced to 0, so an empty table yields 1. Otherwise the result is the
            ' largest Auto plus 1.
            objResult = ExecuteScalar("SELECT " & GetIsNullForSQL() & "(MAX(Auto),0) FROM ClearingSlipBooking", True)
            If Not IsDBNull(objResult) Then
                Auto = CType(objResult, Long) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoForSlipBooking", gModuleName, True)
        End Try
        Return Auto
    End Function

    Public Function GetNextBatchAutoForSlipBooking() As Long
        Dim Auto As Long = 1
        Try
            Dim objResult As Object
            ' Same rule as GetNextAutoForSlipBooking, applied to BatchAuto.
            objResult = ExecuteScalar("SELECT " & GetIsNullForSQL() & " (MAX(BatchAuto),0) FROM ClearingSlipBooking", True)
            If Not IsDBNull(objResult) Then
                Auto = CType(objResult, Long) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchAutoForSlipBooking", gModuleName, True)
        End Try
        Return Auto
    End Function

    Public Function GetSlipBookingRecords(ByVal BatchAuto As Int64, ByVal BranchCode As Int32, Optional ByVal isAutho As Int16 = 0) As DataTable
        Dim Dt As DataTable = Nothing
        Try
            ' With isAutho 0, all unposted rows of the batch and branch are returned. Any other
            ' value selects rows whose IsPosted equals that value and that already have a ClgAuto,
            ' using the helper's column list.
            If isAutho = 0 Then
                Dt = OpenDataTable("SELECT * FROM ClearingSlipBooking WHERE " & GetIsNullForSQL() & "(IsPosted,0) = 0 AND BatchAuto=" & BatchAuto & " AND BranchCode=" & BranchCode, "ClearingSlipBooking", True)
            Else
                Dt = OpenDataTable(dbHelper.GetSelectQuery("ClearingSlipBooking") & " WHERE " & GetIsNullForSQL() & "(IsPosted,0) = " & isAutho & " AND BatchAuto=" & BatchAuto & " AND BranchCode=" & BranchCode & " and clgauto is not null ", "ClearingSlipBooking", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingRecords", gModuleName, True)
        End Try
        Return Dt
    End Function

    Public Function GetNotPostedSlipBookingBatch(ByVal BranchCode As Integer, ByVal TrnDate As Date) As DataTable
        Dim Dt As DataTable = Nothing
        Dim Query As String
        Try
            Query = String.Empty
            ' One row is returned per unposted batch on the date. The batch's declared
            ' TotalCheques and SlipAmount sit beside the count and sum of the rows actually
            ' entered, so a mismatch shows an incomplete slip. Only rows whose AcNo exists in
            ' Accounts are counted.
            Query = Query & " SELECT a.BatchAuto,a.AcNo,b.Name AS AcName,a.TotalCheques,a.SlipAmount,Count(*) AS EnteredCheques,SUM(Amount) AS EnteredAmount "
            Query = Query & " FROM ClearingSlipBooking a,Accounts b "
            Query = Query & " WHERE " & GetIsNullForSQL() & "(a.IsPosted,0)=0 AND a.BranchCode=" & BranchCode & " AND a.AcNo=b.AcNo "
            Query = Query & " AND TrnDate = '" & GetDateStringForSQL(TrnDate, False) & "' "
            Query = Query & " Group By a.BatchAuto,a.AcNo,b.Name,a.TotalCheques,a.SlipAmount "
            Query = Query & " ORDER BY a.BatchAuto "

            Dt = OpenDataTable(Query, "ClearingSlipBooking", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNotPostedSlipBookingBatch", gModuleName, True)
        End Try
        Return Dt
    End Function

    Public Function UpdateSlipBookingAmount(ByVal BatchAuto As Long, ByVal Amount As Decimal) As Boolean
        Dim bOK As Boolean = False
        Try
            ' SlipAmount is stored on every row of the batch, so all rows with this BatchAuto are
            ' updated together.
            Dim sb As String = "UPDATE ClearingSlipBooking SET SlipAmount=" & Amount & " WHERE BatchAuto=" & BatchAuto
            ExecuteQuery(sb, True, 180)
            bOK = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSlipBookingAmount", gModuleName, True)
        End Try
        Return bOK
    End Function

    Public Function UpdateSlipBookingTotalCheque(ByVal BatchAuto As Long, ByVal totCheque As Decimal) As Boolean
        Dim bOK As Boolean = False
        Try
            ' Like SlipAmount, the declared cheque count is rewritten on every row of the batch.
            Dim sb As String = "UPDATE ClearingSlipBooking SET TotalCheques=" & totCheque & " WHERE BatchAuto=" & BatchAuto
            ExecuteQuery(sb, True, 180)
            bOK = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSlipBookingTotalCheque", gModuleName, True)
        End Try
        Return bOK
    End Function

    Public Function UpdateClgAutoForSlipBooking(ByVal SlipBookingAuto As Int32, ByVal ClgAuto As Int32) As Boolean
        Dim bOK As Boolean = False
        Try
            Dim sb As String
            ' Links one slip booking row, found by its Auto, to the clearing transaction created
            ' from it. GetSlipBookingRecords relies on this link when isAutho is non-zero.
            sb = "UPDATE ClearingSlipBooking SET ClgAuto=" & ClgAuto & " WHERE Auto=" & SlipBookingAuto
            ExecuteQuery(sb, True, 180)
            bOK = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateClgAutoForSlipBooking", gModuleName, True)
        End Try
        Return bOK
    End Function
    'Added for ClgAuto & DailyAuto mismatching in GCF Tables Reconciliation
    Public Function UpdateDailyAutoForSlipBooking(ByVal ClgAuto As Integer, ByVal mClgTrnDate As Object, ByVal mDailyAuto As Integer, ByVal mDailyTrnDate As Object, ByVal mBranchCode As Integer) As Boolean
        Dim bOK As Boolean = False
        Dim sb As String
        Try
            ' Rows are matched by clearing Auto, clearing transaction date and branch together,
            ' and both daily values are written in one statement.
            sb = "UPDATE ClearingSlipBooking SET  DailyAuto = " & mDailyAuto & ",DailyTrnDate ='" & GetDateStringForSQL(mDailyTrnDate, False) & "' " & _
            " where  ClgAuto=" & ClgAuto & " and TrnDate = '" & GetDateStringForSQL(mClgTrnDate, False) & "' and Branchcode = " & mBranchCode
            ExecuteQuery(sb, True, 180)
            bOK = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyAutoForSlipBooking", gModuleName, True)
        End Try
        Return bOK
    End Function

    Public Function GetBookingClgSummary(ByVal pBranchCode As Int32, ByVal pTrnDate As Date) As DataTable
        Dim Dt As DataTable = Nothing
        Dim Query As String
        Try
            ' One row is returned per clearing type for the branch and date. The outer Count and
            ' Sum cover all rows whose Status is not 1, and the correlated subqueries split them
            ' into unauthorised (Authorised null or 0) and authorised totals. Types outside 1 to 5
            ' get a null description. A Status of NULL fails "<> 1", so such rows are left out,
            ' and a subquery with no rows gives a null amount.
            Query = "SELECT a.ClgType,CASE a.ClgType WHEN 1 THEN 'Normal Clearing' WHEN 2 THEN 'Second Clearing' WHEN 3 THEN 'High Value' WHEN 4 THEN 'Instrument' WHEN 5 THEN 'Special' END AS ClgTypeDesc," & _
                     "Count(a.Auto) AS TotalCheques, SUM(a.Amount) AS TotalAmount , " & _
                     "(SELECT Count(Auto) AS ChequesCount FROM ClearingTransactions WHERE TrnDate=a.TrnDate AND BranchCode=a.BranchCode AND (Authorised IS NULL OR Authorised=0) AND Status <> 1 AND ClgType=a.ClgType) AS TotalUnAuthoCheques, " & _
                     " (SELECT SUM(Amount) AS TotalAmt FROM ClearingTransactions WHERE TrnDate=a.TrnDate AND BranchCode=a.BranchCode AND (Authorised IS NULL OR Authorised=0) AND Status <> 1 AND ClgType=a.ClgType) AS TotalUnAuthoAmount, " & _
                     " (SELECT Count(Auto) AS ChequesCount FROM ClearingTransactions WHERE TrnDate=a.TrnDate AND BranchCode=a.BranchCode AND (Authorised IS NOT NULL AND Authorised=1) AND Status <> 1 AND ClgType=a.ClgType) AS TotalAuthoCheques, " & _
                     " (SELECT SUM(Amount) AS TotalAmt FROM ClearingTransactions WHERE TrnDate=a.TrnDate AND BranchCode=a.BranchCode AND (Authorised IS NOT NULL AND Authorised=1) AND Status <> 1 AND ClgType=a.ClgType) AS TotalAuthoAmount " & _
                     " FROM ClearingTransactions a " & _
                     "WHERE a.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' AND a.BranchCode=" & pBranchCode & " AND a.Status <> 1   " & _
                     "GROUP BY a.ClgType,a.BranchCode,a.TrnDate "


            Dt = OpenDataTable(Query, "GetBookingClgSummary", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBookingClgSummary", gModuleName, True)
        End Try
        Return Dt
    End Function


End Class
