' Reads and updates VAT payment rows in TrnVATPayment through the DataCommon helpers, building
' each SQL statement as a string and returning DataTables. The lookups fetch one transaction by
' number, date and branch, list rows for a date and branch, total unpaid VAT per transaction date,
' group paid rows into payment batches, and join VAT rows to daily transactions for a bank payment
' register. InsUpdForGov writes payment details onto unpaid rows in a date range, so those dates
' drop out of GetListForPayment afterwards. Each method catches any exception, wraps it with its
' method name and gModuleName, and rethrows it.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Public Class dTrnVATPayment
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnUtility"
    Protected Const TableName As String = "TrnVATPayment"
    Const vcPaymentAuthorised As Int16 = 2,
           vcPaymentUnAuthorised As Int16 = 1

    ''' <summary>
    ''' If sQuery is supplied, its text replaces the built query and the three key parameters are
    ''' ignored. Otherwise the query selects the table's field list for one daily transaction number
    ''' on one date at one branch. pDailyTrnDate goes through CDate, so a value that cannot convert
    ''' to a date raises an error, which is wrapped and rethrown.
    ''' </summary>
    Public Function GetRecord(ByVal pDailyTrnNo As Int16, ByVal pDailyTrnDate As Object,
                              ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQL As String
        Try
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & "  " &
                    "from TrnVATPayment where DailyTRnNo = " & pDailyTrnNo &
                    " and TrnDate = '" & GetDateStringForSQL(CDate(pDailyTrnDate)) & "' " &
                    "and BranchCode = " & pBranchCode
            Else
                sSQL = CStr(sQuery)
            End If
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName))
        End Try
    End Function

    ''' <summary>
    ''' Passes rs to the shared UpdateDataTable helper and returns that helper's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName))
        End Try
    End Function

    ''' <summary>
    ''' Returns rows for one branch and transaction date, leaving out status 9. The null-substitute
    ''' text goes directly before "(status,0)", so a null status counts as 0 and the row is kept.
    ''' </summary>
    Public Function GetListForDatenBranch(ByVal pDate As Object, ByVal pBranchCode As Integer) As DataTable
        Dim strQuery As String
        Try
            strQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from TrnVATPayment " & _
                       "where branchcode = " & pBranchCode & " and trnDate = '" & GetDateStringForSQL(CDate(pDate)) & "' " & _
                       "and " & GetIsNullForSQL & "(status,0) <> 9 "
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForDatenBranch", gModuleName))
        End Try
    End Function
    ''' <summary>
    ''' Uses the same status filter as GetListForDatenBranch but covers every branch and date.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim strQuery As String
        Try
            strQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from TrnVATPayment " & _
                       "where " & GetIsNullForSQL & "(status,0) <> 9 "
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetList", gModuleName))
        End Try
    End Function


    ''' <summary>
    ''' Stamps the payment fields on rows whose TrnDate lies in the inclusive range and whose
    ''' PaymentDate is still null. Rows that are already paid are left alone, so calls with
    ''' overlapping ranges change only rows that are still unpaid. No branch or status filter
    ''' applies. Single quotes in bank, branch and remark are doubled so each value stays inside its
    ''' SQL literal. The method returns True whenever ExecuteQuery does not throw, even if no row
    ''' matched.
    ''' </summary>
    Public Function InsUpdForGov(ByVal pStartDate As Object, ByVal pEndDate As Object,
                                 ByVal pPayDate As Object, ByVal pPayBank As String,
                                 ByVal pPayBranch As String, ByVal pPayRemark As String,
                                 ByVal pPayOpr As Int16, ByVal pDailyAuto As Int32,
                                 ByVal pPaymentMode As Int16) As Boolean
        Dim sSQL As String
        Try
            sSQL = " Update TrnVATPayment set PaymentDate = '" & GetDateStringForSQL(pPayDate) & "' ," &
                   " PaymentBank = '" & Replace(pPayBank, "'", "''") & "' , PaymentBranch = '" & Replace(pPayBranch, "'", "''") & "' ," &
                   " PaymentRemark = '" & Replace(pPayRemark, "'", "''") & "' , PaymentOperator = " & pPayOpr & " , " &
                   "DailyAuto = " & pDailyAuto & " , PaymentMode  = " & pPaymentMode &
                   " where TrnDate between '" & GetDateStringForSQL(pStartDate) & "' and " &
                   "'" & GetDateStringForSQL(pEndDate) & "'  and paymentdate is null  "
            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsUpdForGov", gModuleName))
        End Try

    End Function
    ''' <summary>
    ''' Joins pattern master, VAT rows and daily transactions, matching the VAT row's DailyTrnNo to
    ''' the transaction's auto. A transaction must have status 0 or null, authorised 1 and type
    ''' below 26. The account and date bounds are inclusive, so StAcno 100 with EnAcno 200 includes
    ''' accounts 100 and 200. The result holds every VAT column plus the transaction amount and GL
    ''' account.
    ''' </summary>
    Public Function RsForBankPayRegister(ByVal StAcno As Double, ByVal EnAcno As Double, ByVal StDate As Object,
                                         ByVal Endate As Object, ByVal PatternRate As Int16, ByVal BranchID As Integer) As DataTable
        Dim strQuery As String
        Try
            strQuery = "select b.*,c.amount,a.glplacno  from " &
                          "othpayglplmaster a,TrnVATPayment b,dailytransactions c " &
                          " Where a.TaxPatternNo = b.VATpatternno  and b.dailytrnNo=c.auto " &
                          " and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and c.type<26 " &
                          " and a.glplacno between " & StAcno & " and " & EnAcno & _
                          " and b.trndate between '" & GetDateStringForSQL(StDate) & "' and '" & GetDateStringForSQL(Endate) & "' and a.taxpatternno=" & PatternRate & _
                          " and b.branchcode=" & BranchID
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RsForBankPayRegister", gModuleName))
        End Try

    End Function
    ''' <summary>
    ''' Reads the branch master row first. Rows(0) requires that the branch exists, and this holds
    ''' for the default of 0 too. When the branch has UserDeptWiseAutho = 1, a user pSpr with no
    ''' department (0 or null) gets an empty table straight away: the GoTo skips the main query. Any
    ''' other department code becomes an extra filter on the operator's department.
    ''' </summary>
    Public Function GetListForPayToGovAuto(Optional ByVal pBranchCode As Int32 = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim strQuery As String
        Dim dtList As New DataTable
        Dim UserWiseAuthoDept As Integer
        Dim bmRec As dBranchMaster = New dBranchMaster
        Dim pUserWiseCondn As String = ""
        Try
            dtList = bmRec.GetRecord(pBranchCode)
            If Not IsDBNull(dtList.Rows(0).Item("UserDeptWiseAutho")) Then
                If dtList.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    UserWiseAuthoDept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                    If UserWiseAuthoDept > 0 Then
                        pUserWiseCondn = " and u.userdeptcode=" & UserWiseAuthoDept & " "
                    Else
                        dtList = New DataTable()
                        GoTo Mlabel
                    End If
                End If
            End If

            ' Groups rows with no paymentsup and a non-null status other than 9 into payment
            ' batches, giving a count and a VAT total for each. Unpaid rows form their own group
            ' with a null payment date.
            strQuery = "select count(*) as TotalRecord , sum(VATAmount) as TotalAmount,paymentdate, " & _
                        "paymentbank,paymentbranch,paymentRemarks, u.alphacode as operator " & _
                        "from TrnVATPayment a left outer join users u on a.paymentopr = u.code " & _
                        "Where paymentsup Is Null and (status is not null and " & GetIsNullForSQL() & "(status,0) <> 9) " & pUserWiseCondn & _
                        " group by paymentdate,paymentbank,paymentbranch,paymentremarks, u.AlphaCode"
            dtList = OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForPayToGovAuto", gModuleName))
        End Try
Mlabel: Return dtList

    End Function
    ''' <summary>
    ''' Totals unpaid, non-9 rows per transaction date across all branches. HAVING drops dates whose
    ''' VAT sum is zero or negative: dates with entries of 50 and -50 are not listed.
    ''' </summary>
    Public Function GetListForPayment(ByVal lgBranchCode As Int32, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim strQuery As String
        Dim dtList As DataTable
        Try
            strQuery = "select trndate as TRN_Date,count(*) as No_of_TRN, sum(VATamount) as VAT_Amount " & _
                "from TrnVATPayment where paymentdate is null " & _
                "and trndate between '" & GetDateStringForSQL(pStartDate) & "' " & _
                " and '" & GetDateStringForSQL(pEndDate) & "' " & _
                " and " & GetIsNullForSQL() & "(status,0) <> 9 group by trndate having sum(VATAmount)>0 "
            dtList = OpenDataTable(strQuery, TableName)

            Return dtList
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForPayment", gModuleName))
        End Try
    End Function

    ''' <summary>
    ''' Totals VAT by payment date, bank and branch for transaction dates in the range, ordered by
    ''' payment date. Rows with reversalind 7 are left out, and a null reversalind counts as 0 and
    ''' is kept.
    ''' </summary>
    Public Function GetVATPaymentSummary(ByVal pStDt As Object, ByVal pEndDt As Object) As DataTable
        Dim strQuery As String
        Dim dtList As DataTable
        Try
            strQuery = " select a.paymentdate,sum(a.VATamount) as VATamount ,  a.paymentbank,a.paymentbranch " & _
                       "from TrnVATPayment a  where a.trndate between '" & GetDateStringForSQL(pStDt) & "' and '" & GetDateStringForSQL(pEndDt) & "' " & _
                       " and " & GetIsNullForSQL() & "(reversalind,0)<>7 " & _
                       "group by a.paymentdate,a.paymentbank,a.paymentbranch order by a.paymentdate "
            dtList = OpenDataTable(strQuery, TableName)

            Return dtList
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetVATPaymentSummary", gModuleName))
        End Try
    End Function
End Class
