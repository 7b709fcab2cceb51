' Applies a back-dated credit or debit to an account's stored balances and to its general-ledger
' counterpart, all inside the caller's connection and transaction. One private function does the
' work and calls itself. It first adjusts the current balance, the working-date snapshot table and
' the Balances row for the transaction date. It then carries the amount forward into every later
' Balances row and the account's opening balance. For customer account types it also books a
' matching supplementary voucher against the type's GL account and repeats the balance update for
' that GL account. In validate-only mode most writes are skipped, but the negative-balance checks
' still run and can fail the call.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DBCommon

#End Region

Partial Public Class dDailytransactions
    Inherits DataCommon

    'Const defination
#Region "Constants Declaration"


    '*** Name of Table ***

#End Region

#Region "Variables Declarations"

    '*** If an error occurs, set a description of the error into ErrorStr ***

#End Region

#Region "Private/Local Methods"

    'Header---------------------------------------------------------------------------------
    'Procedure	: UpdateBalanceForBackDatedTrn
    'Description: Update the loan balance for bacl dated trn
    'Date		: Jan 16 ,2007
    '---------------------------------------------------------------------------------------
    Private Function UpdateBalanceForBackDatedTrn(ByVal pAcNo As Long, ByVal pAcType As Short, ByVal pAcCurr As String, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, _
        ByVal pCrDr As Short, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction, ByVal blnValidateOnly As Boolean, ByVal pSpr As Integer) As Boolean

        ' Returns True when the posting succeeds, or when it would succeed in validate-only mode.
        ' Returns False when a write fails or an Islamic-bank account would go negative; in that
        ' case the reason is appended to ErrorStr, ending with "|". pWorkingDate picks the dated
        ' snapshot tables, named with a yyyyMMdd suffix. pTrnDate picks the Balances rows and the
        ' monthly transaction table.
        Dim strSQL As String = ""
        Dim dsData As DataTable
        Dim ds As DataTable
        Dim glData As DataTable
        Dim dr As DataRow
        Dim blnOk As Boolean = False
        Dim lngGLAccNo As Long
        Dim strAlphacode As String
        Dim DtBDTrn As DataTable
        Dim lngAuto As Integer
        Dim strGLTableName As String
        Dim lngScrollID As Integer
        Dim lngTDBatchNumber As Integer
        Dim objAcctype As dAccountType
        Dim objRunNum As dRunningNumbers
        Dim decAmount As Decimal

        dsData = Nothing
        glData = Nothing
        ds = Nothing

        Try

            ' Every balance column is adjusted by adding decAmount, so a debit of 500 becomes -500
            ' and a credit of 500 stays +500.
            If pCrDr = TransactionNatureEnum.Debit Then
                decAmount = -pAmount
            Else
                decAmount = pAmount
            End If

            ' Types 1 and 2 are GL/PL heads, kept in GLPL and BranchGLPL. Every other type is a
            ' customer account kept in AccountMaster and Balances.
            If pAcType = 1 Or pAcType = 2 Then 'GL/PL

                If Not blnValidateOnly Then
                    ' The live GLPL row and the working-date GLPL copy both get the signed amount.
                    ' A NULL balance counts as 0.
                    strSQL = "UPDATE GLPL SET ClearBalance=" + GetIsNullForSQL() + "(ClearBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)

                    strSQL = "UPDATE GLPL" + pWorkingDate.ToString("yyyyMMdd") + " SET ClearBalance=" + GetIsNullForSQL() + "(ClearBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)


                    ' Opening and closing are shifted together here, so the branch figures move as
                    ' if the entry had been posted before the current period.
                    strSQL = "UPDATE BranchGLPL SET OpeningBalance=" + GetIsNullForSQL() + "(OpeningBalance,0) + " & CStr(decAmount) & ",ClosingBalance=" + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + " WHERE BranchCode=" & CStr(pBranchCode) & " AND AcNo=" + CStr(pAcNo)
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)
                    ' Only the row for the transaction date is touched here. Rows for branch 9999
                    ' are matched as well as the given branch.
                    strSQL = "UPDATE Balances SET ClosingBalance=" + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + " WHERE (BranchCode=" & CStr(pBranchCode) & " OR BranchCode=9999) AND AcNo=" + CStr(pAcNo) + " AND" + _
                            " TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)
                End If

            Else

                If Not blnValidateOnly Then
                    ' Customer accounts update the live master and the working-date copy of the
                    ' master in the same way as GLPL above.
                    strSQL = "UPDATE AccountMaster SET ClearBalance=" + GetIsNullForSQL() + "(ClearBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)

                    strSQL = "UPDATE Master" + pWorkingDate.ToString("yyyyMMdd") + " SET ClearBalance=" + GetIsNullForSQL() + "(ClearBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                    Me.ExecuteQuery(strSQL, pConnObj, pTransObj)
                End If

                ' Loads the account's own Balances row for the transaction date and branch, so its
                ' closing balance can be changed in memory and then saved.
                strSQL = "SELECT " & dbHelper.GetFieldNames("Balances") & " FROM Balances WHERE AcNo=" & CStr(pAcNo) & " AND TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' AND BranchCode=" & CStr(pBranchCode)
                ds = Me.OpenDataTable(strSQL, pConnObj, pTransObj, "Balances")
                If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                    ' A NULL closing balance is replaced by the amount alone rather than summed.
                    If ds.Rows(0).IsNull("ClosingBalance") Then
                        ds.Rows(0).Item("ClosingBalance") = decAmount
                    Else
                        ds.Rows(0).Item("ClosingBalance") = CDec(ds.Rows(0).Item("ClosingBalance")) + decAmount
                    End If
                Else
                    'Get the opening balance from the balances table
                    Dim decNewOpBal As Decimal = 0
                    ' No row exists for that date, so its opening balance is taken from the next
                    ' later Balances row. Example: the next row opens at 1200 and a debit of 500
                    ' is posted, so the new row opens at 1200 and closes at 700.
                    If Me.DBType = DataBaseTypeEnum.ORACLE Then
                        strSQL = "Select * from (SELECT OpeningBalance FROM Balances WHERE AcNo=" & CStr(pAcNo) & " AND" + _
                            " TrnDate > '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' AND BranchCode=" & CStr(pBranchCode) & " ORDER BY TrnDate) where rownum<2"
                    Else
                        strSQL = "SELECT TOP 1 OpeningBalance FROM Balances WHERE AcNo=" & CStr(pAcNo) & " AND" + _
                            " TrnDate > '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' AND BranchCode=" & CStr(pBranchCode) & " ORDER BY TrnDate"
                    End If
                    DtBDTrn = OpenDataTable(strSQL, pConnObj, pTransObj)
                    ' If no later row exists, the opening balance comes from the Accounts table
                    ' instead.
                    If DtBDTrn.Rows.Count = 0 Then
                        DtBDTrn.Clear()
                        DtBDTrn.Dispose()
                        DtBDTrn = Nothing
                        strSQL = "SELECT OpeningBalance FROM Accounts WHERE AcNo=" + CStr(pAcNo)
                        DtBDTrn = OpenDataTable(strSQL, pConnObj, pTransObj)
                    End If
                    ' If neither query returns a row, or the value is NULL, the new row opens at
                    ' 0.
                    If DtBDTrn.Rows.Count > 0 Then
                        If DtBDTrn.Rows(0).IsNull("OpeningBalance") Then
                            decNewOpBal = 0
                        Else
                            decNewOpBal = DtBDTrn.Rows(0).Item("OpeningBalance")
                        End If
                    End If

                    DtBDTrn.Clear()
                    DtBDTrn.Dispose()
                    DtBDTrn = Nothing

                    ' The new row is added to the loaded table so that the same save call inserts
                    ' it.
                    dr = ds.NewRow()
                    dr("AcNo") = pAcNo
                    dr("TrnDate") = pTrnDate
                    dr("ClosingBalance") = (decNewOpBal + decAmount)
                    dr("OpeningBalance") = decNewOpBal
                    dr("BranchCode") = pBranchCode

                    ds.Rows.Add(dr)
                End If

                ' This check runs whether or not blnValidateOnly is set. A negative closing
                ' balance is rejected only for customer types, only for debits, and only when
                ' bankparameters marks the bank as Islamic.
                If ds.Rows(0).Item("ClosingBalance") < 0 Then
                    If pAcType > 2 And decAmount < 0 Then
                        strSQL = "select banknature from bankparameters"
                        dsData = OpenDataTable(strSQL, pConnObj, pTransObj)
                        ' The bank nature is read from the first bankparameters row. If the table
                        ' is empty or the value is NULL, the check is skipped.
                        If Not dsData.Rows.Count = 0 AndAlso Not dsData.Rows(0).IsNull("banknature") AndAlso dsData.Rows(0).Item("banknature") = BankNatureEnum.IslamicBank Then
                            ErrorStr += "Balance Can not be negative, " + CStr(pAcNo) + ", Balance " + CDec(ds.Rows(0).Item("ClosingBalance")).ToString("0.00") + ", Date " + CDate(ds.Rows(0).Item("TrnDate")).ToString("dd/MMM/yyyy", New CultureInfo("en-US")) + "|"
                            UpdateBalanceForBackDatedTrn = False
                            Exit Function
                        End If
                    End If
                End If

                ' The Balances row is saved only in a real run. Validate-only mode treats the step
                ' as passed.
                If Not blnValidateOnly Then
                    blnOk = UpdateDataTable(ds, True, pConnObj, pTransObj)
                Else
                    blnOk = True
                End If
                If blnOk = False Then
                    UpdateBalanceForBackDatedTrn = blnOk
                    Exit Function
                End If
            End If


            ' A back-dated debit also lowers every later closing balance, so each later row is
            ' tested with the amount added. Example: a later closing of 300 with a debit of 500
            ' gives -200, which fails the call and names that row's date.
            If pAcType > 2 And decAmount < 0 Then

                strSQL = "select banknature from bankparameters"
                dsData = OpenDataTable(strSQL, pConnObj, pTransObj)
                If Not dsData.Rows.Count = 0 AndAlso Not dsData.Rows(0).IsNull("banknature") AndAlso dsData.Rows(0).Item("banknature") = BankNatureEnum.IslamicBank Then
                    If Me.DBType = DataBaseTypeEnum.ORACLE Then
                        strSQL = "select TrnDate," + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + " ClosingBalance from Balances where AcNo=" + CStr(pAcNo) + " AND" + _
                            " TrnDate > '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and (" + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + ")<0 and rownum<2 order by trndate"
                    Else
                        strSQL = "select top 1 TrnDate," + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + " ClosingBalance from Balances where AcNo=" + CStr(pAcNo) + " AND" + _
                            " TrnDate > '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and (" + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + ")<0 order by trndate"
                    End If
                    dsData = OpenDataTable(strSQL, pConnObj, pTransObj)
                    If dsData.Rows.Count > 0 Then
                        ErrorStr += "Balance Can not be negative, " + CStr(pAcNo) + ", Balance " + CDec(dsData.Rows(0).Item("ClosingBalance")).ToString("0.00") + ", Date " + CDate(dsData.Rows(0).Item("TrnDate")).ToString("dd/MMM/yyyy", New CultureInfo("en-US")) + "|"
                        UpdateBalanceForBackDatedTrn = False
                        Exit Function
                    End If
                End If
            End If


            ' Rolls the amount into every Balances row dated after the transaction, for the branch
            ' and for 9999, shifting both opening and closing. Rows on the transaction date itself
            ' were handled above.
            If Not blnValidateOnly Then
                strSQL = "UPDATE Balances SET OpeningBalance=" + GetIsNullForSQL() + "(OpeningBalance,0) + " & CStr(decAmount) & ",ClosingBalance=" + GetIsNullForSQL() + "(ClosingBalance,0) + " + CStr(decAmount) + " WHERE (BranchCode=" & CStr(pBranchCode) & " OR BranchCode=9999) AND AcNo=" + CStr(pAcNo) + " AND" + _
                " TrnDate > '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"

                Me.ExecuteQuery(strSQL, pConnObj, pTransObj)

                ' The account's opening balance, live and in the working-date copy, also takes the
                ' amount, so later reports start from the corrected figure.
                strSQL = "UPDATE Accounts SET OpeningBalance=" + GetIsNullForSQL() + "(OpeningBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                Me.ExecuteQuery(strSQL, pConnObj, pTransObj)

                strSQL = "UPDATE Accounts" + pWorkingDate.ToString("yyyyMMdd") + " SET OpeningBalance=" + GetIsNullForSQL() + "(OpeningBalance,0) + " + CStr(decAmount) + " WHERE AcNo=" + CStr(pAcNo)
                Me.ExecuteQuery(strSQL, pConnObj, pTransObj)
            End If

            ' This runs for type 2 as well as customer types. Type 1 skips it, which is what ends
            ' the recursive call below.
            If pAcType > 1 Then
                objAcctype = New dAccountType
                dsData = objAcctype.GetRecord(pAcType, pAcCurr)
                If Not dsData Is Nothing AndAlso dsData.Rows.Count > 0 Then
                    If Not dsData.Rows(0).IsNull("GLaccountnumber") Then
                        lngGLAccNo = CLng(dsData.Rows(0)("GLaccountnumber"))
                    End If
                    strAlphacode = dsData.Rows(0).Item("AlphaCode").ToString

                    ' A GL voucher is booked only when the account type has a positive GL account
                    ' number. Otherwise the method just returns True.
                    If lngGLAccNo > 0 Then
                        ' The voucher goes into the monthly transaction table for the transaction
                        ' date's month and year.
                        strGLTableName = "Trn" & GetMonthName(pTrnDate.Month, True) & pTrnDate.Year
                        strSQL = "SELECT " & dbHelper.GetFieldNames("DailyTransactions") & " FROM " & strGLTableName & " WHERE AcNo=" & CStr(lngGLAccNo) & " and branchcode=" & CStr(pBranchCode) & " AND Type IS NULL AND FriTransIndicator=2 AND TrnDate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' AND CrDr=" & CStr(pCrDr)
                        glData = OpenDataTable(strSQL, pConnObj, pTransObj)
                        glData.TableName = strGLTableName
                        ' An existing system supplementary voucher with the same GL account,
                        ' branch, date and CrDr absorbs the amount. The unsigned pAmount is added
                        ' because the direction already matches.
                        If glData.Rows.Count > 0 Then
                            dr = glData.Rows(0)
                            dr.Item("Amount") = dr.Item("Amount") + pAmount


                        Else

                            'Get running numbers
                            lngAuto = GetNextAutoForBackDatedTrn(pBranchCode, pTrnDate, pConnObj, pTransObj)
                            ' Scroll and batch numbers are drawn only in a real run. In
                            ' validate-only mode they stay 0 on the unsaved row.
                            If Not blnValidateOnly Then

                                objRunNum = New dRunningNumbers
                                lngScrollID = objRunNum.NextNumber(RunningNumbersEnum.ScrollID)
                                lngTDBatchNumber = objRunNum.NextNumber(RunningNumbersEnum.TDBatchNumber)
                            End If

                            ' The new voucher is created already authorised, using the caller's
                            ' node, operator and supervisor. Its currency rate is 1, so the
                            ' currency amount equals the amount.
                            dr = glData.NewRow()
                            dr.Item("Auto") = lngAuto
                            dr.Item("TrnDate") = pTrnDate
                            dr.Item("BranchCode") = pBranchCode
                            dr.Item("Acno") = lngGLAccNo
                            dr.Item("DepositNumber") = 0
                            dr.Item("Status") = 0
                            dr.Item("Type") = DBNull.Value
                            dr.Item("FriTransIndicator") = FriTransIndicatorEnum.FriTransIndicator_SuppVchr
                            dr.Item("SystemGenerated") = SystemGeneratedEnum.SystemGenerated
                            dr.Item("CrDr") = pCrDr
                            dr.Item("Amount") = pAmount
                            dr.Item("Particulars") = strAlphacode + "Direct Supple Voucher"
                            dr.Item("AcType") = 1
                            ' Only debit vouchers get a cheque date, set to the transaction date.
                            If pCrDr = TransactionNatureEnum.Debit Then
                                dr.Item("ChequeDate") = pTrnDate
                            End If
                            dr.Item("VoucherTakenFrom") = VoucherTakenFromEnum.Vchr_Supp
                            dr.Item("VoucherType") = 1
                            dr.Item("ScrollID") = lngScrollID
                            dr.Item("TDBatchNumber") = lngTDBatchNumber
                            dr.Item("ValueDate") = pTrnDate
                            dr.Item("EntryTime") = Now
                            dr.Item("EntryNode") = pNode
                            dr.Item("AuthorisationTime") = Now
                            dr.Item("AuthorisationNode") = pNode
                            dr.Item("Operator") = pOpr
                            dr.Item("Supervisor") = pSpr
                            dr.Item("Authorised") = 1
                            dr.Item("TransactionCode") = pBranchCode
                            dr.Item("CurrencyCode") = pAcCurr
                            dr.Item("CurrencyRate") = 1
                            dr.Item("CurrencyAmount") = pAmount

                            glData.Rows.Add(dr)
                        End If

                        If Not blnValidateOnly Then
                            blnOk = UpdateDataTable(glData, True, pConnObj, pTransObj)
                        Else
                            blnOk = True
                        End If

                        If blnOk = False Then
                            UpdateBalanceForBackDatedTrn = blnOk
                            Exit Function
                        End If

                        ' Repeats the whole update for the GL account as type 1 with the same CrDr
                        ' and amount. That call takes the GL/PL branch and does not recurse again,
                        ' so the nesting is one level deep.
                        blnOk = UpdateBalanceForBackDatedTrn(lngGLAccNo, 1, pAcCurr, pBranchCode, pTrnDate, pCrDr, pAmount, pWorkingDate, pNode, pOpr, pConnObj, pTransObj, blnValidateOnly, pSpr)
                        If blnOk = False Then
                            UpdateBalanceForBackDatedTrn = blnOk
                            Exit Function
                        End If
                    End If
                End If
            End If
            UpdateBalanceForBackDatedTrn = True
        Catch ex As Exception
            ' Any exception is rethrown through LANVOVEXError, tagged with this method's name and
            ' g_modName, so the caller's transaction can be rolled back.
            Throw LANVOVEXError(ex, "UpdateBalanceForBackDatedTrn", g_modName, True)
        Finally
            ' Every working table is cleared and disposed here, whether the method returns
            ' normally, exits early or throws.
            If Not dsData Is Nothing Then
                dsData.Clear()
                dsData.Dispose()
                dsData = Nothing
            End If
            If Not glData Is Nothing Then
                glData.Clear()
                glData.Dispose()
                glData = Nothing
            End If
            If Not ds Is Nothing Then
                ds.Clear()
                ds.Dispose()
                ds = Nothing
            End If
            If Not DtBDTrn Is Nothing Then
                DtBDTrn.Clear()
                DtBDTrn.Dispose()
                DtBDTrn = Nothing
            End If
            objAcctype = Nothing
            objRunNum = Nothing
        End Try
    End Function


#End Region

End Class
