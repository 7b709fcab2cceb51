''' <summary>
''' Loads and saves TRNLOANDETAILS rows, builds loan-interest tally tables from LoanDetails,
''' accounts and AccountType, and adjusts stored charge and interest-appropriation amounts. Reads go
''' through OpenDataTable, and writes go through UpdateDataTable or ExecuteQuery from DataCommon;
''' every method rethrows failures through LANVOVEXError. GetListToRevertIntAppAmt and
''' UpdateRevertIntAppAmt work as a pair: the first lists schedule rows holding a positive
''' IntAppAmt, newest serial first, and the second subtracts an amount from one such row.
''' </summary>
Public Class dTrnLoanDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnLoanDetails"
    Protected Const TableName As String = "TRNLOANDETAILS"

    Public Function GetRecord(ByVal vrTrnDate As Object, ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer, Optional ByRef sQuery As String = "") As DataTable

        'Returns the record(s) which satisfy the condition. Returns nothing if no record is found 
        Try
            ' An empty sQuery selects by date, DailyAuto and branch. Because sQuery is ByRef, the
            ' generated SQL is handed back to the caller.
            If sQuery = "" Then
                sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNLOANDETAILS" & " WHERE TrnDate='" & GetDateStringForSQL(vrTrnDate, False) & "' AND DailyAuto=" & lgDailyAuto & " AND BranchCode=" & lgBranchId
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            'returns True in case of successful updation, false otherwise.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetDataForLoanIntTallyRep(ByVal AddCloseLoan As Boolean, ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim strSql As String
        Try
            strSql = ""

            ' Joins each loan to its account and account type, matching both type code and
            ' currency. Accounts with status 9 are dropped, while a null status counts as 0 and is
            ' kept.
            strSql = " Select b.AcNo, b.Name,  RecInterest , DueInterest , c.InterestReceivedAccount  from LoanDetails a, accounts b, AccountType c " & _
                    " where  a.acno = b.acno and " & GetIsNullForSQL() & "(b.status,0) <> 9 " _
                    & " and b.actype=c.code and b.currencycode=c.currencycode" _
                    & " and c.code between  " & pFromAcType & "and " & pToAcType

            If AddCloseLoan Then
                'DO NOTHING
            End If
            strSql += " order  by b.AcNo "

            GetDataForLoanIntTallyRep = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForLoanIntTallyRep", gModuleName, True)
        End Try
    End Function
    Public Function GetDataForLoanIntTallyRep1(ByVal AddCloseLoan As Boolean, ByVal ShowZero As Boolean, ByVal pFromAcType As Double, ByVal pToAcType As Double, Optional ByVal mCurrencyCode As String = "") As DataTable
        Dim strShowZero As String
        Dim strBalance As String
        Try
            strBalance = ""
            strShowZero = ""
            ' When ShowZero is off, a loan is kept only if recinterest or dueinterest is nonzero
            ' after nulls become 0. For example, Rec 0 and Due 25 stays, but Rec 0 and Due null
            ' drops.
            If Not ShowZero Then
                strShowZero = " and (" & GetIsNullForSQL() & "(recinterest,0) <> 0 or " & GetIsNullForSQL() & "(dueinterest,0) <> 0)"
            End If

            strBalance = " Select b.AcNo, b.Name,  RecInterest , DueInterest , c.InterestReceivedAccount , b.currencycode  from LoanDetails a, accounts b, AccountType c " & _
                    " where  a.acno = b.acno and c.code = b.actype and b.currencycode=c.currencycode and " & GetIsNullForSQL() & "(b.status,0) <> 9 " & strShowZero & _
                    " and c.code between  " & pFromAcType & " and " & pToAcType
            ' The currency filter compares upper-cased values and doubles single quotes so the
            ' literal stays well formed.
            If mCurrencyCode <> "" Then
                strBalance = strBalance + " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If
            If AddCloseLoan Then
                'DO NOTHING
            End If

            strBalance += " order  by b.AcNo "

            GetDataForLoanIntTallyRep1 = OpenDataTable(strBalance, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForLoanIntTallyRep", gModuleName, True)
        End Try
    End Function

    Public Function GetListToRevertIntAppAmt(ByVal pAcno As Double) As DataTable

        Dim strSql As String

        Try

            ' The two branches differ only in the null function, nvl for Oracle and isnull
            ' otherwise. Null amounts count as 0, so they never pass the > 0 test, and descending
            ' SerialNo puts the latest installment first.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = "select SerialNo,nvl(IntAppAmt,0) as IntAppAmt " & _
                        " from  LoanRepaymentsSchedule where nvl(IntAppAmt,0) > 0 " & _
                        " and Acno=" & pAcno & " order by SerialNo desc"
            Else
                strSql = "select SerialNo,isnull(IntAppAmt,0) as IntAppAmt " & _
                        " from  LoanRepaymentsSchedule where isnull(IntAppAmt,0) > 0 " & _
                        " and Acno=" & pAcno & " order by SerialNo desc"
            End If
            GetListToRevertIntAppAmt = OpenDataTable(strSql, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToRevertIntAppAmt", gModuleName, True)
        End Try
    End Function

    Public Function UpdateRevertIntAppAmt(ByVal AcNo As Decimal, ByVal SrNo As Integer, ByVal decTrnAmt As Decimal) As Boolean
        Dim blnTrans As Boolean = False
        Dim strsql As String
        Try
            strsql = String.Empty
            ' Subtracts in place, so IntAppAmt 500 with decTrnAmt 200 leaves 300. The result is
            ' True when ExecuteQuery returns nonzero.
            strsql = " UPDATE LoanRepaymentsSchedule SET IntAppAmt= IntAppAmt - " & decTrnAmt & " WHERE AcNo=" & AcNo & " AND SerialNo=" & SrNo
            blnTrans = ExecuteQuery(strsql, True, 180) <> 0
            UpdateRevertIntAppAmt = blnTrans
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRevertIntAppAmt", gModuleName, True)
        End Try
    End Function
    Public Function UpdateAppraisalAndRisk(ByVal vrTrnDate As Date, ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer, ByVal pApprAmt As Decimal, ByVal pRiskAmt As Decimal, Optional ByVal pAcno As Double = 0) As Boolean
        Dim blnTrans As Boolean = False
        Dim strsql As String
        Try
            strsql = String.Empty
            ' Every TrnLoanDetails row for that date, DailyAuto and branch gets the same two
            ' amounts.
            strsql = " UPDATE TrnLoanDetails SET AppraisalCharges=" & pApprAmt & ", RiskFundAmount=" & pRiskAmt & _
                    " WHERE TrnDate='" & GetDateStringForSQL(vrTrnDate, False) & "' AND DailyAuto=" & lgDailyAuto & " AND BranchCode=" & lgBranchId
            blnTrans = ExecuteQuery(strsql, True, 180) <> 0

            ' BCIssueCharges receives the sum, so appraisal 150 and risk 50 store 200. With the
            ' default pAcno of 0, the filter is Acno = 0.
            strsql = " UPDATE accountmaster SET BCIssueCharges =" & (pApprAmt + pRiskAmt) & " WHERE Acno= " & pAcno
            blnTrans = ExecuteQuery(strsql, True, 180) <> 0

            ' blnTrans is overwritten by the second update, so the result reflects only the
            ' accountmaster statement.
            UpdateAppraisalAndRisk = blnTrans

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAppraisalAndRisk", gModuleName, True)
        End Try
    End Function
End Class
