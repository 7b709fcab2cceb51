' Reads and maintains bills limit rows for an account, where one account and limit type can have
' several rows told apart by renewal date, and rows with status 9 are filtered out. GetRecord,
' GetRecordToAutho and InsRecInHist share a two-step lookup. A grouped query first finds the
' latest renewal date, then a second statement targets the rows with that date for the given
' branch. InsRecInHist copies that row into BillsLimitHistory. RestoreFromHist later writes the
' history values back onto the main table and then calls DeleteFromHist to put status 9 on the
' history rows. Callers save edits through InsertUpdateRecord and read balances from
' GetBillsLimitList.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dBillsLimit
    Inherits DataCommon

    Private Const TableName As String = "BillsLimit"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBillsLimit"

    ''' <summary>
    ''' Returns the rows whose renewal date is the latest for the account, or an empty table with
    ''' the table's columns when nothing matches. A non-blank sQuery skips the lookup and is run
    ''' exactly as given.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pLimitType As BillLimitType, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Dim dt As New DataTable
        Try
            Dim sSql As String

            If sQuery.Trim = "" Then
                ' Step one takes max(renewaldate) per acno and limit type and ignores the branch.
                ' LimitTypeAll widens the filter to types 4, 5 and 6, so it can return one group
                ' per type.
                sSql = " Select max(renewaldate),acno,limittype from " & TableName & " where acno = " & pAcno & " and " & _
                              IIf(pLimitType = BillLimitType.LimitTypeAll, " LimitType in (4,5,6) ", " LimitType = " & pLimitType) & "   and " & GetIsNullForSQL() & "(status,0) <> 9  "
                sSql = sSql + " Group by acno,limittype "
                dt = OpenDataTable(sSql, TableName)
                If dt.Rows.Count = 0 Then
                    ' The always-false 1 = 2 condition returns no rows but still carries the
                    ' table's column schema.
                    sSql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

                ElseIf dt.Rows(0).IsNull(1) And dt.Rows(0).IsNull(2) Then
                    sSql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

                Else
                    ' Only the first returned group's date is used. With LimitTypeAll, the second
                    ' query then matches every listed type that has that same date.
                    Dim dtRenewalDate As DateTime = CType(dt.Rows(0).Item(0), DateTime)

                    ' Step two narrows the lookup to the branch and to that exact date, written as
                    ' a quoted literal in SQLDATEFORMAT.
                    sSql = dbHelper.GetSelectQuery(TableName) & " where acno = " & pAcno & " and " & _
                                 IIf(pLimitType = BillLimitType.LimitTypeAll, " LimitType in (4,5,6) ", " LimitType = " & pLimitType) & "  and renewaldate = '" & dtRenewalDate.ToString(SQLDATEFORMAT) & "'" & " and branchcode = " & pBranchCode & " " & " and " & _
                                 GetIsNullForSQL() & "(status,0) <> 9 "

                End If
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same two-step lookup as GetRecord, but for one limit type only and also excluding
    ''' status 1. It finds the latest renewal among rows that are neither status 1 nor status 9.
    ''' </summary>
    Public Function GetRecordToAutho(ByVal pAcno As Double, ByVal pLimitType As BillLimitType, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Dim dt As New DataTable
        Try
            Dim sSql, subsql As String


            If sQuery.Trim = "" Then
                subsql = " Select max(renewaldate),acno,limittype from BillsLimit where acno = " & pAcno & " and LimitType = " & pLimitType & " and " & GetIsNullForSQL() & "(status,0) <> 9 and status <> 1 "
                subsql = subsql + " Group by acno,limittype "

                dt = OpenDataTable(subsql, TableName)

                If dt.Rows.Count = 0 Then
                    sSql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

                ElseIf dt.Rows(0).IsNull(1) And dt.Rows(0).IsNull(2) Then
                    sSql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

                Else
                    Dim dtRenewalDate As DateTime = CType(dt.Rows(0).Item(0), DateTime)

                    sSql = dbHelper.GetSelectQuery(TableName) & " where acno = " & pAcno & " and LimitType = " & pLimitType & " and renewaldate = '" & dtRenewalDate.ToString(SQLDATEFORMAT) & "' and branchcode = " & pBranchCode & "  and " & _
                                  GetIsNullForSQL() & "(status,0) <> 9  and status <> 1 "

                End If
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordToAutho", gModuleName)
        Finally
            dt = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Copies the latest-renewal row for the account, limit type and branch into BillsLimitHistory.
    ''' It returns True whether or not a row was found, because the empty-result query built in the
    ''' no-match branches is never executed.
    ''' </summary>
    Public Function InsRecInHist(ByVal pAcno As Double, ByVal pLimitType As BillLimitType, ByVal pBranchCode As Integer) As Boolean
        Dim dt As New DataTable
        Dim sql As String

        Dim subSQl As String = " Select max(renewaldate),acno,limittype from " & TableName & " where acno = " & pAcno & " and LimitType = " & pLimitType & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
        subSQl = subSQl + " Group by acno,limittype "

        Try
            dt = OpenDataTable(subSQl, TableName)

            If dt.Rows.Count = 0 Then
                sql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

            ElseIf dt.Rows(0).IsNull(1) And dt.Rows(0).IsNull(2) Then
                sql = dbHelper.GetSelectQuery(TableName) & " where 1= 2"

            Else
                Dim dtRenewalDate As DateTime = CType(dt.Rows(0).Item(0), DateTime)

                ' INSERT ... SELECT without a column list fills BillsLimitHistory by position, so
                ' its columns must line up with those of the generated select.
                sql = " Insert into BillsLimitHistory " & dbHelper.GetSelectQuery(TableName) & " where acno = " & pAcno & " and LimitType = " & pLimitType & " and renewaldate = '" & GetDateStringForSQL(dtRenewalDate) & "' and branchcode = " & pBranchCode

                ExecuteQuery(sql)
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsRecInHist", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the BillsLimit row that matches the account, limit type and branch with the
    ''' values from its history row whose status is not 9. It then retires the history rows through
    ''' DeleteFromHist.
    ''' </summary>
    Public Function RestoreFromHist(ByVal pAcno As Double, ByVal pLimitType As BillLimitType, ByVal pBranchCode As Integer, ByVal pRenewalDate As String) As Boolean

        Dim strSQL As String = ""

        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' The SQL Server form uses UPDATE ... FROM to join the main table to the filtered
                ' history on account, type and branch.
                strSQL = " Update " & TableName & " set BranchCode = b.BranchCode, Acno = b.Acno, limittype = b.limittype, sanctionlimit = b.sanctionlimit, usedlimit = b.usedlimit, sanctiondate = b.sanctiondate, renewaldate = b.renewaldate, supervisor = b.supervisor, operator = b.operator, isauthorised = b.isauthorised, Status = b.Status "

                strSQL = strSQL & "  from " & TableName & " a, (select * from BillsLimitHistory b where acno = " & pAcno & " and LimitType = " & pLimitType & " and branchcode = " & pBranchCode & " and IsNull(status,0) <> 9) b "

                strSQL = strSQL & " where a.acno = b.acno and a.limittype = b.limittype and a.branchcode = b.branchcode "

            ElseIf DBType = DataBaseTypeEnum.ORACLE Then

                strSQL = " Update BillsLimit a set( BranchCode, Acno , limittype , sanctionlimit, usedlimit , sanctiondate , renewaldate, supervisor , operator , isauthorised , Status) "

                strSQL = strSQL & "  = (select b.Branchcode,b.Acno,b.limittype,b.sanctionlimit, b.usedlimit,b.sanctiondate,b.renewaldate,b.supervisor,b.operator,b.isauthorised,b.Status from BillsLimitHistory b where b.acno = " & pAcno & " and b.LimitType = " & pLimitType & " and b.branchcode = " & pBranchCode & " and nvl(b.status,0) <> 9 and " & " a.acno = b.acno and " & " a.limittype = b.limittype and a.branchcode = b.branchcode ) "

                ' The EXISTS filter limits the Oracle update to rows that have a history match.
                ' Without it, the correlated subquery would set the columns of every other
                ' BillsLimit row to null.
                strSQL = strSQL & " where exists (select 1 from BillsLimitHistory b where b.acno = " & pAcno & " and b.LimitType = " & pLimitType & " and b.branchcode = " & pBranchCode & " and nvl(b.status,0) <> 9 and a.acno = b.acno and a.limittype = b.limittype and a.branchcode = b.branchcode) "
            End If
            ExecuteQuery(strSQL)

            ' Marking the history rows afterwards means a second restore finds no history row
            ' without status 9, so it changes nothing.
            DeleteFromHist(pAcno, pLimitType, pBranchCode, pRenewalDate)
            RestoreFromHist = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RestoreFromHist", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Sets status 9 on every history row for the account, limit type and branch, across all
    ''' renewal dates.
    ''' </summary>
    Public Function DeleteFromHist(ByVal pAcno As Double, ByVal pLimitType As BillLimitType, ByVal pBranchCode As Integer, ByVal pRenewalDate As String) As Boolean
        Dim strSQL As String
        Try

            strSQL = " Update BillsLimitHistory set Status = 9 where acno = " & pAcno & " and LimitType = " & pLimitType & " and branchcode = " & pBranchCode

            ExecuteQuery(strSQL)
            DeleteFromHist = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFromHist", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Hands the saving of dt's pending changes to UpdateDataTable and returns that result.
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Lists the account's authorised limits whose renewal date is on or after the working date of
    ''' the row's branch. It labels each limit type code and computes Balance as sanction minus
    ''' used, with nulls treated as zero; 100000 sanctioned and 25000 used gives 75000. The SQL
    ''' Server and Oracle branches express the same query, one with CASE/isnull and the other with
    ''' decode/nvl.
    ''' </summary>
    Public Function GetBillsLimitList(ByVal pAcno As Double) As DataTable
        Dim strSql As String = ""
        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSql = "select Type = case limittype when 1 then 'Combined' when 2 then 'Cheque Purchase' when 3 then 'Local Cheque Purchase' when 5 then 'Bills Purchase' when 6 then 'Bills Discount' end,isnull(sanctionlimit,0) as sanctionlimit, isnull(usedlimit,0) as usedlimit,(isnull(sanctionlimit,0) - isnull(usedlimit,0)) as Balance From BillsLimit L, BranchMaster B where l.branchcode = b.code and IsNull(l.status,0) <> 9 and l.renewaldate >= b.workingdate and isAuthorised =  1 and acno = " & pAcno

            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                strSql = "select decode(limittype,1,'Combined',2,'Cheque Purchase' ,3,'Local Cheque Purchase',5,'Bills Purchase',6,'Bills Discount') As Type,nvl(sanctionlimit,0) as sanctionlimit, nvl(usedlimit,0) as usedlimit,(nvl(sanctionlimit,0) - nvl(usedlimit,0)) as Balance From BillsLimit L, BranchMaster B where l.branchcode = b.code and nvl(l.status,0) <> 9 and l.renewaldate >= b.workingdate and isAuthorised =  1 and acno = " & pAcno
            End If

            Return OpenDataTable(strSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBillsLimitList", gModuleName)
        End Try
    End Function


End Class
