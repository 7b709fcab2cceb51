' Reads and updates per-account interest records, mostly in InterestMaster. It loads rows, totals
' unpaid interest, finds the oldest outstanding entry, adds received amounts, clears NPA marks and
' inserts newly applied interest. Every method builds a SQL string and hands it to the inherited
' OpenDataTable, ExecuteQuery or ExecuteScalar. GetRecord also runs ready-made SELECTs, which the
' pending-interest lookups use. Null handling goes through GetIsNullForSQL or through an explicit
' nvl or isnull chosen by DBType. Most methods rethrow failures wrapped by LANVOVEXError with
' their method name and the module name.
Option Explicit On

Imports system.Data
Imports System.Configuration
Public Class dInterestMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntCalc"
    Protected Const TableName As String = "InterestMaster"

    ''' <summary>
    ''' Chooses which rows getIntPending sums. IntAll takes every row of the account, and IntNew
    ''' leaves out rows with status 8. intNPA, like any value other than the first two, keeps only
    ''' rows with status 8.
    ''' </summary>
    Public Enum IntPendingType
        IntAll = 0
        IntNew = 1
        intNPA = 2
    End Enum

    ''' <summary>
    ''' With no sQuery, loads the row whose auto equals PrimKey. With sQuery, runs that text as
    ''' given and ignores PrimKey, which is why the pending lookups below pass 1.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryStr As String
            If IsNothing(sQuery) Then
                sQueryStr = dbHelper.GetSelectQuery(TableName) _
                    & " where auto = " & PrimKey
            Else
                sQueryStr = CStr(sQuery)
            End If
            Return OpenDataTable(sQueryStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetIntReceiveOnMaster(ByRef AcNo As Double) As DataTable
        Dim sQueryStr As String
        Try
            ' Returns the account's rows with a positive net amount, oldest apply date first.
            sQueryStr = dbHelper.GetSelectQuery(TableName) _
               & " where netamount  > 0 and acno =" & AcNo & " order by intapplydate "
            Return OpenDataTable(sQueryStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntReceiveOnMaster", gModuleName, True)
        End Try
    End Function
    Public Function MarkInterestRecordAsNormal(ByRef AcNo As Double) As Short
        Try
            Dim sQuery As String
            ' Sets status 1 only on the account's rows whose npastatus is 2. The value returned is
            ' ExecuteQuery's result narrowed to Short.
            sQuery = "update InterestMaster set status =1" _
                & " where npastatus =2 and acno =" & AcNo
            Return ExecuteQuery(sQuery, True, 180S)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkInterestRecordAsNormal", gModuleName, True)
        End Try
    End Function

    Public Function getInterestPendingSince(ByRef AcNo As Double) As Object
        Dim sQuery As String
        Dim rsData As DataTable
        Try
            ' Outstanding is amount minus the sum of received, reversed and waived amounts, each
            ' null read as 0. For example, 100 - (60 + 10 + 30) = 0 drops out, while 100 - (60 +
            ' 10 + 20) = 10 counts. min with no matching rows still yields one row holding null,
            ' so the caller can receive DBNull from either branch.
            sQuery = "select min(effdate) as intunpaind from npaintmaster where " & GetIsNullForSQL() _
                & "(amount,0) -(" & GetIsNullForSQL() _
                & "(amountrec,0) + " & GetIsNullForSQL() _
                & "(reverseamount,0) + " & GetIsNullForSQL() _
                & "(waiveamount,0)) >0 and acno =" & AcNo
            rsData = GetRecord(1, sQuery)

            If rsData.Rows.Count > 0 Then
                Return rsData.Rows(0)("intunpaind")
            Else
                Return System.DBNull.Value
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInterestPendingSince", gModuleName, True)
        Finally
            If Not IsNothing(rsData) Then
                rsData = Nothing
            End If
        End Try
    End Function

    Public Function getIntPending(ByRef AcNo As Double, ByRef iType As IntPendingType) As Decimal
        Dim sQuery As String
        Dim rsData As DataTable

        Try
            ' All three branches sum netamount for the account and differ only in the status
            ' filter.
            If iType = IntPendingType.IntAll Then
                sQuery = "select sum(netamount) as intunpaid from InterestMaster where acno =" & AcNo
            ElseIf iType = IntPendingType.IntNew Then
                sQuery = "select sum(netamount) as intunpaid from InterestMaster where acno =" & AcNo & " and status <> 8 "
            Else
                sQuery = "select sum(netamount) as intunpaid from InterestMaster where acno =" & AcNo & " and status = 8 "
            End If
            rsData = GetRecord(1, sQuery)

            If rsData.Rows.Count > 0 Then
                ' A sum over no rows comes back as null, which is turned into 0 here.
                Return CDec(IIf(IsDBNull(rsData.Rows(0)("intunpaid")), 0, rsData.Rows(0)("intunpaid")))
            Else
                Return CType(0, Decimal)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getIntPending", gModuleName, True)
        Finally
            If Not IsNothing(rsData) Then
                rsData = Nothing
            End If
        End Try
    End Function
    Public Function UpdateNpaIntToNormal(ByRef AcNo As Double) As Short
        Try
            Dim sQuery As String
            ' Applies to every row of the account whatever its current npastatus, and clears
            ' npadate at the same time.
            sQuery = "update InterestMaster set npastatus = 1 ,npadate =null" _
                & " where acno =" & AcNo
            Return ExecuteQuery(sQuery, True, 180S)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNpaIntToNormal", gModuleName, True)
        End Try
    End Function

    Public Function InitialiseRecordSet() As DataTable
        Dim sQuery As String
        ' The always-false filter 1=2 returns no rows but keeps the table's full column layout,
        ' ready to receive new rows.
        sQuery = dbHelper.GetSelectQuery("interestmaster") & " where 1=2"
        Return OpenDataTable(sQuery, TableName, True)
    End Function

    Public Function GetNextNumber() As Long
        Dim sNextNo As Long
        ' The number comes from the inherited GetNextAutoNo for InterestMaster, not from the
        ' max(auto) query used in InsertRecordThruIntApplication.
        sNextNo = GetNextAutoNo(TableName)
        Return sNextNo
    End Function
    Public Function GetRecordsForIntRecMarking(ByVal Acno As Double) As DataTable
        Dim sQuery As String
        Try

            ' For bank short name DORRATEC (any case), rows are joined to AccountMaster. When an
            ' account has NPACode 2 or more and an NPADate, only rows applied no earlier than one
            ' year before NPADate are kept. This branch uses isnull whatever the database type.
            If (CStr(ConfigurationManager.AppSettings("BankShortName") & "")).ToUpper = "DORRATEC" Then
                sQuery = dbHelper.GetSelectQuery("interestmaster", "i") + ", AccountMaster am where i.acno=am.Acno and i.acno=" & Acno & " and isnull(i.amount,0)-isnull(i.amountrec,0)-isnull(i.taxrecamount,0) >0  and ((am.NPACode>=2 and am.NPADate is not null and i.intapplydate >= DATEADD(year,-1,am.NPADate)) or (am.NPADate is null or isnull(am.NPACode,0)<2))  order by i.intapplydate"
            ElseIf Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Outstanding is amount - amountrec - taxrecamount with nulls read as 0; for
                ' example, 500 - 300 - 200 = 0 leaves the row out. Oracle uses nvl, the other
                ' branch uses isnull, and both return rows oldest apply date first.
                sQuery = dbHelper.GetSelectQuery("interestmaster") & " where acno=" & Acno & " and nvl(amount,0)-nvl(amountrec,0)-nvl(taxrecamount,0) > 0 order by intapplydate"
            Else
                sQuery = dbHelper.GetSelectQuery("interestmaster") & " where acno=" & Acno & " and isnull(amount,0)-isnull(amountrec,0)-isnull(taxrecamount,0) >0 order by intapplydate"
            End If
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForIntRecMarking", gModuleName, True)
        End Try
    End Function

    Public Function UpdateAmountRecMarking(ByVal pAuto As Long, ByVal pIntApplyDate As Date, ByVal pAcno As Double, ByVal pAmount As Double, ByVal pRecDate As Date) As Boolean
        Dim sQuery As String
        Try

            ' Adds pAmount to the stored amountrec rather than replacing it, so two calls of 50 on
            ' a row at 100 leave 200. The row is found by acno and auto, and True is returned
            ' however many rows changed.
            sQuery = "update interestmaster set amountrec=" & GetIsNullForSQL() & "(amountrec,0)+" & pAmount & ",lastdtrec='" & GetDateStringForSQL(pRecDate, False) & "' where acno=" & pAcno & " and auto=" & pAuto
            ExecuteQuery(sQuery, True, 180S)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAmountRecMarking", gModuleName, True)
        End Try
    End Function

    Public Function GetStartDateSinceIntPending(ByVal pAcno As Double, ByRef poutDate As Date) As Boolean

        Dim dt As DataTable
        Try
            Dim sQuery As String
            ' Takes the earliest apply date among rows where amount exceeds amountrec. Unlike
            ' GetRecordsForIntRecMarking, taxrecamount is not subtracted here.
            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "select min(intapplydate) from interestmaster where acno=" & pAcno & " and (nvl(amount,0)-nvl(amountrec,0))>0"
            Else

                sQuery = "select min(intapplydate) from interestmaster where acno=" & pAcno & " and (isnull(amount,0)-isnull(amountrec,0))>0"
            End If

            dt = Me.OpenDataTable(sQuery, TableName, True)
            ' When nothing is pending, min gives null and poutDate keeps whatever the caller
            ' passed in. True is returned either way, so the date itself shows whether anything
            ' was found.
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0).Item(0)) Then
                    poutDate = (dt.Rows(0).Item(0))
                End If
            End If

            dt = Nothing
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStartDateSinceIntPending", gModuleName, True)
        End Try
    End Function

    Public Function GetTotInterestPendingSince(ByVal Acno As Double, ByVal pDateSince As Date, ByRef poutTotIntPending As Double) As Boolean

        Dim dt As DataTable
        Dim sQuery As String
        Try
            poutTotIntPending = 0
            ' Sums amount minus amountrec over the account's rows, with nulls read as 0.
            sQuery = "select sum(" & GetIsNullForSQL() & "(amount,0)-" & GetIsNullForSQL() & "(amountrec,0)) from interestmaster where acno=" & Acno

            ' Date.MinValue, the default of an unset Date, means no lower bound, so every row of
            ' the account is summed. Otherwise only rows applied on or after pDateSince count.
            If IsDate(pDateSince) AndAlso pDateSince <> Date.MinValue Then
                sQuery = sQuery & " and intapplydate>='" & GetDateStringForSQL(pDateSince, False) & "'"
            End If

            dt = Me.OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count > 0 Then
                GetTotInterestPendingSince = True
                ' A sum over no rows is null, which leaves poutTotIntPending at the 0 set above.
                If Not IsDBNull(dt.Rows(0).Item(0)) Then
                    poutTotIntPending = dt.Rows(0).Item(0)
                End If
            End If

            dt = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotInterestPendingSince", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Retrieving Information To Print Interest Statement Report.
    ''' </summary>
    Public Function GetInterestStmt(ByVal pStDt As Date, ByVal pEndDt As Date, ByVal pStAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        Dim sQuery As String
        Try
            ' Selects rows with type 21 and crdr 6 on accounts of base type 3, 4 or 5, leaving out
            ' status 1. Both the date range and the account range are inclusive because they use
            ' BETWEEN.
            sQuery = " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " _
            & " from Monthlytransactions d, Accounts A" _
            & " where d.AcNo = A.AcNo " _
            & " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " _
            & " and d.trndate between '" & GetDateStringForSQL(pStDt, False) _
            & "' " & " and '" & GetDateStringForSQL(pEndDt, False) _
            & "' and d.status <> 1 " _
            & " and a.acno between " & pStAcNo & " and " & pEndAcNo

            ' The same filter runs on DailyTransactions, and UNION ALL keeps duplicates. The
            ' trailing Order By sorts the combined result by transaction date.
            sQuery = sQuery & " UNION ALL "

            sQuery = sQuery & " select a.CurrencyCode, a.acno, a.name,d.valuedate, d.trndate, d.Particulars, d.amount " _
                           & " from DailyTransactions d, Accounts A" _
                           & " where d.AcNo = A.AcNo " _
                           & " and A.BaseType in (3,4,5) and d.type in (21) and d.crdr = 6 " _
                           & " and d.trndate between '" & GetDateStringForSQL(pStDt, False) _
                           & "' " & " and '" & GetDateStringForSQL(pEndDt, False) _
                           & "' and d.status <> 1 " _
                           & " and a.acno between " & pStAcNo & " and " & pEndAcNo & " Order By TrnDate"

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestStmt", gModuleName, True)
        End Try

    End Function

    Public Function UpdateInt_TaxAmountRecMarking(ByVal pAuto As Long, ByVal pIntApplyDate As Date, ByVal pAcno As Double, ByVal pAmountRec As Double, ByVal pTaxRecAmount As Double, ByVal pRecDate As Date) As Boolean
        Dim sQuery As String
        Try

            ' Uses the same accumulation as UpdateAmountRecMarking, and in the same statement also
            ' adds pTaxRecAmount to taxrecamount.
            sQuery = "update interestmaster set amountrec=" & GetIsNullForSQL() & "(amountrec,0)+" & pAmountRec & ",taxrecamount=" & GetIsNullForSQL() & "(taxrecamount,0)+" & pTaxRecAmount & ",lastdtrec='" & GetDateStringForSQL(pRecDate, False) & "' where acno=" & pAcno & " and auto=" & pAuto
            ExecuteQuery(sQuery, True, 180S)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInt_TaxAmountRecMarking", gModuleName, True)
        End Try
    End Function


    Public Function UpdateInterestType3To1(ByVal pAcno As Double, ByVal pWorkingDate As Date) As Boolean
        Dim sQuery As String
        Try
            ' Changes every row of the account whose interesttype is 3 to 1, leaving rows of other
            ' types untouched.
            sQuery = "update interestmaster set interesttype=1 where acno=" & pAcno & " and interesttype=3"
            ExecuteQuery(sQuery, True, 180S)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInterestType3To1", gModuleName, True)
        End Try
    End Function
    Public Function InsertRecordThruIntApplication(ByVal pAcno As Double, ByVal pIntApplyDate As Date, ByVal pIntNature As Short, ByVal pAmount As Decimal, ByVal pEffDate As Date, ByVal pAmtRec As Decimal, ByVal pRevAmt As Decimal, ByVal pWaiveAmt As Decimal, ByVal pNetAmt As Decimal, ByVal pParticulars As String, ByVal pStatus As Short, ByVal pNPADate As Date, ByVal pNPAStatus As Short, ByVal pIntType As Short, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single, ByVal pTaxRecAmt As Decimal) As Boolean

        Dim sQuery As String
        Dim tmpAuto As Long
        Dim tmpObject As Object

        Try

            'Any NULL IF conditions added here must match with the code in dInterestMaster and dInterestNpa classes.
            sQuery = "select " & GetIsNullForSQL() & "(max(auto),0)+1 from interestmaster"

            tmpObject = Me.ExecuteScalar(sQuery, True)
            If Not IsDBNull(tmpAuto) Then
                tmpAuto = CLng(tmpObject)
            End If
            If tmpAuto = 0 Then tmpAuto = 1

            sQuery = "insert into interestmaster(Auto,Acno,IntApplyDate,IntNature,Amount,EffDate, " _
                    & "AmountRec,ReverseAmount,WaiveAmount,NetAmount,Particular,Status,NpaDate, " _
                    & "Npastatus,InterestType,TaxAmount,TaxRate,TaxRecAmount)"
            sQuery = sQuery & " values(" & tmpAuto & "," _
            & pAcno & ",'" _
            & GetDateStringForSQL(pIntApplyDate, False) & "'" & "," _
            & CShort(pIntNature) & "," _
            & pAmount & ",'" _
            & GetDateStringForSQL(pEffDate, False) & "'" & "," _
            & pAmtRec & "," _
            & pRevAmt & "," _
            & pWaiveAmt & "," _
            & pNetAmt & ",'" _
            & Replace(pParticulars, "'", "''") & "'," _
            & CShort(pStatus) & "," _
            & IIf(pNPADate = #12:00:00 AM#, "NULL", "'" & GetDateStringForSQL(pNPADate, False) & "'") _
            & "," & CShort(pNPAStatus) & "," _
            & CShort(pIntType) & "," _
            & pTaxAmt & "," _
            & pTaxRate & "," _
            & pTaxRecAmt _
           & ")"


            Me.ExecuteQuery(sQuery, True, 180S)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecordThruIntApplication", gModuleName, True)

        End Try
    End Function

End Class
