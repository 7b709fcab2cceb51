' Business rules for loan limits on an account, built mostly on the data class dLimitAccount and
' the security, lien and deposit business classes. It closes an account's limits with their
' securities, returns limit and frozen-limit lists, and checks a society member's new limit
' against the society's total. It also recomputes security master usage, marks or cancels liens on
' fixed deposits held as loan security, and builds an inspection schedule. Several methods use
' instance state rather than parameters: Me.Acno, Me.BranchCode, Me.LimitNumber, SecDataColl and
' SecurityDataDisplayList must be filled before calling them. Most methods wrap any exception with
' LANVOVEXError, passing the method name and g_modName, and rethrow it, so a failure reaches
' callers as an exception rather than a False result.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bLimitAccount
    Inherits BusinessCommon

    ''' <summary>
    ''' Sets every limit row fetched for the account to Closed and closes the matching security
    ''' master entries, then saves the edited rows in one call. An account with no limit rows counts
    ''' as success and returns True without writing anything.
    ''' </summary>
    Public Function MarkLimitAsCloseOnAcClosing(ByVal pdblAcNo As Double) As Boolean
        Dim dtMaster As DataTable
        Try
            ' objDTrans is not declared in this method, so it is shared instance state. It is used
            ' here for both the read and the final save, and cleared in Finally.
            objDTrans = New dLimitAccount
            dtMaster = objDTrans.GetRsForAcClosing(pdblAcNo)
            If dtMaster Is Nothing OrElse dtMaster.Rows.Count = 0 Then
                MarkLimitAsCloseOnAcClosing = True
            Else
                Dim rRow As DataRow
                With dtMaster
                    rRow = dtMaster.Rows(0)
                End With
                With dtMaster
                    ' Status changes to the limit rows happen in memory only; nothing is written
                    ' for them until InsertUpdateRecord below. Val of the "limitnumber" value
                    ' joined to "" turns a DBNull into 0.
                    For Each rRow In dtMaster.Rows
                        'Closing Limit
                        rRow("Status") = StatusEnum.Closed

                        'Close SecurityData
                        SecurityDataDisplayList1 = GetSecurityDataDispList(pdblAcNo, Val(rRow("limitnumber") & ""))

                        ' The branch comes from gBranchCode of the account number, not from
                        ' Me.BranchCode. Securities are closed one limit at a time before the
                        ' limit rows are saved, so an exception part way through leaves earlier
                        ' securities closed while the limit rows stay unsaved.
                        UpdateSecurityMaster1(gBranchCode(pdblAcNo), pdblAcNo, Val(rRow("limitnumber") & ""), StatusEnum.Closed)
                    Next rRow
                End With
                With dtMaster
                    rRow = dtMaster.Rows(0)
                End With
                ' The whole edited table goes back in one call, and its Boolean result becomes the
                ' method's result.
                MarkLimitAsCloseOnAcClosing = objDTrans.InsertUpdateRecord(dtMaster)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLimitAsCloseOnAcClosing", g_modName)
        Finally
            objDTrans = Nothing
            dtMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the frozen amount for one limit as of the branch working date. That date is fetched
    ''' for Me.BranchCode, so the instance branch must be set even though the account is passed in.
    ''' </summary>
    Public Function GetFrozenLimit(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As Decimal
        Dim obj As dFrozenLimit
        Dim mWorkingDate As Object
        Try
            obj = New dFrozenLimit
            mWorkingDate = FetchWorkingDate(Me.BranchCode)
            GetFrozenLimit = obj.GetFrozenLimitByAcno_Lmt(pAcNo, pLimitNumber, mWorkingDate)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFrozenLimit", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the frozen-limit list for the account and limit has at least one row;
    ''' otherwise the default False stands.
    ''' </summary>
    Private Function isLimitAlreadyFreezed(ByVal pAcNo As Double, ByVal pLimitNo As Short) As Boolean
        Dim obj As bFrozenLimit
        Try
            obj = New bFrozenLimit
            If obj.GetAvailableListByAcno_LmtNo(pAcNo, pLimitNo).Rows.Count > 0 Then
                isLimitAlreadyFreezed = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isLimitAlreadyFreezed", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Private Function GetSecurityDataDispList(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        'Return The DataTable for Display
        Dim objSecurityData As bSecurityData

        Try
            objSecurityData = New bSecurityData
            GetSecurityDataDispList = objSecurityData.GetSecurityDataList(pAcNo, pLimitNumber)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataDispList", g_modName)
        Finally
            objSecurityData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces SecDataColl with a new empty collection, discarding any pending security entries,
    ''' and returns Nothing.
    ''' </summary>
    Public Function InitSecDataCollection() As Object
        SecDataColl = New bSecurityDataColl
        InitSecDataCollection = Nothing
    End Function

    ''' <summary>
    ''' Writes every entry in SecDataColl after stamping it with this instance's account, branch and
    ''' limit number, so those properties must be set first. Status is 0 for Insert and 2 for any
    ''' other mode. An empty collection returns True with no writes.
    ''' </summary>
    Private Function AddUpdateSecurityDataCollection(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim bResult As Boolean
        Dim objSData As bSecurityData
        Dim iRow As Short

        Try
            objSData = New bSecurityData
            If SecDataColl.Count = 0 Then
                bResult = True
            Else
                With SecDataColl
                    ' Items are read by index from 1 to Count, so a collection of three entries
                    ' writes items 1, 2 and 3. Each item replaces the bSecurityData created above.
                    For iRow = 1 To SecDataColl.Count
                        objSData = SecDataColl.Item(iRow)
                        With objSData
                            .Acno = Me.Acno
                            .BranchCode = Me.BranchCode
                            .LimitNumber = Me.LimitNumber
                            If UpdateMode = DataUpdateEnum.Insert Then
                                .Status = 0
                            Else
                                .Status = 2
                            End If
                            ' The result of each write is not checked. bResult is set to True
                            ' after the loop, so only an exception reports a failed write.
                            .InsertUpdateRecord(UpdateMode)
                        End With
                    Next iRow
                    bResult = True
                End With
            End If
            AddUpdateSecurityDataCollection = bResult
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddUpdateSecurityDataCollection", g_modName)
        Finally
            objSData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' ErrorStr is cleared first so that a message from an earlier call does not linger. When the
    ''' data layer reports a match, the result is True and ErrorStr holds resource message Msg0967;
    ''' otherwise the result is False.
    ''' </summary>
    Public Function checkLimitSec_Nature(ByVal pAcNo As Double, ByVal pLimitNature As Short, ByVal pSecNature As Short) As Boolean
        Dim obj As dLimitAccount
        Try
            obj = New dLimitAccount
            checkLimitSec_Nature = False
            Me.ErrorStr = ""
            If obj.checkLimitSec_Nature(pAcNo, pLimitNature, pSecNature) = True Then
                checkLimitSec_Nature = True
                Me.ErrorStr = "Either LimitNature or SecurityNature exists for the given a/c."
                Me.ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0967")
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckLimitSec_Nature", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function NewLimitInitialise() As Object
        SecDataColl = New bSecurityDataColl
        NewLimitInitialise = Nothing
    End Function

    Public Function MarkSetCompleteAfterInsert() As Object
    End Function

    ''' <summary>
    ''' Passes straight through to dLimitAccount. ForDate is taken ByRef; when it is Nothing,
    ''' Nothing is passed explicitly, otherwise the caller's value is passed.
    ''' </summary>
    Public Function GetLimitDetailsList(ByVal pAcNo As Double, ByVal pBranchId As Integer, Optional ByRef ForDate As Object = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pDoNotCheckRenewCond As Boolean = False) As String
        Dim obj As dLimitAccount
        Try
            obj = New dLimitAccount
            If IsNothing(ForDate) Then
                GetLimitDetailsList = obj.GetLimitDetailsList(pAcNo, pBranchId, Nothing, mShowSecondDate, mBankNature, pDoNotCheckRenewCond)
            Else
                GetLimitDetailsList = obj.GetLimitDetailsList(pAcNo, pBranchId, ForDate, mShowSecondDate, mBankNature, pDoNotCheckRenewCond)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitdetailsList", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function GetListForQuery(ByVal dAcno As Double, Optional ByVal limitQuery As Short = 0) As DataTable
        Dim objDtrans As dLimitAccount
        Dim mdt As DataTable

        Try
            objDtrans = New dLimitAccount
            ' The working date is fetched for branch 0, not for the instance branch. An empty
            ' table is returned as is.
            Dim mWorkingDT As Object : mWorkingDT = FetchWorkingDate(0)
            mdt = objDtrans.GetListForQuery(dAcno, mWorkingDT, limitQuery)
            GetListForQuery = mdt
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForQuery", g_modName)
        Finally
            mdt = Nothing
            objDtrans = Nothing
        End Try
    End Function

    Public Function GetList(ByRef Acno As Double, Optional ByRef pFieldName As LimitListForEnum = 0) As DataTable
        Dim objDTrans As dLimitAccount
        Dim pDT As DataTable
        Try
            objDTrans = New dLimitAccount
            pDT = objDTrans.GetList(Acno, pFieldName, Nothing)

            ' Unlike GetListForQuery, an empty result comes back as Nothing, so callers must test
            ' for Nothing before reading Rows.
            If pDT.Rows.Count > 0 Then GetList = pDT Else GetList = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            pDT = Nothing
            objDTrans = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Decides whether adding pLimitAmount to the limits already held by a society's member
    ''' accounts stays within the society account's own total limit. It returns True when the amount
    ''' fits, or when the account is not a society member at all.
    ''' </summary>
    Public Function GetTotalLimitForSociety(ByVal pAcno As Double, ByVal pLimitAmount As Decimal) As Boolean
        Dim objDrs As DataTable
        Dim objDrs1 As DataTable
        Dim objDrs2 As DataTable
        Dim mTotalLimitAmount As Decimal
        Dim mActualLoanAmount As Decimal
        Dim mSocietyMemberCount As Integer
        Dim objDtrans As dLimitAccount
        Dim mWhereClause As String

        Try
            GetTotalLimitForSociety = False
            mWhereClause = ""
            objDtrans = New dLimitAccount
            ' Only an account with a non-zero SocietyAcno and societymember = 2 yields a row; any
            ' other account gets zero rows and the check passes. The account number is joined
            ' directly into the SQL text.
            mWhereClause = "select SocietyAcno," & objDtrans.GetIsNullForSQL & "(societymember,0) as societymember from  accounts where acno = " & pAcno & " and " & objDtrans.GetIsNullForSQL & "(societyacno,0) <> 0 and societymember = 2 "
            objDrs = objDtrans.GetRecord(pAcno, 1, mWhereClause)
            If objDrs.Rows.Count <> 0 Then
                mSocietyMemberCount = objDrs.Rows(0).Item("societymember")
                ' The society account's own limit total. The ISNULL wrapper around SUM gives 0
                ' when the society has no limit rows.
                mWhereClause = "select " & objDtrans.GetIsNullForSQL & "(sum(amount),0) as Amount from limitaccount where acno=" & objDrs.Rows(0).Item("SocietyAcNo")
                objDrs1 = objDtrans.GetRecord(pAcno, 1, mWhereClause)

                If objDrs1.Rows.Count <> 0 Then
                    mTotalLimitAmount = objDrs1.Rows(0).Item("Amount")
                Else
                    mTotalLimitAmount = 0
                End If

                ' Sums the limits of every member account of the society that has societymember =
                ' 2 and status other than 9. This includes any limits that pAcno already holds.
                mWhereClause = "select " & objDtrans.GetIsNullForSQL & "(sum(amount),0) as  Amount from limitAccount where acno in(select acno from accounts where societyacno = " & objDrs.Rows(0).Item("SocietyAcno") & " and societymember = 2 and status <> 9)"
                objDrs2 = objDtrans.GetRecord(pAcno, 1, mWhereClause)

                If objDrs2.Rows.Count <> 0 Then
                    mActualLoanAmount = objDrs2.Rows(0).Item("Amount")
                Else
                    mActualLoanAmount = 0
                End If


                ' Example: a society total of 500000 with members holding 420000 allows a new
                ' 80000 (500000 is not greater) but rejects 100000 (520000 > 500000).
                If pLimitAmount + mActualLoanAmount > mTotalLimitAmount Then
                    GetTotalLimitForSociety = False
                    Exit Function
                Else
                    GetTotalLimitForSociety = True
                    Exit Function
                End If
            Else
                GetTotalLimitForSociety = True
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objDtrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each row in SecurityDataDisplayList, loads the security data with field code 99 and, for
    ''' base code 6, marks or cancels the lien. It then recomputes UsedAmount on the security master
    ''' for that SecurityId. It returns True unless an exception is thrown.
    ''' </summary>
    Private Function UpdateSecurityMaster(ByVal pStatus As Short, ByVal pAuthoId As AuthoIDEnum, Optional ByVal pFromLienCancelAutho As Boolean = False, Optional ByVal pSpr As Integer = 0) As Boolean
        Dim mSecurityAmt As Decimal
        Dim objSecMaster As bSecurityMaster
        Dim objSecData As bSecurityData
        Dim objSecHis As bSecurityDataHistory
        Dim irow, mSecId As Integer
        Dim mDRow As DataRow
        Try
            UpdateSecurityMaster = True
            objSecMaster = New bSecurityMaster
            objSecData = New bSecurityData
            objSecHis = New bSecurityDataHistory

            For Each mDRow In SecurityDataDisplayList.Rows
                irow = mDRow.Item("SerialNumber")
                mSecurityAmt = Val(mDRow.Item("ValueN") & "")

                'We are putting pSecNo (ie. Index ) while Inserting data into SecurityData Object
                'so at this stage it must be NOT ZERO This is primary key of SecurityData
                If objSecData.GetRecord(Me.mvarBranchCode, Me.Acno, Me.LimitNumber, irow, 99) Then
                    If objSecData.SecurityBaseCode = 6 Then
                        '6-->Security Type For Lien
                        '7-->Security Type For FDR Cancellation
                        If pStatus = 1 Then      'PendingForAuthorisation
                            Me.MarkLienForSecurity(Me.Acno, irow, objSecData.ValueN, pSpr)
                        Else
                            Me.MarkLienForCancellation(Me.Acno, irow, objSecData.ValueN, pFromLienCancelAutho)
                        End If
                    End If

                    'While Deleting record we are deleteing record with secid = 0
                    'while Updating also these SecId remains same
                    mSecId = objSecData.SecurityId
                    If objSecMaster.GetRecordBySecurityID(mSecId) Then
                        ' UsedAmount is replaced by the total across all security data sharing
                        ' this SecurityId rather than increased by this row's amount, so running
                        ' the method again gives the same figure.
                        mSecurityAmt = objSecData.GetTotalSecurityAmtForSecId(mSecId)
                        objSecMaster.UsedAmount = mSecurityAmt
                        objSecMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                End If
            Next mDRow
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSecurityMaster", g_modName)
        Finally
            objSecMaster = Nothing
            objSecData = Nothing
            objSecHis = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the FD account (field 1) and the deposit number (field 2) from security data for this
    ''' serial number, and returns False if either is missing. For bank nature 11, field 12 supplies
    ''' IntFromLien, which defaults to 0. If GetRecordAcno already finds a lien for the deposit, it
    ''' returns False without adding another.
    ''' </summary>
    Public Function MarkLienForSecurity(ByVal pAcno As Double, ByVal pSerialNumber As Short, ByVal mSecAmt As Decimal, Optional ByVal pSpr As Integer = 0) As Boolean
        Dim objLien As bLien
        Dim mFDAcNo As Double
        Dim mDepositNumber As Integer
        Dim mIntFromLien As Short
        Dim objDeposit As bDepositMaster
        Dim mSecData As bSecurityData
        Try
            objLien = New bLien
            mSecData = New bSecurityData
            'Extracting Data for FDAcno And FdNumber from SecurityData
            'FD A/c No
            If (mSecData.GetRecord(Me.BranchCode, pAcno, Me.LimitNumber, pSerialNumber, 1)) Then
                mFDAcNo = mSecData.ValueN
            Else
                Exit Function
            End If
            'FD Number
            If (mSecData.GetRecord(Me.BranchCode, pAcno, Me.LimitNumber, pSerialNumber, 2)) Then
                mDepositNumber = mSecData.ValueN
            Else
                Exit Function
            End If
            If GetBankNature() = 11 Then
                If (mSecData.GetRecord(Me.BranchCode, pAcno, Me.LimitNumber, pSerialNumber, 12)) Then
                    mIntFromLien = mSecData.ValueN
                Else
                    mIntFromLien = 0
                End If
            End If
            With objLien
                If (objLien.GetRecordAcno(mFDAcNo, mDepositNumber, True)) Then
                    Exit Function
                End If

                .BranchCode = Me.BranchCode
                ' The noting and effective dates both use Me.DPEffectiveDate, and pSpr is recorded
                ' as both the noting operator and the supervisor.
                .NotingDate = Me.DPEffectiveDate
                .EffectiveDate = Me.DPEffectiveDate
                .Amount = mSecAmt
                .Remark = "Lien Marking against Loan Security"
                .LienForAccount = pAcno
                .NotingOpr = pSpr
                .NotingSpr = pSpr
                ' The cancellation fields start empty, with operator and supervisor set to 0, for
                ' the newly inserted lien.
                .CancelDate = System.DBNull.Value
                .CancelRemark = ""
                .CancelOpr = 0
                .CancelSpr = 0
                .Flag = 0
                .CorrectionOpr = 0
                .CorrectionSpr = 0
                .NotingCharges = 0
                .AcNo = mFDAcNo
                .DepositNumber = mDepositNumber
                .Indicator = 0
                .IntFromLien = mIntFromLien

                MarkLienForSecurity = .InsertUpdateRecordForCancellation(DataUpdateEnum.Insert)
            End With 'objLien
            ' The deposit master is updated only after the lien insert succeeds, so a failed
            ' insert leaves the deposit unchanged.
            If MarkLienForSecurity = True Then
                objDeposit = New bDepositMaster
                ' No active lien exists on the deposit at this point, so its lien amount is set
                ' to this security amount.
                If objDeposit.GetRecord(mFDAcNo, mDepositNumber, TrnFDOptionEnum.TrnFD_Lien, Nothing, 0, 0) Then
                    objDeposit.Lien = 1
                    objDeposit.LienAmount = (mSecAmt)
                    objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                End If

            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLienForrenewal", g_modName)
        Finally
            objLien = Nothing
            mSecData = Nothing
            objDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates inspection rows starting Me.InspFreq days after the working date and stepping by
    ''' InspFreq. Because the test comes at the end of the loop, at least one row is always
    ''' inserted. Example: InspFreq 30 with the year end 100 days away inserts rows due at 30, 60
    ''' and 90 days; the next date, 120 days, passes the year end and stops the loop.
    ''' </summary>
    Private Function GenerateInspectionSchedule() As Boolean
        Dim objDeposit As bInspectionTransaction
        Dim objBankParam As bBankParameters
        Dim mWorkingDate As Object
        Dim mLoopDate As Object
        Dim mYearEndDate As Object
        Try
            mYearEndDate = ""
            objDeposit = New bInspectionTransaction
            objBankParam = New bBankParameters
            If objBankParam.GetRecord Then
                mYearEndDate = objBankParam.YearEndDate
            End If
            mWorkingDate = FetchWorkingDate(Me.BranchCode)
            mLoopDate = DateAdd(DateInterval.Day, Me.InspFreq, mWorkingDate)

            Do
                With objDeposit
                    .Acno = Me.Acno
                    .CustNo = gCustomerID(Me.Acno)
                    .BranchCode = Me.BranchCode
                    .LimitNo = Me.LimitNumber
                    .SecurityCrLineNo = Me.CustCreditLineNo
                    .NextDueDate = mLoopDate
                    .Operator_Renamed = Me.Operator_Renamed
                    .EntryDate = mWorkingDate
                    .StatusInd = eAccountInspectionType.PendingForInspection
                    .Authorised = AuthorisedEnum.UnAuthorised
                    ' The loop date moves on before the insert, but NextDueDate was already
                    ' assigned, so each row keeps the current due date.
                    mLoopDate = DateAdd(DateInterval.Day, Me.InspFreq, mLoopDate)
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With 'objDeposit
            Loop Until CDate(mLoopDate) > CDate(mYearEndDate)

            GenerateInspectionSchedule = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInspectionSchedule", g_modName)
        Finally
            objBankParam = Nothing
            objDeposit = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds the FD account and deposit number the same way MarkLienForSecurity does. When a lien
    ''' exists, it sets Indicator to 9, fills the cancel remark, operator and supervisor, and saves
    ''' the change. With no lien found, the result stays False.
    ''' </summary>
    Public Function MarkLienForCancellation(ByVal pAcno As Double, ByVal pSerialNumber As Short, ByVal mSecAmt As Decimal, Optional ByVal pFromLienCancelAutho As Boolean = False) As Boolean
        Dim objLien As bLien
        Dim mFDAcNo As Double
        Dim mDepositNumber As Integer
        Dim objDeposit As bDepositMaster
        Dim mDTLien As DataTable
        Dim mSecData As bSecurityData

        Try
            objLien = New bLien
            mSecData = New bSecurityData
            'Extracting Data for FDAcno And FdNumber from SecurityData
            'FD A/c No
            If (mSecData.GetRecord(Me.BranchCode, pAcno, Me.LimitNumber, pSerialNumber, 1)) Then
                mFDAcNo = mSecData.ValueN
            Else
                Exit Function
            End If
            'FD Number
            If (mSecData.GetRecord(Me.BranchCode, pAcno, Me.LimitNumber, pSerialNumber, 2)) Then
                mDepositNumber = mSecData.ValueN
            Else
                Exit Function
            End If

            With objLien
                If (objLien.GetRecordAcno(mFDAcNo, mDepositNumber, True)) Then
                    objLien.Indicator = 9
                    objLien.CancelRemark = "Limit No. " & Me.LimitNumber & " For A/c " & Me.Acno & " Deleted"
                    objLien.CancelOpr = Me.Operator_Renamed
                    objLien.CancelSpr = Me.Supervisor
                    MarkLienForCancellation = objLien.InsertUpdateRecordForCancellation(DataUpdateEnum.Update)
                End If
                ' Unless called from lien-cancel authorisation, the deposit's Lien flag is cleared
                ' only when no lien references remain for the deposit and the cancellation above
                ' succeeded.
                If pFromLienCancelAutho = False Then
                    mDTLien = objLien.GetLienRefList(mFDAcNo, mDepositNumber)
                    'Marking FDRMAster Unlien
                    If IsNothing(mDTLien) OrElse mDTLien.Rows.Count = 0 Then
                        If MarkLienForCancellation = True Then
                            objDeposit = New bDepositMaster
                            objDeposit.DoNotFillOtherProperties = True
                            If objDeposit.GetRecord(mFDAcNo, mDepositNumber, TrnFDOptionEnum.TrnFD_Lien, Nothing, 0, 0) Then
                                objDeposit.Lien = 0
                                objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End If
                    End If
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLienForCancellation", g_modName)
        Finally
            objLien = Nothing
            mSecData = Nothing
            objDeposit = Nothing
        End Try
    End Function
End Class
