' Builds and runs the database work behind savings-interest calculation reports, interest
' application and interest history. The report query and the daily account-master update both read
' a work table whose name the caller passes in: the report returns it per row or summed per
' account, and the update rolls its interest totals into accountmaster. Two stored-procedure calls
' generate savings-interest data and record one account's applied interest, each on a connection
' from cnOpenSP that is released in a Finally block. The account selection for interest runs picks
' its columns and filters by staff flag, loan kind and account-type range or list, with
' GetAcTypeList normalising a comma list. The history helpers delete earlier calculation rows for
' a date span and read the highest auto number.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports iCBSData.DataTransform
Imports Functions.VarConversion
Imports Functions.ConfigKeyFuncs
Imports System.Transactions

Partial Public Class dIntCalc
    Inherits DataCommon

    ''' <summary>
    ''' Reads the caller-named work table joined to accounts and accounttype for one account type,
    ''' excluding accounts whose status is 9. When mIsForSumm is False each work-table row becomes
    ''' one report row; when True rows are grouped per account. Debit columns are always 0 or NULL,
    ''' so both shapes return the same column set. The table name is concatenated into the SQL as
    ''' given, so it must be a real table name.
    ''' </summary>
    Public Function GetDataForSBIntCalcReportNew(ByVal pFromDate As DateTime, ByVal pToDate As DateTime, ByVal pReportDesc As String, ByVal mStrDummTableName As String, ByVal mAcType As Integer, Optional ByVal mIsForSumm As Boolean = False) As DataTable
        Dim strSQL As String
        Try
            If mIsForSumm = False Then
                ' The report description is trimmed and its single quotes are doubled, so Half's
                ' report becomes the literal 'Half''s report' and stays inside the string.
                strSQL = "select c.days as productdays,c.acno,a.name,c.branchcode, c.brname,at.code as actype, at.alphacode as acalpha,at.currencycode, c.trndate as productdate,0 AS drawingpower,c.closingbalance as crproduct,c.crrate, " & _
                         " c.crinterestamt,0 AS drproduct,0 AS drrate,0 AS drinterestamt, c.crpattern,a.openingdate as acopeningdate, " & _
                         " CrInterestApplDate as LastCrIntApplyDate,NULL as LastDrIntApplyDate, " & _
                         " '" & pReportDesc.Trim.Replace("'", "''") & "' as reportdesc,c.InterestIndCr    from accounts a , accounttype at," & mStrDummTableName & " c   " & _
                         " where at.code = a.actype And at.currencycode = a.currencycode  and a.status <> 9 and a.actype = " & mAcType & _
                         " and c.acno=a.acno  and c.branchcode=a.branchcode "
                ' Ordering by account and then date keeps each account's rows together and in date
                ' order for the report.
                strSQL = strSQL & " order by c.acno,c.trndate"
            Else
                ' Summary shape: days, closing balance and credit interest are summed, rate, date
                ' and opening date take the maximum, pattern, apply date and indicator take the
                ' minimum, and alpha code, currency and description are blanked. For example,
                ' three rows of 10 days at 5000 become one row with 30 days and 15000.
                strSQL = "select sum(c.days) as productdays,c.acno,a.name,c.branchcode,c.brname, at.code as actype, '' as acalpha,'' as currencycode, max(c.trndate) as productdate,0 AS drawingpower,sum(c.closingbalance) as crproduct,max(c.crrate) as CrRate, " & _
                " sum(c.crinterestamt) as crinterestamt,0 AS drproduct,0 AS drrate,0 AS drinterestamt, min(c.crpattern) as crpattern,max(a.openingdate) as acopeningdate, " & _
                " min(CrInterestApplDate) as LastCrIntApplyDate,NULL as LastDrIntApplyDate, " & _
                " '' as reportdesc,min(c.InterestIndCr) as InterestIndCr  from accounts a , accounttype at," & mStrDummTableName & " c   " & _
                " where at.code = a.actype And at.currencycode = a.currencycode  and a.status <> 9 and a.actype = " & mAcType & _
                " and c.acno=a.acno  and c.branchcode=a.branchcode group by c.acno,a.name,c.branchcode,c.brname, at.code "
                ' Only account order is needed here because each account now has a single row.
                strSQL = strSQL & " order by c.acno"
            End If
            ' The two calls differ only in the third argument, which is False for SQL Server and
            ' True for every other database type.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                GetDataForSBIntCalcReportNew = OpenDataTable(strSQL, "InterestCalcReport", False)
            Else
                GetDataForSBIntCalcReportNew = OpenDataTable(strSQL, "InterestCalcReport", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForSBIntCalcReportNew", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Copies per-account credit interest from the temp table into accountmaster, using different
    ''' SQL for Oracle and for other databases. The two branches read different columns: Oracle sums
    ''' CrInterest and TaxOnCrInt, the other branch sums CrInterestAmt. The temp table must
    ''' therefore carry the columns that match the database in use. Errors are wrapped and rethrown,
    ''' so the method returns True or throws.
    ''' </summary>
    Public Function UpdateSBIntInAcMastDaily(ByVal strTempTblName As String) As Boolean
        Dim strSQL As String
        Dim daC As New dAccountTypeBR
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each column is set by a correlated subquery over the temp table. The closing IN
                ' filter limits the update to accounts present there; without it, accounts with no
                ' temp rows would have both columns set to NULL.
                strSQL = "update accountmaster a set a.crinterest = (select   sum(CrInterest) as newcrinterest " & _
                 " from " & strTempTblName & " where acno=a.acno group by acno), " & _
                 " a.TaxOnCrInt = (select sum(TaxOnCrInt) as newTaxOnCrInt " & _
                 " from " & strTempTblName & " where acno=a.acno group by acno) " & _
                 " where a.acno in( select acno from " & strTempTblName & " group by acno)"
                ExecuteQuery(strSQL, True, 180)
            Else
                ' SQL Server form: a derived table sums CrInterestAmt per account and rounds the
                ' total with dbo.roundoff using the smallest crinterestroundoff among that
                ' account's rows. The join on acno means accounts absent from the temp table are
                ' left unchanged.
                strSQL = "update accountmaster set crinterest = a.newcrinterest  from  accountmaster am," & _
                "(select acno,  dbo.roundoff(sum(CrInterestAmt),min(crinterestroundoff)) as newcrinterest   from " & strTempTblName & " si group by si.acno) a where am.acno =a.acno "
                ExecuteQuery(strSQL, False, 180)
            End If
            UpdateSBIntInAcMastDaily = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSBIntInAcMastDaily", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' This runs lanvovex_GenerateDataForSavingInt for the given temp table, date span and account
    ''' type, and returns its first result set as a new DataTable.
    ''' </summary>
    Public Function Proc_SavingIntCalc_SP(ByVal strTemtblName As String, ByVal dtUserInputStDate As DateTime, ByVal dtUserInputEndDate As DateTime, _
                                ByVal strRptDesc As String, ByVal mPartyEffect As Boolean, ByVal mBranchcode As Integer, _
                                ByVal mActype As Integer) As DataTable

        Dim dCn As DbConnection
        Dim dCmd As DbCommand
        Dim dAdpt As DbDataAdapter
        Dim strSql As String = ""
        Dim Statuscheck As Boolean
        Dim dtSavingIntCalc As DataTable
        dtSavingIntCalc = New DataTable
        Try
            ' The connection, command and adapter are all released in the Finally block, including
            ' when the procedure fails.
            dCn = cnOpenSP()
            dCmd = dCn.CreateCommand
            Statuscheck = True

            ' CommandTimeout is in seconds, so the procedure may run for up to three minutes.
            dCmd.CommandTimeout = 180
            dCmd.CommandType = CommandType.StoredProcedure
            dCmd.CommandText = "lanvovex_GenerateDataForSavingInt"

            dCmd.Parameters.Add(GetDBParameter(dCmd, "@strTemtblName", System.Data.DbType.String, strTemtblName, ParameterDirection.Input))
            dCmd.Parameters.Add(GetDBParameter(dCmd, "@dtUserInputStDate", System.Data.DbType.Date, dtUserInputStDate, ParameterDirection.Input))
            dCmd.Parameters.Add(GetDBParameter(dCmd, "@dtUserInputEndDate", System.Data.DbType.Date, dtUserInputEndDate, ParameterDirection.Input))
            ' The Boolean is sent as a 1 or 0 Int16, and the account type is sent as Int64.
            dCmd.Parameters.Add(GetDBParameter(dCmd, "@mPartyEffect", System.Data.DbType.Int16, IIf(mPartyEffect, 1, 0), ParameterDirection.Input))
            dCmd.Parameters.Add(GetDBParameter(dCmd, "@mActype", System.Data.DbType.Int64, mActype, ParameterDirection.Input))
            ' GetDataAdapter chooses the provider adapter from DBType. Fill then loads the
            ' procedure's first result set into the new table.
            dAdpt = GetDataAdapter(dCmd)
            dAdpt.Fill(dtSavingIntCalc)

            If Statuscheck = True Then
                Statuscheck = False
            End If

            Return dtSavingIntCalc

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Proc_SavingIntCalc_SP", gModuleName, True)
        Finally
            ' The connection is closed only if it is open, and it is disposed in either case. The
            ' command and adapter are then disposed if they were created.
            If dCn IsNot Nothing Then
                If dCn.State = ConnectionState.Open Then
                    dCn.Close()
                End If
                dCn.Dispose()
                dCn = Nothing
            End If
            If dCmd IsNot Nothing Then
                dCmd.Dispose()
                dCmd = Nothing
            End If
            If dAdpt IsNot Nothing Then
                dAdpt.Dispose()
                dAdpt = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Wraps a command in the data adapter for the current DBType. The command must come from the
    ''' matching provider, or DirectCast throws InvalidCastException, which is wrapped and rethrown.
    ''' For any other DBType the adapter stays a SqlDataAdapter with no command.
    ''' </summary>
    Private Function GetDataAdapter(ByVal cmd As DbCommand) As DbDataAdapter
        Try
            GetDataAdapter = New SqlDataAdapter
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                GetDataAdapter = New SqlDataAdapter(DirectCast(cmd, SqlCommand))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                GetDataAdapter = New OracleDataAdapter(DirectCast(cmd, OracleCommand))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.OLEDB Then
                GetDataAdapter = New OleDb.OleDbDataAdapter(DirectCast(cmd, OleDb.OleDbCommand))
            End If
            Return GetDataAdapter
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataAdapter", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Normalises a comma-separated list of account types for an IN clause. Each entry is trimmed
    ''' and blank entries are skipped. Every remaining entry is parsed as a Long in invariant
    ''' culture and re-formatted, so " 12, ,007 ,3" becomes "12,7,3". A non-numeric entry throws
    ''' FormatException, and an out-of-range entry throws OverflowException. An empty or all-blank
    ''' input returns an empty string. There is no Try here, so exceptions reach the caller
    ''' unwrapped.
    ''' </summary>
    Private Function GetAcTypeList(ByVal pAcTypes As String) As String
        Dim lstAcTypes As New System.Collections.Generic.List(Of String)
        For Each strItem As String In pAcTypes.Split(","c)
            Dim strValue As String = strItem.Trim()
            If strValue = "" Then Continue For
            lstAcTypes.Add(Long.Parse(strValue, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lstAcTypes.ToArray())
    End Function
    ''' <summary>
    ''' This sends one account's interest-application figures to VSTL_UpdateDetailforSBInt.
    ''' Amounts go as Currency, and the three indicators go as Int16.
    ''' </summary>
    Public Function InsertIntApplDtl_FromIntApply_Through_SP(ByVal pAcno As Double, ByVal pBrCode As Integer, ByVal pIntApplyDate As DateTime, ByVal pIntFromDate As DateTime, _
                                                             ByVal pToDate As DateTime, ByVal pCrIntAmt As Decimal, _
                                                             ByVal pDrIntAmt As Decimal, ByVal pPenalIntAmt As Decimal, _
                                                             ByVal pAgClgAmt As Decimal, ByVal pFLDSIQInt As Decimal, _
                                                             ByVal pIntAccumAmt As Decimal, ByVal pIntInd7 As Decimal, _
                                                             ByVal pDrIntInd As Int16, ByVal pCrIntInd As Int16, ByVal pPnlIntInd As Int16, _
                                                             ByVal pTaxOnDrInt As Decimal, ByVal pTaxOnCrInt As Decimal) As Boolean

        Dim dCmd As DbCommand
        Dim dCn As DbConnection
        Dim pTmpIntFromDate As Date
        Try
            ' A from-date of DateTime.MinValue stands for "not given" and is replaced by the apply
            ' date. For example, MinValue with an apply date of 31 March sends 31 March as
            ' @pIntFromDate.
            If pIntFromDate = System.DateTime.MinValue Then
                pTmpIntFromDate = pIntApplyDate
            Else
                pTmpIntFromDate = pIntFromDate
            End If

            With dCmd
                ' A new stored-procedure connection is opened for this single call and is closed
                ' in the Finally block.
                dCn = cnOpenSP()
                dCmd = dCn.CreateCommand()
                dCmd.CommandType = CommandType.StoredProcedure
                dCmd.CommandText = "VSTL_UpdateDetailforSBInt"

                ' The account number is held as a Double but sent as Int64, and the branch code is
                ' sent as Int16.
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@Acno", System.Data.DbType.Int64, pAcno, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pIntApplyDate", System.Data.DbType.DateTime, pIntApplyDate, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pBrCode", System.Data.DbType.Int16, pBrCode, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pIntFromDate", System.Data.DbType.DateTime, pTmpIntFromDate, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pToDate", System.Data.DbType.DateTime, pToDate, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pCrIntAmt", System.Data.DbType.Currency, pCrIntAmt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pDrIntAmt", System.Data.DbType.Currency, pDrIntAmt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pPenalIntAmt", System.Data.DbType.Currency, pPenalIntAmt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pAgClgAmt", System.Data.DbType.Currency, pAgClgAmt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pFLDSIQInt", System.Data.DbType.Currency, pFLDSIQInt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pIntAccumAmt", System.Data.DbType.Currency, pIntAccumAmt, ParameterDirection.Input))

                ' pIntInd7 is sent as Currency, like the amounts, not as an Int16 like the
                ' indicators that follow.
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pIntInd7", System.Data.DbType.Currency, pIntInd7, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pDrIntInd", System.Data.DbType.Int16, pDrIntInd, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pCrIntInd", System.Data.DbType.Int16, pCrIntInd, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pPnlIntInd", System.Data.DbType.Int16, pPnlIntInd, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pTaxOnDrInt", System.Data.DbType.Currency, pTaxOnDrInt, ParameterDirection.Input))
                dCmd.Parameters.Add(GetDBParameter(dCmd, "@pTaxOnCrInt", System.Data.DbType.Currency, pTaxOnCrInt, ParameterDirection.Input))
                ' The procedure's result set is not read. Any failure throws, so the method
                ' returns True or raises the wrapped error.
                dCmd.ExecuteNonQuery()
                InsertIntApplDtl_FromIntApply_Through_SP = True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntApplDtl_FromIntApply_Through_SP", gModuleName, True)
        Finally
            ' The connection is closed and disposed only when it is not already closed.
            dCmd = Nothing

            If dCn IsNot Nothing AndAlso dCn.State <> ConnectionState.Closed Then
                dCn.Close()
                dCn.Dispose()
                dCn = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the accounts an interest run should process, built as one of seven queries.
    ''' Staff-only runs join customer with Staff=1. Non-staff runs with bank nature 14 or 15 during
    ''' interest calculation add an NPA filter. All other runs choose by blnIsLoanAc: 1 selects loan
    ''' accounts with base type 5, 2 selects accounts with base type 4 plus branch details, and any
    ''' other value selects a narrow column set. In the first two groups, any value other than 1
    ''' falls to the narrow columns. The account-type list is honoured only in the last group.
    ''' </summary>
    Public Function sGetRsForIntCal_ARS(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcNo As Double, _
                                            ByVal pToAcNo As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short, _
                                            Optional ByVal blnForStaffOnly As Boolean = False, Optional ByVal blnAtTimeOfIntcal As Boolean = False, _
                                            Optional ByVal blnIsLoanAc As Short = 0, Optional ByVal pIsForMultipleActype As Boolean = False, _
                                            Optional ByVal mAcType As String = "", Optional ByVal pForClosing As Boolean = False) As DataTable

        Dim StrSql As String
        Try
            ' Loan variants return every column of accounts, parameters, master, type and
            ' loandetails. Non-loan variants return account columns plus product code and the two
            ' interest-apply dates.
            If blnForStaffOnly = True Then
                If blnIsLoanAc = 1 Then

                    StrSql = " Select a.*,b.*,am.*,t.*,l.* from accounts a,accounttypebranchparameters b,accountmaster am ,accounttype t,loandetails l ,customer c where c.Code =a.CustomerNumber and c.Staff=1 and  a.acno=am.acno and a.actype = b.code and" & _
                                    " a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
                                    " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
                                    " and a.AcType between " & pFrAcType & " and " & pToAcType & _
                                    " and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode and a.acno=l.acno and a.branchcode = l.branchcode "

                    ' GetIsNullForSQL supplies the provider's null-replacement function, so a NULL
                    ' status counts as 0 and the account is kept. Only status 9, or an interest
                    ' indicator of 9, excludes the account.
                    StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                    StrSql = StrSql & " order by a.AcType,a.acno "
                Else
                    StrSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a,accounttypebranchparameters b,accountmaster am ,customer c where c.Code =a.CustomerNumber and c.Staff=1 and  a.acno=am.acno and a.actype = b.code and" & _
                        " a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
                        " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
                        " and a.AcType between " & pFrAcType & " and " & pToAcType

                    StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                    StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                    StrSql = StrSql & " order by a.AcType,a.acno "
                End If
            Else
                ' getBankNature is called once for each comparison in this condition.
                If (getBankNature() = 15 OrElse getBankNature() = 14) AndAlso blnAtTimeOfIntcal Then
                    If blnIsLoanAc = 1 Then
                        StrSql = " Select a.*,b.*,am.*,t.*,l.* from accounts a,accounttypebranchparameters b,accountmaster am,accounttype t,loandetails l where a.acno=am.acno and a.actype = b.code and" & _
                                           " a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
                                           " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
                                           " and a.AcType between " & pFrAcType & " and " & pToAcType & _
                                           " and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode and a.acno=l.acno and a.branchcode = l.branchcode "

                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                        ' Keeps loans whose NPA code matches an iNPAParameter row with
                        ' ReceivableIntReversReq NULL or 0 and whose StartAcType to EndAcType
                        ' range contains the account's type.
                        StrSql = StrSql & " and NPACode in(select Code from iNPAParameter where " & GetIsNullForSQL() & "(ReceivableIntReversReq ,0) =0 and a.Actype between StartAcType and EndAcType)"
                        StrSql = StrSql & " order by a.AcType,a.acno "
                    Else
                        StrSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a,accounttypebranchparameters b,accountmaster am where a.acno=am.acno and a.actype = b.code and" & _
                                 " a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
                                 " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
                                 " and a.AcType between " & pFrAcType & " and " & pToAcType

                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                        StrSql = StrSql & " and NPACode in(select Code from iNPAParameter where " & GetIsNullForSQL() & "(ReceivableIntReversReq ,0) =0 and a.Actype between StartAcType and EndAcType)"
                        StrSql = StrSql & " order by a.AcType,a.acno "
                    End If
                Else
                    If blnIsLoanAc = 1 Then
                        StrSql = " Select a.*,b.*,am.*,t.*,l.* from accounts a,accounttypebranchparameters b,accountmaster am,accounttype t,loandetails l where a.acno=am.acno and a.actype = b.code and" & _
                                    " a.currencycode=b.currencycode and a.branchcode = b.branchcode  and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode and a.acno=l.acno and a.branchcode = l.branchcode " & _
                                    " and a.branchcode between " & pFromBr & " and " & pToBr & _
                                    " and a.acno between " & pFromAcNo & " and " & pToAcNo

                        ' With a list, the IN clause replaces the from/to type range entirely, and
                        ' pFrAcType and pToAcType are ignored.
                        If pIsForMultipleActype Then
                            StrSql = StrSql & " and a.AcType in (" & GetAcTypeList(mAcType) & ") "
                        Else
                            StrSql = StrSql & " and a.AcType between " & pFrAcType & " and " & pToAcType
                        End If

                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                        ' Outside closing, a type is kept only if its intonemibasis is NULL or 0,
                        ' or if it is 1 and the loan's installmenttype is 1.
                        If Not pForClosing Then StrSql = StrSql & " and (" & GetIsNullForSQL() & "(t.intonemibasis,0)=0 or (" & GetIsNullForSQL() & "(t.intonemibasis,0)= 1 and l.installmenttype = 1)) "
                        StrSql = StrSql & " and t.basetype = 5 order by a.AcType,a.acno "
                    ElseIf blnIsLoanAc = 2 Then

                        ' The left outer join keeps accounts that have no BranchMaster row; for
                        ' those, BrCode and BrName come back NULL.
                        StrSql = " Select a.*,b.*,am.*,t.*,bm.code  as BrCode,bm.Name as BrName from accounttypebranchparameters b,accountmaster am,accounttype t,accounts a left outer join BranchMaster bm on bm.Code=a.branchcode where a.acno=am.acno and a.actype = b.code and" & _
                                                     " a.currencycode=b.currencycode and a.branchcode = b.branchcode  and a.actype = t.code and b.code = t.code and a.currencycode = t.currencycode " & _
                                                     " and a.branchcode between " & pFromBr & " and " & pToBr & _
                                                     " and a.acno between " & pFromAcNo & " and " & pToAcNo

                        If pIsForMultipleActype Then
                            StrSql = StrSql & " and a.AcType in (" & GetAcTypeList(mAcType) & ") "
                        Else
                            StrSql = StrSql & " and a.AcType between " & pFrAcType & " and " & pToAcType
                        End If

                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                        StrSql = StrSql & " and t.basetype = 4 order by a.AcType,a.acno "
                    Else
                        StrSql = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from accounts a,accounttypebranchparameters b,accountmaster am where a.acno=am.acno and a.actype = b.code and" & _
                                    " a.currencycode=b.currencycode and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
                                    " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
                                    " and a.AcType between " & pFrAcType & " and " & pToAcType
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
                        StrSql = StrSql & " order by a.AcType,a.acno "
                    End If
                End If
            End If

            ' The result table is named after the inherited TableName, and the third argument is
            ' always True here, whatever the database type.
            sGetRsForIntCal_ARS = OpenDataTable(StrSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCal_ARS", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Deletes interestcalchistory rows whose user start and end dates both equal the given dates
    ''' and whose auto is zero or more. The rows must also belong to accounts inside the branch,
    ''' account-number and account-type ranges with the given base type. Errors are reported under
    ''' the name DeleteExistHistCalcRecord.
    ''' </summary>
    Public Function DeleteExistHistCalcRecord_ars(ByVal pStAcno As Double, ByVal pEndAcno As Double, _
                                        ByVal pStBrCode As Integer, ByVal pEndBrCode As Integer, _
                                        ByVal pStActype As Integer, ByVal pEndAcType As Integer, ByVal pUserInputStDate As Date, _
                                        ByVal pUserInputEndDate As Date, ByVal pReportDesc As String, ByVal mBasetype As Short) As Boolean
        Dim strSQL As String
        Try
            ' Dates are formatted with SQLDATEFORMAT and usCulture, so the literal does not depend
            ' on the machine's culture. Only exact date matches are removed, not overlapping
            ' spans.
            strSQL = "delete from interestcalchistory where userinputstdate='" & pUserInputStDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and userinputenddate='" & pUserInputEndDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and auto >=0 "
            ' An empty description leaves out the filter, so rows for every report description in
            ' the span are deleted.
            If pReportDesc <> "" Then
                strSQL = strSQL & " and reportdesc='" & pReportDesc.Replace("'", "''") & "'"
            End If
            strSQL = strSQL & " and acno in (select acno from accounts where branchcode between " & pStBrCode & "  and " & pEndBrCode & " and acno between " & pStAcno & " and " & pEndAcno & " and AcType between " & pStActype & " and  " & pEndAcType & " and basetype = " & mBasetype & ")"
            ExecuteQuery(strSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistHistCalcRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the current largest non-negative auto value in interestcalchistory, not that value
    ''' plus one. The null-replacement wrapper turns an empty MAX into 0, and a Nothing result from
    ''' ExecuteScalar also gives 0. For example, autos 1, 2 and 7 return 7, and an empty table
    ''' returns 0.
    ''' </summary>
    Public Function GetNextAutoofIntCalc() As Long
        Dim strSQL As String
        Dim retValue As Object
        Try
            strSQL = "select " & GetIsNullForSQL() & "(max(auto),0) from interestcalchistory where auto >=0 "
            retValue = ExecuteScalar(strSQL, True)
            If IsNothing(retValue) = True Then
                GetNextAutoofIntCalc = 0
            Else
                GetNextAutoofIntCalc = CLng(retValue)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoofIntCalc", gModuleName, True)
        End Try
    End Function
End Class
