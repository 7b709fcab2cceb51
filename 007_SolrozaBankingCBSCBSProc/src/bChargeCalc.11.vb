' Validates the inputs of a periodical charge run and decides how a charge is calculated for an
' account. Both function-type resolvers follow the same path. They read the account's pattern row
' and PL account from dChargeCalc, load the charge master, and fetch the pattern/sub-pattern rule.
' They then reduce the rule's apply amount type and base type to two flags, and the pair of flags
' picks a ChgCalFunction value. GetFunctionType works out the sub-pattern from the charge's group
' code and the account master, while GetFunTypeForGivenPatnSubPat looks the rule up with the
' pattern and sub-pattern the caller supplies. Problems are reported through the shared ErrorStr
' field and the ErrorProcess event, and exceptions are rethrown through LANVOVEXError with the
' method name.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS.Enums.EnumMessages
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChargeCalc
    Inherits BusinessCommon

#Region "Function and Sub Routines"
    ''' <summary>
    ''' Checks the batch parameters only when IsCalForPeriodical is 1; otherwise it returns True
    ''' with ErrorStr emptied. A failing check appends its message and carries on, so one call
    ''' collects every problem into ErrorStr.
    ''' </summary>
    Private Function IsValid() As Boolean
        Try
            Dim branch As New bBranchMaster
            ' Cleared first so that messages left from an earlier call are not reported again with
            ' this run's result.
            ErrorStr = ""
            IsValid = True
            If IsCalForPeriodical = 1 Then
                If IsDateNull(Startdate) = True Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0197")
                End If
                If IsDateNull(EndDate) = True Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0198")
                End If
                ' IsValid can only still be True here if both date checks passed, so CDate is
                ' never applied to a null start or end date.
                If IsValid = True Then
                    If CDate(EndDate) < CDate(Startdate) Then
                        ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0199")
                        IsValid = False
                    End If
                End If

                ' Charge numbers and branch codes must be positive, so zero and negative values
                ' are rejected.
                If StartChargeNo <= 0 Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0200")
                End If

                If EndChargeNo <= 0 Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0201")
                End If

                ' A positive branch code must also exist in the branch master. The lookup runs
                ' only when the code is positive, so a branch yields at most one message.
                If StartBranch <= 0 Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0202")
                ElseIf branch.GetRecord(StartBranch) = False Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0203")
                End If

                ' The same bBranchMaster instance is reused for the end branch lookup.
                If EndBranch <= 0 Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0204")

                ElseIf branch.GetRecord(EndBranch) = False Then
                    IsValid = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0205")
                End If

                If IsDateNull(ApplyDate) = True Then
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0206")
                    IsValid = False
                End If

            End If

            ' Raised once, with all the collected messages concatenated in check order.
            If IsValid = False Then
                RaiseEvent ErrorProcess(ErrorStr)
            End If


        Catch ex As Exception
            ' Any exception is wrapped with the method and module names and rethrown, so callers
            ' never see a partial True or False from a failed lookup.
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the date range, branch range and account number range unchanged to
    ''' dChargeCalc.fGetListForChgPaidDtls and returns its DataTable as it is.
    ''' </summary>
    Public Function GetListForChgPaidDtls(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pStartBrCode As Integer, _
            ByVal pEndBrCode As Integer, ByVal pStartAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        Dim lData As dChargeCalc
        Try
            lData = New dChargeCalc
            GetListForChgPaidDtls = lData.fGetListForChgPaidDtls(pStartDate, pEndDate, pStartBrCode, pEndBrCode, pStartAcNo, pEndAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChgPaidDtls", gModuleName)
        Finally
            lData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Resolves the calculation function for one account and charge. Besides the return value, it
    ''' writes back through ByRef the pattern number, the sub-pattern actually used, the PL account
    ''' and the rule's apply amount and base types.
    ''' </summary>
    Public Function GetFunctionType(ByVal pAcNo As Double, ByVal pChargesNo As Short, ByVal pBranchCode As Integer, _
        ByRef pPatNo As String, ByRef pSubPatNo As String, ByRef pPLAcno As Double, Optional ByRef pRefApplyAmtType As Short = 0, _
            Optional ByRef pRefBaseType As Short = 0) As ChgCalFunction
        Dim lAcMaster As New bAccountMaster

        Dim ldata As New dChargeCalc
        Dim lTable As DataTable
        Dim lCharges As New bChargesMaster
        Dim lbranch As New bBranchMaster
        Dim lPatNo As Object
        Dim lSubPatNo As Object
        Dim lApplyAmtType As Short
        Dim lBaseType As Short
        Dim lTable1 As DataTable
        Dim lApplyOnBalance As Boolean
        Dim lApplyOnOddDays As Boolean
        Dim lBaseTypeNo As ChgCalcBasisEnum
        Dim lLoadFactor As Single

        Try

            'Get the grade and account type of the account

            lTable1 = ldata.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, Nothing, Nothing, Nothing)
            ' A Nothing table and an empty table are handled alike: the result is NotConfigured,
            ' ErrorStr gets the Msg0207 text and ErrorProcess is raised.
            If lTable1 Is Nothing Then
                lPatNo = String.Empty
                GetFunctionType = ChgCalFunction.NotConfigured
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            ElseIf lTable1.Rows.Count = 0 Then
                lPatNo = String.Empty
                GetFunctionType = ChgCalFunction.NotConfigured
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function

            Else
                lPatNo = lTable1.Rows(0).Item("PatternNo")
            End If

            'Get TheAccount Record

            If lAcMaster.GetRecord(pAcNo, True) = False Then
                ' When the account, charge or branch record is missing, the function leaves
                ' without assigning a result, so the caller gets the enum's default value and no
                ' event is raised.
                Exit Function
            End If

            'Get the Charges Record
            If lCharges.GetRecord(pChargesNo) = False Then
                Exit Function
            Else
                ' A charge marked IsApplicable = 0 yields NotConfigured, and a null flag counts as
                ' applicable. The message is stored with a trailing "|" but no event is raised, so
                ' the caller must read ErrorStr itself.
                If IsDBNull(lCharges.IsApplicable) = False AndAlso lCharges.IsApplicable = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0208") & "|"
                    GetFunctionType = ChgCalFunction.NotConfigured
                    Exit Function
                End If
            End If

            If lbranch.GetRecord(lAcMaster.BranchCode) = False Then
                Exit Function
            End If

            ' Group codes 1 to 10 each pick one per-account charge column from the account master
            ' as the sub-pattern. A null group code uses vcDefMstSubPatNo, and any other code
            ' leaves lSubPatNo at 0.
            lSubPatNo = 0
            If IsDBNull(lCharges.GroupCode) Then
                lSubPatNo = vcDefMstSubPatNo
            ElseIf lCharges.GroupCode = 1 Then
                lSubPatNo = lAcMaster.ClosingCharges
            ElseIf lCharges.GroupCode = 2 Then
                lSubPatNo = lAcMaster.StopPaymentCharges
            ElseIf lCharges.GroupCode = 3 Then
                lSubPatNo = lAcMaster.DDIssueCharges
            ElseIf lCharges.GroupCode = 4 Then
                lSubPatNo = lAcMaster.OCCCharges
            ElseIf lCharges.GroupCode = 5 Then
                lSubPatNo = lAcMaster.ClgReturnCharges
            ElseIf lCharges.GroupCode = 6 Then
                lSubPatNo = lAcMaster.ChequeBookIssueCharges
            ElseIf lCharges.GroupCode = 7 Then
                lSubPatNo = lAcMaster.StatementCharges
            ElseIf lCharges.GroupCode = 8 Then
                lSubPatNo = lAcMaster.BCIssueCharges
            ElseIf lCharges.GroupCode = 9 Then
                lSubPatNo = lAcMaster.OBCCharges
            ElseIf lCharges.GroupCode = 10 Then
                lSubPatNo = lAcMaster.FolioCharges
            End If

            ' A null, blank or "0" sub-pattern falls back first to the caller's pSubPatNo and
            ' then, if that is blank, to vcDefMstSubPatNo. Example: group code 7 with a null
            ' StatementCharges and pSubPatNo "3" ends with sub-pattern "3".
            If IsDBNull(lSubPatNo) = True OrElse Trim(CStr(lSubPatNo)) = "" OrElse lSubPatNo = "0" Then
                If Trim(pSubPatNo) = "" Then
                    lSubPatNo = vcDefMstSubPatNo
                Else
                    lSubPatNo = pSubPatNo
                End If

            End If

            ' pSubPatNo is overwritten so that the caller learns which sub-pattern was used.
            ' pPLAcno becomes 0 when the pattern row has a null PLAcNo.
            pSubPatNo = IIf(IsDBNull(lSubPatNo), "", lSubPatNo)
            pPLAcno = IIf(IsDBNull(lTable1.Rows(0).Item("PLAcNo")) = True, 0, lTable1.Rows(0).Item("PLAcNo"))

            'Derive the Calculation Base Type and Function Type from this table.
            lTable = ldata.GetPatSubPatTypeRule(lPatNo, lSubPatNo, lBaseTypeNo, lLoadFactor, lApplyAmtType, lBaseType)
            ' A missing or empty rule table gives NotConfigured without raising ErrorProcess.
            If lTable Is Nothing Then
                GetFunctionType = ChgCalFunction.NotConfigured

                Exit Function
            End If

            'Check rows count
            If lTable.Rows.Count = 0 Then
                GetFunctionType = ChgCalFunction.NotConfigured
                Exit Function
            End If
            ' From here on only the first rule row is read. The values handed back come from the
            ' variables passed to GetPatSubPatTypeRule, not from that row.
            pRefApplyAmtType = lApplyAmtType
            pRefBaseType = lBaseType

            'Set the values of pPatNo, pSubPatNo
            pPatNo = CStr(lTable1.Rows(0).Item("PatternNo"))


            'CHANGE THE ApplyAmtType into Boolean
            If lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.PrevQtr Then
                ' PrevQtr, AvgMonthly and AvgQuarter make the charge depend on a balance. Every
                ' other apply amount type except AlwaysWaive clears the balance flag.
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.AvgMonthly Then
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.AvgQuarter Then
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.AlwaysWaive Then
                ' AlwaysWaive ends the method with NoApplicability, so neither the base type nor
                ' the periodical flag is consulted for it.
                lApplyOnBalance = False
                lApplyOnOddDays = False
                lBaseType = ChgCalBaseTypeEnum.ChgDefined
                If lSubPatNo = "" Then
                    lSubPatNo = vcDefMstSubPatNo
                End If
                pPatNo = CStr(lTable1.Rows(0).Item("PatternNo"))
                GetFunctionType = ChgCalFunction.NoApplicability
                Exit Function
            Else
                lApplyOnBalance = False
            End If

            'If Base is Falls on one of the Above Cases then apply amount type can be either andAverage Balance fetched or Live balance fetched.

            If lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AnyOneOfStat Then
                ' Only ApplyNumPayAcrossPeriod and AvgBalJoinHolder set the odd-days flag. The
                ' other listed base types, and any unlisted one, leave it at its default of False.
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AnyStatement Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ApplyNumPayAcrossPeriod Then
                lApplyOnOddDays = True

            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ChequeBook Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ChequeBookStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.DDPaidNotDeptd Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.DepositCharges Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MiniBalStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MinimumBalStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.TermDeposit Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MinBalStatForAdd Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AvgBalJoinHolder Then
                lApplyOnOddDays = True
            End If


            ' A periodical charge (IsPeriodical "1") takes precedence over both flags; otherwise
            ' the flag pair picks one of four functions. Example: AvgMonthly with AvgBalJoinHolder
            ' gives True/True, so AverageLive. AvgQuarter with ChequeBook gives AverageStat. A
            ' non-balance type with ApplyNumPayAcrossPeriod gives AnyDrOD.
            If lCharges.IsPeriodical = "1" Then
                GetFunctionType = ChgCalFunction.PeriodicalCharge
            ElseIf lApplyOnOddDays = True And lApplyOnBalance = True Then
                GetFunctionType = ChgCalFunction.AverageLive
            ElseIf lApplyOnOddDays = True And lApplyOnBalance = False Then
                GetFunctionType = ChgCalFunction.AnyDrOD
            ElseIf lApplyOnOddDays = False And lApplyOnBalance = True Then
                GetFunctionType = ChgCalFunction.AverageStat
            ElseIf lApplyOnOddDays = False And lApplyOnBalance = False Then
                GetFunctionType = ChgCalFunction.AnyDrStat
            End If

            If lTable.Rows(0).Item("ApplyAmtType") = ChgCalFunction.AlwaysWaive Then
                GetFunctionType = ChgCalFunction.AlwaysWaive
            End If

            GetBaseTypeForPatSubPat(pPatNo, pSubPatNo)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFunctionType", gModuleName)
        Finally
            ' The Finally block releases the helper objects on every exit, including the early
            ' Exit Function paths and a rethrown exception.
            lAcMaster = Nothing
            lCharges = Nothing
            lbranch = Nothing
            ldata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same classification as GetFunctionType, but the rule is looked up with the caller's
    ''' pPatNo and pSubPatNo, and those two are left unchanged. The account's pattern row must still
    ''' exist, because it supplies the PL account. Only pPLAcno and the two optional ByRef values
    ''' are written.
    ''' </summary>
    Public Function GetFunTypeForGivenPatnSubPat(ByVal pAcNo As Double, ByVal pChargesNo As Short, ByVal pBranchCode As Integer, _
         ByRef pPatNo As String, ByRef pSubPatNo As String, ByRef pPLAcno As Double, Optional ByRef pRefApplyAmtType As Short = 0, _
           Optional ByRef pRefBaseType As Short = 0) As ChgCalFunction
        Dim lAcMaster As New bAccountMaster

        Dim ldata As New dChargeCalc
        Dim lTable As DataTable
        Dim lCharges As New bChargesMaster
        Dim lbranch As New bBranchMaster
        Dim lPatNo As Object
        Dim lApplyAmtType As Short
        Dim lBaseType As Short
        Dim lTable1 As DataTable
        Dim lApplyOnBalance As Boolean
        Dim lApplyOnOddDays As Boolean
        Dim lApplyOnDrCr As Boolean
        Dim lLoadFactors As Single
        Dim lBaseTypeNo As ChgCalcBasisEnum

        Try

            'Get the grade and account type of the account

            lTable1 = ldata.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, Nothing, Nothing, Nothing)
            ' The pattern row is handled as in GetFunctionType: Nothing or no rows gives
            ' NotConfigured, the Msg0207 text and the ErrorProcess event.
            If lTable1 Is Nothing Then
                lPatNo = String.Empty
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NotConfigured
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            ElseIf lTable1.Rows.Count = 0 Then
                lPatNo = String.Empty
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NotConfigured
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            Else
                lPatNo = lTable1.Rows(0).Item("PatternNo")
            End If

            'Get the Charges Record
            If lCharges.GetRecord(pChargesNo) = False Then
                Exit Function
            Else
                ' A charge marked IsApplicable = 0 gives NotConfigured with the message in
                ' ErrorStr, and no event is raised.
                If IsDBNull(lCharges.IsApplicable) = False AndAlso lCharges.IsApplicable = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0208") & "|"
                    GetFunTypeForGivenPatnSubPat = ChgCalFunction.NotConfigured
                    Exit Function
                End If
            End If

            ' The branch is taken from gBranchCode(pAcNo) rather than from an account master
            ' record. An unknown branch leaves the function with the enum's default result.
            If lbranch.GetRecord(gBranchCode(pAcNo)) = False Then
                Exit Function
            End If

            ' The PL account is 0 when the pattern row holds null.
            pPLAcno = IIf(IsDBNull(lTable1.Rows(0).Item("PLAcNo")) = True, 0, lTable1.Rows(0).Item("PLAcNo"))

            'Derive the Calculation Base Type and Function Type from this table.
            lTable = ldata.GetPatSubPatTypeRule(pPatNo, pSubPatNo, lBaseTypeNo, lLoadFactors, lApplyAmtType, lBaseType)
            ' A missing or empty rule table gives NotConfigured without an event.
            If lTable Is Nothing Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NotConfigured
                Exit Function
            End If

            'Check rows count
            If lTable.Rows.Count = 0 Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NotConfigured
                Exit Function
            End If
            pRefApplyAmtType = lApplyAmtType
            pRefBaseType = lBaseType


            'CHANGE THE ApplyAmtType into Boolean
            If lTable.Rows(0).Item("ApplyAmtType") = 1 Then
                ' Here the apply amount types are matched by numeric code. Codes 1, 5 and 6 set
                ' the balance flag, and any code not listed clears it.
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = 5 Then
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = 6 Then
                lApplyOnBalance = True
            ElseIf lTable.Rows(0).Item("ApplyAmtType") = 7 Then
                ' Code 7 returns AlwaysWaive at once, before the base type or the periodical flag
                ' is read, whereas GetFunctionType returns NoApplicability for its waive case.
                lApplyOnBalance = False
                lApplyOnDrCr = False
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AlwaysWaive
                Exit Function
            Else
                lApplyOnBalance = False
            End If

            'If Base is Falls on one of the Above Cases then apply amount type can be either andAverage Balance fetched or Live balance fetched.

            If lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AnyOneOfStat Then
                ' The base type mapping matches GetFunctionType: only ApplyNumPayAcrossPeriod and
                ' AvgBalJoinHolder set the odd-days flag.
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AnyStatement Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ApplyNumPayAcrossPeriod Then
                lApplyOnOddDays = True
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ChequeBook Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.ChequeBookStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.DDPaidNotDeptd Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.DepositCharges Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MiniBalStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MinimumBalStat Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.TermDeposit Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.MinBalStatForAdd Then
                lApplyOnOddDays = False
            ElseIf lTable.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.AvgBalJoinHolder Then
                lApplyOnOddDays = True
            End If
            ' Periodical charges win first; otherwise the balance and odd-days flags choose
            ' AverageLive, AnyDrOD, AverageStat or AnyDrStat.
            If lCharges.IsPeriodical = "1" Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.PeriodicalCharge
            ElseIf lApplyOnOddDays = True And lApplyOnBalance = True Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AverageLive
            ElseIf lApplyOnOddDays = True And lApplyOnBalance = False Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AnyDrOD
            ElseIf lApplyOnOddDays = False And lApplyOnBalance = True Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AverageStat
            ElseIf lApplyOnOddDays = False And lApplyOnBalance = False Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AnyDrStat
            End If

            ' A rule whose ApplyAmtType equals ChgApplyAmtTypeEnum.AlwaysWaive overrides whatever
            ' was chosen above, PeriodicalCharge included.
            If lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.AlwaysWaive Then
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.AlwaysWaive
            End If
            GetBaseTypeForPatSubPat(pPatNo, pSubPatNo)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFunTypeForGivenPatnSubPat", gModuleName)
        Finally
            ' The Finally block clears the helper references on every exit path.
            lAcMaster = Nothing
            lCharges = Nothing
            lbranch = Nothing
            ldata = Nothing
        End Try
    End Function

#End Region

End Class
