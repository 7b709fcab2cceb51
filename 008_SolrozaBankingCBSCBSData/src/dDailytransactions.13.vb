' Applies posted daily-transaction data to related tables: it inserts loan-detail rows, stamps
' cheque numbers, dates and particulars on DailyTransactions rows, and adjusts PPFMaster balances.
' It also returns MICR and inward-clearing lists for authorisation and editing. Every method
' builds its SQL text by concatenation and runs it through ExecuteQuery or OpenDataTable. Dates
' are formatted with SQLDATEFORMAT and usCulture. Null-safe arithmetic uses the function name that
' GetIsNullForSQL returns. Any exception is rethrown through LANVOVEXError with the method name
' and g_modName, so a True result only means no error was raised.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Globalization

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Inserts one TrnLoanDetails row. The parameter order differs from the column order: pRecChg
    ''' comes before pRecInt in the signature but is written last of the received group. Any edit
    ''' must keep the Values sequence aligned with the column list. The four optional amounts
    ''' default to 0, so callers that omit them store zeros.
    ''' </summary>
    Public Function MakeEntryInTrnLoanDetails(ByVal pBranchId As Integer, ByVal pAcno As Double,
                                              ByVal pTrnAmt As Decimal, ByVal pPrin As Decimal,
                                              ByVal pRecPrin As Decimal, ByVal pRecChg As Decimal,
                                              ByVal pRecInt As Decimal, ByVal pRecPen As Decimal,
                                              ByVal pDuePrin As Decimal, ByVal pDueInt As Decimal,
                                              ByVal pDueChg As Decimal, ByVal pDuePen As Decimal,
                                              ByVal pStatus As Short, ByVal pTrnDate As Object, ByVal pDailyAuto As Integer,
                                              ByVal pTrnProcessType As TransProcessEnum,
                                              Optional ByVal decDueSilentInt As Decimal = 0,
                                              Optional ByVal decDueSilentPenal As Decimal = 0,
                                              Optional ByVal decDueSilentChg As Decimal = 0,
                                              Optional ByVal decInsuranceChg As Decimal = 0) As Boolean
        Dim lin As Integer = 0
        Try
            Dim actQuery As String

            actQuery = "Insert Into TrnLoanDetails(TrnDate,DailyAuto,BranchCode,Acno, Principle,RecPrinciple,RecInterest,RecPenal,RecCharges, " & _
                            "DuePrinciple,DueInterest,DuePenal,DueCharges,Status,DueSilentInterest,DueSilentPenal,DueSilentCharges,InsuranceChg)"
            ' pTrnDate is an Object converted with CDate, so a value that cannot convert to a date
            ' raises an error, which the Catch wraps.
            actQuery += " Values ('" & CDate(pTrnDate).ToString(SQLDATEFORMAT, usCulture) & "'," & pDailyAuto & "," & pBranchId & "," & _
                                pAcno & "," & pPrin & "," & pRecPrin & "," & pRecInt & "," & pRecPen & "," & _
                                pRecChg & "," & pDuePrin & "," & pDueInt & "," & pDuePen & "," & pDueChg & "," & pStatus & "," & _
                                decDueSilentInt & "," & decDueSilentPenal & "," & decDueSilentChg & "," & decInsuranceChg & ")"

            ExecuteQuery(actQuery)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MakeEntryInTrnLoanDetails", g_modName)
        End Try
    End Function

    Public Function UpdateInstrumentNo(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pInstrumentNoToUpdate As Integer) As Boolean
        Try
            Dim actQuery As String

            ' The row is identified by Auto, TrnDate and BranchCode together. Only ChequeNumber is
            ' changed.
            actQuery = "Update DailyTransactions Set ChequeNumber=" & pInstrumentNoToUpdate & " Where Auto=" & pAutoNo & " And TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                       " And BranchCode=" & pBranchCode

            ExecuteQuery(actQuery)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInstrumentNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reads the scroll's pending PPF rows: status 0, unauthorised, type below 27, crdr 3 or 6,
    ''' voucher type PPFDeposit or PPFDepositTransfer. It then issues one PPFMaster update per row,
    ''' keyed on the row's Acno. An empty result or Nothing skips the loop and still returns True.
    ''' </summary>
    Public Function UpdatePPFDetailsTrfBatch(ByVal pBranchCode As Integer, ByVal pScrollId As Integer, ByVal pSpr As Integer) As Boolean
        Dim selquery As String = ""
        Dim dtList As New DataTable, i As Integer = 0
        Dim drList As DataRow

        Try

            selquery = "select d.branchcode, d.trndate, d.auto, d.acno, d.amount,d.crdr,d.vouchertype,d.operator from dailytransactions d " & _
                   "  where d.crdr in (3,6) and d.vouchertype in (" & VoucherTypesEnum.PPFDeposit & "," & VoucherTypesEnum.PPFDepositTransfer & ") and d.status = 0 " & _
                   "and d.authorised = 0 and d.type < 27  " & _
                   " and d.branchcode = " & pBranchCode & " and d.scrollid = " & pScrollId

            dtList = OpenDataTable(selquery, TableName)
            If Not dtList Is Nothing Then
                If dtList.Rows.Count <> 0 Then


                    For Each drList In dtList.Rows
                        ' Reset for each row so that a row matching no case runs no statement
                        ' rather than repeating the previous one.
                        selquery = ""
                        If drList("CrDr") = TransactionNatureEnum.Debit Then
                            Select Case drList("VoucherType")
                                Case VoucherTypesEnum.PPFDeposit
                                    ' A deposit raises the current-year totals and lowers the
                                    ' available figures. Example: Amount 500 with all four columns
                                    ' null gives CurrentYearDeposit 500, CurrentYearNoOfDeposit 1,
                                    ' AvailableDeposit -500 and AvailableDepositInstallment -1.
                                    selquery = "Update PPFMaster Set " & _
                                           "CurrentYearDeposit=" & GetIsNullForSQL() & "(CurrentYearDeposit,0) + " & drList("Amount") & "," & _
                                           "CurrentYearNoOfDeposit=" & GetIsNullForSQL() & "(CurrentYearNoOfDeposit,0)+1," & _
                                           "AvailableDeposit=" & GetIsNullForSQL() & "(AvailableDeposit,0)-" & drList("Amount") & "," & _
                                           "AvailableDepositInstallment=" & GetIsNullForSQL() & "(AvailableDepositInstallment,0)-1 " & _
                                           "Where Acno=" & drList("Acno")


                                Case VoucherTypesEnum.PPFLoanRecd
                                    selquery = "Update PPFMaster Set " & _
                                           "LoanReceivedAmount=" & GetIsNullForSQL() & "(LoanReceivedAmount,0) + " & drList("Amount") & "," & _
                                           "LoanReceivedInstallment=" & GetIsNullForSQL() & "(LoanReceivedInstallment,0)+1 " & _
                                           "Where Acno=" & drList("Acno")


                                Case VoucherTypesEnum.PPFLoanIntRecd
                                    selquery = "Update PPFMaster Set " & _
                                           "LoanReceivedInterest=" & GetIsNullForSQL() & "(LoanReceivedInterest,0) + " & drList("Amount") & _
                                           " Where Acno=" & drList("Acno")

                            End Select

                        End If
                        ' Checked independently of the Debit branch; a row whose CrDr matches
                        ' neither value leaves selquery empty.
                        If drList("CrDr") = TransactionNatureEnum.DrAdj Then
                            Select Case drList("VoucherType")
                                Case VoucherTypesEnum.PPFDepositTransfer
                                    selquery = "Update PPFMaster Set " & _
                                           "CurrentYearWithDrawal=" & GetIsNullForSQL() & "(CurrentYearWithDrawal,0) + " & drList("Amount") & "," & _
                                           "AvailableWithDrawal=" & GetIsNullForSQL() & "(AvailableWithDrawal,0) - " & drList("Amount") & _
                                           " Where Acno=" & drList("Acno")

                                Case VoucherTypesEnum.PPFLoanAdvance
                                    ' LoanAmount is overwritten with this row's amount, while
                                    ' AvailableLoanAmount is reduced cumulatively. LoanTakenDate
                                    ' takes the transaction date.
                                    selquery = "Update PPFMaster Set " & _
                                           "LoanAmount= " & drList("Amount") & "," & _
                                           "AvailableLoanAmount=" & GetIsNullForSQL() & "(AvailableLoanAmount,0) - " & drList("Amount") & "," & _
                                           "LoanTakenDate='" & CDate(drList("TrnDate")).ToString(SQLDATEFORMAT, usCulture) & "' " & _
                                           " Where Acno=" & drList("Acno")

                                ' This case assigns nothing, so a row of this voucher type runs no
                                ' update.
                                Case VoucherTypesEnum.PPFLoanInterestPmt


                            End Select

                        End If

                        If selquery <> "" Then
                            ExecuteQuery(selquery)
                        End If

                    Next

                End If

            End If
            dtList = Nothing

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePPFDetailsTrfBatch", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Single-transaction form of the PPF balance update, driven by the supplied CrDr and voucher
    ''' type instead of DailyTransactions rows. Only pAmount is used in the SQL. For the withdrawal
    ''' case, the voucher type checked is PPFDepositWithdrawal, where the batch form checks
    ''' PPFDepositTransfer.
    ''' </summary>
    Public Function UpdatePPFDetails(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pLoanAmount As Decimal, ByVal pLoanInterestAmt As Decimal, ByVal pCrDr As TransactionNatureEnum, ByVal pVoucherType As VoucherTypesEnum, ByVal pTrnDate As Date) As Boolean
        Dim selquery As String = ""
        Try

            ' The tests pCrDr < 4 and pCrDr > 3 cover disjoint ranges, so at most one Select Case
            ' assigns selquery.
            If pCrDr < 4 Then
                Select Case pVoucherType
                    Case VoucherTypesEnum.PPFDeposit
                        selquery = "Update PPFMaster Set " & _
                               "CurrentYearDeposit=" & GetIsNullForSQL() & "(CurrentYearDeposit,0) + " & pAmount & "," & _
                               "CurrentYearNoOfDeposit=" & GetIsNullForSQL() & "(CurrentYearNoOfDeposit,0)+1," & _
                               "AvailableDeposit=" & GetIsNullForSQL() & "(AvailableDeposit,0) - " & pAmount & "," & _
                               "AvailableDepositInstallment=" & GetIsNullForSQL() & "(AvailableDepositInstallment,0)-1 " & _
                               "Where Acno=" & pAcno

                    Case VoucherTypesEnum.PPFLoanRecd
                        selquery = "Update PPFMaster Set " & _
                               "LoanReceivedAmount=" & GetIsNullForSQL() & "(LoanReceivedAmount,0) + " & pAmount & "," & _
                               "LoanReceivedInstallment=" & GetIsNullForSQL() & "(LoanReceivedInstallment,0)+1 " & _
                               "Where Acno=" & pAcno


                    Case VoucherTypesEnum.PPFLoanIntRecd
                        selquery = "Update PPFMaster Set " & _
                               "LoanReceivedInterest=" & GetIsNullForSQL() & "(LoanReceivedInterest,0) + " & pAmount & _
                               " Where Acno=" & pAcno

                End Select

            End If
            If pCrDr > 3 Then
                Select Case pVoucherType

                    Case VoucherTypesEnum.PPFDepositWithdrawal
                        ' Example: pAmount 200 adds 200 to CurrentYearWithDrawal (null counts as
                        ' 0) and subtracts 200 from AvailableWithDrawal.
                        selquery = "Update PPFMaster Set " & _
                               "CurrentYearWithDrawal=" & GetIsNullForSQL() & "(CurrentYearWithDrawal,0) + " & pAmount & "," & _
                               "AvailableWithDrawal=" & GetIsNullForSQL() & "(AvailableWithDrawal,0) - " & pAmount & _
                               " Where Acno=" & pAcno


                    Case VoucherTypesEnum.PPFLoanAdvance
                        selquery = "Update PPFMaster Set " & _
                               "LoanAmount= " & pAmount & "," & _
                               "AvailableLoanAmount=" & GetIsNullForSQL() & "(AvailableLoanAmount,0) - " & pAmount & "," & _
                               "LoanTakenDate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                               " Where Acno=" & pAcno


                    Case VoucherTypesEnum.PPFLoanInterestPmt


                End Select

            End If

            ' Voucher types without a case leave selquery empty; nothing is executed and True is
            ' still returned.
            If selquery <> "" Then
                ExecuteQuery(selquery)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePPFDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Option 1 returns one row per Acno with the summed amount of the scroll's open, unauthorised
    ''' entries for that date. Option 2 returns the individual Auto, Acno and Amount rows for the
    ''' accounts in pAcnoList. For any other option, or a DBType other than the two handled,
    ''' selQuery stays empty when passed to OpenDataTable.
    ''' </summary>
    Public Function GetListToAuthoriseMICRData(ByVal pOptionId As Int16, ByVal pBranchId As Integer, ByVal pScrollId As Integer, ByVal pTrnDate As Date, Optional ByRef pAcnoList As String = "") As DataTable
        Dim selQuery As String = ""
        Dim dltList As DataTable
        Try
            If pOptionId = 1 Then
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    selQuery = "Select Acno,IsNull(Sum(Amount),0) From DailyTransactions Where ScrollId=" & pScrollId & " And BranchCode=" & pBranchId & " And TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' And IsNull(Status,0)=0 And Authorised=0 Group By Acno Order By Acno"
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    selQuery = "Select Acno,Nvl(Sum(Amount),0) From DailyTransactions " & _
                         " Where ScrollId=" & pScrollId & " And BranchCode=" & pBranchId & " And TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' " & _
                         " And Nvl(Status,0)=0 And Authorised=0 " & _
                         " Group By Acno Order By Acno"
                End If

            End If
            If pOptionId = 2 Then
                ' pAcnoList is rebuilt by BuildNumericInList before it is placed in the IN clause.
                ' An empty or invalid list raises ArgumentException, which is then wrapped.
                selQuery = "Select Auto,Acno,Amount From DailyTransactions Where ScrollId=" & pScrollId & " And BranchCode=" & pBranchId & " And TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' And Acno In (" & BuildNumericInList(pAcnoList) & ") And " & GetIsNullForSQL() & "(Status,0)=0 And Authorised=0 Order By Auto"
            End If
            dltList = OpenDataTable(selQuery, TableName)
            Return dltList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseMICRData", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Splits the list on commas and trims spaces and single quotes from each item. It parses each
    ''' item as an invariant-culture decimal that may have a sign and a decimal point, then re-emits
    ''' it. Example: "'101', 102 " becomes "101,102". Thousands separators, exponents and empty
    ''' items (including a null or empty list) raise ArgumentException.
    ''' </summary>
    Private Shared Function BuildNumericInList(ByVal pList As String) As String
        Dim items As New List(Of String)
        For Each token As String In If(pList, "").Split(","c)
            Dim item As String = token.Trim().Trim("'"c).Trim()
            Dim value As Decimal
            If Not Decimal.TryParse(item, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid account number list.", "pAcnoList")
            End If
            items.Add(value.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>
    ''' Passing zeros for both ranges means neither the Auto nor the AcType filter is added.
    ''' </summary>
    Public Function GetIwdClgListToUpdateChequeDate_Part(ByVal pBranchId As Integer) As DataTable
        Try
            Return GetIwdClgListToUpdateChequeDate_Part(pBranchId, 0, 0, 0, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdClgListToUpdateChequeDate_Part", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Lists open inward-clearing entries (CrDr 5, non-customer voucher, drawn from IWDClg) joined
    ''' to the account name, ordered by Auto. A range filter is added only when both of its bounds
    ''' are above zero.
    ''' </summary>
    Public Function GetIwdClgListToUpdateChequeDate_Part(ByVal pBranchId As Integer, ByVal pFromTrnNo As Long, ByVal pToTrnNo As Long, ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim selQuery As String = ""
        Dim tmpTrnNo As Integer
        Try
            selQuery = "Select D.Auto,D.Acno,D.ChequeNumber,D.ChequeDate,D.Particulars,D.Amount,A.Name " & _
                       "From DailyTransactions D,Accounts A " & _
                       "Where D.Acno=A.Acno And (" & GetIsNullForSQL() & "(D.Status,0)=0 Or D.Status Is Null) " & _
                       "And D.BranchCode=" & pBranchId & " And D.CrDr=" & 5 & " And D.VoucherType=" & VoucherTypesEnum.NonCustomer & " And D.VoucherTakenFrom=" & DrawnAccountTypeEnum.IWDClg & ""
            If pFromTrnNo > 0 And pToTrnNo > 0 Then
                ' Reversed bounds are swapped, so from 50 and to 20 gives BETWEEN 20 AND 50.
                If pFromTrnNo > pToTrnNo Then
                    tmpTrnNo = pFromTrnNo
                    pFromTrnNo = pToTrnNo
                    pToTrnNo = tmpTrnNo
                End If
                selQuery = selQuery & " AND D.Auto BETWEEN  " & pFromTrnNo & " AND " & pToTrnNo
            End If
            If pFromAcType > 0 And pToAcType > 0 Then
                ' Uses the same swap as the Auto range, reusing tmpTrnNo as the temporary.
                If pFromAcType > pToAcType Then
                    tmpTrnNo = pFromAcType
                    pFromAcType = pToAcType
                    pToAcType = tmpTrnNo
                End If
                selQuery = selQuery & " AND A.AcType BETWEEN  " & pFromAcType & " AND " & pToAcType
            End If
            selQuery = selQuery & " Order By D.Auto "

            Dim dtList As DataTable = OpenDataTable(selQuery, TableName)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdClgListToUpdateChequeDate_Part", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pTransList holds records separated by "|", each with three fields
    ''' "Auto^ChequeDate^Particulars". The loop stops at UBound - 1, so text after the last "|" is
    ''' ignored and every record must be terminated by "|".
    ''' </summary>
    Public Function UpdateChqDate_PartiForIwdClg(ByVal pBranchId As Integer, ByVal pTransList As String) As Boolean
        Dim i As Integer, updQuery As String
        Try
            Dim arrTransList As Object = Split(pTransList, "|")
            Dim arrTransDtls As Object

            For i = 0 To UBound(arrTransList) - 1
                arrTransDtls = Split(arrTransList(i), "^")

                updQuery = "Update DailyTransactions "
                ' When the date field is empty, only Particulars is updated and ChequeDate is left
                ' as it is. A non-empty date must be convertible by CDate.
                If Not arrTransDtls(1) = "" Then
                    updQuery = updQuery & " Set ChequeDate='" & CDate(arrTransDtls(1)).ToString(SQLDATEFORMAT, usCulture) & "'," & _
                                          "Particulars=" & IIf(arrTransDtls(2) = "", "Null", "'" & Replace(arrTransDtls(2), "'", "''") & "'") & " Where BranchCode=" & pBranchId & " And Auto=" & Val(arrTransDtls(0))

                Else
                    ' An empty Particulars field is stored as Null; otherwise single quotes are
                    ' doubled. Auto goes through Val, so non-numeric text becomes 0.
                    updQuery = updQuery & " set Particulars=" & IIf(arrTransDtls(2) = "", "Null", "'" & Replace(arrTransDtls(2), "'", "''") & "'") & _
                                           " Where BranchCode=" & pBranchId & " And Auto=" & Val(arrTransDtls(0))
                End If

                ExecuteQuery(updQuery)
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChqDate_PartiForIwdClg", g_modName)
        End Try
    End Function

End Class
