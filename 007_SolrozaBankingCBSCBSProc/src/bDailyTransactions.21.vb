' Business-layer methods of the daily transactions class. Most of them hand their work to a data
' or business object (dDailytransactions, bTrnRemitDetails, bBranchMaster) and wrap any exception
' with LANVOVEXError, the method name and g_modName. The validation methods do not throw on bad
' input: they add resource messages to ErrorStr, separated by "|", and return False. Several
' methods rely on class state that must be set before the call, such as mvarBranchCode,
' mvarTrnDate, mvarAcNo, mvarTokenID and RemitDetails. PassTransferBatch passes or rejects each
' token of a transfer scroll in turn and stops at the first failure.
#Region "Imports"

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

#Region "Constants"
#End Region

#Region "Declarations"
    ''==========================================================================
    ''Declare the Error String variable
    ''==========================================================================

    ''==========================================================================
    ''Declare the Property variables
    ''==========================================================================
    ''Remittance

    ''Other classes

    ''Declare the class for data manipulation

#End Region

#Region "Business Methods"

    ''' <summary>
    ''' The result comes from the data layer's CheckDDPaidInUnAuthorisedLst for the given remit
    ''' branch, instrument alpha and instrument number.
    ''' </summary>
    Public Function CheckDDPaidInAuthorisedLst(ByVal lgRemitBr As Integer, ByVal sInstrAlpha As String, ByVal lgInstrNo As Integer) As Boolean
        Dim objCommand As dDailytransactions = New dDailytransactions
        Try
            ''Instantiate the DataEnvironment
            objCommand = New dDailytransactions
            ''Execute the Command and get the recordset
            CheckDDPaidInAuthorisedLst = objCommand.CheckDDPaidInUnAuthorisedLst(lgRemitBr, sInstrAlpha, lgInstrNo)
            ''Disconnect the DataEnvironment
            objCommand = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDDPaidInAuthorisedLst", g_modName)
        End Try

    End Function

    Public Function IsValidHOPayment() As Boolean
        Try
            ' Starts as True and each failed check sets it to False. No check returns early, so
            ' one call collects every failure message in ErrorStr.
            IsValidHOPayment = True

            ' Reads the remittance held in RemitDetails and compares it with the current branch,
            ' the transaction date and the account, so these must be filled in before the call.
            With RemitDetails
                ''Validations related to the datafields
                ''Branch
                If .RemBranchCode = mvarBranchCode Then
                    IsValidHOPayment = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0178") & "|"
                End If

                ''Date is valid and in order
                If IsDateNull(.AdviceDate) Then
                    IsValidHOPayment = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0199") & "|"
                ElseIf CDate(.AdviceDate) < DateAdd(DateInterval.Year, -1, CDate(mvarTrnDate)).AddDays(1) Then
                    ' The oldest accepted advice date is one year before the transaction date plus
                    ' one day. For example, with mvarTrnDate 15-Mar-2024 the cutoff is
                    ' 16-Mar-2023, so an advice dated 15-Mar-2023 fails and one dated 16-Mar-2023
                    ' passes.
                    IsValidHOPayment = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0296") & "|"
                End If

                ''Schedule number
                If .ScheduleType = "" Then
                    IsValidHOPayment = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0174") & "|"
                ElseIf Not IsValidScheduleNumber(mvarBranchCode, .ScheduleType, mvarAcNo, "DR", RemittanceParam.DemandDraft) Then
                    ' Only the result of IsValidScheduleNumber is used here; no message is added
                    ' to ErrorStr for this case.
                    IsValidHOPayment = False
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidHOPayment", g_modName)
        End Try

    End Function

    Public Function MarkDDPaid() As Boolean
        Dim obj As bDDPaid = New bDDPaid
        Try
            obj = New bDDPaid


            MarkDDPaid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidHOPayment", g_modName)
        End Try
    End Function
    Public Function UpdateUnTallyTransferBatchByOprOrNode(ByVal lgBranchId As Integer,
                                        ByVal lgScrollId As Integer, ByVal lgNewNode As Integer, ByVal lgNewOpr As Integer) As Boolean
        Dim objTransactions As dDailytransactions = New dDailytransactions
        Try

            objTransactions = New dDailytransactions

            ' The data layer does the update of the scroll's operator or node and returns whether
            ' it succeeded.
            UpdateUnTallyTransferBatchByOprOrNode = objTransactions.UpdateUnTallyTransferBatchByOprOrNode(lgBranchId, lgScrollId,
                                                                                                lgNewNode, lgNewOpr)
            If Not UpdateUnTallyTransferBatchByOprOrNode Then
                ' On failure ErrorStr is replaced, not appended to, so any earlier messages are
                ' discarded. The Trn0297 text is formatted with the scroll id.
                ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0297"), lgScrollId)
            End If

            Return UpdateUnTallyTransferBatchByOprOrNode

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnTallyTransferBatchByOprOrNode", g_modName)
        Finally
            objTransactions = Nothing
        End Try
    End Function
    Public Function IsTokenInTrn() As Boolean
        Dim objTransactions As dDailytransactions = New dDailytransactions
        Try

            objTransactions = New dDailytransactions

            ' Uses the class fields mvarTokenID and mvarBranchCode, so both must be set before
            ' calling.
            IsTokenInTrn = objTransactions.IsTokenInTrn(mvarTokenID, mvarBranchCode)
            objTransactions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTokenInTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Sets the instrument status of a daily remittance record (DD, BC or PO) to pStatus after a
    ''' cancellation, revalidation, copy issue or pay-order change. The record is found by pAuto
    ''' when it is above 0, else by branch, alpha, number, date and remittance type. A duplicate
    ''' instrument number above 0 is stored with its alpha. False when no record is found.
    ''' </summary>
    ' Called by bRemitTransaction and bDraftLost.
    Public Function fMarkDDCanceledRevalue(ByVal pBranchId As Integer, ByVal pInstrAlpha As String, ByVal pInstrNo As Integer, ByVal pInstrDate As Object, ByVal pStatus As BCPOStatusEnum, ByVal pDupInstrNo As Integer, ByVal pDupInstrAlpha As String, ByVal pRemitType As RemittanceParam, ByVal pAuto As Integer) As Boolean
        Dim objRemit As New bTrnRemitDetails
        Dim blnFound As Boolean
        Try
            ' A positive pAuto selects the lookup by auto number and ignores the alpha, number and
            ' remittance type. A value of 0 or less uses the instrument-number lookup.
            If pAuto > 0 Then
                blnFound = objRemit.GetRecord(pBranchId, pInstrDate, pAuto)
            Else
                blnFound = objRemit.fGetRecordOnDDPONo(pBranchId, pInstrAlpha, pInstrNo, pInstrDate, pRemitType)
            End If
            If Not blnFound Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0182") & "|"
                Return False
            End If
            With objRemit
                .InstrumentStatus = pStatus
                ' When pDupInstrNo is 0 or less, the duplicate number and alpha keep whatever
                ' values the loaded record already had.
                If pDupInstrNo > 0 Then
                    .DupInstrumentNumber = pDupInstrNo
                    .DupInstrumentAlpha = pDupInstrAlpha
                End If
                ' This is an update, not an insert: the record loaded by one of the lookups above
                ' is written back with the new status.
                Return .InsertUpdateRecord(DataUpdateEnum.Update)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkDDCanceledRevalue", g_modName)
        Finally
            objRemit = Nothing
        End Try
    End Function
    Public Function PassTransferBatch(ByVal OptionForAutho As TransactionPassRejectEnum,
                                               ByVal lgScrollId As Integer, ByVal lgBranchId As Integer,
                                               Optional ByRef RejectId As Object = Nothing) As Boolean
        Dim bln As Boolean
        Dim rstemp As DataTable = New DataTable
        Dim sht As Short
        Dim x As DataRow
        Dim lgN As Integer
        Dim lgA As Integer
        Dim lgTokenNo As Integer
        Try
            ' Supervisor and AuthorisationNode are saved before the loop and restored before each
            ' token. Every token is therefore handled with the values the batch started with,
            ' whatever the previous token's call left in them.
            lgN = AuthorisationNode
            lgA = Supervisor
            ' The third argument is passed as 0. When the scroll has no rows, the method returns
            ' False with only the Trn0298 message in ErrorStr.
            rstemp = GetTrnLstForTransferByScroll(lgScrollId, lgBranchId, 0)
            If rstemp.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0298")
                Return False
            End If

            ' A RejectId that is missing, 0 or negative becomes TranPendingType.withdrawn; for
            ' example 0 becomes withdrawn and 3 stays 3. A value outside the range of Short throws
            ' on conversion and is wrapped by LANVOVEXError.
            If IsNothing(RejectId) Then
                sht = 0
            Else
                sht = RejectId
            End If
            If sht <= 0 Then
                sht = TranPendingType.withdrawn
            End If

            For Each x In rstemp.Rows
                ' The token number is taken from the first column of each row.
                lgTokenNo = x(0)
                Supervisor = lgA
                AuthorisationNode = lgN
                ' Creates Accounts only when it is still Nothing, so an existing instance is
                ' reused across tokens.
                If Accounts Is Nothing Then Accounts = New bAccounts
                ' Option 1 passes the token, option 2 rejects it as invalid and option 3 rejects
                ' it as a duplicate. Any other value runs no branch, so bln stays False and the
                ' first token fails with Trn0299.
                If OptionForAutho = 1 Then
                    bln = PassTrn(lgBranchId, lgTokenNo, AuthoIDEnum.Authorisation1, 0, False)
                ElseIf OptionForAutho = 2 Then
                    bln = RejectTrn(lgBranchId, lgTokenNo, DeleteSourceEnum.InvalidTransaction, _
                                    AuthoIDEnum.NoAuthorisation, sht)
                ElseIf OptionForAutho = 3 Then
                    bln = RejectTrn(lgBranchId, lgTokenNo, DeleteSourceEnum.DuplicateTransaction, _
                      AuthoIDEnum.NoAuthorisation, sht)
                End If

                ' The loop stops at the first failure. Nothing here reverses tokens that were
                ' already passed or rejected earlier in the loop.
                If Not bln Then
                    ErrorStr = ErrorStr & "|" & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0299"), lgTokenNo) & "| Operation is cancelled!!!!"
                    Exit For
                End If
            Next x

            ' The function is True only if the last token handled succeeded. Because the loop
            ' exits on the first failure, that means every token succeeded.
            If bln Then
                PassTransferBatch = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTransferBatch", g_modName)
        End Try
    End Function
    Public Function GetListForDenominationEntry(ByVal lgBranchId As Integer, Optional ByRef pCurrencyCode As String = "",
                                            Optional ByVal pAutoNo As Integer = 0,
                                            Optional ByVal blnUnAutho As Boolean = False,
                                            Optional ByVal intOpr As Integer = 0) As DataTable
        Dim objTrn As dDailytransactions = New dDailytransactions
        Dim curr As String
        Try
            curr = ""
            ' A Nothing currency code is sent to the data layer as an empty string. The ByRef
            ' argument itself is never changed.
            If Not IsNothing(pCurrencyCode) Then
                curr = pCurrencyCode
            End If
            ''Instantiate the DataEnvironment
            objTrn = New dDailytransactions
            GetListForDenominationEntry = objTrn.GetListForDenominationEntry(lgBranchId, curr, pAutoNo, blnUnAutho, intOpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDenominationEntry", g_modName)
        Finally
            ''Disconnect the DataEnvironment
            objTrn = Nothing
        End Try

    End Function

    Private Function UpdateDailyTransaction() As Boolean
        Try
            ''Instantiate the DataEnvironment
            If objTrans Is Nothing Then objTrans = New dDailytransactions

            ' The account type is looked up again from mvarAcNo on every save.
            mvarAcType = Me.gAccountType(mvarAcNo)


            ''The key fields would be filled in by now!!!!!
            ''And either the record is already existing or non-existent. Call the DataEnvironment to save!!!

            ''First fill the recordset (fillrs or multiple variations of this sub)
            ''with values from the Data fields of this class

            ''rsmain = dataenvironment recordeset field
            FillRs()
            ''Save the data
            UpdateDailyTransaction = objTrans.InsertUpdateRecord(rsMain)
            ' Err.Raise inside the Try goes to the Catch, so a failed save reaches the caller as a
            ' LANVOVEXError exception. In that case objTrans is not cleared.
            If Not UpdateDailyTransaction Then
                ''oops..error
                ''Raise Error
                Err.Raise(vbObjectError + 1001, g_modName, "Data Update Failed")
            Else
                ''pick the values of tokenno etc. if required
                FillProperties()
            End If
            ''Disconnect the DataEnvironment
            objTrans = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyTransaction", g_modName)
        End Try
    End Function

    ''Remittance: Method used to validate and get the branch name of the REMIT BRANCH
    Public Function IsRemitBrExists(lgRemitBr As Integer) As Boolean

        ' The DD limit and the core-banking flag are reset first, so an unknown branch leaves them
        ' at 0 and False instead of the values from an earlier lookup. mvarRefBranchName is not
        ' reset and keeps its old value when the branch is not found.
        Dim objBr As bBranchMaster = New bBranchMaster
        Try
            IsRemitBrExists = False
            RemmitBrDDIssueLmt = 0
            blnRemitBranchInCoreBank = False
            objBr = New bBranchMaster

            With objBr
                If .GetRecord(lgRemitBr) Then
                    IsRemitBrExists = True
                    RemmitBrDDIssueLmt = .DDLimit
                    mvarRefBranchName = .Name
                    ' Only a CoreBankingStatus of 1 marks the remit branch as being on core
                    ' banking.
                    If .CoreBankingStatus = 1 Then
                        blnRemitBranchInCoreBank = True
                    End If
                End If
            End With

            objBr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRemitBrExists", g_modName)
        End Try
    End Function

#End Region


End Class
