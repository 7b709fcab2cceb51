''' <summary>
''' Reads and saves TrnLocker transaction rows and reverses the most recent locker rent payment.
''' ReverseLockerDetails fetches the newest TrnLocker row for a branch, locker type and number. It
''' then uses that row's Amount, TrnDate and PeriodTo to roll back the Locker and LockerAccount rent
''' fields, and returns the fetched table whether or not the updates ran.
''' </summary>
Public Class dTrnLocker
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnLocker"

    Protected Const TableName As String = "TrnLocker"

    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        'Returns the record(s) which satisfy the condition. Returns nothing if no record is found 
        Try
            ' String.Concat turns a Nothing sQuery into an empty string, so Trim cannot fail.
            ' Blank input builds the filter, and the generated SQL is returned through the ByRef
            ' sQuery.
            If (String.Concat(sQuery, "")).Trim.Length = 0 Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnLocker where BranchCode = " & pBranchId & " And trndate = '" & GetDateStringForSQL(pTrnDate, False) & "' and auto = " & pAuto
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function ReverseLockerDetails(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pLockerType As String, ByVal pLockerNo As Integer, ByVal pTransAmount As Decimal) As DataTable
        Dim ds As DataTable
        Dim strSql As String = ""
        Try
            ' Doubling quotes lets the locker type sit inside the literals used by all three
            ' statements below.
            pLockerType = pLockerType.Replace("'", "''")
            ' Oracle needs the ordered subquery because rownum is assigned before ORDER BY.
            ' Filtering rownum<2 outside it keeps the newest row, matching Top 1 on the other
            ' branch, and ties on TrnDate go to the highest Auto.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = "Select * from (select Auto,TrnDate,Amount,PeriodFrom,PeriodTo from TrnLocker " _
                    & " where branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim & "'" _
                    & " and lockernumber=" & pLockerNo _
                    & " Order By TrnDate desc,Auto Desc) where rownum<2"
            Else
                strSql = "select Top 1 Auto,TrnDate,Amount,PeriodFrom,PeriodTo from TrnLocker " _
                   & " where branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim & "'" _
                   & " and lockernumber=" & pLockerNo _
                   & " Order By TrnDate desc,Auto Desc"
            End If
            ds = OpenDataTable(strSql, "", True)
            ReverseLockerDetails = ds
            If ds IsNot Nothing Then
                ' Updates run only when a previous transaction was found; otherwise nothing
                ' changes.
                If ds.Rows.Count = 1 Then
                    ' Takes the Amount back off rentpaid, sets rentpaiddate to that transaction's
                    ' date, and moves rentduedate to the day after PeriodTo, so a period ending on
                    ' a month's last day falls due on the next month's first. Only the Locker row
                    ' with the highest Auto for that locker changes.
                    strSql = "update locker set rentpaid=" & GetIsNullForSQL() & "(rentpaid,0)-" & ds.Rows(0)("Amount") & _
                            ",rentpaiddate='" & GetDateStringForSQL(ds.Rows(0)("TrnDate"), False) & "', " _
                            & " rentduedate='" & GetDateStringForSQL(CDate(ds.Rows(0)("PeriodTo")).AddDays(1), False) & "' " _
                            & " where branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim _
                            & "' and lockernumber=" & pLockerNo & " and Auto in (Select Max(Auto) From Locker where branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim _
                            & "' and lockernumber=" & pLockerNo & ")"
                    ExecuteQuery(strSql, True, 180)

                    ' LockerAccount gets the same paid and due dates, further limited to the given
                    ' account.
                    strSql = "update lockeraccount set rentpaiddate='" & GetDateStringForSQL(ds.Rows(0)("TrnDate"), False) & "', " _
                            & " DueDate='" & GetDateStringForSQL(CDate(ds.Rows(0)("PeriodTo")).AddDays(1), False) & "' " _
                            & " where Acno=" & pAcno & " and branchcode=" & pBranchId & " and lockertype='" & pLockerType.Trim _
                            & "' and lockernumber=" & pLockerNo
                    ExecuteQuery(strSql, True, 180)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastLockerTrnDetails", gModuleName, True)
        End Try
    End Function

End Class
