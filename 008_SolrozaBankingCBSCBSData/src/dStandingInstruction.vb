' Reads and updates rows of the StandingInstruction table by building SQL text from the parameters
' and running it through the inherited OpenDataTable, ExecuteScalar, ExecuteQuery and
' UpdateDataTable helpers. Each method rethrows any failure through LANVOVEXError, tagged with a
' method name and gModuleName. Where date arithmetic is needed, the query branches on DBType: the
' Oracle form uses nextmaturitydate + n and nvl, and the other form uses dateadd and isnull. The
' same status columns recur across the queries: indicator 9 excludes a row from most lists,
' execution and priority lists need authorised = 0, and authorised 1, 2 and 3 mark rows that are
' counted or listed for authorisation. No state is shared between calls beyond the constants.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dStandingInstruction
    Inherits DataCommon
    ''' <summary>
    ''' Passed as the module name to every LANVOVEXError call in this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStandingInstruction"
    ''' <summary>
    ''' Used both for dbHelper.GetFieldNames, which gives the full column list, and as the table
    ''' name given to OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "StandingInstruction"
    Const strFileACType As String = "VBCS.Dat"


    ''' <summary>
    ''' With sQuery left as Nothing, this selects every column of the row whose code equals Code.
    ''' Otherwise sQuery is run as it stands and Code is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim gsSql As String
            If IsNothing(sQuery) Then
                gsSql = "Select " & dbHelper.GetFieldNames(TableName) & " from StandingInstruction where code = " & Code
            Else
                gsSql = sQuery
            End If
            GetRecord = OpenDataTable(gsSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns instructions due for execution on WorkingDate. Cancelled rows (indicator 9) and rows
    ''' whose authorised value is not 0 are excluded. The rows come back in execution order.
    ''' </summary>
    Public Function GetSiExecuteRecords(ByVal lgBranchId As Integer, ByVal SiCode As Integer, ByVal WorkingDate As Date) As DataTable
        Try
            ' An instruction qualifies if it has not yet expired, or if it expired between the
            ' branch's LastTrnDate and WorkingDate. This keeps instructions that expired during
            ' days the branch did not process.
            Dim sql1 As String = "and (expirydate >='" & GetDateStringForSQL(WorkingDate) & "' or expirydate between (select LastTrnDate from BranchMaster where Code=StandingInstruction.BranchCode) and '" & GetDateStringForSQL(WorkingDate) & "') "
            Dim strbranch As String = ""
            ' A branch of 0 or 9999 adds no branch filter, so every branch is processed.
            If lgBranchId <> 0 And lgBranchId <> 9999 Then
                strbranch = " and branchcode = " & lgBranchId
            End If
            ' strbranch is placed twice in the query: inside the LastTrnDate subquery, and again
            ' after the whole where clause by the append below.
            If SiCode <> 0 Then
                strbranch = strbranch & " and StandingInstruction.code = " & SiCode
            End If
            Dim gssql As String
            ' An instruction is due when WorkingDate falls within nextmaturitydate plus
            ' graceperiod days, with a grace of 0 or null counted as 1 day. It is also due when
            ' nextmaturitydate lies strictly between the branch's lasttrndate and WorkingDate.
            ' Example: nextmaturitydate of the 10th, grace 0, WorkingDate the 11th is due through
            ' the first test. With WorkingDate the 12th, it is due only if lasttrndate is before
            ' the 10th.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                gssql = "Select " & dbHelper.GetFieldNames(TableName) & " from StandingInstruction where indicator <> 9 and authorised = 0 " & sql1 & " and (('" & GetDateStringForSQL(WorkingDate) & "' between nextmaturitydate and case when graceperiod=0 or graceperiod is null then nextmaturitydate + 1 else nextmaturitydate + graceperiod end) or ((nextmaturitydate > (select lasttrndate from branchmaster where code=StandingInstruction.branchcode " & strbranch & ") and nextmaturitydate < '" & GetDateStringForSQL(WorkingDate) & "')))"
            Else
                ' Outside Oracle the dates in the due test are formatted with SQLDATEFORMAT, while
                ' sql1 still uses GetDateStringForSQL.
                gssql = "Select " & dbHelper.GetFieldNames(TableName) & " from StandingInstruction where indicator <> 9 and authorised = 0 " & sql1 & " and (('" & WorkingDate.ToString(SQLDATEFORMAT()) & "' between nextmaturitydate and case when graceperiod=0 or graceperiod is null then dateAdd(day, 1, nextmaturitydate) else dateadd(day, graceperiod, nextmaturitydate) end) or ((nextmaturitydate > (select lasttrndate from branchmaster where code=StandingInstruction.branchcode " & strbranch & ") and nextmaturitydate < '" & WorkingDate.ToString(SQLDATEFORMAT()) & "')))"
            End If

            gssql = gssql & strbranch
            ' Within a branch, instructions come back by ascending sipriority and then by code,
            ' which fixes the order in which they run.
            gssql = gssql & " order by branchcode,sipriority,code"
            GetSiExecuteRecords = OpenDataTable(gssql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSiExecuteRecords", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' GetNextCodeNo is read once, and then each Added row is numbered consecutively in row order.
    ''' Example: with a next code of 120, two added rows get 120 and 121. Modified and deleted rows
    ''' keep their codes. The result of UpdateDataTable is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgCode As Double
            Dim rsrow As DataRow
            lgCode = GetNextCodeNo(TableName)
            For Each rsrow In rs.Rows
                If rsrow.RowState = DataRowState.Added Then
                    rsrow.Item("Code") = lgCode
                    lgCode += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A branch of 0 lists all branches. stExecuteUn "E" keeps rows executed on WorkingDate, "U"
    ''' keeps rows still due on WorkingDate, and any other value adds no status filter.
    ''' </summary>
    Public Function GetList(ByVal lgBranchId As Integer, ByRef WorkingDate As Date, Optional ByRef stExecuteUn As String = "") As DataTable
        Dim lsSql As String
        Try
            Dim strWhere As String = ""
            Dim strSql1 As String
            If lgBranchId <> 0 Then
                strWhere = " where branchcode = " & lgBranchId
            End If
            If stExecuteUn = "E" Then
                ' The first condition opens the where clause, and later conditions are joined with
                ' " and ".
                If strWhere <> "" Then
                    strWhere = strWhere & " and "
                Else
                    strWhere = " where "
                End If
                strWhere = strWhere & " Lastexecutedon = '" & GetDateStringForSQL(WorkingDate) & "'"
            ElseIf stExecuteUn = "U" Then
                If strWhere <> "" Then
                    strWhere = strWhere & " and "
                Else
                    strWhere = " where "
                End If
                ' The window here has no default for graceperiod. A grace of 0 limits the window
                ' to the maturity date itself, and a null grace makes the upper bound null, so
                ' between matches nothing.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strWhere = strWhere & " expirydate >='" & GetDateStringForSQL(WorkingDate) & "' and '" & GetDateStringForSQL(WorkingDate) & "' between nextmaturitydate and nextmaturitydate + graceperiod"
                Else
                    strWhere = strWhere & " expirydate >='" & WorkingDate.ToString(SQLDATEFORMAT()) & "' and '" & WorkingDate.ToString(SQLDATEFORMAT()) & "' between nextmaturitydate and dateadd(day, graceperiod, nextmaturitydate)"
                End If

            End If
            strSql1 = "select " & dbHelper.GetFieldNames(TableName) & " from StandingInstruction " & strWhere & " order by code"
            lsSql = strSql1
            GetList = OpenDataTable(lsSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns only code, sidate, expirydate and amount for rows of one branch with authorised = 0
    ''' and indicator not 9, as a compact list to pick a row from.
    ''' </summary>
    Public Function GetListForCorrDeletion(ByVal lgBranchId As Integer) As DataTable
        Try
            Dim strSql As String
            strSql = "select code,sidate,expirydate,amount from StandingInstruction where authorised=0 and indicator<>9 and branchcode=" & lgBranchId & " order by code"
            GetListForCorrDeletion = OpenDataTable(strSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCorrDeletion", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Counts the branch's rows awaiting authorisation. StandingInstructionAdd counts authorised =
    ''' 1 rows that are not cancelled. StandingInstructionCancellationAutho counts authorised = 2
    ''' rows. Any other value counts every row of the branch.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal iAuthoSI As EnumClass.AuthoIDEnum) As Integer
        Dim rsTemp As DataTable
        Try
            Dim lsSql As String
            lsSql = "select count(*) from StandingInstruction where branchcode=" & lgBranchId
            If iAuthoSI = EnumClass.AuthoIDEnum.StandingInstructionAdd Then
                lsSql = lsSql & " and authorised=1 and indicator<>9"
            ElseIf iAuthoSI = EnumClass.AuthoIDEnum.StandingInstructionCancellationAutho Then
                lsSql = lsSql & " and authorised=2"
            End If
            rsTemp = OpenDataTable(lsSql, TableName)
            If rsTemp.Rows.Count > 0 Then
                ' A null count leaves the function by Exit Function, so the caller gets the
                ' Integer default of 0.
                If IsDBNull(rsTemp.Rows(0).Item(0)) Then Exit Function
                ' Option Strict Off allows the Object cell to be compared with 0 directly. Counts
                ' of 0 or less return 0.
                If rsTemp.Rows(0).Item(0) > 0 Then
                    GetUnAuthorisedListForDayEnd = CInt(rsTemp.Rows(0).Item(0))
                Else

                    GetUnAuthorisedListForDayEnd = 0
                End If
            Else
                GetUnAuthorisedListForDayEnd = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the instructions that share the same debit account and maturity date, limited to
    ''' FixedVariable = 1, authorised = 0 and expiry after mWorkDate. These are the rows whose
    ''' SIPriority values are ranked against one another.
    ''' </summary>
    Public Function GetPriorityList(ByVal NextMaturityDate As Date, ByVal DebitAcno As Double, ByVal mWorkDate As Date) As DataTable
        Dim strSql As String
        Try
            strSql = "SELECT " & dbHelper.GetFieldNames(TableName) & "  FROM  StandingInstruction WHERE   (NextMaturityDate = '" & GetDateStringForSQL(NextMaturityDate) & "') AND (DebitAcno = " & DebitAcno & ") and FixedVariable=1 and ExpiryDate >'" & GetDateStringForSQL(mWorkDate) & "' and Authorised is not null And Authorised=0"
            GetPriorityList = OpenDataTable(strSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPriorityList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Has the same grouping as GetPriorityList, but keeps only rows with authorised = 3. A null
    ''' authorised is read as 0, so those rows are left out.
    ''' </summary>
    Public Function GetUnAuthoPriorityList(ByVal NextMaturityDate As Date, ByVal DebitAcno As Double, ByVal mWorkDate As Date) As DataTable
        Dim sql As String
        Try
            sql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM StandingInstruction WHERE NextMaturityDate='" & GetDateStringForSQL(NextMaturityDate) & "' And " & GetIsNullForSQL() & "(authorised,0)=3 And DebitAcno = " & DebitAcno & " AND FixedVariable=1 and ExpiryDate >'" & GetDateStringForSQL(mWorkDate) & "'"
            GetUnAuthoPriorityList = OpenDataTable(sql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPriorityList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Gives each distinct maturity date of the account's FixedVariable = 1 instructions that have
    ''' not expired by mWorkDate, with no filter on authorisation or indicator.
    ''' </summary>
    Public Function GetDateList(ByVal DebitAcno As Double, ByVal mWorkDate As Date) As DataTable
        Dim strSql As String
        Try
            strSql = "SELECT DISTINCT NextMaturityDate FROM StandingInstruction WHERE  DebitAcno = " & DebitAcno & " and FixedVariable=1 and ExpiryDate >'" & GetDateStringForSQL(mWorkDate) & "'"
            GetDateList = OpenDataTable(strSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDateList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists the branch's authorised = 3 instructions, joined to users to show the operator's
    ''' alphacode. When the branch record has UserDeptWiseAutho = 1, only instructions entered by
    ''' users in the same department as user pSpr are listed. If that user has no department (null
    ''' or 0), an empty table with no columns is returned.
    ''' </summary>
    Public Function GetAuthoList(ByVal BranchID As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim gsSql As String
        Dim strCriteria As String = ""
        Dim rs As New DataTable
        Dim userdept As Integer
        Dim objbank As New dBranchMaster
        Try
            ' Rows(0) assumes the branch exists, because the flag is read from the first row.
            rs = objbank.GetRecord(BranchID)
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) AndAlso rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                userdept = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr))
                If userdept > 0 Then
                    strCriteria = " and u.userdeptcode=" & userdept & " "
                Else : Return New DataTable
                End If
            End If
            gsSql = "select s.code,s.sidate,s.amount,u.alphacode as opr,s.operator,s.indicator,s.DebitAcno,s.CreditAcno,s.NextMaturityDate from standinginstruction s,users u where s.operator=u.code and s.authorised=3 and s.branchcode=" & BranchID & strCriteria & " order by s.code"
            GetAuthoList = OpenDataTable(gsSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthoList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same GetNextCodeNo value that InsertUpdateRecord would give its first added row.
    ''' </summary>
    Public Function GetNextAuto() As Long
        GetNextAuto = 0
        Try
            GetNextAuto = GetNextCodeNo(TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest SIPriority in the group that GetPriorityList ranks, but
    ''' without the authorised filter. An empty group gives null, which is turned into 0 before the
    ''' 1 is added. Example: priorities 1 and 2 exist, so 3 is returned. An empty group returns 1.
    ''' </summary>
    Public Function GetNextPriority(ByVal NextMaturityDate As Date, ByVal DebitAcno As Double, ByVal mWorkDate As Date) As Integer
        Dim strSql As String
        Dim rsTemp As DataTable
        Try
            strSql = "SELECT " & GetIsNullForSQL() & "(MAX(SIPriority),0) + 1  FROM  StandingInstruction WHERE   (NextMaturityDate = '" & GetDateStringForSQL(NextMaturityDate) & "') AND (DebitAcno = " & DebitAcno & ") and FixedVariable=1 and ExpiryDate >'" & GetDateStringForSQL(mWorkDate) & "'"
            rsTemp = OpenDataTable(strSql, TableName)
            If Not rsTemp Is Nothing Then
                ' An aggregate without group by always yields exactly one row, so Rows(0) is
                ' present whenever the table is.
                GetNextPriority = rsTemp.Rows(0).Item(0)
            Else
                GetNextPriority = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextPriority", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same due-date, expiry and branch rules as GetSiExecuteRecords. It also joins the
    ''' debit and credit accounts and their deposit master rows, so each row carries the account and
    ''' deposit details needed to post it.
    ''' </summary>
    Public Function GetSiExecuteRecordsARS(ByVal lgBranchId As Integer, ByVal SiCode As Integer, ByVal WorkingDate As Date) As DataTable
        Try
            Dim sql1 As String = "and (s.expirydate >='" & GetDateStringForSQL(WorkingDate) & "' or s.expirydate between (select LastTrnDate from BranchMaster where Code=s.BranchCode) and '" & GetDateStringForSQL(WorkingDate) & "') "
            Dim strbranch As String = ""
            If lgBranchId <> 0 And lgBranchId <> 9999 Then
                strbranch = " and s.branchcode = " & lgBranchId
            End If
            If SiCode <> 0 Then
                strbranch = strbranch & " and s.code = " & SiCode
            End If
            Dim gssql As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The accounts tables are joined by the comma join and the where clause, so a row
                ' whose debit or credit account is missing from accounts drops out. The deposit
                ' master joins are outer joins on account number and DepositNumber, and their
                ' numeric columns fall back to 0 when no deposit matches.
                gssql = "Select " & dbHelper.GetFieldNames(TableName, "s") & ", crAccounts.BaseType as CrBaseType,nvl(crAccounts.Ledger,0) as crLedger,nvl(crAccounts.Status,0) as crAcStatus,crAccounts.CurrencyCode as crCurrencycode,crAccounts.Actype as crActype ,crAccounts.Name as CrName, DrAccounts.BaseType as DrBaseType,nvl(DrAccounts.Ledger,0) as DrLedger,nvl(DrAccounts.Status,0) as DrAcStatus,DrAccounts.CurrencyCode as DrCurrencycode,DrAccounts.Actype as DrActype ,DrAccounts.Name as DrName,nvl(Drdepositmaster.Status,0) as drDepStatus, nvl(Drdepositmaster.DepositAmount,0) as drDepositAmount, nvl(Drdepositmaster.PartWithdrawal,0) as drPartWithdrawal ,nvl(Drdepositmaster.PenalAmount,0) as drPenalAmount ,nvl(Drdepositmaster.Lien,0) as drLien,DrDepositMaster.MaturityDate as drMaturityDate,nvl(DrDepositmaster.PaidInstallment,0) as DrPaidInstallment,nvl(drDepositMaster.PeriodMonth,0) as DrPeriodMonth" & _
                ",nvl(Crdepositmaster.Status,0) as CrDepStatus, nvl(Crdepositmaster.DepositAmount,0) as crDepositAmount, nvl(crdepositmaster.PartWithdrawal,0) as crPartWithdrawal ,nvl(crdepositmaster.PenalAmount,0) as crPenalAmount ,nvl(crdepositmaster.Lien,0) as crLien,crDepositMaster.MaturityDate as crMaturityDate,nvl(crDepositmaster.PaidInstallment,0) as crPaidInstallment,nvl(crDepositMaster.PeriodMonth,0) as crPeriodMonth  from accounts DrAccounts ,accounts crAccounts,StandingInstruction s " & _
                " left outer join depositmaster crdepositmaster on s.CreditAcno=crdepositmaster.acno and s.DepositNumber=crdepositmaster.DepositNumber " & _
                " left outer join depositmaster Drdepositmaster on s.DebitAcno=Drdepositmaster.acno and s.DepositNumber=Drdepositmaster.DepositNumber " & _
                " where s.debitAcno=drAccounts.Acno AND s.CreditAcno=crAccounts.Acno   AND  s.indicator <> 9 and s.authorised = 0 " & sql1 & " and (('" & GetDateStringForSQL(WorkingDate) & "' between s.nextmaturitydate and case when s.graceperiod=0 or s.graceperiod is null then s.nextmaturitydate + 1 else s.nextmaturitydate + s.graceperiod end) or ((s.nextmaturitydate > (select lasttrndate from branchmaster where code=s.branchcode " & strbranch & ") and s.nextmaturitydate < '" & GetDateStringForSQL(WorkingDate) & "')))"
            Else
                gssql = "Select " & dbHelper.GetFieldNames(TableName, "s") & ", crAccounts.BaseType as CrBaseType,isnull(crAccounts.Ledger,0) as crLedger,isnull(crAccounts.Status,0) as crAcStatus,crAccounts.CurrencyCode as crCurrencycode,crAccounts.Actype as crActype ,crAccounts.Name as CrName,DrAccounts.BaseType as DrBaseType,isnull(DrAccounts.Ledger,0) as DrLedger,isnull(DrAccounts.Status,0) as DrAcStatus,DrAccounts.CurrencyCode as DrCurrencycode,DrAccounts.Actype as DrActype ,DrAccounts.Name as DrName,Isnull(Drdepositmaster.Status,0) as drDepStatus, isnull(Drdepositmaster.DepositAmount,0) as drDepositAmount, isnull(Drdepositmaster.PartWithdrawal,0) as drPartWithdrawal ,isnull(Drdepositmaster.PenalAmount,0) as drPenalAmount ,isnull(Drdepositmaster.Lien,0) as drLien,DrDepositMaster.MaturityDate as drMaturityDate,isnull(DrDepositmaster.PaidInstallment,0) as DrPaidInstallment,isnull(drDepositMaster.PeriodMonth,0) as DrPeriodMonth" & _
                ",isnull(Crdepositmaster.Status,0) as CrDepStatus, isnull(Crdepositmaster.DepositAmount,0) as crDepositAmount, isnull(crdepositmaster.PartWithdrawal,0) as crPartWithdrawal ,isnull(crdepositmaster.PenalAmount,0) as crPenalAmount ,isnull(crdepositmaster.Lien,0) as crLien,crDepositMaster.MaturityDate as crMaturityDate,isnull(crDepositmaster.PaidInstallment,0) as crPaidInstallment,isnull(crDepositMaster.PeriodMonth,0) as crPeriodMonth  from accounts DrAccounts ,accounts crAccounts,StandingInstruction s " & _
                " left outer join depositmaster crdepositmaster on s.CreditAcno=crdepositmaster.acno and s.DepositNumber=crdepositmaster.DepositNumber " & _
                " left outer join depositmaster Drdepositmaster on s.DebitAcno=Drdepositmaster.acno and s.DepositNumber=Drdepositmaster.DepositNumber" & _
                " where s.debitAcno=drAccounts.Acno AND s.CreditAcno=crAccounts.Acno   AND s.indicator <> 9 and s.authorised = 0 " & sql1 & " and (('" & WorkingDate.ToString(SQLDATEFORMAT()) & "' between s.nextmaturitydate and case when s.graceperiod=0 or s.graceperiod is null then dateAdd(day, 1, s.nextmaturitydate) else dateadd(day, s.graceperiod, s.nextmaturitydate) end) or ((s.nextmaturitydate > (select lasttrndate from branchmaster where code=s.branchcode " & strbranch & ") and s.nextmaturitydate < '" & WorkingDate.ToString(SQLDATEFORMAT()) & "')))"
            End If

            ' The branch filter is appended after the full where clause, as in
            ' GetSiExecuteRecords, and also sits inside the lasttrndate subquery.
            gssql = gssql & strbranch
            gssql = gssql & " order by s.branchcode,s.sipriority,s.code"
            GetSiExecuteRecordsARS = OpenDataTable(gssql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSiExecuteRecordsARS", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists the instructions debited from any account of customer custNo that are not cancelled (a
    ''' null indicator is treated as 0) and that expire after workingdate. The names of both the
    ''' debit and the credit account are included.
    ''' </summary>
    Public Function GetPaymentScheduleDetails(ByVal custNo As Long, ByVal workingdate As Object) As DataTable
        Dim sql As String = ""
        Try
            sql = " select code,sidate,expirydate,creditacno,nextmaturitydate,debitacno,amount, crac.name crAcName,drac.name drAcName " & _
                " from standinginstruction si " & _
                " inner join accounts crac on si.creditacno = crac.acno " & _
                " inner join accounts drac on si.debitacno = drac.acno " & _
                " where " & GetIsNullForSQL() & "(indicator,0)<>9 and drac.customernumber = " & custNo & _
                " and expirydate > '" & GetDateStringForSQL(workingdate) & "'"
            GetPaymentScheduleDetails = OpenDataTable(sql, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaymentScheduleDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' oprType 1 moves nextmaturitydate to eDate, 2 moves expirydate to eDate, and 3 cancels the
    ''' instruction by setting Indicator to 9, ignoring eDate. Each option also writes a fixed
    ''' remark. True is returned when at least one row with this code was changed.
    ''' </summary>
    Public Function UpdatePaymentScheduleDate(ByVal code As Integer, ByVal eDate As Object, ByVal oprType As Short) As Boolean
        Dim strSql As String = ""
        Try
            strSql = " update standinginstruction set "
            Select Case oprType
                Case 1
                    strSql = strSql & " nextmaturitydate='" & GetDateStringForSQL(CType(eDate, Date)) & "'"
                    strSql = strSql & " ,remarks='Execution Date Updated Through Banking' "
                Case 2
                    strSql = strSql & " expirydate='" & GetDateStringForSQL(CType(eDate, Date)) & "'"
                    strSql = strSql & " ,remarks='Expiry Date Updated Through Banking' "
                Case 3
                    strSql = strSql & " Indicator=9 "
                    strSql = strSql & " ,remarks='Stoped through eBanking' "
            End Select
            strSql = strSql & " where code=" & code
            Return ExecuteQuery(strSql) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaymentScheduleDate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Records the outcome of an execution: the new next maturity date, the charges, and the
    ''' voucher text, with its single quotes doubled so it stays inside the SQL literal.
    ''' LastExecutedOn is written only when pLastExecutedOn is not DBNull, so passing DBNull leaves
    ''' the earlier value in place.
    ''' </summary>
    Public Function UpdateSIExecutionDate(ByVal code As Integer, ByVal pNextMatDate As Object, ByVal pLastExecutedOn As Object, ByVal pSIcharges As Decimal, ByVal pSTSIChargesVoucherInfo As String) As Boolean
        Dim strSql As String = ""
        Try
            strSql = " update standinginstruction set nextmaturitydate='" & GetDateStringForSQL(CType(pNextMatDate, Date)) & "'" & _
                     ",SIcharges=" & pSIcharges & _
                     ",STSIChargesVoucherInfo = '" & Replace(pSTSIChargesVoucherInfo, "'", "''") & "'"
            If Not IsDBNull(pLastExecutedOn) Then strSql = strSql & ",LastExecutedOn ='" & GetDateStringForSQL(CType(pLastExecutedOn, Date)) & "'"
            strSql = strSql & " where code=" & code
            ' True when at least one row matched the code.
            Return ExecuteQuery(strSql) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSIExecutionDate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks whether a non-cancelled instruction credits pAcno. The first matching creditacno is
    ''' converted to Double, and a value of 0 is reported as False.
    ''' </summary>
    Public Function IsSIExists(ByVal pAcno As Double) As Boolean
        Dim gsSql As String
        Dim objResult As Object
        Try
            gsSql = "select creditacno from StandingInstruction where CreditAcno = " & pAcno & " and Indicator<> 9 "
            objResult = ExecuteScalar(gsSql)
            If CDbl(objResult) = 0 Then
                IsSIExists = False
            Else
                IsSIExists = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSIExists", gModuleName)
        Finally
            objResult = Nothing
        End Try
    End Function
End Class
