' Business-layer operations for LC records that delegate reads and writes to the dLCMaster data
' class and wrap any exception with LANVOVEXError, passing the method name and this module's name.
' The amend table and the unauthorised list are plain pass-throughs to the data class.
' Authorisation loads the LC row and, when LimitType is 3, checks the linked account's
' withdrawable fund. It then runs VoucherPosting with True, PassRecord1, and VoucherPosting with
' False, and finally creates, enlarges or releases an account freeze record. For non-cancellation
' modules the freeze step reads this instance's ModuleId and FreezAuto members rather than the
' parameters, while cancellation reads FreezAuto from the loaded row.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bLCMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError by every method here so that wrapped errors name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLCMaster"

    ''' <summary>
    ''' Returns the data class's amend table unchanged.
    ''' </summary>
    Public Function GetAmendTable() As System.Data.DataTable
        Dim aDaLCMaster As Solroza.Banking.CBS.CBSData.dLCMaster
        Try
            aDaLCMaster = New Solroza.Banking.CBS.CBSData.dLCMaster
            GetAmendTable = aDaLCMaster.GetAmendTable()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmendTable", gModuleName)
        Finally
            aDaLCMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the unauthorised LC records for the given module type straight from the data class.
    ''' </summary>
    Public Function GetUnAuthoriseRecordList(ByVal pModuleId As LC_Module_Type) As System.Data.DataTable
        Dim aDaLCMaster As Solroza.Banking.CBS.CBSData.dLCMaster
        Try
            aDaLCMaster = New Solroza.Banking.CBS.CBSData.dLCMaster
            GetUnAuthoriseRecordList = aDaLCMaster.GetUnAuthoriseRecordList(pModuleId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName)
        Finally
            aDaLCMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises one LC record. Returns True only when every step succeeds. A balance shortfall
    ''' returns False with mErrorStr set, and a failed posting or PassRecord1 returns False with
    ''' whatever VoucherPosting left in mErrorStr. Exceptions are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function PassRecord(ByVal pBranchId As Integer, ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type, ByVal pSupervisor As Integer, _
                            ByVal pAuthoDate As Object, ByVal pAuthoNode As Integer, ByRef mErrorStr As String) As Boolean
        ' The data-layer object is created here, used for GetLcOpenTable, and replaced before
        ' PassRecord1.
        Dim aDaLCMaster As New Solroza.Banking.CBS.CBSData.dLCMaster
        Dim aLCDataTable As System.Data.DataTable
        Dim aAmount As Double
        Dim aDaACAcFreez As Solroza.Banking.CBS.CBSData.dAccountFreez
        Dim aBACcountfreeze As bAccountFreez
        aLCDataTable = New System.Data.DataTable
        aAmount = 0
        Dim mSql As String
        mSql = ""
        Try
            ' Only the first row of this table is used below. An empty result makes Rows(0) throw,
            ' and that error is wrapped in the Catch.
            aLCDataTable = aDaLCMaster.GetLcOpenTable(pLcNo, pModuleId)
            ' Non-numeric LimitType counts as 0, so only a numeric 3 enables the balance check and
            ' the later freeze step.
            If IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("LimitType")), 0, aLCDataTable.Rows(0).Item("LimitType")) = 3 Then
                If pModuleId = LC_Module_Type.LC_Account_Open Then
                    ' For an opening, the full LC Amount is the sum to be frozen and must not
                    ' exceed the account's withdrawable fund. If the account record is not found,
                    ' the check is skipped.
                    aAmount = IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("Amount")), 0, aLCDataTable.Rows(0).Item("Amount"))
                    Dim aBaAC As New bAccountMaster
                    If aBaAC.GetRecord(IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("AcNo")), 0, aLCDataTable.Rows(0).Item("AcNo")), True) Then
                        If aAmount > aBaAC.WithdrawableFund Then
                            mErrorStr = "Not Enough Balance For Account Freezing"
                            Return False
                        End If
                    End If
                ElseIf pModuleId = LC_Module_Type.Amendment Then
                    ' For an amendment only the change DAmount is checked, and only when positive.
                    ' For example, DAmount 5000 against a withdrawable fund of 3000 returns False,
                    ' while a negative or zero DAmount always passes.
                    aAmount = IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("DAmount")), 0, aLCDataTable.Rows(0).Item("DAmount"))
                    Dim aBaAC As New bAccountMaster
                    If aBaAC.GetRecord(IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("AcNo")), 0, aLCDataTable.Rows(0).Item("AcNo")), True) Then
                        If aAmount > 0 Then
                            If aAmount > aBaAC.WithdrawableFund Then
                                mErrorStr = "Not Enough Balance For Account Freezing"
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            ' A failed posting leaves the function with its default False result and mErrorStr as
            ' VoucherPosting set it; nothing after this point runs.
            If Not VoucherPosting(pBranchId, pModuleId, aLCDataTable, True, pSupervisor, pAuthoNode, mErrorStr) Then Exit Function
            aDaLCMaster = New Solroza.Banking.CBS.CBSData.dLCMaster
            ' For a cancellation, GetRecord loads this instance's fields first, and RemAmount is
            ' copied into RemAmountOrg before PassRecord1 runs.
            If pModuleId = LC_Module_Type.Cancellation Then
                GetRecord(pLcNo, LC_Module_Type.Cancellation, False)
                RemAmountOrg = RemAmount
            End If
            ' PassRecord1 sits between the two VoucherPosting calls, so the True posting always
            ' precedes it and the False posting only follows a successful PassRecord1.
            If Not aDaLCMaster.PassRecord1(pBranchId, pLcNo, pModuleId, pSupervisor, pAuthoDate, pAuthoNode, aLCDataTable) Then Exit Function
            If Not VoucherPosting(pBranchId, pModuleId, aLCDataTable, False, pSupervisor, pAuthoNode, mErrorStr) Then Exit Function
            'Freeze or unfreeze Amount
            If IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("LimitType")), 0, aLCDataTable.Rows(0).Item("LimitType")) = 3 Then
                ' aAmount is still the value from the balance check. For module types other than
                ' opening and amendment it stays 0.
                aBACcountfreeze = New bAccountFreez
                With aBACcountfreeze
                    If pModuleId <> LC_Module_Type.Cancellation Then
                        ' The branch is chosen by the instance's ModuleId, not by pModuleId: 0
                        ' creates a freeze, 1 adds to the existing one and 2 releases it.
                        If ModuleId = 0 Then
                            .AcNo = aLCDataTable.Rows(0).Item("AcNo")
                            ' The freeze is written already authorised (FreezAuthorised 1, Status
                            ' 0) by the supervisor, using the LC date as the freeze date.
                            .FreezingInd = 99
                            .FreezingAmount = aAmount
                            .FreezDate = aLCDataTable.Rows(0).Item("LCDate")
                            .FreezReason = "Freeze Amount Against LC Opening"
                            .FreezOperator = pSupervisor
                            .FreezEntryNode = pAuthoNode
                            .FreezEntrytime = Now
                            .Status = 0
                            .FreezAuthorised = 1
                            .FreezSupervisor = pSupervisor
                            .FreezAuthoNode = pAuthoNode
                            .FreezAuthorisetime = Now
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' The Auto key of the new freeze is stored on the lcmaster row
                                ' matched by LC number and LC date, so later amendments and
                                ' cancellations can find it through FreezAuto.
                                mSql = "Update lcmaster set FreezAuto = " & .Auto & "  where lcno = '" & pLcNo & _
                                "'  and LcDate = '" & CType(aDaLCMaster, DataCommon).GetDateStringForSQL(aLCDataTable.Rows(0).Item("LCDate"), False) & "'"
                                Dim CLoanDetails As New dLoanDetails : CLoanDetails.executeQueryNew(mSql, True, 180)

                                ' The account's freeze details are updated only after the freeze
                                ' insert succeeds. A failed insert skips both this and the
                                ' lcmaster update, yet the function still returns True.
                                aDaACAcFreez = New Solroza.Banking.CBS.CBSData.dAccountFreez
                                aDaACAcFreez.UpdateAccountFeezDetails(.AcNo, .FreezingInd, .FreezingAmount, .gBaseType(.AcNo), False, False, pSupervisor, pAuthoNode, Entry_Operator)
                                CLoanDetails = Nothing
                            End If
                        ElseIf ModuleId = 1 Then
                            ' FreezAuto is this instance's member. For example, an existing freeze
                            ' of 10000 with aAmount 2000 becomes 12000, and the account details
                            ' receive only the 2000 difference.
                            If .GetRecordByAuto(FreezAuto) Then
                                .FreezingAmount = .FreezingAmount + aAmount
                                .FreezOperator = pSupervisor
                                .FreezEntryNode = pAuthoNode
                                .FreezEntrytime = Now
                                .Status = 0
                                .FreezAuthorised = 1
                                .FreezSupervisor = pSupervisor
                                .FreezAuthoNode = pAuthoNode
                                .FreezAuthorisetime = Now
                                If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                                    aDaACAcFreez = New Solroza.Banking.CBS.CBSData.dAccountFreez
                                    aDaACAcFreez.UpdateAccountFeezDetails(.AcNo, .FreezingInd, aAmount, .gBaseType(.AcNo), False, False, pSupervisor, pAuthoNode, Entry_Operator)
                                End If
                            End If
                        ElseIf ModuleId = 2 Then
                            ' Releases the whole freeze: Status becomes 1 and the account details
                            ' are reduced by the full frozen amount.
                            If .GetRecordByAuto(FreezAuto) Then
                                .UnFreezDate = pAuthoDate
                                .UnFreezReason = "LC Cancellation"
                                .UnFreezOperator = pSupervisor
                                .UnFreezEntryNode = pAuthoNode
                                .UnFreezEntrytime = Now
                                .Status = 1
                                .UnFreezAuthorised = 1
                                .UnFreezSupervisor = pSupervisor
                                .UnFreezAuthoNode = pAuthoNode
                                .UnFreezAuthorisetime = Now
                                If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                                    aDaACAcFreez = New Solroza.Banking.CBS.CBSData.dAccountFreez
                                    aDaACAcFreez.UpdateAccountFeezDetails(.AcNo, 0, -.FreezingAmount, .gBaseType(.AcNo), False, False, pSupervisor, pAuthoNode, Entry_Operator)
                                End If
                            End If
                        End If
                    Else
                        'Un freez Amount
                        If .GetRecordByAuto(aLCDataTable.Rows(0).Item("FreezAuto")) Then
                            ' Cancellation compares the freeze with the row's Amount. If they are
                            ' equal, the freeze is released with Status 1; otherwise only that
                            ' Amount is taken off. For example, a freeze of 10000 cancelled by
                            ' 4000 leaves 6000 frozen with Status still 0.
                            If .FreezingAmount = IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("Amount")), 0, aLCDataTable.Rows(0).Item("Amount")) Then
                                .UnFreezDate = pAuthoDate
                                .UnFreezReason = "Bill Delivery Complete"
                                .UnFreezOperator = pSupervisor
                                .UnFreezEntryNode = pAuthoNode
                                .UnFreezEntrytime = Now
                                .Status = 1
                                .UnFreezAuthorised = 1
                                .UnFreezSupervisor = pSupervisor
                                .UnFreezAuthoNode = pAuthoNode
                                .UnFreezAuthorisetime = Now
                            Else
                                .FreezingAmount -= IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("Amount")), 0, aLCDataTable.Rows(0).Item("Amount"))
                                .FreezOperator = pSupervisor
                                .FreezEntryNode = pAuthoNode
                                .FreezEntrytime = Now
                                .Status = 0
                                .FreezAuthorised = 1
                                .FreezSupervisor = pSupervisor
                                .FreezAuthoNode = pAuthoNode
                                .FreezAuthorisetime = Now
                            End If
                            ' In both cases the account freeze details are reduced by the row's
                            ' Amount, with non-numeric values treated as 0.
                            If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                                aDaACAcFreez = New Solroza.Banking.CBS.CBSData.dAccountFreez
                                aDaACAcFreez.UpdateAccountFeezDetails(.AcNo, 0, -IIf(Not IsNumeric(aLCDataTable.Rows(0).Item("Amount")), 0, aLCDataTable.Rows(0).Item("Amount")), .gBaseType(.AcNo), False, False, pSupervisor, pAuthoNode, Entry_Operator)
                            End If
                        End If
                    End If
                End With
            End If
            ' Reached only when both postings and PassRecord1 succeed, whether or not any freeze
            ' update succeeded.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRecord", gModuleName)
        Finally
            ' The Finally block clears the local references whether the method returns or throws.
            aDaLCMaster = Nothing
            aBACcountfreeze = Nothing
            aDaACAcFreez = Nothing
        End Try
    End Function
End Class
