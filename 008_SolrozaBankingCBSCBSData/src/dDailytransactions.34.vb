' Inserts one daily transaction record by calling the stored procedure
' lanvovexProc_DailyTransInsertNew inside a transaction the caller has already opened on the
' supplied connection. Most inputs come from the caller's transaction object. Depending on DBType,
' the method builds either an Oracle-specific command or a generic DbCommand through
' GetDBParameter; both send the same procedure the same fields, but with different parameter names
' and null conventions. After execution it copies the generated auto number, scroll ID and batch
' number back into that object. On a zero auto number or any exception it rolls back the caller's
' transaction; it never commits, so committing after a True result is left to the caller.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.OracleClient
Imports System.Data.Common
Imports System.Configuration

#End Region

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Methods"

    ''' <summary>
    ''' Returns True only when the procedure reports a non-zero auto number. A False return with no
    ''' exception means the procedure returned 0 and the transaction has already been rolled back.
    ''' An exception means rollback was attempted and the error was rethrown through LANVOVEXError.
    ''' pobjDB is updated in place (dlyAuto, dlyScrollID, dlyTDBatchNo, ErrorStr), and sLogMessage
    ''' is appended to ErrorStr only on failure paths.
    ''' </summary>
    Private Function CreateATMOfflineTransThroughSP(ByRef pobjDB As dTransactions, _
                                                    ByRef cnSP As DbConnection, _
                                                    ByRef objBeginTrnObj As DbTransaction, ByVal sLogMessage As String) As Boolean
        ' cmSP stays Nothing on the Oracle path and cmOrclSP stays Nothing on the other path; the
        ' Catch block relies on this to tell which command's output parameters to read.
        Dim cmSP As DbCommand
        Dim cmOrclSP As OracleCommand = Nothing
        ' The error code and message start as 0 and "" so the Catch block can still build its
        ' message when the procedure never ran.
        Dim iErrResultID As Integer
        Dim lAuto As Long
        Dim sErrString As String = ""
        ' The default result is False, so any exit before the auto number is checked reports
        ' failure.
        CreateATMOfflineTransThroughSP = False
        Try
            ' Both branches call the same procedure: the Oracle branch uses p_ prefixed names with
            ' OracleType, and the other uses @ prefixed names with DbType through GetDBParameter.
            If DBType = DataBaseTypeEnum.Oracle Then
                With pobjDB
                    cmOrclSP = CType(cnSP.CreateCommand, OracleCommand)
                    ' The command must be enlisted in the caller's transaction; otherwise the
                    ' insert would run outside it and the Rollback calls below would not undo it.
                    cmOrclSP.Transaction = CType(objBeginTrnObj, OracleTransaction)
                    cmOrclSP.CommandType = CommandType.StoredProcedure
                    cmOrclSP.CommandText = "lanvovexProc_DailyTransInsertNew"
                    ' Parameters are added in the same order as in the other branch, so keep the
                    ' two lists aligned when adding a field.
                    cmOrclSP.Parameters.Add("p_pCheckSum", OracleType.VarChar).Value = cstKeyGenID
                    ' This parameter is output only; the procedure supplies the generated auto
                    ' number, which is read back after execution and used as the success test.
                    cmOrclSP.Parameters.Add("p_Auto", OracleType.Number).Direction = ParameterDirection.Output
                    cmOrclSP.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = .dlyTrnDate
                    cmOrclSP.Parameters.Add("p_BranchCode", OracleType.Number).Value = .dlyBranchCode
                    cmOrclSP.Parameters.Add("p_Acno", OracleType.Number).Value = .dlyAcno
                    cmOrclSP.Parameters.Add("p_DepositNumber", OracleType.Number).Value = .dlyDepositNumber
                    cmOrclSP.Parameters.Add("p_Status", OracleType.Number).Value = .dlyStatus
                    cmOrclSP.Parameters.Add("p_Type", OracleType.Number).Value = .dlyTrnType
                    cmOrclSP.Parameters.Add("p_CrDr", OracleType.Number).Value = .dlyCrDr
                    cmOrclSP.Parameters.Add("p_Amount", OracleType.Number).Value = .dlyTrnAmount
                    ' Fields the procedure takes but this ATM offline path does not supply are
                    ' sent as fixed values; in this branch they are zeros where the other branch
                    ' often sends DBNull.
                    cmOrclSP.Parameters.Add("p_WorkingBalance", OracleType.Number).Value = 0
                    ' Concatenating with "" turns a Nothing string into an empty string, so no
                    ' text parameter in this branch is sent as null.
                    cmOrclSP.Parameters.Add("p_Particulars", OracleType.VarChar).Value = .dlyParticulars & ""
                    ' The account type is not taken from pobjDB but derived from the account
                    ' number by gAccountType.
                    cmOrclSP.Parameters.Add("p_AcType", OracleType.Number).Value = gAccountType(.dlyAcno)
                    cmOrclSP.Parameters.Add("p_LedgerNumber", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_ChequeNumber", OracleType.Number).Value = .dlyChequeNo
                    cmOrclSP.Parameters.Add("p_ChequeAlpha", OracleType.VarChar).Value = ""
                    cmOrclSP.Parameters.Add("p_ChequeDate", OracleType.DateTime).Value = .dlyChequeDate
                    cmOrclSP.Parameters.Add("p_PassingIndicator", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_LoanAdjIndicator", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_FriTransIndicator", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_VoucherNumber", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_VoucherTakenFrom", OracleType.Number).Value = .dlyVoucherTakenFrom
                    cmOrclSP.Parameters.Add("p_VoucherType", OracleType.Number).Value = .dlyVoucherType
                    cmOrclSP.Parameters.Add("p_ScrollID", OracleType.Number).Value = .dlyScrollID
                    ' ScrollID is sent in and may be changed by the procedure; the returned value
                    ' is written back to pobjDB.dlyScrollID after execution.
                    cmOrclSP.Parameters("p_ScrollID").Direction = ParameterDirection.InputOutput
                    cmOrclSP.Parameters.Add("p_TokenID", OracleType.VarChar).Value = .TokenID & ""
                    cmOrclSP.Parameters.Add("p_TDBatchNumber", OracleType.Number).Value = .dlyTDBatchNo
                    ' This uses the same in-out handling as ScrollID; the batch number the
                    ' procedure returns replaces pobjDB.dlyTDBatchNo.
                    cmOrclSP.Parameters("p_TDBatchNumber").Direction = ParameterDirection.InputOutput
                    cmOrclSP.Parameters.Add("p_CashierAuto", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_CashierOption", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_AdviceFlag", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_DenominationFlag", OracleType.Number).Value = 1
                    cmOrclSP.Parameters.Add("p_SystemGenerated", OracleType.Number).Value = .dlySystemGenerated
                    cmOrclSP.Parameters.Add("p_CorrectionInd", OracleType.Number).Value = 0
                    ' Oracle gets the current time for CorrectionTime, whereas the other branch
                    ' sends DBNull for it.
                    cmOrclSP.Parameters.Add("p_CorrectionTime", OracleType.DateTime).Value = Now
                    cmOrclSP.Parameters.Add("p_CorrectionOperator", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_CorrectionAuthoriser", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_CorrectionNode", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_ValueDate", OracleType.DateTime).Value = .dlyValueDate
                    cmOrclSP.Parameters.Add("p_PrintedInPassBook", OracleType.Number).Value = 0
                    ' EntryTime and AuthorisationTime each read Now separately, so the two stored
                    ' times can differ by a few milliseconds.
                    cmOrclSP.Parameters.Add("p_EntryTime", OracleType.DateTime).Value = Now
                    cmOrclSP.Parameters.Add("p_EntryNode", OracleType.Number).Value = .EntryNode
                    cmOrclSP.Parameters.Add("p_AuthorisationTime", OracleType.DateTime).Value = Now
                    cmOrclSP.Parameters.Add("p_AuthorisationNode", OracleType.Number).Value = .dlyAuthoNode
                    cmOrclSP.Parameters.Add("p_Operator", OracleType.Number).Value = .dlyOperator
                    cmOrclSP.Parameters.Add("p_Supervisor", OracleType.Number).Value = .dlySupervisor
                    cmOrclSP.Parameters.Add("p_Authorised", OracleType.Number).Value = .dlyAuthorised
                    cmOrclSP.Parameters.Add("p_ChannelID", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_ChannelSubID", OracleType.Number).Value = 0

                    ' A missing stopalert key gives Nothing & "" = "", and Val("") is 0, so the
                    ' else branch is the default; a setting of "1" makes PrintAdvice 2.
                    If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmOrclSP.Parameters.Add("p_PrintAdvice", OracleType.Number).Value = 2 'stops the alert msgs
                    Else
                        cmOrclSP.Parameters.Add("p_PrintAdvice", OracleType.Number).Value = 0
                    End If

                    cmOrclSP.Parameters.Add("p_PrintVoucher", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_PrintReceipt", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_PrintImmediate", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_TransactionCode", OracleType.Number).Value = .dlyTransactionCode
                    cmOrclSP.Parameters.Add("p_RejectCode", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_ActualCharge", OracleType.Number).Value = .dlyActualChg
                    cmOrclSP.Parameters.Add("p_OffLineInd", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_FundsTrf", OracleType.Number).Value = .dlyFundsTrf
                    cmOrclSP.Parameters.Add("p_DeleteFlag", OracleType.Number).Value = 0
                    cmOrclSP.Parameters.Add("p_CurrencyCode", OracleType.VarChar).Value = .dlyCurrencyCode & ""
                    cmOrclSP.Parameters.Add("p_CurrencyRate", OracleType.Number).Value = .dlyCurrencyRate
                    cmOrclSP.Parameters.Add("p_CurrencyAmount", OracleType.Number).Value = .dlyCurrencyAmt
                    cmOrclSP.Parameters.Add("p_TrnProcessType", OracleType.Number).Value = .dlyTrnProcessType
                    cmOrclSP.Parameters.Add("p_Commission", OracleType.Number).Value = .dlyCommission
                    cmOrclSP.Parameters.Add("p_SubTrfCode", OracleType.VarChar).Value = .dlySubTrfCode & ""
                    cmOrclSP.Parameters.Add("p_RemmiterName", OracleType.VarChar).Value = .dlyRemmiterName & ""
                    cmOrclSP.Parameters.Add("p_Beneficiary", OracleType.VarChar).Value = .dlyBeneficiary & ""
                    cmOrclSP.Parameters.Add("p_PtrParticulars", OracleType.VarChar).Value = .dlyPtrParticulars & ""
                    cmOrclSP.Parameters.Add("p_PtrRefNo", OracleType.Number).Value = .dlyPtrRefNo
                    cmOrclSP.Parameters.Add("p_PtrRemAdd1", OracleType.VarChar).Value = .dlyPtrRemAdd1 & ""
                    cmOrclSP.Parameters.Add("p_PtrRemAdd2", OracleType.VarChar).Value = .dlyPtrRemAdd2 & ""
                    cmOrclSP.Parameters.Add("p_PtrRemAdd3", OracleType.VarChar).Value = .dlyPtrRemAdd3 & ""
                    cmOrclSP.Parameters.Add("p_RemCellPhoneNo", OracleType.VarChar).Value = .dlyRemCellPhoneNo & ""
                    cmOrclSP.Parameters.Add("p_RemOccupation", OracleType.VarChar).Value = .dlyRemOccupation & ""
                    cmOrclSP.Parameters.Add("p_RemIdentityNo", OracleType.VarChar).Value = .dlyRemIdentityNo & ""
                    cmOrclSP.Parameters.Add("p_BenfAdd1", OracleType.VarChar).Value = .dlyBenfAdd1 & ""
                    cmOrclSP.Parameters.Add("p_BenfAdd2", OracleType.VarChar).Value = .dlyBenfAdd2 & ""
                    cmOrclSP.Parameters.Add("p_BenfAdd3", OracleType.VarChar).Value = .dlyBenfAdd3 & ""
                    cmOrclSP.Parameters.Add("p_BenfCellPhoneNo", OracleType.VarChar).Value = .dlyBenfCellPhoneNo & ""
                    cmOrclSP.Parameters.Add("p_BenfOccupation", OracleType.VarChar).Value = .dlyBenfOccupation & ""
                    cmOrclSP.Parameters.Add("p_BenfIdentityNo", OracleType.VarChar).Value = .dlyBenfIdentityNo & ""
                    ' The error message output is given a size of 200, which bounds the message
                    ' text that can be returned.
                    cmOrclSP.Parameters.Add("p_poutErrMsg", OracleType.VarChar, 200).Direction = ParameterDirection.Output
                    cmOrclSP.Parameters.Add("p_poutReturnInd", OracleType.Number).Direction = ParameterDirection.Output

                    ' Any procedure error raised here jumps to the Catch block, where cmOrclSP is
                    ' still set, so its output parameters are read after rollback.
                    cmOrclSP.ExecuteNonQuery()

                    ' Outputs are converted directly; if the procedure leaves one as DBNull, CType
                    ' or CStr throws InvalidCastException and the Catch block rolls back.
                    lAuto = CType(cmOrclSP.Parameters("p_Auto").Value, Long)
                    .dlyScrollID = CType(cmOrclSP.Parameters("p_ScrollID").Value, Integer)
                    .dlyTDBatchNo = CType(cmOrclSP.Parameters("p_TDBatchNumber").Value, Integer)
                    sErrString = CStr(cmOrclSP.Parameters("p_poutErrMsg").Value)
                    iErrResultID = CType(cmOrclSP.Parameters("p_poutReturnInd").Value, Integer)

                End With
            Else
                With pobjDB
                    cmSP = cnSP.CreateCommand
                    ' As in the Oracle branch, the command joins the caller's transaction so the
                    ' later Rollback covers this insert.
                    cmSP.Transaction = objBeginTrnObj
                    cmSP.CommandType = CommandType.StoredProcedure
                    cmSP.CommandText = "lanvovexProc_DailyTransInsertNew"
                    ' GetDBParameter builds each provider-neutral parameter from a name, type,
                    ' value and direction; cstKeyGenID is passed as the checksum in both branches.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, Data.ParameterDirection.Input))
                    ' This parameter is declared Int32 although lAuto is Long; lAuto is still 0
                    ' here and only the returned value is used.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Auto", System.Data.DbType.Int32, lAuto, Data.ParameterDirection.Output))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Acno", System.Data.DbType.Int64, .dlyAcno, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Status", System.Data.DbType.Int16, .dlyStatus, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Type", System.Data.DbType.Int16, .dlyTrnType, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@WorkingBalance", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    ' Unlike the Oracle branch, strings here are passed without appending "", so a
                    ' Nothing value reaches GetDBParameter as Nothing.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Particulars", System.Data.DbType.String, .dlyParticulars, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@LedgerNumber", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    ' A cheque number of 0 is sent as DBNull, and any other number is passed as
                    ' is. IIf evaluates both arguments, and both are plain values here.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeAlpha", System.Data.DbType.String, "", Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, Data.ParameterDirection.Input))
                    ' These indicators are sent as DBNull in this branch but as 0 in the Oracle
                    ' branch, so the procedure receives different inputs for the same transaction
                    ' depending on the database.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PassingIndicator", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@LoanAdjIndicator", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@FriTransIndicator", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherNumber", System.Data.DbType.Int32, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, Data.ParameterDirection.Input))
                    ' The scroll ID goes in as the current value of pobjDB.dlyScrollID and is
                    ' replaced by whatever the procedure returns.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, Data.ParameterDirection.InputOutput))
                    ' TokenID is trimmed here but not in the Oracle branch, so surrounding spaces
                    ' reach Oracle unchanged.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, Data.ParameterDirection.InputOutput))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CashierAuto", System.Data.DbType.Int32, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CashierOption", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AdviceFlag", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DenominationFlag", System.Data.DbType.Int16, 1, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionInd", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionTime", System.Data.DbType.DateTime, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionOperator", System.Data.DbType.Int32, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionAuthoriser", System.Data.DbType.Int32, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CorrectionNode", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintedInPassBook", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@EntryTime", System.Data.DbType.DateTime, Now, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@EntryNode", System.Data.DbType.Int16, .EntryNode, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AuthorisationTime", System.Data.DbType.DateTime, Now, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Operator", System.Data.DbType.Int32, .dlyOperator, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Supervisor", System.Data.DbType.Int32, .dlySupervisor, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChannelID", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ChannelSubID", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    ' The same stopalert rule applies as in the Oracle branch, but the non-alert
                    ' case sends DBNull instead of 0.
                    If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                        cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintAdvice", System.Data.DbType.Int16, 2, Data.ParameterDirection.Input))
                    Else
                        cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintAdvice", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    End If

                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintVoucher", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintReceipt", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PrintImmediate", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RejectCode", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@OffLineInd", System.Data.DbType.Int16, 0, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@DeleteFlag", System.Data.DbType.Int16, DBNull.Value, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Commission", System.Data.DbType.Decimal, .dlyCommission, Data.ParameterDirection.Input))
                    ' Empty optional strings from here down are mapped to DBNull, so "" and an
                    ' absent value are sent the same way; a value such as "ABC" is passed
                    ' unchanged.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), Data.ParameterDirection.Input))
                    ' A PtrRefNo of 0 is treated as absent and sent as DBNull, matching the cheque
                    ' number rule above.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), Data.ParameterDirection.Input))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), Data.ParameterDirection.Input))
                    ' The error outputs are declared InputOutput here and seeded with "" and 0,
                    ' while the Oracle branch declares them Output only.
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@poutErrMsg", System.Data.DbType.String, sErrString, Data.ParameterDirection.InputOutput))
                    cmSP.Parameters.Add(GetDBParameter(cmSP, "@poutReturnInd", System.Data.DbType.Int16, iErrResultID, Data.ParameterDirection.InputOutput))
                    ' If the procedure raises an error, control jumps to the Catch block with cmSP
                    ' set, so the @ outputs are read there after rollback.
                    cmSP.ExecuteNonQuery()

                    ' The same four values are read back as in the Oracle branch, and @Auto is
                    ' widened to Long before the shared check below.
                    lAuto = CType(cmSP.Parameters("@Auto").Value, Long)
                    .dlyScrollID = CType(cmSP.Parameters("@ScrollID").Value, Integer)
                    .dlyTDBatchNo = CType(cmSP.Parameters("@TDBatchNumber").Value, Integer)
                    sErrString = CStr(cmSP.Parameters("@poutErrMsg").Value)
                    iErrResultID = CType(cmSP.Parameters("@poutReturnInd").Value, Integer)
                End With
            End If
            ' Narrowing to Integer throws OverflowException if the auto number is outside the
            ' Int32 range, and the Catch block then rolls back; a returned 1234 is stored as 1234.
            pobjDB.dlyAuto = CType(lAuto, Integer)
            ' The procedure's message is appended even on success, so ErrorStr can carry text when
            ' the result is True.
            pobjDB.ErrorStr &= sErrString
            ' A zero auto number is treated as a failed insert even though the procedure raised no
            ' exception, and the method returns False without throwing.
            If lAuto = 0 Then 'In case of Error
                CreateATMOfflineTransThroughSP = False
                Try
                    ' Rolling back here ends the caller's transaction, so the caller must not
                    ' commit or reuse it after a False result.
                    objBeginTrnObj.Rollback()
                    ' For example, with a procedure message "X" and sLogMessage "L", ErrorStr
                    ' gains "X Daily Auto Found 0 L".
                    pobjDB.ErrorStr &= " Daily Auto Found 0 " & sLogMessage
                Catch ex As Exception
                    ' A failing rollback is recorded and swallowed so the False result still
                    ' reaches the caller.
                    pobjDB.ErrorStr &= sLogMessage & " " & ex.ToString
                    'Exception raised while rolling back the transaction
                End Try
            Else
                ' This is reached only for a non-zero auto number, and the transaction is left
                ' open for the caller to commit.
                CreateATMOfflineTransThroughSP = True
            End If
        Catch ex As Exception
            ' The result is set to False, but the rethrow below means callers observe the
            ' exception rather than this value.
            CreateATMOfflineTransThroughSP = False
            ' Only one command variable is set, and it shows which branch ran, so the matching
            ' parameter names are used. If the failure happened before CreateCommand returned,
            ' neither is set and no rollback is attempted here.
            If Not cmSP Is Nothing Then
                Try
                    objBeginTrnObj.Rollback()
                    ' Outputs are read after rollback to enrich the error text; if they are still
                    ' DBNull, CStr throws and that exception is logged by the inner Catch instead.
                    sErrString = CStr(cmSP.Parameters("@poutErrMsg").Value)
                    iErrResultID = CInt(cmSP.Parameters("@poutReturnInd").Value)
                Catch exRoll As Exception
                    pobjDB.ErrorStr &= sLogMessage & " " & exRoll.ToString
                    'Exception raised while rolling back the transaction
                End Try
            ElseIf Not cmOrclSP Is Nothing Then
                Try
                    ' The Oracle command follows the same sequence: roll back first, then read its
                    ' p_ outputs.
                    objBeginTrnObj.Rollback()
                    sErrString = CStr(cmOrclSP.Parameters("p_poutErrMsg").Value)
                    iErrResultID = CInt(cmOrclSP.Parameters("p_poutReturnInd").Value)
                Catch exRoll As Exception
                    pobjDB.ErrorStr &= sLogMessage & " " & exRoll.ToString
                    'Exception raised while rolling back the transaction
                End Try
            End If
            With pobjDB
                ' The log text combines whatever message and result ID were recovered with the
                ' full exception; these stay "" and 0 when the outputs could not be read.
                .ErrorStr &= "  Error: " & sErrString & " Result ID: " & iErrResultID.ToString & " :Details:" & ex.ToString
            End With
            ' The exception is rethrown wrapped by LANVOVEXError, so callers receive an exception
            ' for a transaction on which rollback has already been attempted.
            Throw (LANVOVEXError(ex, "CreateATMOfflineTransThroughSP", g_modName, True))
        Finally
            ' Only the commands are disposed; the connection and transaction belong to the caller
            ' and are left untouched.
            If Not cmSP Is Nothing Then cmSP.Dispose()
            If Not cmOrclSP Is Nothing Then cmOrclSP.Dispose()
            ' Both references are cleared after disposal, so neither command object is reachable
            ' from this method after it returns.
            cmSP = Nothing
            cmOrclSP = Nothing
        End Try
    End Function

#End Region

End Class
