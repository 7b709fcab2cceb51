' Computes a one-off, non-periodical charge for an account under a charge number and returns it
' rounded to two decimals. It also passes the profit-and-loss account back through pPLAcno. It
' reads the charge master, then the account's pattern row, then the pattern/sub-pattern slabs and
' type rule, and dispatches on the rule's BaseType to one of the FChGFor calculators over a
' one-month window starting at the transaction date. The rule's ApplyAmtType decides which balance
' figure is derived first, though only the average-amount calculator uses it. When the class flag
' IsCalForPeriodical is 1, the pattern details are also appended as a row to rsFinalOutPut, after
' sCreateFinalRs is called at the start.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Data

Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ''****************************************************************
    ''   Note      :   This charge calculation will retriew the value from Charge
    ''                 application table before its called
    ''****************************************************************
    Function TrnChgForAmtTypeOnly(ByVal pAcNo As Double, ByVal pBranchCode As Integer, _
                                  ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pAmtTypeAmt As Object, _
                                  ByVal pTrnDate As Object, ByRef pPLAcno As Double) As Decimal
        Dim lrsPatPat As DataTable
        Dim lrsPatSubPatType As DataTable
        Dim lrsPatSubPatComp As DataTable
        Dim lobjCharge As bChargesMaster
        Dim lobjChargeCalc As dChargeCalc
        Dim lPurPose As String = ""
        Dim lBaseType As Enums.EnumClass.ChgCalcBasisEnum
        ' lFinalCharge starts at 0 and keeps that value for any BaseType that has no calculator
        ' call below, so such charge types return 0.
        Dim lFinalCharge As Decimal
        Dim lPattern As Object
        Dim ldblAmtTypeSlabs As Single
        Dim lApplAmtType As Short
        Dim lForPeriod As Object
        Dim lToPeriod As Object
        Dim lPrvToPeriod As Object
        Dim lTranDate As Object
        ' Holds the balance chosen by ApplyAmtType (average, minimum or limit); it stays 0 for
        ' types 1, 5, 6 and any other value.
        Dim lPrvAmtTypeCharge As Decimal
        Dim lModule As Short
        Dim lChgMethod As Short
        Dim lChgType As Short
        Try
            sCreateFinalRs()
            lobjChargeCalc = New dChargeCalc
            lobjCharge = New bChargesMaster
            ' If the charge number is not found, nothing below runs and the function returns
            ' Decimal's default of 0 without raising ErrorProcess.
            If lobjCharge.GetRecord(pChargeNo) = True Then
                ' A periodical charge, or one whose periodical flag is null, is not calculated
                ' here; exiting returns 0.
                If IsDBNull(lobjCharge.IsPeriodical) Or lobjCharge.IsPeriodical = "1" Then
                    Exit Function
                End If
                lrsPatPat = lobjChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
                ' ErrorStr is cleared so the message raised below carries only this call's error.
                ErrorStr = ""
                ' A missing or empty account/pattern lookup is reported through the ErrorProcess
                ' event with message Msg0211 rather than thrown, and the charge is 0.
                If lrsPatPat Is Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                    TrnChgForAmtTypeOnly = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                Else
                    If lrsPatPat.Rows.Count = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                        TrnChgForAmtTypeOnly = 0
                        RaiseEvent ErrorProcess(ErrorStr)
                        Exit Function
                    End If
                End If
                ''*******************************
                '' Assuming there is only one row for AcNo and BrGrde and Pattern for a Charge No
                ''*******************************
                lPattern = lrsPatPat.Rows(0)("PatternNo")
                ' The ByRef pPLAcno is set here, before any calculation, so the caller gets the PL
                ' account even when the charge later comes out as 0; a null PLAcNo gives 0.
                pPLAcno = If(IsDBNull(lrsPatPat.Rows(0)("PLAcNo")), 0, lrsPatPat.Rows(0)("PLAcNo"))
                ''************************
                lrsPatSubPatComp = lobjChargeCalc.GetPatSubPatSlabs(lPattern, pSubPatNo)
                lrsPatSubPatType = lobjChargeCalc.GetPatSubPatTypeRule(lPattern, pSubPatNo, lBaseType, ldblAmtTypeSlabs, _
                                                                       lApplAmtType, lChgType)
                lModule = lrsPatSubPatType.Rows(0)("ApplyAmtType")
                lChgMethod = lrsPatSubPatType.Rows(0)("BaseType")
                ' pTrnDate must convert to a date; a value CDate cannot convert throws and is
                ' rethrown by the Catch.
                lToPeriod = CDate(pTrnDate)
                lTranDate = CDate(pTrnDate)
                ' When the pattern's Frequency is null or 1 and IsCalForPeriodical is 1, no charge
                ' is computed and 0 is returned; in every other case the charge is calculated.
                If (IsDBNull(lrsPatPat.Rows(0)("Frequency")) = True OrElse lrsPatPat.Rows(0)("Frequency") = 1) And IsCalForPeriodical = 1 Then
                    TrnChgForAmtTypeOnly = 0
                Else
                    ' The window is one calendar month from the transaction date: a transaction on
                    ' the 15th runs to the 15th of the next month, and from the 31st DateAdd lands
                    ' on the last day of a shorter next month.
                    lForPeriod = CDate(lToPeriod)
                    lToPeriod = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1.0#, lForPeriod)
                    If IsCalForPeriodical = 1 Then
                        ''****************************************************************************
                        With rsFinalOutPut
                            ' The row records pattern, sub-pattern, amount type, account and PL
                            ' account for the output table; pBranchCode is stored in the brGrade
                            ' column.
                            Dim NewRow As DataRow
                            ''************************
                            NewRow = .NewRow
                            NewRow.Item("PatternNo") = lPattern
                            NewRow.Item("SubPatternNo") = pSubPatNo
                            NewRow.Item("brGrade") = pBranchCode
                            NewRow.Item("ApplAmtType") = lrsPatSubPatType.Rows(0)("ApplyAmtType")
                            NewRow.Item("Acno") = pAcNo
                            NewRow.Item("PLAcNo") = lrsPatPat.Rows(0)("PLAcNo")
                            .Rows.Add(NewRow)
                        End With
                        ''************************
                    End If
                    ''**********************************
                    If lrsPatSubPatType.Rows(0)("ApplyAmtType") = 1 Then
                    ElseIf lrsPatSubPatType.Rows(0)("ApplyAmtType") = 2 Then
                        lPrvAmtTypeCharge = GetAvgBalance(pAcNo, lForPeriod, lToPeriod)
                    ElseIf lrsPatSubPatType.Rows(0)("ApplyAmtType") = 3 Then
                        lPrvAmtTypeCharge = GetMinBalance(pAcNo, lForPeriod, lToPeriod, 0)
                    ElseIf lrsPatSubPatType.Rows(0)("ApplyAmtType") = 4 Then
                        lPrvAmtTypeCharge = GetLimitBal(pAcNo, pBranchCode, lForPeriod, lToPeriod)
                    Else
                        If lrsPatSubPatType.Rows(0)("ApplyAmtType") = 5 Or _
                                  lrsPatSubPatType.Rows(0)("ApplyAmtType") = 6 Then
                        End If
                    End If
                    ' BaseType selects the calculator. Perc, Rate and MinCharge all go to
                    ' FChGForFolioEntryLeaves, passing the BaseType itself, and each call gets the
                    ' caller's pAmtTypeAmt, the slab table and the window.
                    If lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.Perc Then
                        lFinalCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, _
                                                                  lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), _
                                                                  Nothing, pChargeNo, False, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.Rate Then
                        lFinalCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, _
                                                               lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing, pChargeNo, False, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.MinCharge Then
                        lFinalCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, _
                                                               lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing, pChargeNo, False, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.Factor1 Then
                        ' Factor1 shares the withdrawal calculator with NoOfWithDrawal further
                        ' down.
                        lFinalCharge = FChGForCashWithdrawal(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                        ''************************
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.ClearCharge Then
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.DayDebit Then
                        lFinalCharge = FChGForDaysBelowMinBal(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.MonthBll Then
                        lFinalCharge = FChGForMthsBelowMinBal(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing, False, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.AvgAmount Then
                        ' AvgAmount is the only branch that takes lPrvAmtTypeCharge instead of
                        ' pAmtTypeAmt, so it depends on ApplyAmtType having produced a balance
                        ' above; with ApplyAmtType 1, 5 or 6 it receives 0.
                        lFinalCharge = FChGForAverageBalance(pAcNo, lPrvAmtTypeCharge, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.Limit Then
                        ' Limit and UtilLimit also receive the branch code along with the account.
                        lFinalCharge = FChGForLimit(pAcNo, pBranchCode, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing, False)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.UtilLimit Then
                        lFinalCharge = FChGForUnUtilLimit(pAcNo, pBranchCode, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.DebitOpr Then
                        ' DebitOpr is charged by the cash-deposit calculator.
                        lFinalCharge = FChGForCashDeposit(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfWithDrawal Then   ''for No of WithDrawal
                        lFinalCharge = FChGForCashWithdrawal(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfDr Then  '' For No Of Dr
                    ElseIf lrsPatSubPatType.Rows(0)("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.TransAmount Then  '' For TranAmt
                        lFinalCharge = FChGForTransAmount(pAcNo, pAmtTypeAmt, lrsPatSubPatComp, lForPeriod, lToPeriod, lrsPatSubPatType.Rows(0)("BaseType"), Nothing)
                    End If
                    ''******************************************************************
                    lPrvToPeriod = CDate(lToPeriod)
                    lForPeriod = CDate(lToPeriod)
                    lToPeriod = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1.0#, lForPeriod)
                    If CDate(lToPeriod) > CDate(lTranDate) AndAlso CDate(lForPeriod) < CDate(lTranDate) Then lToPeriod = CDate(lTranDate)
                End If
                ' Math.Round on a Decimal rounds half to even, so 12.345 becomes 12.34 and 12.355
                ' becomes 12.36.
                TrnChgForAmtTypeOnly = Math.Round(lFinalCharge, 2)
            End If
        Catch ex As Exception
            ' Any failure is rethrown as the result of LANVOVEXError, tagged with this method and
            ' module name, so the caller never gets a partial charge.
            Throw LANVOVEXError(ex, "TrnChgForAmtTypeOnly", gModuleName)
        Finally
            ' The references are dropped in Finally, so this runs on both the success and the
            ' error path.
            lobjChargeCalc = Nothing
            lobjCharge = Nothing
        End Try
    End Function

End Class
