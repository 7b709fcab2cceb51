' Computes day-by-day interest on purchased bills and prints per-bill interest statements to file
' number 1. It can also post the interest and move each bill's application dates forward, and at
' the start of a year it reverses reserved receivable interest. Every calculation goes through
' shared arrays indexed by (month, day): the caller fills vForDt and vPurAmt for each day of a
' bill, sGetIntRateForPrd fills vIntRate, fCalcIntAmt derives vIntAmt from them, and
' sPrintDailyInt or fTotalIntForPrd read them back from IntFromDate to IntToDate. Those two
' properties, not the method parameters, bound the later steps, so they have to cover the range
' that was filled. The current bill row sits in drOCC, which UpdateIntApplDtAmt edits in place
' before DailyInterestCalc saves the whole table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


Public Class bOCCOBCIntAppl : Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so a rethrown error identifies
    ''' where in this class it was raised.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOCCOBCIntAppl"
    ''' <summary>
    ''' Start of the range walked by fCalcIntAmt, the print routines and fTotalIntForPrd. It is held
    ''' as Object and converted with CDate at each use, so any value CDate accepts can be assigned.
    ''' </summary>
    Private mvarIntFromDate As Object
    Private mvarIntToDate As Object
    Private mvarBillFrom As Integer
    Private mvarBillTo As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Data-layer helper for bill lists, rate lookups, the reversal lists and saving changed rows.
    ''' It is created per instance, so the fresh instance made in fYearBeginReverse gets its own.
    ''' </summary>
    Private dOCCInt As New dOCCOBCIntCalc
    ''' <summary>
    ''' Used with bBillCtrlBr only in fIntRecbleForUpFrontBills: the branch record supplies
    ''' callingCode, and this helper turns it into the bill-control row holding the interest
    ''' accounts.
    ''' </summary>
    Private dBillCtrl As New dBillsControl
    Private bBillCtrlBr As New bBillsControlBranch

    Dim dOCC As docc
    ''' <summary>
    ''' Days per month, indexed 1 to 12 with slot 0 unused. February is fixed at 28 in the
    ''' constructor, so ODMtlyQtlyIntCal builds 28 February as month end in leap years too.
    ''' </summary>
    Dim LDay(12) As Short

    ''' <summary>
    ''' Per-day working arrays indexed (month, day), e.g. 5 March is (3, 5); row 0 and column 0 are
    ''' not used. The year is not part of the key, so a range longer than a year writes the same
    ''' calendar day into one slot, and slots outside the current range keep values from the
    ''' previous bill.
    ''' </summary>
    Dim vForDt(12, 31) As Object
    Dim vIntRate(12, 31) As Object
    Dim vPurAmt(12, 31) As Object
    Dim vIntAmt(12, 31) As Object

    ''' <summary>
    ''' Class-level total. sPrintInt, sPrintDailyInt and fTotalIntForPrd each declare a local
    ''' vMtlyTotal that hides this field inside them.
    ''' </summary>
    Dim vMtlyTotal As Double
    Dim rsOCC As DataTable
    Dim rsOBC As DataTable
    Dim rsBctrl As DataTable
    ''' <summary>
    ''' Current bill row. UpdateIntApplDtAmt and ODMtlyQtlyIntCal read and write it directly instead
    ''' of taking a parameter, so it has to point at the right bill before either is called.
    ''' </summary>
    Dim drOCC As DataRow
    ''' <summary>
    ''' Row cursor shared by the loops in PrdInterestCalc, DailyInterestCalc and fYearBeginReverse.
    ''' Each loop resets it to zero, so a nested call on the same instance would move the outer
    ''' loop's position.
    ''' </summary>
    Dim iCount As Long

    ''' <summary>
    ''' PostIntAcEntry appends the message text here when no bills-control record exists for the
    ''' bill type. Nothing here clears it.
    ''' </summary>
    Public ErrorStr As String

    Public Property IntFromDate() As Object
        Get
            IntFromDate = mvarIntFromDate
        End Get
        Set(ByVal value As Object)
            mvarIntFromDate = value
        End Set
    End Property

    Public Property IntToDate() As Object
        Get
            IntToDate = mvarIntToDate
        End Get
        Set(ByVal value As Object)
            mvarIntToDate = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but backed by an Integer field. Under Option Strict Off the setter converts the
    ''' value, and a value that is not numeric throws at assignment.
    ''' </summary>
    Public Property BillFrom() As Object
        Get
            BillFrom = mvarBillFrom
        End Get
        Set(ByVal value As Object)
            mvarBillFrom = value
        End Set
    End Property

    Public Property BillTo() As Object
        Get
            BillTo = mvarBillTo
        End Get
        Set(ByVal value As Object)
            mvarBillTo = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' For each bill of the branch in the period, builds that bill's daily amounts, computes daily
    ''' interest and prints its statement. Returns True unless an exception is rethrown. fCalcIntAmt
    ''' and sPrintDailyInt walk IntFromDate..IntToDate, which this method does not set, so the
    ''' caller sets them to the same range as pFromDt..pToDt.
    ''' </summary>
    Public Function PrdInterestCalc(ByVal pFromDt As Object, ByVal pToDt As Object) As Boolean
        Dim rsLocOCC As DataTable
        Try
            PrdInterestCalc = True
            rsLocOCC = dOCCInt.fFindBillsInPrd(pFromDt, pToDt, BranchCode)

            ' Rates depend only on dates, not on the bill, so vIntRate is filled once here for the
            ' whole period and reused by every bill in the loop.
            Call sGetIntRateForPrd(pFromDt, pToDt)

            Dim X As Integer
            Dim X1 As Integer
            Dim mPostDate As Object
            iCount = 0
            Do While iCount <= rsLocOCC.Rows.Count - 1
                drOCC = rsLocOCC.Rows(iCount)
                ' A bill bought on or before the period start is open for the whole period, so
                ' every day from pFromDt to pToDt is decided from its recovery and
                ' last-application dates.
                If CDate(drOCC("purchasedate")) <= CDate(pFromDt) Then
                    mPostDate = drOCC("purchasedate")

                    For X1 = CDate(pFromDt).ToOADate To CDate(pToDt).ToOADate
                        ' A null RecDate is replaced by pToDt, so in that case the last day of the
                        ' period itself takes this branch and carries no amount. Otherwise every
                        ' day on or after the recovery date is zero.
                        If CDate(IIf(IsDBNull(drOCC("RecDate")), CDate(pToDt), drOCC("RecDate"))) <= DateTime.FromOADate(X1) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        ElseIf CDate(IIf(IsDBNull(drOCC("LastIntApplDate")), CDate(pToDt), drOCC("LastIntApplDate"))) >= DateTime.FromOADate(X1) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        Else
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = drOCC("purchaseamount")
                        End If
                    Next X1
                Else
                    X = DateDiff(DateInterval.Day, pFromDt, drOCC("purchasedate"))
                    mPostDate = pFromDt
                    ' Days from period start up to the purchase date carry no amount. The purchase
                    ' day is covered by this loop and the next one, and the second loop's value
                    ' wins.
                    For X1 = CDate(pFromDt).ToOADate To CDate(drOCC("purchasedate")).ToOADate
                        vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = X1
                        vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                    Next X1
                    For X1 = CDate(drOCC("purchasedate")).ToOADate To CDate(pToDt).ToOADate
                        ' This test does not depend on X1, so the whole stretch from the purchase
                        ' date to pToDt takes one value: zero when RecDate is on or after pToDt,
                        ' the purchase amount otherwise.
                        If CDate(drOCC("RecDate")) >= CDate(pToDt) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        Else
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = drOCC("purchaseamount")
                        End If
                    Next X1
                End If

                ' Must follow the fill above and sGetIntRateForPrd, because it multiplies vPurAmt
                ' by vIntRate day by day.
                Call fCalcIntAmt()

                Call PrintHeader(drOCC("Number"), drOCC("Type"), drOCC("Year"))
                Call sPrintDailyInt()

                iCount = iCount + 1
            Loop
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrdInterestCalc", g_modName)
        Finally
            rsLocOCC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Daily interest = amount × annual percentage rate / 36500, i.e. divided by 100 for the
    ''' percentage and by 365 days, even in leap years. Example: 100000 at 9 gives 900000 / 36500 =
    ''' 24.6575 for the day. Only days from IntFromDate to IntToDate are recomputed.
    ''' </summary>
    Private Function fCalcIntAmt() As Boolean
        Try
            fCalcIntAmt = True

            Dim I1 As Object
            For I1 = CDate(IntFromDate).ToOADate To CDate(IntToDate).ToOADate Step 1
                vIntAmt(Month(I1), Day(I1)) = vPurAmt(Month(I1), Day(I1)) * vIntRate(Month(I1), Day(I1)) / 36500
            Next I1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCalcIntAmt", g_modName)
        End Try
    End Function

    Private Function fFindProductDays() As Integer

        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindProductDays", g_modName)

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fills vIntRate for every day from pFromDt to pToDt in three passes. First every day gets the
    ''' rate in force on pFromDt. Then each rate row effective in the period is written on its
    ''' effective day only. Finally a carry-forward pass spreads each change to the following days.
    ''' </summary>
    Private Sub sGetIntRateForPrd(ByVal pFromDt As Object, ByVal pToDt As Object)
        Dim vIntTbl As DataTable
        Try
            Dim vPrevIntRate As Double
            Dim vIntRateTemp As Double
            Dim vCurrDt As Object
            Dim drLoc As DataRow
            vIntRateTemp = dOCCInt.FindIntRateForDt(pFromDt, EnumClass.EnOCCOBCBaseType.enIntReceivable)

            ' Seeds every day with the opening rate, so days with no rate row still have a value
            ' for fCalcIntAmt.
            For vCurrDt = CDate(pFromDt).ToOADate To CDate(pToDt).ToOADate
                vIntRate(Month(vCurrDt), Day(vCurrDt)) = vIntRateTemp
            Next vCurrDt

            vIntTbl = dOCCInt.FindIntRateInPrd(pFromDt, pToDt, EnumClass.EnOCCOBCBaseType.enIntReceivable)

            For Each drLoc In vIntTbl.Rows
                vCurrDt = drLoc("EffectiveDate")
                vIntRate(Month(vCurrDt), Day(vCurrDt)) = drLoc("IntRate")
            Next

            ' Carry-forward pass. vPrevIntRate keeps the first day's rate, so a change is adopted
            ' only when it differs both from the day before and from that opening rate. Example: 9
            ' from the 1st, 10 effective on the 10th and 9 again on the 20th gives 9 for the 1st
            ' to 9th, then 10 from the 10th to the end, because the 20th's 9 equals vPrevIntRate.
            For vCurrDt = CDate(pFromDt).ToOADate To CDate(pToDt).ToOADate

                If vCurrDt > CDate(pFromDt) Then
                    If vIntRate(Month(vCurrDt), Day(vCurrDt)) <> vIntRate(Month(vCurrDt - 1), Day(vCurrDt - 1)) Then
                        If vIntRate(Month(vCurrDt), Day(vCurrDt)) <> vPrevIntRate Then
                            vIntRateTemp = vIntRate(Month(vCurrDt), Day(vCurrDt))
                        End If
                    End If
                Else
                    vIntRateTemp = vIntRate(Month(vCurrDt), Day(vCurrDt))
                    vPrevIntRate = vIntRateTemp
                End If
                vIntRate(Month(vCurrDt), Day(vCurrDt)) = vIntRateTemp
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindProductDays", g_modName)

        Finally
            vIntTbl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only the month-length table is prepared here. The day arrays start empty and are filled by
    ''' the calculation methods.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        LDay(1) = 31
        LDay(2) = 28
        LDay(3) = 31
        LDay(4) = 30
        LDay(5) = 31
        LDay(6) = 30
        LDay(7) = 31
        LDay(8) = 31
        LDay(9) = 30
        LDay(10) = 31
        LDay(11) = 30
        LDay(12) = 31
    End Sub

    ''' <summary>
    ''' Writes a three-line banner before each bill's statement. PrintLine needs file number 1 to be
    ''' open already; nothing in this class opens it.
    ''' </summary>
    Private Sub PrintHeader(ByVal pOCCNo As Integer, ByVal pOCCType As Short, ByVal pOCCYear As Short)
        Dim pPrintLine As String
        pPrintLine = "-------------------------------------------"
        PrintLine(1, pPrintLine)
        pPrintLine = "For OCC NO. / Year / Type :" & pOCCNo & " / " & pOCCYear & " / " & pOCCType
        PrintLine(1, pPrintLine)
        pPrintLine = "-------------------------------------------"
        PrintLine(1, pPrintLine)
    End Sub

    ''' <summary>
    ''' Builds a condensed statement: consecutive days with the same rate form one line showing the
    ''' day count and summed interest, followed by a bill total.
    ''' </summary>
    Private Sub sPrintInt()
        Dim vXDt As Object

        Try

            Dim vMtlyTotal As Double
            Dim vRateTotal As Double
            Dim vMtlyIntAmt As Double
            Dim vCount As Short
            For vXDt = CDate(IntFromDate).ToOADate To CDate(IntToDate).ToOADate Step 1
                ' The first day starts both the month accumulator and the rate-block accumulator.
                ' Later days either add to them or close them.
                If vXDt = CDate(IntFromDate) Then
                    vMtlyIntAmt = vIntAmt(Month(vXDt), Day(vXDt))
                Else
                    ' When the month changes, the finished month's sum moves into vMtlyTotal and
                    ' the new month starts with this day's interest.
                    If Month(vXDt) <> Month(vXDt - 1) Then
                        vMtlyTotal = vMtlyTotal + vMtlyIntAmt
                        vMtlyIntAmt = 0.0
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    Else
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    End If
                End If
                If vXDt = CDate(IntFromDate) Then
                    vRateTotal = 0.0
                    vCount = 1
                    vRateTotal = vIntAmt(Month(vXDt), Day(vXDt))
                Else

                    ' On a rate change the block just ended is printed, and a new block starts
                    ' with this day. The printed date, amount and rate are this new day's values,
                    ' while the count and total belong to the ended block.
                    If vIntRate(Month(vXDt), Day(vXDt)) <> vIntRate(Month(vXDt - 1), Day(vXDt - 1)) Then
                        Me.PrintFile(1, "\          \ #############.## ### ###.## #############.##", vForDt(Month(vXDt), Day(vXDt)), vPurAmt(Month(vXDt), Day(vXDt)), vCount, vIntRate(Month(vXDt), Day(vXDt)), vRateTotal)
                        vRateTotal = 0.0
                        vCount = 1
                        vRateTotal = vIntAmt(Month(vXDt), Day(vXDt))
                    Else
                        vRateTotal = vRateTotal + vIntAmt(Month(vXDt), Day(vXDt))
                        vCount = vCount + 1
                    End If
                End If
            Next vXDt
            ' When a For loop ends normally its counter is one step past the end value, so vXDt -
            ' 1 here is IntToDate and this prints the last open block.
            Me.PrintFile(1, "\          \ #############.## ### ###.## #############.##", vForDt(Month(vXDt - 1), Day(vXDt - 1)), vPurAmt(Month(vXDt - 1), Day(vXDt - 1)), vCount, vIntRate(Month(vXDt - 1), Day(vXDt - 1)), vRateTotal)
            ' The last month never meets a month change inside the loop, so its sum is added here
            ' before the bill total.
            vMtlyTotal = vMtlyTotal + vMtlyIntAmt
            Me.PrintFile(1, "   Bill Total                             ############.##", vMtlyTotal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPrintInt", g_modName)

        Finally
            vXDt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Prints one line per day from IntFromDate to IntToDate with the date, amount, a fixed count
    ''' of 1, the rate and the day's interest. It also prints a month total at each month change and
    ''' at the end, then the bill total, which is the sum of the month totals.
    ''' </summary>
    Private Sub sPrintDailyInt()
        Dim vXDt As Object

        Try
            Dim vMtlyTotal As Double
            Dim vMtlyIntAmt As Double

            For vXDt = CDate(IntFromDate).ToOADate To CDate(IntToDate).ToOADate Step 1

                If vXDt = CDate(IntFromDate) Then
                    vMtlyIntAmt = vIntAmt(Month(vXDt), Day(vXDt))
                Else

                    If Month(vXDt) <> Month(vXDt - 1) Then
                        ' The month total is printed before the new month's first day line, so
                        ' each total follows the days it covers.
                        Me.PrintFile(1, " Month Total                           ############.##", vMtlyIntAmt)
                        vMtlyTotal = vMtlyTotal + vMtlyIntAmt
                        vMtlyIntAmt = 0.0
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    Else
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    End If
                End If
                Me.PrintFile(1, "\          \#############.## ### ###.## #############.##", vForDt(Month(vXDt), Day(vXDt)), vPurAmt(Month(vXDt), Day(vXDt)), 1, vIntRate(Month(vXDt), Day(vXDt)), vIntAmt(Month(vXDt), Day(vXDt)))

            Next vXDt

            vMtlyTotal = vMtlyTotal + vMtlyIntAmt
            Me.PrintFile(1, " Month Total                           ############.##", vMtlyIntAmt)
            Me.PrintFile(1, " Bill Total                            ############.##", vMtlyTotal)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPrintDailyInt", g_modName)
        Finally
            vXDt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills FmtStr with the values through PrintInFormat, then writes the result to FileNo. With
    ''' no values, UBound of the empty ParamArray is -1 and FmtStr is written unchanged. The values
    ''' are copied into b because PrintInFormat takes the array ByRef.
    ''' </summary>
    Public Sub PrintFile(ByVal FileNo As Short, ByVal FmtStr As String, ByVal ParamArray a() As Object)
        Try
            Dim b() As Object
            Dim X, vCount As Short
            Dim PrErr As Boolean
            vCount = UBound(a)

            If vCount < 0 Then
                PrintLine(FileNo, FmtStr)
                Exit Sub
            End If

            ReDim b(vCount)
            For X = 0 To vCount
                b(X) = a(X)
            Next X
            Call PrintInFormat(PrErr, FmtStr, b)
            ' PrintInFormat sets PrErr to True on entry and to False only on its normal exits, so
            ' a format error shown in a message box means no line is written.
            If Not PrErr Then PrintLine(FileNo, FmtStr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintFile", g_modName)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces each field of FmtStr, left to right, with the next value of a. A \...\ field is
    ''' fixed-width text as wide as both backslashes and the text between them. ! is one character.
    ''' &amp; stretches to the value's length. A run of #, '.' and ',' is a number. Noc counts the
    ''' values used, and Counter/Len1 give the start and width of the current field, so each pass
    ''' searches from just after the previous field.
    ''' </summary>
    Public Sub PrintInFormat(ByRef PrtError As Boolean, ByRef FmtStr As String, ByRef a() As Object)
        Dim ch As Object
        Dim InStrs(8) As Short
        Dim ddot, FmbStr1, Counter, InStr0, vType, TabPos, DecPos, dPoint, Len1 As Short
        Dim i, ign As Object
        Dim Start, ln, Noc As Short
        Dim Astr As String

        Try
            PrtError = True
            If Len(FmtStr) = 0 Then
                MsgBox("Format string missing")
                Exit Sub
            End If
            Astr = FmtStr
            Counter = 1
            Do
                Start = Counter + Len1
                ln = 8
                'Position of Commad & Fixed Lines
                InStrs(1) = InStr(Start, FmtStr, "\")
                'Position of Alpha Variable
                InStrs(2) = InStr(Start, FmtStr, "!")
                'Position of Numeric Variable
                InStrs(3) = InStr(Start, FmtStr, "#")
                'Position of Alpha Variable
                InStrs(4) = InStr(Start, FmtStr, "&")

                ' No field remains. If values are still left, the original template is appended
                ' and the scan continues in the copy, so one template can take any number of
                ' values.
                If InStrs(1) = 0 And InStrs(2) = 0 And InStrs(3) = 0 And InStrs(4) = 0 Then
                    If Noc - 1 < UBound(a) Then
                        FmtStr = FmtStr & Astr
                        Continue Do
                    End If
                    PrtError = False
                    GoTo ExitSub
                End If

                ' Every value has been used, so the text after the last filled field is cut off.
                If Noc - 1 = UBound(a) Then
                    FmtStr = Left(FmtStr, Counter + Len1 - 1)
                    PrtError = False
                    GoTo ExitSub
                End If

                'Keep only the first marker found
                For i = 1 To 4
                    ' Zeroes every marker position that lies after an earlier marker that was
                    ' found, leaving only the nearest field to fill in this pass.
                    For ign = 1 To 4
                        If InStrs(i) < InStrs(ign) And Not InStrs(i) = 0 Then
                            InStrs(ign) = 0
                        End If
                    Next ign
                Next i

                'Print Constant & Fixed Line
                If InStrs(1) <> 0 Then
                    InStr0 = InStr(InStrs(1) + 1, FmtStr, "\")
                    If InStr0 = 0 Then
                        MsgBox("Ending '\' missing")
                        Exit Sub
                    End If
                    Noc = Noc + 1
                    Counter = InStrs(1)
                    ' Width includes both backslashes. For example, \ plus ten spaces plus \ is 12
                    ' wide, wide enough for a four-digit-year date.
                    Len1 = InStr0 - Counter + 1

                ElseIf InStrs(2) <> 0 Or InStrs(4) <> 0 Then
                    Noc = Noc + 1
                    Counter = InStrs(2)
                    Len1 = 1
                    If Counter = 0 Then Counter = InStrs(4)

                ElseIf InStrs(3) <> 0 Then

                    ' Numeric field: ln becomes 2 for a whole number, or 14 once a '.' is seen.
                    ' dPoint counts the # after the dot, ddot counts commas, and Len1 becomes the
                    ' run length. Example: thirteen #, '.', then ## gives Len1 16 and dPoint 2.
                    Counter = InStrs(3)
                    InStr0 = Counter + 1
                    Noc = Noc + 1
                    ddot = 0
                    dPoint = 0
                    ln = 2 'Numeric Print
                    'Prescan Format String For Print Size
                    Do While Mid(FmtStr, InStr0, 1) = "#" Or _
                            Mid(FmtStr, InStr0, 1) = "." Or _
                            Mid(FmtStr, InStr0, 1) = ","
                        If Mid(FmtStr, InStr0, 1) = "," Then
                            ddot = ddot + 1
                        End If

                        If Mid(FmtStr, InStr0, 1) = "." Then
                            ln = 14
                            DecPos = InStr0 + 1
                            While Mid(FmtStr, DecPos, 1) = "#"
                                dPoint = dPoint + 1
                                DecPos = DecPos + 1
                            End While
                        End If
                        InStr0 = InStr0 + 1
                    Loop
                    ' A '|' directly after the run is removed. It only marks where the field ends,
                    ' so text can follow without a space.
                    If Mid(FmtStr, InStr0, 1) = "|" Then FmtStr = Left(FmtStr, InStr0 - 1) & Mid(FmtStr, InStr0 + 1)
                    Len1 = InStr0 - Counter
                End If

                'UpperCase & Pointer
                Do While True
                    ch = a(Noc - 1)
                    TabPos = InStr(UCase(ch), "TAB(")
                    If TabPos = 0 Then Exit Do
                    TabPos = Val(Mid(ch, TabPos + 4))

                    If Counter < TabPos Then
                        FmtStr = Left(Left(FmtStr, Counter - 1) & Space(TabPos), TabPos - 1) & Mid(FmtStr, Counter)
                        Counter = TabPos
                        InStr0 = Counter + Len1
                    End If
                    Noc = Noc + 1
                Loop

                ' VarType 7 is Date. IsDate forces 7 for anything date-like, including a string
                ' such as a formatted date, so such values print in date form. A missing value
                ' (VarType 0) stops with a message and nothing is printed.
                vType = VarType(ch)
                If IsDate(ch) Then vType = 7
                If vType = 0 Then
                    MsgBox("Variable " & Noc & " not define")
                    Exit Sub
                End If
                'Print Data With Format

                If ln <> 8 Then
                    If InStrs(3) = 0 Then
                        MsgBox("Format & Variable mismatch")
                        Exit Sub
                    End If
                    ' A comma inside the field, before InStr0, selects the comma-grouping
                    ' formatters below.
                    FmbStr1 = InStr(Counter, FmtStr, ",")
                    ' Truncates to the field's decimals rather than rounding. Int floors, so
                    ' 24.6575 with 2 decimals becomes Int(2465.75) / 100 = 24.65, and negatives
                    ' move down, e.g. -1.234 gives -1.24.
                    If dPoint = 0 Then
                        ch = Int(CDbl(ch))
                    Else
                        ch = Int(ch * 10 ^ dPoint)
                        ch = ch / (10 ^ dPoint)
                    End If
                    ' Needed width is the digits of the value (Str pads a leading space, which
                    ' Trim drops) plus the commas of the field. If that exceeds Len1, the field is
                    ' widened and the rest of the line shifts right instead of cutting digits.
                    ' Example: 1234567 in a #### field widens it to 7.
                    ddot = Len(Trim(Str(ch))) + ddot

                    If ddot > Len1 Then
                        FmtStr = Left(FmtStr, Counter - 1) & Left(Mid(FmtStr, Counter, Len1) & Space(ddot), ddot) & Mid(FmtStr, InStr0)
                        Len1 = ddot
                    End If

                    If ln = 2 Then
                        If FmbStr1 <> 0 And FmbStr1 < InStr0 Then
                            Mid(FmtStr, Counter, Len1) = NumFmtC(CDec(ch), Len1)
                        Else
                            Mid(FmtStr, Counter, Len1) = NumFmt(CDec(ch), Len1)
                        End If
                    Else
                        If FmbStr1 <> 0 And FmbStr1 < InStr0 Then
                            Mid(FmtStr, Counter, Len1) = AmtFmtC(CDec(ch), Len1)
                        Else
                            Mid(FmtStr, Counter, Len1) = AmtFmt(CDec(ch), Len1)
                        End If
                    End If
                ElseIf vType = 7 Then
                    ' Fields narrower than 10 use the two-digit-year pattern. Both results are
                    ' padded or cut to the field width.
                    If Len1 < 10 Then
                        Mid(FmtStr, Counter, Len1) = Left(Format(ch, "dd-mm-yy") & Space(Len1), Len1)
                    Else
                        Mid(FmtStr, Counter, Len1) = Left(Format(ch, "dd-mm-yyyy") & Space(Len1), Len1)
                    End If
                Else

                    If ln = 8 Then
                        If InStrs(1) = 0 And InStrs(2) = 0 And InStrs(4) = 0 Then
                            MsgBox("Format & Variable mismatch")
                            GoTo ExitSub
                        End If

                        ' An & field takes the value's own length: the single & is replaced by
                        ' that many spaces, pushing the rest of the line right.
                        If InStrs(4) <> 0 Then
                            Len1 = Len(ch)
                            If Len1 = 0 Then Len1 = Counter
                            FmtStr = Left(FmtStr, Counter - 1) & Space(Len1) & Mid(FmtStr, Counter + 1)
                        End If

                        ' Alpha pads with spaces or cuts to Len1, so fixed fields keep their width
                        ' whatever the value's length.
                        Mid(FmtStr, Counter, Len1) = Alpha(ch, Len1)
                    End If
                End If
            Loop
ExitSub:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintInFormat", g_modName)

        Finally
            ch = Nothing
            i = Nothing
            ign = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Formats a whole number right-aligned in ln characters. The picture is the last ln characters
    ''' of the # string ending in 0, so zero prints as "0". The sign is added after formatting the
    ''' absolute value. Example: 1234 with ln 6 gives "  1234". If the result is wider than ln, the
    ''' leftmost characters, including a minus sign, are dropped.
    ''' </summary>
    Function NumFmt(ByVal Amtt As Decimal, ByVal ln As Short) As String

        Try
            Dim AmtStr As String

            AmtStr = Format(Math.Abs(Amtt), Right("################0", ln))
            If Amtt < 0 Then AmtStr = "-" & AmtStr
            NumFmt = Right(Space(ln) & AmtStr, ln)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "NumFmt", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Inserts commas into the absolute value before right-aligning it in ln. ign moves by 3 while
    ''' the string grows by one comma each time, so the grouping is three digits and then pairs.
    ''' Example: 1234567 becomes "1234,567", then "12,34,567"; 123456789 becomes "12,34,56,789".
    ''' </summary>
    Function NumFmtC(ByVal Amtt As Decimal, ByVal ln As Short) As String

        Try
            Dim ign As Object
            Dim ln1 As Object
            Dim AmtStr As String

            AmtStr = Format(Math.Abs(Amtt), Right("################0", ln))
            ln1 = Len(AmtStr)
            ign = 3
            Do While ign < ln1
                AmtStr = Left(AmtStr, ln1 - ign) & "," & Right(AmtStr, ign)
                ln1 = ln1 + 1
                ign = ign + 3
            Loop

            If Amtt < 0 Then AmtStr = "-" & AmtStr
            NumFmtC = Right(Space(ln) & AmtStr, ln)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "NumFmtC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pads with spaces or cuts to exactly ln characters.
    ''' </summary>
    Function Alpha(ByVal Astr As String, ByVal ln As Short) As String

        Dim ch As String

        ch = Left(Astr & Space(ln), ln)
        Alpha = ch

    End Function

    ''' <summary>
    ''' Returns the sum of every day's vIntAmt from IntFromDate to IntToDate. The month split and
    ''' the rate-block counters mirror sPrintInt and do not change the returned sum. Must run after
    ''' fCalcIntAmt for the same range.
    ''' </summary>
    Private Function fTotalIntForPrd() As Double
        Try
            Dim vXDt As Object
            Dim vMtlyTotal As Double
            Dim vRateTotal As Double
            Dim vMtlyIntAmt As Double
            Dim vCount As Short


            For vXDt = CDate(IntFromDate).ToOADate To CDate(IntToDate).ToOADate Step 1

                If vXDt = CDate(IntFromDate) Then
                    vMtlyIntAmt = vIntAmt(Month(vXDt), Day(vXDt))
                Else
                    If Month(vXDt) <> Month(vXDt - 1) Then
                        vMtlyTotal = vMtlyTotal + vMtlyIntAmt
                        vMtlyIntAmt = 0.0
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    Else
                        vMtlyIntAmt = vMtlyIntAmt + vIntAmt(Month(vXDt), Day(vXDt))
                    End If
                End If


                If vXDt = CDate(IntFromDate) Then
                    vRateTotal = 0.0
                    vCount = 1
                    vRateTotal = vIntAmt(Month(vXDt), Day(vXDt))
                Else
                    If vIntRate(Month(vXDt), Day(vXDt)) <> vIntRate(Month(vXDt - 1), Day(vXDt - 1)) Then
                        vRateTotal = 0.0
                        vCount = 1

                        vRateTotal = vIntAmt(Month(vXDt), Day(vXDt))
                    Else
                        vRateTotal = vRateTotal + vIntAmt(Month(vXDt), Day(vXDt))
                        vCount = vCount + 1
                    End If
                End If
            Next vXDt
            vMtlyTotal = vMtlyTotal + vMtlyIntAmt
            fTotalIntForPrd = vMtlyTotal
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fTotalIntForPrd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' For every bill due on pForDt, fills days from its LastIntApplDate to pForDt, loads rates and
    ''' computes daily interest. When pCreateFile is set it prints the statement, and when pApplyInt
    ''' is set it posts the total and updates the row. The table with the updated rows is then
    ''' saved. IntFromDate and IntToDate are overwritten per bill.
    ''' </summary>
    Public Function DailyInterestCalc(ByVal pForDt As Object, Optional ByVal pCreateFile As Boolean = True, Optional ByVal pApplyInt As Boolean = False) As Boolean
        Try

            Dim X As Integer
            Dim X1 As Integer
            Dim vLastPstDt As Object

            Dim vIntAmt As Double
            Dim barr2 As Short
            Dim mPostDate As Object
            rsOCC = dOCCInt.fFindBillsForDay(pForDt, BranchCode)
            ' barr2 is zeroed once, before the bill loop, so the count of interest-bearing days it
            ' passes to UpdateIntApplDtAmt includes the days of the bills before the current one
            ' in this call.
            barr2 = 0

            iCount = 0
            Do While iCount <= rsOCC.Rows.Count - 1
                drOCC = rsOCC.Rows(iCount)
                If CDate(drOCC("purchasedate")) <= CDate(pForDt) Then
                    vLastPstDt = drOCC("LastIntApplDate")
                    mPostDate = drOCC("purchasedate")
                    For X1 = CDate(vLastPstDt).ToOADate To CDate(pForDt).ToOADate
                        ' Only days strictly after the recovery date are zero here, so, unlike
                        ' PrdInterestCalc, the recovery day itself still carries the amount.
                        If CDate(IIf(IsDBNull(drOCC("RecDate")), CDate(pForDt), drOCC("RecDate"))) < DateTime.FromOADate(X1) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        ElseIf CDate(IIf(IsDBNull(drOCC("LastIntApplDate")), CDate(pForDt), drOCC("LastIntApplDate"))) >= DateTime.FromOADate(X1) Or _
                            CDate(IIf(IsDBNull(drOCC("OrgDueDate")), CDate(pForDt), drOCC("OrgDueDate"))) < DateTime.FromOADate(X1) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        Else
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = drOCC("purchaseamount")
                            ' Counts each day that carries the purchase amount; the count is
                            ' stored as NoOfDays for monthly bills.
                            barr2 = barr2 + 1
                        End If
                    Next X1
                Else
                    vLastPstDt = drOCC("LastIntApplDate")
                    X = DateDiff(DateInterval.Day, vLastPstDt, drOCC("purchasedate"))
                    mPostDate = vLastPstDt
                    For X1 = CDate(vLastPstDt).ToOADate To CDate(drOCC("purchasedate")).ToOADate
                        vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = X1
                        vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                    Next X1
                    For X1 = CDate(drOCC("purchasedate")).ToOADate To CDate(pForDt).ToOADate
                        If CDate(drOCC("RecDate")) >= CDate(pForDt) Then
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = 0
                        Else
                            vForDt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = DateTime.FromOADate(X1)
                            vPurAmt(Month(DateTime.FromOADate(X1)), Day(DateTime.FromOADate(X1))) = drOCC("purchaseamount")
                        End If
                    Next X1
                End If
                ' Rates and the range properties are set per bill because each bill starts from
                ' its own last application date.
                Call sGetIntRateForPrd(vLastPstDt, pForDt)
                IntFromDate = vLastPstDt
                IntToDate = pForDt
                Call fCalcIntAmt()
                If pCreateFile = True Then
                    Call PrintHeader(drOCC("Number"), drOCC("Type"), drOCC("Year"))
                    Call sPrintDailyInt()
                End If
                If pApplyInt = True Then
                    vIntAmt = 0.0
                    vIntAmt = fTotalIntForPrd()
                    ' Only a positive total is posted. After a successful posting the row's
                    ' applied amount and dates are updated; otherwise a message box is shown and
                    ' the row is left as it was.
                    If vIntAmt > 0.0 Then
                        If PostIntAcEntry(vIntAmt <> 0.0, drOCC("Number"), drOCC("Year"), drOCC("Type"), BranchCode, pForDt) Then
                            If UpdateIntApplDtAmt(vIntAmt, pForDt, barr2) Then
                            End If
                        Else
                            MsgBox("Ac Entry failure ")
                        End If
                    End If
                End If


                iCount = iCount + 1
            Loop
            ' After the loop iCount equals Rows.Count, so this test is true whenever the loop
            ' finishes, including for an empty table, and the rows changed through drOCC are
            ' saved.
            If iCount <> rsOCC.Rows.Count - 1 Then
                If dOCCInt.InsertUpdateRecord(rsOCC) Then
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInterestCalc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Periodic variant working on the row already in drOCC. It returns at once unless
    ''' NextIntAppldate is before pForDt. For InterestPrd 3 the range is the month ending on pForDt;
    ''' for 4 it ends on the bank's quarter-ending date. In both cases the range starts at
    ''' NextIntAppldate, and only when pForDt is that end date.
    ''' </summary>
    Private Function ODMtlyQtlyIntCal(ByVal pForDt As Object, Optional ByVal pCreateFile As Boolean = True, Optional ByVal pApplyInt As Boolean = False) As Boolean

        Dim BParameters As bBankParameters
        Dim vPrd As Short
        Dim vIntFromDate As Object
        Dim vIntToDate As Object
        vIntFromDate = ""
        Dim vIntAmt As Double
        Dim barr2 As Short
        Try

            Dim vXDt As Integer
            If CDate(drOCC("NextIntAppldate")) >= CDate(pForDt) Then Exit Function

            BParameters = New bBankParameters

            vPrd = Month(CDate(pForDt))

            ' Month end is built as day/month/year text and parsed later by CDate under the
            ' current culture, e.g. 15 April 2024 gives "30/4/2024".
            vIntToDate = LDay(vPrd) & "/" & Month(CDate(pForDt)) & "/" & Year(CDate(pForDt))
            ' check whether the current date is last date in the period
            If drOCC("InterestPrd") = 3 Then
                If CDate(pForDt) = CDate(vIntToDate) Then vIntFromDate = drOCC("NextIntAppldate")
            ElseIf drOCC("InterestPrd") = 4 Then
                vIntToDate = BParameters.QuarterEndingDate
                If CDate(vIntToDate) = CDate(pForDt) Then vIntFromDate = drOCC("NextIntAppldate")
            End If

            ' Sets every day of the range and counts it in barr2, which becomes NoOfDays for a
            ' monthly bill.
            For vXDt = CDate(vIntFromDate).ToOADate To CDate(vIntToDate).ToOADate Step 1
                vForDt(Month(DateTime.FromOADate(vXDt)), Day(DateTime.FromOADate(vXDt))) = vXDt
                vPurAmt(Month(DateTime.FromOADate(vXDt)), Day(DateTime.FromOADate(vXDt))) = 0
                barr2 = barr2 + 1
            Next vXDt

            Call sGetIntRateForPrd(vIntFromDate, vIntToDate)
            IntFromDate = vIntFromDate
            IntToDate = vIntToDate

            Call fCalcIntAmt()
            If pApplyInt = True Then
                vIntAmt = fTotalIntForPrd()
                If vIntAmt > 0.0 Then
                    If PostIntAcEntry(vIntAmt <> 0.0, drOCC("Number"), drOCC("Year"), drOCC("Type"), BranchCode, pForDt) Then
                        If UpdateIntApplDtAmt(vIntAmt, pForDt, barr2) Then
                        End If
                    Else
                        MsgBox("Ac Entry failure ")
                    End If
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ODMtlyQtlyIntCal", g_modName)

        Finally
            BParameters = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reverses reserved receivable interest, first for the OCC records and then for the OBC
    ''' records. A record purchased with its OCCYear not before the working year is skipped.
    ''' Otherwise it is reversed when its reserve flag is 1 or its InterestPrd is 0. Each reversal
    ''' overwrites the return value, so the result reflects the last reversal performed, or True if
    ''' none ran.
    ''' </summary>
    Public Function fYearBeginReverse(ByVal pWorkDate As Object) As Boolean
        fYearBeginReverse = True
        Dim drLocOBC As DataRow
        Dim bOCCOBCInt As bOCCOBCIntAppl
        Try
            ' Reversals run on a separate instance, so its bill-control fields, rsBctrl and state
            ' do not disturb this instance's rsOCC, drOCC and iCount while they are being looped.
            bOCCOBCInt = New bOCCOBCIntAppl

            rsOCC = dOCCInt.fGetOCCRecToReverse()
            iCount = 0
            Do While iCount <= rsOCC.Rows.Count - 1
                drOCC = rsOCC.Rows(iCount)

                If (drOCC("ispurchased") = 1) And (Year(CDate(pWorkDate)) <= drOCC("OCCYear")) Then

                ElseIf ((drOCC("IsReserveForNxtYear") = 1) Or (drOCC("InterestPrd") = 0)) Then
                    fYearBeginReverse = bOCCOBCInt.fReverseForPreMatRec(drOCC("BranchCode"), drOCC("Acno"), drOCC("BillCtrlType"), drOCC("BaseType"), drOCC("IntReserveForNxtYear"))
                End If
                iCount = iCount + 1
            Loop
            rsOCC = Nothing
            drOCC = Nothing

            rsOBC = dOCCInt.fGetOBCRecToReverse()
            For Each drLocOBC In rsOBC.Rows

                If (drLocOBC("ispurchased") = 1) And (Year(CDate(pWorkDate)) <= drLocOBC("OCCYear")) Then

                ElseIf ((drLocOBC("IsReserveForNxtYear") = 1) Or (drLocOBC("InterestPrd") = 0)) Then
                    fYearBeginReverse = bOCCOBCInt.fReverseForPreMatRec(drLocOBC("BranchCode"), drLocOBC("Acno"), drLocOBC("BillCtrlType"), drLocOBC("BaseType"), drLocOBC("IntReserveForNxtYear"))
                End If
            Next
            rsOBC = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fYearBeginReverse", g_modName)

        Finally
            bOCCOBCInt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks up the interest-receivable account for the bill type through bBillsControl and returns
    ''' False, with a message in ErrorStr, if there is none. It then sets a credit leg on pPartyAcNo
    ''' and a debit leg on that account on one bDailyTransactions object, one after the other.
    ''' </summary>
    Private Function PostIntAcEntry(ByVal pIntAmt As Boolean, ByVal pOCCNo As Integer, ByVal pOCCYear As Integer, ByVal pOCCType As Short, ByVal pPartyAcNo As Double, ByVal pWrkDt As Object) As Boolean

        Dim bBillsCtrl As bBillsControl
        Dim dailytrn As bDailyTransactions

        Try
            bBillsCtrl = New bBillsControl
            dailytrn = New bDailyTransactions

            PostIntAcEntry = True

            Dim pIntRecGlAc As Double

            With bBillsCtrl
                If .GetRecord(pOCCType) Then
                    pIntRecGlAc = .interestrecplac
                Else
                    PostIntAcEntry = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1200")
                    Exit Function
                End If
            End With

            With dailytrn

                .TrnAuto = 0
                .CrDr = EnumClass.TransactionNatureEnum.enLiabilityCredit
                .TrnType = EnumClass.TransactionNatureEnum.enLiabilityCredit
                .AcNo = pPartyAcNo
                .SystemGenerated = 1
                .DenominationFlag = 1
                .VoucherType = EnumClass.VoucherTypesEnum.Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Accounts
                .Amount = CType(pIntAmt, Decimal)
                .TrnDate = pWrkDt
                .Authorised = 1

                .TrnAuto = 0
                .CrDr = EnumClass.TransactionNatureEnum.enAssetDebit
                .TrnType = EnumClass.TransactionNatureEnum.enAssetDebit
                .AcNo = pIntRecGlAc
                .VoucherType = EnumClass.VoucherTypesEnum.Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Accounts
                .Amount = CType(pIntAmt, Decimal)
                .TrnDate = pWrkDt
                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1

            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostIntAcEntry", g_modName)

        Finally
            bBillsCtrl = Nothing
            dailytrn = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Records an application in drOCC, the row shared with DailyInterestCalc, which later saves
    ''' the table. Monthly bills add pIntAmt to AppliedInterest (null counts as 0), move the
    ''' previous LastIntApplDate into LastIntApplFromDate and store the days and amount. Quarterly
    ''' bills replace AppliedInterest instead of adding to it.
    ''' </summary>
    Private Function UpdateIntApplDtAmt(ByVal pIntAmt As Double, ByVal pIntApplDt As Object, ByVal vValidDays As Short) As Boolean

        Try
            UpdateIntApplDtAmt = True
            If drOCC("InterestPrd") = EnumClass.OCCOBCIntPrd.Monthly Then
                drOCC("AppliedInterest") = IIf(IsDBNull(drOCC("AppliedInterest")), 0, drOCC("AppliedInterest")) + pIntAmt
                drOCC("LastIntApplFromDate") = drOCC("LastIntApplDate")
                drOCC("NoOfDays") = vValidDays
                drOCC("LastIntApplAmt") = pIntAmt
                drOCC("LastIntApplDate") = pIntApplDt
                ' When the application date is the original due date, NextIntAppldate is left
                ' unchanged; otherwise it is recomputed from the application date.
                If pIntApplDt = drOCC("OrgDueDate") Then ' Fixing datewise Monthly Int Posting cycle, based on OD/QD due date
                Else
                    drOCC("NextIntAppldate") = DateTime.FromOADate(DateAdd(DateInterval.Month, 2, CDate(pIntApplDt)).ToOADate - CDate(Format(DateAdd(DateInterval.Month, 1, CDate(pIntApplDt)), "dd")).ToOADate)
                End If
                ' The next date is never later than OrgDueDate, so the last monthly application
                ' falls on the due date.
                If drOCC("NextIntAppldate") > drOCC("OrgDueDate") Then
                    drOCC("NextIntAppldate") = drOCC("OrgDueDate")
                End If

            ElseIf drOCC("InterestPrd") = EnumClass.OCCOBCIntPrd.Quarterly Then
                drOCC("AppliedInterest") = pIntAmt
                drOCC("LastIntApplDate") = pIntApplDt
                If pIntApplDt = drOCC("OrgDueDate") Then ' Fixing datewise Monthly Int Posting cycle, based on OD/QD due date
                Else
                    drOCC("NextIntAppldate") = DateTime.FromOADate(DateAdd(DateInterval.Month, 3, CDate(pIntApplDt)).ToOADate - CDate(Format(DateAdd(DateInterval.Month, 3, CDate(pIntApplDt)), "dd")).ToOADate + 1)
                End If
                ' For quarterly bills the cap is the purchase date plus Days instead of
                ' OrgDueDate.
                If drOCC("NextIntAppldate") > drOCC("purchasedate") + drOCC("Days") Then
                    drOCC("NextIntAppldate") = drOCC("purchasedate") + drOCC("Days")
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateIntApplDtAmt", g_modName)
        End Try

    End Function

    Public Function fReverseForPreMatRec(ByVal pBrCode As Integer, ByVal pAcNo As Double, ByVal pBillType As Short, ByVal pBaseType As Short, ByVal pIntReserve As Double) As Boolean

        'reverse resereved receivable interest for bills purchased in the previous year

        Try
            Return fIntRecbleForUpFrontBills(pBrCode, pAcNo, pBillType, pBaseType, pIntReserve)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIntRecbleForUpFrontBills", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Gets the branch's calling code for the bill type, takes the first bill-control row for the
    ''' base type and that code, and reads its interest P&amp;L account. With account 0 it returns
    ''' False without posting. Otherwise it inserts two entries of pIntReserve dated on the branch
    ''' working date: a credit to pAcNo and a debit to the P&amp;L account.
    ''' </summary>
    Private Function fIntRecbleForUpFrontBills(ByVal pBrCode As Integer, ByVal pAcNo As Double, ByVal pBillType As Short, ByVal pBaseType As Short, ByVal pIntReserve As Double) As Boolean

        'reverse resereved receivable interest for bills purchased in the previous year
        Dim L_IntRecPLAcno As Double, pIntRecGlAc As Double
        Dim dailyTrans As New uDailyTransactions

        Try

            bBillCtrlBr.GetRecord(pBrCode, pBillType)
            rsBctrl = dBillCtrl.GetRecForBaseAndCallingCode(pBaseType, bBillCtrlBr.callingCode, "")
            L_IntRecPLAcno = rsBctrl.Rows(0).Item("interestrecplac")
            pIntRecGlAc = rsBctrl.Rows(0).Item("IntReceivable")

            If IsDBNull(L_IntRecPLAcno) Or (L_IntRecPLAcno = 0) Then Exit Function


            With dailyTrans
                .Auto_Renamed = 0
                .CrDr = 6 'enLiabilityCredit
                .TrnType = 6 'enLiabilityCredit
                .AcNo = CDbl(pAcNo)
                .SystemGenerated = 1
                .DenominationFlag = 1
                .VoucherType = 1 'enVoucher
                .VoucherTakenFrom = 101 'enAccounts
                .Amount = CDec(pIntReserve)
                .TrnDate = CStr(Format(FetchWorkingDate(pBrCode), "DD/MMM/YYYY"))
                .Authorised = 1
                .Particulars = "Reservers bought back to PL Int.Rec Ac"
                ' Each leg is inserted as soon as it is filled, because the second leg reuses the
                ' same object and overwrites these properties.
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                .Auto_Renamed = 0
                .CrDr = 3 'enAssetDebit
                .TrnType = 3
                .AcNo = L_IntRecPLAcno
                .VoucherType = 1 'enVoucher
                .VoucherTakenFrom = 101 'enAccounts
                .Amount = CDec(pIntReserve)
                .TrnDate = CStr(Format(FetchWorkingDate(pBrCode), "DD/MMM/YYYY"))
                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1
                .Particulars = "Reservers bought back from GL  Rec'ble Ac"
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIntRecbleForUpFrontBills", g_modName)

        Finally
            dailyTrans = Nothing
        End Try

    End Function

End Class
