' Drives branch day end and year end. It checks for pending or unauthorised work, builds cash
' book, supplementary, trial balance and profit and loss tables, locks a branch and closes its
' day, and posts year-end vouchers that initialise balances. Most methods create a new
' dBranchDayEnd, dTrialBalance or business object for each call and pass their arguments straight
' through. Any exception is rethrown through LANVOVEXError, tagged with the method name and module
' name. State shared between calls sits in public fields: ErrorStr gathers pipe-terminated
' messages, and the four Boolean flags are copied onto dTrialBalance before a report is generated,
' so callers must set them first.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Imports Solroza.Banking.CBS.Functions

''' <summary>
''' Business-layer entry point for branch day end and year end. Most methods hand off to
''' dBranchDayEnd or dTrialBalance and wrap any exception through LANVOVEXError with the method name.
''' </summary>
Public Class bBranchDayEnd
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to every LANVOVEXError call in this class, so a rethrown exception names
    ''' this class as well as the method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bBranchDayEnd)
    ''' <summary>
    ''' Collects user-facing messages, each followed by "|". DoBranchDayEnd resets it to empty at
    ''' the start. IsValidForYearEnd and CheckTellerGLAcClosingBalance only append to it, so text
    ''' from an earlier call stays unless the caller clears it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Progress channel for the year-end loops. It is raised once per account row processed, and
    ''' with a "No Record Found" text when there is nothing to initialise.
    ''' </summary>
    Event NotifyUserEventMsg(ByVal pMsg As String)

    ''' <summary>
    ''' Copied onto dTrialBalance by GetGLPLRS and GetTrialBalRs on every call. GetProfitLossRs
    ''' copies it only when no branch code is given.
    ''' </summary>
    Public bTrialBalForAllBranches As Boolean
    ''' <summary>
    ''' Copied onto dTrialBalance only by GetTrialBalRs. With no branch code it is copied only when
    ''' the bank nature is Extension_Counter; otherwise dTrialBalance keeps its own value.
    ''' </summary>
    Public bInclExtensionCounter As Boolean
    ''' <summary>
    ''' Copied onto dTrialBalance by GetTrialBalRs and GetProfitLossRs before any generator runs,
    ''' whether or not a branch is given.
    ''' </summary>
    Public blnBalanceBeforePLInit As Boolean
    ''' <summary>
    ''' Reaches dTrialBalance only before the WithPL or the "New" generators. The plain
    ''' GenerateTrialBalance and GenerateProfitLoss calls never receive it. GetCashBookRs has a
    ''' parameter of the same name, which hides this field inside that method.
    ''' </summary>
    Public blnCompressed As Boolean

    ''' <summary>
    ''' Returns the data layer's text listing of unauthorised records. CanGoAhead comes back by
    ''' reference from dBranchDayEnd, so callers must read that flag rather than infer it from the
    ''' text. The default mWorkingDate equals Date.MinValue.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal BranchID As Integer, ByRef CanGoAhead As Boolean, Optional ByVal mWorkingDate As Date = #12:00:00 AM#) As String
        Try
            ' Check if any unauthorised records are there Call dBranchDayEnd.GetUnAuthorisedList(ByVal BranchID As Long) method
            Dim dDayEnd As New dBranchDayEnd

            GetUnAuthorisedList = dDayEnd.GetUnAuthorisedListForDayEnd(BranchID, CanGoAhead, mWorkingDate)

            dDayEnd = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists clearing credit postings still awaiting authorisation. It asks bClearingTransactions
    ''' with the PostCreditsDayEnd option rather than querying dBranchDayEnd.
    ''' </summary>
    Public Function GetUnAuthoClearing_PostingList(ByVal BranchID As Integer) As String
        Try
            ' Check if any Clearing postings not authorised records are there Call dBranchDayEnd.GetUnAuthorisedList(ByVal BranchID As Long) method
            Dim Prop As New bClearingTransactions

            GetUnAuthoClearing_PostingList = Prop.GetUnAuthorisedListForDayEnd(BranchID, Enums.EnumClass.ClearingPostCreditEnum.PostCreditsDayEnd)

            Prop = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same query as GetUnAuthoClearing_PostingList, but the ReleasesOverdraftDayEnd option selects
    ''' pending overdraft releases instead of credit postings.
    ''' </summary>
    Public Function GetUnAuthoReleaseClearingList(ByVal BranchID As Integer) As String
        Try
            ' Check if any Clearing postings not authorised records are there Call dBranchDayEnd.GetUnAuthorisedList(ByVal BranchID As Long) method
            Dim Prop As New bClearingTransactions

            GetUnAuthoReleaseClearingList = Prop.GetUnAuthorisedListForDayEnd(BranchID, Enums.EnumClass.ClearingPostCreditEnum.ReleasesOverdraftDayEnd)

            Prop = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoReleaseClearingList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fills the three totals strings by reference from dBranchDayEnd. It then replaces
    ''' strRtnDrTotals with the unauthorised-records text for the current working date, so that
    ''' argument carries the unauthorised list on return. It returns True whenever no exception
    ''' occurs.
    ''' </summary>
    Public Function GetBusinessHourEODTotals(ByRef strRtnCrTotals As String, ByRef strRtnDrTotals As String, ByRef strOpCashTotals As String, Optional ByVal lgBranchId As Object = Nothing) As Boolean
        ' A 7-by-2 Object array that the data layer fills. This method reads only column 1, rows 0
        ' to 6.
        Dim arrEodMsg(6, 1)
        Dim decAmount As Decimal
        Dim decCount As Decimal
        Dim decGrandCount As Decimal, decGrandAmount As Decimal
        Dim decTotalAmt As Decimal
        Dim decTotalCount As Decimal
        Dim strCrDrCashBalstr As String
        Dim pOpeningdate As Date
        Dim CanGoAhead As Boolean


        Try
            Dim dBusinessHourEODCRETotals As New dBranchDayEnd()
            ' With no branch, the overload without a branch argument is called, instead of passing
            ' Nothing through.
            If IsNothing(lgBranchId) Then
                dBusinessHourEODCRETotals.GetBusinessHourEODTotals(strRtnCrTotals, strRtnDrTotals, strOpCashTotals, arrEodMsg)
            Else
                dBusinessHourEODCRETotals.GetBusinessHourEODTotals(strRtnCrTotals, strRtnDrTotals, strOpCashTotals, arrEodMsg, lgBranchId)
            End If

            ' Val reads leading numeric text and gives 0 for empty or non-numeric text. A cell
            ' holding "12.5 Cr" therefore gives 12.5, and a blank cell gives 0 rather than an
            ' error.
            decAmount = Val(arrEodMsg(0, 1))
            decCount = Val(arrEodMsg(1, 1))
            decGrandAmount = Val(arrEodMsg(2, 1))
            decGrandCount = Val(arrEodMsg(3, 1))
            decTotalAmt = Val(arrEodMsg(4, 1))
            decTotalCount = Val(arrEodMsg(5, 1))
            strCrDrCashBalstr = arrEodMsg(6, 1)
            ' The working date from FetchWorkingDate(0) becomes the date given to the
            ' unauthorised-list check below.
            pOpeningdate = FetchWorkingDate(0)
            ' Without a branch, ID 0 is used for the unauthorised-list check. With a branch, the
            ' Object lgBranchId is converted to Integer at the call, and a non-numeric value
            ' throws and is wrapped.
            If IsNothing(lgBranchId) Then
                strRtnDrTotals = GetUnAuthorisedList(0, CanGoAhead, pOpeningdate)
            Else
                strRtnDrTotals = GetUnAuthorisedList(lgBranchId, CanGoAhead, pOpeningdate)
            End If

            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBusinessHourEODTotals", gModuleName)
        End Try
    End Function


    ''To do the branch day end
    Public Function DoBranchDayEnd(ByVal BranchID As Integer, ByVal UserId As Integer) As Boolean
        ' Returns True only when the branch record loads, the teller GL balance check passes, the
        ' branch is not already locked, and the updated record saves. Every other path leaves the
        ' default False, with the reason in ErrorStr where one is known. A failed GetRecord adds
        ' no message.
        Try
            Dim ret As Boolean
            ' Cleared first, so the messages seen after this call belong to this run only.
            ErrorStr = ""

            ' Lock the system so that no transaction should be done
            Dim dBranchMaster As New bBranchMaster()
            ret = dBranchMaster.GetRecord(BranchID)
            If ret Then
                ' If no failure then proceed for Day End Call dBranchMaster.GenDataForBranchDayend() method
                If CheckTellerGLAcClosingBalance(BranchID) = False Then
                    ' Stops before the branch is locked. ErrorStr already holds Msg0107 and the
                    ' teller GL accounts that still carry a balance.
                    Exit Function
                End If

                Dim intBranchMode As BranchModeEnum = dBranchMaster.MaintainanceMode
                ' To avoid the Looping
                If dBranchMaster.SystemLock = 1 Then
                    ' A SystemLock of 1 means a day end has already locked the branch. A second
                    ' call stops here with Msg0102 instead of generating the day-end data again.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0102") & "|"
                    Exit Function
                Else
                    ' The lock is set only on the in-memory record. It reaches storage with the
                    ' InsertUpdateRecord call below.
                    dBranchMaster.SystemLock = 1
                End If

                ' The closing time is stamped and maintenance mode cleared in the same update that
                ' saves the lock.
                dBranchMaster.ClosingTime = Now()
                dBranchMaster.MaintainanceMode = EnumClass.BranchModeEnum.NotInMaintenance

                ret = dBranchMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                ' The day-end data is generated only after the lock and closing time are saved. A
                ' failed save skips GenDataForBranchDayend, and the method then returns
                ' False.
                If ret Then dBranchMaster.GenDataForBranchDayend(BranchID, UserId, dBranchMaster.WorkingDate)
                dBranchMaster = Nothing
                ' Return error if any failure
                If ret = True Then
                    DoBranchDayEnd = True
                End If
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "DoBranchDayEnd", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes through the data layer's Boolean about accounts whose statements are due for printing
    ''' on pWorkingDate. With no branch code, the overload without a branch argument is used.
    ''' </summary>
    Public Function GetTodayStmtPrnAcs(ByVal pWorkingDate As DateTime, Optional ByVal pBranchCode As Object = Nothing) As Boolean
        Try
            Dim dBranchDayEnd As New dBranchDayEnd
            If IsNothing(pBranchCode) Then
                GetTodayStmtPrnAcs = dBranchDayEnd.GetTodayStmtPrnAcs(pWorkingDate)
            Else
                GetTodayStmtPrnAcs = dBranchDayEnd.GetTodayStmtPrnAcs(pWorkingDate, pBranchCode)
            End If
            dBranchDayEnd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodayStmtPrnAcs", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pUseReportingServer only picks the dBranchDayEnd constructor. With no branch code, the
    ''' currency code and account-type range are replaced by "", 0 and 0. For example, pCurrencyCode
    ''' "USD" with mFromType 10 takes effect only when pBrCode is given. The voucher and
    ''' system-generated filters pass through in both cases.
    ''' </summary>
    Public Function GetSuppleRS(ByVal pDate As Date, ByVal pCrDr As EnumClass.eSupplimentryOpt, Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromType As Integer = 0, Optional ByVal mTotype As Integer = 0, Optional ByVal pUseReportingServer As Boolean = False, Optional ByVal mGenVoucher As Int16 = 0, Optional ByVal trnasctionType As Int16 = 0, Optional ByVal mGenIntVoucher As Int16 = 0, Optional ByVal blnOnlySystemGen As Boolean = False, Optional ByVal blnExcludeSysGen As Boolean = False) As DataTable
        Try
            Dim dDayEnd As New dBranchDayEnd(pUseReportingServer)
            If IsNothing(pBrCode) Then
                GetSuppleRS = dDayEnd.GetSuppleRS(pDate, pCrDr, pBrCode, "", 0, 0, mGenVoucher, trnasctionType, mGenIntVoucher, blnOnlySystemGen, blnExcludeSysGen)
            Else
                GetSuppleRS = dDayEnd.GetSuppleRS(pDate, pCrDr, pBrCode, pCurrencyCode, mFromType, mTotype, mGenVoucher, trnasctionType, mGenIntVoucher, blnOnlySystemGen, blnExcludeSysGen)
            End If
            dDayEnd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuppleRS", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetSuppleRS, but passes three more flags (pNoCHGVouchers, pNoATMVouchers,
    ''' pNoInterBrVouchers) to the data layer whether or not a branch is given.
    ''' </summary>
    Public Function GetSuppleRSNew(ByVal pDate As Date, ByVal pCrDr As EnumClass.eSupplimentryOpt, Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromType As Integer = 0, Optional ByVal mTotype As Integer = 0, Optional ByVal pUseReportingServer As Boolean = False, Optional ByVal mGenVoucher As Int16 = 0, Optional ByVal trnasctionType As Int16 = 0, Optional ByVal mGenIntVoucher As Int16 = 0, Optional ByVal blnOnlySystemGen As Boolean = False, Optional ByVal blnExcludeSysGen As Boolean = False, Optional ByVal pNoCHGVouchers As Boolean = False, Optional ByVal pNoATMVouchers As Boolean = False, Optional ByVal pNoInterBrVouchers As Boolean = False) As DataTable
        Try
            Dim dDayEnd As dBranchDayEnd = New dBranchDayEnd(pUseReportingServer)
            If IsNothing(pBrCode) Then
                GetSuppleRSNew = dDayEnd.GetSuppleRSNew(pDate, pCrDr, pBrCode, "", 0, 0, mGenVoucher, trnasctionType, mGenIntVoucher, blnOnlySystemGen, blnExcludeSysGen, pNoCHGVouchers, pNoATMVouchers, pNoInterBrVouchers)
            Else
                GetSuppleRSNew = dDayEnd.GetSuppleRSNew(pDate, pCrDr, pBrCode, pCurrencyCode, mFromType, mTotype, mGenVoucher, trnasctionType, mGenIntVoucher, blnOnlySystemGen, blnExcludeSysGen, pNoCHGVouchers, pNoATMVouchers, pNoInterBrVouchers)
            End If
            dDayEnd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuppleRSNew", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the charges voucher table. With no branch code, the overload without a branch
    ''' argument is called.
    ''' </summary>
    Public Function GetTodaysChrgsVchRS(Optional ByVal pBrCode As Object = Nothing) As DataTable
        Try
            Dim dDayEnd As New dBranchDayEnd
            If IsNothing(pBrCode) Then
                GetTodaysChrgsVchRS = dDayEnd.GetTodaysChrgsVchRS()
            Else
                GetTodaysChrgsVchRS = dDayEnd.GetTodaysChrgsVchRS(pBrCode)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysChrgsVchRS", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest voucher table. With no branch code, the overload without a branch
    ''' argument is called.
    ''' </summary>
    Public Function GetTodaysIntVchRs(Optional ByVal pBrCode As Object = Nothing) As DataTable
        Try
            Dim dDayEnd As New dBranchDayEnd
            If IsNothing(pBrCode) Then
                GetTodaysIntVchRs = dDayEnd.GetTodaysIntVchRs()
            Else
                GetTodaysIntVchRs = dDayEnd.GetTodaysIntVchRs(pBrCode)

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysIntVchRs", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' The opening balance and the credit and debit cash totals come back through the three ByRef
    ''' decimals. Both outer branches pass pBrCode unchanged, so only the currency test changes the
    ''' call. The tenth positional argument is always left out. With the defaults, account types 0
    ''' to 999 and nature value 100 are requested.
    ''' </summary>
    Public Function GetCashBookRs(ByVal pDate As DateTime, ByRef rpOpeningBal As Decimal, ByRef rpTotalCrCash As Decimal, ByRef rpTotalDrCash As Decimal, Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromAcType As Integer = 0, Optional ByVal mToAcType As Integer = 999, Optional ByVal pUseReportingServer As Boolean = False, Optional ByVal blnPLSeperate As Boolean = False, Optional ByVal mAcNatureVal As Int16 = 100, Optional ByVal GLPL As Boolean = False, Optional ByVal blnExclFritrn As Boolean = False, Optional ByVal blnExclPLInit As Boolean = False, Optional ByVal blnCompressed As Boolean = False) As DataTable
        Try
            Dim dCashBook As New dBranchDayEnd(pUseReportingServer)
            If IsNothing(pBrCode) Then
                ' An empty currency code is left out of the argument list, so the data layer's own
                ' default for that parameter applies instead of an empty string.
                If pCurrencyCode = "" Then
                    GetCashBookRs = dCashBook.GetCashBookRs(pDate, rpOpeningBal, rpTotalCrCash, rpTotalDrCash, pBrCode, , mFromAcType, mToAcType, blnPLSeperate, , mAcNatureVal, GLPL, blnExclFritrn, blnExclPLInit, blnCompressed)
                Else
                    GetCashBookRs = dCashBook.GetCashBookRs(pDate, rpOpeningBal, rpTotalCrCash, rpTotalDrCash, pBrCode, pCurrencyCode, mFromAcType, mToAcType, blnPLSeperate, , mAcNatureVal, GLPL, blnExclFritrn, blnExclPLInit, blnCompressed)
                End If
            Else
                If pCurrencyCode = "" Then
                    GetCashBookRs = dCashBook.GetCashBookRs(pDate, rpOpeningBal, rpTotalCrCash, rpTotalDrCash, pBrCode, , mFromAcType, mToAcType, blnPLSeperate, , mAcNatureVal, GLPL, blnExclFritrn, blnExclPLInit, blnCompressed)
                Else
                    GetCashBookRs = dCashBook.GetCashBookRs(pDate, rpOpeningBal, rpTotalCrCash, rpTotalDrCash, pBrCode, pCurrencyCode, mFromAcType, mToAcType, blnPLSeperate, , mAcNatureVal, GLPL, blnExclFritrn, blnExclPLInit, blnCompressed)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashBookRs", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the GL/PL table through dTrialBalance.GenerateGLPL after copying
    ''' bTrialBalForAllBranches onto it. The fourth argument is fixed at 0, and a missing branch
    ''' code is passed as Nothing.
    ''' </summary>
    Public Function GetGLPLRS(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByVal pdblCurRate As Double = 0, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "") As DataTable
        Try
            Dim dTrialBalance As New dTrialBalance

            dTrialBalance.bTrialBalForAllBranches = bTrialBalForAllBranches

            If IsNothing(pBranchCode) Then
                GetGLPLRS = dTrialBalance.GenerateGLPL(pDate, Nothing, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency)
            Else
                GetGLPLRS = dTrialBalance.GenerateGLPL(pDate, pBranchCode, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLPLRS", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Picks one of three generators. pWithPL wins first, then pIndexed False selects
    ''' GenerateTrialBalance, and otherwise GenerateTrialBalanceNew runs. So pWithPL True with
    ''' pIndexed True still gives the WithPL table. Only GenerateTrialBalanceNew receives dtPL,
    ''' showZeroBalAc and shBrColsolidated, and the fourth generator argument is always 0.
    ''' </summary>
    Public Function GetTrialBalRs(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByVal pdblCurRate As Double = 0, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByRef pFiguresIn As Integer = 0, Optional ByVal pOffsiteBalance As Boolean = False, Optional ByVal pIndexed As Boolean = False, Optional ByVal blnLandscape As Boolean = False, Optional ByRef dtPL As DataTable = Nothing, Optional ByVal pWithPL As Boolean = False, Optional ByVal pUseReportingServer As Boolean = False, Optional ByVal showZeroBalAc As Int16 = 0, Optional ByVal shBrColsolidated As Int16 = 2) As DataTable
        Try

            Dim dTrialBalance As New dTrialBalance(pUseReportingServer)

            If IsNothing(pBranchCode) Then
                dTrialBalance.blnBalanceBeforePLInit = blnBalanceBeforePLInit
                dTrialBalance.bTrialBalForAllBranches = bTrialBalForAllBranches
                ' Without a branch code, bInclExtensionCounter is copied only for an
                ' Extension_Counter bank; any other bank nature leaves dTrialBalance's own
                ' setting.
                If GetBankNature() = BankNatureEnum.Extension_Counter Then
                    dTrialBalance.bInclExtensionCounter = bInclExtensionCounter

                End If
                If pWithPL Then
                    ' blnCompressed is copied just before the WithPL and New generators, never
                    ' before plain GenerateTrialBalance.
                    dTrialBalance.blnCompressed = blnCompressed
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalanceWithPL(pDate, Nothing, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape)
                ElseIf pIndexed = False Then
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalance(pDate, Nothing, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape)
                Else
                    dTrialBalance.blnCompressed = blnCompressed
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalanceNew(pDate, Nothing, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape, dtPL, showZeroBalAc, shBrColsolidated)

                End If
            Else
                ' With a branch code, all three flags are copied unconditionally, including
                ' bInclExtensionCounter whatever the bank nature.
                dTrialBalance.bTrialBalForAllBranches = bTrialBalForAllBranches
                dTrialBalance.bInclExtensionCounter = bInclExtensionCounter
                dTrialBalance.blnBalanceBeforePLInit = blnBalanceBeforePLInit
                If pWithPL Then
                    dTrialBalance.blnCompressed = blnCompressed
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalanceWithPL(pDate, pBranchCode, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape)
                ElseIf pIndexed = False Then
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalance(pDate, pBranchCode, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape)
                Else
                    dTrialBalance.blnCompressed = blnCompressed
                    GetTrialBalRs = dTrialBalance.GenerateTrialBalanceNew(pDate, pBranchCode, pdblCurRate, 0, pCurrencyCode, pConsolidated, pConsoleCurrency, pFiguresIn, pOffsiteBalance, blnLandscape, dtPL, showZeroBalAc, shBrColsolidated)
                End If
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetTrialBalRs", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies blnBalanceBeforePLInit before choosing a generator. bTrialBalForAllBranches is copied
    ''' only when no branch code is given. pIndexed False selects GenerateProfitLoss, and True
    ''' selects GenerateProfitLossNew, which alone gets blnCompressed.
    ''' </summary>
    Public Function GetProfitLossRs(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByVal pIndexed As Boolean = False, Optional ByVal blnLandscape As Boolean = False, Optional ByVal pUseReportingServer As Boolean = False) As DataTable
        Try

            Dim dTrialBalance As New dTrialBalance(pUseReportingServer)
            dTrialBalance.blnBalanceBeforePLInit = blnBalanceBeforePLInit

            If IsNothing(pBranchCode) Then
                dTrialBalance.bTrialBalForAllBranches = bTrialBalForAllBranches
                If pIndexed = False Then
                    GetProfitLossRs = dTrialBalance.GenerateProfitLoss(pDate, Nothing, pCurrencyCode, pConsolidated, pConsoleCurrency, blnLandscape)
                Else
                    dTrialBalance.blnCompressed = blnCompressed
                    GetProfitLossRs = dTrialBalance.GenerateProfitLossNew(pDate, Nothing, pCurrencyCode, pConsolidated, pConsoleCurrency, blnLandscape)
                End If
            Else
                If pIndexed = False Then
                    GetProfitLossRs = dTrialBalance.GenerateProfitLoss(pDate, pBranchCode, pCurrencyCode, pConsolidated, pConsoleCurrency, blnLandscape)
                Else
                    dTrialBalance.blnCompressed = blnCompressed
                    GetProfitLossRs = dTrialBalance.GenerateProfitLossNew(pDate, pBranchCode, pCurrencyCode, pConsolidated, pConsoleCurrency, blnLandscape)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProfitLossRs", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' The counts of drafts and banker's cheques not yet printed come back through rtnlgDDNos and
    ''' rtnlgBCNos, which the data layer fills. Callers read the counts from those arguments.
    ''' </summary>
    Public Function GetTotalNosDDBCInstrNotPrinted(ByVal pBranchID As Integer, ByVal pTrnDate As Object, ByVal pBranchSel As dTrnRemitDetails.BankSelectionEnum, ByRef rtnlgDDNos As Integer, ByRef rtnlgBCNos As Integer) As Boolean
        Try
            Dim dDraftBankerCheques As New dBranchDayEnd
            dDraftBankerCheques.GetTotalNosDDBCInstrNotPrinted(pBranchID, pTrnDate, pBranchSel, rtnlgDDNos, rtnlgBCNos)
            dDraftBankerCheques = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNosDDBCInstrNotPrinted", gModuleName)
        End Try
    End Function


    ''lgBranchId,pCurrencyCode
    Public Function GetCashierDenominationString(ByVal lngBranchId As Integer, ByVal pCurrencyCode As String) As String
        Try
            Dim dCashierDenom As New dBranchDayEnd
            dCashierDenom = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierDenominationString", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer for PL account balances in a column named "PLBalances" followed by the
    ''' four-digit year of pWorkingDate. It then posts an initialisation voucher pair for each
    ''' returned row. It returns True when the data layer reports failure, when no rows come back,
    ''' and after processing all rows; only an exception ends it otherwise.
    ''' </summary>
    Public Function PLBalanceInitForYearEnd(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pTerminalId As Integer) As Boolean
        Dim dtPLData As DataTable
        Dim dblPLInitGLACno As Double
        Dim dblPLAcNo As Double
        Dim BalanceUpdateFld As String = "PLBalances" & Year(pWorkingDate)
        Dim dDayEnd As dBranchDayEnd
        Try
            dDayEnd = New dBranchDayEnd
            ' Call BranchPLBalUpdateForYearEnd method of dBranchDayEnd
            If dDayEnd.BranchPLBalUpdateForYearEnd(pWorkingDate, BalanceUpdateFld, dtPLData) Then
                ' If recordset not found then send a error message "No Record Found To Initialise PL Accounts"
                If dtPLData Is Nothing OrElse dtPLData.Rows.Count = 0 Then
                    ' An empty or missing table is reported through the event and still counts as
                    ' success. Callers can tell it apart from processed rows only by listening to
                    ' NotifyUserEventMsg.
                    RaiseEvent NotifyUserEventMsg("No Record Found To Initialise PL Accounts")
                    Return True
                End If
                'Loop thru recordset
                'Call GeneratePLInitEntry() method for each record
                For Each dr As DataRow In dtPLData.Rows
                    ' The contra GL account comes from each row's InitPLGLAcno, unlike
                    ' DraftGLBalInitForYearEnd, which uses one bank-wide account. A DBNull here
                    ' becomes account 0.
                    dblPLInitGLACno = IIf(IsDBNull(dr("InitPLGLAcno")) = True, 0, dr("InitPLGLAcno"))
                    RaiseEvent NotifyUserEventMsg("Processing PL A/c# " & dr("AcNo") & " of Branch# " & dr("BranchCode"))
                    ' A DBNull ClosingBalance becomes 0. GeneratePLInitEntry then treats 0 as not
                    ' positive, so it posts zero-amount vouchers with the PL leg on the credit
                    ' side.
                    GeneratePLInitEntry(dblPLInitGLACno, dr("BranchCode"), pWorkingDate, pOpr, pTerminalId, dr("AcNo"), IIf(IsDBNull(dr("ClosingBalance")) = True, 0, dr("ClosingBalance")))
                Next
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PLBalanceInitForYearEnd", gModuleName)
        Finally
            dDayEnd = Nothing
        End Try
    End Function

    Public Function DraftGLBalInitForYearEnd(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, ByVal pOpr As Integer, ByVal pTerminalId As Integer) As Boolean
        ' Starts as an empty table, so the Rows.Count test below reads 0 if the data layer leaves
        ' it as it is.
        Dim dtPLData As New DataTable
        Dim dblPLInitGLACno As Double
        Dim dblGLAcno As Double
        ' CDate throws if pWorkingDate isn't a date. The exception is raised before the Try block,
        ' so it isn't wrapped by LANVOVEXError.
        Dim BalanceUpdateFld As String = "DraftGLBalances" & Year(CDate(pWorkingDate))
        Try
            Dim dDayEnd As New dBranchDayEnd
            Dim BankPara As New bBankParameters
            ' If bank parameters fail to load, no rows are processed and the method still returns
            ' True.
            If BankPara.GetRecord Then
                ' One contra account, PLInitYearEndGLAcno from bank parameters, is used for every
                ' row processed below.
                dblPLInitGLACno = BankPara.PLInitYearEndGLAcno
                ' The data layer's return value is ignored. Only the row count of dtPLData decides
                ' whether entries are posted.
                Call dDayEnd.DraftGLBalUpdateForYearEnd(pWorkingDate, BalanceUpdateFld, dtPLData)
                ' Rows.Count is read as a Boolean, so any nonzero count processes the rows and 0
                ' reports that no record was found.
                If dtPLData.Rows.Count Then
                    For Each dr As DataRow In dtPLData.Rows
                        RaiseEvent NotifyUserEventMsg("Processing GL A/c# " & dr("AcNo") & " of Branch# " & dr("BranchCode"))
                        GenerateDraftGLInitEntry(dblPLInitGLACno, dr("BranchCode"), pWorkingDate, pOpr, pTerminalId, dr("AcNo"), IIf(IsDBNull(dr("ClosingBalance")) = True, 0, dr("ClosingBalance")))
                    Next
                Else
                    RaiseEvent NotifyUserEventMsg("No Record Found To Initialise PL Accounts")
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DraftGLBalInitForYearEnd", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Sets the "VoucherNumber" running number back to 0 and returns the update's result. If that
    ''' record cannot be loaded, the default False is returned and nothing changes.
    ''' </summary>
    Public Function VoucherNoInitProcess() As Boolean
        Try
            Dim dblSystemVoucherNos As New bRunningNumbers
            If dblSystemVoucherNos.GetRecord("VoucherNumber") Then
                ' Call the bRunnings.GetRecord() method and fetch Voucher No from Runningnumbers BO
                ' Set the Fetched value to 0
                dblSystemVoucherNos.Value = 0
                ' Call the bRunnings.InsertUpdate() method to insert/update the record
                VoucherNoInitProcess = dblSystemVoucherNos.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            dblSystemVoucherNos = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VoucherNoInitProcess", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Moves both the half-year ending date and the year-end date forward one calendar year and
    ''' saves them. DateAdd keeps the day where it can, and a leap-day value becomes the last day of
    ''' February in the next year. It returns False without saving if bank parameters cannot be
    ''' loaded.
    ''' </summary>
    Public Function YearEndDateChangeProcess() As Boolean
        Dim BankPara As New bBankParameters
        Try
            If BankPara.GetRecord Then
                ' Call the bBankParameters.GetRecord() method and fetch the BO object
                ' Set the YearEndDate and Half Yearenddate Call the bBankParameters.InsertUpdateRecord() method to insert/update the record
                BankPara.HalfYearEndingDate = DateAdd(DateInterval.Year, 1, CDate(BankPara.HalfYearEndingDate))
                BankPara.YearEndDate = DateAdd(DateInterval.Year, 1, CDate(BankPara.YearEndDate))
                YearEndDateChangeProcess = BankPara.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            BankPara = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "YearEndDateChangeProcess", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Posts a balanced pair of authorised cash vouchers that clear a PL account against
    ''' pdblHOGLAc, with both legs for Abs(pAmount). For example, pAmount 1200 debits the PL account
    ''' 1200 and credits the GL account 1200, while pAmount -500 credits the PL account 500 and
    ''' debits the GL account 500. The operator is also recorded as supervisor, and the one terminal
    ''' serves as both entry and authorisation node.
    ''' </summary>
    Public Function GeneratePLInitEntry(ByVal pdblHOGLAc As Double, ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, ByVal pOpr As Integer, ByVal pTerminalId As Integer, ByVal pdblPLAcno As Double, ByVal pAmount As Decimal)
        Dim mDailyTransaction As bDailyTransactions
        Try
            mDailyTransaction = New bDailyTransactions
            With mDailyTransaction
                .InitTrn()
                .TrnType = 3
                .FriTransIndicator = 0
                .BranchCode = pBranchCode
                .TrnDate = pWorkingDate
                .AcNo = pdblPLAcno
                .Amount = Abs(pAmount)
                ' Only a strictly positive balance puts the PL leg on the debit side; 0 and
                ' negatives are credited.
                If pAmount > 0 Then
                    .CrDr = TransactionNatureEnum.CashDebit
                Else
                    .CrDr = TransactionNatureEnum.CashCredit
                End If
                .Particulars = "PL Init Year End"
                .OperatorID = pOpr
                .Supervisor = pOpr
                .EntryNode = pTerminalId
                .AuthorisationNode = pTerminalId
                .Status = StatusTypeEnum.Normal
                .Authorised = AuthorisedEnum.Authorised
                .TrnProcessType = TransProcessEnum.OtherTransactions
                .VoucherType = VoucherTypesEnum.CashVoucher
                .VoucherTakenFrom = ModuleTypesEnum.DayEnd_PL_Init_HO_Branch
                .SystemGenerated = 1
                ' The first insert records the PL account leg, marked as system generated with the
                ' PL init module as its source.
                .InsertUpdateRecord(DataUpdateEnum.Insert)
                ' The same object is reused for the contra leg, so branch, date, operator, status
                ' and voucher type carry over from the first insert. Only the account, the
                ' particulars and the side change.
                .AcNo = pdblHOGLAc
                .Amount = Abs(pAmount)
                .Particulars = "PL Init Year End Voucher Against A/c# " & pdblPLAcno
                ' The contra side is the opposite of the leg just saved, which keeps the pair
                ' balanced.
                If .CrDr = TransactionNatureEnum.CashCredit Then
                    .CrDr = TransactionNatureEnum.CashDebit
                Else
                    .CrDr = TransactionNatureEnum.CashCredit
                End If
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneratePLInitEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GeneratePLInitEntry for draft GL accounts, with three differences: FriTransIndicator
    ''' is 1, SystemGenerated is not set here, and the contra leg keeps the particulars "Draft GL
    ''' Init Year End". For example, pAmount -300 credits pdblGLAcno 300 and debits pdblHOGLAc 300.
    ''' </summary>
    Public Function GenerateDraftGLInitEntry(ByVal pdblHOGLAc As Double, ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, ByVal pOpr As Integer, ByVal pTerminalId As Integer, ByVal pdblGLAcno As Double, ByVal pAmount As Decimal)
        Dim mDailyTransaction As bDailyTransactions
        Try
            mDailyTransaction = New bDailyTransactions
            With mDailyTransaction
                .InitTrn()
                .TrnType = 3
                .FriTransIndicator = 1
                .BranchCode = pBranchCode
                .TrnDate = pWorkingDate
                .AcNo = pdblGLAcno
                .Amount = Abs(pAmount)
                If pAmount > 0 Then
                    .CrDr = TransactionNatureEnum.CashDebit
                Else
                    .CrDr = TransactionNatureEnum.CashCredit
                End If
                .Particulars = "Draft GL Init Year End"
                .OperatorID = pOpr
                .Supervisor = pOpr
                .EntryNode = pTerminalId
                .AuthorisationNode = pTerminalId
                .Status = StatusTypeEnum.Normal
                .Authorised = AuthorisedEnum.Authorised
                .TrnProcessType = TransProcessEnum.OtherTransactions
                .VoucherType = VoucherTypesEnum.CashVoucher
                .VoucherTakenFrom = ModuleTypesEnum.DayEnd_Draft_GL_Init_HO_Branch
                .InsertUpdateRecord(DataUpdateEnum.Insert)
                .AcNo = pdblHOGLAc
                .Amount = Abs(pAmount)
                ' The contra side is flipped from the leg already inserted, so each pair nets to
                ' zero.
                If .CrDr = TransactionNatureEnum.CashCredit Then
                    .CrDr = TransactionNatureEnum.CashDebit
                Else
                    .CrDr = TransactionNatureEnum.CashCredit
                End If
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDraftGLInitEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Starts at True, and each failed condition sets False and appends its messages to ErrorStr.
    ''' The steps run in order: branches not completing day end, then bank parameters, then the
    ''' year-end date. If bank parameters fail to load, none of the date checks run and True is
    ''' returned.
    ''' </summary>
    Public Function IsValidForYearEnd() As Boolean
        Dim dtSet As New DataTable
        IsValidForYearEnd = True
        Try
            Dim dBankParameters As New bBankParameters
            Dim dBBM As New bBranchMaster
            dtSet = dBBM.GetBranchesNotCompletedDayEnd()
            ' Only a Nothing result from GetBranchesNotCompletedDayEnd fails this step, adding
            ' Msg0103 and Msg0104. A returned table, whatever its row count, goes on to the date
            ' checks.
            If dtSet Is Nothing Then
                IsValidForYearEnd = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0103") & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0104") & "|"
            Else
                If dBankParameters.GetRecord Then
                    If IsDate(dBankParameters.YearEndDate) Then
                        ' Year end is allowed only when the working date equals the configured
                        ' year-end date after CDate. Both values are compared with their time
                        ' parts, so a time-of-day difference also fails.
                        If CDate(dBankParameters.WorkingDate) = CDate(dBankParameters.YearEndDate) Then
                            'System Date = YearEndDate
                        Else
                            IsValidForYearEnd = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0105") & "|"
                        End If
                    Else
                        ' A year-end date that IsDate cannot read fails with Msg0106, before any
                        ' comparison is tried.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0106") & "|"

                        IsValidForYearEnd = False
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForYearEnd", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True unless the data layer lists teller GL accounts for the branch; with rows, it
    ''' returns False. The check is skipped, returning True, only when bank parameters load and
    ''' TellerGLAcEntryReqd is 0. A failed parameter load still runs the check.
    ''' </summary>
    Private Function CheckTellerGLAcClosingBalance(ByVal pBranchID As Integer) As Boolean
        Dim oBankparameters As New bBankParameters
        Try
            CheckTellerGLAcClosingBalance = True
            If oBankparameters.GetRecord Then
                If oBankparameters.TellerGLAcEntryReqd = 0 Then
                    Exit Function
                End If
            End If
            Dim otBranchDayEnd As New dBranchDayEnd
            Dim dtAcList As DataTable
            Dim strVal As String
            dtAcList = otBranchDayEnd.CheckTellerGLAcClosingBalance(pBranchID)
            If dtAcList.Rows.Count Then
                CheckTellerGLAcClosingBalance = False
                ' The listed accounts are joined by GetStrings with "^" and "|" as separators, and
                ' every "^" is then turned into a space. The list is appended to ErrorStr after
                ' Msg0107.
                strVal = GetStrings(dtAcList, "^", "|")
                strVal = Replace(strVal, "^", " ")
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0107") & "|"
                ErrorStr = ErrorStr & strVal
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTellerGLAcClosingBalance", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes all arguments through to dBranchDayEnd.GetSnapReport and returns its table unchanged.
    ''' </summary>
    Public Function GetSnapReport(ByVal RepType As Integer, ByVal FDate As Object, ByVal mWorkingDate As Date, ByVal mBranchCode As Long, Optional ByVal mFromBranch As Integer = 0, Optional ByVal mToBranch As Integer = 0) As DataTable
        Try
            Dim ObjBranchDayEnd As New dBranchDayEnd
            GetSnapReport = ObjBranchDayEnd.GetSnapReport(RepType, FDate, mWorkingDate, mBranchCode, mFromBranch, mToBranch)
            ObjBranchDayEnd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSnapReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the unauthorised records as a table instead of text. CanGoAhead comes back by
    ''' reference from the data layer, as in GetUnAuthorisedList.
    ''' </summary>
    Public Function GetAllUnAuthorisedList(ByVal BranchID As Integer, ByRef CanGoAhead As Boolean) As DataTable
        Dim ObjGetAllUnAuthorisedList As DataTable = Nothing
        Try
            ' Check if any unauthorised records are there Call dBranchDayEnd.GetUnAuthorisedList(ByVal BranchID As Long) method
            Dim dDayEnd As New dBranchDayEnd
            ObjGetAllUnAuthorisedList = dDayEnd.GetAllUnAuthorisedList(BranchID, CanGoAhead)
            dDayEnd = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllUnAuthorisedList", gModuleName)
        End Try
        Return ObjGetAllUnAuthorisedList
    End Function

    ''' <summary>
    ''' Returns the data layer's table of accounts open with a zero balance for the branch and
    ''' working date.
    ''' </summary>
    Public Function GetAccountListOpenWithzerobalance(ByVal pBranchId As Integer, ByVal pWorkingDate As Date) As DataTable
        Try
            Dim ObjAccountListOpenWithzerobalance As dBranchDayEnd = New dBranchDayEnd()
            GetAccountListOpenWithzerobalance = ObjAccountListOpenWithzerobalance.GetAccountListOpenWithzerobalance(pBranchId, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountListOpenWithzerobalance", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's count of teller-to-teller transfers still awaiting acknowledgement
    ''' for the branch and date.
    ''' </summary>
    Public Function GetPendingTellerToTellerAck(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim ObjTellerToTellerAck As dBranchDayEnd = New dBranchDayEnd
            GetPendingTellerToTellerAck = ObjTellerToTellerAck.GetPendingTellerToTellerAck(lgBranchId, pDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingTellerToTellerAck", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's count of pending currency conversion payments for the branch, with
    ''' no date filter.
    ''' </summary>
    Public Function GetPendingCurrencyConversionPayments(ByVal lgBranchId As Integer) As Integer

        Try
            Dim ObjCurrencyConversionPayments As dBranchDayEnd = New dBranchDayEnd
            GetPendingCurrencyConversionPayments = ObjCurrencyConversionPayments.GetPendingCurrencyConversionPayments(lgBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingCurrencyConversionPayments", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's count of pending cheque book requests for the branch and date.
    ''' </summary>
    Public Function GetPendingChequeBookRequest(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim ObjChequeBookRequest As dBranchDayEnd = New dBranchDayEnd
            GetPendingChequeBookRequest = ObjChequeBookRequest.GetPendingChequeBookRequest(lgBranchId, pDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingChequeBookRequest", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The Finally block releases the data-layer reference whether the query succeeds or throws.
    ''' </summary>
    Public Function GetInvalidOpenedDeposits(ByVal lgBranchId As Integer, ByVal pDate As Date) As DataTable
        Dim ObjInvalidOpenedDeposits As dBranchDayEnd
        Try
            ObjInvalidOpenedDeposits = New dBranchDayEnd
            GetInvalidOpenedDeposits = ObjInvalidOpenedDeposits.GetInvalidOpenedDeposits(lgBranchId, pDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidOpenedDeposits", gModuleName)
        Finally
            ObjInvalidOpenedDeposits = Nothing
        End Try
    End Function
End Class
