' Covers data access for TRNOTHPAYMENT, a bulk update of payment details on TDSMaster, and two
' register reports that join payments to transactions, accounts and master tables. Queries are
' assembled as SQL text and run through the inherited OpenDataTable and ExecuteQuery.
' GetIsNullForSQL supplies the null-replacement function name, so the same text works on the
' configured database. Callers' row edits are saved through UpdateDataTable. RsForSupplierRegister
' first chooses which transaction source to join (daily, a single month table, the monthly table,
' or a union) by comparing the date range with the working date.
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dTrnOthPayment
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnOthPayment"
    Protected Const TableName As String = "TRNOTHPAYMENT"
    ''' <summary>
    ''' Returns the payment row for one daily transaction number, date and branch. A non-blank
    ''' sQuery is run instead. Because sQuery is ByRef, a caller that passes a variable holding
    ''' blank text gets the generated query back.
    ''' </summary>
    Public Function GetRecord(ByVal pDailyTrnNo As Integer, ByVal pDailyTrnDate As Object, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TRNOTHPAYMENT " & _
                       "where DailyTRnNo = " & pDailyTrnNo & " and TrnDate = '" & GetDateStringForSQL(pDailyTrnDate, False) & "' and BranchCode = " & pBranchCode
            Else
                sQuery = sQuery
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves whatever inserts, edits and deletions the caller made. No keys are assigned here, so
    ''' new rows keep whatever values the caller set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns rows for one branch and date, leaving out those with status 9. A null status counts
    ''' as 0, so those rows are kept.
    ''' </summary>
    Public Function GetListForDatenBranch(ByVal pDate As Object, ByVal pBranchCode As Integer) As System.Data.DataTable
        Try
            Dim strQuery As String = ""
            strQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from TRNOTHPAYMENT " & _
                                                        "where branchcode = " & pBranchCode & _
                                                        " and trnDate = '" & GetDateStringForSQL(pDate, False) & "' and " & _
                                                        GetIsNullForSQL() & "(status,0) <> 9 "

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDatenBranch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns rows from every branch and date whose status is not 9, including rows with a null
    ''' status.
    ''' </summary>
    Public Function GetList() As System.Data.DataTable
        Try
            Dim strQuery As String = ""
            strQuery = " Select " & dbHelper.GetFieldNames(TableName) & " from TRNOTHPAYMENT where " & _
                                                        GetIsNullForSQL() & "(status,0) <> 9 "

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes payment details onto every TDSMaster row in the date range that has no PaymentDate
    ''' yet. Rows already stamped are left alone, so repeating the call with the same range changes
    ''' nothing further.
    ''' </summary>
    Public Function InsUpdForGov(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pPayDate As Object, ByVal pPayBank As String, ByVal pPayBranch As String, ByVal pPayRemark As String, ByVal pPayOpr As Short, ByVal pDailyAuto As Integer, ByVal pPaymentMode As Short) As Boolean
        Try
            Dim strQuery As String = ""
            ' Text fields are trimmed and their quotes doubled before they are embedded. The
            ' numeric fields are appended as they are.
            strQuery = " Update TDSMaster set PaymentDate = '" & GetDateStringForSQL(pPayDate, False) & "' , " & _
                       "PaymentBank = '" & pPayBank.Trim.Replace("'", "''") & "' , " & _
                       "PaymentBranch = '" & pPayBranch.Trim.Replace("'", "''") & "' , " & _
                       "PaymentRemark = '" & pPayRemark.Trim.Replace("'", "''") & "' , " & _
                       "PaymentOperator = " & pPayOpr & " , " & _
                       "DailyAuto = " & pDailyAuto & " , " & _
                       "PaymentMode  = " & pPaymentMode & " where " & _
                       "TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "' and paymentdate is null  "

            ' The count returned by ExecuteQuery is not used. True is returned whenever no
            ' exception is raised, even if no row was updated.
            ExecuteQuery(strQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists payments booked against GL accounts between StAcno and EnAcno for one tax pattern and
    ''' one branch. Only transactions with status 0 or null, authorised equal to 1 and type below 26
    ''' are included.
    ''' </summary>
    Public Function RsForBankPayRegister(ByVal StAcno As Double, ByVal EnAcno As Double, ByVal StDate As Object, ByVal Endate As Object, ByVal PatternRate As Short, ByVal BranchID As Integer) As DataTable
        Try
            Dim strQuery As String = ""

            ' Only DailyTransactions is joined here, so a payment whose transaction number is not
            ' in that table is not listed.
            strQuery = "select b.*,c.amount,a.glplacno,ac.name ,b.sTaxAmount,ac.currencycode from othpayglplmaster a,trnothpayment b,dailytransactions c,accounts ac  Where a.TaxPatternNo = b.tdstaxpatternno and b.dailytrnNo=c.auto and a.glplacno= ac.acno and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and c.type<26 and a.glplacno between " & StAcno & " and " & EnAcno & " and b.trndate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' and a.taxpatternno=" & PatternRate & " and b.branchcode=" & BranchID
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a register by vendor-code range, tax pattern and branch range. First the transaction
    ''' source is picked into strtrnTable; then one query joins it to payments, accounts and
    ''' vendors.
    ''' </summary>
    Public Function RsForSupplierRegister(ByVal StAcno As Double, ByVal EnAcno As Double, ByVal workingdate As Object, ByVal StDate As Object, ByVal Endate As Object, ByVal PatternRate As Short, ByVal fromBranchId As Integer, ByVal toBranchId As Integer) As DataTable
        Dim strQuery As String = ""
        Dim strtrnTable As String = ""
        Try
            strtrnTable = "MonthlyTransactions"
            ' Applies when neither bound is the working date and both fall in the same calendar
            ' month. In that case the table named by GetTrnMonthTableName for that month is used.
            If CDate(StDate) = CDate(workingdate) Or CDate(Endate) = CDate(workingdate) Then
            Else
                If Month(StDate) = Month(Endate) And CDate(StDate).Year = CDate(Endate).Year Then
                    strtrnTable = GetTrnMonthTableName(StDate, True)
                End If
            End If
            ' Applies when only the end date is the working date and the range stays within one
            ' month. That month's table is unioned with DailyTransactions; UNION also drops
            ' identical rows.
            If CDate(StDate) = CDate(workingdate) Or Not CDate(Endate) = CDate(workingdate) Then
            Else
                If Month(StDate) = Month(Endate) And CDate(StDate).Year = CDate(Endate).Year Then
                    strtrnTable = "( select acno,amount,auto,trndate,status,authorised,type " & _
                                  "from " & GetTrnMonthTableName(StDate, True) & " union "
                    strtrnTable = strtrnTable & " select acno,amount,auto,trndate,status,authorised,type from DailyTransactions) "
                End If

            End If
            ' For a range across months that does not end on the working date, the source falls
            ' back to MonthlyTransactions.
            If Month(StDate) <> Month(Endate) Then
                If Not CDate(Endate) = CDate(workingdate) Then
                    strtrnTable = "MonthlyTransactions"
                End If
            End If
            ' A range that crosses a month or year boundary and ends on the working date unions
            ' MonthlyTransactions with DailyTransactions.
            If Month(StDate) <> Month(Endate) Or CDate(StDate).Year <> CDate(Endate).Year Then
                If CDate(Endate) = CDate(workingdate) Then
                    strtrnTable = "( select acno,amount,auto,trndate,status,authorised,type " & _
                                  "from MonthlyTransactions union "
                    strtrnTable = strtrnTable & " select acno,amount,auto,trndate,status,authorised,type from DailyTransactions) "
                End If

            End If
            ' This check runs last, so it overrides every earlier choice. With the working date on
            ' the 15th, a range from the 3rd to the 15th of that month gives the month table
            ' unioned with daily, while a range from the 15th to the 15th reads DailyTransactions
            ' only.
            If CDate(StDate) = CDate(Endate) And CDate(StDate) = CDate(workingdate) Then
                strtrnTable = "DailyTransactions"
            End If

            ' Payments are matched to transactions on both auto number and date, and to vendors
            ' through vendorcode. In this query, StAcno and EnAcno bound vendor codes, not account
            ' numbers.
            strQuery = "select b.*,c.acno,ac.name,c.amount,b.sTaxAmount,ac.currencycode,VM.Name SupplierName  " & _
                " from trnothpayment b," & strtrnTable & " c,accounts ac,VendorMaster VM  " & _
                " Where b.dailytrnNo=c.auto and b.trndate = c.trndate and c.acno = ac.acno and b.vendorcode = VM.Code  " & _
                "and " & GetIsNullForSQL() & "(c.status,0)=0 and c.authorised=1 and c.type<26" & _
                " and b.vendorcode between " & StAcno & " and " & EnAcno & " and b.trndate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & _
                "' and VM.defaulttaxpattern=" & PatternRate & " and b.branchcode between " & fromBranchId & " and " & toBranchId

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RsForSupplierRegister", gModuleName, True)
        End Try
    End Function
End Class
