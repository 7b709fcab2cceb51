' Builds one stored-procedure call that adds a daily transaction row, picking by DBType between an
' OracleCommand with OracleClient parameter types and "p_" names, and a generic DbCommand whose
' "@" parameters come from GetDBParameter. Both branches read the same fields of a dTransactions
' object in the same order, run the command once, then read the entry number, scroll ID, batch
' number, error text and return indicator back from output parameters. The two branches differ in
' how they send absent values: the Oracle branch mostly sends 0 or "", and the generic branch
' mostly sends DBNull. Option Strict Off lets the Object values of output parameters be assigned
' straight to Long, Integer and String variables, and lets the OracleCommand take the result of
' CreateCommand without a cast.
Option Strict Off
Option Explicit On
Imports system.data
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Partial Public Class dDailytransactions
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
#Region " Stored Procedure Implementation "
    ''' <summary>
    ''' Inserts one daily transaction through vstlProc_DailyTransInsert on the caller's
    ''' connection and transaction. It then copies the new entry number into pobjDB.dlyAuto, and the
    ''' returned scroll and batch numbers into .dlyScrollID and .dlyTDBatchNo. It never commits,
    ''' rolls back or closes anything, because cnSP and objBeginTrnObj belong to the caller.
    ''' Whenever it returns, it returns True. Any failure leaves as the exception built by
    ''' LANVOVEXError.
    ''' </summary>
    Private Function Proc_InsertDailyTrans_SP(ByRef pobjDB As dTransactions, ByRef cnSP As common.DbConnection, ByRef objBeginTrnObj As common.DbTransaction) As Boolean
        ' sErrMsg and return_value start as "" and 0, and the generic branch passes them in as the
        ' initial values of its output parameters. pAuto holds the new entry number locally, so
        ' the object is only updated after the return indicator has been checked.
        Dim sErrMsg As String = "", return_value As Integer, pAuto As Long
        ' Both command variables are declared outside the Try, so the Finally block can clear them
        ' whichever branch ran or failed.
        Dim cmdDailyTransSP As common.DbCommand, oraCmdDailyTransSP As OracleClient.OracleCommand = Nothing
        Try
            ' Only the Oracle value of DBType takes this branch; every other database type uses
            ' the generic DbCommand branch below. Parameter names differ between the two ("p_"
            ' here, "@" there), so a new parameter must be added to both branches.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                With pobjDB
                    ' CreateCommand returns a DbCommand, and the assignment to an OracleCommand is
                    ' a late narrowing conversion. It succeeds only if cnSP is an Oracle
                    ' connection; otherwise the InvalidCastException lands in the Catch below.
                    oraCmdDailyTransSP = cnSP.CreateCommand
                    ' Setting the caller's transaction on the command keeps this insert in the
                    ' same unit of work that the caller later commits or rolls back.
                    oraCmdDailyTransSP.Transaction = objBeginTrnObj
                    oraCmdDailyTransSP.CommandType = CommandType.StoredProcedure
                    oraCmdDailyTransSP.CommandText = "vstlProc_DailyTransInsert"
                    oraCmdDailyTransSP.Parameters.Add("p_pCheckSum", OracleClient.OracleType.VarChar).Value = cstKeyGenID
                    ' p_Auto is output only and gets no input value; its result is read after
                    ' ExecuteNonQuery.
                    oraCmdDailyTransSP.Parameters.Add("p_Auto", OracleClient.OracleType.Number).Direction = ParameterDirection.Output
                    oraCmdDailyTransSP.Parameters.Add("p_TrnDate", OracleClient.OracleType.DateTime).Value = .dlyTrnDate
                    oraCmdDailyTransSP.Parameters.Add("p_BranchCode", OracleClient.OracleType.Int16).Value = .dlyBranchCode
                    oraCmdDailyTransSP.Parameters.Add("p_Acno", OracleClient.OracleType.Number).Value = .dlyAcno
                    oraCmdDailyTransSP.Parameters.Add("p_DepositNumber", OracleClient.OracleType.Int16).Value = .dlyDepositNumber
                    oraCmdDailyTransSP.Parameters.Add("p_Status", OracleClient.OracleType.Int16).Value = .dlyStatus
                    oraCmdDailyTransSP.Parameters.Add("p_Type", OracleClient.OracleType.Int16).Value = .dlyTrnType
                    oraCmdDailyTransSP.Parameters.Add("p_CrDr", OracleClient.OracleType.Int16).Value = .dlyCrDr
                    oraCmdDailyTransSP.Parameters.Add("p_Amount", OracleClient.OracleType.Number).Value = .dlyTrnAmount
                    ' Working balance is always sent as the constant 0 here and in the generic
                    ' branch. Nothing is taken from the object for it.
                    oraCmdDailyTransSP.Parameters.Add("p_WorkingBalance", OracleClient.OracleType.Int16).Value = 0
                    ' Appending "" turns a Nothing string into an empty string, so the parameter
                    ' never carries Nothing. The same pattern is used for every text field in this
                    ' branch.
                    oraCmdDailyTransSP.Parameters.Add("p_Particulars", OracleClient.OracleType.VarChar).Value = .dlyParticulars & ""
                    ' The account type is not read from the object. It is computed by gAccountType
                    ' from the account number, and both branches do this.
                    oraCmdDailyTransSP.Parameters.Add("p_AcType", OracleClient.OracleType.Int16).Value = gAccountType(.dlyAcno)
                    oraCmdDailyTransSP.Parameters.Add("p_LedgerNumber", OracleClient.OracleType.Int16).Value = 0
                    ' The cheque number goes through unchanged even when it is 0, whereas the
                    ' generic branch turns 0 into DBNull.
                    oraCmdDailyTransSP.Parameters.Add("p_ChequeNumber", OracleClient.OracleType.Int32).Value = .dlyChequeNo
                    ' The cheque alpha is always an empty string in both branches.
                    oraCmdDailyTransSP.Parameters.Add("p_ChequeAlpha", OracleClient.OracleType.VarChar).Value = ""
                    oraCmdDailyTransSP.Parameters.Add("p_ChequeDate", OracleClient.OracleType.DateTime).Value = .dlyChequeDate
                    ' These indicators and the voucher number are sent as 0 here, while the
                    ' generic branch sends DBNull for the same four parameters.
                    oraCmdDailyTransSP.Parameters.Add("p_PassingIndicator", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_LoanAdjIndicator", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_FriTransIndicator", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_VoucherNumber", OracleClient.OracleType.Int32).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_VoucherTakenFrom", OracleClient.OracleType.Int16).Value = .dlyVoucherTakenFrom
                    oraCmdDailyTransSP.Parameters.Add("p_VoucherType", OracleClient.OracleType.Int16).Value = .dlyVoucherType
                    ' The scroll ID is input and output. The object's current value goes in, and
                    ' whatever the procedure leaves in it is copied back into .dlyScrollID after
                    ' execution.
                    oraCmdDailyTransSP.Parameters.Add("p_ScrollID", OracleClient.OracleType.Number).Value = .dlyScrollID
                    oraCmdDailyTransSP.Parameters("p_ScrollID").Direction = ParameterDirection.InputOutput
                    ' The token is sent untrimmed here, while the generic branch trims it.
                    oraCmdDailyTransSP.Parameters.Add("p_TokenID", OracleClient.OracleType.VarChar).Value = .TokenID & ""
                    oraCmdDailyTransSP.Parameters.Add("p_TDBatchNumber", OracleClient.OracleType.Int32).Value = .dlyTDBatchNo
                    ' Like the scroll ID, the batch number goes in from the object and comes back
                    ' out of the same parameter.
                    oraCmdDailyTransSP.Parameters("p_TDBatchNumber").Direction = ParameterDirection.InputOutput
                    oraCmdDailyTransSP.Parameters.Add("p_CashierAuto", OracleClient.OracleType.Int32).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_CashierOption", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_AdviceFlag", OracleClient.OracleType.Int16).Value = 0
                    ' Denomination flag is fixed at 1, the only nonzero constant among the flags,
                    ' and the same in both branches.
                    oraCmdDailyTransSP.Parameters.Add("p_DenominationFlag", OracleClient.OracleType.Int16).Value = 1
                    oraCmdDailyTransSP.Parameters.Add("p_SystemGenerated", OracleClient.OracleType.Int16).Value = .dlySystemGenerated
                    oraCmdDailyTransSP.Parameters.Add("p_CorrectionInd", OracleClient.OracleType.Int16).Value = 0
                    ' The correction time is stamped with Now here, but sent as DBNull in the
                    ' generic branch. Entry and authorisation times also use Now, each read
                    ' separately, so the three can differ slightly.
                    oraCmdDailyTransSP.Parameters.Add("p_CorrectionTime", OracleClient.OracleType.DateTime).Value = Now
                    oraCmdDailyTransSP.Parameters.Add("p_CorrectionOperator", OracleClient.OracleType.Int32).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_CorrectionAuthoriser", OracleClient.OracleType.Int32).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_CorrectionNode", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_ValueDate", OracleClient.OracleType.DateTime).Value = .dlyValueDate
                    oraCmdDailyTransSP.Parameters.Add("p_PrintedInPassBook", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_EntryTime", OracleClient.OracleType.DateTime).Value = Now
                    ' The entry node is sent as an Oracle Number here and as Int16 in the generic
                    ' branch.
                    oraCmdDailyTransSP.Parameters.Add("p_EntryNode", OracleClient.OracleType.Number).Value = .EntryNode
                    oraCmdDailyTransSP.Parameters.Add("p_AuthorisationTime", OracleClient.OracleType.DateTime).Value = Now
                    oraCmdDailyTransSP.Parameters.Add("p_AuthorisationNode", OracleClient.OracleType.Int16).Value = .dlyAuthoNode
                    oraCmdDailyTransSP.Parameters.Add("p_Operator", OracleClient.OracleType.Int32).Value = .dlyOperator
                    oraCmdDailyTransSP.Parameters.Add("p_Supervisor", OracleClient.OracleType.Int32).Value = .dlySupervisor
                    oraCmdDailyTransSP.Parameters.Add("p_Authorised", OracleClient.OracleType.Int16).Value = .dlyAuthorised
                    oraCmdDailyTransSP.Parameters.Add("p_ChannelID", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_ChannelSubID", OracleClient.OracleType.Int16).Value = 0
                    ' Appending "" turns a missing "stopalert" setting (Nothing) into "", and
                    ' Val("") is 0, so a missing or non-numeric setting takes the Else path. For
                    ' example, "1" and "1abc" both give 1 and send PrintAdvice.no, while "2" sends
                    ' 0.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        oraCmdDailyTransSP.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Int16).Value = PrintAdvice.no
                    Else
                        ' Without the setting, print advice is sent as 0 here but as DBNull in the
                        ' generic branch.
                        oraCmdDailyTransSP.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Int16).Value = 0
                    End If
                    ' The print voucher flag is typed Number here but Int16 in the generic branch.
                    oraCmdDailyTransSP.Parameters.Add("p_PrintVoucher", OracleClient.OracleType.Number).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_PrintReceipt", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_PrintImmediate", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_TransactionCode", OracleClient.OracleType.Int32).Value = .dlyTransactionCode
                    oraCmdDailyTransSP.Parameters.Add("p_RejectCode", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_ActualCharge", OracleClient.OracleType.Number).Value = .dlyActualChg
                    oraCmdDailyTransSP.Parameters.Add("p_OffLineInd", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_FundsTrf", OracleClient.OracleType.Int16).Value = .dlyFundsTrf
                    oraCmdDailyTransSP.Parameters.Add("p_DeleteFlag", OracleClient.OracleType.Int16).Value = 0
                    oraCmdDailyTransSP.Parameters.Add("p_CurrencyCode", OracleClient.OracleType.VarChar).Value = .dlyCurrencyCode & ""
                    oraCmdDailyTransSP.Parameters.Add("p_CurrencyRate", OracleClient.OracleType.Number).Value = .dlyCurrencyRate
                    oraCmdDailyTransSP.Parameters.Add("p_CurrencyAmount", OracleClient.OracleType.Number).Value = .dlyCurrencyAmt
                    oraCmdDailyTransSP.Parameters.Add("p_TrnProcessType", OracleClient.OracleType.Int16).Value = .dlyTrnProcessType
                    oraCmdDailyTransSP.Parameters.Add("p_Commission", OracleClient.OracleType.Number).Value = .dlyCommission
                    oraCmdDailyTransSP.Parameters.Add("p_SubTrfCode", OracleClient.OracleType.VarChar).Value = .dlySubTrfCode & ""
                    oraCmdDailyTransSP.Parameters.Add("p_RemmiterName", OracleClient.OracleType.VarChar).Value = .dlyRemmiterName & ""
                    oraCmdDailyTransSP.Parameters.Add("p_Beneficiary", OracleClient.OracleType.VarChar).Value = .dlyBeneficiary & ""
                    oraCmdDailyTransSP.Parameters.Add("p_PtrParticulars", OracleClient.OracleType.VarChar).Value = .dlyPtrParticulars & ""
                    oraCmdDailyTransSP.Parameters.Add("p_PtrRefNo", OracleClient.OracleType.Int32).Value = .dlyPtrRefNo
                    oraCmdDailyTransSP.Parameters.Add("p_PtrRemAdd1", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd1 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_PtrRemAdd2", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd2 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_PtrRemAdd3", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd3 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_RemCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyRemCellPhoneNo & ""
                    oraCmdDailyTransSP.Parameters.Add("p_RemOccupation", OracleClient.OracleType.VarChar).Value = .dlyRemOccupation & ""
                    oraCmdDailyTransSP.Parameters.Add("p_RemIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyRemIdentityNo & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfAdd1", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd1 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfAdd2", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd2 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfAdd3", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd3 & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyBenfCellPhoneNo & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfOccupation", OracleClient.OracleType.VarChar).Value = .dlyBenfOccupation & ""
                    oraCmdDailyTransSP.Parameters.Add("p_BenfIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyBenfIdentityNo & ""
                    ' An output VarChar needs a size so the provider can hold the returned text,
                    ' and 200 characters is the limit for the message that may end up in the
                    ' exception.
                    oraCmdDailyTransSP.Parameters.Add("p_poutErrMsg", OracleClient.OracleType.VarChar, 200).Direction = ParameterDirection.Output
                    ' The return indicator is output only here, but input-output in the generic
                    ' branch.
                    oraCmdDailyTransSP.Parameters.Add("p_poutReturnInd", OracleClient.OracleType.Int16).Direction = ParameterDirection.Output
                    ' The procedure runs once. The output values below are only available after
                    ' this call returns.
                    oraCmdDailyTransSP.ExecuteNonQuery()
                    ' The Object value is converted to Long by late binding. A DBNull here would
                    ' fail the conversion and go to the Catch.
                    pAuto = oraCmdDailyTransSP.Parameters("p_Auto").Value
                    ' The scroll ID and batch number are written to the object at once, before the
                    ' return indicator is checked. So even a call that then throws may already
                    ' have changed these two fields on the caller's object.
                    .dlyScrollID = oraCmdDailyTransSP.Parameters("p_ScrollID").Value
                    .dlyTDBatchNo = oraCmdDailyTransSP.Parameters("p_TDBatchNumber").Value
                    ' The error text and return indicator are only kept in locals; they are acted
                    ' on after the branches join.
                    sErrMsg = oraCmdDailyTransSP.Parameters("p_poutErrMsg").Value
                    return_value = oraCmdDailyTransSP.Parameters("p_poutReturnInd").Value
                End With
            Else
                ' The generic branch uses the same procedure name and parameter order as the
                ' Oracle branch. Each parameter is built by GetDBParameter from the command, an
                ' "@" name, a DbType, a value and a direction.
                With pobjDB
                    cmdDailyTransSP = cnSP.CreateCommand
                    cmdDailyTransSP.Transaction = objBeginTrnObj
                    cmdDailyTransSP.CommandType = CommandType.StoredProcedure
                    cmdDailyTransSP.CommandText = "vstlProc_DailyTransInsert"
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, ParameterDirection.Input))
                    ' pAuto (still 0) is given as the initial value of the output parameter; the
                    ' real number is read back after execution.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Auto", System.Data.DbType.Int32, pAuto, ParameterDirection.Output))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, ParameterDirection.Input))
                    ' The account number is sent as Int64, matching pAuto's Long width rather than
                    ' the Int32 used for @Auto.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Acno", System.Data.DbType.Int64, .dlyAcno, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Status", System.Data.DbType.Int16, .dlyStatus, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Type", System.Data.DbType.Int16, .dlyTrnType, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@WorkingBalance", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    ' Unlike the Oracle branch, the particulars are passed without appending "",
                    ' so the object's value goes in as it stands.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Particulars", System.Data.DbType.String, .dlyParticulars, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@LedgerNumber", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    ' A cheque number of 0 becomes DBNull, and any other number goes through. For
                    ' example, 0 sends NULL and 123456 sends 123456. IIf returns Object, so both
                    ' outcomes fit the same argument.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ChequeAlpha", System.Data.DbType.String, "", ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, ParameterDirection.Input))
                    ' Where the Oracle branch sends 0, these indicators and the voucher number are
                    ' sent as DBNull.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PassingIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@LoanAdjIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@FriTransIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@VoucherNumber", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, ParameterDirection.Input))
                    ' The scroll ID is Int32 here and input-output, read back into .dlyScrollID
                    ' after execution.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, ParameterDirection.InputOutput))
                    ' The token is trimmed after appending "", so a Nothing token becomes "" and
                    ' surrounding spaces are dropped.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), ParameterDirection.Input))
                    ' The batch number round-trips through the procedure like the scroll ID.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, ParameterDirection.InputOutput))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CashierAuto", System.Data.DbType.Int32, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CashierOption", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@AdviceFlag", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@DenominationFlag", System.Data.DbType.Int16, 1, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, ParameterDirection.Input))
                    ' All five correction fields are DBNull here, where the Oracle branch sends 0
                    ' and the current time.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CorrectionInd", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CorrectionTime", System.Data.DbType.DateTime, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CorrectionOperator", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CorrectionAuthoriser", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CorrectionNode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintedInPassBook", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@EntryTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                    ' The entry node is narrowed to Int16 here, while the Oracle branch uses
                    ' Number.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@EntryNode", System.Data.DbType.Int16, .EntryNode, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@AuthorisationTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Operator", System.Data.DbType.Int32, .dlyOperator, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Supervisor", System.Data.DbType.Int32, .dlySupervisor, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ChannelID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ChannelSubID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    ' This is the same "stopalert" rule as the Oracle branch: only a value whose
                    ' Val is 1 sends PrintAdvice.no.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintAdvice", System.Data.DbType.Int16, PrintAdvice.no, ParameterDirection.Input))
                    Else
                        ' Without the setting, print advice is DBNull here rather than the 0 the
                        ' Oracle branch sends.
                        cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintAdvice", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    End If
                    ' The print voucher, reject code and delete flag are DBNull here but 0 in the
                    ' Oracle branch.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintVoucher", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintReceipt", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PrintImmediate", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@RejectCode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@OffLineInd", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@DeleteFlag", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                    ' The currency code is passed as it stands, without the "" append used in the
                    ' Oracle branch.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Commission", System.Data.DbType.Decimal, .dlyCommission, ParameterDirection.Input))
                    ' Each optional text field becomes DBNull when empty. In VB a Nothing string
                    ' also compares equal to "", so both cases send NULL. For example, a remitter
                    ' name of "" sends NULL, while the Oracle branch would send "".
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), ParameterDirection.Input))
                    ' A reference number of 0 is sent as DBNull, following the same rule as the
                    ' cheque number.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), ParameterDirection.Input))
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), ParameterDirection.Input))
                    ' The error message parameter starts with sErrMsg's empty value and is read
                    ' back after execution.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@poutErrMsg", System.Data.DbType.String, sErrMsg, ParameterDirection.Output))
                    ' The return indicator is input-output here, starting at 0, while the Oracle
                    ' branch makes it output only.
                    cmdDailyTransSP.Parameters.Add(GetDBParameter(cmdDailyTransSP, "@poutReturnInd", System.Data.DbType.Int16, return_value, ParameterDirection.InputOutput))
                    ' The single execution is followed by reading every output and input-output
                    ' value back by name.
                    cmdDailyTransSP.ExecuteNonQuery()
                    ' As in the Oracle branch, the entry number stays local until the return check
                    ' passes, but the scroll ID and batch number go onto the object straight away.
                    pAuto = cmdDailyTransSP.Parameters("@Auto").Value
                    .dlyScrollID = cmdDailyTransSP.Parameters("@ScrollID").Value
                    .dlyTDBatchNo = cmdDailyTransSP.Parameters("@TDBatchNumber").Value
                    sErrMsg = cmdDailyTransSP.Parameters("@poutErrMsg").Value
                    return_value = cmdDailyTransSP.Parameters("@poutReturnInd").Value
                End With
            End If
            ' A nonzero indicator means the procedure reported failure even though it raised no
            ' database error. The procedure's own message becomes a plain Exception, which the
            ' Catch below then passes through LANVOVEXError. For example, an indicator of 1 with
            ' text "X" ends as the wrapped form of Exception("X").
            If return_value <> 0 Then
                Throw New Exception(sErrMsg)
            End If
            ' The new entry number reaches the object only on this path, after the indicator
            ' proved to be 0.
            pobjDB.dlyAuto = pAuto
            ' Assigning to the function name sets the return value; there is no path that returns
            ' False.
            Proc_InsertDailyTrans_SP = True
        Catch ex As Exception
            ' Every exception, including the one thrown for a nonzero indicator and any cast
            ' failure from output values, is handed to LANVOVEXError with the method name and
            ' g_modName, and what it returns is thrown.
            Throw LANVOVEXError(ex, "Proc_InsertDailyTrans_SP", g_modName, True)
        Finally
            ' Both command references are cleared whichever branch ran. The connection and
            ' transaction are untouched here.
            cmdDailyTransSP = Nothing
            oraCmdDailyTransSP = Nothing
        End Try
    End Function
#End Region
End Class
