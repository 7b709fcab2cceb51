' Checks whether an account can be closed and stores its closing records. Each check runs one
' query against a related table (clearing, inward cheques, loans, bills, standing instructions,
' chequebooks, liens, deposit interest payouts) and returns True when a matching row is found.
' Most checks take the account number as a parameter, but FindIfChqInBooking reads the AcNo and
' CloseDate properties, so set those first. AcClosing rows are read through GetRecord and the list
' methods and saved through InsertUpdateRecord. A second group of methods marks accounts of one
' type in MarkForAcclose, then lists and updates those marks per branch.
Option Strict Off
Option Explicit On

Imports System.Text


Public Class dAcClosing
    Inherits DataCommon

    ''' <summary>
    ''' Backing values for AcNo and CloseDate; FindIfChqInBooking is the only method here that reads
    ''' them, so they act as its input state.
    ''' </summary>
    Private mvarAcNo As Long
    Private mvarCloseDate As Date


    ' VcFieldDelimiter = "^"    A VARIABLE THAT HOLDS THE SYMBOL OF THE FIELD DELIMITER AS ^ as str
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block so that wrapped errors identify this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAcClosing"

    ''' <summary>
    ''' Used as the table name for OpenDataTable and, in GetRecordByAuto, for the default select
    ''' query.
    ''' </summary>
    Private Const TableName As String = "AcClosing"
    Private Const TableNameB As String = "AcClosing"

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property CloseDate() As Date
        Get
            CloseDate = mvarCloseDate
        End Get
        Set(ByVal Value As Date)
            mvarCloseDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts clearing transactions for AcNo with status 0 that are either dated on CloseDate
    ''' (authorised 0 or 1) or dated on or before CloseDate and authorised. A null or DBNull scalar
    ''' counts as 0. With Option Strict Off, the Object result is compared with 0 by late binding. A
    ''' zero count reaches End Function, which returns the default False.
    ''' </summary>
    Public Function FindIfChqInBooking() As Boolean
        Dim lngCount As Object
        Try
            lngCount = ExecuteScalar(" Select count(*) from Clearingtransactions where acno=" & AcNo & _
             " and ((trndate = '" & GetDateStringForSQL(CloseDate.ToString) & "'  and status=0 and (authorised=0 or authorised = 1)) " & _
             " or   (trndate<='" & GetDateStringForSQL(CloseDate.ToString) & "'  and status=0 and authorised=1))")
            If lngCount Is Nothing OrElse IsDBNull(lngCount) Then lngCount = 0
            If lngCount > 0 Then Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindIfChqInBooking", gModuleName)
        Finally
            lngCount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts unauthorised inward cheque rows for pAcNo whose status, with null read as 0, is not
    ''' 9. Unlike FindIfChqInBooking, it uses only its parameter and returns False explicitly when
    ''' the count is zero.
    ''' </summary>
    Public Function FindIfChqIssueUnauthorised(ByVal pAcNo As Long) As Boolean
        Dim lngCount As Object
        Try
            lngCount = ExecuteScalar(" select count(*) from customerinwardchqtrn where authorised=0 and " & _
            GetIsNullForSQL() & "(status,0)<>9" & _
            " and acno=" & pAcNo)
            If lngCount Is Nothing OrElse IsDBNull(lngCount) Then lngCount = 0
            If lngCount > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindIfChqIssueUnauthorised", gModuleName)
        Finally
            lngCount = Nothing
        End Try
    End Function

    Public Function FindDrInterest() As Decimal

        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindDrInterest", gModuleName)
        End Try
    End Function

    Public Function FindPenalInterest() As Decimal
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindPenalInterest", gModuleName)
        End Try
    End Function

    Public Function FindCrInterest() As Decimal
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindCrInterest", gModuleName)
        End Try
    End Function

    Public Function FindPendingCharges() As Decimal
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindPendingCharges", gModuleName)
        End Try
    End Function

    Public Function FindShadowBalance() As Decimal
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindShadowBalance", gModuleName)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Collects still-open OCC entries for the account, joined to billscontrol for their calling
    ''' code, and returns them through pNumberList as "code/number/year" items separated by ", ".
    ''' For example, rows (A,12,7) and (A,15,8) give "A/12/7, A/15/8". When no rows match, the
    ''' function returns False and leaves pNumberList untouched.
    ''' </summary>
    Public Function IsOCCPending(ByVal pAcno As Double, ByVal pCloseDate As Date, _
    ByRef pNumberList As String) As Boolean
        Dim dtp As New DataTable
        Dim sb As New StringBuilder()
        Dim strsql As String
        Dim intI As Integer
        Dim dr As DataRow
        strsql = " Select b.CallingCode,a.occno,a.year  from occ a , billscontrol b  where   a.acno = " & pAcno & _
        " and a.status in (0,1,2,3,4,5,11)  and a.type = b.code "
        Try
            ' The Exit Function below still passes through Finally, so the table is cleared and
            ' disposed on every path.
            dtp = OpenDataTable(strsql, dtp, TableName)

            If dtp.Rows.Count = 0 Then
                IsOCCPending = False
                Exit Function
            End If

            intI = 0

            ' intI only tells the first row from the rest, so the separator goes between items and
            ' never before the first one.
            For Each dr In dtp.Rows
                intI = intI + 1
                If intI = 1 Then
                    sb.Append(dr.Item(0).ToString & "/" & dr.Item(1).ToString & "/" & dr.Item(2).ToString)
                Else
                    sb.Append(", " & dr.Item(0).ToString & "/" & dr.Item(1).ToString & "/" & dr.Item(2).ToString)
                End If
            Next

            pNumberList = sb.ToString()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOCCPending", gModuleName)
        Finally
            If dtp IsNot Nothing Then
                dtp.Rows.Clear()
                dtp.Clear()
                dtp.Dispose()
                dtp = Nothing
            End If

            If sb IsNot Nothing Then
                sb.Length = 0
                sb = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like IsOCCPending but reads the obc table, and its open-status list also includes 10.
    ''' pCloseDate is declared as Object here.
    ''' </summary>
    Public Function IsOBCPending(ByVal pAcno As Double, ByVal pCloseDate As Object, _
    ByRef pNumberList As String) As Boolean
        Dim dtp As New DataTable
        Dim sb As New StringBuilder()
        Dim strsql As String
        Dim intI As Integer
        Dim dr As DataRow
        strsql = " Select b.callingcode,a.obcno,a.year  from obc a, billscontrol b where   a.acno = " & pAcno & _
            " and a.status in (0,1,2,3,4,5,10,11)  " & _
            "and a.type = b.code "
        Try
            dtp = OpenDataTable(strsql, dtp, TableName)

            If dtp.Rows.Count = 0 Then
                IsOBCPending = False
                Exit Function
            End If

            intI = 0

            For Each dr In dtp.Rows
                intI = intI + 1
                If intI = 1 Then
                    sb.Append(dr.Item(0).ToString & "/" & dr.Item(1).ToString & "/" & dr.Item(2).ToString)
                Else
                    sb.Append(", " & dr.Item(0).ToString & "/" & dr.Item(1).ToString & "/" & dr.Item(2).ToString)
                End If
            Next

            pNumberList = sb.ToString()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOBCPending", gModuleName)
        Finally
            If dtp IsNot Nothing Then
                dtp.Rows.Clear()
                dtp.Clear()
                dtp.Dispose()
                dtp = Nothing
            End If

            If sb IsNot Nothing Then
                sb.Length = 0
                sb = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any loandetails row for the account has fewer paid instalments than its
    ''' instalment count. For example, 10 paid out of 12 counts as pending.
    ''' </summary>
    Public Function IsLoanPending(ByVal pAcno As Double) As Boolean
        Dim strSQL As String
        Dim lngCount As Object
        Try
            lngCount = ExecuteScalar("Select Count(*) from loandetails where paidinstalment <  NumberofInst and acno = " & pAcno)
            If lngCount Is Nothing OrElse IsDBNull(lngCount) Then lngCount = 0
            If lngCount > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoanPending", gModuleName)
        Finally
            lngCount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the account's AcClosing rows whose status is not 9 and whose closing is not yet
    ''' authorised. A caller-supplied sQuery replaces the default query, and this method does not
    ''' write the built query back into sQuery.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As String = "") As DataTable
        Dim dtp As DataTable
        Dim strSQL As String

        If sQuery = "" Then strSQL = dbHelper.GetSelectQuery("acClosing") & " where AcNo = " & pAcno & " and status<> 9 and isClosingAuthorised = 0 " Else strSQL = sQuery

        Try
            dtp = OpenDataTable(strSQL, TableName)
            Return dtp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads one AcClosing row by its Auto key. When sQuery is blank, the built query is assigned
    ''' back through the ByRef parameter, so the caller's variable then holds the SQL that was run.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal AutoNo As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & AutoNo
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Numbers each newly added row before saving the table. GetNextAutoNo supplies the first
    ''' number, and each Added row takes the next value in row order. For example, a start of 40 and
    ''' three added rows give Auto values 40, 41 and 42. Modified or deleted rows keep their Auto.
    ''' UpdateDataTable then saves all pending changes and its result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim inti As Integer
        Dim returnvalue As Boolean
        Try
            inti = GetNextAutoNo("AcClosing")
            Dim dr As DataRow

            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = inti
                    inti = inti + 1
                End If
            Next

            returnvalue = UpdateDataTable(dt)
            Return returnvalue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dtj As New DataTable
        Dim strSQL As String
        strSQL = dbHelper.GetSelectQuery("acClosing")
        Try
            GetList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


    Public Function GetUnAuthorisedList() As DataTable
        Dim dtj As New DataTable
        Dim strSQL As String

        ' Returns every AcClosing row with status 0, with no account or branch filter.
        strSQL = dbHelper.GetSelectQuery("acClosing") & " where status = 0"
        Try
            GetUnAuthorisedList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists closings for pBranchCode that have a closing date and operator set, are not yet
    ''' authorised and do not have status 9, together with the operator's alpha code. The branch
    ''' record is read first and its row 0 is accessed directly.
    ''' </summary>
    Public Function GetUnAuthoListForAcClose(ByVal pBranchCode As Integer, Optional ByVal pSpr As Short = 0) As DataTable
        Dim dtj As New DataTable
        Dim dtp As New DataTable
        Dim strSQL As String
        Dim intUserdeptcode As Integer
        Dim objdBranchMaster As New dBranchMaster
        Dim qrydeptstr As String = ""
        Try
            dtp = objdBranchMaster.GetRecord(pBranchCode)
            If Not IsDBNull(dtp.Rows(0).Item("UserDeptWiseAutho")) Then
                ' When the branch authorises by user department, only closings entered by
                ' operators in the same department as user pSpr are listed. If that user has no
                ' department (null or 0), an empty table is returned at once.
                If dtp.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    Dim objUserdeptcode As Object = ExecuteScalar("select userdeptcode from users where code=" & pSpr)
                    If objUserdeptcode Is Nothing OrElse IsDBNull(objUserdeptcode) Then objUserdeptcode = 0
                    intUserdeptcode = objUserdeptcode
                    If intUserdeptcode > 0 Then
                        qrydeptstr = " and u.userdeptcode=" & intUserdeptcode & " "
                    Else
                        GetUnAuthoListForAcClose = New DataTable
                        Exit Function
                    End If
                End If
            End If
            ' The inner joins act as filters: one keeps closings whose operator exists in users,
            ' and the other keeps accounts whose ClosingBranch is the given branch.
            strSQL = " Select a.auto, c.AcNo,c.Name,a.ClosingDate,c.BranchCode, " & _
                     " u.alphacode as operator " & _
                     " from acClosing a" & _
                     " Inner join users u " & _
                     " on a.closingdate is not null and a.IsClosingAuthorised = 0 " & _
                     " and a.closingoperator is not null and a.closingoperator = u.code " & qrydeptstr & _
                     " Inner join accounts c " & _
                     " on c.ClosingBranch=" & pBranchCode & " and a.acno=c.acno and a.status<> 9 "
            GetUnAuthoListForAcClose = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoListForAcClose", gModuleName)
        Finally
            If dtp IsNot Nothing Then
                dtp.Rows.Clear()
                dtp.Clear()
                dtp.Dispose()
                dtp = Nothing
            End If
            objdBranchMaster = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns status-0 AcClosing rows that belong to the given GroupId.
    ''' </summary>
    Public Function GetListForGroup(ByVal pGroupId As Short) As DataTable
        Dim dtj As New DataTable
        Dim strSQL As String

        strSQL = dbHelper.GetSelectQuery("acClosing") & " where status = 0 and GroupId = " & pGroupId
        Try
            GetListForGroup = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counts standing instructions where the account is either the credit or the debit side and
    ''' the indicator is not 9. A zero count falls through to the default False.
    ''' </summary>
    Public Function FindSIEntries(ByVal pAcno As Long) As Boolean
        Dim dtj As Object
        Try
            dtj = ExecuteScalar("select count(*) from standinginstruction where (creditacno=" & pAcno & _
                        " or debitacno=" & pAcno & ") and indicator<>9")
            If dtj Is Nothing OrElse IsDBNull(dtj) Then dtj = 0
            If dtj > 0 Then Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName)
        Finally
            dtj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds interest payouts from another live deposit that are paid into pAcno; rows paying into
    ''' their own deposit account are excluded. The query returns an account number, not a count, so
    ''' a positive scalar means a payout exists.
    ''' </summary>
    Public Function IsDepositPending(ByVal pAcno As Double) As Boolean
        Dim dtj As Object
        Dim strSQL As String
        Try
            dtj = ExecuteScalar(" select i.AcNo from interestpaymentdetail i " & _
                        "Inner Join depositmaster d " & _
                        " on i.acno= d.acno and i.depositnumber = d.depositnumber and i.paytoacno = " & pAcno & _
                        " and i.status <> 9 and i.acno <> i.paytoacno  and d.status <> 9  ")
            If dtj Is Nothing OrElse IsDBNull(dtj) Then dtj = 0
            If dtj > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDepositPending", gModuleName)
        Finally
            dtj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sums uncollected pending charges for the account, grouped by charge number, profit-and-loss
    ''' account and charge description. Both a null and a 0 iscollected count as uncollected.
    ''' </summary>
    Public Function GetPedingChargesForVchGen(ByVal pAcNo As Double) As DataTable
        Dim dtp As DataTable
        Dim strSQL As String
        Try
            strSQL = " select p.Chargesno,PLACNo,c.description,sum(PendingAmount) as PendingChg" & _
            " from pendingcharges  p,chargesmaster c " & _
             " where acno = " & pAcNo & " and p.chargesno =c.chargesno and (iscollected is null or iscollected = 0)" & _
            " group by p.Chargesno,PLACNo,c.description "
            dtp = OpenDataTable(strSQL, TableName)
            Return dtp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Like FindSIEntries, but it reads the instruction Code and treats a null indicator as 0. True
    ''' depends on that Code being greater than zero.
    ''' </summary>
    Public Function IsSIPending(ByVal pAcno As Double) As Boolean
        Dim dtp As Object
        Try
            dtp = ExecuteScalar(" select Code from StandingInstruction" & _
            " where (CreditAcno =" & pAcno & " or debitAcno = " & pAcno & ") " & _
            " and " & GetIsNullForSQL() & "(Indicator,0) <> 9 ")
            If dtp Is Nothing OrElse IsDBNull(dtp) Then dtp = 0
            If dtp > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSIPending", gModuleName)
        Finally
            dtp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds a chequebook for the account whose used pages, with nulls read as 0, differ from its
    ''' total pages. A positive cheque number is taken to mean an unfinished book is still issued.
    ''' </summary>
    Public Function IsChequebookPending(ByVal pAcno As Double) As Boolean
        Dim dtp As Object
        Try
            dtp = ExecuteScalar(" select chequenumber from ChequeBook" & _
            " where Acno =" & pAcno & " and " & GetIsNullForSQL() & "(pages,0) <> " & GetIsNullForSQL() & "(usedpages,0)" & _
             " and Indicator <> 9 ")
            If dtp Is Nothing OrElse IsDBNull(dtp) Then dtp = 0
            If dtp > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChequebookPending", gModuleName)
        Finally
            dtp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks for a lien recorded against this account through LienForAccount with an indicator
    ''' other than 9. A positive returned acno means a lien exists.
    ''' </summary>
    Public Function IsLienPending(ByVal pAcno As Double) As Boolean
        Dim dtp As Object
        Try
            dtp = ExecuteScalar(" select acno from lien" & _
            " where LienForAccount = " & pAcno & _
             " and Indicator <> 9 ")
            If dtp Is Nothing OrElse IsDBNull(dtp) Then dtp = 0
            If dtp > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLienPending", gModuleName)
        Finally
            dtp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one row of loan details for the account, limited to accounts with basetype 5.
    ''' IrregularInstalment counts schedule rows paid after their instalment date, and is 0 when
    ''' there are none. interestwaiver and chargeswaiver are always returned as 0 for the caller to
    ''' fill in.
    ''' </summary>
    Public Function getLoanCRMDetails(ByVal dblAcno As Double) As DataTable
        Dim dtpLoanCRMDetails As DataTable
        Dim strSQL As String
        Try
            strSQL = "select a.currencycode,a.Acno,a.customernumber," & GetIsNullForSQL() & "(c.basetype,0) as basetype," & _
            GetIsNullForSQL() & "(cl.description,'') as customertype,at.alphacode ,a.Name,  " & _
            GetIsNullForSQL() & "(principle,0) as  principle,l.instalmentamount," & _
            GetIsNullForSQL() & "(duepenal,0) as Penal, " & _
            " numberofinst," & GetIsNullForSQL() & "((select count(*) from loanrepaymentsschedule ls " & _
            " where ls.acno=a.acno and paymentdate > instalmentdate group by acno),0)  as " & _
            " IrregularInstalment,  " & _
            " l.firstinstdate, l.loanmaturitydate, a.openingdate, ClosingDate,loanmaturitydate,a.ClosingDate," & _
            GetIsNullForSQL() & "(a.status,0) as status,l.installmenttype,  " & _
            " 0 as interestwaiver,0 as chargeswaiver from accounts a inner join loandetails l on a.acno =l.acno " & _
            " inner join customer c on a.customernumber =c.code inner join customertypecontrol cl on cl.customertype =c.basetype" & _
            " inner join accounttype at on a.actype =at.code and a.currencycode =a.currencycode  " & _
            " where a.basetype = 5 And a.acno = " & dblAcno
            getLoanCRMDetails = OpenDataTable(strSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLoanCRMDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies the loan's closing details into LoanCRMDetail with INSERT ... SELECT and no column
    ''' list, so the select order must match that table's column order. CloseDelayDays is the day
    ''' count from maturity to closing; for example, a closing 10 days after maturity gives 10, and
    ''' an earlier closing gives a negative value.
    ''' </summary>
    Public Function InsertRecordintoLoanCRMDetail(ByVal dblacno As Double) As Boolean
        Dim strsql As String
        Try
            strsql = "insert into LoanCRMDetail " & _
            "  select a.Acno,a.customernumber,c.basetype,c.customertype,a.actype ,a.Name," & _
            "ClosingDate,principle ,numberofinst,  l.instalmentamount,l.loanmaturitydate,duepenal as Penal," & _
            "datediff(d, loanmaturitydate,a.ClosingDate) as CloseDelayDays , " & _
            " isnull((select count(*) from loanrepaymentsschedule ls " & _
            " where ls.acno=a.acno and paymentdate > instalmentdate group by acno),0)  as  " & _
            "IrregularInstalment,  0 as interestwaiver,0 as chargeswaiver,l.firstinstdate" & _
            " from accounts a inner join loandetails l on a.acno =l.acno " & _
            " inner join customer c  on a.customernumber =c.code" & _
            " where a.acno = " & dblacno
            ExecuteQuery(strsql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecordintoLoanCRMDetail", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Marks accounts of type intActype that had more than intDays authorised open inward returns
    ''' during the quarter containing dtTrndate. For example, intDays 3 marks an account with 4
    ''' returns but not one with 3. Each new mark is stored with dtTrndate and status 0.
    ''' </summary>
    Public Function GetInwardReturnListForMarkAcclose(ByVal dtTrndate As DateTime, ByVal intActype As Integer, ByVal intDays As Integer) As Boolean
        Dim strsql As String
        Dim dtQuearterEnd As DateTime
        Dim dtQuearterSt As DateTime
        Try
            ' The quarter start and end passed here set the between-window used in the query
            ' below.
            GetQuarterStEnDate(dtTrndate, dtQuearterSt, dtQuearterEnd)

            ' The not-in-markforacclose filter stops an account from being inserted twice, both
            ' across repeated runs and across the three marking methods.
            strsql = "insert into  MarkForAcclose  " & _
            "select acno,'" & GetDateStringForSQL(dtTrndate) & "',0 from (select a.acno,count(*) as count" & _
             " from accounts a inner join inwardreturn i" & _
             " on a.acno =i.acno and a.status <> 9 and  a.actype = " & intActype & _
             " and i.authorised=1 and i.status =0 where trndate between '" & _
             GetDateStringForSQL(dtQuearterSt) & "' and '" & _
              GetDateStringForSQL(dtQuearterEnd) & "' " & _
             " and a.acno not in(select acno from markforacclose)" & _
             " group by a.acno having count(*) > " & intDays & ") b"
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInwardReturnListForMarkAcclose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as the inward version, but it counts rows in outwardreturn.
    ''' </summary>
    Public Function GetOutwarddReturnListForMarkAcclose(ByVal dtTrndate As DateTime, ByVal intActype As Integer, ByVal intDays As Integer) As Boolean
        Dim strsql As String
        Dim dtQuearterEnd As DateTime
        Dim dtQuearterSt As DateTime
        Try
            GetQuarterStEnDate(dtTrndate, dtQuearterSt, dtQuearterEnd)

            strsql = "insert into  MarkForAcclose  " & _
            "select acno,'" & GetDateStringForSQL(dtTrndate) & "',0 from (select a.acno,count(*) as count" & _
             " from accounts a inner join outwardreturn i" & _
             " on a.acno =i.acno and a.status <> 9 and  a.actype = " & intActype & _
             " and i.authorised=1 and i.status =0 where trndate between '" & _
             GetDateStringForSQL(dtQuearterSt) & "' and '" & _
              GetDateStringForSQL(dtQuearterEnd) & "' " & _
             " and a.acno not in(select acno from markforacclose)" & _
             " group by a.acno having count(*) > " & intDays & ") b"
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutwarddReturnListForMarkAcclose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For each account of the type, finds the earliest day in the quarter when its closing balance
    ''' was below WITHBALLIMIT. The account is marked if that day is more than intDays before
    ''' dtTrndate. For example, a first low day 40 days earlier with intDays 30 is marked.
    ''' </summary>
    Public Function GetMinBalanceListForMarkAcclose(ByVal dtTrndate As DateTime, ByVal intActype As Integer, ByVal intDays As Integer) As Boolean
        Dim strsql As String
        Dim dtQuearterEnd As DateTime
        Dim dtQuearterSt As DateTime
        Try
            GetQuarterStEnDate(dtTrndate, dtQuearterSt, dtQuearterEnd)

            strsql = "insert into  MarkForAcclose  " & _
            "select acno,'" & GetDateStringForSQL(dtTrndate) & "',0 from (" & _
            "select * from (select min(TRNDATE) as trndate ,A.ACNO from accounts a inner join balances b" & _
             " on a.acno =b.acno and a.status <> 9 " & _
             " AND a.actype =" & intActype & " INNER JOIN ACCOUNTMASTER AM ON AM.ACNO =A.ACNO AND B.CLOSINGBALANCE <" & _
             " WITHBALLIMIT where trndate between '" & _
            GetDateStringForSQL(dtQuearterSt) & "' and '" & _
              GetDateStringForSQL(dtQuearterEnd) & "'" & _
             " and a.acno not in(select acno from markforacclose) " & _
             " GROUP BY A.ACNO) b where datediff(day,b.trndate,'" & _
             GetDateStringForSQL(dtTrndate) & "') > " & intDays & " ) c "
            ExecuteQuery(strsql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalanceListForMarkAcclose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns every row of MarkAccloseParameter unfiltered.
    ''' </summary>
    Public Function getlistMarkAcloseParameter() As DataTable
        Dim str As String
        Dim dtp As DataTable
        Try
            str = "select * from MarkAccloseParameter"
            dtp = OpenDataTable(str)
            getlistMarkAcloseParameter = dtp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutwarddReturnListForMarkAcclose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts of the branch whose mark is still pending, meaning status 0 or null, with
    ''' opening and last-operation dates taken from accountmaster.
    ''' </summary>
    Public Function getlistMarkAclose(ByVal intbranchcode As Integer) As DataTable
        Dim str As String
        Dim dtp As DataTable
        Try
            str = "select a.acno,a.name,a.openingdate,lastoperationdate" & _
            " from MarkForAcclose  m" & _
            " inner join accounts a on  m.acno =a.acno inner join accountmaster am on a.acno =am.acno " & _
            " where " & GetIsNullForSQL() & "(m.status ,0)=0 and a.branchcode =" & intbranchcode
            dtp = OpenDataTable(str)
            getlistMarkAclose = dtp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistMarkAclose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' An indicator of 1 sets the mark to status 1; any other value sets it to 9. The update
    ''' applies to every MarkForAcclose row for the account, and either new status removes the
    ''' account from getlistMarkAclose.
    ''' </summary>
    Public Function UpdateMarkForAcclose(ByVal dblacno As Double, ByVal bytIndicator As Byte) As Boolean
        Dim str As String
        Try
            If bytIndicator = 1 Then
                str = "Update MarkForAcclose set status =1 where acno = " & dblacno
            Else
                str = "Update MarkForAcclose set status =9 where acno = " & dblacno
            End If

            ExecuteQuery(str)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistMarkAclose", gModuleName)
        End Try
    End Function
End Class
