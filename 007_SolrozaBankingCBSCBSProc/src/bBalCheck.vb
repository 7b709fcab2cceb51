' Runs the balance-check steps of branch day processing through the dBalCheck data object. It
' builds balance-check records for GL/PL, account-master and deposit accounts, reads and deletes
' them for a working date, seals the day, and recomputes an account's clear balance from credit
' and debit totals. Each public method creates a new dBalCheck in the shared field objBalCheck, so
' no method relies on an earlier call having set it. UpdateBalance also loads the account through
' bAccounts or bDepositMaster and writes the new balance back through that record's
' InsertUpdateRecord. Failures are rethrown wrapped by LANVOVEXError with the method and module
' name.
Option Strict Off
Option Explicit On

Public Class bBalCheck
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalCheck"
    Dim objBalCheck As Solroza.Banking.CBS.CBSData.dBalCheck
    Dim objAccts As bAccounts

    Public strBalCheck As String
    Public Event Process(ByRef pAcNo As Double, ByRef pDepositNumber As Short)
    ''' <summary>
    ''' Raised by DaySeal with a progress message before the data-layer seal runs, so listeners can
    ''' show the current step.
    ''' </summary>
    Public Event NotifyMsg(ByRef pMsg As Object)

    ''' <summary>
    ''' Used by UpdateBalance, which replaces it on each call with the open balance-check row for
    ''' the account and sets it to Nothing in Finally.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Function DaySeal(ByRef WorkingDate As Date) As Boolean
        Dim objBranchDayEnd As bBranchDayEnd
        Try

            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck

            RaiseEvent NotifyMsg("Transfer Account Balance Into Balances")

            objBalCheck.DaySeal(WorkingDate)

            objBalCheck = Nothing
            objBranchDayEnd = New bBranchDayEnd
            ' Statement-printing accounts are fetched only after the seal, for the same working
            ' date.
            DaySeal = objBranchDayEnd.GetTodayStmtPrnAcs(WorkingDate, Nothing)
            objBranchDayEnd = Nothing
            ' The method reports True whenever neither call throws.
            DaySeal = True
        Catch excep As Exception
            Throw LANVOVEXError(excep, "DaySeal", gModuleName)
        End Try
    End Function
    Public Function DeleteBalCheckRecords(ByVal WorkingDate As Date) As Boolean
        Try

            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck
            Return objBalCheck.DeleteBalCheckRecords(WorkingDate)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "DeleteBalCheckRecords", gModuleName)
        End Try
    End Function

    Public Function GLPLMinMaxBalChecking() As DataTable
        Try

            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck
            Return objBalCheck.GLPLMinMaxBalChecking()

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GLPLMinMaxBalChecking", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Creates records in a fixed order: GL/PL, account master, then deposits. Returns True only
    ''' when all three calls succeed.
    ''' </summary>
    Public Function CreateBalCheckRecords(ByVal WorkingDate As Date) As Boolean
        Dim bResult As Boolean
        Try

            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck
            bResult = objBalCheck.CreateBalCheckRecordsForGLPL(WorkingDate)
            ' Each data call is the left operand of a non-short-circuiting And, so all three
            ' record sets are still created after an earlier call returns False.
            bResult = objBalCheck.CreateBalCheckRecordsForAccountMaster(WorkingDate) And bResult
            bResult = objBalCheck.CreateBalCheckRecordsForDeposit(WorkingDate) And bResult
            objBalCheck = Nothing
            CreateBalCheckRecords = bResult
        Catch excep As Exception
            Throw LANVOVEXError(excep, "CreateBalCheckRecords", gModuleName)
        End Try
    End Function
    Public Function GetBalCheckRS(ByVal WorkingDate As Date) As DataTable
        Try

            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck
            GetBalCheckRS = objBalCheck.GetBalanceCheckRecords(WorkingDate)
            objBalCheck = Nothing
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBalCheckRS", gModuleName)
        End Try
    End Function

    Public Function UpdateBalance(ByVal WorkingDate As Date, ByVal pAcNo As Double, ByVal pDepositNumber As Short, ByVal TotalCredits As Decimal, ByVal TotalDebits As Decimal) As Boolean

        Dim dr As DataRow
        Dim bResult As Boolean
        Dim dOpeningBalance As Decimal
        Dim objDeposit As bDepositMaster

        Try
            rsMain = New DataTable
            objBalCheck = New Solroza.Banking.CBS.CBSData.dBalCheck
            ' gBaseType classifies the account number: 6 goes to the deposit master, any other
            ' value to bAccounts.
            If gBaseType(pAcNo) = 6 Then
                objDeposit = New bDepositMaster
                objDeposit.DoNotFillOtherProperties = True

                ' On the deposit path bResult only records whether an open balance-check row
                ' exists for the working date, and no balance is recomputed here.
                If objDeposit.GetRecord(pAcNo, pDepositNumber, Enums.EnumClass.TrnFDOptionEnum.ChkTransaction, Nothing, 0, 0.0F) Then
                    bResult = False
                    rsMain = objBalCheck.GetBalCheckOpenRecordAct(pAcNo, pDepositNumber, WorkingDate)
                    If Not rsMain Is Nothing Then
                        If rsMain.Rows.Count <> 0 Then
                            bResult = True
                        End If
                    End If
                End If
            Else
                ' objAccts is cleared in Finally, so each call builds a fresh bAccounts here.
                If objAccts Is Nothing Then objAccts = New bAccounts
                ' If the account is not found, nothing is updated and the method still returns
                ' True.
                If objAccts.GetRecord(pAcNo, pDepositNumber, 0, 0.0F, True, True) Then
                    bResult = False
                    rsMain = objBalCheck.GetBalCheckOpenRecordAct(pAcNo, pDepositNumber, WorkingDate)
                    If Not rsMain Is Nothing Then
                        If rsMain.Rows.Count <> 0 Then
                            bResult = True
                        End If
                    End If
                    ' Base type 1 updates the GL/PL record and 2 to 5 update the account master.
                    ' Example: opening 1000, credits 500, debits 200 and pending clearing 50 give
                    ' ClearBalance 1250. Without an open row the opening balance counts as 0,
                    ' giving 250.
                    If objAccts.BaseType = 1 Then
                        With objAccts.GLPL
                            If bResult Then
                                ' A DBNull opening balance is taken as 0.
                                dOpeningBalance = IIf(IsDBNull(rsMain.Rows(0)("OpeningBalance")), 0, rsMain.Rows(0)("OpeningBalance"))
                                .ClearBalance = dOpeningBalance + TotalCredits - TotalDebits - .PendingClg
                            Else
                                .ClearBalance = TotalCredits - TotalDebits - .PendingClg
                            End If
                            .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                        End With
                    ElseIf objAccts.BaseType > 1 And objAccts.BaseType < 6 Then
                        With objAccts.AccountMaster
                            ' With this bank nature, base type 5, InterestIndDr 2 and a positive
                            ' NPACode, accumulated and penal interest are not deducted, unlike the
                            ' Else branch.
                            If GetBankNature() = BankNatureEnum.AP And objAccts.BaseType = 5 And objAccts.AccountMaster.InterestIndDr = 2 And objAccts.AccountMaster.NPACode > 0 Then
                                If bResult Then
                                    dOpeningBalance = IIf(IsDBNull(rsMain.Rows(0)("OpeningBalance")), 0, rsMain.Rows(0)("OpeningBalance"))
                                    .ClearBalance = dOpeningBalance + TotalCredits - TotalDebits - .PendingClg
                                Else
                                    .ClearBalance = TotalCredits - TotalDebits - .PendingClg
                                End If
                                .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                            Else
                                If bResult Then
                                    dOpeningBalance = IIf(IsDBNull(rsMain.Rows(0)("OpeningBalance")), 0, rsMain.Rows(0)("OpeningBalance"))
                                    ' Accrued and penal interest are also deducted here: the
                                    ' figures above plus 30 accumulated and 10 penal give
                                    ' ClearBalance 1210.
                                    .ClearBalance = dOpeningBalance + TotalCredits - TotalDebits - .PendingClg - .AccumulatedInt - .PenalAccumulatedInt
                                Else
                                    .ClearBalance = TotalCredits - TotalDebits - .PendingClg - .AccumulatedInt - .PenalAccumulatedInt
                                End If
                                .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                            End If
                        End With
                    ElseIf objAccts.BaseType = 6 Then
                    End If
                End If
            End If

            UpdateBalance = True
        Catch excep As Exception
            Throw LANVOVEXError(excep, "UpdateBalance", gModuleName)
        Finally
            ' Clearing the shared fields here means no table or account object carries over to the
            ' next call, even after an exception.
            rsMain = Nothing
            objAccts = Nothing
            objBalCheck = Nothing
            objDeposit = Nothing
        End Try



    End Function
   
End Class
