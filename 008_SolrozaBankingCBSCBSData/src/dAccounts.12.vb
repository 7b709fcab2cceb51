' Runs account queries and updates against an Oracle or a non-Oracle database, building SQL text
' per call and sending it through the inherited OpenDataTable, ExecuteScalar and ExecuteQuery
' helpers. Several methods pick nvl or isnull (or GetIsNullForSQL) by DBType so that null columns
' read back as zero or empty. The customer-level updates work over every account of a customer:
' dead-customer marking writes remarks, then status history, then the new status. Risk updates
' raise or recompute a customer's risk category from linked accounts. Every failure is rethrown
' wrapped by LANVOVEXError together with the method name.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient

''' <summary>
''' This class will perform  all the functions related to the Accounts
''' </summary>
Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Lists a customer's accounts whose authorised flag is non-zero, with their status columns; a
    ''' customer with no such accounts gives an empty table.
    ''' </summary>
    Public Function GetUnAuthorisedAccounts(ByVal custNo As Integer) As DataTable
        Try
            Return OpenDataTable("select AcNo,ProcessOver,Status from Accounts where Customernumber=" & custNo & " and authorised <> 0 ", "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedAccounts", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fills the ByRef outputs from the account row and returns True, or returns False with no
    ''' outputs touched when the account number has no row. Base-type-specific outputs are set only
    ''' for their base type, so the caller's values for the others are left unchanged.
    ''' </summary>
    Public Function GetAcDetailsForFDInt(ByVal dblAcno As Double, ByRef bytBasetype As Byte, _
                                    ByRef bytStatus As Byte, ByVal bytDepStatus As Byte, _
                                    ByRef bytGLAcNature As Byte, ByRef strSchemeNature As String) As Boolean
        Dim rsTemp As DataTable

        Try
            Dim strSQL As String
            Dim intActype As Integer
            Dim objTemp As Object

            ' Both dialects read the same three columns, and nulls come back as 0, so the Byte and
            ' Integer assignments below never receive DBNull.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = "select nvl(status,0) as status,nvl(basetype,0) as basetype " _
                            & ",nvl(actype,0) as actype from accounts " _
                            & "where acno =" & dblAcno
            Else
                strSQL = "select isnull(status,0) as status,isnull(basetype,0) as basetype,isnull(actype,0) as actype from accounts " _
                            & "where acno =" & dblAcno
            End If
            rsTemp = OpenDataTable(strSQL, "", True)

            ' An unknown account number stops here before any Rows(0) access, and the Finally
            ' block still releases the table.
            If rsTemp.Rows.Count = 0 Then
                GetAcDetailsForFDInt = False
                Exit Function
            End If
            bytBasetype = rsTemp.Rows(0)("BaseType")
            bytStatus = rsTemp.Rows(0)("Status")

            intActype = rsTemp.Rows(0)("Actype")
            ' For base type 6 the status of deposit number 1 is read from depositmaster, and the
            ' scheme nature is looked up by the account's actype in accounttype.
            If bytBasetype = 6 Then
                'added on 14/07/2005 for fd scheme nature
                'to get the depositmaster status
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = "select nvl(status,0) as status from depositmaster " _
                                & "where acno =" & dblAcno & " and DepositNumber=1"
                Else
                    strSQL = "select isnull(status,0) as status from depositmaster " _
                                & "where acno =" & dblAcno & " and DepositNumber=1"
                End If
                ' An empty result (Nothing) is treated as status 0; a non-empty value is narrowed
                ' with CByte, so it must fit in 0 to 255.
                objTemp = ExecuteScalar(strSQL, True)
                If IsNothing(objTemp) Then
                    bytDepStatus = 0
                Else
                    bytDepStatus = CByte(objTemp)
                End If
                '-------------------------------------------------------------------

                'added on 28/07/2005
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = "select nvl(SchemeNature,'') as SchemeNature from accounttype " _
                                & "where code =" & intActype
                Else
                    strSQL = "select isnull(SchemeNature,'') as SchemeNature from accounttype " _
                                & "where code =" & intActype
                End If
                objTemp = ExecuteScalar(strSQL, True)
                ' A Nothing or null result leaves the scheme nature as an empty string.
                If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then
                    strSchemeNature = ""
                Else
                    strSchemeNature = CStr(objTemp)
                End If
                '--------------------
            End If

            ' For base type 1 the GL account nature is read from GLPL; as with the deposit status,
            ' a missing row gives 0.
            If bytBasetype = 1 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = "select nvl(accountnature,0) as accountnature " _
                                & "from GLPL where acno =" & dblAcno
                Else
                    strSQL = "select isnull(accountnature,0) as accountnature " _
                                & "from GLPL where acno =" & dblAcno
                End If
                objTemp = ExecuteScalar(strSQL, True)
                If IsNothing(objTemp) Then
                    bytGLAcNature = 0
                Else
                    bytGLAcNature = CByte(objTemp)
                End If

            End If
            GetAcDetailsForFDInt = True

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcDetailsForFDInt", gModuleName, True)
        Finally
            ' Clearing and disposing the table runs on success, on the early False return and on
            ' error alike.
            If Not IsNothing(rsTemp) Then
                rsTemp.Clear()
                rsTemp.Dispose()
            End If
            rsTemp = Nothing
        End Try
    End Function
    '
    'Function          : GetRangeOfRecordsForInterbranchTrn 
    'Parameters        : pAcType = 0, pBrCode = 0, pAcno = 0
    'Return Value      : Datatable 
    'Description       : Get All the Records based on parameters given and store in datatable
    '
    '******************************************************************
    Public Function GetRangeOfRecordsForInterbranchTrn(Optional ByVal pAcType As Integer = 0, Optional ByVal pBrCode As Integer = 0, Optional ByVal pAcno As Double = 0) As DataTable
        ' Each optional filter is added only when its argument is greater than zero. For example
        ' pAcType=0, pBrCode=12, pAcno=0 adds just "and d.TransactionCode = 12", so every
        ' qualifying account for that code is returned.
        Try
            Dim strSQL As String = "select distinct a.acno,a.name,a.openingdate, d.TransactionCode, am.* from dailytransactions d,accounts a ,accountmaster am "
            strSQL += "Where  d.TransactionCode <> d.branchcode "
            ' Rows are kept only when the transaction code differs from the branch code and the
            ' first four characters of the account number are not 9999. Rows must also have crdr 3
            ' or 6, status 0, authorised 1, type below 26, and fritransindicator (null counted as
            ' 0) below 2.
            strSQL += "And Left(d.AcNo, 4) <> 9999  and d.acno=a.acno and a.acno =am.acno and d.crdr in (3,6) and d.status = 0 and d.authorised = 1 and d.type < 26 and  isnull(d.fritransindicator,0) < 2 "
            If pAcType > 0 Then
                strSQL += " and a.actype = " & pAcType
            End If
            If pBrCode > 0 Then
                strSQL += " and d.TransactionCode = " & pBrCode
            End If
            If pAcno > 0 Then
                strSQL += " and a.acno = " & pAcno
            End If
            ' distinct removes repeats caused by an account having several matching daily
            ' transactions, and the result is ordered by account number.
            strSQL += "   order by a.acno"
            GetRangeOfRecordsForInterbranchTrn = OpenDataTable(strSQL.ToString, TableName, True)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecordsForInterbranchTrn", gModuleName, True)
        Finally

        End Try
    End Function

    Public Function IsHoInterBranchAccount(ByVal pAcNo As Long) As Boolean
        '**************************************************************
        'Purpose    : Check is Ho Inter branch Account
        'Date       : 20/oct/2008
        'Parameters : pAcNo - 
        'Returns    : True\False
        '**************************************************************
        Try
            Dim strSQL As String
            ' Counts BranchHOAccounts rows naming this account as an HO account; any count above
            ' zero makes it an HO inter-branch account.
            strSQL = "SELECT count(BranchCode) FROM BranchHOAccounts " & _
                     "  where HOAccountNumber = " & pAcNo & ""
            If ExecuteScalar(strSQL, True) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsHoInterBranchAccount", gModuleName, True)
        End Try
    End Function
    Public Function GetInterBrHOGLAcNo(ByVal pAcNo As Long, ByVal pBranchCode As Integer) As Long
        '**************************************************************
        'Purpose    : Get Interbranch Account
        'Date        : 10/Oct/2006
        'Parameters : pAcNo - 
        'Returns    : HO account number
        '**************************************************************
        Dim obj As Object
        Dim strSQL As String
 
        Try
            ' Picks the HO account of the given branch whose currency equals the currency of
            ' pAcNo, by joining BranchHOAccounts to accounts on the HO account number.
            strSQL = "SELECT " & GetIsNullForSQL() & "(HOAccountNumber,0) as HOAccountNumber " _
                     & " FROM BranchHOAccounts h " _
                     & " inner join accounts a on a.Acno = h.HOAccountNumber "
            strSQL += " where h.BranchCode = " & pBranchCode & _
                      "  and a.CurrencyCode =  (Select currencycode from Accounts where Acno =" & pAcNo & ")"

            obj = ExecuteScalar(strSQL, True)
            ' When the query yields no value the method returns 0, which callers can treat as "no
            ' HO account for this branch and currency".
            If Not obj Is Nothing Then GetInterBrHOGLAcNo = CLng(obj) Else GetInterBrHOGLAcNo = 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrHOGLAcNo", gModuleName, True)
        End Try
    End Function

    Public Function IsAccountExists(ByVal pAcNo As Double) As Boolean
        '**************************************************************
        'Purpose    : Check is Account exists
        'Date        : 10/Oct/2006
        'Parameters : pAcNo - 
        'Returns    : True\False
        '**************************************************************
        Try
            Dim strSQL As String
            ' Rows with status 9 do not count. The result is True only when the returned account
            ' number compares greater than zero.
            strSQL = "SELECT acno FROM accounts " & _
                     "  where acno = " & pAcNo & " and status <> 9 "
            If ExecuteScalar(strSQL, True) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAccountExists", gModuleName, True)
        End Try
    End Function
    'Function          : IsCustomerhaveLoanAdvAc
    'Parameters        : Customer no
    'Return Value      : boolean value 
    'Description       : Checks whether the customer has a loan or advance account
    'Notes             : added on 04/09/2005

    '******************************************************************
    Public Function IsCustomerhaveLoanAdvAc(ByVal dblCustno As Double) As Boolean 'added on 04/09/2005

        Dim objTemp As Object
        Try
            Dim strSQL As String
            ' Counts accounts of the customer with base type 4 or 5, authorised equal to 0 and
            ' status other than 9.
            strSQL = "select  count(*) from accounts where customernumber =" & dblCustno _
                        & " and authorised=0 and basetype in(4,5) and status <> 9 "
            objTemp = ExecuteScalar(strSQL, True)
            ' A missing or null count is forced to 0, so the CInt below never sees Nothing or
            ' DBNull.
            If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then objTemp = 0
            If CInt(objTemp) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsCustomerhavaodac", gModuleName, True)
        Finally
            objTemp = Nothing
        End Try
    End Function
    'Function          : UpdateDailydeposit
    'Parameters        : Account Number
    'Return Value      : boolean
    'Description       : Update the Depositmaster status 
    '
    '******************************************************************
    Public Function UpdateDailydeposit(ByVal pAcno As Double) As Boolean
        Try

            ' Sets status 9 on every depositmaster row of the account, whatever the deposit
            ' number. The method returns True whenever the update does not throw.
            ExecuteQuery("update Depositmaster set status=9 where acno=" & pAcno, True, 180)
            UpdateDailydeposit = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateDailydeposit", gModuleName, True)
        End Try
    End Function

    Public Function IsAccountAccessAloweForUser(ByVal dblAcno As Double, ByVal intUserId As Integer) As Boolean
        Dim objTemp As Object
        Try
            Dim strSQL As String
            ' Access is open by default: an account with no AccountAccessNotAllowed rows returns
            ' True for every user.
            strSQL = "select count(*) from AccountAccessNotAllowed where acno = " & dblAcno
            objTemp = ExecuteScalar(strSQL, True)
            If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then objTemp = 0

            ' For an account listed as restricted, only users with a matching
            ' AccountAccessForUsers row get True. For example, account 1001 restricted and user 5
            ' listed gives True, while user 6 unlisted gives False.
            If CInt(objTemp) > 0 Then
                strSQL = "select  count(*) from AccountAccessForUsers where acno =" & dblAcno & " and Userid = " & intUserId
                objTemp = ExecuteScalar(strSQL, True)
                If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then
                    Return True
                End If
                If CInt(objTemp) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsAccountAccessAloweForUser", gModuleName, True)
        Finally
            objTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Marks every live account of a customer (status not 8 or 9) with status 7 in three steps. It
    ''' adds a "Customer is Marked as Dead." remark per account or deposit, records each status
    ''' change in AccountStatusChangeHistory, then updates Accounts.
    ''' </summary>
    Public Function UpdateAccountStatusAddRemarks(ByVal pCustno As Integer, ByVal pEntryOpr As Integer, ByVal pSpr As Integer) As Boolean
        Dim rsAcno As DataTable
        Dim rsReminders As DataTable
        Dim drRow As DataRow
        Dim dvTrans As DataView
        Dim objREmarks As dRemarks
        Dim strSQL As String
        Dim dateBankDateWork As Date = getBankWorkingDate()

        Try

            ' Accounts other than base type 6 give one row each with DepositNumber 0. Base type 6
            ' accounts give one row per depositmaster deposit not in status 9, so each deposit
            ' gets its own remark.
            strSQL = "select AcNo,0 as DepositNumber, BranchCode from accounts where Customernumber=" _
                                & pCustno & " and basetype<>6 and status not in (8,9)" _
                                & " union all " _
                                & " select d.AcNo,d.DepositNumber,d.BranchCode from depositmaster d, Accounts a" _
                                & " where a.Customernumber=" & pCustno & " and d.acno=a.acno and d.status <> 9 " _
                                & " and a.basetype=6 and a.status not in (8,9)"
            rsAcno = OpenDataTable(strSQL, "", True)
            ' With no live accounts the method returns True at once, so no remarks, history rows
            ' or status changes are written.
            If rsAcno Is Nothing OrElse rsAcno.Rows.Count = 0 Then
                Return True
            End If
            objREmarks = New dRemarks
            ' GetRecord with -1, -1 is used here only to get a table with the Remarks layout; new
            ' rows are appended to it and saved in one InsertUpdateRecord call.
            rsReminders = objREmarks.GetRecord(-1, -1, Nothing)
            dvTrans = rsAcno.DefaultView
            ' Sorting by BranchCode makes the remark rows be added grouped by branch.
            dvTrans.Sort = "BranchCode"
            For Each drTrnsView As DataRowView In dvTrans
                drRow = rsReminders.NewRow
                drRow("BranchCode") = drTrnsView("BranchCode")
                drRow("AcNo") = drTrnsView("AcNo")
                drRow("DepositNumber") = drTrnsView("DepositNumber")
                drRow("Remarks") = "Customer is Marked as Dead."
                drRow("type") = Enums.EnumClass.RemarkTypesEnum.CustomerDead
                drRow("Status") = 0
                rsReminders.Rows.Add(drRow)
            Next
            objREmarks.InsertUpdateRecord(rsReminders)

            ' On Oracle the AutoNo key comes from SEQ_AccountStatusChangeHistory.NextVal; the
            ' other branch leaves AutoNo out of the column list.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = "Insert into AccountStatusChangeHistory (AutoNo,AcNo,OldStatus,NewStatus,EntryDate," _
                            & "EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " _
                            & " Select SEQ_AccountStatusChangeHistory.NextVal,AcNo,"
            Else
                strSQL = "Insert into AccountStatusChangeHistory (AcNo,OldStatus,NewStatus,EntryDate," _
                            & "EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " _
                            & " Select AcNo,"
            End If

            ' The history insert copies each account's current status as OldStatus with 7 as
            ' NewStatus. It must run before the Accounts update below, or the old status would
            ' already read 7.
            strSQL = strSQL & "status," & 7 & ","
            ' EntryDate is the bank working date read at method start, while EntryTime is the
            ' server's current time; EntryNode is fixed at 0.
            strSQL = strSQL & "'" & GetDateStringForSQL(dateBankDateWork, False) & "'," & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "," & pEntryOpr _
                            & ",0," & dAccountFreez.AcStatusChangeType.CustomerDeath & "," & pSpr
            strSQL = strSQL & " from Accounts where customernumber=" & pCustno & " and Status not in (8,9)"
            ExecuteQuery(strSQL, True, 180)
            ' Uses the same customer and status filter as the history insert, so exactly the
            ' accounts just logged are changed.
            strSQL = "Update Accounts set Status = " & 7 & " where CustomerNumber = " & pCustno _
                        & " and Status not in (8,9)"
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountStatusAddRemarks", gModuleName, True)
        Finally
            If rsAcno IsNot Nothing Then
                rsAcno.Rows.Clear()
                rsAcno.Clear()
                rsAcno.Dispose()
                rsAcno = Nothing
            End If
            If rsReminders IsNot Nothing Then
                rsReminders.Rows.Clear()
                rsReminders.Clear()
                rsReminders.Dispose()
                rsReminders = Nothing
            End If
            objREmarks = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Updates the risk category from Account master module
    ''' </summary>
    ''' <param name="pCustNo"></param>
    ''' <param name="pAcNo"></param>
    ''' <param name="pBranchCode"></param>
    ''' <param name="pWorkingDate"></param>
    ''' <param name="pOpr"></param>
    ''' <param name="pSpr"></param>
    ''' <param name="pEntryNode"></param>
    Public Function UpdateCustomerRiskCategory(ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pSpr As Integer, ByVal pEntryNode As Integer) As Boolean
        ' Raises the customer's risk category to the highest category among the customers joined
        ' to the account, and never lowers it. Each raise is logged in ChangeHistory when the
        ' table and field codes are known.
        Dim objAcTypemax As Object
        Dim objMaxAmount As Object
        Dim objTemp As Object
        Try
            ' Takes the maximum risk category over the account's jointnames holders, skipping
            ' joint rows and customers with status 9 (null status counts as active).
            objAcTypemax = ExecuteScalar("Select Max(c.riskcategory)  from Accounts a, jointnames j, customer c " _
                        & " where a.acno=" & pAcNo & " and a.acno=j.acno and j.custno=c.code " _
                        & " and (J.status is null or J.status<>9) and (c.status is null or c.status<>9) ", True)
            ' A null, missing or zero maximum means there is nothing to raise to, so the method
            ' returns True without changes.
            If IsDBNull(objAcTypemax) = False Then
                If IsNothing(objAcTypemax) OrElse objAcTypemax = 0 Then
                    Return True
                End If
            Else
                Return True
            End If
            objMaxAmount = ExecuteScalar("Select riskcategory from customer where Code=" & pCustNo, True)
            If IsDBNull(objMaxAmount) OrElse IsNothing(objMaxAmount) Then objMaxAmount = 0
            ' The customer's own category, with null read as 0, is compared with the maximum. For
            ' example current 1 and maximum 3 updates the customer to 3, while current 3 and
            ' maximum 2 leaves it untouched.
            If objMaxAmount < objAcTypemax Then
                ExecuteQuery("Update Customer set riskcategory=" & objAcTypemax & " where Code=" & pCustNo, True, 180)
                'Update change history for GI 
                Dim dChangeHistory As New dChangeHistory
                Dim pTableCode As Short
                Dim pFieldCode As Integer
                Dim strOldRisk As String
                Dim strNewRisk As String
                ' Categories map to text as 0 to empty, 1 to Low, 2 to Medium and anything higher
                ' to High. So the 1 to 3 example is logged as "Old Risk : Low" and "New Risk :
                ' High".
                strOldRisk = IIf(objMaxAmount = 0, "", IIf(objMaxAmount = 1, "Low", IIf(objMaxAmount = 2, "Medium", "High")))
                strNewRisk = IIf(objAcTypemax = 0, "", IIf(objAcTypemax = 1, "Low", IIf(objAcTypemax = 2, "Medium", "High")))
                pTableCode = dChangeHistory.GetTableCode("Customer")
                pFieldCode = dChangeHistory.GetFieldCode("Customer", "riskcategory")
                ' The history row is written only when both codes resolve above zero; otherwise
                ' the customer update still stands with no history.
                If pTableCode > 0 And pFieldCode > 0 Then
                    Dim dRunningNumbers As New dRunningNumbers
                    Dim strSQL As String
                    Dim BatchId As Integer
                    ' A fresh batch id is taken from the running numbers for each logged change.
                    BatchId = dRunningNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchId)
                    ' The row stores the customer number in Acno and FirstCode with DepositNumber
                    ' 0, dates it with pWorkingDate and writes it already authorised (1).
                    strSQL = "insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, " _
                                & "OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, " _
                                & "Authorised, FirstCode,  SecondCode, Node) " _
                                & " Values (" & pBranchCode & ", " & BatchId & ", " & pTableCode _
                                & ", " & pFieldCode & ", '" & objMaxAmount & "', 'Old Risk : " & strOldRisk & "', '" & objAcTypemax _
                                & "' , 'New Risk : " & strNewRisk & "' , " & pCustNo & ", 0, '" _
                                & GetDateStringForSQL(pWorkingDate, False) & "', " & pOpr & ", " & pSpr _
                                & ", 1, " & pCustNo & ",0 , " & pEntryNode & ")"
                    ExecuteQuery(strSQL, True, 180)
                End If

            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerRiskCategory", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Updates the risk category from customer module
    ''' </summary>
    ''' <param name="pAcNo"></param>
    ''' <param name="pCustNo"></param>
    Public Function UpdateCustomerRiskCategory(ByVal pAcNo As Long, ByVal pCustNo As Integer) As Boolean
        ' Recomputes the customer's risk category as the larger of the highest debit and highest
        ' credit categories over the selected AccountMaster rows. Unlike the other overload, this
        ' can lower the value as well as raise it.
        Dim rsCustomer As DataTable
        Dim objMaxDebitRisk As Object
        Dim objMaxCreditRisk As Object
        Dim strSQL As String
        Try
            ' Selects AccountMaster rows for the customer's own accounts, plus accounts whose
            ' customer number is a joint holder (status not 9) of pAcNo.
            strSQL = "select a.Acno,a.CustomerNumber, am.RiskCategory,am.RiskCategoryCr from AccountMaster am, accounts a " _
                     & " where a.Acno=am.Acno and am.acno in " _
                     & " (select Acno from accounts a1 where a1.CustomerNumber=" & pCustNo _
                     & " union all " _
                     & " select a2.Acno from jointnames j2, Accounts a2 where " _
                     & " j2.CustNo=a2.CustomerNumber and j2.acno=" & pAcNo & " and j2.Status<>9)"
            rsCustomer = OpenDataTable(strSQL, "", True)
            ' With no matching rows the customer is left unchanged and True is still returned.
            If rsCustomer.Rows.Count > 0 Then
                objMaxDebitRisk = rsCustomer.Compute("MAX(RiskCategory)", "")
                objMaxCreditRisk = rsCustomer.Compute("MAX(RiskCategoryCr)", "")
                ' Appending "" and applying Val turns a null maximum into 0. For example debit
                ' maximum 2 and credit maximum 3 stores 3; equal values take the debit branch,
                ' which gives the same number.
                If Val(objMaxCreditRisk & "") > Val(objMaxDebitRisk & "") Then
                    strSQL = "Update Customer set riskcategory=" _
                                & Val(objMaxCreditRisk & "") & " where Code=" & pCustNo

                Else
                    strSQL = "Update Customer set riskcategory=" _
                                & Val(objMaxDebitRisk & "") & " where Code=" & pCustNo
                End If

                ExecuteQuery(strSQL, True, 180)
            End If

            UpdateCustomerRiskCategory = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerRiskCategory", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Get the acno datatable for Cash Reserve Ratio process
    ''' </summary>
    Public Function GetAcnoListForCRR() As DataTable
        Dim strSQL As String
        Try
            'Get SB and CA Aconts from Accounts Salary accounts
            strSQL = "Select A.Acno, A.Name, A.CurrencyCode, B.Clearbalance, case when " & GetIsNullForSQL() & "(CRRAcno.Acno,0) = 0 then 0 else 1 end as Selected " &
                     "From Accounts A Left Outer Join CRRAcno on CRRAcno.Acno = A.Acno, GLPL B where A.Acno = B.Acno and " & GetIsNullForSQL() & "(A.status,0) <> 9 And A.Actype = 1 " &
                     "order by A.Acno"
            GetAcnoListForCRR = OpenDataTable(strSQL, "", True)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetAcnoListForCRR", gModuleName, True)
        End Try

    End Function

End Class
