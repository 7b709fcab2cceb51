' Keeps forward interest cheques in the ForwardIntChq table; each row is identified by Auto and
' tied to an account number, a deposit number, a cheque date and an amount. The queries treat a
' row as unauthorised while IsIssueAuthorised is null or any value other than 1 or 9. The
' GetUnAuthorised methods summarise or list such rows. PassInBulk and PassInIndividual then set
' the flag to 1 for a pass or 9 for a reject, and record the supervisor. Passed cheques without a
' cheque number are listed as unprinted by GetUnPrintedListForFwdChq until MarakAsPrintedCheque
' writes a print date, optionally with a cheque number. SQL is built as text and run through the
' inherited OpenDataTable or ExecuteQuery, and each method rethrows failures wrapped by
' LANVOVEXError.
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Public Class dForwardIntChq
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dForwardIntChq"
    Protected Const TableName As String = "ForwardIntChq"

    ''' <summary>
    ''' Loads the ForwardIntChq row with the given Auto, or runs sQuery as given when it is
    ''' non-blank.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Query As String
            If sQuery.Trim = "" Then
                Query = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            Else
                Query = sQuery
            End If
            Return Me.OpenDataTable(Query, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Saves every pending change in dt through UpdateDataTable. Unlike the forward-booking save,
    ''' it fills in no Auto or other column, so rows are written exactly as the caller prepared
    ''' them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the cheques of one account and deposit. When pFwdSinceDate is Nothing or DBNull, every
    ''' cheque is returned. Otherwise only cheques dated on or after that date are returned: a
    ''' cheque dated exactly on the since date is kept, and one dated the day before is dropped.
    ''' </summary>
    Public Function GetListForAcNoDate(ByVal pAcno As Double, ByVal pDepositNo As Int16, Optional ByVal pFwdSinceDate As Object = Nothing) As DataTable
        Try
            Dim dt As New DataTable, Query As String = " Select chequeno,chequedate,chequeamount,acno,depositno,auto " & _
                                                       "from forwardintchq " & _
                                                       " where AcNo = " & pAcno & " and " & _
                                                       "DepositNo =  " & pDepositNo
            If IsNothing(pFwdSinceDate) OrElse IsDBNull(pFwdSinceDate) Then
                'No Extra  Condition 
            Else
                'IF Fwd Date <> Nothing then there is a From Date  Condition 
                Query = Query & " and chequedate >= '" & _
                GetDateStringForSQL(CType(pFwdSinceDate, Date), False) & "' "
            End If
            dt = Me.OpenDataTable(Query, dt, TableName, True)
            GetListForAcNoDate = dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcNoDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Takes the next Auto for the forwardintchq table from the inherited GetNextAutoNo.
    ''' </summary>
    Public Function GetNextAutoForFwdIntChq() As Integer
        Try
            GetNextAutoForFwdIntChq = Me.GetNextAutoNo("forwardintchq")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcNoDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Summarises unauthorised cheques per account, deposit and issuing operator, giving their
    ''' total amount and count. Unauthorised means IsIssueAuthorised is neither 1 (pass) nor 9
    ''' (reject). The separate IS NULL test is needed because SQL comparisons with NULL are never
    ''' true, so null rows would otherwise be left out. Rows issued by pSpr are excluded, and
    ''' because NULL &lt;&gt; pSpr is not true either, rows with no issue operator are excluded too.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pStartDt As Object, ByVal pEndDt As Date, ByVal pBranchId As Int32, ByVal pSpr As Int16) As DataTable
        Try
            Dim Query As String = "", dt As New DataTable
            ' The outer join keeps cheques whose operator code has no users row; their operator
            ' column is then null.
            Query = " Select  a.AcNo,a.DepositNo, sum(a.chequeAmount),count(a.chequedate),b.alphacode as operator " & _
                    " from forwardintchq a left outer join users b " & _
                    " on a.issueoperator = b.code where ( (a.IsIssueAuthorised <> 9  and a.IsIssueAuthorised <> 1) or " & _
                    "  a.IsIssueAuthorised is null) and a.issueoperator  <> " & pSpr & _
                    " group by a.acno, a.depositNo,b.alphacode "

            GetUnAuthorisedList = Me.OpenDataTable(Query, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcNoDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives the same summary as GetUnAuthorisedList, limited to cheque dates from pStartDt to
    ''' pEndDt inclusive, with the total and count named TotChequeAmt and NoCheques.
    ''' </summary>
    Public Function GetUnAuthorisedList1(ByVal pStartDt As Date, ByVal pEndDt As Date, _
                                  ByVal pBranchId As Int32, ByVal pSpr As Int32) As DataTable
        Try
            Dim dt As New DataTable, Query As String = ""
            Query = " Select  a.AcNo,a.DepositNo,  sum(a.chequeAmount) as TotChequeAmt," & _
                    "count(a.chequedate) as NoCheques,b.alphacode as operator " & _
                    " from forwardintchq a left outer join users b on " & _
                    " a.issueoperator = b.code  where ( (a.IsIssueAuthorised <> 9  and" & _
                     " a.IsIssueAuthorised <> 1) or  " & _
                        " a.IsIssueAuthorised is null  ) " & _
                        " and a.issueoperator  <> " & pSpr & _
                        " and a.chequedate between '" & _
                        GetDateStringForSQL(pStartDt, False) & "' and '" & _
                        GetDateStringForSQL(pEndDt, False) & _
                        "' group by a.acno, a.depositNo,b.alphacode "
            GetUnAuthorisedList1 = Me.OpenDataTable(Query, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcNoDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the individual unauthorised cheques of one account and deposit, with no operator
    ''' exclusion. The GROUP BY covers every selected column, so cheques that share both amount and
    ''' date merge: two cheques of 500 dated the same day come back as one row.
    ''' </summary>
    Public Function GetUnAuthoListForAcNoDepNo(ByVal pStartDt As Object, ByVal pEndDt As Object, _
                                            ByVal pAcno As Long, ByVal pDepositNo As Integer) As DataTable
        Dim dt As New DataTable, Query As String = ""
        Try
            Query = " Select  a.AcNo,a.DepositNo,a.chequeAmount,a.chequedate " & _
                    " from forwardintchq a left outer join users b  " & _
                        " on a.issueoperator = b.code  where ( (a.IsIssueAuthorised <> 9  and" & _
                        " a.IsIssueAuthorised <> 1) or " & _
                        " a.IsIssueAuthorised is null )  and a.Acno = " & pAcno & _
                        " and a.Depositno = " & pDepositNo & _
                        " group by a.acno, a.depositNo,a.chequeAmount,a.chequedate  "

            GetUnAuthoListForAcNoDepNo = Me.OpenDataTable(Query, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoListForAcNoDepNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Passes or rejects, in one UPDATE, every still-unauthorised cheque dated from pStartDt to
    ''' pEndDt across all accounts. Pass writes 1, any other pntPassReject value writes 9, and pSpr
    ''' is recorded as IssueSupervisor. Rows already at 1 or 9 fail the filter, so a later run never
    ''' overwrites an earlier decision. It returns True on success; a failure throws rather than
    ''' returning False.
    ''' </summary>
    Public Function PassInBulk(ByVal pSpr As Int16, ByVal pStartDt As Date, ByVal pEndDt As Date, _
                                ByVal pntPassReject As EnumClass.TransactionPassRejectEnum, ByVal pBranchId As Boolean) As Boolean
        Dim sbQuery As New StringBuilder
        Try
            If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                sbQuery.Append(" Update ForwardIntChq set IsIssueAuthorised = 1 ")
            Else
                sbQuery.Append(" Update ForwardIntChq set IsIssueAuthorised = 9 ")
            End If
            sbQuery.Append(" , IssueSupervisor = " & pSpr)
            sbQuery.Append(" where chequedate between '" & _
                                GetDateStringForSQL(pStartDt, False) & "' and '" & _
                                GetDateStringForSQL(pEndDt, False) & _
                                "'  and ((IsIssueAuthorised <> 9 and IsIssueAuthorised <> 1) or IsIssueAuthorised is null ) ")
            Me.ExecuteQuery(sbQuery.ToString(), True, 180)
            PassInBulk = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassInBulk", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same update as PassInBulk, narrowed to one account and deposit number, so that
    ''' deposit's cheques in the date range can be decided without touching any others.
    ''' </summary>
    Public Function PassInIndividual(ByVal pSpr As Int16, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pAcno As Double, _
                                      ByVal pDepositNo As Int32, ByVal pntPassReject As EnumClass.TransactionPassRejectEnum, ByVal pBranchId As Int16) As Boolean
        Dim sbQuery As StringBuilder
        Try
            sbQuery = New StringBuilder
            If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                sbQuery.Append(" Update ForwardIntChq set IsIssueAuthorised = 1 ")
            Else
                sbQuery.Append(" Update ForwardIntChq set IsIssueAuthorised = 9 ")
            End If
            sbQuery.Append(" , IssueSupervisor = " & pSpr)
            sbQuery.Append(" where chequedate between '" & _
                                GetDateStringForSQL(pStartDt, False) & "' and '" & _
                                GetDateStringForSQL(pEndDt, False) & _
                                "'  and ((IsIssueAuthorised <> 9 and IsIssueAuthorised <> 1) or IsIssueAuthorised is null ) and AcNo = " & _
                                pAcno & " and DepositNo = " & pDepositNo)
            Me.ExecuteQuery(sbQuery.ToString(), True, 180)
            PassInIndividual = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassInIndividual", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists passed cheques not yet printed, for accounts of type pAcType whose number and branch
    ''' fall in the given inclusive ranges. Not printed means the cheque number is null or 0 and the
    ''' print date is null or empty. MarakAsPrintedCheque uses the same conditions, so the rows
    ''' listed here are the rows it stamps.
    ''' </summary>
    Public Function GetUnPrintedListForFwdChq(ByVal pAcType As Int16, ByVal pFromBr As Int32, ByVal pToBr As Int32, ByVal pFromAcNo As Int64, ByVal pToAcNo As Int64) As DataTable
        Dim pdt As New DataTable, Query As String
        Try
            Query = " Select a.Acno,a.depositno, a.ChequeDate,a.ChequeAmount,b.name " & _
                        " from ForwardIntChq a , Accounts b " & _
                        " where a.acno = b.acno  and b.actype = " & pAcType & " and b.acno between " & _
                        pFromAcNo & " and " & pToAcNo & " and b.branchcode between " & _
                        pFromBr & " and " & pToBr & " and (ChequeNo is null or chequeno = 0) " & _
                        " and (PrintDate is null or printdate='')  and IsIssueAuthorised = 1"

            pdt = Me.OpenDataTable(Query, pdt, TableName, True)
            GetUnPrintedListForFwdChq = pdt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnPrintedListForFwdChq", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Stamps the print date and print operator on the cheques that GetUnPrintedListForFwdChq lists
    ''' for the same ranges. In bulk mode the cheque number is left as it is. With
    ''' isPrintIndividual, it also writes pChequeNo and narrows the update to pDepositNo and the
    ''' cheque dated pChqDate. Once PrintDate is set, a row no longer matches the unprinted filter,
    ''' so it is neither listed nor stamped again.
    ''' </summary>
    Public Function MarakAsPrintedCheque(ByVal pAcType As Int16, ByVal pFromBr As Int32, ByVal pToBr As Int32, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, _
                                           ByVal pOpr As Int16, ByVal pPrintDate As Date, Optional ByVal pDepositNo As Int16 = 0, Optional ByRef pChqDate As Object = Nothing, Optional ByVal isPrintIndividual As Boolean = False, _
                                           Optional ByVal pChequeNo As Integer = 0) As Boolean
        Dim Query As String
        Try

            If Not isPrintIndividual Then
                ' SQL Server allows UPDATE ... FROM with a join, so Accounts is joined directly to
                ' apply the account-type, number and branch ranges.
                If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Query = " update ForwardIntChq set PrintDate = '" & _
                           GetDateStringForSQL(pPrintDate, False) & "' , " & _
                           " PrintOperator = " & pOpr & " from ForwardIntChq a , Accounts b " & _
                               " where a.acno = b.acno and b.actype = " & pAcType & " and b.acno between " & _
                               pFromAcNo & " and " & pToAcNo & " and b.branchcode between " & _
                               pFromBr & " and " & pToBr & " and (ChequeNo is null or chequeno = 0) " & _
                                  " and (PrintDate is null or printdate='') and IsIssueAuthorised = 1"
                ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Oracle has no UPDATE ... FROM, so both values are set as a tuple from a
                    ' one-row select on Dual, and the account filters move into an IN subquery on
                    ' Accounts.
                    Query = " update ForwardIntChq a set (PrintDate , PrintOperator ) = (Select '" & _
                                GetDateStringForSQL(pPrintDate, False) & "' ," & _
                                    pOpr & " from Dual) " & _
                                " where (ChequeNo is null or chequeno = 0) " & _
                                " and (PrintDate is null or printdate='') and IsIssueAuthorised = 1 and " & _
                                "acno in (select acno from Accounts b where b.actype = " & _
                                pAcType & " and b.acno between " & _
                                pFromAcNo & " and " & pToAcNo & " and b.branchcode between " & _
                                pFromBr & " and " & pToBr & ")"
                End If
            Else
                'Query with Deposit No and Cheque Date 
                If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Beyond the bulk conditions, the match on DepositNo and the exact ChequeDate
                    ' confines the stamp, and the cheque number, to that deposit's cheque of that
                    ' date. pChqDate has to convert with CDate.
                    Query = " update ForwardIntChq set PrintDate = '" & _
                           GetDateStringForSQL(pPrintDate, False) & "' , " & _
                           " PrintOperator = " & pOpr & ",chequeno = " & pChequeNo & _
                           " from ForwardIntChq a , Accounts b " & _
                               " where a.acno = b.acno and b.actype = " & pAcType & " and b.acno between " & _
                               pFromAcNo & " and " & pToAcNo & " and b.branchcode between " & _
                               pFromBr & " and " & pToBr & " and (ChequeNo is null or chequeno = 0) " & _
                                  " and (PrintDate is null or printdate='')  and IsIssueAuthorised = 1 and DepositNo = " & pDepositNo & " and ChequeDate = '" & GetDateStringForSQL(CDate(pChqDate), False) & "' "
                ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Uses the same tuple form as the bulk Oracle update, with chequeno added as a
                    ' third value taken from Dual.
                    Query = " update ForwardIntChq a set (PrintDate , PrintOperator ,chequeno )  = (Select '" & _
                                GetDateStringForSQL(pPrintDate, False) & "' ," & _
                                    pOpr & ", " & _
                                      pChequeNo & _
                                      " from Dual)" & _
                                " where  (ChequeNo is null or chequeno = 0) " & _
                                " and (PrintDate is null or printdate='')  and IsIssueAuthorised = 1 and DepositNo = " & pDepositNo & " and ChequeDate = '" & GetDateStringForSQL(CDate(pChqDate), False) & "' " & _
                                  " and acno in (select b.acno from Accounts b Where b.actype = " & _
                                pAcType & " and b.acno between " & _
                                pFromAcNo & " and " & pToAcNo & " and b.branchcode between " & _
                                pFromBr & " and " & pToBr & ")"
                End If
            End If

            ' Runs whichever statement was built above. True is returned only when it completes
            ' without throwing.
            Me.ExecuteQuery(Query, True, 180)
            MarakAsPrintedCheque = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarakAsPrintedCheque", gModuleName, True)
        End Try
    End Function

End Class
