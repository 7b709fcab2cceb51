' Records one ATM or online client transaction in the daily transactions table by calling the
' stored procedure vstlProc_DailyTransInsert inside a transaction the caller has already opened.
' The single method reads every column value from the dTransactions object it is given. It builds
' either an OracleClient command or a provider-neutral DbCommand, depending on DBType. It then
' writes the procedure's outputs (the new auto ID, scroll ID and TD batch number) back into that
' same object. Success is judged only by a non-zero auto ID: a zero ID rolls the shared
' transaction back and returns False, while any exception is logged into the object's ErrorStr and
' rethrown, so the caller must not commit after either outcome.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Transactions

Imports Solroza.Banking.CBS.Enums.Enumclass

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Procedures Called Internally"

    ''' <summary>
    ''' Inserts one row and returns True when the procedure hands back a non-zero auto ID. pobjDB
    ''' supplies all input values and receives dlyAuto, dlyScrollID and dlyTDBatchNo. cnSP and
    ''' objBeginTrnObj must be an open connection and its live transaction, because the command is
    ''' enlisted in that transaction and this method only ever rolls it back, leaving the commit to
    ''' the caller. sLogMessage is caller-chosen text that is appended to ErrorStr only on the
    ''' failure paths.
    ''' </summary>
    Private Function CreateATMOnlineTransThroughSP(ByRef pobjDB As dTransactions, ByRef cnSP As Common.DbConnection, ByRef objBeginTrnObj As Common.DbTransaction, ByVal sLogMessage As String) As Boolean
        ' Assigned only on the non-Oracle path; under Oracle it stays Nothing, which is why the
        ' Catch and Finally blocks test it before use.
        Dim cmSP As Common.DbCommand
        ' Starts as Nothing so that Finally can test and dispose it whether or not the Oracle
        ' branch ran.
        Dim cmOracleSP As OracleCommand = Nothing
        ' Receives the procedure's error-message output; it starts empty so the error text built
        ' in the Catch block has a defined value even when the call fails before any output is
        ' read.
        Dim dbErrorMsg As String = ""
        ' Return indicator from the procedure; it is read back and reported in the error text, but
        ' it plays no part in deciding success.
        Dim iResult As Integer
        ' The new row's auto ID; zero means failure, e.g. if the procedure leaves it at 0 the
        ' method rolls back and returns False.
        Dim lAutoId As Long


        Dim bolResult As Boolean
        Dim iQResult As Int16

        ' Defaults to failure, so any path that does not reach the non-zero ID check returns
        ' False.
        bolResult = False
        iQResult = 0
        Try
            ' Oracle gets OracleClient-typed parameters with p_ names; every other database type
            ' gets generic parameters with @ names built by GetDBParameter. Both branches call the
            ' same procedure, so a change to its parameter list has to be made in both.
            If DBType = DataBaseTypeEnum.ORACLE Then

                With pobjDB
                    'modded shifted to stored proc for better performance

                    cmOracleSP = cnSP.CreateCommand
                    ' The command from CreateCommand is assigned to an OracleCommand, so cnSP must
                    ' be an Oracle connection here. Enlisting it in the caller's transaction makes
                    ' the insert commit or roll back together with the caller's other statements.
                    cmOracleSP.Transaction = objBeginTrnObj

                    cmOracleSP.CommandType = CommandType.StoredProcedure
                    cmOracleSP.CommandText = "vstlProc_DailyTransInsert"

                    cmOracleSP.Parameters.Add("p_pCheckSum", OracleType.VarChar).Value = cstKeyGenID
                    ' Output only, so nothing is sent in; after execution its value becomes
                    ' lAutoId and decides success.
                    cmOracleSP.Parameters.Add("p_Auto", OracleType.Number).Direction = ParameterDirection.Output
                    cmOracleSP.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = .dlyTrnDate
                    cmOracleSP.Parameters.Add("p_BranchCode", OracleType.Number).Value = .dlyBranchCode
                    cmOracleSP.Parameters.Add("p_Acno", OracleType.Number).Value = .dlyAcno
                    cmOracleSP.Parameters.Add("p_DepositNumber", OracleType.Number).Value = .dlyDepositNumber
                    cmOracleSP.Parameters.Add("p_Status", OracleType.Number).Value = .dlyStatus
                    cmOracleSP.Parameters.Add("p_Type", OracleType.Number).Value = .dlyTrnType
                    cmOracleSP.Parameters.Add("p_CrDr", OracleType.Number).Value = .dlyCrDr
                    cmOracleSP.Parameters.Add("p_Amount", OracleType.Number).Value = .dlyTrnAmount
                    cmOracleSP.Parameters.Add("p_WorkingBalance", OracleType.Number).Value = 0 'client banances are not maintained
                    cmOracleSP.Parameters.Add("p_Particulars", OracleType.VarChar).Value = .dlyParticulars & ""
                    ' The account type is not read from pobjDB; it is looked up from the account
                    ' number through gAccountType at the moment the parameter is built.
                    cmOracleSP.Parameters.Add("p_AcType", OracleType.Number).Value = gAccountType(.dlyAcno)
                    cmOracleSP.Parameters.Add("p_LedgerNumber", OracleType.Number).Value = 0 'client ledger balances (dlyLedgerNumber) are not maintained
                    ' Sent as given, so a cheque number of 0 is stored as 0 on Oracle; the other
                    ' branch sends DBNull for 0.
                    cmOracleSP.Parameters.Add("p_ChequeNumber", OracleType.Number).Value = .dlyChequeNo
                    cmOracleSP.Parameters.Add("p_ChequeAlpha", OracleType.VarChar).Value = ""
                    cmOracleSP.Parameters.Add("p_ChequeDate", OracleType.DateTime).Value = .dlyChequeDate
                    ' The passing, loan adjustment and FriTrans indicators and the voucher number
                    ' are literal 0 here, whereas the non-Oracle branch sends DBNull for them, so
                    ' the stored rows differ by database type.
                    cmOracleSP.Parameters.Add("p_PassingIndicator", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_LoanAdjIndicator", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_FriTransIndicator", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_VoucherNumber", OracleType.Number).Value = 0 'no voucher printing for client transactions
                    cmOracleSP.Parameters.Add("p_VoucherTakenFrom", OracleType.Number).Value = .dlyVoucherTakenFrom
                    cmOracleSP.Parameters.Add("p_VoucherType", OracleType.Number).Value = .dlyVoucherType
                    cmOracleSP.Parameters.Add("p_ScrollID", OracleType.Number).Value = .dlyScrollID
                    ' InputOutput: the current dlyScrollID is sent in, and whatever the procedure
                    ' returns overwrites it after execution, so a pobjDB reused for a later entry
                    ' starts from the returned value.
                    cmOracleSP.Parameters("p_ScrollID").Direction = ParameterDirection.InputOutput

                    cmOracleSP.Parameters.Add("p_TokenID", OracleType.VarChar).Value = .TokenID & ""
                    cmOracleSP.Parameters.Add("p_TDBatchNumber", OracleType.Number).Value = .dlyTDBatchNo
                    ' Same in-and-back pattern as the scroll ID; the procedure's returned batch
                    ' number replaces dlyTDBatchNo after execution.
                    cmOracleSP.Parameters("p_TDBatchNumber").Direction = ParameterDirection.InputOutput

                    ' Cashier, advice and correction fields are fixed constants rather than pobjDB
                    ' values, and DenominationFlag is 1 on both branches.
                    cmOracleSP.Parameters.Add("p_CashierAuto", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_CashierOption", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_AdviceFlag", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_DenominationFlag", OracleType.Number).Value = 1
                    cmOracleSP.Parameters.Add("p_SystemGenerated", OracleType.Number).Value = .dlySystemGenerated
                    cmOracleSP.Parameters.Add("p_CorrectionInd", OracleType.Number).Value = 0
                    ' Correction, entry and authorisation times each come from a separate read of
                    ' the application server's clock while the parameters are built, not from the
                    ' database clock, so they can differ slightly. The non-Oracle branch sends
                    ' DBNull for correction time.
                    cmOracleSP.Parameters.Add("p_CorrectionTime", OracleType.DateTime).Value = DateAndTime.Now
                    cmOracleSP.Parameters.Add("p_CorrectionOperator", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_CorrectionAuthoriser", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_CorrectionNode", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_ValueDate", OracleType.DateTime).Value = .dlyValueDate
                    cmOracleSP.Parameters.Add("p_PrintedInPassBook", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_EntryTime", OracleType.DateTime).Value = DateAndTime.Now
                    cmOracleSP.Parameters.Add("p_EntryNode", OracleType.Number).Value = .EntryNode
                    cmOracleSP.Parameters.Add("p_AuthorisationTime", OracleType.DateTime).Value = DateAndTime.Now
                    cmOracleSP.Parameters.Add("p_AuthorisationNode", OracleType.Number).Value = .dlyAuthoNode
                    cmOracleSP.Parameters.Add("p_Operator", OracleType.Number).Value = .dlyOperator
                    cmOracleSP.Parameters.Add("p_Supervisor", OracleType.Number).Value = .dlySupervisor
                    cmOracleSP.Parameters.Add("p_Authorised", OracleType.Number).Value = .dlyAuthorised

                    cmOracleSP.Parameters.Add("p_ChannelID", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_ChannelSubID", OracleType.Number).Value = 0

                    ' AppSettings returns Nothing for a missing key, and Nothing & "" gives "",
                    ' which Val turns into 0. So "1" gives PrintAdvice 2, while "0", "" or a
                    ' missing key gives 0. Val reads leading digits, so "1x" also counts as 1.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmOracleSP.Parameters.Add("p_PrintAdvice", OracleType.Number).Value = 2
                    Else
                        cmOracleSP.Parameters.Add("p_PrintAdvice", OracleType.Number).Value = 0
                    End If
                    cmOracleSP.Parameters.Add("p_PrintVoucher", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_PrintReceipt", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_PrintImmediate", OracleType.Number).Value = 0

                    ' The transaction code and actual charge come from pobjDB, while the reject
                    ' code, offline indicator and delete flag are fixed at 0 on this branch.
                    cmOracleSP.Parameters.Add("p_TransactionCode", OracleType.Number).Value = .dlyTransactionCode
                    cmOracleSP.Parameters.Add("p_RejectCode", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_ActualCharge", OracleType.Number).Value = .dlyActualChg

                    cmOracleSP.Parameters.Add("p_OffLineInd", OracleType.Number).Value = 0
                    cmOracleSP.Parameters.Add("p_FundsTrf", OracleType.Number).Value = .dlyFundsTrf
                    cmOracleSP.Parameters.Add("p_DeleteFlag", OracleType.Number).Value = 0
                    ' Text fields are concatenated with "" so that a Nothing string is sent as an
                    ' empty string rather than as no value; unlike the other branch, empty strings
                    ' are never turned into DBNull here.
                    cmOracleSP.Parameters.Add("p_CurrencyCode", OracleType.VarChar).Value = .dlyCurrencyCode & ""
                    cmOracleSP.Parameters.Add("p_CurrencyRate", OracleType.Number).Value = .dlyCurrencyRate
                    cmOracleSP.Parameters.Add("p_CurrencyAmount", OracleType.Number).Value = .dlyCurrencyAmt

                    cmOracleSP.Parameters.Add("p_TrnProcessType", OracleType.Number).Value = .dlyTrnProcessType
                    cmOracleSP.Parameters.Add("p_Commission", OracleType.Number).Value = .dlyCommission
                    cmOracleSP.Parameters.Add("p_SubTrfCode", OracleType.VarChar).Value = .dlySubTrfCode & ""
                    cmOracleSP.Parameters.Add("p_RemmiterName", OracleType.VarChar).Value = .dlyRemmiterName & ""
                    cmOracleSP.Parameters.Add("p_Beneficiary", OracleType.VarChar).Value = .dlyBeneficiary & ""


                    cmOracleSP.Parameters.Add("p_PtrParticulars", OracleType.VarChar).Value = .dlyPtrParticulars & ""
                    cmOracleSP.Parameters.Add("p_PtrRefNo", OracleType.Number).Value = .dlyPtrRefNo
                    cmOracleSP.Parameters.Add("p_PtrRemAdd1", OracleType.VarChar).Value = .dlyPtrRemAdd1 & ""
                    cmOracleSP.Parameters.Add("p_PtrRemAdd2", OracleType.VarChar).Value = .dlyPtrRemAdd2 & ""
                    cmOracleSP.Parameters.Add("p_PtrRemAdd3", OracleType.VarChar).Value = .dlyPtrRemAdd3 & ""

                    cmOracleSP.Parameters.Add("p_RemCellPhoneNo", OracleType.VarChar).Value = .dlyRemCellPhoneNo & ""
                    cmOracleSP.Parameters.Add("p_RemOccupation", OracleType.VarChar).Value = .dlyRemOccupation & ""
                    cmOracleSP.Parameters.Add("p_RemIdentityNo", OracleType.VarChar).Value = .dlyRemIdentityNo & ""


                    cmOracleSP.Parameters.Add("p_BenfAdd1", OracleType.VarChar).Value = .dlyBenfAdd1 & ""
                    cmOracleSP.Parameters.Add("p_BenfAdd2", OracleType.VarChar).Value = .dlyBenfAdd2 & ""
                    cmOracleSP.Parameters.Add("p_BenfAdd3", OracleType.VarChar).Value = .dlyBenfAdd3 & ""

                    cmOracleSP.Parameters.Add("p_BenfCellPhoneNo", OracleType.VarChar).Value = .dlyBenfCellPhoneNo & ""
                    cmOracleSP.Parameters.Add("p_BenfOccupation", OracleType.VarChar).Value = .dlyBenfOccupation & ""
                    cmOracleSP.Parameters.Add("p_BenfIdentityNo", OracleType.VarChar).Value = .dlyBenfIdentityNo & ""
                    ' Output string parameters need an explicit size, so 200 sets how much of the
                    ' procedure's error message the driver accepts back.
                    cmOracleSP.Parameters.Add("p_poutErrMsg", OracleType.VarChar, 200).Direction = ParameterDirection.Output
                    cmOracleSP.Parameters.Add("p_poutReturnInd", OracleType.Number).Direction = ParameterDirection.Output

                    ' Output values exist only after the call returns. Each is converted
                    ' implicitly to Long, Integer or String on assignment, so a DBNull in a
                    ' numeric output raises a cast exception that is handled by the Catch below.
                    cmOracleSP.ExecuteNonQuery()
                    lAutoId = cmOracleSP.Parameters("p_Auto").Value
                    .dlyScrollID = cmOracleSP.Parameters("p_ScrollID").Value
                    .dlyTDBatchNo = cmOracleSP.Parameters("p_TDBatchNumber").Value

                    dbErrorMsg = cmOracleSP.Parameters("p_poutErrMsg").Value
                    iResult = cmOracleSP.Parameters("p_poutReturnInd").Value

                End With
            Else
                With pobjDB
                    ' Enlisting the command in the caller's transaction keeps this insert inside
                    ' the same unit of work as the Oracle branch does.
                    cmSP = cnSP.CreateCommand
                    cmSP.Transaction = objBeginTrnObj

                    cmSP.CommandType = CommandType.StoredProcedure
                    cmSP.CommandText = "vstlProc_DailyTransInsert"

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, ParameterDirection.Input))
                    ' Declared Int32 while lAutoId is a Long; the starting 0 passed in is ignored
                    ' because the direction is Output.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Auto", System.Data.DbType.Int32, lAutoId, ParameterDirection.Output))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Acno", System.Data.DbType.Int64, .dlyAcno, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Status", System.Data.DbType.Int16, .dlyStatus, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Type", System.Data.DbType.Int16, .dlyTrnType, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, ParameterDirection.Input))
                    ' Amounts go as Decimal here, while WorkingBalance and LedgerNumber are sent
                    ' as Int16 zeros.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@WorkingBalance", System.Data.DbType.Int16, 0, ParameterDirection.Input)) 'client banances are not maintained
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Particulars", System.Data.DbType.String, .dlyParticulars, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@LedgerNumber", System.Data.DbType.Int16, 0, ParameterDirection.Input)) 'client ledger balances (dlyLedgerNumber) are not maintained
                    ' A cheque number of 0 means no cheque and is stored as NULL, e.g. dlyChequeNo
                    ' = 0 sends DBNull and 123456 sends 123456. IIf evaluates both arms first,
                    ' which is harmless here because both are plain values.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeAlpha", System.Data.DbType.String, "", ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, ParameterDirection.Input))
                    ' Indicators that the Oracle branch sends as 0 are sent as DBNull here,
                    ' leaving the value to whatever the procedure does with NULL.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PassingIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@LoanAdjIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@FriTransIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherNumber", System.Data.DbType.Int32, System.DBNull.Value, ParameterDirection.Input)) 'no voucher printing for client transactions
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, ParameterDirection.InputOutput))
                    ' TokenID is trimmed only on this branch, so " A1 " arrives as "A1" here but
                    ' unchanged under Oracle.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), ParameterDirection.Input))
                    ' InputOutput as under Oracle; the returned batch number is copied back into
                    ' dlyTDBatchNo after execution.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, ParameterDirection.InputOutput))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CashierAuto", System.Data.DbType.Int32, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CashierOption", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AdviceFlag", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DenominationFlag", System.Data.DbType.Int16, 1, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, ParameterDirection.Input))
                    ' All correction fields are DBNull on this branch, including CorrectionTime,
                    ' which Oracle fills with the current time.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionInd", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionTime", System.Data.DbType.DateTime, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionOperator", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionAuthoriser", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionNode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintedInPassBook", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@EntryTime", System.Data.DbType.DateTime, DateAndTime.Now, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@EntryNode", System.Data.DbType.Int16, .EntryNode, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AuthorisationTime", System.Data.DbType.DateTime, DateAndTime.Now, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Operator", System.Data.DbType.Int32, .dlyOperator, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Supervisor", System.Data.DbType.Int32, .dlySupervisor, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChannelID", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChannelSubID", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))

                    ' Same configuration rule as the Oracle branch: a value of 1 gives PrintAdvice
                    ' 2, but any other value sends DBNull instead of 0.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintAdvice", System.Data.DbType.Int16, 2, ParameterDirection.Input))
                    Else
                        cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintAdvice", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    End If

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintVoucher", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintReceipt", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintImmediate", System.Data.DbType.Int16, 0, ParameterDirection.Input))

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, ParameterDirection.Input))
                    ' RejectCode and DeleteFlag are DBNull here but 0 under Oracle; OffLineInd is
                    ' 0 on both branches.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RejectCode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@OffLineInd", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DeleteFlag", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    ' Currency code is passed as is, without the & "" used on the Oracle branch,
                    ' so a Nothing value is left to GetDBParameter.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, ParameterDirection.Input))

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Commission", System.Data.DbType.Decimal, .dlyCommission, ParameterDirection.Input))
                    ' Empty text becomes NULL, e.g. dlySubTrfCode = "" sends DBNull and "TX" sends
                    ' "TX". In Visual Basic a Nothing string also compares equal to "", so Nothing
                    ' is sent as DBNull too.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), ParameterDirection.Input))

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), ParameterDirection.Input))
                    ' A reference number of 0 is treated as absent and sent as DBNull; any other
                    ' number is sent unchanged.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), ParameterDirection.Input))

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), ParameterDirection.Input))


                    ' Beneficiary address, phone, occupation and identity fields follow the same
                    ' rule: an empty or Nothing string is sent as DBNull.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), ParameterDirection.Input))


                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), ParameterDirection.Input))

                    ' InputOutput rather than Output, so the initial "" and 0 are sent in and then
                    ' replaced by the procedure's values after execution.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@poutErrMsg", System.Data.DbType.String, dbErrorMsg, ParameterDirection.InputOutput))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@poutReturnInd", System.Data.DbType.Int16, iResult, ParameterDirection.InputOutput))

                    ' The row count returned here has no effect on the result; only the auto ID
                    ' read next decides success.
                    iQResult = cmSP.ExecuteNonQuery
                    lAutoId = cmSP.Parameters("@Auto").Value
                    .dlyScrollID = cmSP.Parameters("@ScrollID").Value
                    .dlyTDBatchNo = cmSP.Parameters("@TDBatchNumber").Value

                    dbErrorMsg = cmSP.Parameters("@poutErrMsg").Value
                    iResult = cmSP.Parameters("@poutReturnInd").Value

                End With
            End If


            ' Written whatever the outcome, so a failed insert leaves dlyAuto at 0 and the caller
            ' can test it as well as the return value.
            pobjDB.dlyAuto = lAutoId

            ' Appended even on success, so any message the procedure returns alongside a valid ID
            ' still reaches ErrorStr.
            pobjDB.ErrorStr &= dbErrorMsg
            ' Success rests only on the auto ID, e.g. ID 5071 returns True even if poutReturnInd
            ' or the error message signalled a problem.
            If lAutoId <> 0 Then
                bolResult = True
            Else
                bolResult = False
                ' The rollback has its own Try so that a failure to roll back is recorded in
                ' ErrorStr instead of escaping; the method returns False either way.
                Try
                    objBeginTrnObj.Rollback()
                    ' Marks the zero-ID case and then adds the caller's log text, so the two
                    ' failure causes can be told apart in ErrorStr.
                    pobjDB.ErrorStr &= " Daily Auto Found 0 " & sLogMessage
                Catch ex As Exception
                    pobjDB.ErrorStr &= sLogMessage & " " & ex.ToString()
                End Try

            End If
        Catch ex As Exception
            bolResult = False
            ' Only the non-Oracle command is checked here, because the output parameter names read
            ' next exist only on that command.
            If cmSP IsNot Nothing Then
                Try
                    ' These reads pick up any outputs the procedure set before failing. They share
                    ' a Try with the rollback, so if a read throws, the rollback on the following
                    ' line does not run.
                    dbErrorMsg = cmSP.Parameters("@poutErrMsg").Value
                    iResult = cmSP.Parameters("@poutReturnInd").Value
                    objBeginTrnObj.Rollback()
                Catch ex2 As Exception
                    pobjDB.ErrorStr &= sLogMessage & " " & ex2.ToString()
                End Try
            End If
            ' Builds text such as "  Error: <message> Result ID: 0 :Details:<exception>", appended
            ' after anything already in ErrorStr.
            pobjDB.ErrorStr &= "  Error: " & dbErrorMsg & " Result ID: " & iResult.ToString & " :Details:" & ex.ToString
            ' Failures that raise an exception reach the caller as a thrown exception rather than
            ' a False return, with ErrorStr already filled in.
            Throw LANVOVEXError(ex, "CreateATMOnlineTransThroughSP", g_modName, True)
        Finally
            ' Runs after a normal return, a zero-ID rollback or a rethrow alike, disposing
            ' whichever command was created.
            If cmSP IsNot Nothing Then cmSP.Dispose()
            If cmOracleSP IsNot Nothing Then cmOracleSP.Dispose()
            cmSP = Nothing
            cmOracleSP = Nothing
        End Try

        ' True only when the procedure returned a non-zero auto ID; False means the transaction
        ' has already been rolled back and must not be committed.
        Return bolResult
    End Function

#End Region

End Class
