' Answers account and batch questions for transaction processing by counting or summing rows of
' the daily transaction table, sometimes together with a month table chosen by
' GetTrnMonthTableName, and records approval or rejection of back-dated transactions. Each method
' builds one SQL text and runs it through the inherited ExecuteScalar, OpenDataTable or
' ExecuteQuery helpers. A null or missing scalar becomes zero or False. Any failure is wrapped by
' LANVOVEXError with the method's own name and g_modName and rethrown. The methods keep no state
' of their own between calls, so they can be called in any order.
Imports System.Data.OleDb

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Counts the account's rows with Status 0, Authorised 1, CrDr above 3 and type below 26. It
    ''' counts the daily table and, when the date maps to another table, that month table as well.
    ''' </summary>
    Public Function GetTotalDebitRecInMonth(ByVal pAcNo As Long, ByVal pTrndate As Object) As Integer
        Try
            ' pTrndate must convert with CDate; a value that can't raises an error that is wrapped
            ' and rethrown below.
            Dim pTrnTableName As String = GetTrnMonthTableName(CDate(pTrndate), True)

            Dim strSQL As String
            ' When the month table resolves to DailyTransactions itself, a single count keeps the
            ' same rows from being counted twice.
            If pTrnTableName = "DailyTransactions" Then
                strSQL = "SELECT count(*) FROM DailyTransactions WHERE AcNo=" & pAcNo & " AND Status=0 AND Authorised=1 AND CrDr>3 and type < 26 "
            Else
                strSQL = "select sum(trncount) from "
                strSQL += " (SELECT count(*) trncount FROM DailyTransactions WHERE AcNo=" & pAcNo & " AND Status=0 AND Authorised=1 AND CrDr>3 and type < 26 "
                ' UNION ALL keeps both count rows even when they are equal. With 3 daily and 3
                ' month rows, UNION would collapse them to one row and sum to 3, while UNION ALL
                ' sums to 6.
                strSQL += " union all "
                strSQL += " SELECT count(*) trncount FROM " & pTrnTableName & _
                                    " WHERE AcNo=" & pAcNo & " AND Status=0 AND Authorised=1 AND CrDr>3 and type < 26) a "
            End If

            Dim pDebitTrnCount As Object = ExecuteScalar(strSQL, True)

            ' A DBNull scalar is treated as no rows and falls through to 0.
            If Not IsDBNull(pDebitTrnCount) Then
                Return CInt(pDebitTrnCount)
            End If

            Return 0

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "GetTotalDebitRecInMonth", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' PURPOSE: Function IsCreditTrnToday Used for Validate daily Pre Passing transaction
    ''' </summary>
    ''' <returns>True when an authorised credit transaction exists today for the account</returns>
    Public Function IsCreditTrnToday(ByVal dblAcno As Double) As Boolean
        Try

            Dim pCreditTrnCount As Object
            ' Status and authorised are wrapped in the function named by GetIsNullForSQL with
            ' default 0. A null status therefore passes the =0 test, while a null authorised fails
            ' the =1 test. CrDr below 4 is the complement of the CrDr above 3 filter in
            ' GetTotalDebitRecInMonth.
            Dim strSQL As String = "select count(*) from dailytransactions where acno =" & dblAcno & " and " & GetIsNullForSQL() & "(status,0) =0 and " & GetIsNullForSQL() & _
                  "(authorised,0) =1 and type < 26  and crdr <4"

            pCreditTrnCount = ExecuteScalar(strSQL, True)
            If Not IsDBNull(pCreditTrnCount) Then

                ' Any count of one or more gives True.
                If CInt(pCreditTrnCount) > 0 Then
                    Return True
                Else

                    Return False
                End If

            End If

            Return False

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "IsCreditTrnToday", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' GetLastCreditTrnDate 
    ''' </summary>
    ''' <remarks>True  : Credit Trn Exist.
    ''' False : Credits Not Exist.
    ''' </remarks>
    Public Function GetLastCreditTrnDate(ByVal dblAcno As Double, ByRef poutDate As Date) As Boolean
        Try
            Dim pDate As Object
            ' Uses the same filter as IsCreditTrnToday, but on monthlytransactions and taking the
            ' latest trndate instead of a count, so rows only in the daily table are not
            ' considered.
            Dim strSQL As String = "select max(trndate) from monthlytransactions where acno =" & dblAcno & " and " & GetIsNullForSQL() & "(status,0) =0 and " & GetIsNullForSQL() & _
                  "(authorised,0) =1 and type < 26  and crdr <4"

            pDate = ExecuteScalar(strSQL, True)
            ' MAX over no matching rows yields DBNull, so False is returned and poutDate keeps
            ' whatever value the caller passed in.
            If Not IsNothing(pDate) AndAlso Not IsDBNull(pDate) Then
                poutDate = CDate(pDate)
                Return True
            Else
                Return False
            End If

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "GetLastCreditTrnDate", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' PURPOSE: Totals the inter-branch transactions of the account for today or for the month so far
    ''' </summary>
    ''' <returns>True:Total record exists in the period for the account given</returns>
    Public Function IsValidForInterBrTransaction(ByVal pAcno As Double, ByVal pCRDr As Short, ByVal pPeriod As Short, _
            ByVal pWorkingDate As Object, ByRef pTotalTrnAmt As Decimal, ByRef pTotalNoOfTrn As Short) As Boolean
        Try

            Dim strSQL As String
            Dim pdtOpMain As DataTable
            Dim pStartDate As Date
            Dim strMonthTable As String

            ' pPeriod 0 reads the daily table only. Any other value also adds the month table,
            ' from the first of the working date's month up to the working date.
            If pPeriod = 0 Then
                ' for the current month
                Select Case pCRDr
                    ' Cases pair CrDr values 1 with 4, 2 with 5 and 3 with 6; only pCRDr values 1
                    ' to 6 build a query. The 1/4 and 2/5 queries both also take CrDr 3 and 6 rows
                    ' and differ only in the transactiontype flag tested, cash versus clearing.
                    Case 1, 4
                        'deposit by cash or transfer in
                        strSQL = " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode " _
                        & " and crdr in(1,4,3,6)  and type in(select code from transactiontype where cash =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno

                    Case 2, 5
                        strSQL = " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                                & " and crdr in(2,5,3,6)  and type in(select code from transactiontype where clearing =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno

                    ' This query reads BranchCode and TransactionCode from dailytransactions
                    ' alone, without the accounts join the other cases use, and limits type to 3.
                    Case 3, 6
                        'TP and Other Banks.
                        strSQL = " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions where status = 0 and  BranchCode <> TransactionCode  " _
                       & " and crdr in(3,6)  and type =3 and vouchertakenfrom not in(1008, 26 ,201) and actype >2 and acno = " & pAcno

                End Select
            Else
                ' For example, a working date on the 17th gives a start date on the 1st of that
                ' month, picks the month table for that 1st, and filters that table to trndate
                ' from the 1st to the 17th.
                pStartDate = DateSerial(CDate(pWorkingDate).Year, CDate(pWorkingDate).Month, 1)
                strMonthTable = GetTrnMonthTableName(pStartDate, True)

                Select Case pCRDr
                    ' The outer SELECT sums the count and amount of the two UNION ALL rows: the
                    ' month table's date range first, then the daily table, whose part has no date
                    ' filter.
                    Case 1, 4
                        'deposit by cash or transfer in
                        strSQL = "select  SUM(TotalRec) as TotalRec,sum(amount) as Amount from ( select count(*) as TotalRec,sum(amount) as Amount from " & strMonthTable & "  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "  and crdr in(1,4,3,6)  and type in(select code from transactiontype where cash =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno _
                        & " and trndate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' " _
                        & " union all " _
                        & " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "  and crdr in(1,4,3,6)  and type in(select code from transactiontype where cash =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno & ") A "

                    Case 2, 5
                        strSQL = "select  SUM(TotalRec) as TotalRec,sum(amount) as Amount from ( select count(*) as TotalRec,sum(amount) as Amount from " & strMonthTable & "  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "  and crdr in(2,5,3,6)  and type in(select code from transactiontype where Clearing =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno _
                        & " and trndate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' " _
                        & " union all " _
                        & " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "  and crdr in(2,5,3,6)  and type in(select code from transactiontype where Clearing =1 and code < 26)  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno & ") A "


                    Case 3, 6
                        'Transfer in and out
                        strSQL = "select  SUM(TotalRec) as TotalRec,sum(amount) as Amount from ( select count(*) as TotalRec,sum(amount) as Amount from " & strMonthTable & "  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "   and crdr in(3,6)  and type =3  and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno _
                        & " and trndate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' " _
                        & " union all " _
                        & " select count(*) as TotalRec,sum(amount) as Amount from dailytransactions  d,accounts a where d.acno=a.acno and d.status = 0 and  a.BranchCode <> TransactionCode  " _
                        & "   and crdr in(3,6)  and type = 3  and type < 26 and vouchertakenfrom not in(1008, 26 ,201) and d.actype >2 and d.acno = " & pAcno & ") A "

                End Select


            End If
            ' An aggregate SELECT without GROUP BY returns one row even when nothing matches, so
            ' the False path below is reached only if the table comes back empty.
            pdtOpMain = OpenDataTable(strSQL, "", True)


            ' Appending an empty string turns a DBNull amount or count into text that Val reads as
            ' 0. A count above 32767 makes CShort throw, and that error is wrapped and rethrown.
            If pdtOpMain.Rows.Count > 0 Then
                'total amount
                pTotalTrnAmt = Val(pdtOpMain.Rows(0).Item("Amount") & "")

                'total no of trn
                pTotalNoOfTrn = CShort(Val(pdtOpMain.Rows(0).Item("TotalRec") & ""))

                Return True
            End If

            'initialise by values
            pTotalTrnAmt = 0
            ' Both outputs are reset, so the caller's values read zero whenever False is returned.
            pTotalNoOfTrn = 0
            Return False

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "IsValidForInterBrTransaction", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' READ ALL THE UNPASSED TRANSACTIONS OF GIVEN BATCH ID AND GIVEN BRANCHCODE
    ''' </summary>
    Public Function GetListForPassTrasnsferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        ' Returns the batch's daily rows, with columns listed by dbHelper.GetFieldNames under
        ' prefix d, plus the account's currencycode as AcCurrency. Only rows with status 0 and
        ' authorised 0 for the given branch and scrollid are included.
        Dim strSQL As String = String.Empty

        Try


            strSQL = "Select " & dbHelper.GetFieldNames("dailytransactions", "d") & ",a.currencycode as AcCurrency " _
                        & " from dailytransactions d, Accounts a " _
                        & " where d.acno=a.acno " _
                        & " and d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID _
                        & " and d.status = 0 and d.authorised = 0 "

            ' The DataTable is named after the inherited TableName property.
            Return OpenDataTable(strSQL, TableName, True)
        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "GetListForPassTrasnsferBatch", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' GetUnPassedTrasnsferBatchTotals
    ''' </summary>
    ''' <history>
    ''' ADDED ON 20-JUN-2005
    ''' Purpose:On passing of Transfer Batch, gives of Count
    '''     of UnPassed Transactions of the same Batch
    ''' </history>
    Public Function getTotalOfTrfBatchbyScrollidTrn(ByVal lngScrollid As Long) As Integer

        Dim objPendingCount As Object
        Dim strSQL As String
        Try
            ' Counts pending rows of the scroll across all branches. Null status and null
            ' authorised both count as 0, so rows with either null are included.
            strSQL = "Select Count(*) From DailyTransactions Where scrollid=" & lngScrollid & " And " & GetIsNullForSQL() & "(Status,0)=0 And " & GetIsNullForSQL() & "(Authorised,0)=0"
            objPendingCount = ExecuteScalar(strSQL, True)

            ' Or evaluates both checks, which both accept Nothing; either case returns 0.
            If IsNothing(objPendingCount) Or IsDBNull(objPendingCount) Then
                Return 0
            Else
                Return CInt(objPendingCount)

            End If
        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "getTotalOfTrfBatchbyScrollidTrn", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' IsAnyAuthoTrnGenerateforTDBatchNumber
    ''' </summary>
    ''' <history>
    ''' Branch code as Transactioncode is added in where condition on 16-Apr-2018
    ''' </history>
    Public Function IsAnyAuthoTrnGenerateforTDBatchNumber(ByVal lngTdBatchNumber As Long, ByVal intBranchcode As Integer) As Boolean
        Dim objTrnCount As Object
        Dim strSQL As String
        Try
            ' Counts only rows whose transactioncode equals the branch, with status 0, authorised
            ' 1 and type below 26. Unlike the pending counts, these columns are compared directly,
            ' so null values do not match.
            strSQL = "select count(*) from dailytransactions d " & _
            "where   " & _
            "d.tdbatchnumber = " & lngTdBatchNumber & " and transactioncode = " & intBranchcode & _
            " and d.status = 0 and d.authorised = 1 and d.type < 26"
            objTrnCount = ExecuteScalar(strSQL, True)

            If Not objTrnCount Is Nothing AndAlso Not IsDBNull(objTrnCount) Then
                ' Any authorised row in the batch gives True.
                If CLng(objTrnCount) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "IsAnyAuthoTrnGenerateforTDBatchNumber", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' IsAnyAuthoTrnGenerateforDailyAuto
    ''' </summary>
    ''' <history>
    ''' Added on 05-Apr-2016:
    ''' Any Transaction is generated for the given Batchname
    ''' </history>
    Public Function IsAnyAuthoTrnGenerateforDailyAuto(ByVal pDailyAuto As Long, ByVal pBranchcode As Integer) As Boolean
        Dim pTrnCount As Object
        Dim strSQL As String
        Try
            ' The subquery collects the TDBatchNumber of every row with this auto value at the
            ' branch. The outer count then looks for authorised rows in any of those batches at
            ' the same branch. If no row has the auto value, the IN list is empty and the count is
            ' 0.
            strSQL = "select count(*) from dailytransactions d " _
            & "where   " _
            & "d.tdbatchnumber in " _
            & " (select TDBatchNumber from dailytransactions where auto=" & pDailyAuto & " and transactioncode = " & pBranchcode & ") " _
            & " and transactioncode = " & pBranchcode & " and d.status = 0 and d.authorised = 1 and d.type < 26"
            pTrnCount = ExecuteScalar(strSQL, True)

            If Not pTrnCount Is Nothing AndAlso Not IsDBNull(pTrnCount) Then
                If CLng(pTrnCount) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "IsAnyAuthoTrnGenerateforDailyAuto", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' PURPOSE: LOAN DISBURSEMENT IN QUEUE HENCE CANT APPROVE THE INTERST
    ''' </summary>
    Public Function IsUnAuthoTrnInQueueForLoanAdv(ByVal dblAcno As Double, Optional ByVal bytCreditDebitBoth As Byte = 1) As Boolean

        Try
            Dim pTrnCount As Integer
            ' Only accounts with BaseType 4 or 5 are joined in. A row counts when authorised is 0
            ' or null and status is anything but 9, with a null status taken as 0.
            Dim strSQL As String = "select count(*) from Dailytransactions d inner join accounts a on a.acno =d.acno and a.BaseType in(4, 5) where " & GetIsNullForSQL() & "(d.authorised,0) =0 and " & GetIsNullForSQL() & "(d.status,0) <>9 and d.acno = " & dblAcno


            ' The default of 1 limits rows to CrDr below 4 and 2 limits them to CrDr above 3. Any
            ' other value adds no CrDr filter, so both sides count.
            If bytCreditDebitBoth = 1 Then
                strSQL &= " and  d.crdr < 4 "
            ElseIf bytCreditDebitBoth = 2 Then
                strSQL &= " and  d.crdr > 3 "
            End If

            ' CInt turns the scalar count into an Integer before the checks below; a count above
            ' zero gives True.
            pTrnCount = CInt(ExecuteScalar(strSQL, True))
            If IsNothing(pTrnCount) OrElse IsDBNull(pTrnCount) Then
                Return False
            Else
                If pTrnCount > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If
        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "IsUnAuthoTrnInQueueForLoanAdv", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Approve Rejected Back Dated Transactions
    ''' </summary>
    ''' <param name="bytType">1=App,2=Rejected</param>
    Public Function ApprovedBackdatedTrn(ByVal bytType As Byte, ByVal lngAuto As Long _
                                            , ByVal intOpr As Integer, ByVal intNode As Integer) As Boolean
        Dim strSQL As String

        Try
            ' Oracle approval takes its time from the database's sysdate, formatted as a date
            ' only. Every other path writes the application clock as day, month abbreviation, year
            ' and 24-hour time.
            If Me.DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' bytType 1 sets IsApproved to 1; any other value sets it to 9.
                If bytType = 1 Then
                    strSQL = "update BackDatedTrans set IsApproved =1,ApprovedOpr =" & intOpr & ",IsApprovedTime =to_char(sysdate,'DD/MON/yyyy') " _
                                        & "where autono =" & lngAuto
                Else
                    strSQL = "update BackDatedTrans set IsApproved =9,ApprovedOpr =" & intOpr & ",IsApprovedTime ='" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "' " _
                                        & "where autono =" & lngAuto
                End If
            Else
                If bytType = 1 Then
                    strSQL = "update BackDatedTrans set IsApproved =1,ApprovedOpr =" & intOpr & ",IsApprovedTime ='" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "' " _
                                       & "where autono =" & lngAuto
                Else
                    strSQL = "update BackDatedTrans set IsApproved =9,ApprovedOpr =" & intOpr & ",IsApprovedTime ='" & Now.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm:ss") & "' " _
                                        & "where autono =" & lngAuto
                End If
            End If

            ' The update targets the row with the given autono. True is returned without checking
            ' how many rows changed, and errors are wrapped and rethrown.
            ExecuteQuery(strSQL, True, 180)
            Return True

        Catch oExp As Exception
            Throw LANVOVEXError(oExp, "ApprovedBackdatedTrn", g_modName, True)
        End Try
    End Function

End Class
