' Reads and updates the day-end process master table and runs the set-based day-end updates for
' locker out-times and the quarterly ReceivableProduct rows. Reads go through the inherited
' OpenDataTable. Writes go through ExecuteQuery with a 180-second timeout. Every failure is
' rethrown through LANVOVEXError, tagged with a method name and gModuleName. The receivable
' routines share one pattern: they take the year, the quarter bounds and the quarter number from
' the transaction date, subtract that day's matching transaction sums from the quarter's row, and
' then clamp negative balances to zero. UpdateProductForReceivableProd accumulates a product from
' those same balances, so its result depends on whether it runs before or after the subtraction
' for a date.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System
Imports System.Transactions
Public Class dDayEndProcessMst
    Inherits DataCommon

    '  *************************************************************************************
    '  * Class Module:  dDayEndProcessMst                                                  *
    '  *************************************************************************************

    Protected Const gModuleName As String = "CBSData.dDayEndProcessMst"
    ''' <summary>
    ''' Passed to OpenDataTable as the name of each returned table, including the one
    ''' GetListForFasVoucherEntry reads from vFasTransactions.
    ''' </summary>
    Protected Const myTableName As String = "DayEndProcessMst"
    ''' <summary>
    ''' Selects the master row for one process code. VB's &amp; operator turns the enum into its
    ''' underlying number, so the where clause compares code with an integer.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As DayEndProcessInd) As DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim rsOutput As DataTable

            sQuery = dbHelper.GetSelectQuery("dayendprocessmst") & " where code=" & pCode

            rsOutput = OpenDataTable(sQuery, myTableName, True)
            Return rsOutput

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim rsOutput As DataTable

            ' Returns every process row, sorted by code so the sequence of day-end steps comes
            ' back in a stable order.
            sQuery = dbHelper.GetSelectQuery("dayendprocessmst") & " order by code"
            rsOutput = OpenDataTable(sQuery, myTableName, True)
            Return rsOutput
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Sets the indicator column of one process code. True is returned whenever ExecuteQuery
    ''' completes, even if no row has that code, so a missing code is not reported to the caller.
    ''' </summary>
    Public Function UpdateIndicator(ByVal pCode As DayEndProcessInd, ByVal pIndicator As Short) As Boolean
        Try
            Dim sQuery As String = String.Empty
            sQuery = "update dayendprocessmst set indicator=" & pIndicator & " where code=" & pCode
            ExecuteQuery(sQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateIndicator", gModuleName, True)
        End Try
    End Function

    Public Function GetListForFasVoucherEntry() As DataTable
        Try
            Dim sQuery As String = String.Empty
            Dim rsOutput As DataTable

            ' Reads the vFasTransactions view rather than the master table, ordered by Auto, while
            ' still naming the result with myTableName.
            sQuery = "Select * From vFasTransactions Order By Auto "
            rsOutput = OpenDataTable(sQuery, myTableName, True)
            Return rsOutput
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Closes open locker visits for the working date by stamping them with the database server's
    ''' current time.
    ''' </summary>
    Public Sub UpdateLockerOperationOutTime(ByVal dtWorkingDate As DateTime)
        Try
            ' IIf picks sysdate for Oracle and getdate() otherwise. The time therefore comes from
            ' the server clock, not the application. Only rows with a null OutTime are touched, so
            ' a second run for the same date changes nothing.
            ExecuteQuery("Update LockerOperation set Outtime =" & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & " where OUTTime is null and trndate = '" & GetDateStringForSQL(dtWorkingDate, False) & "'", True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerOperationOutTime", gModuleName, True)
        End Try

    End Sub
    ''' <summary>
    ''' Reduces the quarter's receivable balances by the recoveries posted on dtTrndate in
    ''' dailytransactions, then floors the balances at zero.
    ''' </summary>
    Public Function UpdateReceivableProduct(ByVal dtTrndate As DateTime) As Boolean
        Try
            Dim sSQL As String
            Dim lcYrNo As Integer
            Dim dtLastDayOfQuarter As DateTime
            Dim dtFirstDayOfQuarter As DateTime
            Dim bQuarterNo As Byte

            ' IntYear is matched against the calendar year of the date. The quarter number comes
            ' from GetFinYearQuarterNumber, and GetQuarterStEnDate fills the two ByRef bound
            ' dates. A row is updated only when all four values match.
            lcYrNo = dtTrndate.Year
            Call GetQuarterStEnDate(dtTrndate, dtFirstDayOfQuarter, dtLastDayOfQuarter)
            bQuarterNo = GetFinYearQuarterNumber(dtTrndate)

            ' Each derived table sums Amount per Acno for the date, with status 0 and crdr < 4.
            ' The sums are 'OD Interest' under type 26, 'Extra Interest' under type 26, all of
            ' type 31, all of type 32, and 'NPA Interest' under type 26. The OD join applies only
            ' when npacode (null as 0) is below 2, and the NPA join only when it is above 1, so an
            ' account loses at most one of the two. Left joins with isnull make accounts without
            ' postings subtract 0. Example: interestind7 500 with an OD sum of 200 gives 300. The
            ' lastupdatedate guard stops a rerun for the same date from subtracting twice.
            ' Accounts with status 9 are skipped.
            sSQL = " update  ReceivableProduct  set " & _
            " ReceivableProduct.interestind7 =  ReceivableProduct.interestind7 - isnull(Od.amount,0), " & _
            " ReceivableProduct.InterestInd7Penal = ReceivableProduct.InterestInd7Penal - isnull(pnl.amount, 0)  ," & _
            "ReceivableProduct.UnrecoverCharg =  ReceivableProduct.UnrecoverCharg - isnull(chg.amount,0)  ," & _
            "ReceivableProduct.Insurancechg =  ReceivableProduct.Insurancechg -isnull(ins.amount,0) ," & _
            "ReceivableProduct.NPAInterest =  ReceivableProduct.NPAInterest - isnull(NPA.amount,0), " & _
            " LastUpdateDate='" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " from accounts a ,accountmaster am " & _
            " left outer join" & _
            " (select Acno,isnull(sum(Amount),0) as Amount from dailytransactions where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'OD Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) OD on am." &
            "acno=od.acno and " & GetIsNullForSQL() & "(am.npacode,0) < 2 " & _
            "  left outer join (select Acno,isnull(sum(Amount),0) as Amount from dailytransactions where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'Extra Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "'" & _
            " group by Acno) Pnl  on am.acno=pnl.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from dailytransactions where status = 0 and type = 31 and " & _
            " crdr < 4 and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) Chg on am.acno=chg.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from dailytransactions where status = 0 and type = 32 and " & _
            " crdr < 4 and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) Ins on am.acno=Ins.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from dailytransactions where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'NPA Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) NPA on am.acno=NPA.acno and " & GetIsNullForSQL() & "(am.npacode,0) > 1 " & _
            " where am.acno =ReceivableProduct.acno and a.acno=am.acno and a.status <> 9 " & _
            " and Intyear= " & lcYrNo & _
            " and quarternumber=" & bQuarterNo & _
            " and  QuarterStDate='" & GetDateStringForSQL(dtFirstDayOfQuarter, False) & "'" & _
            " and  QuarterEndDate='" & GetDateStringForSQL(dtLastDayOfQuarter, False) & "'" & _
            " and  (lastupdatedate <> '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " or lastupdatedate is null)"

            ExecuteQuery(sSQL, True, 180)

            ' A day's recoveries can exceed a balance, for example 150 - 200 = -50. These five
            ' statements reset each negative column to 0 across the whole table, not only on the
            ' rows just updated.
            sSQL = " update receivableproduct set interestind7 = 0  where interestind7 < 0  "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set InterestInd7Penal = 0  where InterestInd7Penal < 0 "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set UnrecoverCharg = 0  where UnrecoverCharg < 0 "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set Insurancechg = 0  where Insurancechg < 0  "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set NPAInterest = 0  where NPAInterest < 0 "
            ExecuteQuery(sSQL, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReceivableProduct", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Adds one period's balance-days to dailyrecproduct. The five balances (nulls as 0) are summed
    ''' and multiplied by the days from LastProdCalcDate to dtTrndate, and LastProdCalcDate is then
    ''' moved to dtTrndate. Example: balances totalling 1000 with a last calculation three days
    ''' earlier add 3000. A second run on the same date adds 0, because DATEDIFF returns 0. Rows
    ''' with a null LastProdCalcDate are never picked up here.
    ''' </summary>
    Public Function UpdateProductForReceivableProd(ByVal dtTrndate As DateTime) As Boolean
        Try
            Dim sSQL As String
            Dim lcYrNo As Integer
            Dim dtLastDayOfQuarter As DateTime
            Dim dtFirstDayOfQuarter As DateTime
            Dim bQuarterNo As Byte

            lcYrNo = dtTrndate.Year
            Call GetQuarterStEnDate(dtTrndate, dtFirstDayOfQuarter, dtLastDayOfQuarter)
            bQuarterNo = GetFinYearQuarterNumber(dtTrndate)

            sSQL = " update ReceivableProduct set ReceivableProduct.dailyrecproduct = " & GetIsNullForSQL() & "(ReceivableProduct.dailyrecproduct,0) + (" & GetIsNullForSQL() & "(ReceivableProduct.InterestInd7,0) + " & GetIsNullForSQL() & "(ReceivableProduct.InterestInd7Penal,0) + " & GetIsNullForSQL() & "(ReceivableProduct.UnrecoverCharg,0) + " & GetIsNullForSQL() & "(ReceivableProduct.InsuranceChg,0) + " & GetIsNullForSQL() & "(ReceivableProduct.NPAInterest,0)) * DATEDIFF(d,ReceivableProduct.LastProdCalcDate,'" & dtTrndate.ToString(SQLDATEFORMAT(False)) & "'),ReceivableProduct.LastProdCalcDate='" & dtTrndate.ToString(SQLDATEFORMAT(False)) & "' " & _
                  " from accounts a  where a.acno=ReceivableProduct.Acno and a.Status <> 9" & _
                  " and ReceivableProduct.IntYear= " & lcYrNo & _
                  " and ReceivableProduct.QuarterNumber = " & bQuarterNo & _
                  "  and  ReceivableProduct.QuarterStDate='" & GetDateStringForSQL(dtFirstDayOfQuarter, False) & "'" & _
                  " and  ReceivableProduct.QuarterEndDate='" & GetDateStringForSQL(dtLastDayOfQuarter, False) & "'" & _
                  " and ReceivableProduct.LastProdCalcDate is not null "


            ExecuteQuery(sSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateProductForReceivableProd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same subtraction and clamping as UpdateReceivableProduct, but the day's postings are read
    ''' from the month table for dtTrndate instead of dailytransactions.
    ''' </summary>
    Public Function UpdateReceivableProductForUtility(ByVal dtTrndate As DateTime) As Boolean
        Try
            Dim sSQL As String
            Dim sTrnTableName As String
            Dim lcYrNo As Integer
            Dim dtLastDayOfQuarter As DateTime
            Dim dtFirstDayOfQuarter As DateTime
            Dim bQuarterNo As Byte

            lcYrNo = dtTrndate.Year
            Call GetQuarterStEnDate(dtTrndate, dtFirstDayOfQuarter, dtLastDayOfQuarter)
            bQuarterNo = GetFinYearQuarterNumber(dtTrndate)

            ' The table name is resolved once and spliced into all five derived tables, so every
            ' sum for the date comes from the same month table.
            sTrnTableName = GetTrnMonthTableName(dtTrndate, True)

            sSQL = " update  ReceivableProduct  set " & _
            " ReceivableProduct.interestind7 =  ReceivableProduct.interestind7 - isnull(Od.amount,0), " & _
            " ReceivableProduct.InterestInd7Penal = ReceivableProduct.InterestInd7Penal - isnull(pnl.amount, 0)  ," & _
            "ReceivableProduct.UnrecoverCharg =  ReceivableProduct.UnrecoverCharg - isnull(chg.amount,0)  ," & _
            "ReceivableProduct.Insurancechg =  ReceivableProduct.Insurancechg -isnull(ins.amount,0) ," & _
            "ReceivableProduct.NPAInterest =  ReceivableProduct.NPAInterest - isnull(NPA.amount,0), " & _
            " LastUpdateDate='" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " from accounts a ,accountmaster am " & _
            " left outer join" & _
            " (select Acno,isnull(sum(Amount),0) as Amount from " & sTrnTableName & " where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'OD Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) OD on am." &
            "acno=od.acno and " & GetIsNullForSQL() & "(am.npacode,0) < 2 " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from " & sTrnTableName & "  where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'Extra Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "'" & _
            " group by Acno) Pnl  on am.acno=pnl.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from " & sTrnTableName & "  where status = 0 and type = 31 and " & _
            " crdr < 4 and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) Chg on am.acno=chg.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from " & sTrnTableName & "  where status = 0 and type = 32 and " & _
            " crdr < 4 and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) Ins on am.acno=Ins.acno " & _
            " left outer join (select Acno,isnull(sum(Amount),0) as Amount from " & sTrnTableName & "  where status = 0 and type = 26 and " & _
            " crdr < 4 and particulars = 'NPA Interest' " & _
            " and trndate = '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " group by Acno ) NPA on am.acno=NPA.acno and " & GetIsNullForSQL() & "(am.npacode,0) > 1 " & _
            " where am.acno =ReceivableProduct.acno and a.acno=am.acno and a.status <> 9 " & _
            " and Intyear= " & lcYrNo & _
            " and quarternumber=" & bQuarterNo & _
            " and  QuarterStDate='" & GetDateStringForSQL(dtFirstDayOfQuarter, False) & "'" & _
            " and  QuarterEndDate='" & GetDateStringForSQL(dtLastDayOfQuarter, False) & "'" & _
            " and  (lastupdatedate <> '" & GetDateStringForSQL(dtTrndate, False) & "' " & _
            " or lastupdatedate is null)"

            ExecuteQuery(sSQL, True, 180)

            ' Floors negative balances at zero table-wide, as in UpdateReceivableProduct.
            sSQL = " update receivableproduct set interestind7 = 0  where interestind7 < 0  "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set InterestInd7Penal = 0  where InterestInd7Penal < 0 "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set UnrecoverCharg = 0  where UnrecoverCharg < 0 "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set Insurancechg = 0  where Insurancechg < 0  "
            ExecuteQuery(sSQL, True, 180)
            sSQL = " update receivableproduct set NPAInterest = 0  where NPAInterest < 0 "
            ExecuteQuery(sSQL, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReceivableProductForUtility", gModuleName, True)
        End Try

    End Function

End Class
