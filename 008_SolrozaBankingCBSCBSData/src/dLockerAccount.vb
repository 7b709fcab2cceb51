' Reads and writes locker-account data by building SQL text and passing it to the inherited
' OpenDataTable, UpdateDataTable and ExecuteQuery helpers. Lookups either return a DataTable or
' fill ByRef outputs. Writes cover the operation-stop history, the due-date log and the rent due
' date in the locker table. Dialect differences are handled where they arise: DBType selects the
' Oracle sequence, sysdate and rownum forms over getdate() and TOP, and GetIsNullForSQL supplies
' the null-coalescing function name. Every method catches any exception and rethrows what
' LANVOVEXError returns, tagged with a name string and gModuleName.
Imports System.Data.OracleClient
Public Class dLockerAccount
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerAccount"
    ''' <summary>
    ''' Used both to ask GetFieldNames for this table's column list and as the name of the
    ''' DataTables returned by GetRecord and GetListOfLockerForAppropriationRev.
    ''' </summary>
    Protected Const TableName As String = "LockerAccount"

    ''' <summary>
    ''' Returns the LockerAccount rows for one account number, using the column list from
    ''' GetFieldNames. A non-Nothing sQuery replaces the generated SQL entirely, and pAcno is then
    ''' not used.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try

            Dim strSQL As String

            If IsNothing(sQuery) Then
                strSQL = "Select " & GetFieldNames(TableName) & " from LockerAccount where acno = " & pAcno
            Else
                strSQL = sQuery
            End If

            GetRecord = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Passes the whole table to UpdateDataTable and returns its Boolean result, so whatever row
    ''' changes the table holds are the ones sent.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the account holding a locker at a branch by joining LockerAccount to Accounts on AcNo,
    ''' keeping only locker statuses 1, 6 and 7. On a match it fills pAcNo, pAcName and LTYpe from
    ''' the first row and returns True. With no row it sets pAcNo to 0 and pAcName to an empty
    ''' string, leaves LTYpe as passed, and returns False.
    ''' </summary>
    Public Function GetLockerAcNo(ByVal pBranchCode As Integer, ByVal pLockerType As String,
                                  ByVal pLockerNo As Integer, ByRef pAcNo As Long, ByRef pAcName As String, Optional ByRef LTYpe As String = "") As Boolean

        GetLockerAcNo = False
        Dim rs As DataTable = Nothing
        Try
            Dim strSQL As String
            ' When LTYpe is non-empty, the locker type is not part of the filter, so the match is
            ' by branch and locker number alone. When LTYpe is empty, pLockerType is trimmed,
            ' upper-cased and quote-doubled, for example " ab " becomes 'AB'.
            If LTYpe <> "" Then
                strSQL = " SELECT l.AcNo,a.Name AS AcName,l.LockerType " &
                         "FROM LockerAccount l,Accounts a  " &
                         "WHERE l.BranchCode=" & pBranchCode &
                         " AND l.LockerNumber=" & pLockerNo &
                         " AND l.Status in (1,6,7) AND l.AcNo=a.AcNo "
            Else
                strSQL = " SELECT l.AcNo,a.Name AS AcName,l.LockerType " &
                         "FROM LockerAccount l,Accounts a  " &
                         "WHERE l.BranchCode=" & pBranchCode &
                         " AND UPPER(l.LockerType)='" & pLockerType.Trim().ToUpper().Replace("'", "''") & "'" &
                         " AND l.LockerNumber=" & pLockerNo &
                         " AND l.Status in (1,6,7) AND l.AcNo=a.AcNo "
            End If

            rs = OpenDataTable(strSQL, "", True)
            ' Only row 0 is read, so if several lockers match (for instance the same number under
            ' different types when LTYpe is set), the others are ignored.
            If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
                pAcNo = rs.Rows(0)("AcNo")
                pAcName = rs.Rows(0)("AcName").ToString()
                ' LTYpe is ByRef, so the caller's value is overwritten with the type actually
                ' found.
                LTYpe = rs.Rows(0)("LockerType").ToString
                GetLockerAcNo = True
            Else
                pAcNo = 0
                pAcName = ""
            End If

            Return GetLockerAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerAcNo", gModuleName, True)
        Finally
            ' Runs on both the success and the exception path. The outputs were already copied out
            ' of the table, so clearing and disposing it here loses nothing.
            If rs IsNot Nothing Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Compares the sum of non-zero appropriation amounts on lockers with status other than 9
    ''' against the ClearBalance of the GLPL account that LockerParameter.GlAccountNumber points to.
    ''' Returns True when they are equal. Otherwise it fills mMsg and returns False. For example, a
    ''' total of 1500 and a balance of 1450.5 give a message containing 1500.00 and 1450.50. mMsg is
    ''' left untouched on True.
    ''' </summary>
    Public Function CheckTotalAppropriationAmtDiff(ByRef mMsg As String) As Boolean
        Dim rs As DataTable = Nothing
        Dim rs1 As DataTable = Nothing
        Try
            Dim strSQL As String
            Dim pClearBal As Decimal
            Dim pTotal As Decimal
            '    We have to check there is any diff in App amt in locker and bal in locker GLacno

            strSQL = "select " & GetIsNullForSQL() & "(sum(appropriationamount),0) as appropriationamount " &
                      " from lockeraccount where appropriationamount <> 0 and status <> 9"
            rs = OpenDataTable(strSQL, "", True)
            If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
                ' The null-coalescing wrapper around sum turns an empty match set into 0 instead
                ' of null, so this assignment to a Decimal does not meet DBNull.
                pTotal = rs.Rows(0)(0)
            Else
                pTotal = 0
            End If
            ' If the join yields several rows, only the first returned row's balance is compared.
            strSQL = "select g.acno,g.clearbalance from lockerparameter l,GLPL g where g.acno = l.GlAccountNumber "

            rs1 = OpenDataTable(strSQL, "", True)
            If rs1 IsNot Nothing AndAlso rs1.Rows.Count > 0 Then
                ' Concatenating with "" turns a DBNull balance into an empty string, which Val
                ' reads as 0. Val yields a Double that is then stored as Decimal.
                pClearBal = Val(rs1.Rows(0)("ClearBalance") & "")
            Else
                pClearBal = 0
            End If

            If pTotal <> pClearBal Then
                mMsg = "Locker Rent Appropriation total " & pTotal.ToString("0.00") &
                            " and Clear Balance " & pClearBal.ToString("0.00") &
                             " Of Locker GL A/c Number "
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTotalAppropriationAmtDiff", gModuleName, True)
        Finally
            If rs IsNot Nothing Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If

            If rs1 IsNot Nothing Then
                rs1.Clear()
                rs1.Dispose()
                rs1 = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns every column of lockers with a non-zero appropriation amount and status other than 9
    ''' whose RefAcNo belongs to an Accounts row with status other than 9, ordered by branch code.
    ''' This matches the filter summed in CheckTotalAppropriationAmtDiff except for the added
    ''' RefAcNo condition.
    ''' </summary>
    Public Function GetListOfLockerForAppropriationRev() As DataTable
        Try
            Dim strSQL As String

            strSQL = " select * from lockeraccount where " &
                     "appropriationamount <> 0 and status <> 9 and refacno in(select acno from accounts where status <> 9) order by branchcode "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfLockerForAppropriationRev", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns rent-history rows for one branch and locker type whose trndate is on or after
    ''' pLockerDueDate. Both sides of the type comparison are upper-cased. No ordering is applied.
    ''' </summary>
    Public Function GetNewRentDiff(ByVal pLockertype As String, ByVal pLockerDueDate As Date, ByVal pBrCode As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = " select * from dbo.LockerRentHistory where trndate >='" & GetDateStringForSQL(pLockerDueDate, False) &
                     "' and Upper(lockertype) = '" & pLockertype.ToUpper.Replace("'", "''") &
                     "' and BranchCode = " & pBrCode
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewRentDiff", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' When no LockerType is passed it stays NullChar, and every history row is returned. When a
    ''' type is given, only rows of that type dated strictly after dueDate are kept; a dueDate left
    ''' at its default is the minimum Date value. Unlike GetNewRentDiff, there is no branch filter
    ''' and the comparison is &gt; rather than &gt;=. Results are always in TrnDate order.
    ''' </summary>
    Public Function GetLockerRentHistory(Optional ByVal LockerType As Char = Nothing, Optional ByVal dueDate As Date = Nothing) As DataTable
        Dim strSQL As String = ""
        Try

            strSQL = "select Auto,LockerType,TrnDate,OldLockerRent,NewLockerRent from lockerRentHistory "

            If LockerType <> ControlChars.NullChar Then strSQL = strSQL & " where Upper(LockerType)='" & LockerType.ToString.ToUpper.Replace("'", "''") & "' and trndate > '" & GetDateStringForSQL(dueDate, False) & "'"
            strSQL = strSQL & " Order by TrnDate "
            Return OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerRentHistory", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists lockers at one branch with a freeze or unfreeze awaiting authorisation. The left join
    ''' keeps lockers with no Accounts row, and their null status counts as 0, so they pass the
    ''' &lt;&gt; 9 test. An iFreezeUnFreeze of 1 selects status 7 with FreezeAutho 0. Any other
    ''' value selects status 1 with FreezeAutho 1 and UNFreezeAutho 0.
    ''' </summary>
    Public Function GetLockerFreezeUnFreezeUnAuthoRecord(ByVal iFreezeUnFreeze As Int16, ByVal iBranchCode As Int32) As DataTable
        Dim strSQL As String = ""
        Try
            strSQL = " Select LA.AcNo, LA.LockerNumber, LA.LockerType, A.Name As AccountName " &
            " From LockerAccount LA " &
            " Left Outer Join Accounts A On LA.AcNo = A.AcNo " &
            " Where " & GetIsNullForSQL() & "(A.Status,0) <> 9 And LA.BranchCode = " & iBranchCode
            If iFreezeUnFreeze = 1 Then 'If Payment Stoping Marking
                strSQL = strSQL & " And " & GetIsNullForSQL() & "(LA.Status, 0) = 7 And " &
                GetIsNullForSQL() & "(LA.FreezeAutho, 0) = 0 "
            Else 'If Payment stoping Un-Mark
                strSQL = strSQL & " And " & GetIsNullForSQL() & "(LA.Status, 0) = 1 And " &
                GetIsNullForSQL() & "(LA.FreezeAutho, 0) = 1 And " & GetIsNullForSQL() & "(LA.UNFreezeAutho, 0) = 0 "
            End If
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerRentHistory", gModuleName, True)
        End Try
    End Function

#Region "LOCKER OPERATION STOPPING : NCR Adding 'LockerOprStopHistory' to Maintain Operation Stopping Entries"
    ''' <summary>
    ''' A pMark_UnMark of 1 inserts a new history row holding the marking operator, working date,
    ''' server time and reason; on Oracle the Auto key comes from SEQ_LockerOprStopHistory. A
    ''' pMark_UnMark of 2 fills the unmark columns on the account's rows that are still open,
    ''' meaning StopUnMarkedDate is null.
    ''' </summary>
    Public Function InsertLockerOprStopHistory(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pWorkingDate As DateTime,
                                              ByVal pOpr As Integer, ByVal pMark_UnMark As Int16, ByVal pReason As String) As Boolean
        Dim strSQL As New Text.StringBuilder
        Try
            If pMark_UnMark = 1 Then
                strSQL.Append("Insert Into LockerOprStopHistory ( ")
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then strSQL.Append("Auto,")
                strSQL.Append(" BranchCode,AcNo,StopMarkedBy,StopMarkedDate,StopMarkedTime,MarkReason ")
                strSQL.Append(" ) Values ( ")
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then strSQL.Append("SEQ_LockerOprStopHistory.NextVal,")
                ' The date column receives the working date as a quoted string, while the time
                ' column receives the database server's current time. A reason of Nothing becomes
                ' an empty string through & "", and it is then trimmed and quote-doubled.
                strSQL.Append("" & pBranchCode & "," & pAcNo & "," & pOpr & ",'" & GetDateStringForSQL(pWorkingDate, False) & "'," &
                              "" & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & ",'" & (pReason & "").Trim.Replace("'", "''") & "')")

            ElseIf pMark_UnMark = 2 Then
                ' pBranchCode is not part of this WHERE clause, so open rows for the account are
                ' closed regardless of branch.
                strSQL.Append("Update LockerOprStopHistory set StopUnMarkedBy=" & pOpr & ",StopUnMarkedDate='" & GetDateStringForSQL(pWorkingDate, False) & "'," &
                    "StopUnMarkedTime=" & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & ",UnMarkReason='" & (pReason & "").Trim.Replace("'", "''") & "'" &
                    " where StopUnMarkedDate is null and AcNo=" & pAcNo)
            End If
            ExecuteQuery(strSQL.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertLockerOprStopHistory", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Remove(0, strSQL.Length)
                strSQL.Length = 0
            End If
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns at most one row: the account's open stop entry with the highest Auto. Oracle needs
    ''' the ordered subquery before rownum &lt; 2 because rownum is assigned before ORDER BY is
    ''' applied; other databases use TOP 1.
    ''' </summary>
    Public Function GetLockerOprStopReason(ByVal pAcNo As Long) As DataTable
        Dim strSQL As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = " select * from (select * from LockerOprStopHistory  where AcNo=" & pAcNo & " and StopUnMarkedDate is null order by Auto desc) where rownum < 2 "
            Else
                strSQL = " select top 1 * from LockerOprStopHistory  where AcNo=" & pAcNo & " and StopUnMarkedDate is null order by Auto desc "
            End If
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerOprStopReason", gModuleName, True)
        End Try

    End Function
#End Region

#Region "LOCKER DUEDATE UPDATION"
    ''' <summary>
    ''' Follows the locker's RefAcNo to interest-payment instructions that pay into it (status not
    ''' 9, IntMat 0), then to the matching deposit (status not 9) and its account name. Because the
    ''' joins are inner joins, a locker with no such instruction gives an empty table, and several
    ''' deposits give several rows.
    ''' </summary>
    Public Function GetInterestPayDepositDetails(ByVal pAcNo As Long) As DataTable
        Try
            Return OpenDataTable("select d.Acno,d.DepositNumber,DepAc.Name as DepositAcName,d.maturityamount,d.maturitydate " &
                                 " from lockeraccount l " &
                                 " inner join interestpaymentdetail i on l.RefAcNo=i.PayToAcno and " & GetIsNullForSQL() & "(i.Status,0)<>9 and " & GetIsNullForSQL() & "(i.IntMat,0)=0 " &
                                 " inner join DepositMaster d on i.Acno=d.Acno and i.DepositNumber=d.DepositNumber and " & GetIsNullForSQL() & "(d.Status,0)<>9 " &
                                 " inner join accounts DepAc on d.Acno=Depac.acno " &
                                 " where l.acno=" & pAcNo, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestPayDepositDetails", gModuleName, True)
        End Try
    End Function
    Public Function InsertIntoLockerDueDateUpdation(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDueDate As Date, ByVal pOpr As Integer) As Boolean
        Dim strSQL As New Text.StringBuilder
        Try
            strSQL.Append("Insert Into LockerDueDateUpdation ( ")
            strSQL.Append(" BranchCode,AcNo,DueDate,EnteredBy,EntryDate) Values (")
            ' Writes one log row with the new due date and the entering operator. EntryDate comes
            ' from the database's getdate(), and no Auto value is supplied.
            strSQL.Append("" & pBranchCode & "," & pAcNo & ",'" & GetDateStringForSQL(pDueDate, False) & "'," & pOpr & ",getdate())")
            ExecuteQuery(strSQL.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoLockerDueDateUpdation", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Remove(0, strSQL.Length)
                strSQL.Length = 0
            End If
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets rentduedate and operator on locker rows for the branch and account. It writes the
    ''' locker table, not LockerAccount, and it writes no log row; InsertIntoLockerDueDateUpdation
    ''' is a separate call.
    ''' </summary>
    Public Function UpdateLockerDueDate(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDueDate As Date, ByVal pOpr As Integer) As Boolean
        Dim strSQL As New Text.StringBuilder
        Try
            strSQL.Append("update locker set rentduedate='" & GetDateStringForSQL(pDueDate, False) & "',operator=" & pOpr)
            strSQL.Append(" where BranchCode=" & pBranchCode & " and AcNo=" & pAcNo)
            ExecuteQuery(strSQL.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerDueDate", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Remove(0, strSQL.Length)
                strSQL.Length = 0
            End If
            strSQL = Nothing
        End Try
    End Function

#End Region

End Class
