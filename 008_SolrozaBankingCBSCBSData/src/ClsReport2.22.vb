' Builds a Crystal Reports account statement for one account and returns the filled
' ReportDocument. GetSinglePartyStatment runs in a fixed order. It reads joint holders, nominees,
' the customer's address and balance, and the account master details. It then turns the caller's
' transaction table into a typed report table with running and closing balances, picks a report
' template, and binds the table and subreports. Last, it sets header, footer and formula text.
' AmountMovesBalance is the single rule for which lines change the balance, shared by both balance
' passes so the figures agree. Lookups are plain SQL through the inherited clsCommon helpers, with
' the syntax switched on DBType.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Web
Imports System.Drawing
Imports System.Text

Imports System.Data.OleDb
Imports System.Data.SqlDbType
Imports System.Text.RegularExpressions
Imports System.Data.OracleClient

Imports System.Transactions

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

#Region " Party Statement Reports "
    ''' <summary>
    ''' Builds the printable statement for one account. dtParty is read partly by position. Column 0
    ''' is the transaction date and 2 the particulars. Column 3 is the cheque number and 4 the
    ''' deposit number. Column 5 is a type code: values below 4 are credits and the rest are debits.
    ''' Column 6 is the amount, 7 the transaction id, 11 the value date, and 12 a date used for the
    ''' limit history range. The ttype, TransactionCode, BranchCode, vouchertype and chequedate
    ''' columns are read by name and must exist. Returns Nothing when no account row matches
    ''' dblStartAcNo. Any error not swallowed by an inner Try is rethrown through basGen.LANVOVEXError.
    ''' </summary>
    Public Function GetSinglePartyStatment(ByVal dtParty As DataTable, ByVal dblStartAcNo As Long, ByVal intAcSelection As Short, ByVal curOpBal As Decimal, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal strLmtDtl As String, ByVal strIntRate As String, ByVal strPrtyStmtRemark As String, ByVal intPrnBal As Short, ByVal intPrnChk As Short, Optional ByVal vrStDate As Object = Nothing, Optional ByVal vrEnDate As Object = Nothing, Optional ByVal pLimIntAcno As Double = 0, Optional ByRef blndata As Boolean = True, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal intBaseType As Integer = 0, Optional ByVal StatementDate As Object = Nothing, Optional ByVal OpeningDate As Object = Nothing, Optional ByVal OpeningBalance As Decimal = 0, Optional ByVal pReportType As RptFileTypeEnum = CType(1, RptFileTypeEnum), Optional ByVal mCbsBranch As Boolean = False, Optional ByVal blnOprSpr As Boolean = False, Optional ByVal depositNo As Short = 0, Optional ByVal regionalLang As Short = 0, Optional ByVal printedBy As String = "") As ReportDocument

        Dim barcodeAcNoBal As Byte() = Nothing
        Dim barcodeFromTo As Byte() = Nothing
        Dim mText As String
        Dim mPageName As String
        Dim intPartyType As Short
        Dim mTotalPartyBal As Decimal
        Dim mChequeNo As Integer
        Dim mDate As Date
        Dim k As Integer
        Dim intStandAddress As Boolean
        Dim intSerialNo As Short
        Dim mDataTable As DataTable
        Dim dtAddr As DataTable
        Dim dtAcc As DataTable
        Dim dtNominee As DataTable
        Dim objReport As New clsCallReport
        Dim strJointName As String
        Dim strNominee As String
        Dim objAcMaster As dAccountMaster
        Dim mBRNAME As String, mBRCITY As String
        Dim mCustClose As String
        Dim biccode As String
        Dim MICRForDisp As String
        Dim selfNo As String
        Dim intBrCode As Integer

        Dim intDataCount As Integer
        Dim dtAccMstCom As DataTable
        Dim intTrType As Short
        Dim intIntRemCnt As Short

        Dim mDTResh As DataTable
        Dim mTotalCount As Short
        Dim strBranchName As String
        Dim tmpDate As Date
        Dim mRs As DataTable
        Dim strLimitDoc As String
        Dim aryLmtDt As Object
        Dim aryIntRate As Object
        Dim aryIntRateDtl As Object
        Dim tmpStrlmtDtl As String
        Dim dtLimitInt As DataTable
        Dim mShowLimitInt As Boolean
        Dim strJointSign As String
        Dim phoneNo As String

        Dim strBrCode As String
        Dim txtBuff As New StringBuilder

        Dim mLockerArea As String = ""
        Dim strOldAcNo As String = ""
        Dim dblTotalInterstAmt As Double
        Dim dtHypothecation As DataTable
        Dim strHypQuery As String
        Dim dtm As Date
        Dim dtms As Date
        Dim dtSysdate As String
        Dim strBrAddL As String
        Dim strBrCityStat As String

        strJointName = String.Empty
        strNominee = String.Empty
        strJointSign = String.Empty

        mDataTable = Nothing
        dtAddr = Nothing
        dtAcc = Nothing
        dtNominee = Nothing
        dtAccMstCom = Nothing

        mDTResh = Nothing
        mRs = Nothing
        dtLimitInt = Nothing

        Dim strSQL As String
        Dim bankNature As Byte
        Dim boolOpBal As Boolean

        Dim dtHypothe As DataTable
        Dim pOpDate As Date
        Try
            Dim dr As DataRow
            Dim dbl As Double
            Dim mTSTable As DataTable

            boolOpBal = False
            ' bankNature comes from getBankNature once and is reused for every later branch. The
            ' customer-card check further down calls getBankNature again instead of reusing this
            ' value.
            bankNature = getBankNature
            ' boolOpBal is True only for base type 6. It later makes the ChequeNo column take the
            ' deposit number (column 4) instead of the cheque number (column 3), and sets the
            ' column header to "Dep No.".
            If intBaseType = 6 Then
                boolOpBal = True
            End If

            ' For any base type except 1, StatementDate wins over OpeningDate when both are given.
            ' If neither is given, pOpDate keeps the default Date value.
            If intBaseType <> 1 Then
                If Not StatementDate Is Nothing Then
                    pOpDate = CDate(StatementDate)
                ElseIf Not OpeningDate Is Nothing Then
                    pOpDate = CDate(OpeningDate)
                End If
            End If

            ' Joint holders are the JointNames rows for the account whose Status, with null read
            ' as 0, is not 9. GetIsNullForSQL supplies the null function name for the current
            ' database.
            strSQL = "SELECT Name FROM JointNames WHERE AcNo =  " & dblStartAcNo & " And " & GetIsNullForSQL() & "(Status,0) <> 9 "

            mDTResh = OpenDataTable(strSQL, , True)
            strJointName = ""

            ' Every name gets a leading comma, and the trim below removes it. Rows "A" and "B"
            ' give ",A,B", which becomes "A,B". No rows give an empty string.
            For k = 0 To mDTResh.Rows.Count - 1
                strJointName = strJointName & "," & mDTResh.Rows(k)("Name")
            Next k
            strJointName = strJointName.Trim(",").Trim
            If strJointName.Trim = "" Then
                ' The signatory fallback runs only when there are no joint names and the
                ' BankShortName setting matches one of two values, compared in upper case. Only
                ' signatories whose expiry date is on or after the working date are listed. The
                ' same condition is checked again later to relabel the report field.
                If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDATO" Or (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "DORSAFEN" Then
                    strSQL = "select * from signatories where acno =  " & dblStartAcNo & " And " & GetIsNullForSQL() & "(Status,0) <> 9 and expirydate >='" & GetDateStringForSQL(mWorkingDate) & "'"

                    mDTResh = OpenDataTable(strSQL, , True)
                    strJointSign = ""

                    For k = 0 To mDTResh.Rows.Count - 1
                        strJointSign = strJointSign & "," & mDTResh.Rows(k)("Name")
                    Next k
                    strJointSign = strJointSign.Trim(",").Trim
                End If
            End If
            '*******************Fetch And Display Nominee Names******************************
            strSQL = "SELECT Name,NomineeNo FROM Nominees WHERE AcNo =  " & dblStartAcNo
            ' Each nominee is shown as Name, or as Name-NomineeNo when the number is not zero. Two
            ' spaces are appended before Val so that a DBNull number turns into a blank string,
            ' and Val reads that as 0. Nominees are joined with commas and no leading comma.
            dtNominee = New DataTable
            dtNominee = OpenDataTable(strSQL, , True)
            strNominee = ""
            For k = 0 To dtNominee.Rows.Count - 1
                If strNominee.ToString.Trim = "" Then
                    strNominee = dtNominee.Rows(k)("Name") & IIf(Not Val(dtNominee.Rows(k)("NomineeNo") & "  ") = 0, "-" & dtNominee.Rows(k)("NomineeNo"), "")
                Else
                    strNominee = strNominee & "," & dtNominee.Rows(k)("Name") & IIf(Not Val(dtNominee.Rows(k)("NomineeNo") & "  ") = 0, "-" & dtNominee.Rows(k)("NomineeNo"), "")
                End If
            Next k
            ' The nominee table is cleared and released here because only the joined strNominee
            ' string is used from now on.
            dtNominee.Rows.Clear()
            dtNominee = Nothing

            strNominee = strNominee.Trim(",").Trim
            ' The function result is preset to Nothing. If no accounts row matches dblStartAcNo,
            ' the big If below is skipped and the caller gets Nothing.
            GetSinglePartyStatment = Nothing
            ' The report's data source is built as a new table. Its column names are the field
            ' names the report templates bind to, so renaming one breaks the report. Account-level
            ' values are copied onto every row because the report reads them per row.
            mDataTable = New DataTable
            mDataTable.Columns.Add("acno", GetType(Double))
            mDataTable.Columns.Add("name", GetType(String))
            mDataTable.Columns.Add("AlphaCode", GetType(String))
            mDataTable.Columns.Add("Status", GetType(String))
            mDataTable.Columns.Add("OpenBal", GetType(Decimal))
            mDataTable.Columns.Add("CloseBal", GetType(Decimal))
            ' The Date column is a String only when both mShowSecondDate and mBankNature are set
            ' and neither bankNature 14 nor a BankShortName of PB applies. In every other case it
            ' is a real Date. ValueDate is a String whenever both flags are set.
            If mShowSecondDate Then
                If mBankNature Then
                    If bankNature = 14 Or (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "PB" Then
                        mDataTable.Columns.Add("Date", GetType(Date))
                    Else
                        mDataTable.Columns.Add("Date", GetType(String))
                    End If
                Else
                    mDataTable.Columns.Add("Date", GetType(Date))
                End If
            Else
                mDataTable.Columns.Add("Date", GetType(Date))
            End If
            mDataTable.Columns.Add("Particulars", GetType(String))
            mDataTable.Columns.Add("ChequeNo", GetType(Integer))
            mDataTable.Columns.Add("Debit", GetType(Decimal))
            mDataTable.Columns.Add("Credit", GetType(Decimal))
            mDataTable.Columns.Add("Balance", GetType(Decimal))
            mDataTable.Columns.Add("CurrencyCode", GetType(String))
            If mShowSecondDate Then
                If mBankNature Then
                    mDataTable.Columns.Add("ValueDate", GetType(String))
                Else
                    mDataTable.Columns.Add("ValueDate", GetType(Date))
                End If
            Else
                mDataTable.Columns.Add("ValueDate", GetType(Date))
            End If
            mDataTable.Columns.Add("TrnId", GetType(Decimal))
            mDataTable.Columns.Add("Opr", GetType(String))
            mDataTable.Columns.Add("Sup", GetType(String))
            mDataTable.Columns.Add("ClosingDate", GetType(Date))
            mDataTable.Columns.Add("Type", GetType(Integer))
            mDataTable.Columns.Add("BaseType", GetType(Integer))
            mDataTable.Columns.Add("VoucherType", GetType(Integer))
            mDataTable.Columns.Add("chequedate", GetType(Date))
            mDataTable.Columns.Add("bankingmethod", GetType(Short))
            mDataTable.Columns.Add("TransactionCode", GetType(Short))
            mDataTable.Columns.Add("OprAlpha", GetType(String))
            mDataTable.Columns.Add("SprAlpha", GetType(String))
            mDataTable.Columns.Add("CustNo", GetType(Long))
            mDataTable.Columns.Add("EmailId", GetType(String))
            mDataTable.Columns.Add("CellPhone", GetType(String))
            mDataTable.Columns.Add("OprModeDescr", GetType(String))
            mDataTable.Columns.Add("OpeningDate", GetType(Date))
            mDataTable.Columns.Add("tdate", GetType(String))
            mDataTable.Columns.Add("AcNo_Balance", GetType(System.Byte()))
            mDataTable.Columns.Add("fromDate_ToDate", GetType(System.Byte()))

            'Condition used to avoid adding branch code with party acno
            If bankNature = 11 AndAlso CDbl(Left(dblStartAcNo, 4)) <> 9999 Then
                intBrCode = CInt(Left(dblStartAcNo, 4))
            Else
                intBrCode = mBranchCode
            End If
            ' The address query has four forms. For base type 6, Balance is a subquery over
            ' DepositMaster rows not in status 9: deposit, interest, paid-back withdrawal,
            ' withdrawal tax and excess interest are added, and withdrawals, dues, interest paid,
            ' tax and penalty are subtracted. Every other form reads ClearBalance plus PendingClg
            ' plus AccumulatedInt from AccountMaster. With bankNature 19, the office address
            ' columns are aliased to the res* names so later code reads the same column names.
            If intBaseType = 6 Then
                If (bankNature = 19) Then
                    strSQL = "select c.code,c.name,c.OfficeAddress1 as resaddress1,c.OfficeAddress2 as resaddress2,c.OfficeAddress3 as resaddress3,c.OffCity as rescity,c.OffPin as respin, c.OffPhone1 as resphone1,c.OffPhone2 as resphone2,c.cellphone,c.EmailID,at.alphacode ,(Select sum(" & GetIsNullForSQL() & "(d.DepositAmount,0)-" & GetIsNullForSQL() & "(d.PartWithdrawal,0)+" & GetIsNullForSQL() & "(d.InterestAmount,0)-" & GetIsNullForSQL() & "(d.PartwithdrawalDue,0)-" & GetIsNullForSQL() & "(d.InterestPaid,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalPaid,0)-" & GetIsNullForSQL() & "(d.CummulativeTax,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalTax,0)+" & GetIsNullForSQL() & "(d.ExcessInterest,0)-" & GetIsNullForSQL() & "(d.PenalAmount,0)) from DepositMaster d where d.acno=a.acno and d.status<>9) as Balance  from accounts a, customer c,accounttype at where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=c.branchcode  and a.acno = " & dblStartAcNo
                Else
                    strSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.cellphone,c.EmailID,at.alphacode ,(Select sum(" & GetIsNullForSQL() & "(d.DepositAmount,0)-" & GetIsNullForSQL() & "(d.PartWithdrawal,0)+" & GetIsNullForSQL() & "(d.InterestAmount,0)-" & GetIsNullForSQL() & "(d.PartwithdrawalDue,0)-" & GetIsNullForSQL() & "(d.InterestPaid,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalPaid,0)-" & GetIsNullForSQL() & "(d.CummulativeTax,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalTax,0)+" & GetIsNullForSQL() & "(d.ExcessInterest,0)-" & GetIsNullForSQL() & "(d.PenalAmount,0)) from DepositMaster d where d.acno=a.acno and d.status<>9) as Balance  from accounts a, customer c,accounttype at where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=c.branchcode  and a.acno = " & dblStartAcNo
                End If

            ElseIf DBType = 2 Then
                ' On DBType 2 the query uses nvl and the "expression alias" form. The other
                ' branches use isnull and the "Balance = expression" form of the other database's
                ' syntax.
                strSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.cellphone,c.EmailID,at.AccountName as alphacode ,nvl(am.ClearBalance,0) + nvl(am.PendingClg,0) + nvl(am.AccumulatedInt,0) Balance   from accounts a, customer c,accounttype at,AccountMaster am where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=am.branchcode  and a.acno = am.acno and a.acno = " & dblStartAcNo

            ElseIf bankNature = 19 Then
                strSQL = "select c.code,c.name,c.OfficeAddress1 as resaddress1,c.OfficeAddress2 as resaddress2,c.OfficeAddress3 as resaddress3,c.OffCity as rescity,c.OffPin as respin, c.OffPhone1 as resphone1,c.OffPhone2 as resphone2,c.cellphone,c.EmailID,at.AccountName as alphacode ,Balance = isnull(am.ClearBalance,0) + isnull(am.PendingClg,0) + isnull(am.AccumulatedInt,0)  from accounts a, customer c,accounttype at,AccountMaster am where at.CurrencyCode = a.CurrencyCode and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=am.branchcode  and a.acno = am.acno and a.acno = " & dblStartAcNo
            Else
                strSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.cellphone,c.EmailID,at.AccountName as alphacode ,Balance = isnull(am.ClearBalance,0) + isnull(am.PendingClg,0) + isnull(am.AccumulatedInt,0)  from accounts a, customer c,accounttype at,AccountMaster am where at.CurrencyCode = a.CurrencyCode and  at.code=a.actype and  a.customernumber = c.code and a.branchcode=am.branchcode  and a.acno = am.acno and a.acno = " & dblStartAcNo
            End If
            ' The SQL text is logged before it runs, so a failing query can be found in the log.
            AddToLog("GetSinglePartyStatment", strSQL)
            dtAddr = OpenDataTable(strSQL, , True)

            Dim oldAccno As String

            ' When DISPLAYOLDACNO is YES, the previous account number is looked up in acccheck. It
            ' is shown in the header only when the lookup returns a non-empty value.
            oldAccno = System.Configuration.ConfigurationManager.AppSettings("DISPLAYOLDACNO")

            ' mShowLimitInt is True only when the Oman setting reads YES in any letter case. It
            ' selects report 9076 and skips the deposit, limit, nominee, joint-name and
            ' branch-address fills further down.
            mShowLimitInt = IIf(UCase(System.Configuration.ConfigurationManager.AppSettings("Oman") & "") = "YES", True, False)

            If UCase(oldAccno) = "YES" Then
                strSQL = "select originalaccno from acccheck where newAccNo=" & dblStartAcNo
                strOldAcNo = ExecuteScalar(strSQL, True)
            End If
            ' The account query uses left outer joins for the closing operator, closing
            ' supervisor, account type and operation mode. An open account with no closing users
            ' still returns a row. The operation mode description is taken only for the EN-US
            ' language rows.
            strSQL = "select a.acno,AT.AccountName as alphacode,br.Name as BranchName ,br.City ,Br.State , a.name,b.descr as status,a.CurrencyCode,a.BranchCode,Br.AlphaCode as BrAlphaCode ,u1.AlphaCode as Opr,u2.AlphaCode as Sup,a.ClosingDate,AT.bankingmethod,a.openingdate,om.descr OprModeDescr,br.biccode,br.citycode,br.selfbankclg,br.selfbranchclg,MICRForDisp " & _
            " from accounts a LEFT OUTER JOIN users u1 ON a.ClosingOperator = u1.code LEFT OUTER JOIN users u2 ON a.ClosingSupervisor = u2.code LEFT OUTER JOIN Accounttype AT on A.AcType= AT.Code left join operationmode om on a.operationmode = om.code and upper(om.langid)='EN-US' , accountstatus b,BranchMaster Br where a.status = b.code and a.acno =" & dblStartAcNo & " and a.branchcode = br.code"
            AddToLog("GetSinglePartyStatment", strSQL)
            dtAcc = OpenDataTable(strSQL, , True)

            ' Everything from here to the return depends on at least one account row. Many later
            ' lines read dtAcc.Rows(0) without checking.
            If dtAcc.Rows.Count > 0 Then
                mBRNAME = dtAcc.Rows(0)("BranchName") & ""
                mBRCITY = dtAcc.Rows(0)("City") & ""
                mCustClose = dtAcc.Rows(0)("Status")
                biccode = dtAcc.Rows(0)("biccode") & ""
                MICRForDisp = dtAcc.Rows(0)("MICRForDisp") & ""
                ' selfNo joins the branch's city code, bank clearing code and branch clearing code
                ' with no separator. Any null part adds nothing.
                selfNo = dtAcc.Rows(0)("citycode") & "" & dtAcc.Rows(0)("selfbankclg") & "" & dtAcc.Rows(0)("selfbranchclg") & ""

                'Barcode for passbook
                Dim strPassBkAcNo As String = ""
                Dim strPrtyBalFromTo As String = ""
                ' Only for bankNature 12 are two barcodes built. The first is the account number
                ' followed by the absolute balance with two decimals and " C" (balance above 0) or
                ' " D" (zero or below), padded on the left with '*' to 15 characters. Account 1001
                ' with balance 1500 gives "1001******1500.00 C".
                If bankNature = 12 Then
                    Try
                        strPassBkAcNo = dblStartAcNo
                        If dtAddr.Rows(0)("Balance") > 0 Then
                            strPassBkAcNo = strPassBkAcNo & IIf(IsDBNull(dtAddr.Rows(0)("Balance")), "", (CDec(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00") & " C").ToString.PadLeft(15, "*"))
                        Else
                            strPassBkAcNo = strPassBkAcNo & IIf(IsDBNull(dtAddr.Rows(0)("Balance")), "", (CDec(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00") & " D").ToString.PadLeft(15, "*"))
                        End If
                        'Convert Text to BarCode
                        barcodeAcNoBal = GetBarCode128Byte(strPassBkAcNo, 1100)
                        ' The second barcode encodes the statement period as start and end dates
                        ' in dd/MMM/yyyy joined by "**". Any failure in this block, such as a
                        ' period date that cannot be converted, is swallowed and leaves both
                        ' barcode arrays Nothing.
                        strPrtyBalFromTo = CDate(vrStDate).ToString("dd/MMM/yyyy") & "**" & CDate(vrEnDate).ToString("dd/MMM/yyyy")
                        barcodeFromTo = GetBarCode128Byte(strPrtyBalFromTo, 900)
                    Catch ex As Exception
                    End Try
                End If

                ' dblTotalBal is the running balance of the second pass. lBal is the closing
                ' balance of the first pass. Both start from curOpBal and go through the same
                ' AmountMovesBalance checks, so the last row's Balance equals CloseBal.
                Dim dblTotalBal As Decimal

                dblTotalBal = curOpBal
                ' *******************Set OpeningBalance
                Dim lBal As Decimal
                lBal = curOpBal
                ' The closing balance is worked out in a first pass so that every detail row can
                ' carry the same CloseBal. Example: opening 1000, a credit of 200 and a debit of
                ' 50 give 1150. Which amounts count is decided by AmountMovesBalance, the rule
                ' the second loop uses too, so the closing figure agrees with the last running
                ' balance.
                For k = 0 To dtParty.Rows.Count - 1
                    intTrType = IIf(IsDBNull(dtParty.Rows(k)("ttype")), 0, dtParty.Rows(k)("ttype"))
                    If dtParty.Rows(k)(5) < 4 Then
                        If AmountMovesBalance(True, intTrType, 0, intBaseType, bankNature) Then
                            lBal += Val(dtParty.Rows(k)(6))
                        End If
                    Else
                        ' This pass reads vouchertype only for a debit whose ttype is not 26.
                        If AmountMovesBalance(False, intTrType, If(intTrType = 26, 0, Val(dtParty.Rows(k)("vouchertype") & "")), intBaseType, bankNature) Then
                            lBal -= Val(dtParty.Rows(k)(6))
                        End If
                    End If
                Next

                ' Second pass: each dtParty row becomes one report row, in the order given.
                ' Sorting dtParty first is therefore up to the caller, and the running balance
                ' follows that order.
                For j As Integer = 0 To dtParty.Rows.Count - 1
                    intTrType = IIf(IsDBNull(dtParty.Rows(j)("ttype")), 0, dtParty.Rows(j)("ttype"))

                    ' A line booked by another branch gets a note on its Particulars. With
                    ' TransactionCode 12 and BranchCode 7, the text gains " (Trn From 12 Br)".
                    ' Accounts whose number starts with 9999 never get the note.
                    If Left(dblStartAcNo, 4) <> "9999" AndAlso Val(dtParty.Rows(j)("TransactionCode") & "") <> Val(dtParty.Rows(j)("BranchCode") & "") Then
                        strBrCode = " (Trn From " & dtParty.Rows(j)("TransactionCode") & " Br)"
                    Else
                        strBrCode = ""
                    End If

                    ' Name, type, status, currency, operator, supervisor, closing date, opening
                    ' date and banking method come from the single account row. They repeat on
                    ' every line.
                    dr = mDataTable.NewRow
                    dr("acno") = dblStartAcNo

                    ' tdate is optional in dtParty. When the column is missing, the report column
                    ' stays DBNull.
                    If dtParty.Columns.Contains("tdate") Then
                        dr("tdate") = dtParty.Rows(j)("tdate").ToString
                    End If

                    dbl = dr("acno")

                    ' The same barcode arrays are attached to every row. For any bankNature other
                    ' than 12 they are Nothing, which leaves the byte columns DBNull.
                    dr("AcNo_Balance") = barcodeAcNoBal
                    dr("fromDate_ToDate") = barcodeFromTo

                    dr("Name") = dtAcc.Rows(0)("Name")
                    dr("AlphaCode") = dtAcc.Rows(0)("AlphaCode")
                    dr("status") = dtAcc.Rows(0)("status")
                    If dtAddr.Rows.Count > 0 Then
                        dr("CustNo") = dtAddr.Rows(0)("code")
                        dr("EmailId") = dtAddr.Rows(0)("EmailId") & ""
                        dr("CellPhone") = dtAddr.Rows(0)("CellPhone") & ""
                    End If
                    dr("OprModeDescr") = dtAcc.Rows(0)("OprModeDescr")
                    dr("OpeningDate") = dtAcc.Rows(0)("OpeningDate")
                    ' OpenBal and CloseBal are the same on every row. CloseBal comes from the
                    ' first pass, so it is known even on the first printed line.
                    dr("OpenBal") = curOpBal
                    dr("CloseBal") = lBal
                    ' A null transaction date falls back to an empty value. The value date below
                    ' in turn falls back to whatever this Date cell received.
                    dr("Date") = IIf(IsDBNull(dtParty.Rows(j)(0)), "", dtParty.Rows(j)(0))
                    dr("Particulars") = IIf(IsDBNull(dtParty.Rows(j)(2)), " ", dtParty.Rows(j)(2)) & strBrCode

                    '----------------------------------  Set CurrencyCode : -----------------------
                    dr("currencycode") = dtAcc.Rows(0)("CurrencyCode")

                    '----------------------------------  Set Value Date : -----------------------
                    dr("ValueDate") = IIf(IsDBNull(dtParty.Rows(j)(11)), dr("Date"), dtParty.Rows(j)(11))
                    dr("TrnId") = Val(dtParty.Rows(j)(7))
                    dr("Opr") = dtAcc.Rows(0)("Opr")
                    dr("Sup") = dtAcc.Rows(0)("Sup")
                    dr("ClosingDate") = dtAcc.Rows(0)("ClosingDate")
                    dr("bankingmethod") = Val(dtAcc.Rows(0)("bankingmethod") & "")
                    dr("TransactionCode") = Val(dtParty.Rows(j)("TransactionCode") & "")
                    ' The operator and supervisor codes per line are copied only when dtParty has
                    ' both OprAlpha and SprAlpha. With just one of the two, neither is copied.
                    If dtParty.Columns.Contains("OprAlpha") And dtParty.Columns.Contains("SprAlpha") Then
                        dr("OprAlpha") = dtParty.Rows(j)("OprAlpha") & ""
                        dr("SprAlpha") = dtParty.Rows(j)("SprAlpha") & ""
                    End If

                    ' The choice between cheque number and deposit number matches the header text
                    ' set later from the same boolOpBal flag. A null in either column prints as 0.
                    If Not boolOpBal Then
                        dr("ChequeNo") = IIf(IsDBNull(dtParty.Rows(j)(3)), 0, dtParty.Rows(j)(3))
                    Else
                        dr("ChequeNo") = IIf(IsDBNull(dtParty.Rows(j)(4)), 0, dtParty.Rows(j)(4))
                    End If

                    ' Credit and Debit always show the line amount, even when AmountMovesBalance
                    ' keeps it out of the balance. In that case the printed Balance stays the same
                    ' from one line to the next.
                    If dtParty.Rows(j)(5) < 4 Then   ' for cash credit
                        If AmountMovesBalance(True, intTrType, 0, intBaseType, bankNature) Then
                            dblTotalBal += Val(dtParty.Rows(j)(6))
                        End If
                        dr("Credit") = Val(dtParty.Rows(j)(6))
                        dr("Debit") = 0
                        dr("Balance") = dblTotalBal.ToString("0.00")
                    Else            'for cash debit

                        ' Unlike the first pass, this call reads vouchertype for every debit,
                        ' including ttype 26. The result is the same because AmountMovesBalance
                        ' ignores the voucher type when ttype is 26.
                        If AmountMovesBalance(False, intTrType, Val(dtParty.Rows(j)("vouchertype") & ""), intBaseType, bankNature) Then
                            dblTotalBal -= Val(dtParty.Rows(j)(6))
                        End If
                        dr("Debit") = Val(dtParty.Rows(j)(6))
                        dr("Credit") = 0
                        dr("Balance") = dblTotalBal
                    End If
                    ' These columns sit inside their own Try. A failure on the VoucherType lookup
                    ' leaves those cells unset and the row is still added.
                    Try
                        'Type of Voucher
                        dr("Type") = intTrType
                        dr("BaseType") = intBaseType

                        dr("VoucherType") = Val(dtParty.Rows(j)("vouchertype") & "")
                    Catch ex As Exception

                    End Try

                    ' The first row's column 12, or its date when column 12 is null, seeds the
                    ' start of the limit history range. On later rows dtms is overwritten each
                    ' time, so the last row sets the end. A single-row table never sets dtms.
                    If j = 0 Then
                        dtm = IIf(IsDBNull(dtParty.Rows(j)(12)), dr("Date"), dtParty.Rows(j)(12))
                        If IsDateNull(dtm) Then dtm = mWorkingDate

                    ElseIf dtParty.Rows.Count - 1 <> 0 Then
                        dtms = IIf(IsDBNull(dtParty.Rows(j)(12)), dr("Date"), dtParty.Rows(j)(12))
                        If IsDateNull(dtms) Then dtms = mWorkingDate
                    End If

                    ' chequedate is copied only when the cell is not DBNull. Otherwise the report
                    ' column stays DBNull, not a default date.
                    If Not IsNothing(dtParty.Rows(j)("chequedate")) Then
                        If Not IsDBNull(dtParty.Rows(j)("chequedate")) Then
                            dr("chequedate") = dtParty.Rows(j)("chequedate")
                        End If
                    End If

                    mDataTable.Rows.Add(dr)
                Next

                ' If the rows gave a start date, a non-null vrStDate still replaces it. If they
                ' gave none, the working date is used. The end date follows the same rule with
                ' vrEnDate, so the caller's period takes priority whenever there was data.
                If IsDateNull(dtm) Then
                    dtm = mWorkingDate
                Else
                    If Not IsDateNull(vrStDate) Then
                        dtm = vrStDate
                    End If
                End If

                If IsDateNull(dtms) Then
                    dtms = mWorkingDate
                Else
                    If Not IsDateNull(vrEnDate) Then
                        dtms = vrEnDate
                    End If
                End If

                ' GetPartyStaChangeHis builds the limit and interest history for the range, keyed
                ' on pLimIntAcno. The result is bound to the LimitInt subreport further down and
                ' released in Finally.
                dtLimitInt = GetPartyStaChangeHis(dtm, dtms, pLimIntAcno, mShowSecondDate, mBankNature, intBaseType)

                ' The template is chosen in this order. Limit-interest mode loads 9076. A positive
                ' PartyStmtTrnType loads 13604. blnOprSpr loads 13476. intPrnChk 1 loads 9006.
                ' intPrnChk 0 loads 13513 when regionalLang is 1, and 130 otherwise. Any other
                ' intPrnChk makes no GetReport call on this path.
                mText = gBankName   'Bank Name
                If Not mShowLimitInt Then
                    If PartyStmtTrnType > 0 Then
                        objReport.GetReport(13604, pReportType, True)
                    ElseIf blnOprSpr Then
                        objReport.GetReport(13476, pReportType, True)
                    Else
                        If intPrnChk = 1 Then
                            objReport.GetReport(9006, pReportType, True)
                        End If
                        If intPrnChk = 0 Then
                            If regionalLang = 1 Then
                                If objReport.GetReport(13513, pReportType, True) Then
                                End If
                            Else
                                objReport.GetReport(130, pReportType, True)
                            End If
                        End If
                    End If
                Else
                    objReport.GetReport(9076, pReportType, True)
                End If
                blndata = True
                ' An account with no transactions still gets one placeholder row carrying its
                ' header fields and balances. The detail area is then suppressed so no zero line
                ' prints. mTotalRecord later still reports 0.
                If dtParty.Rows.Count = 0 Then
                    dr = mDataTable.NewRow
                    dr("acno") = dblStartAcNo

                    dbl = dr("acno")
                    dr("Name") = dtAcc.Rows(0)("Name")
                    dr("AlphaCode") = dtAcc.Rows(0)("AlphaCode")
                    dr("status") = dtAcc.Rows(0)("status")
                    dr("OpenBal") = curOpBal
                    dr("CloseBal") = lBal
                    dr("Particulars") = ""

                    '----------------------------------  Set CurrencyCode : -----------------------
                    dr("currencycode") = dtAcc.Rows(0)("CurrencyCode")

                    dr("TrnId") = 0
                    dr("ChequeNo") = 0

                    dr("Credit") = 0
                    dr("Debit") = 0
                    'balance column with 2 decimal places
                    dr("Balance") = dblTotalBal.ToString("0.00")
                    'bankingmethod is needed so that an account having only an 'initialize deposit' transaction is displayed in the report.
                    dr("bankingmethod") = Val(dtAcc.Rows(0)("bankingmethod") & "")
                    mDataTable.Rows.Add(dr)

                    objReport.m_Report.ReportDefinition.Areas("DetailArea1").AreaFormat.EnableSuppress = True
                End If
                ' The data source is bound only after the placeholder row may have been added, so
                ' the report always gets at least one row.
                objReport.m_Report.Database.Tables(0).SetDataSource(mDataTable)

                Dim strMyBr As String = ""
                Dim strMycity As String = ""
                Dim strBR As String = ""
                Dim strMyPhnNo As String = ""
                Dim strMycityStat As String = ""
                Dim strBrAddFirst As String = ""

                ' The branch text comes from up to three scalar queries on the branch picked
                ' above. Parts are separated by the marker ^&*: part 0 is the address, part 1
                ' "Phone No-…", part 2 "Email : …". Any failure in this whole block leaves the
                ' branch strings empty.
                Try
                    If DBType = 2 Then
                        strBR = ExecuteScalar("Select Name || case  when Address1 is null then '' else ',' || Address1 end || " & _
                        "case  when Address2 is null then '' else ',' || Address2 end || " & _
                        "case  when City is null then '' else ',' || City end || " & _
                        "case  when State is null then '' else ',' || State end || '^&* Phone No-' || NVL(Phone1,'') || '^&* Email : ' || NVL(email,'') " & _
                        "from branchmaster where code =" & intBrCode, True)
                    Else
                        ' On the non-Oracle path, empty address parts still add ", ". The cleanup
                        ' below removes the extra commas. The pin is added only when it is
                        ' non-null and not 0.
                        strBR = ExecuteScalar("Select rtrim(ltrim(Name)) + ', ' + rtrim(ltrim(isnull(Address1,''))) + ', ' + " & _
                          "rtrim(ltrim(isnull(Address2,''))) + ', ' + rtrim(ltrim(isnull(City,''))) + ', ' + rtrim(ltrim(isnull(State,''))) + " & _
                          "isnull((case when pin is null then '' else case when pin <> 0 then ' Pin Code-' + rtrim(ltrim(cast(Pin as varchar(10)))) end end),'')" & _
                          " + '^&* Phone No-' + rtrim(ltrim(isnull(Phone1,'')))  + '^&* Email : ' + rtrim(ltrim(isnull(email,''))) " & _
                          "from branchmaster where code =" & intBrCode, True)
                        ' strBrAddFirst and strMycityStat are filled only on this path. On DBType
                        ' 2 they stay empty, and the first-page address block below runs only for
                        ' DBType 1.
                        strBrAddFirst = ExecuteScalar("Select rtrim(ltrim(Name)) + '  Address :' + rtrim(ltrim(isnull(Address1,''))) + ', ' + " & _
                          "rtrim(ltrim(isnull(Address2,''))) + ', ' + rtrim(ltrim(isnull(Address3,''))) " & _
                          "from branchmaster where code =" & intBrCode, True)
                        strMycityStat = ExecuteScalar("Select  rtrim(ltrim(isnull(City,''))) + " & _
                          "isnull((case when pin is null then '' else case when pin <> 0 then ' - ' + rtrim(ltrim(cast(Pin as varchar(10)))) end end),'')" & _
                          " + ', ' + rtrim(ltrim(isnull(State,''))) + '^&* Phone No-' + rtrim(ltrim(isnull(Phone1,'')))  + '^&* Email : ' + rtrim(ltrim(isnull(email,''))) " & _
                          "from branchmaster where code =" & intBrCode, True)
                    End If
                    Dim objHeader As Solroza.General.NewHeader
                    objHeader = New Solroza.General.NewHeader(CType(1, Solroza.General.NewHeader.Products), System.AppDomain.CurrentDomain.BaseDirectory)
                    ' The header's ClientName1 goes before the branch address part. Runs such as
                    ' ",," and ", ," are then reduced to one comma and any edge commas are
                    ' trimmed.
                    strMyBr = objHeader.ClientName1 + " " + Split(strBR, "^&*")(0).Trim()
                    strMyBr = strMyBr.Replace(",,", ",").Replace(", ,", ",").Replace(",  ,", ",")
                    strMyBr = strMyBr.Trim(",")
                    strMycity = Split(strBR, "^&*")(0).Trim()
                    ' The regex turns any run of commas and spaces between two commas into a
                    ' single ", ". For example "Main St, , ,Town" becomes "Main St, Town". Tabs
                    ' become spaces, and doubled spaces are collapsed until none are left.
                    strMycity = System.Text.RegularExpressions.Regex.Replace(strMycity, "[,][ ,]*[,]", ", ")
                    strMycity = System.Text.RegularExpressions.Regex.Replace(strMycity, "[\t]", " ")
                    While strMycity.Contains("  ")
                        strMycity = strMycity.Replace("  ", " ")
                    End While
                    strMycity = strMycity.Trim(",").Trim()
                    ' bankNature 11 shows only the phone part. Every other nature appends the
                    ' email part, giving for example "Phone No-123 Email : a@b".
                    If bankNature = 11 Then
                        strMyPhnNo = Split(strBR, "^&*")(1).Trim()
                    Else
                        strMyPhnNo = Split(strBR, "^&*")(1).Trim() + " " + Split(strBR, "^&*")(2).Trim()
                    End If
                    '************* Address Format for First Page
                    If DBType = 1 Then
                        ' The first-page address gets the same comma cleanup as above. The
                        ' city/state line uses only its text before the ^&* marker, so phone and
                        ' email are left off it.
                        Try
                            strBrAddL = strBrAddFirst.Trim
                            strBrAddL = strBrAddL.Replace(",,", ",").Replace(", ,", ",").Replace(",  ,", ",")
                            strBrAddL = strBrAddL.Trim(",")

                            strBrCityStat = Split(strMycityStat, "^&*")(0).Trim()
                            strBrCityStat = System.Text.RegularExpressions.Regex.Replace(strBrCityStat, "[,][ ,]*[,]", ", ")
                            strBrCityStat = System.Text.RegularExpressions.Regex.Replace(strBrCityStat, "[\t]", " ")
                            While strBrCityStat.Contains("  ")
                                strBrCityStat = strBrCityStat.Replace("  ", " ")
                            End While
                            strBrCityStat = strBrCityStat.Trim(",").Trim()
                        Catch ex As Exception

                        End Try
                    End If
                    objHeader = Nothing
                Catch ex As Exception

                End Try
                'Separate deposit details report
                If Not mShowLimitInt Then
                    ' The deposit subreport lists the account's DepositMaster rows whose status,
                    ' with null read as 0, is not 9. A positive depositNo narrows it to that one
                    ' deposit. The DepositDetails formula is set to 1 only for base type 6.
                    Try
                        strSql = "select DM.Depositnumber,DM.DepositDate,DM.ReceiptNumber,DM.MaturityDate," & GetIsNullForSQL() & "(DM.periodmonth,0) as periodmonth," & GetIsNullForSQL() & "(DM.PeriodDays,0) as PeriodDays,DM.InterestRate,DM.DepositAmount,DM.MaturityAmount, " & _
                                   " DM.PartWithDrawalTotal,DM.InterestAmount,DM.InterestPaidDate," & GetIsNullForSQL() & "(DM.PenalAmount,0) as PenalAmount,DM.InstallmentAmount " & _
                                   " from depositmaster DM " & _
                                                       " where Dm.acno = " & dblStartAcNo & " and " & GetIsNullForSQL() & "(DM.Status,0) <> 9 "
                        If depositNo > 0 Then
                            strSql = strSql & " and DM.depositnumber=" & depositNo & " "
                        End If
                        mTSTable = OpenDataTable(strSql, , True)
                        objReport.m_Report.Subreports("SinglePartyStmtDepSub.rpt").Database.Tables(0).SetDataSource(mTSTable)
                        If intBaseType = 6 Then
                            objReport.m_Report.DataDefinition.FormulaFields("DepositDetails").Text = CStr(1)
                        End If
                    Catch ex As Exception
                    End Try
                    '---------------------------LimitInt History---------------------------------
                    Try
                        objReport.m_Report.Subreports("LimitInt").Database.Tables(0).SetDataSource(dtLimitInt)
                        ' With no limit history rows, both header sections and the detail section
                        ' of the LimitInt subreport are hidden. Otherwise they are shown
                        ' explicitly. A Nothing table throws here and the Catch leaves the
                        ' template's default suppression.
                        If dtLimitInt.Rows.Count = 0 Then
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        Else
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                            objReport.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        End If
                    Catch ex As Exception
                    End Try

                    ' The nominee text and its label are shown only when there is at least one
                    ' nominee. Otherwise the template's own state is left as it is.
                    If Not strNominee.ToString.Trim = "" Then
                        Try
                            CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Nominee"), TextObject).Text = strNominee
                            CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("lblNominee"), TextObject).ObjectFormat.EnableSuppress = False
                        Catch ex As Exception
                        End Try
                    End If
                    ' Most report objects are set in separate Try blocks, so a template without a
                    ' given object skips only that field. Here a missing JointName object also
                    ' skips the branch name and phone fields below.
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("JointName"), TextObject).Text = strJointName

                        Try
                            If strJointName.Trim <> "" Then
                                objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("JointName").ObjectFormat.EnableSuppress = False
                                objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lbljointName").ObjectFormat.EnableSuppress = False
                                objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = False
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            ' When there are no joint names and the bank setting matches, the
                            ' signatories string goes into the JointName field. The label is
                            ' changed to "Signatories". The fields are unhidden only when at least
                            ' one signatory was found.
                            If strJointName.Trim = "" AndAlso ((System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDATO" Or (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "DORSAFEN") Then
                                CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("JointName"), TextObject).Text = strJointSign
                                CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("lbljointName"), TextObject).Text = "Signatories"
                                If strJointSign.Trim <> "" Then
                                    objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("JointName").ObjectFormat.EnableSuppress = False
                                    objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lbljointName").ObjectFormat.EnableSuppress = False
                                    objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = False
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName"), TextObject).Text = strMyBr
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrPhoneNo"), TextObject).Text = strMyPhnNo
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBranchName"), TextObject).Text = mBRNAME
                    Catch ex As Exception
                    End Try
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtIFSCCode"), TextObject).Text = biccode
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtMICRCode"), TextObject).Text = MICRForDisp
                    Catch ex As Exception
                    End Try
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtMICRCode1"), TextObject).Text = selfNo
                    Catch ex As Exception
                    End Try
                    'Print 'Printed by' in the detail section of the Report
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtPrintedBy"), TextObject).Text = printedBy
                    Catch ex As Exception
                    End Try
                    ' Three title forms are filled, so whichever template was loaded finds its own
                    ' field. All of them format the dates with usCulture as the format provider. A
                    ' Nothing period date makes the conversion throw and skips this block.
                    Try
                        'Show the date range on statement header
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle4"), TextObject).Text = "Statement Of Account " & dblStartAcNo & " For The Period " & CDate(vrStDate).ToString("dd/MMM/yyyy", usCulture) & " To " & CDate(vrEnDate).ToString("dd/MMM/yyyy", usCulture) & " As On " & mWorkingDate.ToString("dd/MMM/yyyy", usCulture)
                    Catch ex As Exception
                    End Try
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle2"), TextObject).Text = "Account Statement From " & CDate(vrStDate).ToString("dd/MMM/yyyy", usCulture) & " To " & CDate(vrEnDate).ToString("dd/MMM/yyyy", usCulture) & " As On " & mWorkingDate.ToString("dd/MMM/yyyy", usCulture)
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle3"), TextObject).Text = CDate(vrStDate).ToString("dd/MMM/yyyy", usCulture) & " To " & CDate(vrEnDate).ToString("dd/MMM/yyyy", usCulture) & " As On " & mWorkingDate.ToString("dd/MMM/yyyy", usCulture)
                        Try
                            CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName2"), TextObject).Text = strMycity
                        Catch ex As Exception
                        End Try
                        ' The opening and closing balance captions pass no format provider. Their
                        ' month names therefore follow the current thread culture, unlike the
                        ' titles above.
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtStartDate"), TextObject).Text = "Opening Balance On " & CDate(vrStDate).ToString("dd MMM yyyy")
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtEndDate"), TextObject).Text = "Closing Balance On " & CDate(vrEnDate).ToString("dd MMM yyyy")
                    Catch ex As Exception
                    End Try

                    ' These footer flags show "Not Registered" when nothing is held. A joint-name
                    ' entry shows the names themselves rather than "Registered".
                    Try
                        If strNominee.Trim = "" Then
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtNominationFaci"), TextObject).Text = "Not Registered"
                        Else
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtNominationFaci"), TextObject).Text = "Registered"
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If strJointName.Trim = "" Then
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtJointNameFaci"), TextObject).Text = "Not Registered"
                        Else
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtJointNameFaci"), TextObject).Text = strJointName.Trim
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrAdd"), TextObject).Text = strBrAddL
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrCityState"), TextObject).Text = strBrCityStat
                    Catch ex As Exception
                    End Try
                End If

                ' For base types 4 and 5, interest, penal, insurance, other-charge and NPA figures
                ' come from the account master and are pushed into formula fields. A null becomes
                ' 0. The debit-interest field is set in its own Try so a template without it does
                ' not block the others.
                If intBaseType = 4 OrElse intBaseType = 5 Then

                    objAcMaster = New dAccountMaster
                    Dim strXX As String

                    strXX = ""
                    dtAccMstCom = objAcMaster.GetRecord(dblStartAcNo, strXX)
                    If dtAccMstCom.Rows.Count > 0 Then

                        Try
                            objReport.m_Report.DataDefinition.FormulaFields("InterestInd7").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("InterestInd7")), 0, dtAccMstCom.Rows(0)("InterestInd7"))
                            objReport.m_Report.DataDefinition.FormulaFields("PenalInterestInd7").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("PenalInterestInd7")), 0, dtAccMstCom.Rows(0)("PenalInterestInd7"))
                            objReport.m_Report.DataDefinition.FormulaFields("InsuranceCharges").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("InsuranceChg")), 0, dtAccMstCom.Rows(0)("InsuranceChg"))
                            objReport.m_Report.DataDefinition.FormulaFields("OtherCharges").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("UnrecoverCharg")), 0, dtAccMstCom.Rows(0)("UnrecoverCharg"))
                            objReport.m_Report.DataDefinition.FormulaFields("NPAInterest").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("NPAInterest")), 0, dtAccMstCom.Rows(0)("NPAInterest"))
                        Catch ex As Exception
                        End Try
                        Try
                            objReport.m_Report.DataDefinition.FormulaFields("IntIndDr").Text = IIf(IsDBNull(dtAccMstCom.Rows(0)("InterestIndDr")), 0, dtAccMstCom.Rows(0)("InterestIndDr"))
                        Catch ex As Exception
                        End Try

                    End If
                End If

                Try
                    Dim str1 As String

                    ' The header date is looked up in RegionDateMst only when both flags are set.
                    ' The print-time date is looked up the same way. Otherwise str1 is the working
                    ' date as text and dtSysdate stays Nothing.
                    If mShowSecondDate Then
                        If mBankNature Then
                            strSQL = "Select RegionDate from RegionDateMst where EnglishDate = '" & GetDateStringForSQL(mWorkingDate) & "'"
                            str1 = ExecuteScalar(strSQL, True)
                            strSQL = "Select RegionDate from RegionDateMst where EnglishDate = '" & GetDateStringForSQL(Date.Now) & "'"
                            dtSysdate = ExecuteScalar(strSQL, True)
                        Else
                            str1 = mWorkingDate
                        End If
                    Else
                        str1 = mWorkingDate
                    End If

                    ' Selection 1 puts the date in all three message slots. Selection 2 is skipped
                    ' for bankNature 11. Selection 3 shows a month and year, for example "March -
                    ' 2024". Selection 4 shows the caller's period and the working date. Any other
                    ' value leaves the template title.
                    Select Case intAcSelection         'Selection Criteria On Report
                        Case 1
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcFrToAsonDate", str1, str1, str1)

                        Case 3
                            If mShowSecondDate Then
                                If mBankNature Then
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcSelectionFrTo", CStr(GetRegionDateMonthDescr(mWorkingDate)), CDate(str1).ToString("yyyy"), CDate(mWorkingDate).ToString("MMMM - yyyy"))
                                Else
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcSelection3", CDate(str1).ToString("MMMM - yyyy"))
                                End If
                            Else
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcSelection3", CDate(str1).ToString("MMMM - yyyy"))
                            End If
                        Case 2
                            If bankNature <> 11 Then
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcSelection2", str1)

                            End If
                        Case 4
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GetBusinessMessage(6, "lblPartyStatmentAcSelection4", CDate(vrStDate).ToString("dd/MMM/yyyy"), CDate(vrEnDate).ToString("dd/MMM/yyyy"), mWorkingDate.ToString("dd/MMM/yyyy"))
                    End Select

                    ' The print time is built from separate hour, minute and second numbers with
                    ' no padding, so 9:05:03 prints as "9:5:3". The date part is empty unless the
                    ' regional lookup ran.
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("NowDate"), TextObject).Text = "Printed on : " & dtSysdate & " " & Date.Now.Hour & ":" & Date.Now.Minute & ":" & Date.Now.Second

                Catch ex As Exception
                End Try

                Try    'For TotalRecordFound
                    ' mTotalRecord is the count of caller rows, not report rows. It stays 0 when
                    ' the placeholder row was added.
                    objReport.m_Report.DataDefinition.FormulaFields("mTotalRecord").Text = (dtParty.Rows.Count())
                Catch ex As Exception
                End Try

                If Not mShowLimitInt Then
                    Try
                        ' The column header follows the same boolOpBal choice that filled
                        ' ChequeNo, so the label matches the numbers under it.
                        If boolOpBal = False Then
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "Chq No."
                        Else
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "Dep No."
                        End If
                    Catch ex As Exception

                    End Try
                End If

                Try
                    ' The address lines are joined with new lines, and the pin is added only when
                    ' it is not zero. Single quotes are then doubled: the Address formula field
                    ' needs them that way, while the Address1 text object gets them restored.
                    If (dtAddr.Rows.Count > 0) Then

                        ' Add Line To Address
                        txtBuff.Append(IIf((dtAddr.Rows(0)("resaddress1").ToString.Trim = ""), "", dtAddr.Rows(0)("resaddress1").ToString.Trim))
                        txtBuff.Append(IIf(dtAddr.Rows(0)("resaddress2").ToString.Trim = "", "", (vbNewLine & dtAddr.Rows(0)("resaddress2").ToString.Trim)))
                        txtBuff.Append(IIf(dtAddr.Rows(0)("resaddress3").ToString.Trim = "", "", (vbNewLine & dtAddr.Rows(0)("resaddress3").ToString.Trim)))
                        txtBuff.Append(IIf(dtAddr.Rows(0)("rescity").ToString.Trim = "", "", (vbNewLine & dtAddr.Rows(0)("rescity").ToString.Trim)))
                        txtBuff.Append(IIf(Val(dtAddr.Rows(0)("respin").ToString.Trim) = 0, "", (" Pin Code - " & dtAddr.Rows(0)("respin").ToString.Trim)))

                        'If ' is present in address then double it
                        txtBuff = txtBuff.Replace("'", "''")
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("custid"), TextObject).Text = dtAddr.Rows(0)("code")
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Emailid"), TextObject).Text = CType(IIf(IsDBNull(dtAddr.Rows(0)("EmailID")), "", dtAddr.Rows(0)("EmailID")), String)
                        Catch ex As Exception
                        End Try
                        Try
                            ' The balance box first gets the absolute value and is then
                            ' overwritten with a sign suffix. -250.5 shows "250.50 Dr". 300 shows
                            ' "300.00 Cr". Zero shows "0.00 Cr", except with bankNature 12, where
                            ' it shows "0.00". CurrBal always holds the unsigned figure.
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), TextObject).Text = CType(IIf(IsDBNull(dtAddr.Rows(0)("Balance")), "", CDbl(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00")), String)

                            If dtAddr.Rows(0)("Balance") = 0 Then
                                If bankNature = 12 Then
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), TextObject).Text = "0.00"
                                Else
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), TextObject).Text = "0.00" & " Cr"
                                End If
                            ElseIf dtAddr.Rows(0)("Balance") > 0 Then
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), TextObject).Text = CType(IIf(IsDBNull(dtAddr.Rows(0)("Balance") & " Cr"), "", CDbl(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00") & " Cr"), String)
                            Else
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), TextObject).Text = CType(IIf(IsDBNull(dtAddr.Rows(0)("Balance") & " Dr"), "", CDbl(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00") & " Dr"), String)
                            End If
                            objReport.m_Report.DataDefinition.FormulaFields("CurrBal").Text = CType(IIf(IsDBNull(dtAddr.Rows(0)("Balance")), "", CDbl(Math.Abs(dtAddr.Rows(0)("Balance"))).ToString("0.00")), String)
                        Catch ex As Exception
                        End Try
                        'bold effect in crystal
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtActype"), TextObject).Text = dtAddr.Rows(0)("AlphaCode")
                        Catch ex As Exception
                        End Try
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), TextObject).Text = dtAcc.Rows(0)("BranchCode")
                        Catch ex As Exception
                        End Try
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("AlphaCodeBr"), TextObject).Text = " " & IIf(IsDBNull(dtAcc.Rows(0)("BrAlphaCode")), "", dtAcc.Rows(0)("BrAlphaCode"))
                        Catch ex As Exception
                        End Try
                        Try
                            ' The doubling done for the formula field is reversed here, so the
                            ' plain text object shows "O'Brien Road" and not "O''Brien Road".
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Address1"), TextObject).Text = txtBuff.ToString.Replace("''", "'")
                        Catch ex As Exception
                        End Try
                        Try
                            objReport.m_Report.DataDefinition.FormulaFields("Address").Text = getlinebreak(txtBuff.ToString)
                        Catch ex As Exception
                        End Try
                        'Footer with bank and branch name
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = "For, " & mText
                        Catch ex As Exception
                        End Try
                        Try
                            CType(objReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBranch"), TextObject).Text = gBranchName
                        Catch ex As Exception
                        End Try
                    Else
                        ' With no customer address row, only the branch code is shown, and it is
                        ' the caller's mBranchCode rather than the account's.
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), TextObject).Text = mBranchCode
                    End If

                Catch ex As Exception
                End Try
                ' The old account number and its label are unhidden only when the lookup returned
                ' something.
                If strOldAcNo <> "" Then
                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno"), TextObject).Text = strOldAcNo
                    objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno").ObjectFormat.EnableSuppress = False
                    objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text28").ObjectFormat.EnableSuppress = False
                End If
                Try    'For Limits and Dp
                    If Not mShowLimitInt Then
                        If (intBaseType = 3 Or intBaseType = 4 Or intBaseType = 5) Then
                            ' strLmtDtl is split on '^'. Part 0 is the limit amount and part 1 the
                            ' DP amount. Parts 4, 5 and 7 are dates wrapped in double quotes so
                            ' the formula reads them as string literals. With fewer than eight
                            ' parts an index throws and the Catch leaves the remaining fields as
                            ' they were.
                            aryLmtDt = Split(strLmtDtl, "^")
                            Try
                                ' An empty or blank strLmtDtl resets all five limit fields to 0 or
                                ' an empty string. Exit Try then skips the split-based
                                ' assignments.
                                If Trim(strLmtDtl) = "" Then
                                    objReport.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = 0
                                    objReport.m_Report.DataDefinition.FormulaFields("DPAmt").Text = 0
                                    objReport.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = ""
                                    objReport.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = ""
                                    objReport.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = ""
                                    Exit Try
                                End If

                                objReport.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = Val(IIf(IsDBNull(aryLmtDt(0)), 0, aryLmtDt(0)))
                                objReport.m_Report.DataDefinition.FormulaFields("DPAmt").Text = Val(IIf(IsDBNull(aryLmtDt(1)), 0, aryLmtDt(1)))
                                objReport.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = IIf(IsDBNull(aryLmtDt(4)), "", Chr(34) & aryLmtDt(4) & Chr(34))
                                objReport.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = IIf(IsDBNull(aryLmtDt(5)), "", Chr(34) & aryLmtDt(5) & Chr(34))
                                objReport.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = IIf(IsDBNull(aryLmtDt(7)), "", Chr(34) & aryLmtDt(7) & Chr(34))

                            Catch ex As Exception
                            End Try
                            ' strIntRate is split on '|' into "rate^amount" entries. The loop
                            ' stops one short of the last piece, which assumes a trailing '|'.
                            ' "9.5^100|10^200|" fills IntRate1/IntAmt1 and IntRate2/IntAmt2, while
                            ' "9.5^100" alone fills nothing.
                            aryIntRate = Split(strIntRate, "|")
                            If Not Trim(strIntRate) = "" Then
                                For k = 0 To UBound(aryIntRate) - 1
                                    aryIntRateDtl = Split(aryIntRate(k), "^")

                                    objReport.m_Report.DataDefinition.FormulaFields("IntRate" & k + 1).Text = Val(IIf(IsDBNull(aryIntRateDtl(0)), 0, aryIntRateDtl(0)))
                                    objReport.m_Report.DataDefinition.FormulaFields("IntAmt" & k + 1).Text = Val(IIf(IsDBNull(aryIntRateDtl(1)), 0, aryIntRateDtl(1)))
                                Next
                            End If
                        ElseIf intBaseType = 2 Then
                            ' The second page-header section is shown only for base type 2. Base
                            ' types 3, 4 and 5 use the limit fields above, and every other type
                            ' hides that section.
                            objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                        Else
                            objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                        End If
                    End If
                    ' BalEachRow passes intPrnBal as text so the template can decide whether to
                    ' print the balance on each row.
                    objReport.m_Report.DataDefinition.FormulaFields("BalEachRow").Text = CType(intPrnBal, String)
                    'double single quotes to avoid an invalid character error
                    strPrtyStmtRemark = Replace(strPrtyStmtRemark, "'", "''")

                    'quote the remark so that it is passed on as a string
                    strPrtyStmtRemark = "'" & Replace(strPrtyStmtRemark, vbNewLine, "'+chr(13)+'") & "'"

                    ' After the two steps above, a remark of "Line A", a new line, and "It's B"
                    ' becomes 'Line A'+chr(13)+'It''s B'. This is a formula string expression that
                    ' breaks the remark into lines.
                    objReport.m_Report.DataDefinition.FormulaFields("Remark").Text = Trim(strPrtyStmtRemark)

                Catch ex As Exception
                End Try
                Try

                    ' The deposit number is appended as "/ n" to the header only for base type 6
                    ' with a positive depositNo.
                    If intBaseType = 6 Then
                        If depositNo > 0 Then
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtDepositNo"), TextObject).Text = "/ " & depositNo
                        End If

                    End If

                Catch ex As Exception
                End Try

                'Getting the interest rate
                If intBaseType = 4 Or intBaseType = 5 Then
                    ' The UI culture name is passed to GetSubQueryForLang so the security nature
                    ' description comes in the user's language.
                    Dim strCultureCode As String
                    strCultureCode = ""
                    strCultureCode = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
                    ' Both queries keep only limit rows whose renewal date is on or after the
                    ' working date. For base type 5 the loan details are left-joined in, giving
                    ' maturity date and instalment data. Base type 4 reads the security only.
                    If intBaseType = 5 Then

                        strSQL = " select  l.Acno, l.LoanMaturityDate , la.SecurityCode as SecurityBaseCode,SecurityNature.Descr, l.InstallmentType, l.InstalmentAmount " & _
                                 " From LoanDetails l left Outer Join  limitAccount la on l.acno = la.acno , " & GetSubQueryForLang("SecurityNature", strCultureCode) & _
                                 " where  la.Acno = " & dblStartAcNo & _
                                 "    and la.renewaldate>='" & GetDateStringForSQL(mWorkingDate) & "' and la.SecurityCode =SecurityNature.Code  "

                    ElseIf intBaseType = 4 Then

                        strSQL = " select   la.SecurityCode as SecurityBaseCode ,SecurityNature.Descr" & _
                                 " From limitAccount la ," & GetSubQueryForLang("SecurityNature", strCultureCode) & _
                                 "   where  la.Acno = " & dblStartAcNo & _
                                 " and la.SecurityCode =SecurityNature.Code and la.renewaldate>='" & GetDateStringForSQL(mWorkingDate) & "'"

                    End If

                    ' When the query finds nothing, the security labels stay unset and the
                    ' IntRateHistory subreport gets no data source on this path.
                    mRs = OpenDataTable(strSQL, , True)

                    If mRs.Rows.Count > 0 Then
                        If intBaseType = 5 Then

                            Try
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("LimitMat"), TextObject).Text = " Maturity Date :"
                                If mRs.Rows.Count > 0 Then
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("LimitMatDate"), TextObject).Text = CDate(mRs.Rows(0)("LoanMaturityDate")).ToString("dd/MM/yyyy")
                                End If
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecNature"), TextObject).Text = " Secutity Nature :"
                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecutiyDesc"), TextObject).Text = mRs.Rows(0)("Descr")

                                If mRs.Rows.Count > 0 Then
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("L_InstAmount"), TextObject).Text = "Installment Amount :"
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstAmount"), TextObject).Text = Val(mRs.Rows(0)("InstalmentAmount") & "").ToString("0.00")

                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("L_InstType"), TextObject).Text = "Installment Type :"

                                    ' The instalment type code maps 0 to "Equated", 1 to "Normal"
                                    ' and 2 to "Normal-UnEven". Any other code leaves the field
                                    ' empty.
                                    Select Case Val(mRs.Rows(0)("InstallmentType") & "")
                                        Case 0
                                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), TextObject).Text = "Equated"
                                        Case 1
                                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), TextObject).Text = "Normal"
                                        Case 2
                                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), TextObject).Text = "Normal-UnEven"
                                    End Select

                                End If

                            Catch
                            End Try
                        Else

                            Try

                                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecNature"), TextObject).Text = " Secutity Nature :"
                                If mRs.Rows.Count > 0 Then
                                    CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecutiyDesc"), TextObject).Text = mRs.Rows(0)("Descr")
                                End If

                            Catch
                            End Try
                        End If
                        Dim dI10 As dIntRateMaster
                        Dim dtInt As DataTable
                        dI10 = New dIntRateMaster()
                        dtInt = New DataTable
                        Try
                            ' The rate history comes from dIntRateMaster.GetIntRate with 2 and the
                            ' account number. Failures are swallowed, and the helper references
                            ' are dropped in Finally either way.
                            dtInt = dI10.GetIntRate(2, dblStartAcNo)
                            objReport.m_Report.Subreports("IntRateHistory").Database.Tables(0).SetDataSource(dtInt)

                        Catch ex As Exception
                        Finally
                            dI10 = Nothing
                            dtInt = Nothing
                        End Try

                    End If
                Else
                    ' For base types other than 4 and 5, the IntRateHistory subreport is bound to
                    ' an empty table. It still has a data source but shows no rows.
                    Dim DsSubReport As DataTable
                    DsSubReport = New DataTable

                    Try
                        objReport.m_Report.Subreports("IntRateHistory").Database.Tables(0).SetDataSource(DsSubReport)
                    Catch ex As Exception
                    Finally
                        DsSubReport = Nothing
                    End Try

                End If

                ' Report type 2 gets extra header fields: branch name, base type, system date and
                ' time, and phone. For base type 1 the address objects and their label are hidden;
                ' for every other base type the customer address is shown.
                If objReport.mByteReportType = 2 Then
                    Try

                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName"), TextObject).Text = strMyBr
                        objReport.m_Report.DataDefinition.FormulaFields("BaseType").Text = intBaseType
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("SystemDate"), TextObject).Text = "System Date: " & Today.ToString("dd/MM/yyyy")
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("SystemTime"), TextObject).Text = " Time " & TimeOfDay.ToString("HH:mm")
                        CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrPhoneNo"), TextObject).Text = strMyPhnNo
                        If Not intBaseType = 1 Then
                            CType(objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1"), TextObject).Text = txtBuff.ToString.Replace("''", "'")
                            objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1").ObjectFormat.EnableSuppress = False
                            objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9").ObjectFormat.EnableSuppress = False

                        Else
                            objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1").ObjectFormat.EnableSuppress = True
                            objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Address2").ObjectFormat.EnableSuppress = True
                            objReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9").ObjectFormat.EnableSuppress = True
                        End If

                    Catch ex As Exception
                    End Try
                    Try
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBNKName"), TextObject).Text = gStrRepHeader

                    Catch ex As Exception
                    End Try
                End If

                Try
                    ' Characters five to seven of the account number are read as a branch number.
                    ' Account 1234311000123 gives 311. Card details are attached only for bank
                    ' nature 8 and branches 311 to 313, listing active primary cards (status 100,
                    ' no parent application).
                    Dim intBranch As Short = Val(dblStartAcNo.ToString.Substring(4, 3))
                    If getBankNature = 8 And (intBranch = 311 Or intBranch = 312 Or intBranch = 313) Then
                        strSQL = " Select CustNo, AcNo, CardNumber, ExpiryDate, ClientLimit, ReqRecordDate, " & _
                                " EmbossLine1 + ' ' + EmbossLine2 Embose " & _
                                " From CustomerCards " & _
                                " Where AcNo = " & dblStartAcNo & " And CardProdStatus = 100 And " & _
                                GetIsNullForSQL() & "(ParentApllNumber, 0) = 0 "

                        Dim dtCustomerCardDetail As DataTable
                        dtCustomerCardDetail = OpenDataTable(strSQL, , True)
                        If dtCustomerCardDetail.Rows.Count > 0 Then
                            objReport.m_Report.Subreports("CustomerCardDetail").Database.Tables(0).SetDataSource(dtCustomerCardDetail)
                        End If
                        ' The card flag is set to 1 on the card path even when no card rows were
                        ' found, so the subreport may show empty. A number too short for Substring
                        ' throws and leaves the flag unset.
                        objReport.m_Report.DataDefinition.FormulaFields("fCustomerCardDetail").Text = "1"
                    Else
                        objReport.m_Report.DataDefinition.FormulaFields("fCustomerCardDetail").Text = "0"

                    End If
                Catch ex As Exception
                End Try

                ' For base type 11, the five newest locker rent changes for the account's locker
                ' are shown, newest first. Only Locker rows with AUTO above 0 take part in the
                ' join.
                If intBaseType = 11 Then
                    Dim strSql12 As String = String.Empty
                    Dim dtTemp As DataTable
                    ' On Oracle, ROWNUM is assigned before ORDER BY, so the sort runs in a
                    ' subquery and the five-row limit is applied outside it. The other syntax uses
                    ' TOP 5 in the same statement.
                    If DBType = 2 Then
                        strSql12 = "select * from (select lh.BranchCode,lh.LockerType,lh.NewLockerRent,lh.NewPeriod,lh.OldLockerRent,lh.OldPeriod,lH.trndate " & _
                                       " from Locker LC , lockerrenthistory LH " & _
                                       " where LC.acno = " & dblStartAcNo & " And LC.BranchCode = LH.BranchCode  and lc.LockerType = lh.LockerType and lc.AUTO > 0 order by lh.trndate desc) where rownum <= 5 "
                    Else
                    strSql12 = "select top 5  lh.BranchCode,lh.LockerType,lh.NewLockerRent,lh.NewPeriod,lh.OldLockerRent,lh.OldPeriod,lH.trndate " & _
                                   " from Locker LC , lockerrenthistory LH " & _
                                   " where LC.acno = " & dblStartAcNo & " And LC.BranchCode = LH.BranchCode  and lc.LockerType = lh.LockerType and lc.AUTO > 0 order by lh.trndate desc "
                    End If

                    dtTemp = OpenDataTable(strSql12, , True)
                    Try
                        objReport.m_Report.Subreports("LockerRentHistory").Database.Tables(0).SetDataSource(dtTemp)
                    Catch ex As Exception

                    End Try
                End If

                ' The report object is returned only on this path, so a missing account row always
                ' yields Nothing.
                GetSinglePartyStatment = objReport.m_Report
            End If
        Catch ex As Exception
            ' Errors not caught by an inner Try are wrapped with the method and module name before
            ' being rethrown. The Finally block below still runs first.
            Throw basGen.LANVOVEXError(ex, "GetSinglePartyStatment", g_modName, True)
        Finally
            ' On every exit path, Finally clears and disposes the local tables, empties the
            ' address buffer and drops the barcode arrays. The returned report object is left
            ' untouched.
            If Not mDataTable Is Nothing Then
                mDataTable.Clear()
                mDataTable.Dispose()
                mDataTable = Nothing
            End If
            If Not dtAcc Is Nothing Then
                dtAcc.Clear()
                dtAcc.Dispose()
                dtAcc = Nothing
            End If
            If Not dtAddr Is Nothing Then
                dtAddr.Clear()
                dtAddr.Dispose()
                dtAddr = Nothing
            End If
            If Not mDTResh Is Nothing Then
                mDTResh.Clear()
                mDTResh.Dispose()
                mDTResh = Nothing
            End If
            If Not dtAccMstCom Is Nothing Then
                dtAccMstCom.Clear()
                dtAccMstCom.Dispose()
                dtAccMstCom = Nothing
            End If
            If Not mRs Is Nothing Then
                mRs.Clear()
                mRs.Dispose()
                mRs = Nothing
            End If
            If Not dtLimitInt Is Nothing Then
                dtLimitInt.Clear()
                dtLimitInt.Dispose()
                dtLimitInt = Nothing
            End If

            If Not txtBuff Is Nothing Then
                txtBuff.Length = 0
                txtBuff = Nothing
            End If
            barcodeAcNoBal = Nothing
            barcodeFromTo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Whether a statement line's amount moves the balance in GetSinglePartyStatment; both the
    ''' closing-balance pass and the running-balance pass ask it. A ttype 26 credit counts only
    ''' when intBaseType is 6. A debit with ttype 26 or voucher type 1012 counts only when
    ''' intBaseType is 6, or intBaseType is 4 or 5 with bankNature 14. Every other amount counts.
    ''' </summary>
    Private Shared Function AmountMovesBalance(ByVal isCredit As Boolean, ByVal intTrType As Short, ByVal voucherType As Double, ByVal intBaseType As Integer, ByVal bankNature As Byte) As Boolean
        ' A credit counts unless it is ttype 26. A ttype 26 credit counts only for base type 6, so
        ' for base type 1 it prints but leaves the balance unchanged.
        If isCredit Then Return intTrType <> 26 OrElse intBaseType = 6
        ' A debit that is neither ttype 26 nor voucher type 1012 always counts. For example, ttype
        ' 3 with voucher 5 returns True.
        If intTrType <> 26 AndAlso voucherType <> 1012 Then Return True
        ' The remaining debits count for base type 6, or for base types 4 and 5 only under
        ' bankNature 14. Voucher 1012 with base type 4 gives True under bankNature 14 and False
        ' under bankNature 12.
        Return intBaseType = 6 OrElse ((intBaseType = 5 OrElse intBaseType = 4) AndAlso bankNature = 14)
    End Function
#End Region

End Class
