' Reads and writes FDOD activation rows, which tie an account and bank credit line to a fixed
' deposit and record the activated amount and rate, and runs related queries over deposits, liens,
' users and limit accounts. New rows are numbered by InsertUpdateRecord, which takes the next
' SerialNo within the first row's BatchID, while batch ids come from GetNextBatchId or
' GetNextBatchNo. Authorisation screens read pending rows through the ...ForAuthorisation methods,
' and GetListByCustNo works out how much of each deposit can still be activated. Status 9 marks a
' closed row, as MarkStatusAsClosed sets it, and many of the queries skip such rows.
' UpdateFDODActivationForLimitCorrection first moves activation dates back and only then calls
' ratemasternew, which rewrites the rate type 2 slabs in intratemaster for every activation from
' the new date on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.CBSFunctions.basModule
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.ReportData.dReportData

''' <summary>
''' Data-access class for the FDODActivation table; it relies on inherited helpers (OpenDataTable,
''' UpdateDataTable, ExecuteScalar, ExecuteQuery, DBType, dbHelper) and rewraps every caught
''' exception through LANVOVEXError with the method name and gModuleName.
''' </summary>
Public Class dFDODActivationTable
    Inherits DataCommon
    ''' <summary>
    ''' Module identifier passed to LANVOVEXError, so an error raised here can be traced to this
    ''' class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDODActivationTable"
    ''' <summary>
    ''' Used by dbHelper to build the column list and passed to OpenDataTable as the table name.
    ''' GetNextSerialNo and GetNextBatchId also pass it even when they query a caller-supplied
    ''' table.
    ''' </summary>
    Protected Const TableName As String = "FDODActivation"

    ''' <summary>
    ''' When sQuery is blank, the method selects the single row for the given batch and serial
    ''' number. Otherwise sQuery is run exactly as given and the two keys are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgBatchId As Integer, _
                              ByVal intSerialNo As Short, _
                              Optional ByRef sQuery As String = "", _
                              Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSql As String
        Try
            ' Trim is called directly on sQuery, so a caller passing Nothing explicitly gets an
            ' exception instead of the default query.
            If sQuery.Trim = "" Then
                strSql = dbHelper.GetSelectQuery(TableName) & " where batchid=" & lgBatchId & " and serialno=" & intSerialNo
            Else
                strSql = sQuery
            End If
            ' The optional dt and the TableName are handed straight to OpenDataTable, so a caller
            ' can supply its own table to be filled.
            GetRecord = OpenDataTable(strSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives every newly added row a SerialNo before saving. Rows already in the database keep
    ''' theirs, and UpdateDataTable then writes all pending changes in one call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The next number is taken from the BatchID of row 0 only, so every added row is
            ' assumed to belong to that batch. An empty table fails here on Rows(0) and is
            ' rethrown through LANVOVEXError.
            Dim intSerialNo As Integer = GetNextSerialNo(TableName, dt.Rows(0).Item("BatchID"))
            Dim dr As DataRow
            For Each dr In dt.Rows
                ' Only Added rows are renumbered. For example, if the batch already holds serials
                ' 1 to 4, two new rows get 5 and 6, while a modified row keeps the serial it had.
                If dr.RowState = DataRowState.Added Then
                    dr("SerialNo") = intSerialNo
                    intSerialNo = intSerialNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns MAX(SerialNo)+1 within one batch of strTableName, or 1 when the batch has no rows
    ''' yet.
    ''' </summary>
    Public Function GetNextSerialNo(ByRef strTableName As String, ByVal lgBatchId As Integer) As Integer
        Dim dt As New DataTable

        Try
            ' An aggregate without GROUP BY returns one row even for an empty batch, with a NULL
            ' value, so the DBNull test below is what handles a new batch. For example, with
            ' serials 1, 2 and 3 in batch 7, the result is 4.
            dt = OpenDataTable("select max(SerialNo)+ 1 as NewValue from " & strTableName & " where batchid=" & lgBatchId, dt, TableName, True)
            ' Guards against a provider returning no row at all; both paths start numbering at 1.
            If dt.Rows.Count = 0 Then Return 1
            ' IIf evaluates both branches before choosing, which is harmless here because neither
            ' has side effects. The Object result is narrowed to Integer on return under Option
            ' Strict Off.
            Return IIf(IsDBNull(dt.Rows(0).Item(0)) = True, 1, dt.Rows(0).Item(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same max-plus-one rule as GetNextSerialNo but across the whole named table, so the first
    ''' batch ever gets id 1.
    ''' </summary>
    Public Function GetNextBatchId(ByRef strTableName As String) As Integer
        Dim dt As New DataTable

        Try
            dt = OpenDataTable("select max(BatchId)+ 1 as NewValue from " & strTableName, dt, TableName, True)
            If dt.Rows.Count = 0 Then Return 1
            Return IIf(IsDBNull(dt.Rows(0).Item(0)) = True, 1, dt.Rows(0).Item(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same result as GetNextBatchId, with the FDODActivation table fixed in the SQL instead of
    ''' passed in.
    ''' </summary>
    Public Function GetNextBatchNo() As Integer
        Try
            ' This OpenDataTable overload is called with an empty table name, unlike the calls
            ' above that pass dt and TableName.
            Dim dt As DataTable = OpenDataTable("select max(BatchId)+ 1 as NewValue from FDODActivation", "", True)
            If dt.Rows.Count = 0 Then Return 1
            Return IIf(IsDBNull(dt.Rows(0).Item(0)) = True, 1, dt.Rows(0).Item(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists unauthorised, non-closed activations of one branch with account, customer, credit
    ''' line, deposit and operator details. pSpr is the user code whose department limits the list
    ''' when the branch works department-wise.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtObject As New DataTable
        Dim dtReturn As New DataTable
        Dim intDeptCode As Integer
        Dim objBranch As New dBranchMaster
        Dim mDeptFilter As String = ""

        Try

            ' The branch row must exist: Rows(0) on an empty result throws and the exception is
            ' rethrown.
            dtReturn = objBranch.GetRecord(lgBranchId, Nothing)
            ' Department filtering applies only when the branch's UserDeptWiseAutho flag is
            ' exactly 1. A NULL flag or any other value lists the whole branch.
            If Not IsDBNull(dtReturn.Rows(0).Item("UserDeptWiseAutho")) Then
                If dtReturn.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' GetIsNullForSQL supplies the database-specific null-replacement function, so
                    ' a user without a department reads as 0.
                    intDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    ' Only pending rows entered by operators in the same department are kept,
                    ' through the users alias u joined on f.operator.
                    If intDeptCode > 0 Then
                        mDeptFilter = " and u.userdeptcode=" & intDeptCode & " "
                    Else
                        ' A user with no department under department-wise authorisation gets an
                        ' empty DataTable with no columns, not the query's schema, so callers
                        ' should check Rows.Count before reading columns.
                        Return New DataTable
                    End If
                End If
            End If

            ' lienamt sums unauthorised liens on the deposit whose indicator is not 9, defaulting
            ' to 0. availableamt is a constant 0 column and is not computed here, and customer is
            ' outer-joined so rows without a customer number still appear.
            Dim strSQL As String = "select f.batchid,f.serialno,a.acno,a.name,f.custno,c.name as cname,f.bankcrlineno,b.title," & _
                                   "f.fdodintrate,f.fdodind,f.depacno,f.depositno,d.depositdate,d.depositamount," & _
                                   "d.interestrate,d.maturitydate," & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(l.amount),0) from lien l where l.acno=f.depacno" & _
                                   " and l.depositnumber=d.depositnumber and l.authorised=0 and l.indicator<>9),0) lienamt, 0 as availableamt,f.activateamt," & _
                                   "f.margin,d.receiptnumber,u.alphacode,f.operator,at.alphacode,a.currencycode " & _
                                   " from accounts a,depositmaster d,fdodactivation f LEFT OUTER JOIN customer c ON f.custno=c.code ,bankcreditline b,users u,accounttype at " & _
                                  " where a.actype=at.code and a.currencycode=at.currencycode and f.acno=a.acno and f.depacno=d.acno and f.depositno=d.depositnumber and f.operator=u.code" & _
                                  " and b.auto=f.bankcrlineno and f.authorised=0 and " & GetIsNullForSQL() & "(f.status,0)<>9 and f.branchcode=" & lgBranchId & _
                                  mDeptFilter & " order by f.batchid,serialno"
            ' The result is ordered by batch and serial, so rows of one batch come out together.
            dtObject = OpenDataTable(strSQL, TableName, True)
            Return dtObject

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Despite the name, this returns at most the one row matching branch, batch and serial
    ''' (lgSeries). When lgSeries is omitted, it matches serial 0.
    ''' </summary>
    Public Function GetListByBatchIdForAuthorisation(ByVal lgBranchId As Integer, _
                                                     ByVal lgBatchId As Integer, _
                                                     Optional ByVal lgSeries As Integer = 0, _
                                                     Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSql As String
        Try

            ' The fd alias after GetSelectQuery's text becomes the table alias. The ORDER BY is
            ' kept even though the serial is fixed by the WHERE clause.
            strSql = dbHelper.GetSelectQuery("fdodactivation") & " fd" & _
                     " where branchcode=" & lgBranchId & _
                     " and batchid=" & lgBatchId & _
                     "  and  serialno = " & lgSeries & _
                     "  order by serialno"
            GetListByBatchIdForAuthorisation = OpenDataTable(strSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchIdForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row with the total ActivateAmt already activated against a deposit for the given
    ''' account and credit line, counting every status except 9.
    ''' </summary>
    Public Function GetListActivate(ByVal lgCustNo As Integer, _
                                    Optional ByRef pCurrency As String = "", _
                                    Optional ByVal acno As Double = 0, _
                                    Optional ByVal DepAcno As Double = 0, _
                                    Optional ByVal Bankcrline As Short = 0, _
                                    Optional ByVal DepositNumber As Integer = 0) As DataTable
        Dim strSql As String
        Try

            ' All four keys are compared as given, so defaults of 0 match only rows stored with 0.
            ' With no matching rows, SUM yields a single NULL, not zero.
            strSql = "select sum(ActivateAmt) as ActivateAmt from FdodActivation " & _
                     " where  DepositNo = " & DepositNumber & _
                     "  and  acno = " & acno & _
                     " and BankCrlineNo = " & Bankcrline & _
                     " And DepAcno = " & DepAcno & _
                     " And Status <> 9 "

            GetListActivate = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListActivate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads authorised daily transactions with status 0 posted against the deposit account and
    ''' deposit number. TableName is passed only as the table label.
    ''' </summary>
    Public Function GetFDODActive(ByVal lgAcno As Double, _
                                  ByVal lgDeposit As Integer) As DataTable
        Dim strSql As String
        Try

            ' Authorised is listed ahead of d.*, so the result carries that column twice, once
            ' under each selection.
            strSql = "select  Authorised, d.* from Dailytransactions d" & _
                     " where Acno  = " & lgAcno & _
                     " and DepositNumber = " & lgDeposit & _
                     " and authorised = 1 and status = 0"

            GetFDODActive = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListActivate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists a customer's deposits that can still back an FDOD activation, together with the amount
    ''' still available on each. mCustCreditLineCheck chooses between the caller's Margin and each
    ''' account type's own Margin.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lgCustNo As Integer, _
                                    Optional ByRef pCurrency As String = "", _
                                    Optional ByVal Acno As Integer = 0, _
                                    Optional ByVal Bankcrline As Integer = 0, _
                                    Optional ByVal workingdate As Date = #12:00:00 AM#, _
                                    Optional ByVal Margin As Decimal = 0, _
                                    Optional ByVal mCustCreditLineCheck As Boolean = False) As DataTable

        Dim strSql As String
        Try

            ' Oracle gets NVL and GetDateStringForSQL for the date literal. Other databases get
            ' ISNULL, lienamt= alias syntax and workingdate formatted with SQLDATEFORMAT. The four
            ' variants must be kept in step when one is changed.
            If DBType = DataBaseTypeEnum.Oracle Then
                If mCustCreditLineCheck Then
                    ' AvailableAmt = deposit amount - margin percent of it - pending liens -
                    ' non-closed activations. For example, a deposit of 100000 at margin 10 with
                    ' 20000 in pending liens and 30000 already activated gives 100000 - 10000 -
                    ' 20000 - 30000 = 40000.
                    strSql = "Select " & Margin & " as Margin, d.acno,d.depositnumber,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                       ",d.ReceiptNumber, " & _
                       " NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and " & _
                       " l.depositnumber=d.depositnumber and l.authorised=0 and l.indicator<>9),0) lienamt, " & _
                       " at.alphacode,at.currencycode , " & _
                       "(D.DepositAmount - (D.DepositAmount * " & Margin & " /100) -  NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - NVL((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) as AvailableAmt" & _
                       " From accounts a,customer c,depositmaster d,accounttype at" & _
                       " where c.code= " & lgCustNo & _
                       " and a.actype=at.code" & _
                       " and a.currencycode=at.currencycode" & _
                       " and d.scheme=at.code" & _
                       " and d.acno=a.acno " & _
                       " and NVL(d.status,0)<>9" & _
                       " and a.customernumber=c.code" & _
                       " and NVL(c.status,0)=0 " & _
                       " and d.CustodyDate  is null " & _
                       " and d.maturitydate >=  '" & GetDateStringForSQL(workingdate, False) & "'" & _
                       " and (D.DepositAmount - (D.DepositAmount * " & Margin & " /100) -  NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - NVL((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) > 0  "  'Available amount must be > 0
                Else
                    ' Same as the caller-margin variant, except that the margin comes from
                    ' accounttype (NULL read as 0) and FDODDiffIntRate is also returned. Here the
                    ' margin differs per deposit scheme, not per call.
                    strSql = "Select NVL(at.Margin,0) as Margin, d.acno,d.depositnumber,nvl(FDODDiffIntRate,0) as FDODDiffIntRate,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                       ",d.ReceiptNumber, " & _
                       " NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and " & _
                       " l.depositnumber=d.depositnumber and l.authorised=0 and l.indicator<>9),0) as lienamt, " & _
                       " at.alphacode,at.currencycode , " & _
                       "(D.DepositAmount - ((D.DepositAmount * Nvl(at.Margin,0)) /100) -  NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - NVL((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) as AvailableAmt" & _
                       " From accounts a,customer c,depositmaster d,accounttype at" & _
                       " where c.code= " & lgCustNo & _
                       " and a.actype=at.code" & _
                       " and a.currencycode=at.currencycode" & _
                       " and d.scheme=at.code" & _
                       " and d.acno=a.acno " & _
                       " and NVL(d.status,0)<>9" & _
                       " and a.customernumber=c.code" & _
                       " and NVL(c.status,0)=0 " & _
                       " and d.CustodyDate  is null " & _
                       " and d.maturitydate >=  '" & GetDateStringForSQL(workingdate, False) & "'" & _
                       " and (D.DepositAmount - ((D.DepositAmount * Nvl(at.Margin,0)) /100) -  NVL((select NVL(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - NVL((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) > 0  " 'Available amount must be > 0
                End If
            Else
                ' Non-Oracle form of the caller-margin query. Margin is concatenated as text, so
                ' its string form must be valid SQL numeric syntax.
                If mCustCreditLineCheck Then
                    strSql = "Select " & Margin & " as Margin, d.acno,d.depositnumber,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                       ",d.ReceiptNumber, " & _
                       " lienamt=isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and " & _
                       " l.depositnumber=d.depositnumber and l.authorised=0 and l.indicator<>9),0) , " & _
                       " at.alphacode,at.currencycode , " & _
                       "(D.DepositAmount - (D.DepositAmount * " & Margin & " /100) -  isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - isnull((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) as AvailableAmt" & _
                       " From accounts a,customer c,depositmaster d,accounttype at" & _
                       " where c.code= " & lgCustNo & _
                       " and a.actype=at.code" & _
                       " and a.currencycode=at.currencycode" & _
                       " and d.scheme=at.code" & _
                       " and d.acno=a.acno " & _
                       " and IsNull(d.status,0)<>9" & _
                       " and a.customernumber=c.code" & _
                       " and IsNull(c.status,0)=0 " & _
                       " and d.CustodyDate  is null " & _
                       " and d.maturitydate >=  '" & workingdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                       " and (D.DepositAmount - (D.DepositAmount * " & Margin & " /100) -  isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - isnull((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) > 0  "  'Available amount must be > 0
                Else
                    ' Non-Oracle form of the account-type-margin query. The same AvailableAmt
                    ' expression is repeated in the WHERE clause, so only deposits with a positive
                    ' remainder are listed.
                    strSql = "Select isnull(at.Margin,0) as Margin, d.acno,d.depositnumber,isnull(FDODDiffIntRate,0) as FDODDiffIntRate,d.depositdate,d.depositamount,d.interestrate,d.maturitydate" & _
                       ",d.ReceiptNumber, " & _
                       " lienamt=isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and " & _
                       " l.depositnumber=d.depositnumber and l.authorised=0 and l.indicator<>9),0) , " & _
                       " at.alphacode,at.currencycode , " & _
                       "(D.DepositAmount - ((D.DepositAmount * isnull(at.Margin,0)) /100) -  isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - isnull((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) as AvailableAmt" & _
                       " From accounts a,customer c,depositmaster d,accounttype at" & _
                       " where c.code= " & lgCustNo & _
                       " and a.actype=at.code" & _
                       " and a.currencycode=at.currencycode" & _
                       " and d.scheme=at.code" & _
                       " and d.acno=a.acno " & _
                       " and IsNull(d.status,0)<>9" & _
                       " and a.customernumber=c.code" & _
                       " and IsNull(c.status,0)=0 " & _
                       " and d.CustodyDate  is null " & _
                       " and d.maturitydate >=  '" & workingdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                       " and (D.DepositAmount - ((D.DepositAmount * isnull(at.Margin,0)) /100) -  isnull((select isnull(sum(l.amount),0) from lien l where l.acno=d.acno and" & _
                       " l.depositnumber  = d.depositnumber and l.authorised=0 and l.indicator<>9),0)" & _
                       " - isnull((Select Sum(ActivateAmt)  From FDODActivation F where F.DepAcno = d.acno and F.DepositNo = D.DepositNumber and F.Status <> 9 ),0)) > 0  "  'Available amount must be > 0
                End If
            End If

            ' The currency filter is applied only when pCurrency is non-empty. It is matched
            ' case-insensitively, with single quotes doubled, and it must be appended after the
            ' branch query and before ORDER BY.
            If pCurrency.ToString <> "" AndAlso pCurrency <> "" Then
                strSql = strSql & " and UPPER(a.currencycode)='" & pCurrency.ToUpper().Replace("'", "''") & "'"
            End If
            ' Results are ordered by deposit account and then deposit number. The default
            ' workingdate, Date's zero value (midnight, 1 January of year 1), is what the maturity
            ' filter compares against when the caller passes none.
            strSql = strSql & " order by d.acno,d.depositnumber"
            GetListByCustNo = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every activation, closed ones included, that is backed by the given deposit account
    ''' and deposit number.
    ''' </summary>
    Public Function GetRecordByDepositAccount(ByVal mAcno As Double, _
                                     ByVal mDepositNumber As Integer) As DataTable
        Dim strSql As String
        Try

            ' GetFieldNames supplies the column list, so the result has the table's columns
            ' without the GetSelectQuery prefix.
            strSql = "Select " & dbHelper.GetFieldNames(TableName) & _
                     " From FDODActivation where DepAcno = " & mAcno & _
                     " And DepositNo = " & mDepositNumber

            GetRecordByDepositAccount = OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDepositAccount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches what authorisation needs for one activation: the backing deposit, activated amount,
    ''' FDOD rate and maturity, with mWorkingDate returned as LimitDate.
    ''' </summary>
    Public Function GetRecordForAuthorisation(ByVal lgBatchId As Integer, _
                                              ByVal intSerialNo As Short, _
                                              ByVal mWorkingDate As Object) As DataTable
        Dim strSql As String
        Try
            ' mWorkingDate is concatenated in its default string form as a literal column, so
            ' LimitDate comes back as text, not as a typed date.
            strSql = "Select D.Acno, D.DepositNumber, f.ActivateAmt, f.FDODintRate, d.MaturityDate , '" & mWorkingDate & "' as LimitDate" & _
                                " From fdodactivation f, Depositmaster d" & _
                         " where f.Depacno =  d.acno and f.depositno = d.Depositnumber And f.batchid=" & lgBatchId & " and f.serialno=" & intSerialNo

            GetRecordForAuthorisation = OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Closes every open activation backed by one deposit by setting Status to 9. It returns True
    ''' once the statement runs, even when no row matched.
    ''' </summary>
    Public Function MarkStatusAsClosed(ByVal pAcNo As Long, ByVal pDepNo As Integer) As Boolean
        MarkStatusAsClosed = False
        Dim strSQL As String = ""
        Try
            ' The null-safe status test leaves rows that are already closed untouched, and treats
            ' rows with a NULL status as open.
            strSQL = "UPDATE FDOdActivation SET Status=9 WHERE DepAcNo = " & pAcNo & " AND DepositNo = " & pDepNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9"
            ExecuteQuery(strSQL, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusAsClosed", gModuleName, True)
        End Try
    End Function

    '''' While Auhorizing Deposit If We get maturity value instruction and if deposit has activated Limit Account then mark activation as Closed
    Public Function GetLimitAcNoAndLimitNo(ByVal pDepAcNo As Long, ByVal pDepNo As Integer, _
                                           ByRef pLimitAcNo As Long, ByRef pLimitNo As Integer) As Boolean
        ' Returns False, with both ByRef outputs unchanged, when the deposit has no open
        ' activation. When it has one, the limit account and limit number of the first returned
        ' row are copied out.
        GetLimitAcNoAndLimitNo = False
        Dim strSQL As String = ""
        Dim mDT As System.Data.DataTable = Nothing
        Try
            ' Only open rows (status not 9) are read; with several open rows, no ORDER BY decides
            ' which one becomes row 0.
            strSQL = "SELECT AcNo,LimitNo FROM FDOdActivation WHERE DepAcNo = " & pDepAcNo & " AND DepositNo = " & pDepNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9"
            mDT = OpenDataTable(strSQL, "", True)
            If Not mDT Is Nothing AndAlso mDT.Rows.Count > 0 Then
                ' A NULL column leaves the caller's incoming value in place, not zero, so callers
                ' should initialise the ByRef arguments.
                If Not mDT.Rows(0).IsNull("AcNo") Then
                    pLimitAcNo = mDT.Rows(0).Item("AcNo")
                End If
                If Not mDT.Rows(0).IsNull("LimitNo") Then
                    pLimitNo = mDT.Rows(0).Item("LimitNo")
                End If
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitAcNoAndLimitNo", gModuleName, True)
        Finally
            If Not mDT Is Nothing Then
                mDT.Clear()
                mDT.Dispose()
                mDT = Nothing
            End If
        End Try
    End Function

    '''     Limit Correction Program enhancement

    Public Function GetFDODQuery(ByVal pAcNo As Long, ByVal mWorkingDate As Object) As DataTable

        Dim strSql As String
        Try
            ' Lists the open activations of one limit account whose limit's RenewalDate is on or
            ' after the working date, giving the deposit side (number, receipt, amount, rate) and
            ' the limit side (dates, FDOD rate, activated amount) of each.
            strSql = "select f.Depacno,f.DepositNo as DepNo, d.ReceiptNumber,f.Depamount, f.IntRate as DepRate," & _
                       "  f.LimitNo,l.effectivedate as LimitDate, l.RenewalDate as LimitRenewDate, f.FDODIntRate as LimitRate," & _
                       " f.ActivateAmt as LimitAmount " & _
                       " from fdodactivation f, depositmaster d, limitaccount l   where f.acno=" & pAcNo & _
                       " and f.status <> 9 and f.Depacno = d.Acno" & _
                       " And f.DepositNo = d.depositnumber And f.acno = l.acno And f.limitno = l.limitnumber and l.renewaldate >='" & _
                       GetDateStringForSQL(mWorkingDate, False) & "'"
            GetFDODQuery = OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDODQuery", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' For one limit of an account, every activation whose LimitEffectivedate is later than
    ''' mEffectDate has both that date and activationdate pulled back to mEffectDate. The rate slabs
    ''' are then rebuilt.
    ''' </summary>
    Public Function UpdateFDODActivationForLimitCorrection(ByVal pAcNo As Long, ByVal mEffectDate As Object, ByVal mLimitNo As Integer) As Boolean
        Try
            Dim strSQL As String

            ' Oracle has no UPDATE ... FROM, so the new values come from a correlated subquery.
            ' The EXISTS clause repeats its conditions, so rows without a match are not set to
            ' NULL.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "update fdodactivation f " & _
                    "set (f.LimitEffectivedate ,f.activationdate) = (Select  '" & _
                            GetDateStringForSQL(mEffectDate, False) & "' LimitEffectivedate, '" & _
                            GetDateStringForSQL(mEffectDate, False) & "' activationdate from limitaccount l " & _
                            " where f.acno = l.acno And f.limitno = l.limitnumber" & _
                            " And f.acno = " & pAcNo & _
                            " and l.limitnumber = " & mLimitNo & _
                            " And limiteffectivedate > '" & GetDateStringForSQL(mEffectDate, False) & "')" & _
                    " where exists (Select 1 from limitaccount l " & _
                            " where f.acno = l.acno And f.limitno = l.limitnumber" & _
                            " And f.acno = " & pAcNo & _
                            " and l.limitnumber = " & mLimitNo & _
                            " And limiteffectivedate > '" & GetDateStringForSQL(mEffectDate, False) & "')"

            Else
                ' SQL Server-style UPDATE ... FROM that joins limitaccount under the alias f, so
                ' the same rows are changed as in the Oracle form.
                strSQL = "update fdodactivation set LimitEffectivedate = '" & _
                          GetDateStringForSQL(mEffectDate, False) & "' ,activationdate = '" & GetDateStringForSQL(mEffectDate, False) & "'  from limitaccount l,fdodactivation f " & _
                          " where f.acno = l.acno" & _
                          " And f.limitno = l.limitnumber" & _
                          " And f.acno = " & pAcNo & _
                          " and l.limitnumber = " & mLimitNo & _
                          " And limiteffectivedate > '" & GetDateStringForSQL(mEffectDate, False) & "'"
            End If

            ' The update must run before ratemasternew: the moved rows now have activationdate =
            ' mEffectDate, which is what lets the rate rebuild's activationdate >= mEffectDate
            ' query pick them up.
            ExecuteQuery(strSQL, True, 180)

            ' Its result is not checked; any failure inside it throws and is rewrapped by the
            ' Catch below.
            ratemasternew(pAcNo, mEffectDate, mLimitNo)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDODQuery", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Takes each activation of the limit dated on or after mEffectDate and folds its amount into
    ''' the account's latest rate type 2 row in intratemaster. The current row is closed by setting
    ''' its endingDate, and a new open-ended row with the adjusted Amount/Rate slabs is inserted.
    ''' </summary>
    Private Sub ratemasternew(ByVal pAcNo As Long, ByVal mEffectDate As Object, ByVal pLimitno As Integer)

        ' Indexes 1 to 10 mirror the Amount1..10 / Rate1..10 columns, with column 1 holding the
        ' amount and column 2 the rate. Index 0 stays zero and serves as the base value when
        ' Amount2(k - 1, 1) is read at k = 1.
        Dim Amount(11, 2) As Decimal
        Dim Amount2(11, 2) As Decimal

        Try
            Dim strSql As String
            ' Activations are grouped by account, rate and date, so several activations at the
            ' same rate and date arrive as one summed ActivateAmt. They are processed in date
            ' order.
            strSql = "Select acno, fdodintrate, activationdate , sum(ActivateAmt)  as ActivateAmt, ind " & _
                     " From (Select Acno, fdodintrate , activationdate , ActivateAmt, 1 as ind from fdodactivation " & _
                     " 	where activationdate > = '" & GetDateStringForSQL(mEffectDate, False) & "' and acno = " & pAcNo & _
                     " and LimitNo = " & pLimitno & ") a group by acno, fdodintrate, activationdate , ind" & _
                     " order by activationdate"
            Dim dtDate As DataTable = OpenDataTable(strSql, "FDOD", True)

            ' Read once before the loop and then incremented locally for each inserted row, so the
            ' rows added in one run get consecutive Auto values.
            Dim intAuto As Int32 = GetNextAutoNo("intratemaster", "Auto")
            For Each dr As DataRow In dtDate.Rows
                Dim k As Int32
                Dim flag As Boolean
                Dim I As Int32
                Dim flag2 As Boolean
                ' Amount is cleared for each activation so that slabs from the previous rate row
                ' do not carry over; Amount2 is not cleared here.
                For k = 1 To 10
                    Amount(k, 1) = 0
                    Amount(k, 2) = 0
                Next
                Dim dtrate As DataTable
                Dim drRate As DataRow
                dtrate = Nothing
                dtrate = New DataTable
                ' The Ind = 2 branch takes the activated amount out of the slab whose rate
                ' matches. The other branch adds it to the slabs.
                If Val(dr.Item("Ind")) = 2 Then

                    dtrate = OpenDataTable("Select endingdate, Acno, " & GetIsNullForSQL() & "(amount1,0) as Amount1, " & _
                                             GetIsNullForSQL() & "(amount2,0) as Amount2, " & _
                                             GetIsNullForSQL() & "(amount3,0) as Amount3, " & _
                                             GetIsNullForSQL() & "(amount4,0) as Amount4, " & _
                                             GetIsNullForSQL() & "(amount5,0) as Amount5, " & _
                                             GetIsNullForSQL() & "(amount6,0) as Amount6, " & _
                                             GetIsNullForSQL() & "(amount7,0) as Amount7, " & _
                                             GetIsNullForSQL() & "(amount8,0) as Amount8,  " & _
                                             GetIsNullForSQL() & "(amount9,0) as Amount9, " & _
                                             GetIsNullForSQL() & "(amount10,0) as Amount10 , " & _
                                             GetIsNullForSQL() & "(Rate1,0) as Rate1, " & _
                                             GetIsNullForSQL() & "(Rate2,0) as Rate2, " & _
                                             GetIsNullForSQL() & "(Rate3,0) as Rate3, " & _
                                             GetIsNullForSQL() & "(Rate4,0) as Rate4," & _
                                             GetIsNullForSQL() & "(Rate5,0) as Rate5, " & _
                                             GetIsNullForSQL() & "(Rate6,0) as Rate6, " & _
                                             GetIsNullForSQL() & "(Rate7,0) as Rate7, " & _
                                             GetIsNullForSQL() & "(Rate8,0) as Rate8,  " & _
                                             GetIsNullForSQL() & "(Rate9,0) as Rate9, " & _
                                             GetIsNullForSQL() & "(Rate10,0) as Rate10 From intratemaster where ratetype = 2 and acno = " & dr.Item("acno") & " order by  auto desc", "IntRateMaster", True)
                    ' Only the newest rate type 2 row of the account (highest auto) is read. With
                    ' none, this branch inserts nothing.
                    If dtrate.Rows.Count <> 0 Then
                        Amount(1, 1) = Val(dtrate.Rows(0).Item("Amount1") & "")
                        Amount(1, 2) = Val(dtrate.Rows(0).Item("Rate1") & "")
                        Amount(2, 1) = Val(dtrate.Rows(0).Item("Amount2") & "")
                        Amount(2, 2) = Val(dtrate.Rows(0).Item("Rate2") & "")
                        Amount(3, 1) = Val(dtrate.Rows(0).Item("Amount3") & "")
                        Amount(3, 2) = Val(dtrate.Rows(0).Item("Rate3") & "")
                        Amount(4, 1) = Val(dtrate.Rows(0).Item("Amount4") & "")
                        Amount(4, 2) = Val(dtrate.Rows(0).Item("Rate4") & "")
                        Amount(5, 1) = Val(dtrate.Rows(0).Item("Amount5") & "")
                        Amount(5, 2) = Val(dtrate.Rows(0).Item("Rate5") & "")
                        Amount(6, 1) = Val(dtrate.Rows(0).Item("Amount6") & "")
                        Amount(6, 2) = Val(dtrate.Rows(0).Item("Rate6") & "")
                        Amount(7, 1) = Val(dtrate.Rows(0).Item("Amount7") & "")
                        Amount(7, 2) = Val(dtrate.Rows(0).Item("Rate7") & "")
                        Amount(8, 1) = Val(dtrate.Rows(0).Item("Amount8") & "")
                        Amount(8, 2) = Val(dtrate.Rows(0).Item("Rate8") & "")
                        Amount(9, 1) = Val(dtrate.Rows(0).Item("Amount9") & "")
                        Amount(9, 2) = Val(dtrate.Rows(0).Item("Rate9") & "")
                        Amount(10, 1) = Val(dtrate.Rows(0).Item("Amount10") & "")
                        Amount(10, 2) = Val(dtrate.Rows(0).Item("Rate10") & "")

                        I = 0
                        For k = 1 To 10
                            If Val(dr.Item("fdodintrate")) = Val(Amount(k, 2)) Then
                                Amount(k, 1) = Val(Amount(k, 1)) - CDbl(dr.Item("ActivateAmt"))
                                I = k
                                Exit For
                            End If
                        Next
                        ' The old row ends on the activation date itself, and the replacement
                        ' starts the following day.
                        If dtrate.Rows.Count <> 0 Then
                            dtrate.Rows(0).Item("endingDate") = dr.Item("activationdate")
                            UpdateDataTable(dtrate)
                        End If

                        dtrate = Nothing
                        dtrate = New DataTable
                        ' The 1=2 condition returns no rows but the table's schema, giving an
                        ' empty table to add the new row to.
                        dtrate = OpenDataTable("Select * from intratemaster where 1=2", "IntRateMaster", True)
                        drRate = dtrate.NewRow
                        drRate.Item("auto") = intAuto
                        intAuto = intAuto + 1
                        drRate.Item("BranchCode") = Me.gBranchCode(dr.Item("AcNo"))
                        drRate.Item("Authorised") = 0
                        drRate.Item("Operator") = 1
                        drRate.Item("Supervisor") = 1
                        drRate.Item("acno") = dr.Item("acno")
                        drRate.Item("Ratetype") = 2
                        drRate.Item("CreationDate") = dr.Item("activationdate")
                        ' In this branch the new row starts one day after the activation date. The
                        ' other branch starts it at mEffectDate.
                        drRate.Item("startingdate") = DateAdd(DateInterval.Day, 1, CDate(dr.Item("activationdate")))
                        drRate.Item("endingDate") = CDate("31-Dec-2099")

                        k = 1
                        flag = True

                        For j As Int32 = 1 To 10
                            If Val(Amount(j, 1)) <> 0 Then
                                flag = False
                                If j <= I Then
                                    drRate.Item("Amount" & k) = Val(Amount(j, 1))
                                ElseIf drRate.Item("Rate" & k) = Val(Amount(j, 2)) Then
                                    drRate.Item("Amount" & k) = Val(Amount(j, 1)) - Val(dr.Item("ActivateAmt"))
                                Else
                                    drRate.Item("Amount" & k) = Val(Amount(j, 1)) - Val(dr.Item("ActivateAmt"))
                                End If
                                drRate.Item("Rate" & k) = Val(Amount(j, 2))
                                k = k + 1
                            End If
                        Next
                        dtrate.Rows.Add(drRate)
                        UpdateDataTable(dtrate)

                    End If

                Else

                    dtrate = Nothing

                    ' The newest rate type 2 row (highest auto) is the one that gets closed and
                    ' replaced.
                    dtrate = OpenDataTable("Select * From intratemaster where ratetype =2 and acno = " & dr.Item("acno") & " order by auto desc", "IntRateMaster", True)

                    If dtrate.Rows.Count <> 0 Then
                        Amount(1, 1) = Val(dtrate.Rows(0).Item("Amount1") & "")
                        Amount(1, 2) = Val(dtrate.Rows(0).Item("Rate1") & "")
                        Amount(2, 1) = Val(dtrate.Rows(0).Item("Amount2") & "")
                        Amount(2, 2) = Val(dtrate.Rows(0).Item("Rate2") & "")
                        Amount(3, 1) = Val(dtrate.Rows(0).Item("Amount3") & "")
                        Amount(3, 2) = Val(dtrate.Rows(0).Item("Rate3") & "")
                        Amount(4, 1) = Val(dtrate.Rows(0).Item("Amount4") & "")
                        Amount(4, 2) = Val(dtrate.Rows(0).Item("Rate4") & "")
                        Amount(5, 1) = Val(dtrate.Rows(0).Item("Amount5") & "")
                        Amount(5, 2) = Val(dtrate.Rows(0).Item("Rate5") & "")
                        Amount(6, 1) = Val(dtrate.Rows(0).Item("Amount6") & "")
                        Amount(6, 2) = Val(dtrate.Rows(0).Item("Rate6") & "")
                        Amount(7, 1) = Val(dtrate.Rows(0).Item("Amount7") & "")
                        Amount(7, 2) = Val(dtrate.Rows(0).Item("Rate7") & "")
                        Amount(8, 1) = Val(dtrate.Rows(0).Item("Amount8") & "")
                        Amount(8, 2) = Val(dtrate.Rows(0).Item("Rate8") & "")
                        Amount(9, 1) = Val(dtrate.Rows(0).Item("Amount9") & "")
                        Amount(9, 2) = Val(dtrate.Rows(0).Item("Rate9") & "")
                        Amount(10, 1) = Val(dtrate.Rows(0).Item("Amount10") & "")
                        Amount(10, 2) = Val(dtrate.Rows(0).Item("Rate10") & "")

                    End If

                    I = 0
                    For k = 1 To 10
                        If Val(Amount(k, 2)) < Val(dr.Item("fdodintrate")) And Not Amount(k, 2) = 0 Then
                            Amount2(k, 1) = Val(Amount(k, 1))
                            Amount2(k, 2) = Val(Amount(k, 2))
                        ElseIf Val(Amount(k, 2)) = CDbl(dr.Item("fdodintrate")) And Not Amount(k, 2) = 0 Then
                            Amount2(k, 1) = Val(Amount(k, 1)) + CDbl(dr.Item("ActivateAmt"))
                            Amount2(k, 2) = Val(Amount(k, 2))
                            I = k
                            flag2 = True
                            Exit For
                        Else
                            ' Higher or empty slab: for slabs 10000@9, 20000@11 and 5000@10, k = 2
                            ' gives Amount2(2) = 10000 + 5000 = 15000@10. At k = 1 the index 0
                            ' entry supplies zero.
                            Amount2(k, 1) = Amount2(k - 1, 1) + dr.Item("ActivateAmt")
                            Amount2(k, 2) = dr.Item("fdodintrate")
                            I = k
                            flag2 = False
                            Exit For
                        End If
                    Next
                    ' The old row is closed the day before the activation date, so it does not
                    ' overlap with the new row.
                    If dtrate.Rows.Count <> 0 Then
                        dtrate.Rows(0).Item("endingDate") = DateAdd(DateInterval.Day, -1, CDate(dr.Item("activationdate")))
                        UpdateDataTable(dtrate)
                    End If
                    dtrate = Nothing
                    dtrate = OpenDataTable("Select * from intratemaster where 1=2", "IntRateMaster", True)
                    drRate = dtrate.NewRow
                    drRate.Item("auto") = intAuto
                    intAuto = intAuto + 1
                    drRate.Item("BranchCode") = Me.gBranchCode(dr.Item("AcNo"))
                    drRate.Item("Authorised") = 0
                    drRate.Item("Operator") = 1
                    drRate.Item("Supervisor") = 1
                    drRate.Item("acno") = dr.Item("acno")
                    drRate.Item("Ratetype") = 2
                    ' The new row is dated from mEffectDate, the corrected effective date, and not
                    ' from each activation's own date.
                    drRate.Item("CreationDate") = mEffectDate
                    drRate.Item("startingdate") = mEffectDate
                    drRate.Item("endingDate") = CDate("31-Dec-2099")

                    k = 1
                    flag = True

                    For j As Int32 = 1 To 10
                        ' When the activation lands at position 1, each old slab is moved one
                        ' place down and increased by the amount, skipping any slab at the
                        ' activation's own rate. For example, 20000@11 plus 5000@10 becomes
                        ' 5000@10, 25000@11.
                        If I = 1 Then
                            If j = 1 Then
                                drRate.Item("Amount" & k) = Val(Amount2(j, 1))
                                drRate.Item("Rate" & k) = Val(Amount2(j, 2))
                                k = k + 1
                            Else
                                If Val(Amount(j - 1, 1)) <> 0 And Amount(j - 1, 2) <> dr.Item("fdodintrate") Then
                                    If Amount(j - 1, 2) = dr.Item("fdodintrate") Then
                                        drRate.Item("Amount" & k) = Val(Amount(j - 1, 1)) + CDbl(dr.Item("ActivateAmt"))
                                    Else
                                        drRate.Item("Amount" & k) = Val(Amount(j - 1, 1)) + CDbl(dr.Item("ActivateAmt"))
                                    End If
                                    drRate.Item("Rate" & k) = Val(Amount(j - 1, 2))
                                    k = k + 1
                                End If
                            End If
                        Else
                            flag = False
                            ' When the rate matched an existing slab (flag2), the later slabs stay
                            ' in place with the amount added. For example, 30000@11 becomes
                            ' 35000@11 after 5000@10.
                            If j <= I Then
                                drRate.Item("Amount" & k) = Val(Amount2(j, 1))
                                drRate.Item("Rate" & k) = Val(Amount2(j, 2))
                                k = k + 1
                            ElseIf flag2 Then
                                drRate.Item("Amount" & k) = Val(Amount(j, 1)) + CDbl(dr.Item("ActivateAmt"))
                                drRate.Item("Rate" & k) = Val(Amount(j, 2))
                                k = k + 1
                            Else
                                drRate.Item("Amount" & k) = Val(Amount(I, 1)) + CDbl(dr.Item("ActivateAmt"))
                                drRate.Item("Rate" & k) = Val(Amount(I, 2))
                                k = k + 1
                                I = I + 1
                            End If
                        End If
                    Next
                    ' Slots left with a zero amount or a zero rate (for example, an unused old
                    ' slab that only received the added amount) have their partner column set to
                    ' NULL. Val of DBNull concatenated with "" reads as 0.
                    For j As Int32 = 1 To 10
                        If Val(drRate.Item("Amount" & j) & "") = 0 Then
                            drRate.Item("rate" & j) = System.DBNull.Value
                        End If
                        If Val(drRate.Item("rate" & j) & "") = 0 Then
                            drRate.Item("Amount" & j) = System.DBNull.Value
                        End If
                    Next
                    ' Each activation row is saved immediately, so the next iteration reads this
                    ' new row as the account's newest rate row.
                    dtrate.Rows.Add(drRate)
                    UpdateDataTable(dtrate)

                End If
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ratemasternew", gModuleName, True)
        End Try

    End Sub


End Class
