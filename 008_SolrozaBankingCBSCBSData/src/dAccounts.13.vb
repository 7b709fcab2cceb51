' Builds and runs SQL to pick accounts for charge and report runs: it refills the CRRAcno list
' table, selects locker or general accounts of one type and branch with optional filters, and
' looks up an account's name or staff flag. Each query is assembled as text, with the SQL dialect
' chosen from DBType where SQL Server and Oracle differ. Caller-supplied lists go through
' CheckedLiteralList before being placed in an IN list or VALUES clause. Every failure is rethrown
' through LANVOVEXError with the method name and gModuleName.
Imports System.Text
Imports System.Transactions
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dAccounts
    Inherits DataCommon

#Region "instert Code for CRR Report -101 Sep 16 2021"
    ''' <summary>
    ''' Empties CRRAcno, then inserts one row per comma-separated piece, stopping one short of the
    ''' last piece. For example, "101,102,103," splits into four pieces with the last one empty, so
    ''' the loop runs 0 to 2 and inserts 101, 102 and 103. An empty string splits into one piece, so
    ''' the loop does not run and the table is just left empty.
    ''' </summary>
    Public Function InsertAcnoListForCRR(ByVal pStrAcnoList As String) As Boolean
        Try
            ' The delete runs before any piece is checked, so rows removed here are not put back
            ' by this method if a later piece fails.
            ExecuteQuery("Delete From CRRAcno", True)
            Dim vArr As Object
            vArr = pStrAcnoList.Split(",")
            For i As Integer = 0 To UBound(vArr) - 1
                ' A piece that is neither a number nor a quoted literal makes CheckedLiteralList
                ' throw, and the catch below wraps that error.
                ExecuteQuery("Insert into CRRAcno values (" & CheckedLiteralList(CStr(vArr(i))) & ")", True)
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertAcnoListForCRR", gModuleName)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Accepts a comma-separated list only if every trimmed item is a plain decimal number or a
    ''' single-quoted literal. Within a quoted literal, quotes may appear only in doubled pairs. For
    ''' example, "12, -3.5, 'AB', 'O''K'" passes, while "'A'B'" fails because "A'B" still holds a
    ''' quote once doubled pairs are removed. An empty item, as in "1,,2", fails both tests and
    ''' throws. The untouched input string, not the trimmed items, is returned.
    ''' </summary>
    Private Shared Function CheckedLiteralList(ByVal pList As String) As String
        For Each strItem As String In pList.Split(","c)
            Dim strVal As String = strItem.Trim()
            Dim decNum As Decimal
            ' Invariant culture with only sign and point allowed, so "1,000" (already split on the
            ' comma), "1e3" and currency symbols are rejected.
            If Decimal.TryParse(strVal, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, decNum) Then Continue For
            If strVal.Length >= 2 AndAlso strVal.StartsWith("'") AndAlso strVal.EndsWith("'") _
                AndAlso Not strVal.Substring(1, strVal.Length - 2).Replace("''", "").Contains("'") Then Continue For
            Throw New ArgumentException("Invalid list value: " & strVal)
        Next
        Return pList
    End Function

    ''' <summary>
    ''' Returns locker accounts of one type and branch, excluding status 9 and ordered by account
    ''' number, together with every LockerAccount column.
    ''' </summary>
    Public Function GetRangeOfRecordsForLockerCharges(ByVal pAcType As Integer, ByVal pBrCode As Integer, _
                                            Optional ByVal pAcno As Double = 0, _
                                            Optional ByVal pStDate As Date = Nothing, _
                                            Optional ByVal pEndDate As Date = Nothing) As DataTable
        Dim sbQuery As New StringBuilder
        Try
            ' The two constant 0.00 columns give the table monthminbal and withballimit without
            ' reading them from any table.
            sbQuery.Append(" Select a.name,a.openingdate," & dbHelper.GetFieldNames("LockerAccount", "b") & " , 0.00  as monthminbal, 0.00  as withballimit" _
                            & " from accounts a Inner Join LockerAccount b on a.acno =b.acno  and a.AcType =" & pAcType _
                            & " and a.branchcode = " & pBrCode & " and a.status <> 9  ")
            ' Only a positive account number narrows the query; zero or a negative value returns
            ' the whole range.
            If pAcno > 0 Then ' If only one account is to be selected
                sbQuery.Append(" and a.acno = " & pAcno)
            End If
            sbQuery.Append(" order by a.acno ")
            Return OpenDataTable(sbQuery.ToString(), TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecordsForLockerCharges", gModuleName)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery.Length = 0 : sbQuery = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the customer linked to the account has Staff equal to 1. A null Staff
    ''' becomes 0 in SQL, and no matching row gives Nothing, so both yield False.
    ''' </summary>
    Public Function IsAccountStaff(ByVal dblAcno As Double) As Boolean
        Dim objRet As Object
        Dim sbQuery As StringBuilder
        Try
            sbQuery = New StringBuilder
            If Me.DBType = DataBaseTypeEnum.SQLServer Then
                sbQuery.Append("select isnull(c.Staff,0) as Staff from customer c inner join accounts a on a.customernumber =c.code and a.acno =" & dblAcno)
            Else
                sbQuery.Append("select nvl(c.Staff,0) as Staff from customer c inner join accounts a on a.customernumber =c.code and a.acno =" & dblAcno)
            End If
            objRet = ExecuteScalar(sbQuery.ToString())
            If Not objRet Is Nothing Then
                ' CByte throws on a value above 255, and that error goes through the catch below.
                If CByte(objRet) = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAccountStaff", gModuleName)
        Finally
            objRet = Nothing
            sbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's name, or an empty string when there is no such account or the name is
    ''' null.
    ''' </summary>
    Public Function GetAcNameOnly(ByVal dblAcNo As Double) As String
        Dim objName As Object
        Try
            objName = ExecuteScalar("select name from accounts where acno=" & dblAcNo)
            If Not objName Is Nothing Then
                If Not IsDBNull(objName) Then
                    Return objName
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcNameOnly", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns AccountMaster rows with name and opening date for one account type and branch, plus
    ''' the computed columns InOpYear and YearlyFolio. The optional arguments each add one filter.
    ''' All filters are appended to the ON clause of the accounts/accountmaster join, because the
    ''' query has no WHERE clause. That is why a Customer join, when needed, is appended after every
    ''' filter on a and b, and later customer filters are added to that join's ON clause.
    ''' </summary>
    Public Function GetRangeOfRecordsForAcMstForChg(ByVal pAcType As Integer, ByVal pBrCode As Integer, _
                                            Optional ByVal pAcno As Double = 0, _
                                            Optional ByVal pCheckTrn As Boolean = False, _
                                            Optional ByVal pStDate As Date = Nothing, _
                                            Optional ByVal pEndDate As Date = Nothing, _
                                            Optional ByVal pFreeMonthsForChg As Short = 0, _
                                            Optional ByVal blnAcInOperative As Boolean = False, _
                                            Optional ByVal pForNPAcharges As Boolean = False, _
                                            Optional ByVal pDoNotCalcForStaff As Boolean = False, _
                                            Optional ByVal pCustomerBasetype As String = "", _
                                            Optional ByVal pIsYearlyFolio As Boolean = False, _
                                            Optional ByVal pFinYearDate As Date = Nothing, _
                                            Optional ByVal pCustomertype As String = "") As DataTable
        Dim sbQuery As New StringBuilder
        Dim trnTableName, strTmpChgTable, gstrSQL, strYrTrnFolio As String
        Dim ObjWorkingDate As Object
        Try
            If pIsYearlyFolio = True Then
                ' YearlyFolio is a correlated count of this account's transactions from
                ' pFinYearDate to pEndDate in both dailytransactions and monthlytrnview. Each
                ' count is wrapped in the null function named by GetIsNullForSQL, and the two
                ' counts are added together.
                strYrTrnFolio = " (Select " & GetIsNullForSQL() & "(count(*),0) as YearlyFolio " & _
                                " from dailytransactions m " & _
                                "where  m.acno = a.acno and  m.TrnDate between  '" & _
                                pFinYearDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                                " and '" & pEndDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                                " and m.crdr >=  " & 4 & " and m.status = 0 and m.type < 26 " & _
                                " and m.type <> 15)  "
                strYrTrnFolio = strYrTrnFolio & " + (Select " & GetIsNullForSQL() & "(count(*),0) as YearlyFolio " & _
                                " from monthlytrnview m " & _
                                "where  m.acno = a.acno and  m.TrnDate between  '" & _
                                pFinYearDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                                " and '" & pEndDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                                " and m.crdr >=  " & 4 & " and m.status = 0 and m.type < 26 " & _
                                " and m.type <> 15) as YearlyFolio "

                sbQuery.Append(" Select a.name,a.openingdate, " & dbHelper.GetFieldNames("AccountMaster", "b"))

                If IsDateNull(pStDate) Then
                    sbQuery.Append(" ,0 as InOpYear ")
                Else
                    If Me.DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle subtracts dates to get a number of days and floors it over 365,
                        ' so 730 days gives 2. SQL Server below counts whole months and divides by
                        ' 12 as integers, so 23 months gives 1. Both forms measure up to pEndDate,
                        ' even though the choice between them and 0 depends on pStDate.
                        sbQuery.Append(" ,floor((to_date('" & GetDateStringForSQL(pEndDate) & "')-lastoperationdate)/365)  as InOpYear ")
                    Else
                        sbQuery.Append(" ,datediff(M,b.lastoperationdate,'" & GetDateStringForSQL(pEndDate) _
                            & "')/12 as InOpYear ")
                    End If

                End If

                sbQuery.Append("," & strYrTrnFolio & " from accounts a Inner Join accountmaster b  on a.acno =b.acno and a.AcType =" & pAcType _
                                & " and a.branchcode = " & pBrCode & " and status <> 9  ")
            Else
                sbQuery.Append(" Select a.name,a.openingdate, " & dbHelper.GetFieldNames("AccountMaster", "b"))

                If IsDateNull(pStDate) Then
                    sbQuery.Append(" ,0 as InOpYear ")
                Else
                    If Me.DBType = DataBaseTypeEnum.Oracle Then
                        sbQuery.Append(" ,floor((to_date('" & GetDateStringForSQL(pEndDate) & "')-lastoperationdate)/365)  as InOpYear ")
                    Else
                        sbQuery.Append(" ,datediff(M,b.lastoperationdate,'" & GetDateStringForSQL(pEndDate) _
                            & "')/12 as InOpYear ")
                    End If

                End If

                sbQuery.Append(" ,0 as YearlyFolio from accounts a Inner Join accountmaster b  on a.acno =b.acno and a.AcType =" & pAcType _
                                & " and a.branchcode = " & pBrCode & " and status <> 9  ")
            End If

            ' Any nonzero account number, including a negative one, restricts the result to that
            ' account.
            If pAcno = 0 Then ' If only one account is to be selected

            Else
                sbQuery.Append(" and a.acno = " & pAcno)
            End If
            If pCheckTrn Then
                ' A range inside one calendar month reads that month's table from
                ' GetTrnMonthTableName; any longer range reads MonthlyTrnView.
                If Month(pStDate) = Month(pEndDate) AndAlso Year(pStDate) = Year(pEndDate) Then
                    trnTableName = GetTrnMonthTableName(pStDate, True)
                Else
                    trnTableName = "MonthlyTrnView"
                End If

                If DBType = DataBaseTypeEnum.SQLServer Then
                    ' The temp table name uses a 12-hour hhmmss stamp, for example #tmpChg020509.
                    ' A "#" table is local to the SQL Server connection, so the IN subquery only
                    ' resolves if OpenDataTable runs on the same connection as these ExecuteQuery
                    ' calls. The table is not dropped here.
                    strTmpChgTable = "#tmpChg" & Now.ToString("hhmmss")
                    gstrSQL = " create table " & strTmpChgTable & " (Acno numeric(15)) "
                    ExecuteQuery(gstrSQL)
                    ' Transaction types 13 through 17, 20 and 21, and every type from 26 up, do
                    ' not count as activity. Only the SQL Server path also restricts the
                    ' transactions to pBrCode.
                    gstrSQL = "insert into " & strTmpChgTable & " select acno from " & trnTableName & " where status = 0 " & _
                                        "and type < 26 and type not in(13,14,15,16,17,20,21)  and TrnDate between " & _
                                        " '" & GetDateStringForSQL(pStDate) & "' and '" & GetDateStringForSQL(pEndDate) & "' " & _
                                        "and branchcode =  " & pBrCode
                    ExecuteQuery(gstrSQL, , 300)
                    sbQuery.Append(" and a.acno in (select acno from " & strTmpChgTable & " )")
                Else
                    sbQuery.Append(" and a.acno in (select acno from " & trnTableName & " where status = 0 " & _
                                    "and type < 26 and type not in(13,14,15,16,17,20,21)  and TrnDate between " & _
                                    " '" & GetDateStringForSQL(pStDate) & "' and '" & GetDateStringForSQL(pEndDate) & "')")
                End If

            End If
            If IsDateNull(pEndDate) = False Then
                ' Accounts without an opening date are kept, so they are still charged.
                sbQuery.Append(" and (a.openingdate IS NULL OR a.openingdate < '" & GetDateStringForSQL(pEndDate) & "') ")
            End If
            If pFreeMonthsForChg > 0 Then
                ' With 3 free months and a branch working date on the 20th of month M, only
                ' accounts opened before the 20th of month M-3, or with no opening date, stay in.
                ObjWorkingDate = GetWorkingDate(pBrCode)
                If DBType = DataBaseTypeEnum.Oracle Then
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < Add_Months('" & GetDateStringForSQL(ObjWorkingDate) _
                        & "' ,-" & pFreeMonthsForChg & "))")
                Else
                    sbQuery.Append(" and ( a.openingdate IS NULL OR a.openingdate < DATEADD(m,-" & pFreeMonthsForChg & ",'" & GetDateStringForSQL(ObjWorkingDate) _
                        & "') )")
                End If
            End If

            If blnAcInOperative = True Then
                sbQuery.Append(" and a.Status = " & 2)
            End If

            If pForNPAcharges = True Then
                ' A null NPACode counts as 0, so those accounts are dropped when NPA charges are
                ' requested.
                sbQuery.Append(" and " & GetIsNullForSQL() & "(b.NPACode,0) > 1")
            End If

            If pDoNotCalcForStaff = True Then
                ' This join also drops staff customers, treating a null Staff as non-staff.
                sbQuery.Append(" inner join Customer c on a.customernumber=c.code and (c.staff is null or c.staff=0) ")
            End If

            ' At most one Customer join is added. The base-type filter creates the join only when
            ' the staff join has not already done so; otherwise it extends the existing join's ON
            ' clause.
            If pCustomerBasetype.ToString().Trim() <> "" And pDoNotCalcForStaff = False Then
                sbQuery.Append(" inner join Customer c on a.customernumber=c.code and c.basetype in (" & CheckedLiteralList(pCustomerBasetype) & ")")
            ElseIf pCustomerBasetype.ToString().Trim() <> "" And pDoNotCalcForStaff = True Then
                sbQuery.Append(" and c.basetype in (" & CheckedLiteralList(pCustomerBasetype) & ")")
            End If

            ' The customer-type filter creates the join only when neither the staff nor the
            ' base-type branch added it, and otherwise adds its condition to the existing join.
            If pCustomertype.ToString().Trim() <> "" And pDoNotCalcForStaff = False And pCustomerBasetype.ToString().Trim() = "" Then
                sbQuery.Append(" inner join Customer c on a.customernumber=c.code and c.customertype in (" & CheckedLiteralList(pCustomertype) & ")")
            ElseIf pCustomertype.ToString().Trim() <> "" Then
                sbQuery.Append(" and c.customertype in (" & CheckedLiteralList(pCustomertype) & ")")
            End If

            sbQuery.Append(" order by a.acno")

            Return OpenDataTable(sbQuery.ToString(), TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecordsForAcMst", gModuleName)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery.Length = 0 : sbQuery = Nothing
            End If
            ObjWorkingDate = Nothing
        End Try

    End Function

End Class
