' Re-posts an authorised staff-loan interest transaction and supplies smaller helpers to the rest
' of BusinessCommon. The main routine loads the pending daily transaction and checks the loan's
' clear balance against its silent interest. Depending on that check, it may rewrite the row as a
' cash voucher, insert a further cash voucher, and post an interest-receivable entry to the GL
' account, moving the same amount from silent to recovered silent interest. Other members hand
' lookups (installment type, banking method, rule flags) to data classes. They also send a
' rejection alert to a web service, logging each step to a daily text file, and add or authorise
' change-history rows, drawing a batch id from running numbers when none is given.
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Web.HttpContext
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSProc.alertws
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Configuration
Imports System.IO
Partial Public Class BusinessCommon
    Public Enum BusinessResource As Integer
        TransResource = 1
        AccountResource = 2
        CommonResource = 3
        CustomerResource = 4
        CommonResource2 = 5
    End Enum
#Region "Batch Transactions for Silent Interest-Staff Loan"
    ''' <summary>
    ''' Returns the result of the last record load or save: False if the transaction is not found,
    ''' if the account's InterestIndDr is not 1, or if the voucher type is not ZeroBatchID. In that
    ''' last case the supervisor fields set below are never saved. pRetTrnType is set to 26 only
    ''' when a cash voucher is produced and otherwise keeps the caller's value. Errors are wrapped
    ''' by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GenerateSilentIntVoucherForStaffLoan(ByVal pAcno As Double, ByVal mBranchCode As Integer, ByVal mTrnAuto As Integer, ByVal mtrndate As Object, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByRef pRetTrnType As Int16) As Boolean
        ''Post Silent interest entry for staff loan
        Dim oDailyTrn As bDailyTransactions = Nothing
        Dim mLock As Boolean
        Dim lAmount As Decimal
        ' Holds the transaction's original authorisation flag so it can be restored after the
        ' cash-voucher rows are written with Authorised forced to 1.
        Dim lAuthorised As Int16

        Try
            oDailyTrn = New bDailyTransactions
            With oDailyTrn
                ' A successful load fills the object's fields, including Accounts, which every
                ' check below reads.
                If .getRecordForAutho(mBranchCode, mtrndate, mTrnAuto, Nothing) = True Then

                    lAuthorised = .Authorised
                    If .Accounts.AccountMaster.InterestIndDr <> 1 Then
                        GenerateSilentIntVoucherForStaffLoan = False
                        Exit Function
                    End If
                    .Supervisor = pSpr
                    .AuthorisationNode = pAuthoNode
                    .AuthorisationTime = Now
                    .TrnProcessType = TransProcessEnum.InterestPostProcess
                    If .VoucherType = VoucherTypesEnum.ZeroBatchID Then
                        'Conditionally remove siIntRecv from receivable
                        mLock = .Accounts.GetRecordAll(.AcNo, Nothing, 0, 0)
                        ' Account not overdrawn, with silent interest and a receivable GL account
                        ' configured: the existing row is saved as an authorised cash voucher of
                        ' type 26. The object is then switched back to an interest-receivable
                        ' entry against the GL account, ready for an insert. VB's And evaluates
                        ' every operand here.
                        If .Accounts.AccountMaster.ClearBalance >= 0 And .Accounts.AccountMaster.SilentInterest <> 0 And .Accounts.AccountType.InterestReceivableGLAcno <> 0 Then
                            .VoucherType = VoucherTypesEnum.CashVoucher
                            .TrnProcessType = TransProcessEnum.ManualCash
                            .TrnType = 26
                            pRetTrnType = 26
                            .Authorised = 1
                            mLock = .InsertUpdateRecord(DataUpdateEnum.Update)
                            .Authorised = lAuthorised
                            .TrnProcessType = TransProcessEnum.InterestPostProcess
                            .TrnType = InterestTransEnum.InterestReceivable
                            .AcNo = .Accounts.AccountType.InterestReceivableGLAcno
                         End If
                        ' Reloads by pAcno, which can differ from .AcNo once the block above has
                        ' moved it to the GL account. The branch chosen below depends on this
                        ' account's balance.
                        mLock = (oDailyTrn.Accounts.GetRecordAll(pAcno, Nothing, 0, 0))
                        ' Balance at or above zero: the whole transaction amount moves from silent
                        ' to recovered silent interest, and a receivable entry is inserted against
                        ' the GL account. Example: silent interest 800 and amount 500 leave silent
                        ' interest at 300, with recovered silent interest up by 500.
                        If oDailyTrn.Accounts.AccountMaster.ClearBalance >= 0 And oDailyTrn.Accounts.AccountMaster.SilentInterest <> 0 And oDailyTrn.Accounts.AccountType.InterestReceivableGLAcno <> 0 Then
                            mLock = oDailyTrn.Accounts.GetRecordAll(pAcno, Nothing, 0, 0)
                            oDailyTrn.TrnType = InterestTransEnum.InterestReceivable
                            oDailyTrn.AcNo = oDailyTrn.Accounts.AccountType.InterestReceivableGLAcno
                            oDailyTrn.Accounts.AccountMaster.SilentInterest -= oDailyTrn.Amount
                            oDailyTrn.Accounts.LoanDetails.RecSilentInterest += oDailyTrn.Amount
                            oDailyTrn.Accounts.AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                            oDailyTrn.Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                            mLock = .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ElseIf oDailyTrn.Accounts.AccountMaster.ClearBalance < 0 And oDailyTrn.Accounts.AccountMaster.ClearBalance + oDailyTrn.Amount > 0 And oDailyTrn.Accounts.AccountMaster.SilentInterest <> 0 And oDailyTrn.Accounts.AccountType.InterestReceivableGLAcno <> 0 Then
                            mLock = oDailyTrn.Accounts.GetRecordAll(pAcno, Nothing, 0, 0)
                            oDailyTrn.AcNo = pAcno
                            ' Must be computed before the next line overwrites Amount, because it
                            ' depends on the original amount.
                            lAmount = oDailyTrn.Accounts.AccountMaster.ClearBalance + oDailyTrn.Amount
                            oDailyTrn.Amount = Abs(oDailyTrn.Accounts.AccountMaster.ClearBalance)
                            oDailyTrn.TrnProcessType = TransProcessEnum.ManualCash

                            mLock = oDailyTrn.InsertUpdateRecord(DataUpdateEnum.Update)

                            pRetTrnType = 26
                            oDailyTrn.Amount = lAmount
                            oDailyTrn.VoucherType = VoucherTypesEnum.CashVoucher
                            oDailyTrn.TrnType = 26

                            oDailyTrn.TrnProcessType = TransProcessEnum.InterestPostProcess

                            ' Forced to 1 only for the cash-voucher insert, then restored so that
                            ' the receivable entry carries the original flag.
                            .Authorised = 1

                            mLock = oDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert)

                            .Authorised = lAuthorised


                            mLock = oDailyTrn.Accounts.GetRecordAll(pAcno, Nothing, 0, 0)
                            oDailyTrn.TrnType = InterestTransEnum.InterestReceivable
                            oDailyTrn.AcNo = oDailyTrn.Accounts.AccountType.InterestReceivableGLAcno
                            ' SilentInterest and RecSilentInterest change by the same amount, so
                            ' their sum is unchanged. Here that amount is lAmount, the part above
                            ' the overdraft.
                            oDailyTrn.Accounts.AccountMaster.SilentInterest -= oDailyTrn.Amount
                            oDailyTrn.Accounts.LoanDetails.RecSilentInterest += oDailyTrn.Amount
                            oDailyTrn.Accounts.AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                            oDailyTrn.Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                            mLock = .InsertUpdateRecord(DataUpdateEnum.Insert)

                        End If
                    End If
                    ''Post Silent interest entry End
                End If
            End With
            GenerateSilentIntVoucherForStaffLoan = mLock
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateSilentIntVoucherForStaffLoan", "BusinessCommon")
        Finally
            If oDailyTrn IsNot Nothing Then oDailyTrn = Nothing
        End Try
    End Function
