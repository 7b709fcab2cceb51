' Classifies a range of loan and advance accounts of one account type into NPA codes and writes
' its working to a daily text log. Each account row fetched through GetAccountDetail is tested
' against up to five reasons: document renewal age, limit renewal age, overdue instalments,
' overdue interest and excess drawing power. A reason is tested only when its reason record and
' the account type's indicator both enable it. Each reason turns a month count into a parameter
' code, and that code can only raise the account's NPACD. The row, its month count and the rates
' then go to MarkNPA, and AccountTypeUpdate runs whenever a branch run ends, while progress is
' raised through the RecordProcess event.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bNpaCal
    Inherits BusinessCommon
    ''' <summary>
    ''' Returns True only when every fetched row has been processed. It returns False when AcType
    ''' and EndAcno are both zero, when the account type has no indicator record, when NpaCancel is
    ''' True, or when MarkNPA returns False for an account.
    ''' </summary>
    Public Function NPACalculationAcTypeWise(ByVal WorkingDate As Date, ByVal AcType As Short, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal updateAcTyp As Boolean, ByVal NpaCancel As Boolean, ByVal mUserId As String) As Boolean
        Dim Found As Boolean
        Dim FreeFileNo As Short
        Dim RowNo As Long
        Dim MaxCode As Short
        Dim objIntM As bInterestMaster
        Dim objNpaCalData As Solroza.Banking.CBS.CBSData.dNpaCal
        Dim objNPAParameter As bNPAParameter
        Dim objNPAIntMaster As bNPAIntMaster
        Dim objNpaReasion As bNpaReasion
        Dim objIntIndicator As biNPAINTIndicator
        Dim MonthPassed As Short
        ' These are declared without a type, so both are Object. Because Visual Basic names ignore
        ' case, nPaDate is the same variable as the NpaDate used for each row below.
        Dim intDate, nPaDate
        Try
            objIntM = New bInterestMaster
            objNPAIntMaster = New bNPAIntMaster
            objNpaReasion = New bNpaReasion
            objNPAParameter = New bNPAParameter
            objIntIndicator = New biNPAINTIndicator
            ' objAc, WDate, UserId, rsMain, drMain, Branch, NPACD, the rate values and the bln
            ' flags are not declared in this method. They are filled here and for each row before
            ' MarkNPA and AccountTypeUpdate run.
            objAc = New Solroza.Banking.CBS.CBSData.dNpaCal
            WDate = WorkingDate
            UserId = mUserId
            NPACalculationAcTypeWise = False
            ' MaxCode is one below GetNewCode's result and bounds every loop over parameter codes
            ' 1 to MaxCode. If it is below 1, those loops never run and every account keeps NPACD
            ' 1.
            MaxCode = objNPAParameter.GetNewCode() - 1
            ' With both values zero, the method returns False before any record is read or the log
            ' is opened.
            If AcType = 0 And EndAcno = 0 Then Exit Function
            ' The indicator record of this account type supplies Reason1 to Reason5, and each
            ' reason block runs only when its flag is -1 and its reason record exists. Without the
            ' indicator record the method leaves through ExitSub and returns False.
            Found = objIntIndicator.GetRecord(AcType, Nothing)
            If Not Found Then GoTo ExitSub
            rsMain = objAc.GetAccountDetail(AcType, StAcno, EndAcno)
            FreeFileNo = FreeFile()
            ' The file name carries the current day as ddMMyy and is opened for Append in the
            ' application folder, so every run on the same day adds to one log.
            FileOpen(FreeFileNo, My.Application.Info.DirectoryPath & "\" & "NPACAL" & Format(Now, "ddMMyy") & ".Log", OpenMode.Append)
            PrintLine(FreeFileNo, Replace(Space(80), " ", "#"))
            PrintLine(FreeFileNo, prtDataProcess.gBankName)
            PrintLine(FreeFileNo, "Npa Calculation ")
            PrintLine(FreeFileNo, Replace(Space(80), " ", "#"))

            For RowNo = 0 To rsMain.Rows.Count - 1
                ' Sends listeners the total row count, the zero-based index and the account number
                ' before any work is done on the row.
                RaiseEvent RecordProcess(rsMain.Rows.Count, RowNo, rsMain.Rows(RowNo).Item("Acno"))
                ' When NpaCancel is True, the method leaves through ExitSub with False before
                ' marking any account.
                If NpaCancel = True Then GoTo ExitSub
                ' StAcno is reused as scratch and takes the last six characters of Acno as a
                ' number. It is passed ByVal, so the caller's value is untouched.
                StAcno = CDbl(Right(rsMain.Rows(RowNo).Item("Acno"), 6))
                ' Resets the per-row state: flags, rates, code 1, zero months and NpaDate at the
                ' working date, so nothing carries over from the previous account. From here
                ' NpaDate can only move earlier.
                blnDocRenewalDate = False
                blnLmtRenewalDate = False
                blnOverDueInstallment = False
                blnOverDueInterest = False
                blnExcessDP = False
                dblIPRate = 0
                dblAPRate = 0
                NPACD = 1
                MonthPassed = 0
                NpaDate = WorkingDate
                ' Branch keeps this row's branch so the end-of-branch check after TheNext can
                ' compare it with the next row.
                Branch = rsMain.Rows(RowNo).Item("BranchCode")
                ' A ClearBalance of zero or more marks the account with a period of 1 and skips
                ' every reason check. Such rows still reach the separator and branch totals at
                ' TheNext.
                If rsMain.Rows(RowNo).Item("ClearBalance") >= 0 Then
                    PrintLine(FreeFileNo, rsMain.Rows(RowNo).Item("Acno"), Left(rsMain.Rows(RowNo).Item("Name") & Space(30), 30), " Balance Zero ")
                    drMain = rsMain.Rows(RowNo)
                    ' MarkNPA is given the working date of the row's branch from FetchWorkingDate,
                    ' not the WorkingDate argument.
                    MarkNPA(1, FetchWorkingDate(rsMain.Rows(RowNo).Item("BranchCode")))
                    GoTo TheNext
                End If
                PrintLine(FreeFileNo, rsMain.Rows(RowNo).Item("Acno"), Left(rsMain.Rows(RowNo).Item("Name") & Space(30), 30))

                ' First reason, document renewal age. It applies to advances only when AdvApply is
                ' 1 and to loans only when LoanApply is 1.
                If objNpaReasion.GetRecord(intDocumntRenualDate) And objIntIndicator.Reason1 = -1 Then
                    PrintLine(FreeFileNo, "Document Renual Date : " & rsMain.Rows(RowNo).Item("DocRenDate"))
                    If (objNpaReasion.AdvApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance) Or (objNpaReasion.LoanApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts) Then
                        If Not IsDBNull(rsMain.Rows(RowNo).Item("DocRenDate")) Then
                            ' Months are counted from DocRenDate, or from OpeningDate when
                            ' DocRenDate is DBNull.
                            MonthPassed = DateDiff(DateInterval.Month, CDate(rsMain.Rows(RowNo).Item("DocRenDate")), WorkingDate)
                        Else
                            MonthPassed = DateDiff(DateInterval.Month, CDate(rsMain.Rows(RowNo).Item("OpeningDate")), WorkingDate)
                        End If
                        ' A renewal in the current month or a later date gives zero or less, which
                        ' is raised to 1 so the lowest range can still match.
                        If MonthPassed <= 0 Then MonthPassed = 1
                        ' Codes are tried in ascending order, and the first code whose month range
                        ' holds MonthPassed decides. For example, with ranges 1: 0-3, 2: 4-12 and
                        ' 3: 13-999, an account 14 months old stops at code 3.
                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                If rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance Then
                                    ' When code 1 exists, its advance amount rate becomes the
                                    ' default before any range is checked, so an advance that
                                    ' matches nothing still carries a principal rate.
                                    If i = 1 Then dblAPRate = objNPAParameter.AmtProRateAdvance
                                    If MonthPassed >= objNPAParameter.StartRangeAdvavce And MonthPassed <= objNPAParameter.EndRangeAdvance Then
                                        PrintLine(FreeFileNo, "Start Range From ", objNPAParameter.StartRangeAdvavce & " To ", objNPAParameter.EndRangeAdvance, " Code No ", i)
                                        ' The flag is set for any matching code above 1, even when
                                        ' NPACD is already that high and nothing else changes.
                                        If i > 1 Then blnDocRenewalDate = True
                                        ' NPACD only rises: a match at or below the current code
                                        ' ends the loop without touching the rates or NpaDate.
                                        ' Across all reasons the account ends with the highest
                                        ' code found, and its rates come from the reason that
                                        ' first reached that code.
                                        If NPACD < i Then

                                            NPACD = i
                                        Else
                                            Exit For
                                        End If
                                        ' NpaDate moves back to DocRenDate, or to OpeningDate when
                                        ' DocRenDate is null, if that date is earlier.
                                        If NpaDate > IIf(IsDBNull(rsMain.Rows(RowNo).Item("DocRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("DocRenDate"))) Then NpaDate = IIf(IsDBNull(rsMain.Rows(RowNo).Item("DocRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("DocRenDate")))
                                        dblAPRate = objNPAParameter.AmtProRateAdvance
                                        dblIPRate = objNPAParameter.IntProRateAdvance
                                        Exit For
                                    End If
                                Else
                                    ' For loans, document renewal uses the loan interest ranges
                                    ' and defaults to code 1's loan amount rate.
                                    If i = 1 Then dblAPRate = objNPAParameter.AmtProRateLoan
                                    If MonthPassed >= objNPAParameter.StartRangeLoanInterest And MonthPassed <= objNPAParameter.EndRangeLoanInterest Then
                                        PrintLine(FreeFileNo, "Start Range From ", objNPAParameter.StartRangeLoanInterest & " To ", objNPAParameter.EndRangeLoanInterest, " Code No ", i)
                                        If i > 1 Then blnDocRenewalDate = True
                                        If NPACD < i Then

                                            NPACD = i
                                        Else
                                            Exit For
                                        End If
                                        If NpaDate > IIf(IsDBNull(rsMain.Rows(RowNo).Item("DocRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("DocRenDate"))) Then NpaDate = IIf(IsDBNull(rsMain.Rows(RowNo).Item("DocRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("DocRenDate")))
                                        dblAPRate = objNPAParameter.AmtProRateLoan
                                        dblIPRate = objNPAParameter.IntProRateLoan
                                        Exit For
                                    End If
                                End If
                            End If
                        Next i

                    End If
                End If
                ' Second reason, limit renewal age. It counts months from LimitRenDate or
                ' OpeningDate and raises zero or less to 1, but it sets no code-1 default rate.
                If objNpaReasion.GetRecord(intLimitRenewal) And objIntIndicator.Reason2 = -1 Then
                    PrintLine(FreeFileNo, "Limit Renual Date : " & rsMain.Rows(RowNo).Item("LimitRenDate") & "")
                    If (objNpaReasion.AdvApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance) Or (objNpaReasion.LoanApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts) Then
                        If Not IsDBNull(rsMain.Rows(RowNo).Item("LimitRenDate")) Then
                            MonthPassed = DateDiff(DateInterval.Month, CDate(rsMain.Rows(RowNo).Item("LimitRenDate")), WorkingDate)
                        Else
                            MonthPassed = DateDiff(DateInterval.Month, CDate(rsMain.Rows(RowNo).Item("OpeningDate")), WorkingDate)
                        End If
                        If MonthPassed <= 0 Then MonthPassed = 1
                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                If rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance Then
                                    ' Advances are matched against the advance ranges, and NpaDate
                                    ' can move back to LimitRenDate or OpeningDate.
                                    If MonthPassed >= objNPAParameter.StartRangeAdvavce And MonthPassed <= objNPAParameter.EndRangeAdvance Then
                                        PrintLine(FreeFileNo, "Limit Range From ", objNPAParameter.StartRangeAdvavce & " To ", objNPAParameter.EndRangeAdvance, " Code No ", i)
                                        If i > 1 Then blnLmtRenewalDate = True
                                        If NPACD < i Then

                                            NPACD = i
                                        Else
                                            Exit For
                                        End If
                                        If NpaDate > IIf(IsDBNull(rsMain.Rows(RowNo).Item("LimitRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("LimitRenDate"))) Then NpaDate = IIf(IsDBNull(rsMain.Rows(RowNo).Item("LimitRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("LimitRenDate")))
                                        dblAPRate = objNPAParameter.AmtProRateAdvance
                                        dblIPRate = objNPAParameter.IntProRateAdvance
                                        Exit For
                                    End If
                                Else
                                    ' Rows that are not advances are checked again for
                                    ' LoanAccounts, so other base types get no limit
                                    ' classification. Loans use the instalment ranges here.
                                    If rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                                        If MonthPassed >= objNPAParameter.StartRangeLoanInstallment And MonthPassed <= objNPAParameter.EndRangeLoanInstallment Then
                                            PrintLine(FreeFileNo, "Limit Range From ", objNPAParameter.StartRangeLoanInstallment & " To ", objNPAParameter.EndRangeLoanInstallment, " Code No ", i)
                                            If i > 1 Then blnLmtRenewalDate = True
                                            If NPACD < i Then

                                                NPACD = i
                                            Else
                                                Exit For
                                            End If
                                            If NpaDate > IIf(IsDBNull(rsMain.Rows(RowNo).Item("LimitRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("LimitRenDate"))) Then NpaDate = IIf(IsDBNull(rsMain.Rows(RowNo).Item("LimitRenDate")), rsMain.Rows(RowNo).Item("OpeningDate"), (rsMain.Rows(RowNo).Item("LimitRenDate")))
                                            dblAPRate = objNPAParameter.AmtProRateLoan
                                            dblIPRate = objNPAParameter.IntProRateLoan
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next i

                    End If
                End If
                ' Third reason, overdue instalments, for loans only.
                If objNpaReasion.GetRecord(intOverdueInstallment) And objIntIndicator.Reason3 = -1 Then
                    PrintLine(FreeFileNo, "Overdue Installment : ")
                    If objNpaReasion.LoanApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                        ' A missing due or paid count becomes 0 and a missing frequency becomes 30
                        ' days. These defaults are written into the in-memory row, so later reads
                        ' of the row see them.
                        If IsDBNull(rsMain.Rows(RowNo).Item("DueInstalment")) Then rsMain.Rows(RowNo).Item("DueInstalment") = 0
                        If IsDBNull(rsMain.Rows(RowNo).Item("PaidInstalment")) Then rsMain.Rows(RowNo).Item("PaidInstalment") = 0
                        If IsDBNull(rsMain.Rows(RowNo).Item("InstFrequency")) Then rsMain.Rows(RowNo).Item("InstFrequency") = 30

                        PrintLine(FreeFileNo, "Due Install " & rsMain.Rows(RowNo).Item("DueInstalment"), " Paid Installment " & rsMain.Rows(RowNo).Item("PaidInstalment"), " Install Freq " & rsMain.Rows(RowNo).Item("InstFrequency"))
                        ' Unpaid instalments are turned into months. For example, 10 due, 4 paid
                        ' and a frequency of 90 give 6 × 90 / 30 = 18 months. With nothing overdue
                        ' the count is 1, and a frequency of 0 or less counts as 30.
                        MonthPassed = IIf(rsMain.Rows(RowNo).Item("DueInstalment") > rsMain.Rows(RowNo).Item("PaidInstalment"), rsMain.Rows(RowNo).Item("DueInstalment") - rsMain.Rows(RowNo).Item("PaidInstalment"), 1)
                        MonthPassed = (MonthPassed * IIf(rsMain.Rows(RowNo).Item("InstFrequency") > 0, rsMain.Rows(RowNo).Item("InstFrequency"), 30)) / 30

                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                ' Only the loan instalment ranges are used in this reason.
                                If MonthPassed >= objNPAParameter.StartRangeLoanInstallment And MonthPassed <= objNPAParameter.EndRangeLoanInstallment Then
                                    PrintLine(FreeFileNo, "Od Inst Range From ", objNPAParameter.StartRangeLoanInstallment & " To ", objNPAParameter.EndRangeLoanInstallment, " ,Code No ", i)
                                    If i > 1 Then blnOverDueInstallment = True
                                    If NPACD < i Then

                                        NPACD = i
                                    Else
                                        Exit For
                                    End If
                                    ' The candidate date is FirstInstDate plus PaidInstalment ×
                                    ' frequency / 30 months. For example, 4 instalments paid at 30
                                    ' days give four months after FirstInstDate.
                                    If NpaDate > DateAdd(DateInterval.Month, rsMain.Rows(RowNo).Item("PaidInstalment") * (rsMain.Rows(RowNo).Item("InstFrequency") / 30), CDate(rsMain.Rows(RowNo).Item("FirstInstDate"))) Then NpaDate = DateAdd(DateInterval.Month, rsMain.Rows(RowNo).Item("PaidInstalment") * (rsMain.Rows(RowNo).Item("InstFrequency") / 30), CDate(rsMain.Rows(RowNo).Item("FirstInstDate")))
                                    dblAPRate = objNPAParameter.AmtProRateLoan
                                    dblIPRate = objNPAParameter.IntProRateLoan
                                    Exit For
                                End If
                            End If
                        Next i

                    End If
                End If
                ' Fourth reason, overdue interest, with separate ranges for advances and loans.
                If objNpaReasion.GetRecord(intOverudeinterest) And objIntIndicator.Reason4 = -1 Then
                    ' intDate is whatever getInterestPendingSince returns for the account. A
                    ' DBNull result counts as one month, and a zero or negative month count is not
                    ' raised to 1 here.
                    intDate = objIntM.getInterestPendingSince(rsMain.Rows(RowNo).Item("Acno"))
                    ' Because the names share a variable, this replaces the NpaDate built by the
                    ' earlier reasons with intDate.
                    nPaDate = intDate
                    PrintLine(FreeFileNo, "Overdue Interest : ", intDate, " Npa Int Due ", nPaDate)

                    If Not IsDBNull(intDate) Then
                        MonthPassed = DateDiff(DateInterval.Month, CDate(intDate), WorkingDate)
                    Else
                        MonthPassed = 1
                    End If
                    ' BaseType can equal only one of Advance and LoanAccounts, so at most one of
                    ' the two loops in this reason runs for a row.
                    If objNpaReasion.AdvApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance Then
                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                If MonthPassed >= objNPAParameter.StartRangeAdvavce And MonthPassed <= objNPAParameter.EndRangeAdvance Then
                                    PrintLine(FreeFileNo, "OD Int From ", objNPAParameter.StartRangeAdvavce, " To ", objNPAParameter.EndRangeAdvance, " Code No ", i)
                                    If i > 1 Then blnOverDueInterest = True
                                    If NPACD < i Then

                                        NPACD = i
                                    Else
                                        Exit For
                                    End If
                                    If NpaDate > intDate Then NpaDate = CDate(intDate)
                                    dblAPRate = objNPAParameter.AmtProRateAdvance
                                    dblIPRate = objNPAParameter.IntProRateAdvance
                                    Exit For
                                End If
                            End If
                        Next i
                    End If
                    If objNpaReasion.LoanApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                If MonthPassed >= objNPAParameter.StartRangeLoanInterest And MonthPassed <= objNPAParameter.EndRangeLoanInterest Then
                                    PrintLine(FreeFileNo, "OD Int From ", objNPAParameter.StartRangeLoanInterest, " To ", objNPAParameter.EndRangeLoanInterest, " Code No ", i)
                                    If i > 1 Then blnOverDueInterest = True
                                    If NPACD < i Then

                                        NPACD = i
                                    Else
                                        Exit For
                                    End If
                                    If NpaDate > intDate Then NpaDate = CDate(intDate)
                                    dblAPRate = objNPAParameter.AmtProRateLoan
                                    dblIPRate = objNPAParameter.IntProRateLoan
                                    Exit For
                                End If
                            End If
                        Next i
                    End If
                End If

                ' Fifth reason, for advances only: months since LastOperationDate, with zero or
                ' less raised to 1.
                If objNpaReasion.GetRecord(intExcessDrowingPower) And objIntIndicator.Reason5 = -1 Then
                    PrintLine(FreeFileNo, "Excess Drawing Power from last operation date : ")
                    If objNpaReasion.AdvApply = 1 And rsMain.Rows(RowNo).Item("BaseType") = EnumClass.BaseTypeEnum.Advance Then
                        ' The OpeningDate fallback is written into the row itself before the
                        ' months are counted.
                        If IsDBNull(rsMain.Rows(RowNo).Item("LastOperationDate")) Then rsMain.Rows(RowNo).Item("LastOperationDate") = rsMain.Rows(RowNo).Item("OpeningDate")
                        MonthPassed = DateDiff(DateInterval.Month, CDate(rsMain.Rows(RowNo).Item("LastOperationDate")), WorkingDate)
                        If MonthPassed <= 0 Then MonthPassed = 1
                        For i = 1 To MaxCode
                            If objNPAParameter.GetRecord(0, i) Then
                                If MonthPassed >= objNPAParameter.StartRangeAdvavce And MonthPassed <= objNPAParameter.EndRangeAdvance Then
                                    PrintLine(FreeFileNo, "DP From ", objNPAParameter.StartRangeAdvavce, " To ", objNPAParameter.EndRangeAdvance, " Code No ", i)
                                    If i > 1 Then blnExcessDP = True
                                    If NPACD < i Then

                                        NPACD = i
                                    Else
                                        Exit For
                                    End If
                                    If NpaDate > (rsMain.Rows(RowNo).Item("LastOperationDate")) Then NpaDate = (rsMain.Rows(RowNo).Item("LastOperationDate"))
                                    dblAPRate = objNPAParameter.AmtProRateAdvance
                                    dblIPRate = objNPAParameter.IntProRateAdvance
                                    Exit For
                                End If
                            End If
                        Next i
                    End If
                End If

                ' The MonthPassed logged and passed on is whatever the last applicable reason
                ' computed, or 0 when none applied. It is not necessarily the month count that
                ' produced NPACD.
                PrintLine(FreeFileNo, "Marking Npa Ac : ")
                PrintLine(FreeFileNo, "od period =" & CStr(MonthPassed) & " Amt Prov Rate =" & CStr(dblAPRate) & " Int Prov Rate =" & CStr(dblIPRate))
                drMain = rsMain.Rows(RowNo)
                ' drMain is set to the current row before each MarkNPA call. If MarkNPA returns
                ' False, the whole batch stops and the method returns False, so later rows are not
                ' processed.
                If MarkNPA(MonthPassed, FetchWorkingDate(rsMain.Rows(RowNo).Item("BranchCode"))) = False Then Exit Function
TheNext:
                ' DoEvents lets the Windows Forms message loop run between accounts, so screens
                ' driven by RecordProcess can repaint.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                PrintLine(FreeFileNo, Replace(Space(80), " ", "-"))
                ' The provision totals are logged at the last row and whenever the next row has
                ' another branch, and then AccountTypeUpdate runs for that branch with
                ' updateAcTyp. A branch whose rows are split by another branch is handled as
                ' separate runs.
                If RowNo = rsMain.Rows.Count - 1 Then      ''last
                    PrintLine(FreeFileNo, " Npa Interest Provision Cr ", NpaInterestProvisionCr)
                    PrintLine(FreeFileNo, " Npa Interest Provision Dr ", NpaInterestProvisionDr)
                    PrintLine(FreeFileNo, " Npa Principal Provision Cr ", NpaPrincipalProvisionCr)
                    PrintLine(FreeFileNo, " Npa Principal Provision Dr ", NpaPrincipalProvisionDr)
                    PrintLine(FreeFileNo, " Turn Npa Interest Provision Cr ", TurnNpaInterestProvisionCr)
                    PrintLine(FreeFileNo, " Turn Npa Interest Provision Dr ", TurnNpaInterestProvisionDr)
                    PrintLine(FreeFileNo, Replace(Space(20), " ", "="), Branch, " Branch Completed ", Replace(Space(20), " ", "="))
                    AccountTypeUpdate(Branch, rsMain.Rows(RowNo).Item("AcType"), updateAcTyp)
                ElseIf Branch <> rsMain.Rows(RowNo + 1).Item("BranchCode") Then
                    PrintLine(FreeFileNo, Replace(Space(20), " ", "="), Branch, " GL ", Replace(Space(20), " ", "="))
                    PrintLine(FreeFileNo, "Updating  GL ")
                    PrintLine(FreeFileNo, " Npa Interest Provision Cr ", NpaInterestProvisionCr)
                    PrintLine(FreeFileNo, " Npa Interest Provision Dr ", NpaInterestProvisionDr)
                    PrintLine(FreeFileNo, " Npa Principal Provision Cr ", NpaPrincipalProvisionCr)
                    PrintLine(FreeFileNo, " Npa Principal Provision Dr ", NpaPrincipalProvisionDr)
                    PrintLine(FreeFileNo, " Turn Npa Interest Provision Cr ", TurnNpaInterestProvisionCr)
                    PrintLine(FreeFileNo, " Turn Npa Interest Provision Dr ", TurnNpaInterestProvisionDr)
                    PrintLine(FreeFileNo, Replace(Space(20), " ", "="), Branch, " Branch Completed ", Replace(Space(20), " ", "="))
                    AccountTypeUpdate(Branch, rsMain.Rows(RowNo).Item("AcType"), updateAcTyp)
                End If
            Next RowNo
            ' This point is reached only after every row has been processed.
            NPACalculationAcTypeWise = True
            FileClose(FreeFileNo)

            Exit Function

' ExitSub sits at the end of the Try, so a jump here skips the remaining work but still runs
' Finally, and the result stays False.
ExitSub:
        Catch ex As Exception
            ' Any exception is wrapped by LANVOVEXError with a procedure label and g_modName and
            ' then rethrown, so callers get an error rather than False.
            Throw LANVOVEXError(ex, "nptCalculation", g_modName)
        Finally
            ' Closes the log whenever a file number was taken, on the cancel, exit and error paths
            ' as well, and drops the references to the helper objects.
            If FreeFileNo > 0 Then FileClose(FreeFileNo)
            intDate = Nothing
            nPaDate = Nothing
            objIntM = Nothing
            objNPAIntMaster = Nothing
            objNpaReasion = Nothing
            objNPAParameter = Nothing
            objNpaCalData = Nothing
        End Try
    End Function
End Class
