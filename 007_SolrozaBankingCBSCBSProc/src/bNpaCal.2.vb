' Classifies a range of advance and loan accounts by non-performing status, writes a trace to a
' daily log file and hands each account to MarkNPA. npaCalculation loads the account rows through
' dNpaCal. It marks each zero or credit balance with code 1 directly. For each debit balance it
' checks up to five configured reasons: document renewal, limit renewal, overdue instalment,
' overdue interest and excess drawing power. Each reason turns an age in months into one of the
' parameter codes held by bNPAParameter. The highest code found, the earliest qualifying date and
' that code's provision rates are kept in class-level fields, which must be set before MarkNPA
' runs. When the branch changes or the rows run out, provision totals are logged and
' AccountTypeUpdate runs for the branch just finished.
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bNpaCal : Inherits BusinessCommon


#Region "Npa Calculation"
    ''' <summary>
    ''' Returns True only when every fetched row went through MarkNPA without a False result and
    ''' without cancellation; errors are rethrown wrapped. updateAcTyp is only passed on to
    ''' AccountTypeUpdate.
    ''' </summary>
    Public Function npaCalculation(ByVal WorkingDate As Date, ByVal AcType As Short, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal updateAcTyp As Boolean, ByVal NpaCancel As Boolean, ByVal mUserId As String) As Boolean

        Dim objInt As bInterestMaster
        Dim objNpaAc As dNpaCal

        Dim objNpaP As bNPAIntMaster
        Dim objNpaResn As bNpaReasion
        Dim ObjNPAParemeter As bNPAParameter
        ' FileNo stays 0 unless the log file is opened, which lets Finally skip closing it.
        Dim FileNo As Short
        Dim prctr As Long
        Dim maxCode As Short
        Dim proBal As Boolean

        ' Declared as Object rather than Date because the pending-since value can be DBNull, which
        ' is tested below.
        Dim oldNPADueDate As Object
        Dim npaIntDueDate As Object


        Try

            objInt = New bInterestMaster
            objNpaP = New bNPAIntMaster
            objNpaResn = New bNpaReasion
            ObjNPAParemeter = New bNPAParameter
            objAc = New Solroza.Banking.CBS.CBSData.dNpaCal
            ' WDate and UserId are not locals, so they carry the working date and user to other
            ' members of the class during the run.
            WDate = WorkingDate
            UserId = mUserId
            proBal = False
            ' Parameter codes are scanned from 1 to maxCode, one less than GetNewCode's result; a
            ' result of 5 gives codes 1 to 4.
            maxCode = ObjNPAParemeter.GetNewCode() - 1

            ' When both AcType and EndAcno are zero, nothing is fetched or logged and the method
            ' returns False through ExitGen.
            If AcType <> 0 Or EndAcno <> 0 Then

                rsMain = objAc.GetAccountDetail(AcType, StAcno, EndAcno)
                FileNo = FreeFile()
                ' One log file per calendar day in the application folder, opened in Append mode
                ' so repeated runs on the same day add to it.
                FileOpen(FileNo, My.Application.Info.DirectoryPath & "\NPACAL" & Format(Now, "ddMMyy") & ".Log", OpenMode.Append)
                PrintLine(FileNo, Replace(Space(80), " ", "#"))
                PrintLine(FileNo, prtDataProcess.gBankName)
                PrintLine(FileNo, "Npa Calculation ")
                PrintLine(FileNo, Replace(Space(80), " ", "#"))

                prctr = 0
                ' The body moves prctr for a branch lookahead but always restores it before Next.
                For prctr = 0 To rsMain.Rows.Count - 1
                    RaiseEvent RecordProcess(rsMain.Rows.Count, prctr, rsMain.Rows(prctr).Item("Acno"))
                    ' NpaCancel is a by-value argument and is not changed in the loop, so when it
                    ' is True the run leaves at the first row through ExitGen and returns False.
                    If NpaCancel = True Then GoTo ExitGen

                    StAcno = Right(rsMain.Rows(prctr).Item("Acno"), 6)
                    ' These flags, rates, NPACD and NpaDate are class-level state and are reset
                    ' for every row so no account inherits another's result. NPACD starts at code
                    ' 1 and NpaDate at the working date. Each reason below can only raise the code
                    ' and pull the date earlier.
                    blnDocRenewalDate = False
                    blnLmtRenewalDate = False
                    blnOverDueInstallment = False
                    blnOverDueInterest = False
                    blnExcessDP = False
                    dblIPRate = 0
                    dblAPRate = 0
                    NPACD = 1
                    Dim MonthDifference As Short = 0
                    NpaDate = WorkingDate
                    Branch = rsMain.Rows(prctr).Item("BranchCode")

                    ' A zero or credit balance is marked with code 1 and a period of 1, and no
                    ' reason is checked for it.
                    If rsMain.Rows(prctr).Item("ClearBalance") >= 0 Then

                        PrintLine(FileNo, rsMain.Rows(prctr).Item("Acno"), Left(rsMain.Rows(prctr).Item("Name") & Space(30), 30), " Balance Zero ")
                        drMain = rsMain.Rows(prctr)
                        MarkNPA(1, FetchWorkingDate(rsMain.Rows(prctr).Item("BranchCode")))

                    Else

                        PrintLine(FileNo, rsMain.Rows(prctr).Item("Acno"), Left(rsMain.Rows(prctr).Item("Name") & Space(30), 30))

                        ' GetRecord loads the reason's settings. Its AdvApply and LoanApply values
                        ' decide whether the reason covers advances (BaseType 4), loans (BaseType
                        ' 5) or both.
                        If objNpaResn.GetRecord(intDocumntRenualDate) Then
                            PrintLine(FileNo, "Document Renual Date : " & rsMain.Rows(prctr).Item("DocRenDate"))
                            If (objNpaResn.AdvApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 4) Or (objNpaResn.LoanApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 5) Then


                                If Not IsDBNull(rsMain.Rows(prctr).Item("DocRenDate")) Then
                                    ' Age in whole months since the document renewal, or since
                                    ' opening if the account was never renewed.
                                    MonthDifference = DateDiff(DateInterval.Month, rsMain.Rows(prctr).Item("DocRenDate"), WorkingDate)
                                Else

                                    MonthDifference = DateDiff(DateInterval.Month, rsMain.Rows(prctr).Item("OpeningDate"), WorkingDate)
                                End If
                                ' A zero or negative age, such as a renewal in the current month,
                                ' is raised to 1.
                                If MonthDifference <= 0 Then MonthDifference = 1
                                ' The first code whose range holds the age ends the scan through
                                ' GoTo Lp1. For example, an age of 14 months against a code 3
                                ' covering 13 to 24 makes NPACD 3 and sets code 3's rates, unless
                                ' NPACD is already 3 or higher.
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        If rsMain.Rows(prctr).Item("BaseType") = 4 Then
                                            ' For advances, code 1's amount rate is recorded as a
                                            ' baseline even when the age lies outside code 1's
                                            ' range.
                                            If i = 1 Then
                                                dblAPRate = ObjNPAParemeter.AmtProRateAdvance
                                            End If
                                            If MonthDifference >= ObjNPAParemeter.StartRangeAdvavce And MonthDifference <= ObjNPAParemeter.EndRangeAdvance Then

                                                PrintLine(FileNo, "Start Range From ", ObjNPAParemeter.StartRangeAdvavce & " To ", ObjNPAParemeter.EndRangeAdvance, " Code No ", i)
                                                If i > 1 Then
                                                    blnDocRenewalDate = True
                                                End If
                                                ' A matching code that is not above the current
                                                ' NPACD still sets the reason flag when above 1, but
                                                ' it leaves the code, date and rates unchanged.
                                                If NPACD >= i Then GoTo Lp1
                                                NPACD = i
                                                ' NpaDate only moves earlier: it becomes the renewal
                                                ' date, or the opening date when there is none, if
                                                ' that is before the current NpaDate.
                                                If NpaDate > IIf(IsDBNull(rsMain.Rows(prctr).Item("DocRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("DocRenDate")) Then
                                                    NpaDate = IIf(IsDBNull(rsMain.Rows(prctr).Item("DocRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("DocRenDate"))
                                                End If
                                                dblAPRate = ObjNPAParemeter.AmtProRateAdvance
                                                dblIPRate = ObjNPAParemeter.IntProRateAdvance
                                                GoTo Lp1
                                            End If
                                        Else
                                            If i = 1 Then
                                                dblAPRate = ObjNPAParemeter.AmtProRateLoan
                                            End If
                                            ' Loans in this reason are matched against the loan
                                            ' interest ranges.
                                            If MonthDifference >= ObjNPAParemeter.StartRangeLoanInterest And MonthDifference <= ObjNPAParemeter.EndRangeLoanInterest Then

                                                PrintLine(FileNo, "Start Range From ", ObjNPAParemeter.StartRangeLoanInterest & " To ", ObjNPAParemeter.EndRangeLoanInterest, " Code No ", i)
                                                If i > 1 Then
                                                    blnDocRenewalDate = True
                                                End If
                                                If NPACD >= i Then GoTo Lp1
                                                NPACD = i
                                                If NpaDate > IIf(IsDBNull(rsMain.Rows(prctr).Item("DocRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("DocRenDate")) Then
                                                    NpaDate = IIf(IsDBNull(rsMain.Rows(prctr).Item("DocRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("DocRenDate"))
                                                End If
                                                dblAPRate = ObjNPAParemeter.AmtProRateLoan
                                                dblIPRate = ObjNPAParemeter.IntProRateLoan
                                                GoTo Lp1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
' Lp1 is reached after a matching code breaks the scan, and also when the reason is missing or
' does not apply.
Lp1:
                        If objNpaResn.GetRecord(intLimitRenewal) Then

                            PrintLine(FileNo, "Limit Renual Date : " & rsMain.Rows(prctr).Item("LimitRenDate") & "")

                            If (objNpaResn.AdvApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 4) Or (objNpaResn.LoanApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 5) Then

                                ' Same age rule as the document renewal check, using the limit
                                ' renewal date or the opening date.
                                If Not IsDBNull(rsMain.Rows(prctr).Item("LimitRenDate")) Then
                                    MonthDifference = DateDiff(DateInterval.Month, rsMain.Rows(prctr).Item("LimitRenDate"), WorkingDate)
                                Else
                                    MonthDifference = DateDiff(DateInterval.Month, rsMain.Rows(prctr).Item("OpeningDate"), WorkingDate)
                                End If

                                If MonthDifference <= 0 Then MonthDifference = 1
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        ' Advances use the advance ranges. Loans use the loan
                                        ' instalment ranges, and only rows whose BaseType is
                                        ' exactly 5 are checked there.
                                        If rsMain.Rows(prctr).Item("BaseType") = 4 Then
                                            If MonthDifference >= ObjNPAParemeter.StartRangeAdvavce And MonthDifference <= ObjNPAParemeter.EndRangeAdvance Then

                                                PrintLine(FileNo, "Limit Range From ", ObjNPAParemeter.StartRangeAdvavce & " To ", ObjNPAParemeter.EndRangeAdvance, " Code No ", i)

                                                If i > 1 Then
                                                    blnLmtRenewalDate = True
                                                End If
                                                If NPACD >= i Then GoTo Lp2
                                                NPACD = i
                                                ' Same earliest-date rule, based on the limit
                                                ' renewal date or the opening date.
                                                If NpaDate > IIf(IsDBNull(rsMain.Rows(prctr).Item("LimitRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("LimitRenDate")) Then
                                                    NpaDate = IIf(IsDBNull(rsMain.Rows(prctr).Item("LimitRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("LimitRenDate"))
                                                End If
                                                dblAPRate = ObjNPAParemeter.AmtProRateAdvance
                                                dblIPRate = ObjNPAParemeter.IntProRateAdvance
                                                GoTo Lp2
                                            End If
                                        Else
                                            If rsMain.Rows(prctr).Item("BaseType") = 5 Then
                                                If MonthDifference >= ObjNPAParemeter.StartRangeLoanInstallment And MonthDifference <= ObjNPAParemeter.EndRangeLoanInstallment Then

                                                    PrintLine(FileNo, "Limit Range From ", ObjNPAParemeter.StartRangeLoanInstallment & " To ", ObjNPAParemeter.EndRangeLoanInstallment, " Code No ", i)
                                                    If i > 1 Then
                                                        blnLmtRenewalDate = True
                                                    End If
                                                    If NPACD >= i Then GoTo Lp2
                                                    NPACD = i
                                                    If NpaDate > IIf(IsDBNull(rsMain.Rows(prctr).Item("LimitRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("LimitRenDate")) Then
                                                        NpaDate = IIf(IsDBNull(rsMain.Rows(prctr).Item("LimitRenDate")), rsMain.Rows(prctr).Item("OpeningDate"), rsMain.Rows(prctr).Item("LimitRenDate"))
                                                    End If
                                                    dblAPRate = ObjNPAParemeter.AmtProRateLoan
                                                    dblIPRate = ObjNPAParemeter.IntProRateLoan
                                                    GoTo Lp2
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
' Lp2 is reached after a match and when the limit renewal reason is missing or does not apply.
Lp2:
                        If objNpaResn.GetRecord(intOverdueInstallment) Then

                            PrintLine(FileNo, "Overdue Installment : ")

                            ' This reason is applied to loans only.
                            If (objNpaResn.LoanApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 5) Then

                                ' Missing instalment values are written back into the DataRow as
                                ' 0, 0 and 30. Later lines, and anything reading drMain, then see
                                ' the filled values.
                                If IsDBNull(rsMain.Rows(prctr).Item("DueInstalment")) Then rsMain.Rows(prctr).Item("DueInstalment") = 0
                                If IsDBNull(rsMain.Rows(prctr).Item("PaidInstalment")) Then rsMain.Rows(prctr).Item("PaidInstalment") = 0
                                If IsDBNull(rsMain.Rows(prctr).Item("InstFrequency")) Then rsMain.Rows(prctr).Item("InstFrequency") = 30
                                PrintLine(FileNo, "Due Install " & rsMain.Rows(prctr).Item("DueInstalment"), " Paid Installment " & rsMain.Rows(prctr).Item("PaidInstalment"), " Install Freq " & rsMain.Rows(prctr).Item("InstFrequency"))
                                ' Overdue count example: 5 due and 2 paid with a 90-day frequency
                                ' gives 3 × 90 / 30 = 9 months. If nothing is overdue, one
                                ' instalment is counted. A frequency of 0 or less is treated as 30
                                ' days. Unlike the date checks, a result below 1 is not raised
                                ' here.
                                MonthDifference = IIf(rsMain.Rows(prctr).Item("DueInstalment") > rsMain.Rows(prctr).Item("PaidInstalment"), rsMain.Rows(prctr).Item("DueInstalment") - rsMain.Rows(prctr).Item("PaidInstalment"), 1)

                                MonthDifference = (MonthDifference * IIf(rsMain.Rows(prctr).Item("InstFrequency") > 0, rsMain.Rows(prctr).Item("InstFrequency"), 30)) / 30
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        If MonthDifference >= ObjNPAParemeter.StartRangeLoanInstallment And MonthDifference <= ObjNPAParemeter.EndRangeLoanInstallment Then

                                            PrintLine(FileNo, "Od Inst Range From ", ObjNPAParemeter.StartRangeLoanInstallment & " To ", ObjNPAParemeter.EndRangeLoanInstallment, " ,Code No ", i)
                                            If i > 1 Then
                                                blnOverDueInstallment = True
                                            End If
                                            ' This check and the two after it leave with Exit For
                                            ' rather than a label, because they are followed
                                            ' directly by the next reason.
                                            If NPACD >= i Then Exit For
                                            NPACD = i

                                            ' The candidate date is the due date of the first
                                            ' unpaid instalment: FirstInstDate plus Paid ×
                                            ' frequency/30 months. Two paid monthly instalments
                                            ' give a date two months after FirstInstDate.
                                            If NpaDate > DateAdd(DateInterval.Month, rsMain.Rows(prctr).Item("PaidInstalment") * (rsMain.Rows(prctr).Item("InstFrequency") / 30), rsMain.Rows(prctr).Item("FirstInstDate")) Then
                                                NpaDate = DateAdd(DateInterval.Month, rsMain.Rows(prctr).Item("PaidInstalment") * (rsMain.Rows(prctr).Item("InstFrequency") / 30), rsMain.Rows(prctr).Item("FirstInstDate"))

                                            End If
                                            dblAPRate = ObjNPAParemeter.AmtProRateLoan
                                            dblIPRate = ObjNPAParemeter.IntProRateLoan
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If objNpaResn.GetRecord(intOverudeinterest) Then
                            ' Reads from bInterestMaster the date since which interest has been
                            ' pending. npaIntDueDate is a copy that is only written to the log.
                            oldNPADueDate = objInt.getInterestPendingSince(rsMain.Rows(prctr).Item("Acno"))
                            npaIntDueDate = oldNPADueDate

                            PrintLine(FileNo, "Overdue Interest : ", oldNPADueDate, " Npa Int Due ", npaIntDueDate)
                            ' Without a pending date the age is 1. A zero or negative month count
                            ' is not raised to 1 in this reason.
                            If Not IsDBNull(oldNPADueDate) Then
                                MonthDifference = DateDiff(DateInterval.Month, oldNPADueDate, WorkingDate)
                            Else
                                MonthDifference = 1
                            End If


                            ' The advance and loan checks are separate If blocks, but a row's
                            ' BaseType can satisfy only one of them.
                            If (objNpaResn.AdvApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 4) Then
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        If MonthDifference >= ObjNPAParemeter.StartRangeAdvavce And MonthDifference <= ObjNPAParemeter.EndRangeAdvance Then

                                            PrintLine(FileNo, "OD Int From ", ObjNPAParemeter.StartRangeAdvavce, " To ", ObjNPAParemeter.EndRangeAdvance, " Code No ", i)

                                            If i > 1 Then
                                                blnOverDueInterest = True
                                            End If
                                            If NPACD >= i Then
                                                Exit For
                                            End If
                                            NPACD = i
                                            ' The pending-interest date replaces NpaDate only when
                                            ' it is earlier.
                                            If NpaDate > oldNPADueDate Then
                                                NpaDate = oldNPADueDate
                                            End If
                                            dblAPRate = ObjNPAParemeter.AmtProRateAdvance
                                            dblIPRate = ObjNPAParemeter.IntProRateAdvance
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            If (objNpaResn.LoanApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 5) Then
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        If MonthDifference >= ObjNPAParemeter.StartRangeLoanInterest And MonthDifference <= ObjNPAParemeter.EndRangeLoanInterest Then

                                            PrintLine(FileNo, "OD Int From ", ObjNPAParemeter.StartRangeLoanInterest, " To ", ObjNPAParemeter.EndRangeLoanInterest, " Code No ", i)
                                            If i > 1 Then
                                                blnOverDueInterest = True
                                            End If
                                            If NPACD >= i Then
                                                Exit For
                                            End If
                                            NPACD = i
                                            If NpaDate > oldNPADueDate Then
                                                NpaDate = oldNPADueDate
                                            End If
                                            dblAPRate = ObjNPAParemeter.AmtProRateLoan
                                            dblIPRate = ObjNPAParemeter.IntProRateLoan
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If


                        If objNpaResn.GetRecord(intExcessDrowingPower) Then

                            PrintLine(FileNo, "Excess Drawing Power from last operation date : ")

                            ' This reason is applied to advances only.
                            If (objNpaResn.AdvApply = 1 And rsMain.Rows(prctr).Item("BaseType") = 4) Then

                                ' A missing LastOperationDate is replaced in the row with
                                ' OpeningDate, so the age counts from opening.
                                If IsDBNull(rsMain.Rows(prctr).Item("LastOperationDate")) Then rsMain.Rows(prctr).Item("LastOperationDate") = rsMain.Rows(prctr).Item("OpeningDate")
                                MonthDifference = DateDiff(DateInterval.Month, rsMain.Rows(prctr).Item("LastOperationDate"), WorkingDate)
                                If MonthDifference <= 0 Then MonthDifference = 1
                                For i = 1 To maxCode
                                    If ObjNPAParemeter.GetRecord(0, i) Then
                                        If MonthDifference >= ObjNPAParemeter.StartRangeAdvavce And MonthDifference <= ObjNPAParemeter.EndRangeAdvance Then

                                            PrintLine(FileNo, "DP From ", ObjNPAParemeter.StartRangeAdvavce, " To ", ObjNPAParemeter.EndRangeAdvance, " Code No ", i)
                                            If i > 1 Then
                                                blnExcessDP = True
                                            End If
                                            If NPACD >= i Then Exit For
                                            NPACD = i
                                            ' The last operation date becomes NpaDate when it is
                                            ' earlier.
                                            If NpaDate > rsMain.Rows(prctr).Item("LastOperationDate") Then
                                                NpaDate = rsMain.Rows(prctr).Item("LastOperationDate")

                                            End If

                                            dblAPRate = ObjNPAParemeter.AmtProRateAdvance
                                            dblIPRate = ObjNPAParemeter.IntProRateAdvance
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        PrintLine(FileNo, "Marking Npa Ac : ")

                        ' The logged MonthDifference, which is also passed to MarkNPA, comes from
                        ' the last reason that computed an age. That reason need not be the one
                        ' that set NPACD.
                        PrintLine(FileNo, "od period =" & MonthDifference & " Amt Prov Rate =" & dblAPRate & " Int Prov Rate =" & dblIPRate)
                        ' drMain is pointed at the current row before MarkNPA is called, as in the
                        ' zero-balance branch.
                        drMain = rsMain.Rows(prctr)

                        ' A False result from MarkNPA stops the run. The remaining accounts and
                        ' the branch completion are skipped, Finally closes the log, and False is
                        ' returned.
                        If Not MarkNPA(MonthDifference, FetchWorkingDate(rsMain.Rows(prctr).Item("BranchCode"))) Then GoTo ExitGen

                    End If
                    ' DoEvents lets the Windows Forms message loop handle pending messages between
                    ' accounts, which keeps a calling UI responsive during long runs.
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.DoEvents()
                    PrintLine(FileNo, Replace(Space(80), " ", "-"))
                    ' Lookahead: prctr moves to the next row to detect the end of the table or a
                    ' change of BranchCode. Rows must arrive grouped by BranchCode, or a branch
                    ' would be completed more than once.
                    prctr = prctr + 1
                    ' On the last row, prctr steps back to the current row. The provision totals
                    ' are logged (these fields are not reset in this method), and
                    ' AccountTypeUpdate runs for the final branch using the current row's AcType.
                    If prctr = rsMain.Rows.Count Then
                        prctr = prctr - 1
                        PrintLine(FileNo, " Npa Interest Provision Cr ", NpaInterestProvisionCr)
                        PrintLine(FileNo, " Npa Interest Provision Dr ", NpaInterestProvisionDr)
                        PrintLine(FileNo, " Npa Principal Provision Cr ", NpaPrincipalProvisionCr)
                        PrintLine(FileNo, " Npa Principal Provision Dr ", NpaPrincipalProvisionDr)
                        PrintLine(FileNo, " Turn Npa Interest Provision Cr ", TurnNpaInterestProvisionCr)
                        PrintLine(FileNo, " Turn Npa Interest Provision Dr ", TurnNpaInterestProvisionDr)

                        PrintLine(FileNo, Replace(Space(20), " ", "="), Branch, " Branch Completed ", Replace(Space(20), " ", "="))
                        AccountTypeUpdate(Branch, rsMain.Rows(prctr).Item("AcType"), updateAcTyp)
                        ' Together with the decrement below, this leaves prctr on the current row.
                        prctr = prctr + 1

                    ElseIf Branch <> rsMain.Rows(prctr).Item("BranchCode") Then

                        ' The next row belongs to another branch, so the branch just finished gets
                        ' the same totals log and AccountTypeUpdate. prctr goes back first so that
                        ' the finished branch's own row supplies AcType.
                        PrintLine(FileNo, Replace(Space(20), " ", "="), Branch, " GL ", Replace(Space(20), " ", "="))
                        PrintLine(FileNo, "Updating  GL ")
                        prctr = prctr - 1

                        PrintLine(FileNo, " Npa Interest Provision Cr ", NpaInterestProvisionCr)
                        PrintLine(FileNo, " Npa Interest Provision Dr ", NpaInterestProvisionDr)
                        PrintLine(FileNo, " Npa Principal Provision Cr ", NpaPrincipalProvisionCr)
                        PrintLine(FileNo, " Npa Principal Provision Dr ", NpaPrincipalProvisionDr)
                        PrintLine(FileNo, " Turn Npa Interest Provision Cr ", TurnNpaInterestProvisionCr)
                        PrintLine(FileNo, " Turn Npa Interest Provision Dr ", TurnNpaInterestProvisionDr)
                        PrintLine(FileNo, Replace(Space(20), " ", "="), Branch, " Branch Completed ", Replace(Space(20), " ", "="))
                        AccountTypeUpdate(Branch, rsMain.Rows(prctr).Item("AcType"), updateAcTyp)
                        prctr = prctr + 1

                    End If
                    ' Undoes the lookahead step in all three cases, so that For's own increment
                    ' moves to the next row.
                    prctr = prctr - 1

                Next

                ' proBal becomes True only when the loop reaches the end without cancellation or a
                ' MarkNPA failure.
                proBal = True
                FileClose(FileNo)
            Else
                GoTo ExitGen
            End If

        Catch ex As Exception
            ' Errors are wrapped with the routine label and module name and rethrown, so the
            ' caller gets an exception rather than False.
            Throw LANVOVEXError(ex, "nptCalculation", g_modName)
        Finally
            ' Finally also runs when GoTo ExitGen leaves the Try block, so the log is closed on
            ' cancellation and on MarkNPA failure.
            If FileNo <> 0 Then FileClose(FileNo)

            oldNPADueDate = Nothing
            npaIntDueDate = Nothing
            objInt = Nothing
            objNpaP = Nothing
            objNpaResn = Nothing
            ObjNPAParemeter = Nothing
            objNpaAc = Nothing
        End Try
' ExitGen is reached both normally and by GoTo. proBal is still False here unless the loop
' completed.
ExitGen:
        Return proBal

    End Function

#End Region
End Class
