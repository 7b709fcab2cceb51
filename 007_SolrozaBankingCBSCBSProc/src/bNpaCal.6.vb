' Reverses accounts out of NPA and applies received or reversed amounts to their pending interest
' rows, all inside the partial bNpaCal class. UpdateNpaRevers resets the account's interest rows
' through dInterestMaster. It then zeroes the latest provision record of each of three kinds,
' subtracts each provision from a matching class-level running total, and writes every step to a
' daily log file. InterestReceiveCheck finds accounts with pending interest, hands the received
' amount to IntMasterReceive, and then runs interestReversCheck, which does the same lookup with
' the reversal flag and calls IntMasterReve. NpaAcCachReceive reruns npaCalculation for one
' account or for every account the data layer reports. The remaining methods create a data object,
' return its table, and rethrow failures wrapped by LANVOVEXError.
Imports System.Math
Imports Solroza.Banking.CBS.CBSData.dNpaCal
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNpaCal
    Inherits BusinessCommon
    '==========================================================> /NPA CALCULATION AREA /
    ''' <summary>
    ''' Needs drMain, WDate and UserId set beforehand. UserId must convert with CInt, or the call
    ''' throws. Reverses the three provision types (1, 2, 3) for drMain("Acno"). Each type is
    ''' handled independently, and a missing record just skips it.
    ''' </summary>
    Private Function UpdateNpaRevers() As Boolean
        Dim fn As Integer
        Dim dNpa As CBSData.dInterestMaster
        Dim lNpa As bInterestMaster
        Dim bNpaProv As bNpaProvisionMaster
        Dim NetAmountProv As Decimal
        Dim s As Short
        Dim ProvAutoNo As Integer
        Try
            UpdateNpaRevers = False
            bNpaProv = New bNpaProvisionMaster
            lNpa = New bInterestMaster
            fn = FreeFile()
            ' The log name is the application folder plus "NPAREV" plus today's date as ddMMyy, so
            ' there is one file per calendar day. Append mode lets repeated runs on the same day
            ' add to it.
            FileOpen(fn, My.Application.Info.DirectoryPath & "\" & "NPAREV" & Format(Now, "ddMMyy") & ".Log", OpenMode.Append)
            ' Space(80) with every blank replaced by '#' gives a row of 80 hash marks that opens
            ' each account's block in the log.
            PrintLine(fn, Replace((Space(80)), " ", "#"))
            PrintLine(fn, "Acno" & " : - " & drMain("Acno"))
            dNpa = New CBSData.dInterestMaster
            ' s holds the row count returned by UpdateNpaIntToNormal and is used only in the log
            ' lines. dNpa is released right after the call.
            s = dNpa.UpdateNpaIntToNormal(drMain("Acno"))
            dNpa = Nothing
            PrintLine(fn, "NPA Date & Status update in  " & CStr(s) & " rows ")
            '==========================================================================================================================
            PrintLine(fn, "Turn Npa :- ")
            ' getPrevProvisionAuto gives the key of the prior provision record for this account
            ' and kind 1. A value of 0 or less means there is none, and the whole block is
            ' skipped.
            ProvAutoNo = bNpaProv.getPrevProvisionAuto(drMain("Acno"), 1) 'For Interest Rev
            PrintLine(fn, "NPA Date & Status update in  " & CStr(s) & " rows ")
            '==========================================================================================================================
            NetAmountProv = 0
            ' AndAlso makes sure GetRecord runs only for a positive key. GetRecord loads the
            ' record into bNpaProv's properties, which are then edited and written back with
            ' InsertUpdateRecord.
            If ProvAutoNo > 0 AndAlso bNpaProv.GetRecord(ProvAutoNo) Then
                PrintLine(fn, "Provision Auto  :- " & ProvAutoNo & " Amount :- " & bNpaProv.Provision)
                PrintLine(fn, "Provision Date Rev:- " & WDate)
                ' PrintLine gets three separate arguments here, so the old ReversAmount, " New "
                ' and Provision are written into successive print zones rather than joined as one
                ' string.
                PrintLine(fn, "Provision Rev amount :- " & bNpaProv.ReversAmount, " New ", bNpaProv.Provision)
                NetAmountProv = bNpaProv.NetAmount
                ' The class-level total drops by the full provision; a total of 500 with a
                ' provision of 120 leaves 380. The subtraction comes before the save, so it stays
                ' in effect even when the save fails and the method returns False.
                TurnNpaInterestProvisionCr = TurnNpaInterestProvisionCr - bNpaProv.Provision
                bNpaProv.NetAmount = 0
                bNpaProv.LastDateofRevers = WDate
                ' Setting ReversAmount to the whole Provision, with NetAmount at zero and
                ' LastDateofRevers at WDate, records the entire provision as reversed on the
                ' working date.
                bNpaProv.ReversAmount = bNpaProv.Provision
                bNpaProv.Operator_Renamed = CInt(UserId)
                ' A failed update returns the default False at once and leaves the later kinds
                ' untouched. Kinds already saved stay saved, since nothing here undoes them.
                If Not bNpaProv.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Exit Function
                End If
            End If
            '=======================================================================================================
            PrintLine(fn, "Amount :- ")
            ' Kind 2 goes through the same steps as kind 1 but reduces NpaPrincipalProvisionCr.
            ProvAutoNo = bNpaProv.getPrevProvisionAuto(drMain("Acno"), 2) 'For Principal Rev
            NetAmountProv = 0
            If ProvAutoNo > 0 Then
                If bNpaProv.GetRecord(ProvAutoNo) Then
                    PrintLine(fn, "Provision Auto  :- " & ProvAutoNo & " Amount :- " & bNpaProv.Provision)
                    PrintLine(fn, "Provision Date Rev:- " & WDate)
                    PrintLine(fn, "Provision Rev amount :- " & bNpaProv.ReversAmount, " New ", bNpaProv.Provision)
                    NetAmountProv = bNpaProv.NetAmount
                    NpaPrincipalProvisionCr = NpaPrincipalProvisionCr - bNpaProv.Provision
                    bNpaProv.NetAmount = 0
                    bNpaProv.LastDateofRevers = WDate
                    bNpaProv.ReversAmount = bNpaProv.Provision
                    bNpaProv.Operator_Renamed = CInt(UserId)
                    If Not bNpaProv.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Exit Function
                    End If
                End If
            End If
            '=======================================================================================================
            PrintLine(fn, "Interest :- ")
            ' Kind 3 reduces NpaInterestProvisionCr. Apart from the order of its property
            ' assignments, it matches the two blocks above.
            ProvAutoNo = bNpaProv.getPrevProvisionAuto(drMain("Acno"), 3)
            NetAmountProv = 0
            If ProvAutoNo > 0 Then
                If bNpaProv.GetRecord(ProvAutoNo) Then
                    PrintLine(fn, "Provision Auto  :- " & ProvAutoNo & " Amount :- " & bNpaProv.Provision)
                    PrintLine(fn, "Provision Date Rev:- " & WDate)
                    PrintLine(fn, "Provision Rev amount :- " & bNpaProv.ReversAmount, " New ", bNpaProv.Provision)
                    NetAmountProv = bNpaProv.NetAmount
                    NpaInterestProvisionCr = NpaInterestProvisionCr - bNpaProv.Provision
                    bNpaProv.NetAmount = 0
                    bNpaProv.Operator_Renamed = CInt(UserId)
                    bNpaProv.LastDateofRevers = WDate
                    bNpaProv.ReversAmount = bNpaProv.Provision
                    If Not bNpaProv.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Exit Function
                    End If
                End If
            End If
            '=======================================================================================================
            PrintLine(fn, Replace((Space(80)), " ", "-"))
            FileClose(fn)
            ' True is reached only when no update among the three kinds failed. A kind with no
            ' prior record counts as done.
            UpdateNpaRevers = True
        Catch ex As Exception
            ' Every failure is wrapped by LANVOVEXError with the method and module name, then
            ' rethrown. Callers only see False for failed updates.
            Throw LANVOVEXError(ex, "UpdateNpaRevers", g_modName)
        Finally
            ' fn is nonzero only once FreeFile has run, so the log is closed here only if it was
            ' opened.
            If fn > 0 Then FileClose(fn)
            If bNpaProv IsNot Nothing Then bNpaProv = Nothing
            If dNpa IsNot Nothing Then dNpa = Nothing
            If lNpa IsNot Nothing Then lNpa = Nothing
        End Try
    End Function
    ''' <summary>
    ''' With Acno 0, npaCalculation runs for each account returned by CheckNpaAcRecovery, with that
    ''' account as both start and end. Otherwise it runs once. The first call that returns False
    ''' stops the loop, so the remaining accounts are not processed and the result is False.
    ''' </summary>
    Public Function NpaAcCachReceive(ByRef WorkingDate As DateTime, ByRef mUserId As Integer,
                        Optional ByRef Acno As Double = 0) As Boolean
        Dim dmp As CBSData.dAccounts
        Dim rsPending As DataTable
        Dim da As CBSData.dNpaCal
        Dim Dtr As DataRow
        Try
            NpaAcCachReceive = False
            rsPending = New DataTable
            dmp = New CBSData.dAccounts
            da = New CBSData.dNpaCal
            If IsNothing(Acno) Then Acno = 0
            If Acno = 0 Then
                rsPending = da.CheckNpaAcRecovery()
                For Each Dtr In rsPending.Rows
                    If Not npaCalculation(WorkingDate, 0, Dtr("Acno"), Dtr("Acno"), False, False, mUserId) Then Exit Function
                Next
            Else
                ' In single-account mode the start account comes from drMain("Acno") and the end
                ' from the Acno argument, so drMain must already hold a row.
                If Not npaCalculation(WorkingDate, 0, drMain("Acno"), Acno, False, False, mUserId) Then Exit Function
            End If
            NpaAcCachReceive = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NpaAcCachReceive", g_modName)
        Finally
            If dmp IsNot Nothing Then dmp = Nothing
            If da IsNot Nothing Then da = Nothing
            If rsPending IsNot Nothing Then rsPending = Nothing
        End Try
    End Function
    Private Function NpaIntRevers(ByRef Acno As Double) As Boolean
        NpaIntRevers = False
    End Function
    ''' <summary>
    ''' Moves an account's interest rows into NPA state. Each pass loads a row with getRecordTop,
    ''' sets status 7, Npastatus 2 and the class-level NpaDate, and saves it. The loop ends only
    ''' when getRecordTop returns False, so each save must take the row out of what getRecordTop
    ''' selects. A failed save returns False.
    ''' </summary>
    Private Function InterestToNpaInt(ByRef Acno As Double, ByRef WorkingDate As DateTime) As Boolean
        Dim dpc As bInterestMaster
        Dim dn As bNPAIntMaster
        Try
            InterestToNpaInt = False
            dn = New bNPAIntMaster
            dpc = New bInterestMaster
            Do While dpc.getRecordTop(Acno)
                dpc.Status = 7
                dpc.NpaDate = NpaDate
                dpc.Npastatus = 2
                If Not dpc.InsertUpdateRecord(DataUpdateEnum.Update) Then Exit Function
            Loop
            InterestToNpaInt = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InterestToNpaInt", g_modName)
        Finally
            If dn IsNot Nothing Then dn = Nothing
            If dpc IsNot Nothing Then dpc = Nothing
        End Try
    End Function
    Public Function NpaAlertCalculation(ByRef blndata As Boolean, ByVal period As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal NpaCancel As Boolean, ByVal rsAlert As DataTable, ByVal MaxRec As Integer, ByVal WorkingDate As DateTime, ByVal userid As String, ByVal terminalid As Integer, ByVal pblBankName As String, ByVal pblCityName As String, ByVal pblbranchname As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

    End Function
    Public Function GetNpaResionList() As DataTable
        Dim da As CBSData.dNpaCal
        Try
            da = New CBSData.dNpaCal
            ' ListAll asks the data layer for the full reason list, not a filtered one.
            Return da.GetNpaReasionList(myListOptions.ListAll)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaResionList", g_modName)
        Finally
            If da IsNot Nothing Then da = Nothing
        End Try
    End Function
    Public Function GetNpaCodeList() As DataTable
        Dim da As CBSData.dNpaCal
        Try
            da = New CBSData.dNpaCal
            ' Same pattern as the reason list, returning every NPA code row.
            Return da.GetNpaCodeList(myListOptions.ListAll)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaCodeList", g_modName)
        Finally
            If da IsNot Nothing Then da = Nothing
        End Try
    End Function
    'From Loan Management
    Public Function GetLDRecordSet(ByRef StAcno As Double, ByRef EndAcno As Double) As DataTable
        Dim dln As CBSData.dNpaCal
        Try
            dln = New CBSData.dNpaCal
            ' The account range is passed to the data layer unchanged, and its table is returned
            ' as is.
            Return dln.GetLDRecordSet(StAcno, EndAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLDRecordSet", g_modName)
        Finally
            If dln IsNot Nothing Then dln = Nothing
        End Try
    End Function
    'Interest & NPA Receive Common
    Public Function InterestReceiveCheck(ByRef BrCode As Integer, ByRef mUserId As Integer,
                        Optional ByRef Acno As Double = 0) As Boolean
        '1)get the intpaid Using CBSData.dNpaCal.IntReceiveCheck()
        '2)get the pending interest from bInterestMaster.getIntPending
        '       Update the interest master and table
        Dim da As CBSData.dNpaCal
        Dim WorkingDate As Date
        Dim rs As DataTable
        Dim Dtr As DataRow
        Dim intPaid As Decimal
        Dim im As bInterestMaster
        Dim intPending As Decimal
        Dim dn As bNPAIntMaster
        Try
            InterestReceiveCheck = False
            ' The working date is looked up from the branch code, so callers pass a branch rather
            ' than a date.
            WorkingDate = FetchWorkingDate(BrCode)
            rs = New DataTable

            If IsNothing(Acno) Then Acno = 0
            If Acno = 0 Then
                da = New CBSData.dNpaCal
                ' The False flag marks this as the receive pass. interestReversCheck makes the
                ' same call with True, and that flag is the only difference in how the two passes
                ' pick accounts.
                rs = da.IntReceiveCheck(WorkingDate, False)
                da = Nothing
                For Each Dtr In rs.Rows
                    intPaid = Dtr("recamt")
                    im = New bInterestMaster
                    intPending = im.getIntPending(Dtr("Acno"), CBSData.dInterestMaster.IntPendingType.IntAll)
                    im = Nothing

                    ' Accounts with no pending interest are skipped, so a receipt on a settled
                    ' account changes nothing.
                    If intPending > 0 Then
                        If Not IntMasterReceive(Dtr("Acno"), WorkingDate, intPaid) Then Exit Function
                    End If
                Next
            Else
                im = New bInterestMaster
                intPending = im.getIntPending(Acno, CBSData.dInterestMaster.IntPendingType.IntAll)
                im = Nothing
                If intPending > 0 Then
                    ' In single-account mode the amount is 0. IntMasterReceive then takes the
                    ' first row as fully covered, adds nothing, stamps only LastDtRec on that row
                    ' and stops.
                    If Not IntMasterReceive(Acno, WorkingDate, 0) Then Exit Function
                End If
            End If
            'Interest Reversal if Shown In Bal But Not In Ledger
            'Update in bInterestMaster
            Call interestReversCheck(BrCode, mUserId, Acno)
            '=====================================================
            InterestReceiveCheck = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InterestReceiveCheck", g_modName)
        Finally
            If da IsNot Nothing Then da = Nothing
            WorkingDate = Nothing
            If im IsNot Nothing Then im = Nothing
            If dn IsNot Nothing Then dn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Spreads Amount over the account's interest rows in the order IntReceiveOnMaster returns
    ''' them. For example, 150 against rows with net 100 and 80: the first row gets AmountRec +100
    ''' and net 0, leaving 50. The second row has 80 ≥ 50, so it gets AmountRec +50 and net 30, and
    ''' the loop stops. Amount is ByRef, so a variable passed in is reduced by every row paid in
    ''' full.
    ''' </summary>
    Private Function IntMasterReceive(ByRef Acno As Double, ByRef WorkingDate As Date, ByRef Amount As Decimal) As Boolean
        Dim rs As DataTable
        Dim dmp As CBSData.dAccounts
        Dim Dtr As DataRow
        Dim dp As bInterestMaster
        Try
            IntMasterReceive = False
            rs = New DataTable
            dmp = New CBSData.dAccounts
            dp = New bInterestMaster

            rs = dp.IntReceiveOnMaster(Acno)

            For Each Dtr In rs.Rows
                ' Rows whose GetRecord fails are skipped without changing Amount.
                If dp.GetRecord(Dtr("Auto")) Then
                    If dp.NetAmount >= Amount Then
                        dp.AmountRec = dp.AmountRec + Amount
                        ' LastDtRec receives the working date as dd-MMM-yyyy text, not as a Date
                        ' value.
                        dp.LastDtRec = Format(WorkingDate, "dd-MMM-yyyy")
                        dp.NetAmount = dp.NetAmount - Amount
                        If Not dp.InsertUpdateRecord(DataUpdateEnum.Update) Then Exit Function
                        Exit For
                    Else
                        dp.AmountRec = dp.AmountRec + dp.NetAmount
                        dp.LastDtRec = Format(WorkingDate, "dd-MMM-yyyy")
                        Amount = Amount - dp.NetAmount
                        dp.NetAmount = 0
                        If Not dp.InsertUpdateRecord(DataUpdateEnum.Update) Then Exit Function
                    End If
                End If
            Next
            ' If Amount exceeds the total net of all rows, the excess stays in Amount and the
            ' method still returns True.
            IntMasterReceive = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IntMasterReceive", g_modName)
        Finally
            If dmp IsNot Nothing Then dmp = Nothing
            If dp IsNot Nothing Then dp = Nothing
            If rs IsNot Nothing Then rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same allocation as IntMasterReceive, including the ByRef Amount and the early stop
    ''' once a row covers the rest. It works on NPA interest rows, loaded through bNPAIntMaster and
    ''' listed by NPAIntReceiveOnMaster.
    ''' </summary>
    Private Function NpaIntMasterReceive(ByRef Acno As Double, ByRef WorkingDate As Date, ByRef Amount As Decimal) As Boolean
        Dim rs As DataTable
        Dim dmp As CBSData.dAccounts
        Dim Dtr As DataRow
        Dim dp As bNPAIntMaster
        Try
            NpaIntMasterReceive = False
            rs = New DataTable
            dmp = New CBSData.dAccounts
            dp = New bNPAIntMaster

            rs = dp.NPAIntReceiveOnMaster(Acno)

            For Each Dtr In rs.Rows
                If dp.GetRecord(Dtr("Auto")) Then
                    If dp.NetAmount >= Amount Then
                        dp.AmountRec = dp.AmountRec + Amount
                        dp.LastDtRec = Format(WorkingDate, "dd-MMM-yyyy")
                        dp.NetAmount = dp.NetAmount - Amount
                        If Not dp.InsertUpdateRecord(DataUpdateEnum.Update) Then Exit Function
                        Exit For
                    Else
                        dp.AmountRec = dp.AmountRec + dp.NetAmount
                        dp.LastDtRec = Format(WorkingDate, "dd-MMM-yyyy")
                        Amount = Amount - dp.NetAmount
                        dp.NetAmount = 0
                        If Not dp.InsertUpdateRecord(DataUpdateEnum.Update) Then Exit Function
                    End If
                End If
            Next
            NpaIntMasterReceive = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NpaIntMasterReceive", g_modName)
        Finally
            If dmp IsNot Nothing Then dmp = Nothing
            If dp IsNot Nothing Then dp = Nothing
            If rs IsNot Nothing Then rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like InterestReceiveCheck but with the reversal flag set, and sends each account's
    ''' amount to IntMasterReve instead of IntMasterReceive. It does not call back into
    ''' InterestReceiveCheck.
    ''' </summary>
    Private Function interestReversCheck(ByRef BrCode As Integer, ByRef mUserId As Integer,
                    Optional ByRef Acno As Double = 0) As Boolean
        Dim da As CBSData.dNpaCal
        Dim WorkingDate As Date
        Dim rs As DataTable
        Dim Dtr As DataRow
        Dim intPaid As Decimal
        Dim im As bInterestMaster
        Dim intPending As Decimal
        Dim dn As bNPAIntMaster
        Try
            interestReversCheck = False
            WorkingDate = FetchWorkingDate(BrCode)
            rs = New DataTable

            If IsNothing(Acno) Then Acno = 0
            If Acno = 0 Then
                da = New CBSData.dNpaCal
                ' Passing True selects the rows for the reversal pass, while the receive pass
                ' passes False. Each row's recamt becomes the amount handed on.
                rs = da.IntReceiveCheck(WorkingDate, True)
                da = Nothing
                For Each Dtr In rs.Rows
                    intPaid = Dtr("recamt")
                    im = New bInterestMaster
                    intPending = im.getIntPending(Dtr("Acno"), CBSData.dInterestMaster.IntPendingType.IntAll)
                    im = Nothing

                    If intPending > 0 Then
                        If Not IntMasterReve(Dtr("Acno"), WorkingDate, intPaid) Then Exit Function
                    End If
                Next
            Else
                im = New bInterestMaster
                intPending = im.getIntPending(Acno, CBSData.dInterestMaster.IntPendingType.IntAll)
                im = Nothing
                If intPending > 0 Then
                    ' As in the receive pass, single-account mode hands over an amount of 0 rather
                    ' than a received figure.
                    If Not IntMasterReve(Acno, WorkingDate, 0) Then Exit Function
                End If
            End If
            'Interest Reversal if Shown In Bal But Not In Ledger
            'Update in bInterestMaster
            '=====================================================
            interestReversCheck = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NpaIntMasterReceive", g_modName)
        Finally
            If im IsNot Nothing Then im = Nothing
            If dn IsNot Nothing Then dn = Nothing
            If da IsNot Nothing Then da = Nothing
            If rs IsNot Nothing Then rs = Nothing
        End Try
    End Function
    '==========================================================================> /
End Class
