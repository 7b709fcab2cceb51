' Builds fixed-width text lines for three report summaries and appends each one to the caller's
' DataTable through StringToRs. The summaries cover stop payments, limit accounts by base type and
' demand-draft activity. Each summary function builds SQL with optional branch and customer
' filters, logs the SQL with AddToLog and reads the result through OpenDataTable. It then
' right-aligns each value with setStrVal. A function returns True only after all its lines are
' appended. It returns False as soon as StringToRs fails, and any exception is wrapped by
' LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.CBSFunctions
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Counts stop payments dated before stDate, stop payments dated within stDate..Enddate, and
    ''' reversals within that period, then writes one line of the three totals followed by a dashed
    ''' separator.
    ''' </summary>
    Private Function StopPaySumm(ByVal rs As DataTable, ByVal stDate As Date, ByVal Enddate As Date, Optional ByVal BrCode As Integer = 0, Optional ByVal pCustNo As Integer = 0) As Boolean

        Dim stSQL As String = ""
        Dim rsTemp As DataTable

        Dim Chtot, ChRec, ChRev As Integer
        Dim brstring As String
        Try
            StopPaySumm = False

            ' A BrCode of zero or below adds no branch filter; the customer filter below matches
            ' through the accounts table, since stoppayment is filtered only by acno.
            If BrCode > 0 Then
                brstring = " and branchcode =" & BrCode
            Else
                brstring = ""
            End If

            If pCustNo <> 0 Then
                brstring = brstring & " and acno in (select acno from accounts where customernumber = " & pCustNo & ")"
            End If

            ' The Oracle query returns up to three rows, each with only one non-zero column, while
            ' the other query returns one row built from subqueries. The summing loop below gives
            ' the same totals for both shapes.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Plain Union removes duplicate rows, but two branches can only match when both
                ' are all zeros, so the summed totals are unaffected.
                stSQL = " select count(*) as chtot ,0 as chrec,0 as chrev  from stoppayment where stoppaydate < '" & Me.GetDateStringForSQL(stDate, False) & "' " & brstring & " Union " & " select 0 as chtot ,count(*) as chrec,0 as chrev  from stoppayment  where stoppaydate between '" & Me.GetDateStringForSQL(stDate, False) & "' and '" & Me.GetDateStringForSQL(Enddate, False) & "' " & brstring & " Union " & " select 0 as chtot ,0 as chrec,count(*) as chrev from stoppayment  where reversaldate between '" & Me.GetDateStringForSQL(stDate, False) & "' and '" & Me.GetDateStringForSQL(Enddate, False) & "' " & brstring
            Else
                stSQL = "select count(*) as chtot ,(select count(*) from stoppayment where stoppaydate between '" & stDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' " & brstring & ") as chrec, (select count(*) from stoppayment where reversaldate between '" & stDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' " & brstring & ") as chrev from stoppayment where stoppaydate < '" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & brstring
            End If
            AddToLog("StopPaySumm", stSQL)
            rsTemp = OpenDataTable(stSQL, "", True)
            ' With no rows, nothing is appended and the function still returns True.
            If rsTemp.Rows.Count > 0 Then
                Dim jj As Integer
                For jj = 0 To rsTemp.Rows.Count - 1
                    Chtot = Chtot + rsTemp.Rows(jj)("chtot")
                    ChRec = ChRec + rsTemp.Rows(jj)("chrec")
                    ChRev = ChRev + rsTemp.Rows(jj)("chrev")
                Next jj

                ' For example, Chtot = 12 becomes 23 spaces plus "12" in a 25-character column,
                ' and the two later columns are 20 characters each.
                stSQL = Space(10) & " Pages " & setStrVal(Chtot, 25) & setStrVal(ChRec, 20) & setStrVal(ChRev, 20)
                If Not StringToRs(rs, stSQL) Then Exit Function
                If Not StringToRs(rs, Replace(Space(100), " ", "-")) Then Exit Function
            End If
            StopPaySumm = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "StopPaySumm", "clsReport3", True)
        End Try
    End Function
    ''' <summary>
    ''' For each base type, writes a count line and then an amount line. The amount line is made by
    ''' replaying the same group of rows with Stag flipped.
    ''' </summary>
    Private Function LimitSumm(ByVal rs As DataTable, ByVal stDate As Date, ByVal Enddate As Date, Optional ByVal BrCode As Integer = 0, Optional ByVal pCustNo As Integer = 0) As Boolean
        Dim Stag As Boolean
        Dim stSQL, brstring, tstring As String
        Dim rsTemp As DataTable

        Dim lBaseType As Integer
        Dim PNO As Integer
        Dim l As Integer
        Dim clsDp As dBankParameters
        Dim Renewal, trenwal As Boolean
        Dim graceprd As Integer
        Dim rSTR As String

        Try
            LimitSumm = False
            If BrCode <> 0 Then
                brstring = " and l.branchcode =" & BrCode
            Else
                brstring = ""
            End If

            If pCustNo <> 0 Then
                brstring = brstring & " and s.customernumber = " & pCustNo
            End If

            rSTR = ""
            clsDp = New dBankParameters
            ' The Renewal value filled by this call decides whether the 'c' rows are limited to
            ' renewal date plus grace period equal to stDate.
            clsDp.GetDPChekingDetails(Renewal, trenwal, graceprd)
            If Renewal Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    rSTR = " and (renewaldate + nvl(t.limitgraceperiod,0)) = '" & Me.GetDateStringForSQL(stDate, False) & "' "
                Else
                    rSTR = " and DATEADD(day,isnull(t.limitgraceperiod,0),renewaldate) = '" & stDate.ToString(SQLDATEFORMAT(False)) & "' "
                End If
            End If

            ' The 't' rows are limits sanctioned before stDate, 'n' rows are limits sanctioned on
            ' stDate, and 'c' rows come from the renewal filter; status 9 is excluded from all
            ' three. Union All takes its column names from the first select, which is why every
            ' row is read as tot and tamt. Ordering by ind desc puts t, n, c in that order within
            ' a base type.
            stSQL = " select 't' as ind ,basetype,count(distinct l.acno) as tot,sum(amount) as  tamt  from limitaccount l,accounts s where l.acno = s.acno " & brstring & " and " & Me.GetIsNullForSQL & "(l.status,0) <> 9  and sanctiondate < '" & Me.GetDateStringForSQL(stDate, False) & "' group by basetype " & " Union All " & " select 'n' as ind ,basetype,count(distinct l.acno) as new,sum(amount) as  namt  from limitaccount l,accounts s where l.acno = s.acno " & brstring & " and " & Me.GetIsNullForSQL & "(l.status,0) <> 9  and sanctiondate = '" & Me.GetDateStringForSQL(stDate, False) & "' group by basetype " & " Union All " & " select 'c' as ind ,s.basetype,count(distinct l.acno) as clos,sum(amount) as camt  from limitaccount l,accounts s,accounttype t where s.acno = l.acno and t.code = s.actype and t.currencycode = s.currencycode  and " & Me.GetIsNullForSQL & "(l.status,0) <> 9 " & brstring & rSTR & " group by s.basetype order by basetype ,ind desc"
            AddToLog("LimitSumm", stSQL)

            rsTemp = OpenDataTable(stSQL, "", True)
            tstring = ""
            l = 0
            For PNO = 0 To rsTemp.Rows.Count - 1
                ' A label is 5 spaces plus 8 characters, so a fresh line is 13 long. The length
                ' then marks the column: 13 for t, 38 for n and 52 for c.
                If tstring = "" Then
                    Select Case rsTemp.Rows(PNO)("BaseType")
                        Case 2
                            tstring = Space(5) & "Saving  "
                        Case 3
                            tstring = Space(5) & "Current "
                        Case 4
                            tstring = Space(5) & "Advance "
                        Case 5
                            tstring = Space(5) & "Loan    "
                    End Select
                End If

                ' If a group has no 't' row, this adds the heading and an empty t column so the n
                ' or c value lands at 38 or later.
                If Len(tstring) = 13 AndAlso rsTemp.Rows(PNO)("ind") <> "t" Then
                    tstring = tstring & IIf(Stag, " Amount    ", " No of A/c ") & Space(14)
                End If
                ' If a group has no 'n' row, this adds an empty n column so the c value lands at
                ' column 52.
                If Len(tstring) = 38 AndAlso rsTemp.Rows(PNO)("ind") = "c" Then
                    tstring = tstring & Space(14)
                End If
                ' Stag False is the count pass and reads tot; Stag True is the amount pass and
                ' reads tamt. Both passes use the same column layout.
                If Stag Then
                    If Len(tstring) = 13 Then
                        tstring = tstring & " Amount    " & IIf(rsTemp.Rows(PNO)("ind") = "t", setStrVal(rsTemp.Rows(PNO)("tamt"), 14), Space(14))
                    ElseIf Len(tstring) = 38 Then
                        tstring = tstring & IIf(rsTemp.Rows(PNO)("ind") = "n", setStrVal(rsTemp.Rows(PNO)("tamt"), 14), Space(14))
                    Else
                        tstring = tstring & IIf(rsTemp.Rows(PNO)("ind") = "c", setStrVal(rsTemp.Rows(PNO)("tamt"), 14), Space(14))
                    End If
                Else
                    If Len(tstring) = 13 Then
                        tstring = tstring & " No of A/c " & IIf(rsTemp.Rows(PNO)("ind") = "t", setStrVal(rsTemp.Rows(PNO)("tot"), 14), Space(14))
                    ElseIf Len(tstring) = 38 Then
                        tstring = tstring & IIf(rsTemp.Rows(PNO)("ind") = "n", setStrVal(rsTemp.Rows(PNO)("tot"), 14), Space(14))
                    Else
                        tstring = tstring & IIf(rsTemp.Rows(PNO)("ind") = "c", setStrVal(rsTemp.Rows(PNO)("tot"), 14), Space(14))
                    End If
                End If
                lBaseType = rsTemp.Rows(PNO)("BaseType")
                ' The last row, or a change of BaseType in the next row, ends the current group.
                If PNO = rsTemp.Rows.Count - 1 OrElse lBaseType <> rsTemp.Rows(PNO + 1)("BaseType") Then
                    If Not StringToRs(rs, tstring) Then Exit Function
                    ' After the count line, PNO is set to l - 1 so the loop's Next restarts at the
                    ' group's first row. After the amount line, l moves to the next group.
                    ' Example: for rows 0–2, at PNO = 2 the count line is written and PNO becomes
                    ' -1. The second pass ends at PNO = 2 with the amount line, and l becomes 3.
                    Stag = Not Stag
                    If Stag Then
                        PNO = l - 1
                    Else
                        l = PNO + 1
                    End If
                    tstring = ""
                End If

            Next PNO
            LimitSumm = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "", "ClsReport3", True)
        End Try
    End Function

    ''' <summary>
    ''' Right-aligns Val1 in a field of Lenght characters and treats DBNull as 0. Right keeps the
    ''' rightmost characters, so setStrVal(12, 5) gives "   12" and setStrVal(1234567, 5) gives
    ''' "34567".
    ''' </summary>
    Private Function setStrVal(ByVal Val1 As Object, ByVal Lenght As Short, Optional ByVal DecPoint As Short = 0) As String

        Dim padChar As String
        If IsDBNull(Val1) Then
            Val1 = 0
        End If
        padChar = IIf(DecPoint > 0, "0.", "") & Replace(Space(DecPoint), " ", "0")
        If IsNumeric(Val1) Then
            setStrVal = Right(Space(Lenght) & Val1 & padChar, Lenght)
        Else
            setStrVal = Right(Space(Lenght) + Val1, Lenght)
        End If
    End Function
    ''' <summary>
    ''' Left-aligns Str1, padding or cutting it to exactly Lenght characters; neither ByRef argument
    ''' is changed.
    ''' </summary>
    Private Function setStrLen(ByRef Str1 As String, ByRef Lenght As Short) As String
        setStrLen = Left(Str1 & Space(Lenght), Lenght)
    End Function
    ''' <summary>
    ''' Writes two lines, counts then amounts, with one column per query branch. The columns are:
    ''' DDs issued on stDate with no instrument status, DDs with instrument status 1, and
    ''' RemitTransaction DD rows with trntype 2 and with trntype 5. Every branch is filtered on
    ''' stDate alone.
    ''' </summary>
    Private Function DDIssueSumm(ByVal rs As DataTable, ByVal stDate As Object, ByVal Enddate As Object, Optional ByVal BrCode As Integer = 0, Optional ByVal pCustNo As Integer = 0) As Boolean

        Dim rsTemp As DataTable
        Dim tstring, brstring, stSQL As String
        Dim i As Integer
        Try
            DDIssueSumm = False

            If BrCode <> 0 Then
                ' Both table sets are aliased r, so this single branch filter fits all four
                ' branches.
                brstring = " and r.branchcode = " & BrCode
            Else
                brstring = ""
            End If

            ' Each branch is an ungrouped aggregate, so it always returns exactly one row. The
            ' lines therefore always have four columns in i, p, c, r order. An empty sum comes
            ' back as DBNull and is printed as 0.
            stSQL = " select 'i' as ind,count(*) as cnt ,sum(amount) as amt from trnremitdetails r,dailytransactions d  Where r.Auto = d.Auto And r.branchcode = d.branchcode And r.TrnDate = d.TrnDate " & brstring & " and r.trndate = '" & Me.GetDateStringForSQL(stDate, False) & "' and instrumentstatus is null and UPPER(subtrcode) ='DD' " & " union all " & " select  'p' as ind,count(*) as cnt ,sum(amount) as amt from trnremitdetails r,dailytransactions d  Where r.Auto = d.Auto And r.branchcode = d.branchcode And r.TrnDate = d.TrnDate " & brstring & " and r.trndate = '" & Me.GetDateStringForSQL(stDate, False) & "' and instrumentstatus  = 1 and UPPER(subtrcode) ='DD' " & " union all " & " select  'c' as ind,count(*) as cnt,sum(amount) as amt from RemitTransaction r where  trndate = '" & Me.GetDateStringForSQL(stDate, False) & "' " & brstring & " and trntype =2 and UPPER(ddbc) ='DD' " & " union all " & " select  'r' as ind,count(*) as cnt,sum(amount) as amt from RemitTransaction r where  trndate = '" & Me.GetDateStringForSQL(stDate, False) & "' " & brstring & " and trntype =5 and UPPER(ddbc) ='DD' "

            AddToLog("DDIssueSumm", stSQL)
            rsTemp = OpenDataTable(stSQL, "", True)
            tstring = ""
            tstring = Space(5) & " No A/c  " & Space(5)
            For i = 0 To rsTemp.Rows.Count - 1
                tstring = tstring & setStrVal(rsTemp.Rows(i)("cnt"), 15)
            Next i
            If Not StringToRs(rs, tstring) Then Exit Function
            tstring = Space(5) & "Amount   " & Space(5)
            For i = 0 To rsTemp.Rows.Count - 1
                tstring = tstring & setStrVal(rsTemp.Rows(i)("amt"), 15)
            Next i

            If Not StringToRs(rs, tstring) Then Exit Function
            DDIssueSumm = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DDIssueSumm", "clsReport3", True)
        End Try

    End Function

End Class
