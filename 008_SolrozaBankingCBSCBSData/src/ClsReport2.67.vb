' Builds a Crystal Reports statement for one account from a caller-supplied transaction table
' (dtParty), adding running balances and a separate staff-loan balance. The function first reads
' joint holders, nominees, customer details and account/branch details from the database. It then
' walks dtParty twice: once to total the closing balance, and once to emit one row per transaction
' into an in-memory table that becomes the report's main data source. Next it loads the layout
' through clsCallReport and binds subreports for limit history, interest-rate history, cards and
' locker rent. It also sets text objects and formula fields, chosen by intBaseType, intAcSelection
' and configuration flags. Most report tweaks sit in their own Try blocks, so a missing report
' object skips only that step; failures outside them are rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumClassReports
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Configuration
Imports VstlCKBarcode
Imports System.Drawing.Printing
Imports System.Transactions
Partial Public Class ClsReport2
    Inherits clsCommon


#Region "S-Statement for Party A/c system"
    'blndata is for data present or not 
    Public Function GetSinglePartyStatmentForStaff(ByVal dtParty As DataTable, ByVal dblStartAcNo As Int64, ByVal intAcSelection As Int16, ByVal curOpBal As Decimal, ByVal mBranchCode As Int32, ByVal mWorkingDate As Date, ByVal strLmtDtl As String, ByVal strIntRate As String, ByVal strPrtyStmtRemark As String, ByVal intPrnBal As Int16, ByVal intPrnChk As Int16, Optional ByVal vrStDate As Object = Nothing, Optional ByVal vrEnDate As Object = Nothing, Optional ByVal pLimIntAcno As Double = 0, Optional ByRef blndata As Boolean = True, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal intBaseType As Integer = 0, Optional ByVal StatementDate As Object = Nothing, Optional ByVal OpeningDate As Object = Nothing, Optional ByVal OpeningBalance As Decimal = 0, Optional ByVal pReportType As RptFileTypeEnum = RptFileTypeEnum.FileTypeCrystal, Optional ByVal mCbsBranch As Boolean = False) As ReportDocument

        ' m_cr owns the loaded report. Every customization below acts on m_cr.m_Report, so nothing
        ' that touches it may run before the GetReport call further down.
        Dim m_cr As New clsCallReport

        Dim mStrSQL As String
        Dim isGardatixBank As Boolean
        Dim mBnkNat As Byte
        Dim mBrName As String
        Dim mCityName As String
        Dim mBnkName As String
        Dim mStatus As String


        ' These tables are released in the Finally block. They are declared outside the Try so
        ' that cleanup still sees them when an exception is thrown part way through.
        Dim dtJointName As DataTable = Nothing
        Dim dtActDetail As DataTable = Nothing
        Dim dtBrDetail As DataTable = Nothing
        Dim dtNominee As DataTable = Nothing

        Dim rptPartyStatement As ReportDocument
        Dim dtAcMaster As DataTable = Nothing
        Dim dtLimitDetail As DataTable = Nothing 'limit detail

        ' rTTYpe holds each dtParty row's ttype, with DBNull read as 0. Rows of type 26 are
        ' counted in the account balance only for certain base types (see the loops below).
        Dim rTTYpe As Int16
        Dim dblOpenBal As Decimal
        Dim dblCloseBal As Decimal
        Dim dtLimDueMat As DataTable = Nothing
        Dim dtStartDate As DateTime
        Dim dtEndDate As DateTime
        Dim strRepHead As String = ""
        ' Stafldbt is the running staff-loan balance for each row. Stafl_OpBal and Stafl_ClBal are
        ' its opening and closing values. All three are tracked separately from dblOpenBal and
        ' dblCloseBal and count every row, whatever its type.
        Dim Stafldbt As Decimal = 0
        Dim Stafl_OpBal As Decimal
        Dim Stafl_ClBal As Decimal
        Dim strCurrValue As String = ""
        Dim intBrType As Int16 = 0
        Dim Particular As String
        Dim strOldAcNo As String = String.Empty
        Dim strJointName As String = String.Empty
        Dim strNomineename As String = String.Empty
        Dim strOldAcnoQuery As String
        Dim strCustCardSql As String = ""
        Dim dtLockerRent As DataTable = Nothing
        Dim dtCCD As DataTable = Nothing
        Dim strLckSql As String
        Dim dtLckR As DataTable = Nothing
        Dim strADDRESS1 As String
        Try

            Dim blnRefDd As Boolean = False

            Dim strJointSql As String
            Dim strNomSql As String
            Dim intRow As Integer
            Dim dtStmtDate As DateTime

            ' The bank nature code is combined with intBaseType 5 below: when it is 14, credits of
            ' type 26 are also counted in the account balance.
            mBnkNat = getBankNature()
            ' Base type 6 switches the cheque column to dtParty's fifth column and the column
            ' heading to "Dep No.", and also selects the deposit-based balance query.
            If intBaseType = 6 Then
                blnRefDd = True
            End If

            If intBaseType <> 1 Then
                If StatementDate IsNot Nothing Then
                    dtStmtDate = CDate(StatementDate)
                ElseIf OpeningDate IsNot Nothing Then
                    dtStmtDate = CDate(OpeningDate)
                End If
            End If

            ' Collects the names of joint holders whose status is not 9 (a null status counts as
            ' 0) into a comma-joined string. The JointName text object shows it only when the
            ' string is non-blank.
            strJointSql = "SELECT Name FROM JointNames WHERE AcNo =  " & dblStartAcNo & " And " & GetIsNullForSQL() & "(Status,0) <> 9 "
            dtJointName = OpenDataTable(strJointSql, "", True)
            strJointName = ""
            For intRow = 0 To dtJointName.Rows.Count - 1
                strJointName = strJointName + "," & dtJointName.Rows(intRow)("Name")
            Next
            strJointName = strJointName.TrimEnd(",")

            ' Builds the nominee list as comma-separated "Name-NomineeNo" entries; the number is
            ' omitted when it is zero or null. Appending spaces before Val lets a DBNull NomineeNo
            ' evaluate to 0 instead of throwing. For example, rows (A,1) and (B,0) give "A-1,B".
            strNomSql = "SELECT Name,NomineeNo FROM Nominees WHERE AcNo =  " & dblStartAcNo
            dtNominee = New DataTable
            dtNominee = OpenDataTable(strNomSql, "", True)
            strNomineename = ""
            For intRow = 0 To dtNominee.Rows.Count - 1
                If strNomineename.ToString.Trim = "" Then
                    strNomineename = dtNominee.Rows(intRow)("Name") & IIf(Val(dtNominee.Rows(intRow)("NomineeNo") & "  ") <> 0, "-" & dtNominee.Rows(intRow)("NomineeNo"), "")
                Else
                    strNomineename = strNomineename + "," & dtNominee.Rows(intRow)("Name") & IIf(Val(dtNominee.Rows(intRow)("NomineeNo") & "  ") <> 0, "-" & dtNominee.Rows(intRow)("NomineeNo"), "")
                End If
            Next
            dtNominee.Rows.Clear()
            dtNominee = Nothing
            strNomineename = strNomineename.TrimEnd(",")

            rptPartyStatement = Nothing

            ' dtAcMaster is the report's main table, bound through SetDataSource further down, so
            ' its column names must match what the report layout reads. One row is added per
            ' dtParty transaction, or a single placeholder row when dtParty is empty.
            dtAcMaster = New DataTable()
            dtAcMaster.Columns.Add("acno", GetType(Double))
            dtAcMaster.Columns.Add("name", GetType(String))
            dtAcMaster.Columns.Add("AlphaCode", GetType(String))
            dtAcMaster.Columns.Add("Status", GetType(String))
            dtAcMaster.Columns.Add("OpenBal", GetType(Decimal))
            dtAcMaster.Columns.Add("CloseBal", GetType(Decimal))

            ' The Date column is a string only when both mShowSecondDate and mBankNature are set
            ' and the BankShortName setting is not "PB". In every other combination it is a Date.
            If mShowSecondDate Then
                If mBankNature Then
                    If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "PB" Then
                        dtAcMaster.Columns.Add("Date", GetType(Date))
                    Else
                        dtAcMaster.Columns.Add("Date", GetType(String))
                    End If
                Else
                    dtAcMaster.Columns.Add("Date", GetType(Date))
                End If
            Else
                dtAcMaster.Columns.Add("Date", GetType(Date))
            End If

            dtAcMaster.Columns.Add("Particulars", GetType(String))
            dtAcMaster.Columns.Add("ChequeNo", GetType(Int32))
            dtAcMaster.Columns.Add("Debit", GetType(Decimal))
            dtAcMaster.Columns.Add("Credit", GetType(Decimal))
            dtAcMaster.Columns.Add("Balance", GetType(Decimal))
            dtAcMaster.Columns.Add("CurrencyCode", GetType(String))
            ' ValueDate follows a similar rule: it is a string whenever both second-date flags are
            ' set, regardless of the bank short name, and a Date otherwise.
            If mShowSecondDate Then
                If mBankNature Then
                    dtAcMaster.Columns.Add("ValueDate", GetType(String))
                Else
                    dtAcMaster.Columns.Add("ValueDate", GetType(Date))
                End If
            Else
                dtAcMaster.Columns.Add("ValueDate", GetType(Date))
            End If


            dtAcMaster.Columns.Add("TrnId", GetType(Decimal))
            dtAcMaster.Columns.Add("Opr", GetType(String))
            dtAcMaster.Columns.Add("Sup", GetType(String))
            dtAcMaster.Columns.Add("ClosingDate", GetType(Date))
            dtAcMaster.Columns.Add("Type", GetType(Int32))
            dtAcMaster.Columns.Add("BaseType", GetType(Int32))
            dtAcMaster.Columns.Add("VoucherType", GetType(Int32))
            dtAcMaster.Columns.Add("StaffLoanBalance", GetType(Decimal))
            dtAcMaster.Columns.Add("StaffLoanOpenBal", GetType(Decimal))
            dtAcMaster.Columns.Add("StaffLoanCloseBal", GetType(Decimal))
            dtAcMaster.Columns.Add("chequedate", GetType(Date))
            dtAcMaster.Columns.Add("bankingmethod", GetType(Int16))
            ' Reads the customer's address, contact details, account type code and current balance
            ' for the page header. For base type 6 the balance is summed from the non-deleted
            ' (status not 9) DepositMaster rows: deposit, interest, excess interest and
            ' part-withdrawal-paid amounts minus withdrawals, dues, interest paid, tax and
            ' penalty.
            If intBaseType = 6 Then
                mStrSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.EmailID,at.alphacode ,(Select sum(" & GetIsNullForSQL() & "(d.DepositAmount,0)-" & GetIsNullForSQL() & "(d.PartWithdrawal,0)+" & GetIsNullForSQL() & "(d.InterestAmount,0)-" & GetIsNullForSQL() & "(d.PartwithdrawalDue,0)-" & GetIsNullForSQL() & "(d.InterestPaid,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalPaid,0)-" & GetIsNullForSQL() & "(d.CummulativeTax,0)+" & GetIsNullForSQL() & "(d.PartwithdrawalTax,0)+" & GetIsNullForSQL() & "(d.ExcessInterest,0)-" & GetIsNullForSQL() & "(d.PenalAmount,0)) from DepositMaster d where d.acno=a.acno and d.status<>9) as Balance " _
                       & " from accounts a, customer c,accounttype at" _
                       & " where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and " _
                       & " a.customernumber = c.code and a.branchcode=c.branchcode " _
                       & " and a.acno = " & dblStartAcNo
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                mStrSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.EmailID,at.AccountName as alphacode ,nvl(am.ClearBalance,0) + nvl(am.PendingClg,0) + nvl(am.AccumulatedInt,0) Balance  " _
               & " from accounts a, customer c,accounttype at,AccountMaster am" _
               & " where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.code=a.actype and " _
               & " a.customernumber = c.code and a.branchcode=c.branchcode " _
               & " and a.acno = am.acno and a.acno = " & dblStartAcNo
            Else
                mStrSQL = "select c.code,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, c.resphone1,c.resphone2,c.EmailID,at.AccountName as alphacode ,Balance = isnull(am.ClearBalance,0) + isnull(am.PendingClg,0) + isnull(am.AccumulatedInt,0) " _
                        & " from accounts a, customer c,accounttype at,AccountMaster am" _
                        & " where at.CurrencyCode = a.CurrencyCode and  at.code=a.actype and " _
                        & " a.customernumber = c.code and a.branchcode=c.branchcode " _
                        & " and a.acno = am.acno and a.acno = " & dblStartAcNo
            End If

            AddToLog("GetSinglePartyStatment", mStrSQL)
            dtActDetail = OpenDataTable(mStrSQL, "", True)


            ' When DISPLAYOLDACNO is YES, the account's earlier number is looked up in acccheck
            ' and shown in the header later. When the setting is absent or not YES, strOldAcNo
            ' stays empty and the oldAcno object stays hidden.
            Dim isOldAcNoDisp As String = System.Configuration.ConfigurationManager.AppSettings("DISPLAYOLDACNO")
            ' isGardatixBank is true only when the "Oman" app setting equals YES in any case. When
            ' it is true, the LimitInt subreport, the nominee, joint-name and branch text boxes,
            ' the cheque/deposit heading and the limit/interest formula block are all left
            ' untouched.
            isGardatixBank = IIf(UCase(System.Configuration.ConfigurationManager.AppSettings("Oman") & "") = "YES", True, False)

            If UCase(isOldAcNoDisp) = "YES" Then
                strOldAcnoQuery = "select originalaccno from acccheck where newAccNo=" & dblStartAcNo
                strOldAcNo = ExecuteScalar(strOldAcnoQuery, True)
            End If

            ' Fetches the account name, status description, currency, branch, closing
            ' operator/supervisor codes and banking method. Users and account type are
            ' outer-joined, so a missing closing user still returns a row. Status and branch are
            ' inner-joined, so an account without them yields no row.
            mStrSQL = "select a.acno,AT.AccountName as alphacode,br.Name as BranchName ,br.City ,Br.State , a.name,b.descr as status,a.CurrencyCode,a.BranchCode,Br.AlphaCode as BrAlphaCode ,u1.AlphaCode as Opr,u2.AlphaCode as Sup,a.ClosingDate,AT.bankingmethod " _
                    & " from accounts a LEFT OUTER JOIN users u1 ON a.ClosingOperator = u1.code LEFT OUTER JOIN users u2 ON a.ClosingSupervisor = u2.code LEFT OUTER JOIN Accounttype AT on A.AcType= AT.Code , accountstatus b,BranchMaster Br" _
                    & " where a.status = b.code and a.acno =" & dblStartAcNo & " and a.branchcode = br.code"
            AddToLog("GetSinglePartyStatment", mStrSQL)
            dtBrDetail = OpenDataTable(mStrSQL, "", True)

            ' Everything that builds the report depends on this row. When the account/branch query
            ' returns nothing, the function skips all of it and returns Nothing.
            If dtBrDetail.Rows.Count > 0 Then

                mBrName = dtBrDetail.Rows(0)("BranchName") & ""
                mCityName = dtBrDetail.Rows(0)("City") & ""
                mStatus = dtBrDetail.Rows(0)("Status")

                Dim strOverDueHistory As String

                ' Staff-loan opening balance is DueSilentInterest minus RecSilentInterest on the
                ' earliest OverDueHistory date on or after vrStDate. vrStDate must therefore
                ' convert to a date here.
                strOverDueHistory = " select " & GetIsNullForSQL() & "(O.DueSilentInterest,0) -  " & GetIsNullForSQL() & "(O.RecSilentInterest,0) As staffLoanOpBal From OverDueHistory O " _
                                     & " Where acno= " & dblStartAcNo & " and O.TrnDate = (Select Min(TrnDate) From OverDueHistory  Where acno=" & dblStartAcNo & " and TrnDate >= '" & GetDateStringForSQL(CDate(vrStDate), False) & "')"
                Stafl_OpBal = ExecuteScalar(strOverDueHistory, True)
                ' A positive result is negated, so the staff-loan balance starts at zero or below.
                ' For example, due 300 and received 225 gives 75, which becomes -75.
                If Stafl_OpBal > 0 Then
                    Stafl_OpBal = -Stafl_OpBal
                End If

                dblOpenBal = curOpBal
                dblCloseBal = curOpBal
                Stafldbt = Stafl_OpBal
                Stafl_ClBal = Stafl_OpBal

                ' First pass: totals the closing balance before any rows are written, because
                ' every detail row carries CloseBal. dtParty is read by position: a column-5 value
                ' below 4 means credit, otherwise debit; column 6 is the amount.
                For intRow = 0 To dtParty.Rows.Count - 1
                    rTTYpe = IIf(IsDBNull(dtParty.Rows(intRow)("ttype")), 0, dtParty.Rows(intRow)("ttype"))
                    If dtParty.Rows(intRow)(5) < 4 Then
                        ' Credits of type 26 raise the account balance only for base type 6, or
                        ' base type 5 when bank nature is 14. The staff-loan closing balance
                        ' always takes the amount. For example, an opening balance of 1000 with a
                        ' 200 credit and a 50 debit closes at 1150.
                        If rTTYpe = 26 Then
                            If (intBaseType = 6) Or (intBaseType = 5 And mBnkNat = 14) Then
                                dblCloseBal += Val(dtParty.Rows(intRow)(6))
                            End If
                        Else
                            dblCloseBal += Val(dtParty.Rows(intRow)(6))
                        End If
                        Stafl_ClBal += Val(dtParty.Rows(intRow)(6))
                    Else
                        ' Debits of type 26 lower the account balance only for base type 6. Unlike
                        ' credits, there is no base-type-5 exception here.
                        If rTTYpe = 26 Then
                            If (intBaseType = 6) Then
                                dblCloseBal -= Val(dtParty.Rows(intRow)(6))
                            End If
                        Else
                            dblCloseBal -= Val(dtParty.Rows(intRow)(6))
                        End If
                        Stafl_ClBal -= Val(dtParty.Rows(intRow)(6))
                    End If
                Next


                ' Second pass: writes one report row per transaction and carries the running
                ' balance forward in dblOpenBal. dblOpenBal starts at curOpBal. Using the example
                ' above, the rows show balances of 1200 and 1150.
                For intRow = 0 To dtParty.Rows.Count - 1
                    rTTYpe = IIf(IsDBNull(dtParty.Rows(intRow)("ttype")), 0, dtParty.Rows(intRow)("ttype"))
                    ' A transaction made at another branch gets a suffix. For example,
                    ' TransactionCode 12 on a row with BranchCode 5 appends " (Trn From 12 Br)".
                    ' Accounts whose number starts with 9999 never get the suffix.
                    If Left(dblStartAcNo, 4) <> "9999" Then
                        If Val(dtParty.Rows(intRow)("TransactionCode") & "") <> Val(dtParty.Rows(intRow)("BranchCode") & "") Then
                            Particular = " (Trn From " & dtParty.Rows(intRow)("TransactionCode") & " Br)"
                        Else
                            Particular = ""
                        End If
                    Else
                        Particular = ""
                    End If
                    Dim dr As DataRow = dtAcMaster.NewRow

                    dr("acno") = dblStartAcNo
                    Dim d As Double = dr("acno")
                    ' Account-level values (name, account type code, status, currency, closing
                    ' users, closing date, banking method) are copied from the single dtBrDetail
                    ' row into every detail row.
                    dr("Name") = dtBrDetail.Rows(0)("Name")
                    dr("AlphaCode") = dtBrDetail.Rows(0)("AlphaCode")
                    dr("status") = dtBrDetail.Rows(0)("status")
                    dr("OpenBal") = curOpBal
                    dr("CloseBal") = dblCloseBal

                    ' A null transaction date is written as an empty string. ValueDate then falls
                    ' back to the row's Date when column 11 is null.
                    dr("Date") = IIf(IsDBNull(dtParty.Rows(intRow)(0)), "", dtParty.Rows(intRow)(0))

                    dr("Particulars") = IIf(IsDBNull(dtParty.Rows(intRow)(2)), " ", dtParty.Rows(intRow)(2)) & Particular

                    dr("currencycode") = dtBrDetail.Rows(0)("CurrencyCode")

                    dr("ValueDate") = IIf(IsDBNull(dtParty.Rows(intRow)(11)), dr("Date"), dtParty.Rows(intRow)(11))
                    dr("TrnId") = Val(dtParty.Rows(intRow)(7))

                    dr("Opr") = dtBrDetail.Rows(0)("Opr")
                    dr("Sup") = dtBrDetail.Rows(0)("Sup")
                    dr("ClosingDate") = dtBrDetail.Rows(0)("ClosingDate")
                    dr("bankingmethod") = Val(dtBrDetail.Rows(0)("bankingmethod") & "")

                    ' Column 3 supplies the cheque number normally; column 4 is used for base type
                    ' 6. Null becomes 0 in both cases.
                    If Not blnRefDd Then
                        dr("ChequeNo") = IIf(IsDBNull(dtParty.Rows(intRow)(3)), 0, dtParty.Rows(intRow)(3))
                    Else
                        dr("ChequeNo") = IIf(IsDBNull(dtParty.Rows(intRow)(4)), 0, dtParty.Rows(intRow)(4))
                    End If

                    dr("StaffLoanOpenBal") = Stafl_OpBal
                    dr("StaffLoanCloseBal") = Stafl_ClBal


                    ' Here the running balance also treats voucher type 1012 like type 26: such
                    ' rows are included only for base type 6 (credits also for base 5 with bank
                    ' nature 14). The staff-loan balance Stafldbt always moves by the full amount.
                    If dtParty.Rows(intRow)(5) < 4 Then
                        If rTTYpe <> 26 And Val(dtParty.Rows(intRow)("vouchertype") & "") <> 1012 Then
                            dblOpenBal += Val(dtParty.Rows(intRow)(6))
                        Else
                            If (intBaseType = 6) Or (intBaseType = 5 And mBnkNat = 14) Then
                                dblOpenBal += Val(dtParty.Rows(intRow)(6))
                            End If
                        End If
                        dr("Credit") = Val(dtParty.Rows(intRow)(6))
                        dr("Debit") = 0
                        ' On credit rows the balance is stored through a "0.00" string. The
                        ' Decimal column converts it back, so the stored value is the balance
                        ' rounded to two decimals.
                        dr("Balance") = dblOpenBal.ToString("0.00")

                        Stafldbt += Val(dtParty.Rows(intRow)(6))

                        dr("StaffLoanBalance") = Stafldbt
                    Else
                        If rTTYpe <> 26 And Val(dtParty.Rows(intRow)("vouchertype") & "") <> 1012 Then
                            dblOpenBal -= Val(dtParty.Rows(intRow)(6))
                        Else
                            If (intBaseType = 6) Then
                                dblOpenBal -= Val(dtParty.Rows(intRow)(6))
                            End If
                        End If

                        dr("Debit") = Val(dtParty.Rows(intRow)(6))
                        dr("Credit") = 0
                        dr("Balance") = dblOpenBal

                        Stafldbt -= Val(dtParty.Rows(intRow)(6))

                        dr("StaffLoanBalance") = Stafldbt
                    End If

                    ' A failure while setting the type fields is swallowed, which leaves those
                    ' columns null for that row rather than aborting the statement.
                    Try

                        dr("Type") = rTTYpe

                        dr("BaseType") = intBaseType

                        dr("VoucherType") = Val(dtParty.Rows(intRow)("vouchertype") & "")

                    Catch ex As Exception
                    End Try

                    ' The statement range is taken from column 12, or the row's Date when column
                    ' 12 is null. The first row gives the start and each later row overwrites the
                    ' end, so the last row wins. With a single row the end date is never set here.
                    If intRow = 0 Then
                        dtStartDate = IIf(IsDBNull(dtParty.Rows(intRow)(12)), dr("Date"), dtParty.Rows(intRow)(12))
                        If IsDateNull(dtStartDate) Then
                            dtStartDate = mWorkingDate
                        End If
                    ElseIf dtParty.Rows.Count - 1 <> 0 Then
                        dtEndDate = IIf(IsDBNull(dtParty.Rows(intRow)(12)), dr("Date"), dtParty.Rows(intRow)(12))
                        If IsDateNull(dtEndDate) Then
                            dtEndDate = mWorkingDate
                        End If
                    End If

                    ' The cheque date is copied only when present. Otherwise the column stays null
                    ' instead of holding a converted empty value.
                    If Not IsNothing(dtParty.Rows(intRow)("chequedate")) Then
                        If Not IsDBNull(dtParty.Rows(intRow)("chequedate")) Then
                            dr("chequedate") = dtParty.Rows(intRow)("chequedate")
                        End If
                    End If

                    dtAcMaster.Rows.Add(dr)

                Next

                ' A start or end date still unset after the loop becomes the working date. When
                ' one was found, a supplied vrStDate or vrEnDate replaces it, so explicit caller
                ' dates take priority over dates derived from the rows.
                If IsDateNull(dtStartDate) Then
                    dtStartDate = mWorkingDate
                Else
                    If Not IsDateNull(vrStDate) Then
                        dtStartDate = CDate(vrStDate)
                    End If
                End If
                If IsDateNull(dtEndDate) Then
                    dtEndDate = mWorkingDate
                Else
                    If Not IsDateNull(vrEnDate) Then
                        dtEndDate = CDate(vrEnDate)
                    End If
                End If
                ' The limit/interest change history for the range comes back as dtLimitDetail. It
                ' is bound to the LimitInt subreport later, unless isGardatixBank is set.
                dtLimitDetail = GetPartyStaChangeHis(dtStartDate, dtEndDate, pLimIntAcno, mShowSecondDate, mBankNature, intBaseType)


                mBnkName = gBankName

                m_cr.GetReport(13464, pReportType, True)

                ' blndata is always set to True on this path, even when dtParty has no rows.
                blndata = True
                ' With no transactions, one placeholder row carries the account header, the
                ' opening balance and zero amounts, and the detail area is suppressed. This lets
                ' the report still print the header with the opening balance and no detail lines.
                If dtParty.Rows.Count = 0 Then


                    Dim dr As DataRow = dtAcMaster.NewRow

                    dr("acno") = dblStartAcNo
                    Dim d As Double = dr("acno")
                    dr("Name") = dtBrDetail.Rows(0)("Name")
                    dr("AlphaCode") = dtBrDetail.Rows(0)("AlphaCode")
                    dr("status") = dtBrDetail.Rows(0)("status")
                    dr("OpenBal") = curOpBal
                    dr("CloseBal") = dblCloseBal
                    dr("Particulars") = ""


                    dr("currencycode") = dtBrDetail.Rows(0)("CurrencyCode")


                    dr("TrnId") = 0
                    dr("ChequeNo") = 0
                    dr("Credit") = 0
                    dr("Debit") = 0
                    dr("Balance") = dblOpenBal.ToString("0.00")
                    dr("bankingmethod") = Val(dtBrDetail.Rows(0)("bankingmethod") & "")
                    dtAcMaster.Rows.Add(dr)
                    m_cr.m_Report.ReportDefinition.Areas("DetailArea1").AreaFormat.EnableSuppress = True

                End If

                ' Binds the finished transaction table as the main report's first table. Rows
                ' added after this point would need a fresh bind.
                m_cr.m_Report.Database.Tables(0).SetDataSource(dtAcMaster)

                Dim strBranchName As String = ""
                Dim strBranchAddress As String = ""
                Dim strPhoneEmail As String = ""
                Try

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' Builds one string of branch name and address, then " Phone No-" and "
                        ' Email : " parts separated by "^&*". The Oracle form joins only non-null
                        ' address parts. The other form always adds commas and appends " PinCode-"
                        ' when the pin is non-zero.
                        strPhoneEmail = ExecuteScalar("Select Name || case  when Address1 is null then '' else ',' || Address1 end || case  when Address2 is null then '' else ',' || Address2 end || case  when City is null then '' else ',' || City end || case  when State is null then '' else ',' || State end || '^&* Phone No-' || NVL(Phone1,'') || '^&* Email : ' || NVL(email,'') from branchmaster where code =" & mBranchCode, True)
                    Else
                        strPhoneEmail = ExecuteScalar("Select Name + ' ,' + isnull(Address1,'') + ',' + isnull(Address2,'') + ',' + isnull(City,'') + ',' + isnull(State,'') + isnull((case when pin is null then '' else case when pin <> 0 then ' PinCode-' + cast(Pin as varchar(10)) end end),'') + '^&* Phone No-' + isnull(Phone1,'')  + '^&* Email : ' + isnull(email,'') from branchmaster where code =" & mBranchCode, True)
                    End If

                    Dim Header As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.Banking, AppDomain.CurrentDomain.BaseDirectory)
                    ' Part 0 (name and address) follows the header's client name to form the
                    ' branch line. Parts 1 and 2 (phone and email) form the address line. If the
                    ' branch row is missing, indexing part 1 throws and the catch leaves the
                    ' strings as set so far.
                    strBranchName = Header.ClientName1 & " " & Split(strPhoneEmail, "^&*")(0).Trim

                    strBranchAddress = Split(strPhoneEmail, "^&*")(1).Trim + " " + Split(strPhoneEmail, "^&*")(2).Trim
                    Header = Nothing
                Catch ex As Exception
                End Try

                If Not isGardatixBank Then
                    Try

                        ' The LimitInt subreport always gets dtLimitDetail. When that table is
                        ' empty, both report-header sections and the detail section are suppressed
                        ' so no empty grid prints; otherwise all three are re-enabled.
                        m_cr.m_Report.Subreports("LimitInt").Database.Tables(0).SetDataSource(dtLimitDetail)

                        If dtLimitDetail.Rows.Count = 0 Then
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        Else
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                            m_cr.m_Report.Subreports("LimitInt").ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        End If
                    Catch ex As Exception
                    End Try


                    ' The nominee text and its label are made visible only when at least one
                    ' nominee was found.
                    If strNomineename.ToString.Trim <> "" Then

                        Try
                            CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Nominee"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strNomineename
                            CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("lblNominee"), CrystalDecisions.CrystalReports.Engine.TextObject).ObjectFormat.EnableSuppress = False
                        Catch ex As Exception

                        End Try

                    End If
                    ' JointName text is always assigned, but the value and its two labels are
                    ' unhidden only for a non-blank list. Branch name, address line and the
                    ' statement branch name are also set here, all inside one Try.
                    Try
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("JointName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strJointName
                        Try

                            If strJointName.Trim <> "" Then
                                m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("JointName").ObjectFormat.EnableSuppress = False
                                m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lbljointName").ObjectFormat.EnableSuppress = False
                                m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = False
                            End If

                        Catch ex As Exception

                        End Try

                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBranchName
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrPhoneNo"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBranchAddress
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBranchName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mBrName

                    Catch ex As Exception
                    End Try

                End If

                ' Base types 4 and 5 read interest indicator fields from the account master's
                ' first row into formula fields, with null values written as 0. Each group has its
                ' own Try so that a missing formula field does not block the other.
                If intBaseType = 4 Or intBaseType = 5 Then
                    Dim objLmtDue As New dAccountMaster
                    dtLimDueMat = objLmtDue.GetRecord(dblStartAcNo, "")
                    If dtLimDueMat.Rows.Count > 0 Then
                        Try
                            m_cr.m_Report.DataDefinition.FormulaFields("InterestInd7").Text = IIf(IsDBNull(dtLimDueMat.Rows(0)("InterestInd7")), 0, dtLimDueMat.Rows(0)("InterestInd7"))
                            m_cr.m_Report.DataDefinition.FormulaFields("PenalInterestInd7").Text = IIf(IsDBNull(dtLimDueMat.Rows(0)("PenalInterestInd7")), 0, dtLimDueMat.Rows(0)("PenalInterestInd7"))
                        Catch ex As Exception
                        End Try


                        Try
                            m_cr.m_Report.DataDefinition.FormulaFields("IntIndDr").Text = IIf(IsDBNull(dtLimDueMat.Rows(0)("InterestIndDr")), 0, dtLimDueMat.Rows(0)("InterestIndDr"))
                        Catch ex As Exception
                        End Try
                    End If

                End If

                Dim strRegion As String
                Dim strRegionDrEmp As String

                Try

                    ' strRegion is the date text for the title. It is looked up in RegionDateMst
                    ' for the working date only when both second-date flags are set; otherwise it
                    ' is the working date as text. strRegionDrEmp is looked up for today's date
                    ' only in the first case, and stays empty otherwise.
                    If mShowSecondDate Then
                        If mBankNature Then
                            mStrSQL = "Select RegionDate from RegionDateMst where EnglishDate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                            strRegion = ExecuteScalar(mStrSQL, True)

                            mStrSQL = "Select RegionDate from RegionDateMst where EnglishDate = '" & GetDateStringForSQL(DateTime.Now, False) & "'"
                            strRegionDrEmp = ExecuteScalar(mStrSQL, True)

                        Else
                            strRegion = mWorkingDate
                        End If
                    Else
                        strRegion = mWorkingDate
                    End If
                    ' The title depends on intAcSelection. Value 1 repeats the date three times, 2
                    ' uses it once, 3 uses a month-year form (with a region month description when
                    ' both flags are set), and 4 uses vrStDate and vrEnDate as dd/MMM/yyyy. Any
                    ' other value leaves the layout's title unchanged.
                    Select Case intAcSelection
                        Case 1
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcFrToAsonDate", strRegion, strRegion, strRegion)

                        Case 3
                            If mShowSecondDate Then

                                If mBankNature Then
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcSelectionFrTo", GetRegionDateMonthDescr(mWorkingDate), CDate(strRegion).ToString("yyyy"), mWorkingDate.ToString("MMMM - yyyy"))
                                Else
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcSelection3", CDate(strRegion).ToString("MMMM - yyyy"))
                                End If

                            Else
                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcSelection3", CDate(strRegion).ToString("MMMM - yyyy"))
                            End If

                        Case 2
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcSelection2", strRegion)

                        Case 4

                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblPartyStatmentAcSelection4", CDate(vrStDate).ToString("dd/MMM/yyyy"), CDate(vrEnDate).ToString("dd/MMM/yyyy"), strRegion)

                    End Select
                    ' The print time is built from unpadded hour, minute and second, so 9:05:03
                    ' prints as "9:5:3". It shares the title's Try, so a failure above skips it.
                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("NowDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Printed on : " & strRegionDrEmp & " " & DateTime.Now.Hour & ":" & DateTime.Now.Minute & ":" & DateTime.Now.Second

                Catch ex As Exception
                End Try

                Try

                    ' mTotalRecord receives the count of transactions rather than report rows, so
                    ' it is 0 when the placeholder row is used.
                    m_cr.m_Report.DataDefinition.FormulaFields("mTotalRecord").Text = dtParty.Rows.Count
                Catch ex As Exception
                End Try

                If Not isGardatixBank Then
                    Try
                        If Not blnRefDd Then
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Chq No."
                        Else
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Dep No."
                        End If
                    Catch ex As Exception
                    End Try
                End If

                Try

                    If dtActDetail.Rows.Count > 0 Then

                        ' The header address stacks non-empty lines with CRLF: address1 (with
                        ' address2), then address3, city and "PinCode -" plus the pin when it is
                        ' non-zero. A null resaddress1 drops address2 as well.
                        strADDRESS1 = IIf(IsDBNull(dtActDetail.Rows(0)("resaddress1")), "", dtActDetail.Rows(0)("resaddress1") & IIf(IsDBNull(dtActDetail.Rows(0)("resaddress2")), "", vbCrLf & dtActDetail.Rows(0)("resaddress2")))

                        strADDRESS1 = strADDRESS1 & IIf(Trim(dtActDetail.Rows(0)("resaddress3").ToString) = "", "", vbCrLf & Trim(dtActDetail.Rows(0)("resaddress3").ToString)) + IIf(Trim(dtActDetail.Rows(0)("rescity").ToString) = "", "", vbCrLf & dtActDetail.Rows(0)("rescity").ToString) + IIf(IsDBNull(dtActDetail.Rows(0)("respin").ToString) Or Val(dtActDetail.Rows(0)("respin").ToString) = 0, "", "PinCode -" & dtActDetail.Rows(0)("respin").ToString)
                        CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("custid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dtActDetail.Rows(0)("code")
                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Emailid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsDBNull(dtActDetail.Rows(0)("EmailID")), "", dtActDetail.Rows(0)("EmailID"))
                        Catch ex As Exception

                        End Try
                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsDBNull(dtActDetail.Rows(0)("Balance")), "", dtActDetail.Rows(0)("Balance"))
                            ' The header balance gets a " Cr" suffix when positive and " Dr"
                            ' otherwise. For example, 500 shows as "500 Cr", and both 0 and -20
                            ' are marked Dr.
                            If dtActDetail.Rows(0)("Balance") > 0 Then
                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsDBNull(dtActDetail.Rows(0)("Balance") & " Cr"), "", dtActDetail.Rows(0)("Balance") & " Cr")
                            Else
                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Balance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsDBNull(dtActDetail.Rows(0)("Balance") & " Dr"), "", dtActDetail.Rows(0)("Balance") & " Dr")
                            End If

                            m_cr.m_Report.DataDefinition.FormulaFields("CurrBal").Text = IIf(IsDBNull(dtActDetail.Rows(0)("Balance")), "", dtActDetail.Rows(0)("Balance"))
                        Catch ex As Exception
                        End Try
                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtActype"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dtActDetail.Rows(0)("AlphaCode")
                        Catch ex As Exception
                        End Try
                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dtBrDetail.Rows(0)("BranchCode")
                        Catch ex As Exception
                        End Try
                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("AlphaCodeBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " " & IIf(IsDBNull(dtBrDetail.Rows(0)("BrAlphaCode")), "", dtBrDetail.Rows(0)("BrAlphaCode"))
                        Catch ex As Exception
                        End Try


                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Address1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strADDRESS1
                        Catch ex As Exception

                        End Try
                        Try
                            ' The address formula receives the text with single quotes doubled
                            ' before getlinebreak, so that apostrophes do not end a formula string
                            ' literal.
                            m_cr.m_Report.DataDefinition.FormulaFields("Address").Text = getlinebreak(Replace(strADDRESS1, "'", "''"))

                        Catch ex As Exception
                        End Try

                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "For, " + mBnkName
                        Catch ex As Exception
                        End Try

                        Try
                            CType(m_cr.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtBranch"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBranchName
                        Catch ex As Exception
                        End Try

                    Else
                        ' Without a customer detail row, only the branch code from the caller is
                        ' shown in the header.
                        CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BranchCode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mBranchCode
                    End If
                Catch ex As Exception

                End Try


                ' The old account number and its label, hidden by default in the layout, are shown
                ' only when the earlier lookup returned a value.
                If strOldAcNo <> "" Then
                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strOldAcNo
                    m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("oldAcno").ObjectFormat.EnableSuppress = False
                    m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text28").ObjectFormat.EnableSuppress = False
                End If

                Try
                    If Not isGardatixBank Then
                        ' Base types 3, 4 and 5 fill limit and interest formulas. strLmtDtl is
                        ' split on "^": part 0 is the limit, 1 the DP amount, and parts 4, 5 and 7
                        ' are renewal and due dates wrapped in double quotes as string literals.
                        ' It needs at least eight parts, or the inner catch stops part way.
                        If intBaseType = 3 Or intBaseType = 4 Or intBaseType = 5 Then
                            Dim LmtLimSp
                            LmtLimSp = Split(strLmtDtl, "^")
                            Try

                                If Trim(strLmtDtl) = "" Then
                                    m_cr.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = 0
                                    m_cr.m_Report.DataDefinition.FormulaFields("DPAmt").Text = 0
                                    m_cr.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = ""
                                    m_cr.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = ""
                                    m_cr.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = ""
                                Else

                                    m_cr.m_Report.DataDefinition.FormulaFields("LimitAmt").Text = Val(IIf(IsDBNull(LmtLimSp(0)), 0, LmtLimSp(0)))
                                    m_cr.m_Report.DataDefinition.FormulaFields("DPAmt").Text = Val(IIf(IsDBNull(LmtLimSp(1)), 0, LmtLimSp(1)))
                                    m_cr.m_Report.DataDefinition.FormulaFields("LmtRenDt").Text = IIf(IsDBNull(LmtLimSp(4)), "", Chr(34) & LmtLimSp(4) & Chr(34))
                                    m_cr.m_Report.DataDefinition.FormulaFields("DocRenDt").Text = IIf(IsDBNull(LmtLimSp(5)), "", Chr(34) & LmtLimSp(5) & Chr(34))
                                    m_cr.m_Report.DataDefinition.FormulaFields("StockDueDt").Text = IIf(IsDBNull(LmtLimSp(7)), "", Chr(34) & LmtLimSp(7) & Chr(34))
                                End If
                            Catch ex As Exception
                            End Try


                            Dim IntLimSp
                            ' strIntRate holds "|"-terminated "rate^amount" pairs. The loop stops
                            ' one short of UBound, so the trailing empty segment is skipped. For
                            ' example, "8.5^1200|9^300|" sets IntRate1=8.5, IntAmt1=1200,
                            ' IntRate2=9 and IntAmt2=300, and the IntRateN/IntAmtN formula fields
                            ' must exist for each pair.
                            IntLimSp = Split(strIntRate, "|")
                            If Trim(strIntRate) <> "" Then
                                For intRow = 0 To UBound(IntLimSp) - 1
                                    Dim IntDtl
                                    IntDtl = Split(IntLimSp(intRow), "^")

                                    m_cr.m_Report.DataDefinition.FormulaFields("IntRate" & intRow + 1).Text = Val(IIf(IsDBNull(IntDtl(0)), 0, IntDtl(0)))
                                    m_cr.m_Report.DataDefinition.FormulaFields("IntAmt" & intRow + 1).Text = Val(IIf(IsDBNull(IntDtl(1)), 0, IntDtl(1)))

                                Next
                            End If

                        ElseIf intBaseType = 2 Then
                            ' Base type 2 shows the second page-header section; every other base
                            ' type outside 3, 4 and 5 hides it.
                            m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                        Else
                            m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                        End If
                    End If
                    ' BalEachRow and Remark share the Try above, so an exception while filling
                    ' interest-rate formulas also leaves these two unset.
                    m_cr.m_Report.DataDefinition.FormulaFields("BalEachRow").Text = intPrnBal

                    strPrtyStmtRemark = Replace(strPrtyStmtRemark, "'", "''")

                    ' Turns the remark into a Crystal formula string literal: quotes are doubled,
                    ' the text is wrapped in single quotes and each CRLF becomes '+chr(13)+'. For
                    ' example, "Line A" CRLF "It's" becomes 'Line A'+chr(13)+'It''s'.
                    strPrtyStmtRemark = "'" & Replace(strPrtyStmtRemark, vbCrLf, "'+chr(13)+'") & "'"

                    m_cr.m_Report.DataDefinition.FormulaFields("Remark").Text = Trim(strPrtyStmtRemark)


                Catch ex As Exception

                End Try


                ' Only base types 4 and 5 read security details. Base 5 also reads loan maturity
                ' date, installment type and amount from LoanDetails; base 4 reads only the
                ' security description for the limit account.
                If intBaseType = 4 Or intBaseType = 5 Then

                    If intBaseType = 5 Then

                        strLckSql = " select  l.Acno, l.LoanMaturityDate , la.SecurityBaseCode ,s.Descr, l.InstallmentType, l.InstalmentAmount " _
                                    & " From LoanDetails l left Outer Join  limitAccount la on l.acno = la.acno ,SecurityBaseType s " _
                                    & " where  l.BranchCode = " & mBranchCode _
                                    & " and la.Acno = " & dblStartAcNo _
                                    & "    and la.SecurityBaseCode =s.Code  "

                    ElseIf intBaseType = 4 Then
                        strLckSql = " select   la.SecurityBaseCode ,s.Descr " _
                                    & "From limitAccount la ,SecurityBaseType s " _
                                    & " where  la.Acno = " & dblStartAcNo _
                                    & " and la.BranchCode = " & mBranchCode _
                                    & " and la.SecurityBaseCode =s.Code  "
                    End If

                    dtLckR = OpenDataTable(strLckSql, "", True)

                    If dtLckR.Rows.Count > 0 Then


                        If intBaseType = 5 Then

                            Try

                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("LimitMat"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Maturity Date :-"
                                If dtLckR.Rows.Count > 0 Then
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("LimitMatDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CDate(dtLckR.Rows(0)("LoanMaturityDate")).ToString("dd/MM/yyyy")
                                End If

                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecNature"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Secutity Nature :-"
                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecutiyDesc"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dtLckR.Rows(0)("Descr")

                                If dtLckR.Rows.Count > 0 Then
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("L_InstAmount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Installment Amount :-"
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstAmount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Val(dtLckR.Rows(0)("InstalmentAmount") & "").ToString("0.00")
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("L_InstType"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Installment Type :-"

                                    ' Installment type 0 prints Equated, 1 prints Normal and 2
                                    ' prints Normal-UnEven. Any other value leaves the layout's
                                    ' text unchanged.
                                    Select Case Val(dtLckR.Rows(0)("InstallmentType") & "")
                                        Case 0
                                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Equated"
                                        Case 1
                                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Normal"
                                        Case 2
                                            CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("T_InstType"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Normal-UnEven"
                                    End Select

                                End If

                            Catch ex As Exception

                            End Try

                        Else

                            Try
                                CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecNature"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Secutity Nature :-"
                                If dtLckR.Rows.Count > 0 Then
                                    CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SecutiyDesc"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dtLckR.Rows(0)("Descr")
                                End If

                            Catch ex As Exception

                            End Try
                        End If

                        ' The interest-rate history subreport is bound for base types 4 and 5 only
                        ' when a security row was found. Other base types bind an empty table,
                        ' while 4 or 5 without a security row leave the subreport unbound.
                        Dim objIntRatehist As New dIntRateMaster
                        Dim dtIntRateHist As New DataTable

                        Try

                            dtIntRateHist = objIntRatehist.GetIntRate(2, dblStartAcNo)
                            m_cr.m_Report.Subreports("IntRateHistory").Database.Tables(0).SetDataSource(dtIntRateHist)

                        Catch ex As Exception
                        Finally
                            objIntRatehist = Nothing
                            dtIntRateHist = Nothing
                        End Try

                    End If

                Else
                    Dim dtIntRateHis As New DataTable

                    Try

                        m_cr.m_Report.Subreports("IntRateHistory").Database.Tables(0).SetDataSource(dtIntRateHis)

                    Catch ex As Exception
                    Finally
                        dtIntRateHis = Nothing
                    End Try

                End If

                ' HTML output repeats the branch line and address, passes the base type to a
                ' formula, stamps the system date and time, and shows the customer address and its
                ' label only when the base type is not 1.
                If m_cr.mByteReportType = RptFileTypeEnum.FileTypeHtml Then
                    Try

                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBranchName
                        m_cr.m_Report.DataDefinition.FormulaFields("BaseType").Text = intBaseType
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date: " & Today.ToString("dd/MM/yyyy")
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("SystemTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Time " & TimeOfDay.ToString("HH:mm")
                        CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBrPhoneNo"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBranchAddress
                        If intBaseType <> 1 Then


                            CType(m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strADDRESS1
                            m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1").ObjectFormat.EnableSuppress = False
                            m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9").ObjectFormat.EnableSuppress = False

                        Else
                            m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Address1").ObjectFormat.EnableSuppress = True
                            m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Address2").ObjectFormat.EnableSuppress = True
                            m_cr.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9").ObjectFormat.EnableSuppress = True
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        CType(m_cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBNKName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    Catch ex As Exception

                    End Try
                End If
                Try
                    ' The account type is read from digits 5 to 7 of the account number; for
                    ' example, 1234311000123 gives 311. Numbers shorter than seven digits make
                    ' Substring throw, and the catch then leaves fCustomerCardDetail unset.
                    Dim aCCTYPE As Int16 = Val(dblStartAcNo.ToString.Substring(4, 3))

                    ' For bank nature 8 and account types 311 to 313, active cards (status 100, no
                    ' parent application) feed the card subreport. The flag is set to "1" even
                    ' when no card row is found.
                    If getBankNature() = 8 And (aCCTYPE = 311 Or aCCTYPE = 312 Or aCCTYPE = 313) Then
                        strCustCardSql = " Select CustNo, AcNo, CardNumber, ExpiryDate, ClientLimit, ReqRecordDate,  EmbossLine1 + ' ' + EmbossLine2 Embose " _
                                        & " From CustomerCards " _
                                        & " Where AcNo = " & dblStartAcNo _
                                        & " And CardProdStatus = 100 And " & GetIsNullForSQL() & "(ParentApllNumber, 0) = 0 "
                        dtCCD = OpenDataTable(strCustCardSql, "", True)

                        If dtCCD.Rows.Count > 0 Then
                            m_cr.m_Report.Subreports("CustomerCardDetail").Database.Tables(0).SetDataSource(dtCCD)
                        End If
                        m_cr.m_Report.DataDefinition.FormulaFields("fCustomerCardDetail").Text = "1"
                    Else
                        m_cr.m_Report.DataDefinition.FormulaFields("fCustomerCardDetail").Text = "0"
                    End If

                Catch ex As Exception
                End Try


                ' Locker accounts (base type 11) show the five most recent rent changes for their
                ' locker type at this branch, newest first. The subreport is bound only when rows
                ' exist.
                If intBaseType = 11 Then
                    Dim strsqllkr As String = String.Empty
                    strsqllkr = "select top 5  lh.BranchCode,lh.LockerType,lh.NewLockerRent,lh.NewPeriod,lh.OldLockerRent,lh.OldPeriod,lH.trndate " _
                    & " from Locker LC , lockerrenthistory LH  where LC.acno = " & dblStartAcNo & " And LC.BranchCode = LH.BranchCode  and lc.LockerType = lh.LockerType and LC.BranchCode  = " & mBranchCode & " and lc.AUTO > 0 order by lh.trndate desc "
                    dtLockerRent = OpenDataTable(strsqllkr, "", True)
                    If dtLockerRent.Rows.Count > 0 Then
                        Try
                            m_cr.m_Report.Subreports("LockerRentHistory").Database.Tables(0).SetDataSource(dtLockerRent)
                        Catch ex As Exception

                        End Try
                    End If
                End If


                ' The report is handed out only after all customizations succeed on this path.
                ' When the account/branch row was missing, rptPartyStatement stays Nothing.
                rptPartyStatement = m_cr.m_Report

            End If

        Catch ex As Exception
            ' Any uncaught failure is rethrown as the exception returned by LANVOVEXError, tagged
            ' with this function's name and the module name.
            Throw LANVOVEXError(ex, "GetSinglePartyStatmentForStaff", g_modName, True)
        Finally
            ' Cleanup runs on success and failure alike and clears each table that was created.
            ' The nominee table was already released right after the nominee string was built.
            If dtAcMaster IsNot Nothing Then
                dtAcMaster.Clear()
                dtAcMaster.Dispose()
                dtAcMaster = Nothing

            End If

            If dtBrDetail IsNot Nothing Then
                dtBrDetail.Clear()
                dtBrDetail.Dispose()
                dtBrDetail = Nothing

            End If

            If dtActDetail IsNot Nothing Then
                dtActDetail.Clear()
                dtActDetail.Dispose()
                dtActDetail = Nothing

            End If

            If dtJointName IsNot Nothing Then
                dtJointName.Clear()
                dtJointName.Dispose()
                dtJointName = Nothing

            End If

            If dtLimDueMat IsNot Nothing Then
                dtLimDueMat.Clear()
                dtLimDueMat.Dispose()
                dtLimDueMat = Nothing

            End If

            If dtLckR IsNot Nothing Then
                dtLckR.Clear()
                dtLckR.Dispose()
                dtLckR = Nothing

            End If

            If dtLimitDetail IsNot Nothing Then
                dtLimitDetail.Clear()
                dtLimitDetail.Dispose()
                dtLimitDetail = Nothing

            End If

        End Try
        ' Returns the prepared report, or Nothing when no account/branch detail row was found.
        Return rptPartyStatement

    End Function


#End Region
End Class