#End Region

    Protected Function GetLoanInstallmentType(ByVal pAcno As Double) As Int16
        Dim oLoanDetails As New dLoanDetails
        Try
            ' Errors are wrapped by LANVOVEXError and rethrown, unlike the change history methods.
            Return oLoanDetails.GetLoanInstallmentType(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInstallmentType", "BusinessCommon")
        Finally
            If oLoanDetails IsNot Nothing Then oLoanDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Hands the account id to dAccountType.GetBankingMethod and returns its value, wrapping any
    ''' error.
    ''' </summary>
    Protected Function gBankingMethod(ByVal AcnoID As Double) As Int16
        Dim oAccountType As New dAccountType
        Try
            gBankingMethod = oAccountType.GetBankingMethod(AcnoID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gBankingMethod", "BusinessCommon")
        Finally
            If oAccountType IsNot Nothing Then oAccountType = Nothing
        End Try
    End Function
#Region "Check Rule Enable"
    ''' <summary>
    ''' A new DataCommon is created on every call, and its answer is returned unchanged.
    ''' </summary>
    Public Function IsRuleEnable(ByVal pCode As RuleNo) As Boolean
        Dim oDataCommon As DataCommon
        Try
            oDataCommon = New DataCommon
            Return oDataCommon.IsRuleEnable(pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRuleEnable", "BusinessCommon")
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Sends a rejection alert for a TD batch (alert code 84, AID 2) through the alertws Alerts
    ''' service. Returns True only when the call completes. An exception is logged and handed to
    ''' LANVOVEXError without being thrown, so the function then returns its default False.
    ''' </summary>
    Public Function SendIalertForRejection(ByVal lngTdBatchNumber As Long, ByVal intBranchcode As Integer, ByVal intOperator As Integer) As Boolean
        Dim Alert As New Solroza.Banking.CBS.CBSProc.alertws.Alerts
        Try
            Alert = New Solroza.Banking.CBS.CBSProc.alertws.Alerts


            Dim lMessage As String
            Dim lRequestString As String
            Dim lResponse As String



            lMessage = "Respected Sir, " & vbCrLf & _
            " Transaction is rejected for "


            ' The service URL, request, response and completion marker are each appended to the
            ' daily log, so the last entry written shows how far a failed call got.
            SaveWEBServiceURL(Alert.Url.ToString())
            lMessage = lMessage & " TD Batach Number :" & lngTdBatchNumber & _
            "  From Branch :" & intBranchcode & " and User :" & intOperator & "."
            'for each alert there is unique Alert Code
            lRequestString = "<VSTLREQUEST><REQUESTTYPE>ALERTGENERATION</REQUESTTYPE><ALERTCODE>84</ALERTCODE><AID>2</AID>" & _
                                  "<BRANCH>" & intBranchcode & "</BRANCH>" & _
                                  "<MESSAGE>" & lMessage & "</MESSAGE>"
            lRequestString = lRequestString & "<SUBJECT>Transaction Rejected for tdbatch number " & _
                   lngTdBatchNumber & " </SUBJECT><ANYATTACHMENT>0</ANYATTACHMENT><AttachmentPath></AttachmentPath>" & _
                   "<ENTRYBY>" & intOperator & "</ENTRYBY></VSTLREQUEST>"


            SaveWEBServiceURL("Call " & Alert.Url.ToString())
            SaveWEBServiceURL(lRequestString)
            lResponse = Alert.AlertGeneration(lRequestString)
            SaveWEBServiceURL(lResponse)
            SaveWEBServiceURL("Call Complete")

            SendIalertForRejection = True
        Catch ex As Exception
            SaveWEBServiceURL("error")
            Call LANVOVEXError(ex, "SendIalert", "BusinessCommon")
        Finally
            Alert = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Appends one entry to a per-day file under the ErrorLogPath app setting. Any error, including
    ''' a missing setting or an unwritable folder, is swallowed, so logging never interrupts the
    ''' caller.
    ''' </summary>
    Private Sub SaveWEBServiceURL(ByVal strLog As String)
        Dim strfile As String
        Dim m_Path As String

        Try

            m_Path = ConfigurationManager.AppSettings("ErrorLogPath").ToString
            ' One file per day, named WebURL plus yyyyMMdd; TrimEnd strips trailing slashes from
            ' the configured path before the backslash is added.
            strfile = m_Path.TrimEnd("/\".ToCharArray) & "\WebURL" & Date.Now.ToString("yyyyMMdd", New System.Globalization.CultureInfo("en-US")) & ".txt"
            ' Each entry is the 12-hour time with AM or PM (for example 02:05:09 PM), then the
            ' text, then three line breaks that separate it from the next entry.
            strLog = Date.Now.ToString("hh:mm:ss tt", New System.Globalization.CultureInfo("en-US")) + vbCrLf + strLog + vbCrLf + vbCrLf + vbCrLf

            File.AppendAllText(strfile, strLog)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a change-history row dated at the branch's working date, with old value and old
    ''' description written as the literal "XXXXXX". Passing the same nonzero iCorrectionBatchID
    ''' groups several changes into one batch. With 0, a fresh id is drawn, but because the
    ''' parameter is ByVal the caller never sees it.
    ''' </summary>
    Public Sub ADDChangeHistory(ByVal pBranchCode As Integer, ByVal pTableName As String, ByVal pFieldName As String, _
                         ByVal pNewValue As String, ByVal pNewDesc As String, ByVal pAcNo As Double, _
                         Optional ByVal pDepNo As Int16 = 0, Optional ByVal pOperator As Integer = 0, Optional ByVal pSupervisor As Integer = 0, _
                         Optional ByVal pAuthorised As Int16 = 0, Optional ByVal pNode As Int16 = 0, Optional ByVal pFirstCode As Double = 0, _
                         Optional ByVal pSecondCode As Double = 0, Optional ByVal pEffDate As Object = Nothing, _
                         Optional ByVal pAuthoNode As Object = Nothing, _
                         Optional ByVal iCorrectionBatchID As Integer = 0)
        Dim oChangeHistory As bChangeHistory
        Dim oRunningNumbers As bRunningNumbers
        Try
            oChangeHistory = New bChangeHistory
            Dim pTransDate As Object
            If iCorrectionBatchID = 0 Then
                oRunningNumbers = New bRunningNumbers
                ' Every call that passes 0 consumes a new running number, so two such calls land
                ' in separate batches.
                iCorrectionBatchID = oRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                oRunningNumbers = Nothing
            End If
            pTransDate = FetchWorkingDate(pBranchCode)
            oChangeHistory.NewRec = 1
            oChangeHistory.AddChanges(pBranchCode, iCorrectionBatchID, pTableName, pFieldName, "XXXXXX", _
                                      "XXXXXX", pNewValue, pNewDesc, pAcNo, pDepNo, pTransDate, pOperator, _
                                      pSupervisor, pAuthorised, pNode, pEffDate, pFirstCode, _
                                      pSecondCode, Nothing, pAuthoNode)
        Catch ex As Exception

            LANVOVEXError(ex, "ADDChangeHistory", "BusinessCommon")

        Finally
            oChangeHistory = Nothing
            oRunningNumbers = Nothing
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Looks up the latest new change-history entry for the table's code, branch, account and the
    ''' two optional codes, then marks it through dChangeHistory.MarkhistoryAutho with the
    ''' supervisor and node. Nothing is marked when the lookup returns 0, and errors are not
    ''' rethrown.
    ''' </summary>
    Public Sub UpdateChangeHistory(ByVal pBranchCode As Integer, ByVal pTableName As String, ByVal pAcNo As Double, _
                         ByVal pSupervisor As Integer, ByVal pAuthorised As Int16, ByVal pNode As Int16, _
                         Optional ByRef pFirstCd As Object = Nothing, Optional ByRef pSecondCd As Object = Nothing, _
                         Optional ByVal pEffDate As Object = Nothing)
        Dim lchrLastAcNo As Integer
        Dim oChangeHistory As bChangeHistory
        Dim oRunningNumbers As bRunningNumbers
        Try

            oChangeHistory = New bChangeHistory

            ' An account number of 0 is passed on to the lookup as Nothing rather than as 0.
            If pAcNo = 0 Then
                lchrLastAcNo = oChangeHistory.GetListForNewRecordByCode(pBranchCode, oChangeHistory.GetTableCode(pTableName), Nothing, pFirstCd, pSecondCd)
            Else
                lchrLastAcNo = oChangeHistory.GetListForNewRecordByCode(pBranchCode, oChangeHistory.GetTableCode(pTableName), pAcNo, pFirstCd, pSecondCd)
            End If
            If lchrLastAcNo <> 0 Then
                Dim oCHistoryData As New dChangeHistory
                ' The flag argument is True when pAuthorised is 0 and False for any other value.
                ' The codes and pEffDate are passed through unchanged.
                oCHistoryData.MarkhistoryAutho(lchrLastAcNo, pBranchCode, pSupervisor, pNode, IIf(pAuthorised = 0, True, False), pFirstCd, pSecondCd, pEffDate, "")
            End If
        Catch ex As Exception
            LANVOVEXError(ex, "UpdateChangeHistory", "BusinessCommon")
        Finally
            oChangeHistory = Nothing
            oRunningNumbers = Nothing
        End Try
    End Sub

End Class
