' Runs fixed-deposit interest application or provision calculation over a range of account types
' and branches, then posts the branch-level totals. CalculateIntFromCalculation reads currency
' rows for the account-type range and keeps only schemes of base type 6 with nature F, R, D or C.
' For each branch from FromBranchCode to ToBranchCode it fetches that scheme's deposit accounts
' and passes each one to CalcProvForAc or ApplyIntForAc, depending on IsForProvision. Shared
' fields such as vCurBrProvision and vCurBrPaidInt are cleared before each branch's accounts are
' processed and posted afterwards when PartyEffect is set. AddToLog appends text to a per-function
' log file under FDLog in the application directory.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDInterest
    Inherits BusinessCommon


    Public Function CalculateIntFromCalculation() As Boolean
        Dim i As Integer
        Dim lRs As DataTable
        Dim lRsBr As DataTable
        Dim adoACTypes As New dAccountType
        Dim lRsBranches As DataTable = New DataTable
        Dim adoAccounts As dAccounts
        Dim bankParamData As dBankParameters
        Dim lRsAccCode As DataTable = New DataTable
        Dim GCurrency As String = ""
        Dim vCurOldCummProvision As Decimal
        Dim row As DataRow = Nothing

        Try
            adoAccounts = New dAccounts
            objAcType = New bAccountType
            objDeposit = New bDepositMaster
            objAcTypeBr = New bAccountTypeBr
            Dim lActype As Integer = FromAcType
            Dim lBrCode As Integer = FromBranchCode
            vCurBrProvision = Nothing

            ' A blank or whitespace-only mSchemeNature means no nature filter, so every currency
            ' row in the account-type range is returned.
            If mSchemeNature.Trim <> "" Then
                lRs = adoACTypes.GetCurrencyListBySchemeNature(FromAcType, ToAcType, mSchemeNature)
            Else
                lRs = adoACTypes.GetCurrencyList(FromAcType, ToAcType)
            End If
            bankParamData = New dBankParameters
            ' dtMainYearEndDate is filled here but is passed on only in the account-range query
            ' below.
            bankParamData.GetYearEndDate(dtMainYearEndDate)
            For Each row In lRs.Rows
                lActype = row.Item("code")
                ' A null currency becomes an empty string, and that empty string is then used for
                ' every lookup on this type.
                GCurrency = IIf(IsDBNull(row.Item("CurrencyCode")), "", row.Item("CurrencyCode"))
                If objAcType.GetRecord(lActype, GCurrency) Then
                    ' Only base type 6 (deposit) with nature "F", "R", "D" or "C" is processed.
                    If (objAcType.BaseType) = 6 AndAlso (objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Or objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "C") Then

                        ' Set once per qualifying account type, so it stays in effect for all
                        ' branches of that type until the next type overwrites it.
                        IsFloatingFD = objAcType.IsFloatingFD

                        lBrCode = FromBranchCode
                        ' The branch range is inclusive; if FromBranchCode is greater than
                        ' ToBranchCode, no branch is processed.
                        Do While lBrCode <= ToBranchCode
                            If vblnIsCalledFromDayBegin Then
                                ' When called from day begin, each branch gets its own working
                                ' date before its accounts are read.
                                WorkingDate = FetchWorkingDate(lBrCode)
                            End If

                            Call objAcTypeBr.GetRecord(CShort(lActype), lBrCode, GCurrency, False)

                            ' These totals are cleared for every branch and type so that amounts
                            ' from the previous branch are never posted again.
                            vCurDepProduct = Nothing
                            vCurIntDue = Nothing
                            vCurIntProv = Nothing
                            vCurIntOpen = Nothing
                            vCurOldBrSchProvAmount = Nothing
                            vCurBrProvision = Nothing
                            vCurBrPaidInt = Nothing
                            vCurBrTaxPaid = Nothing
                            'For scheme based records
                            If mvarFromAc = 0 And mvarToAc = 0 Then
                                lRsAccCode = adoAccounts.GetListByAcTypeFordeposit(lActype, lActype, _
                                                                                   lBrCode, lBrCode, 0, 0, GCurrency, "9", IntDate, , , )
                            Else
                                lRsAccCode = adoAccounts.GetListByAcTypeFordeposit(lActype, lActype, _
                                                                                   lBrCode, lBrCode, _
                                                                                   mvarFromAc, mvarToAc, _
                                            GCurrency, mvarFDIntFreq, IntDate, , True, dtMainYearEndDate)
                            End If
                            For i = 0 To lRsAccCode.Rows.Count - 1
                                ' Column 0 is filtered again only when mvarIsAcRangeActive is set.
                                ' For example, with a range of 100 to 200, account 250 is skipped.
                                If mvarIsAcRangeActive = False OrElse (lRsAccCode.Rows(i)(0) >= mvarFromAc And lRsAccCode.Rows(i)(0) <= mvarToAc) Then
                                    If IsForProvision Then
                                        CalcProvForAc(lRsAccCode.Rows(i)(0))
                                    Else
                                        ApplyIntForAc(lRsAccCode.Rows(i)(0), True, lRsAccCode.Rows(i)("customernumber"), lRsAccCode.Rows(i)("name"), lRsAccCode.Rows(i))
                                    End If
                                End If
                            Next


                            If PartyEffect Then
                                ' For a numeric field, comparing with Nothing is the same as
                                ' comparing with zero, so a zero branch total is not posted.
                                If vCurBrProvision <> Nothing Then
                                    mvarBrSchemeTotal = vCurBrProvision
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0646"))
                                    If vblnIsCalledFromDayBegin Then  'reversal of provision will not happen since cumm will be rollovered
                                        ' Passes False with an old amount of 0. The non-day-begin
                                        ' path passes True with vCurOldBrSchProvAmount.
                                        PostAcForProv(vCurBrProvision, lBrCode, False, 0)
                                    Else
                                        PostAcForProv(vCurBrProvision, lBrCode, True, vCurOldBrSchProvAmount)
                                    End If
                                End If
                                If vCurBrPaidInt <> Nothing Then
                                    mvarBrSchemeTotal = vCurBrPaidInt
                                    RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0647"))
                                    PostForCummPaidApply(0, vCurBrPaidInt, lBrCode, TransCummType.TypeBase, CummPostType.TypeBase, 0, (Not vblnIsCalledFromDayBegin), GCurrency)
                                    ' Zeroed after posting, so the check that follows the loop
                                    ' does not copy it into mvarBrSchemeTotal.
                                    vCurBrPaidInt = 0
                                End If
                            End If                  'If PartyEffect Then
                            lBrCode = lBrCode + 1
                            ' mvarBrSchemeTotal ends up holding paid interest if that total is
                            ' nonzero, otherwise the provision total.
                            If vCurBrProvision <> Nothing Then
                                mvarBrSchemeTotal = vCurBrProvision
                            End If
                            If vCurBrPaidInt <> Nothing Then
                                mvarBrSchemeTotal = vCurBrPaidInt
                            End If
                        Loop                'looping for all Branches
                    End If
                End If
            Next

            RaiseEvent InfoMsg(GetBusinessMessage(BusinessResource.CommonResource, "Msg0648"))

            CalculateIntFromCalculation = True
            Exit Function

        Catch ex As Exception
            ' Any failure is rewrapped under the name "CalculateInt", so the rows already
            ' processed are not rolled back here.
            Throw LANVOVEXError(ex, "CalculateInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Each call opens the file in append mode, writes a blank line and then pQuery, and closes it
    ''' again.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        Dim FF As Short
        FF = FreeFile()
        Dim strDirectory As String
        strDirectory = My.Application.Info.DirectoryPath & "\FDLog"
        If Not System.IO.Directory.Exists(strDirectory) Then
            System.IO.Directory.CreateDirectory(strDirectory)
        End If
        ' The handler is enabled only after the directory step. Directory errors therefore
        ' propagate, while errors opening or writing the file are swallowed once the handle is
        ' closed.
        On Error GoTo Err
        FileOpen(FF, strDirectory & "\" & pFunctionName & ".log", OpenMode.Append)
        PrintLine(FF, vbCrLf & pQuery)
        FileClose(FF)
        Exit Sub
Err:
        FileClose(FF)
    End Sub
End Class
