' Writes one daily banking transaction through the lanvovexProc_DailyTransInsertNew stored
' procedure, as part of the dDailytransactions data class that builds on DataCommon. Its single
' private function takes a dTransactions object, an open connection and a transaction from its
' caller. It picks one of two parameter-building paths by DBType: one uses the Oracle client types
' directly, the other builds provider-neutral parameters through GetDBParameter. Both paths send
' the same fields in the same order and then read the generated id, scroll id and batch number
' back into the dTransactions object. Any failure is rethrown through LANVOVEXError rather than
' reported by the Boolean result.
Imports Solroza.Banking.CBS.CBSF
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Databese operations for Transaction"

    'Inserting a Record
    Private Function Proc_InsertOfflineTrans_SP(ByRef pobjDB As dTransactions, ByRef cnSP As System.Data.Common.DbConnection, ByRef objBeginTrnObj As System.Data.Common.DbTransaction) As Boolean
        ' Inserts one daily transaction row through lanvovexProc_DailyTransInsertNew inside the
        ' caller's transaction. It then copies the generated id, scroll id and batch number back
        ' onto pobjDB. The caller owns the connection and transaction: this method never opens,
        ' commits or rolls back either. Only one of the two command variables is used per call,
        ' chosen by DBType.
        Dim cmdDailySP As System.Data.Common.DbCommand = Nothing
        ' Declared as the Oracle client command type so the OracleType overloads of Parameters.Add
        ' are available. The implicit conversion from cnSP.CreateCommand only succeeds when cnSP
        ' really is an Oracle client connection, so the DBType setting and the connection passed
        ' in must agree.
        Dim cnDailySP As OracleClient.OracleCommand = Nothing
        ' Holds the id returned by the procedure. It stays 0 until ExecuteNonQuery fills the
        ' output parameter, and that 0 is also the placeholder value sent with the non-Oracle
        ' @Auto output parameter.
        Dim lngRecordGenID As Long
        ' These two receive the procedure's return indicator and error text after execution. The
        ' non-Oracle branch also sends their starting values, 0 and an empty string, as the
        ' initial parameter values.
        Dim p_poutReturnInd As Integer
        Dim p_poutErrMsg As String = ""
        Try
            ' DBType decides the whole parameter style. Oracle gets p_-prefixed names with
            ' OracleType types, and sends 0 or the current time where the other branch sends
            ' DBNull. Every other database gets @-prefixed names built through GetDBParameter.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                With pobjDB
                    cnDailySP = cnSP.CreateCommand
                    ' Binding the command to objBeginTrnObj makes the insert commit or roll back
                    ' together with whatever else the caller does in that transaction.
                    cnDailySP.Transaction = objBeginTrnObj
                    cnDailySP.CommandType = CommandType.StoredProcedure
                    cnDailySP.CommandText = "lanvovexProc_DailyTransInsertNew"
                    ' cstKeyGenID is passed unchanged as the checksum argument, and its value is
                    ' set outside this method.
                    cnDailySP.Parameters.Add("p_pCheckSum", OracleClient.OracleType.VarChar).Value = cstKeyGenID
                    ' p_Auto carries no input value. The procedure fills it with the generated
                    ' record id, which is read back after execution and finally stored in dlyAuto.
                    cnDailySP.Parameters.Add("p_Auto", OracleClient.OracleType.Number).Direction = ParameterDirection.Output
                    cnDailySP.Parameters.Add("p_TrnDate", OracleClient.OracleType.DateTime).Value = .dlyTrnDate
                    cnDailySP.Parameters.Add("p_BranchCode", OracleClient.OracleType.Number).Value = .dlyBranchCode
                    cnDailySP.Parameters.Add("p_Acno", OracleClient.OracleType.Number).Value = .dlyAcno
                    cnDailySP.Parameters.Add("p_DepositNumber", OracleClient.OracleType.Number).Value = .dlyDepositNumber
                    cnDailySP.Parameters.Add("p_Status", OracleClient.OracleType.Number).Value = .dlyStatus
                    cnDailySP.Parameters.Add("p_Type", OracleClient.OracleType.Number).Value = .dlyTrnType
                    cnDailySP.Parameters.Add("p_CrDr", OracleClient.OracleType.Number).Value = .dlyCrDr
                    cnDailySP.Parameters.Add("p_Amount", OracleClient.OracleType.Number).Value = .dlyTrnAmount
                    ' Working balance and ledger number are fixed at 0 in both branches, whatever
                    ' pobjDB holds.
                    cnDailySP.Parameters.Add("p_WorkingBalance", OracleClient.OracleType.Number).Value = 0
                    ' Appending an empty string turns a Nothing string into "", so none of the
                    ' VarChar values taken from pobjDB in this branch is a null reference.
                    cnDailySP.Parameters.Add("p_Particulars", OracleClient.OracleType.VarChar).Value = .dlyParticulars & ""
                    ' The account type is not read from pobjDB but looked up from the account
                    ' number through gAccountType, in both branches.
                    cnDailySP.Parameters.Add("p_AcType", OracleClient.OracleType.Number).Value = gAccountType(.dlyAcno)
                    cnDailySP.Parameters.Add("p_LedgerNumber", OracleClient.OracleType.Number).Value = 0
                    ' This branch passes the cheque number as it is, including 0, while the other
                    ' branch turns 0 into DBNull.
                    cnDailySP.Parameters.Add("p_ChequeNumber", OracleClient.OracleType.Number).Value = .dlyChequeNo
                    cnDailySP.Parameters.Add("p_ChequeAlpha", OracleClient.OracleType.VarChar).Value = ""
                    cnDailySP.Parameters.Add("p_ChequeDate", OracleClient.OracleType.DateTime).Value = .dlyChequeDate
                    cnDailySP.Parameters.Add("p_PassingIndicator", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_LoanAdjIndicator", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_FriTransIndicator", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_VoucherNumber", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_VoucherTakenFrom", OracleClient.OracleType.Number).Value = .dlyVoucherTakenFrom
                    cnDailySP.Parameters.Add("p_VoucherType", OracleClient.OracleType.Number).Value = .dlyVoucherType
                    ' The scroll id is InputOutput. The caller's current dlyScrollID goes in, and
                    ' whatever the procedure returns replaces it on pobjDB after execution. The
                    ' direction must be set before ExecuteNonQuery for the value to come back.
                    cnDailySP.Parameters.Add("p_ScrollID", OracleClient.OracleType.Number).Value = .dlyScrollID
                    cnDailySP.Parameters("p_ScrollID").Direction = ParameterDirection.InputOutput
                    cnDailySP.Parameters.Add("p_TokenID", OracleClient.OracleType.VarChar).Value = .TokenID & ""
                    ' The TD batch number gets the same in-and-out handling and is written back to
                    ' dlyTDBatchNo.
                    cnDailySP.Parameters.Add("p_TDBatchNumber", OracleClient.OracleType.Number).Value = .dlyTDBatchNo
                    cnDailySP.Parameters("p_TDBatchNumber").Direction = ParameterDirection.InputOutput
                    cnDailySP.Parameters.Add("p_CashierAuto", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_CashierOption", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_AdviceFlag", OracleClient.OracleType.Number).Value = 0
                    ' Among the indicators that never depend on pobjDB or configuration, this is
                    ' the only one set to 1. The same holds in the other branch.
                    cnDailySP.Parameters.Add("p_DenominationFlag", OracleClient.OracleType.Number).Value = 1
                    cnDailySP.Parameters.Add("p_SystemGenerated", OracleClient.OracleType.Number).Value = .dlySystemGenerated
                    cnDailySP.Parameters.Add("p_CorrectionInd", OracleClient.OracleType.Number).Value = 0
                    ' The correction fields are sent as 0, but CorrectionTime gets Now in this
                    ' branch. The non-Oracle branch sends DBNull for all five correction fields.
                    cnDailySP.Parameters.Add("p_CorrectionTime", OracleClient.OracleType.DateTime).Value = Now
                    cnDailySP.Parameters.Add("p_CorrectionOperator", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_CorrectionAuthoriser", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_CorrectionNode", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_ValueDate", OracleClient.OracleType.DateTime).Value = .dlyValueDate
                    cnDailySP.Parameters.Add("p_PrintedInPassBook", OracleClient.OracleType.Number).Value = 0
                    ' EntryTime and AuthorisationTime each call Now separately on the
                    ' application's clock. The two stamps can therefore differ by a few ticks, and
                    ' neither comes from the database clock.
                    cnDailySP.Parameters.Add("p_EntryTime", OracleClient.OracleType.DateTime).Value = Now
                    cnDailySP.Parameters.Add("p_EntryNode", OracleClient.OracleType.Number).Value = .EntryNode
                    cnDailySP.Parameters.Add("p_AuthorisationTime", OracleClient.OracleType.DateTime).Value = Now
                    cnDailySP.Parameters.Add("p_AuthorisationNode", OracleClient.OracleType.Number).Value = .dlyAuthoNode
                    cnDailySP.Parameters.Add("p_Operator", OracleClient.OracleType.Number).Value = .dlyOperator
                    cnDailySP.Parameters.Add("p_Supervisor", OracleClient.OracleType.Number).Value = .dlySupervisor
                    cnDailySP.Parameters.Add("p_Authorised", OracleClient.OracleType.Number).Value = .dlyAuthorised
                    cnDailySP.Parameters.Add("p_ChannelID", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_ChannelSubID", OracleClient.OracleType.Number).Value = 0
                    ' The stopalert setting is read on every call. A missing key gives Nothing,
                    ' the & "" makes it an empty string and Val of that is 0. So "1" selects
                    ' PrintAdvice 2, while a missing key, "0" or "yes" all give 0 here.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cnDailySP.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Number).Value = 2
                    Else
                        cnDailySP.Parameters.Add("p_PrintAdvice", OracleClient.OracleType.Number).Value = 0
                    End If

                    cnDailySP.Parameters.Add("p_PrintVoucher", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_PrintReceipt", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_PrintImmediate", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_TransactionCode", OracleClient.OracleType.Number).Value = .dlyTransactionCode
                    cnDailySP.Parameters.Add("p_RejectCode", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_ActualCharge", OracleClient.OracleType.Number).Value = .dlyActualChg
                    ' OffLineInd is a constant 0 in both branches, so pobjDB has no say in it.
                    cnDailySP.Parameters.Add("p_OffLineInd", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_FundsTrf", OracleClient.OracleType.Number).Value = .dlyFundsTrf
                    cnDailySP.Parameters.Add("p_DeleteFlag", OracleClient.OracleType.Number).Value = 0
                    cnDailySP.Parameters.Add("p_CurrencyCode", OracleClient.OracleType.VarChar).Value = .dlyCurrencyCode & ""
                    cnDailySP.Parameters.Add("p_CurrencyRate", OracleClient.OracleType.Number).Value = .dlyCurrencyRate
                    cnDailySP.Parameters.Add("p_CurrencyAmount", OracleClient.OracleType.Number).Value = .dlyCurrencyAmt
                    cnDailySP.Parameters.Add("p_TrnProcessType", OracleClient.OracleType.Number).Value = .dlyTrnProcessType
                    cnDailySP.Parameters.Add("p_Commission", OracleClient.OracleType.Number).Value = .dlyCommission
                    cnDailySP.Parameters.Add("p_SubTrfCode", OracleClient.OracleType.VarChar).Value = .dlySubTrfCode & ""
                    cnDailySP.Parameters.Add("p_RemmiterName", OracleClient.OracleType.VarChar).Value = .dlyRemmiterName & ""
                    cnDailySP.Parameters.Add("p_Beneficiary", OracleClient.OracleType.VarChar).Value = .dlyBeneficiary & ""
                    cnDailySP.Parameters.Add("p_PtrParticulars", OracleClient.OracleType.VarChar).Value = .dlyPtrParticulars & ""
                    cnDailySP.Parameters.Add("p_PtrRefNo", OracleClient.OracleType.Number).Value = .dlyPtrRefNo
                    cnDailySP.Parameters.Add("p_PtrRemAdd1", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd1 & ""
                    cnDailySP.Parameters.Add("p_PtrRemAdd2", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd2 & ""
                    cnDailySP.Parameters.Add("p_PtrRemAdd3", OracleClient.OracleType.VarChar).Value = .dlyPtrRemAdd3 & ""
                    cnDailySP.Parameters.Add("p_RemCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyRemCellPhoneNo & ""
                    cnDailySP.Parameters.Add("p_RemOccupation", OracleClient.OracleType.VarChar).Value = .dlyRemOccupation & ""
                    cnDailySP.Parameters.Add("p_RemIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyRemIdentityNo & ""
                    cnDailySP.Parameters.Add("p_BenfAdd1", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd1 & ""
                    cnDailySP.Parameters.Add("p_BenfAdd2", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd2 & ""
                    cnDailySP.Parameters.Add("p_BenfAdd3", OracleClient.OracleType.VarChar).Value = .dlyBenfAdd3 & ""
                    cnDailySP.Parameters.Add("p_BenfCellPhoneNo", OracleClient.OracleType.VarChar).Value = .dlyBenfCellPhoneNo & ""
                    cnDailySP.Parameters.Add("p_BenfOccupation", OracleClient.OracleType.VarChar).Value = .dlyBenfOccupation & ""
                    cnDailySP.Parameters.Add("p_BenfIdentityNo", OracleClient.OracleType.VarChar).Value = .dlyBenfIdentityNo & ""
                    ' An output VarChar parameter needs an explicit size so the provider can hold
                    ' the returned text. Here that size is 200, so a longer message cannot come
                    ' back in full.
                    cnDailySP.Parameters.Add("p_poutErrMsg", OracleClient.OracleType.VarChar, 200).Direction = ParameterDirection.Output
                    cnDailySP.Parameters.Add("p_poutReturnInd", OracleClient.OracleType.Number).Direction = ParameterDirection.Output
                    ' The insert runs inside the caller's transaction. If a later read-back fails,
                    ' the row is already written within that transaction, and only the caller's
                    ' rollback removes it.
                    cnDailySP.ExecuteNonQuery()
                    ' Output values are converted implicitly into Long and into the pobjDB fields.
                    ' A DBNull coming back would fail that conversion and reach the Catch block as
                    ' a wrapped exception.
                    lngRecordGenID = cnDailySP.Parameters("p_Auto").Value
                    .dlyScrollID = cnDailySP.Parameters("p_ScrollID").Value
                    .dlyTDBatchNo = cnDailySP.Parameters("p_TDBatchNumber").Value
                    p_poutErrMsg = cnDailySP.Parameters("p_poutErrMsg").Value
                    p_poutReturnInd = cnDailySP.Parameters("p_poutReturnInd").Value
                End With
            Else
                With pobjDB
                    cmdDailySP = cnSP.CreateCommand
                    cmdDailySP.Transaction = objBeginTrnObj
                    cmdDailySP.CommandType = CommandType.StoredProcedure
                    cmdDailySP.CommandText = "lanvovexProc_DailyTransInsertNew"
                    ' From here each parameter is built through GetDBParameter with an explicit
                    ' DbType, for example Int16 for the branch code, Int64 for the account number
                    ' and Decimal for amounts.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, ParameterDirection.Input))
                    ' @Auto is declared Int32 although lngRecordGenID is a Long. The value read
                    ' back is widened into it after execution.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Auto", System.Data.DbType.Int32, lngRecordGenID, ParameterDirection.Output))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Acno", System.Data.DbType.Int64, .dlyAcno, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Status", System.Data.DbType.Int16, .dlyStatus, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Type", System.Data.DbType.Int16, .dlyTrnType, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@WorkingBalance", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    ' Unlike the optional text fields further down, Particulars is passed as it
                    ' is, without turning an empty string into DBNull.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Particulars", System.Data.DbType.String, .dlyParticulars, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@LedgerNumber", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    ' A cheque number of 0 is sent as DBNull. For example, dlyChequeNo 0 gives
                    ' NULL, while 104523 passes through unchanged. IIf evaluates both arms, which
                    ' does no harm here because neither has side effects.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ChequeAlpha", System.Data.DbType.String, "", ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, ParameterDirection.Input))
                    ' Where the Oracle branch sends 0, this branch sends DBNull for
                    ' PassingIndicator, LoanAdjIndicator, FriTransIndicator and VoucherNumber.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PassingIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@LoanAdjIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@FriTransIndicator", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@VoucherNumber", System.Data.DbType.Int32, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, ParameterDirection.InputOutput))
                    ' Only this branch trims TokenID, so leading or trailing spaces reach the
                    ' Oracle procedure but not this one.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, ParameterDirection.InputOutput))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CashierAuto", System.Data.DbType.Int32, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CashierOption", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@AdviceFlag", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@DenominationFlag", System.Data.DbType.Int16, 1, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, ParameterDirection.Input))
                    ' All five correction fields, CorrectionTime included, go in as DBNull here.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CorrectionInd", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CorrectionTime", System.Data.DbType.DateTime, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CorrectionOperator", System.Data.DbType.Int32, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CorrectionAuthoriser", System.Data.DbType.Int32, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CorrectionNode", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintedInPassBook", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@EntryTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@EntryNode", System.Data.DbType.Int16, .EntryNode, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@AuthorisationTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Operator", System.Data.DbType.Int32, .dlyOperator, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Supervisor", System.Data.DbType.Int32, .dlySupervisor, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, ParameterDirection.Input))
                    ' ChannelID and ChannelSubID are null here but 0 in the Oracle branch.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ChannelID", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ChannelSubID", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))

                    ' This is the same stopalert test as in the Oracle branch, but the fallback is
                    ' DBNull instead of 0. A missing or non-1 setting therefore leaves PrintAdvice
                    ' null.
                    If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintAdvice", System.Data.DbType.Int16, 2, ParameterDirection.Input))
                    Else
                        cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintAdvice", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    End If

                    ' PrintVoucher, RejectCode and DeleteFlag are null in this branch.
                    ' PrintReceipt, PrintImmediate and PrintedInPassBook keep 0, as in the Oracle
                    ' branch.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintVoucher", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintReceipt", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PrintImmediate", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@RejectCode", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@OffLineInd", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@DeleteFlag", System.Data.DbType.Int16, System.DBNull.Value, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Commission", System.Data.DbType.Decimal, .dlyCommission, ParameterDirection.Input))
                    ' From here each optional text field turns an empty string into DBNull, so a
                    ' blank dlyBeneficiary stores NULL rather than "". In Visual Basic a Nothing
                    ' string also compares equal to "", so an unset field becomes DBNull too.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), ParameterDirection.Input))
                    ' The reference number follows the same rule, with 0 as its empty value.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), ParameterDirection.Input))
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@poutErrMsg", System.Data.DbType.String, p_poutErrMsg, ParameterDirection.Output))
                    ' The return indicator is InputOutput in this branch and sends the starting 0
                    ' in, whereas the Oracle branch declares it Output only.
                    cmdDailySP.Parameters.Add(GetDBParameter(cmdDailySP, "@poutReturnInd", System.Data.DbType.Int16, p_poutReturnInd, ParameterDirection.InputOutput))
                    ' The output values are valid only after this single execution returns. They
                    ' are read in the same order as in the Oracle branch.
                    cmdDailySP.ExecuteNonQuery()
                    lngRecordGenID = cmdDailySP.Parameters("@Auto").Value
                    .dlyScrollID = cmdDailySP.Parameters("@ScrollID").Value
                    .dlyTDBatchNo = cmdDailySP.Parameters("@TDBatchNumber").Value
                    p_poutErrMsg = cmdDailySP.Parameters("@poutErrMsg").Value
                    p_poutReturnInd = cmdDailySP.Parameters("@poutReturnInd").Value
                End With
            End If
            ' This assignment is shared by both branches and runs only after the procedure and
            ' every read-back have succeeded. On an exception dlyAuto keeps its old value, while
            ' dlyScrollID and dlyTDBatchNo may already be updated.
            pobjDB.dlyAuto = lngRecordGenID
            ' True is the only value this function returns. Every failure leaves through the Catch
            ' block as an exception, so callers must handle exceptions rather than test for False.
            Return True
        Catch Exc As Exception
            ' The wrapped exception carries this method's name and g_modName, and whatever
            ' LANVOVEXError returns is thrown.
            Throw (LANVOVEXError(Exc, "Proc_InsertOfflineTrans_SP", g_modName, True))
        Finally
            ' Disposing and clearing these variables releases only this method's commands. The connection and
            ' transaction stay with the caller.
            If cmdDailySP IsNot Nothing Then cmdDailySP.Dispose()
            ' The Nothing checks also cover a failure inside CreateCommand itself, when neither
            ' command exists yet.
            If cnDailySP IsNot Nothing Then cnDailySP.Dispose()
            cmdDailySP = Nothing
            cnDailySP = Nothing
        End Try
    End Function

#End Region

End Class
