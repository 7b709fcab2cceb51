' Maintains a report definition made of one Fridayparameters row per report code plus FridayMaster
' line rows, and builds the report from it. Callers first set the report code and other values
' through the properties. The load, insert/update, delete and report methods then read those
' shared fields rather than taking them as arguments. GetFridayReport has UpdatePreviousBalance
' recompute each line's amounts from GL balances and move the stored dates on, scales amounts by
' AmountPercentage, optionally writes a delimited text file, and then calls the ProcessFriday
' method picked by PrintFormat. Each ProcessFriday method creates a work table and writes one row
' per printable line while keeping level totals in class-level arrays; it then reads the table
' back as the result and drops or releases it. getPrintCashBalances and PrintHeading are separate
' lookups for a GL balance history and for heading lines.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dFriday
    Inherits DataCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError in every Catch block, so each wrapped exception records
    ''' this class together with the failing method's name.
    ''' </summary>
    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dFriday"
    ''' <summary>
    ''' Passed as the table-name argument to most OpenDataTable calls, including queries against
    ''' FridayMaster, Balances, accounttype and branchmaster, not only Fridayparameters.
    ''' </summary>
    Protected Const TableName As String = "Fridayparameters"

    ''' <summary>
    ''' Last validation or failure message. Methods set it just before returning False or Nothing,
    ''' and no method clears it, so a message from an earlier call can still be there after a later
    ''' call succeeds.
    ''' </summary>
    Private strError As String
    ''' <summary>
    ''' Mirror the Fridayparameters columns for the current report code. getFdayParameterData fills
    ''' them and getFdayParaInsertUpdate writes them. intRepType and intPrintFormat decide the
    ''' work-table layout and the ProcessFriday method, and intDayUpdation is the day gap used when
    ''' dates are moved on.
    ''' </summary>
    Private intReportCode, intRepType, intPrintFormat, intStatementFreq, intDayUpdation As Short
    Private curAmountRound As Decimal
    ''' <summary>
    ''' Typed Object so they can hold whatever the data layer returns for PreviousDate and
    ''' CurrentDate. UpdatePreviousBalance passes varCurDate through CDate, so it must hold a
    ''' convertible date before a report runs without a report date.
    ''' </summary>
    Private varPrevDate, varCurDate As Object
    Private blnAsciiField As Boolean
    ''' <summary>
    ''' Together with intReportCode this is the key of a FridayMaster line for the mapping insert,
    ''' update and delete. Being Short, it allows line numbers up to 32767.
    ''' </summary>
    Private intAcno As Short
    Private strDescription, strHeadOfficeCode As String
    ''' <summary>
    ''' Per-line settings for a FridayMaster row. TotalItem marks a total line, TotalLevel picks the
    ''' level-total slot it prints and clears, Coloumn picks the output amount column in
    ''' ProcessFriday1, and an AccountNature other than 1 reverses the sign there.
    ''' </summary>
    Private intTotalItem, intColoumn, intTotalLevel, intAccountNature As Short
    Private curCurrentAmount, curPreviousAmount, curAmountPercentage As Decimal
    ''' <summary>
    ''' Start and end GL account numbers of twelve ranges, written to SGlAcnoN and EGlAcnoN. A
    ''' line's amounts are summed over every account between the two bounds, inclusive.
    ''' </summary>
    Private dblStAcNo1, dblEnAcNo1, dblStAcNo2, dblEnAcNo2, dblStAcNo3, dblEnAcNo3, dblStAcNo4, dblEnAcNo4, dblStAcNo5, dblEnAcNo5, dblStAcNo6 As Double
    Private dblEnAcNo6, dblStAcNo7, dblEnAcNo7, dblStAcNo8, dblEnAcNo8, dblStAcNo9, dblEnAcNo9, dblStAcNo10, dblEnAcNo10, dblStAcNo12, dblEnAcNo12 As Double
    Private dblStAcNo11, dblEnAcNo11 As Double
    ''' <summary>
    ''' Written by UpdatePreviousBalance, never by GetFDayMapingInsertUpdate. CurrentAccountTotal is
    ''' only non-zero for report type 3, where CountTotalAccounts supplies it.
    ''' </summary>
    Private intPreviousAccountTotal, intCurrentAccountTotal As Short
    ''' <summary>
    ''' Running Cr and Dr totals for ProcessFriday3, indexed by total level, for current and
    ''' previous amounts. With Dim (4) each array has the slots 0 to 4.
    ''' </summary>
    Private CrLevelTotals(4), CrLevelTotalsPrevious(4), DrLevelTotals(4), DrLevelTotalsPrevious(4) As Decimal
    Private FridayTable As String
    ''' <summary>
    ''' Written to FridayMaster.Indicator. In ProcessFriday1, 1 zeroes negative detail amounts, 2
    ''' zeroes positive ones, and 0 or null leaves them alone.
    ''' </summary>
    Private mvarIndicator As Short
    ''' <summary>
    ''' Running current and previous totals per level, shared by ProcessFriday1, 2 and 4. They are
    ''' fields, not locals, and no method resets them on entry. Any amount that a total line or
    ''' RecordType 7 line has not cleared is still there at the next call on the same instance.
    ''' </summary>
    Private LevelTotals(4), LevelTotalsPrevious(4) As Decimal

    ''' <summary>
    ''' Read by callers after a False or Nothing result to get the reason set by the failing method.
    ''' </summary>
    Public Property strErr() As String
        Get
            strErr = Me.strError
        End Get
        Set(ByVal Value As String)
            Me.strError = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the parameter row and of every FridayMaster query in this class. GetFridayReport
    ''' overwrites it with its intRepNo argument.
    ''' </summary>
    Public Property ReportCode() As Short
        Get
            ReportCode = Me.intReportCode
        End Get
        Set(ByVal Value As Short)
            Me.intReportCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw PreviousDate value. UpdatePreviousBalance writes a new PreviousDate to the table but
    ''' does not change this field, so reload with getFdayParameterData to see it.
    ''' </summary>
    Public Property PreviousDt() As Object
        Get
            PreviousDt = Me.varPrevDate
        End Get
        Set(ByVal Value As Object)
            Me.varPrevDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Must hold the stored CurrentDate before GetFridayReport runs without a report date, because
    ''' the refresh decision adds DayUpdation days to it. The refresh updates only the table, not
    ''' this field.
    ''' </summary>
    Public Property CurrentDt() As Object
        Get
            CurrentDt = Me.varCurDate
        End Get
        Set(ByVal Value As Object)
            Me.varCurDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the report layout in the ProcessFriday methods (1, 2 or 3), and 3 also turns on
    ''' account counting. GetFDayMapingInsertUpdate stores the same value as the line's RecordType,
    ''' with 8 stored as 9.
    ''' </summary>
    Public Property ReportType() As Short
        Get
            ReportType = Me.intRepType
        End Get
        Set(ByVal Value As Short)
            Me.intRepType = Value
        End Set
    End Property
    ''' <summary>
    ''' Selects ProcessFriday1 to ProcessFriday4 in GetFridayReport. Any other value makes the
    ''' report return Nothing after the balances have already been updated.
    ''' </summary>
    Public Property PrintFormat() As Short
        Get
            PrintFormat = Me.intPrintFormat
        End Get
        Set(ByVal Value As Short)
            Me.intPrintFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Only carried between the parameters row and callers; no report step in this class reads it.
    ''' </summary>
    Public Property StatementFreq() As Short
        Get
            StatementFreq = Me.intStatementFreq
        End Get
        Set(ByVal Value As Short)
            Me.intStatementFreq = Value
        End Set
    End Property

    ''' <summary>
    ''' Day gap in both balance paths. With a report date it is subtracted to get the previous date.
    ''' Without one it is added to the stored CurrentDate to decide whether balances are refreshed.
    ''' </summary>
    Public Property DayUpdation() As Short
        Get
            DayUpdation = Me.intDayUpdation
        End Get
        Set(ByVal Value As Short)
            Me.intDayUpdation = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as AmountRoundOff. ProcessFriday4 reads AmountRoundOff straight from the table, so a
    ''' value set here only matters once it has been saved.
    ''' </summary>
    Public Property AmountRound() As Decimal
        Get
            AmountRound = Me.curAmountRound
        End Get
        Set(ByVal Value As Decimal)
            Me.curAmountRound = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as CreateAsciiFile. GetFridayReport decides whether to write the text file from its
    ''' intASCII argument, not from this field.
    ''' </summary>
    Public Property ASCIIField() As Boolean
        Get
            ASCIIField = Me.blnAsciiField
        End Get
        Set(ByVal Value As Boolean)
            Me.blnAsciiField = Value
        End Set
    End Property

    Public Property AcNo() As Short
        Get
            AcNo = Me.intAcno
        End Get
        Set(ByVal Value As Short)
            Me.intAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed when GetFDayMapingInsertUpdate writes it. ProcessFriday methods copy it to Descr for
    ''' amount lines and caption lines.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = Me.strDescription
        End Get
        Set(ByVal Value As String)
            Me.strDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied to the work table's Code column. CreateFridayASCII writes its last three characters,
    ''' zero-padded.
    ''' </summary>
    Public Property HeadOfficeCode() As String
        Get
            HeadOfficeCode = Me.strHeadOfficeCode
        End Get
        Set(ByVal Value As String)
            Me.strHeadOfficeCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses which amount column a line fills in ProcessFriday1: 0 or 1 the first, 2 the second,
    ''' 3 the third. The other formats ignore it.
    ''' </summary>
    Public Property Coloumn() As Short
        Get
            Coloumn = Me.intColoumn
        End Get
        Set(ByVal Value As Short)
            Me.intColoumn = Value
        End Set
    End Property

    Public Property TotalItem() As Short
        Get
            TotalItem = Me.intTotalItem
        End Get
        Set(ByVal Value As Short)
            Me.intTotalItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Slot in the level-total arrays. Because the arrays end at index 4 and a total rolls into
    ''' TotalLevel + 1, total lines must keep it at 3 or less.
    ''' </summary>
    Public Property TotalLevel() As Short
        Get
            TotalLevel = Me.intTotalLevel
        End Get
        Set(ByVal Value As Short)
            Me.intTotalLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' ProcessFriday1 reverses the sign of detail amounts whose nature is anything other than 1.
    ''' </summary>
    Public Property AccountNature() As Short
        Get
            AccountNature = Me.intAccountNature
        End Get
        Set(ByVal Value As Short)
            Me.intAccountNature = Value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed by UpdatePreviousBalance on every due refresh, so values set here last only until
    ''' the next report run.
    ''' </summary>
    Public Property PreviousAmount() As Decimal
        Get
            PreviousAmount = Me.curPreviousAmount
        End Get
        Set(ByVal Value As Decimal)
            Me.curPreviousAmount = Value
        End Set
    End Property

    Public Property CurrentAmount() As Decimal
        Get
            CurrentAmount = Me.curCurrentAmount
        End Get
        Set(ByVal Value As Decimal)
            Me.curCurrentAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' A positive value scales both stored amounts of the line by value/100 during GetFridayReport.
    ''' Zero or negative leaves them unchanged.
    ''' </summary>
    Public Property AmountPercentage() As Decimal
        Get
            AmountPercentage = Me.curAmountPercentage
        End Get
        Set(ByVal Value As Decimal)
            Me.curAmountPercentage = Value
        End Set
    End Property

    ''' <summary>
    ''' Range bounds are inclusive. CountTotalAccounts looks up every integer between them, so a
    ''' wide range costs one query per number for type 3 reports.
    ''' </summary>
    Public Property StAcNo1() As Double
        Get
            StAcNo1 = Me.dblStAcNo1
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo1 = Value
        End Set
    End Property

    Public Property EnAcNo1() As Double
        Get
            EnAcNo1 = Me.dblEnAcNo1
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo1 = Value
        End Set
    End Property

    Public Property StAcNo2() As Double
        Get
            StAcNo2 = Me.dblStAcNo2
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo2 = Value
        End Set
    End Property

    Public Property EnAcNo2() As Double
        Get
            EnAcNo2 = Me.dblEnAcNo2
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo2 = Value
        End Set
    End Property

    Public Property StAcNo3() As Double
        Get
            StAcNo3 = Me.dblStAcNo3
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo3 = Value
        End Set
    End Property

    Public Property EnAcNo3() As Double
        Get
            EnAcNo3 = Me.dblEnAcNo3
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo3 = Value
        End Set
    End Property

    Public Property StAcNo4() As Double
        Get
            StAcNo4 = Me.dblStAcNo4
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo4 = Value
        End Set
    End Property

    Public Property EnAcNo4() As Double
        Get
            EnAcNo4 = Me.dblEnAcNo4
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo4 = Value
        End Set
    End Property

    Public Property StAcNo5() As Double
        Get
            StAcNo5 = Me.dblStAcNo5
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo5 = Value
        End Set
    End Property

    Public Property EnAcNo5() As Double
        Get
            EnAcNo5 = Me.dblEnAcNo5
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo5 = Value
        End Set
    End Property

    Public Property StAcNo6() As Double
        Get
            StAcNo6 = Me.dblStAcNo6
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo6 = Value
        End Set
    End Property

    Public Property EnAcNo6() As Double
        Get
            EnAcNo6 = Me.dblEnAcNo6
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo6 = Value
        End Set
    End Property

    Public Property StAcNo7() As Double
        Get
            StAcNo7 = Me.dblStAcNo7
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo7 = Value
        End Set
    End Property

    Public Property EnAcNo7() As Double
        Get
            EnAcNo7 = Me.dblEnAcNo7
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo7 = Value
        End Set
    End Property

    Public Property StAcNo8() As Double
        Get
            StAcNo8 = Me.dblStAcNo8
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo8 = Value
        End Set
    End Property

    Public Property EnAcNo8() As Double
        Get
            EnAcNo8 = Me.dblEnAcNo8
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo8 = Value
        End Set
    End Property

    Public Property StAcNo9() As Double
        Get
            StAcNo9 = Me.dblStAcNo9
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo9 = Value
        End Set
    End Property

    Public Property EnAcNo9() As Double
        Get
            EnAcNo9 = Me.dblEnAcNo9
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo9 = Value
        End Set
    End Property

    Public Property StAcNo10() As Double
        Get
            StAcNo10 = Me.dblStAcNo10
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo10 = Value
        End Set
    End Property

    Public Property EnAcNo10() As Double
        Get
            EnAcNo10 = Me.dblEnAcNo10
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo10 = Value
        End Set
    End Property

    Public Property StAcNo12() As Double
        Get
            StAcNo12 = Me.dblStAcNo12
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo12 = Value
        End Set
    End Property

    Public Property EnAcNo12() As Double
        Get
            EnAcNo12 = Me.dblEnAcNo12
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo12 = Value
        End Set
    End Property

    Public Property StAcNo11() As Double
        Get
            StAcNo11 = Me.dblStAcNo11
        End Get
        Set(ByVal Value As Double)
            Me.dblStAcNo11 = Value
        End Set
    End Property

    Public Property EnAcNo11() As Double
        Get
            EnAcNo11 = Me.dblEnAcNo11
        End Get
        Set(ByVal Value As Double)
            Me.dblEnAcNo11 = Value
        End Set
    End Property

    ''' <summary>
    ''' Overwritten by UpdatePreviousBalance. GetFDayMapingInsertUpdate does not write either
    ''' account-total column, so values set here are not saved by it.
    ''' </summary>
    Public Property PreviousAccountTotal() As Short
        Get
            PreviousAccountTotal = Me.intPreviousAccountTotal
        End Get
        Set(ByVal Value As Short)
            Me.intPreviousAccountTotal = Value
        End Set
    End Property

    Public Property CurrentAccountTotal() As Short
        Get
            CurrentAccountTotal = Me.intCurrentAccountTotal
        End Get
        Set(ByVal Value As Short)
            Me.intCurrentAccountTotal = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved with the line by GetFDayMapingInsertUpdate and read back per row by ProcessFriday1 to
    ''' clamp amounts.
    ''' </summary>
    Public Property Indicator() As Short
        Get
            Indicator = Me.mvarIndicator
        End Get
        Set(ByVal Value As Short)
            Me.mvarIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the Fridayparameters row for intReportCode into the fields. Returns True when found,
    ''' or False with strError set when no row matches.
    ''' </summary>
    Public Function getFdayParameterData() As Boolean

        Dim rsMSTR As New DataTable
        Dim strQuery As String = ""

        Try

            ' Only intReportCode must be set beforehand. It is concatenated as a number, so the
            ' condition matches exactly one report code.
            strQuery = "Select ReportCode," & _
            "PreviousDate," & _
            "CurrentDate," & _
            "TypeOfReport," & _
            "PrintingFormat,  " & _
            "StatmentFrequency," & _
            "DaysForUpdation," & _
            "AmountRoundOff," & _
            "CreateAsciiFile " & _
            " From Fridayparameters where reportcode=" & intReportCode & ""

            rsMSTR = OpenDataTable(strQuery, TableName, True)
            With rsMSTR
                ' Only the first row is used. Further rows for the same report code are ignored by
                ' this method.
                If .Rows.Count > 0 Then
                    ' Option Strict Off lets these Object values convert implicitly. A DBNull in a
                    ' numeric or Boolean column raises an exception, and the Catch below wraps and
                    ' rethrows it.
                    intReportCode = .Rows(0)("ReportCode")
                    varPrevDate = .Rows(0)("PreviousDate")
                    varCurDate = .Rows(0)("currentdate")
                    intRepType = .Rows(0)("typeofreport")
                    intPrintFormat = .Rows(0)("printingformat")
                    intStatementFreq = .Rows(0)("StatmentFrequency")
                    intDayUpdation = .Rows(0)("daysforupdation")
                    curAmountRound = .Rows(0)("AmountRoundOff")
                    blnAsciiField = .Rows(0)("createasciifile")
                Else
                    strError = "Friday format not found"
                    getFdayParameterData = False
                    Exit Function
                End If
            End With
            getFdayParameterData = True
        Catch ex As Exception
            ' Failures come back to the caller as wrapped exceptions from LANVOVEXError, not as a
            ' False result.
            Throw LANVOVEXError(ex, "getFdayParameterData", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Writes the parameter fields to Fridayparameters. intInsert 1 adds a row only when none
    ''' exists for intReportCode, and 2 updates the single existing row. A failed precondition sets
    ''' strError and returns False.
    ''' </summary>
    Public Function getFdayParaInsertUpdate(ByVal intInsert As Short) As Boolean

        Dim rsMSTR As DataRow
        Dim dtData As New DataTable
        Dim strQuery As String = ""

        Try

            strQuery = "Select ReportCode," & _
            "PreviousDate," & _
            "CurrentDate," & _
            "TypeOfReport," & _
            "PrintingFormat,  " & _
            "StatmentFrequency," & _
            "DaysForUpdation," & _
            "AmountRoundOff," & _
            "CreateAsciiFile " & _
            " From Fridayparameters where reportcode=" & intReportCode & ""

            ' This DataTable is the one later passed to UpdateDataTable, so the rows added or
            ' edited in it are what get written.
            dtData = OpenDataTable(strQuery, dtData, TableName, True)

            If intInsert = 1 Then
                With dtData
                    If .Rows.Count > 0 Then
                        ' Exit Function here returns False, the default value of a Boolean
                        ' function.
                        strError = "Record Already Exist ... "
                        Exit Function
                    Else
                        ' The new row takes its columns from the select above, so every column
                        ' assigned below must be in that select list.
                        rsMSTR = dtData.NewRow
                    End If
                End With
                rsMSTR("ReportCode") = intReportCode
                rsMSTR("PreviousDate") = varPrevDate
                rsMSTR("currentdate") = varCurDate
                rsMSTR("typeofreport") = intRepType
                rsMSTR("printingformat") = intPrintFormat
                rsMSTR("StatmentFrequency") = intStatementFreq
                rsMSTR("daysforupdation") = intDayUpdation
                rsMSTR("AmountRoundOff") = curAmountRound
                rsMSTR("createasciifile") = blnAsciiField
                ' The row is added to the table only after every column is set, so the write sees
                ' a complete row.
                dtData.Rows.Add(rsMSTR)
            ElseIf intInsert = 2 Then
                With dtData
                    If .Rows.Count <= 0 Then
                        strError = "Record Not Found ... "
                        Exit Function
                    Else

                        ' More than one row for a report code is rejected with a message rather
                        ' than updating the first one.
                        If .Rows.Count > 1 Then
                            strError = "Duplicate Record Found ... "
                            Exit Function
                        End If
                        rsMSTR = .Rows(0)
                        ' ReportCode is written back with the value it was looked up by, so the
                        ' key does not change.
                        rsMSTR("ReportCode") = intReportCode
                        rsMSTR("PreviousDate") = varPrevDate
                        rsMSTR("currentdate") = varCurDate
                        rsMSTR("typeofreport") = intRepType
                        rsMSTR("printingformat") = intPrintFormat
                        rsMSTR("StatmentFrequency") = intStatementFreq
                        rsMSTR("daysforupdation") = intDayUpdation
                        rsMSTR("AmountRoundOff") = curAmountRound
                        rsMSTR("createasciifile") = blnAsciiField
                    End If
                End With
            End If
            ' With an intInsert other than 1 or 2 the table is unchanged, and only this write
            ' attempt runs.
            If Not UpdateDataTable(dtData) Then
                If intInsert = 1 Then
                    strError = "Failed To Insert Record"
                ElseIf intInsert = 2 Then
                    strError = "Failed To Update Record"
                End If
            End If
            getFdayParaInsertUpdate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFdayParaInsertUpdate", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest Acno used by intReportCode in FridayMaster, or 0 when the report has no
    ''' lines.
    ''' </summary>
    Public Function getFdayMasterMaxAcNo() As Double
        Dim rsMaster As New DataTable
        Dim Qstring As String

        Try
            Qstring = "Select max(acno) as acno " & _
            "From FridayMaster where reportcode=" & intReportCode & ""
            rsMaster = OpenDataTable(Qstring, TableName, True)
            With rsMaster
                ' MAX over no rows still returns one row holding NULL, so Rows(0) exists and the
                ' NULL maps to 0.
                If IsDBNull(.Rows(0)("acno")) Then
                    getFdayMasterMaxAcNo = 0
                Else
                    getFdayMasterMaxAcNo = rsMaster.Rows(0)(0)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFdayMasterMaxAcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the FridayMaster lines of intReportCode in Acno order. A non-blank strCond is
    ''' appended verbatim after " and " as an extra SQL condition; for example, "RecordType = 1"
    ''' keeps only amount lines.
    ''' </summary>
    Public Function getFdayMasterList(Optional ByVal strCond As String = "") As DataTable
        Dim rsFDMaster As New DataTable
        Dim strCondition As String
        Dim strQuery As String = ""

        Try
            ' A blank or whitespace-only condition adds nothing, so all lines of the report are
            ' returned.
            If Not strCond.Trim = "" Then
                strCondition = " and " & strCond
            Else
                strCondition = ""
            End If

            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "PreviousAmount," & _
            "CurrentAmount," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & strCondition & " Order by reportcode,acno"

            rsFDMaster = OpenDataTable(strQuery, rsFDMaster, TableName, True)

            getFdayMasterList = rsFDMaster

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFdayMasterList", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Checks whether an account number is free within a report, using its arguments rather than
    ''' the fields. Returns True when no FridayMaster row has this report code and Acno, and False
    ''' with strError set when one does.
    ''' </summary>
    Public Function getFdayMasterCntAcNo(ByVal intRepCode As Short, ByVal dblAcNo As Long) As Boolean

        Dim RSMaster As New DataTable
        Dim Qstring As String = ""

        Try
            Qstring = "Select count(*) From FridayMaster where reportcode=" & intRepCode & _
            " And Acno=" & dblAcNo & ""

            RSMaster = OpenDataTable(Qstring, TableName, True)
            With RSMaster
                ' Appending an empty string before Val turns a NULL count into 0 instead of
                ' failing. Any positive count, including duplicates, is treated as taken.
                If .Rows.Count > 0 AndAlso Val(.Rows(0)(0) & "") > 0 Then
                    strError = "Account no already exists in the given report code"
                    getFdayMasterCntAcNo = False
                    Exit Function
                End If
            End With
            getFdayMasterCntAcNo = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFdayMasterCntAcNo", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Inserts (intInsert 1) or updates (any other value) the FridayMaster line keyed by
    ''' intReportCode and intAcno, using the fields. Insert fails with strError when the key exists,
    ''' and update fails when it does not; both return False.
    ''' </summary>
    Public Function GetFDayMapingInsertUpdate(ByVal intInsert As Short) As Boolean

        Dim rsMstr As DataRow
        Dim dtData As New DataTable
        Dim strQuery As String = ""

        Try

            ' The select lists every FridayMaster column, so the row has all the columns assigned
            ' below.
            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "PreviousAmount," & _
            "CurrentAmount," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & " And Acno=" & _
            intAcno & ""

            dtData = OpenDataTable(strQuery, "FridayMaster", True)

            If intInsert = 1 Then
                If dtData.Rows.Count > 0 Then
                    strError = "Record Already Exist "
                    Exit Function
                Else
                    rsMstr = dtData.NewRow
                End If
            Else
                ' An update edits only the first matching row.
                If dtData.Rows.Count <= 0 Then
                    strError = "No Record Found "
                    Exit Function
                Else
                    rsMstr = dtData.Rows(0)
                End If
            End If

            With dtData

                rsMstr("ReportCode") = intReportCode
                ' The ReportType field doubles as the line's record type. 8 is stored as 9 and
                ' other values are stored as they are, so ReportType 8 gives RecordType 9 and
                ' ReportType 1 gives 1.
                rsMstr("RecordType") = IIf(intRepType = 8, 9, intRepType)
                rsMstr("AcNo") = intAcno
                ' Description is trimmed before saving, so leading and trailing spaces never reach
                ' the report's Descr column.
                rsMstr("Description") = Trim(strDescription)
                rsMstr("HeadOfficeCode") = strHeadOfficeCode
                rsMstr("Coloumn") = intColoumn
                rsMstr("TotalItem") = intTotalItem
                rsMstr("TotalLevel") = intTotalLevel
                rsMstr("AccountNature") = intAccountNature
                rsMstr("PreviousAmount") = curPreviousAmount
                rsMstr("CurrentAmount") = curCurrentAmount
                rsMstr("AmountPercentage") = curAmountPercentage
                rsMstr("SGlAcno1") = dblStAcNo1
                rsMstr("EGlAcno1") = dblEnAcNo1
                rsMstr("SGlAcno2") = dblStAcNo2
                rsMstr("EGlAcno2") = dblEnAcNo2
                rsMstr("SGlAcno3") = dblStAcNo3
                rsMstr("EGlAcno3") = dblEnAcNo3
                rsMstr("SGlAcno4") = dblStAcNo4
                rsMstr("EGlAcno4") = dblEnAcNo4
                rsMstr("SGlAcno5") = dblStAcNo5
                rsMstr("EGlAcno5") = dblEnAcNo5
                rsMstr("SGlAcno6") = dblStAcNo6
                rsMstr("EGlAcno6") = dblEnAcNo6
                rsMstr("SGlAcno7") = dblStAcNo7
                rsMstr("EGlAcno7") = dblEnAcNo7
                rsMstr("SGlAcno8") = dblStAcNo8
                rsMstr("EGlAcno8") = dblEnAcNo8
                rsMstr("SGlAcno9") = dblStAcNo9
                rsMstr("EGlAcno9") = dblEnAcNo9
                rsMstr("SGlAcno10") = dblStAcNo10
                rsMstr("EGlAcno10") = dblEnAcNo10
                rsMstr("SGlAcno11") = dblStAcNo11
                rsMstr("EGlAcno11") = dblEnAcNo11
                rsMstr("SGlAcno12") = dblStAcNo12
                rsMstr("EGlAcno12") = dblEnAcNo12
                ' PreviousAccountTotal and CurrentAccountTotal are not assigned. A new row leaves
                ' them unset, and an update keeps their old values until UpdatePreviousBalance
                ' rewrites them.
                rsMstr("Indicator") = mvarIndicator

                ' Only a new row needs adding. An existing row was edited in place and the table
                ' already tracks the change.
                If intInsert = 1 Then
                    dtData.Rows.Add(rsMstr)
                End If

            End With

            If Not UpdateDataTable(dtData) Then
                If intInsert = 1 Then
                    strError = "Record Not Inserted Succesfully"
                Else
                    strError = "Record Not Updated Succesfully"
                End If
            End If

            GetFDayMapingInsertUpdate = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDayMapingInsertUpdate", gModuleName, True)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Deletes the FridayMaster line for intReportCode and intAcno. Returns True whether or not a
    ''' row matched, because the statement's result is not checked.
    ''' </summary>
    Public Function GetFDayMapingDelete() As Boolean
        Dim strQueryc As String = ""
        Try

            strQueryc = " delete From FridayMaster where reportcode=" & intReportCode & " And Acno=" & _
            intAcno & ""

            ExecuteQuery(strQueryc, True, 180)

            GetFDayMapingDelete = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDayMapingDelete", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Report entry point. It recomputes line amounts, applies percentages, optionally writes the
    ''' text file, and builds the report table with the ProcessFriday method chosen by
    ''' intPrintFormat. intPrintFormat, intRepType, intDayUpdation and varCurDate must already be
    ''' set, for example by getFdayParameterData; intReportCode is set here from intRepNo. Returns
    ''' Nothing when the balance update fails, the text file step fails, or the format is not 1 to
    ''' 4.
    ''' </summary>
    Public Function GetFridayReport(ByVal intRepNo As Short, ByVal intCashBal As Short, ByVal intASCII As Short, _
    ByVal intDelimeter As Short, ByVal WorkingDate As Object, ByVal mBranchCode As Integer, ByVal MyFile As String, _
     ByVal intYesNo As Short, ByVal FridayTable As String, Optional ByVal CurrencyCode As String = "", Optional ByVal pRptDate As String = "") As DataTable
        Dim rtn, blnError As Boolean
        Dim strQuery As String = ""

        Try
            ' For DBType 1 the work table name gets a '#' prefix, which in that branch's T-SQL
            ' dialect makes a temporary table private to the session. The ProcessFriday methods
            ' then call cnClose instead of dropping it.
            If DBType = 1 Then
                FridayTable = "#" & FridayTable
            End If
            ' Must be set before UpdatePreviousBalance, which reads intReportCode in every query.
            intReportCode = intRepNo
            ' A non-blank pRptDate switches UpdatePreviousBalance to balances as of that date.
            ' Otherwise the stored CurrentDate and WorkingDate decide whether amounts are
            ' refreshed.
            rtn = UpdatePreviousBalance(WorkingDate, mBranchCode, intYesNo, CurrencyCode, pRptDate)
            ' Runs only after a successful balance update. The following percentage update has no
            ' report-code condition, so it scales every FridayMaster row with a positive
            ' AmountPercentage; for example, CurrentAmount 2000 with 50 becomes 1000.
            If rtn = True Then

                'multiply by percentage
                ExecuteQuery("Update Fridaymaster Set PreviousAmount=(PreviousAmount * AmountPercentage)/100" & " , " & "CurrentAmount=" & _
                                "(CurrentAmount * AmountPercentage)/100 where AmountPercentage>0", False, 180)

                'creating ASCII file
                If intASCII = 1 Then
                    ' A False result ends the report with Nothing. This includes a report with no
                    ' RecordType 1 lines.
                    rtn = CreateFridayASCII(WorkingDate, mBranchCode, intDelimeter, MyFile)
                    If rtn = False Then
                        Exit Function
                    End If

                End If

                ' Each ProcessFriday method returns the report table, or Nothing with blnError set
                ' True after a failed write. In both cases this method returns what it got.
                Select Case intPrintFormat
                    Case 1
                        GetFridayReport = ProcessFriday1(FridayTable, blnError, CurrencyCode)
                        If blnError = False Then Exit Function
                    Case 2
                        GetFridayReport = ProcessFriday2(FridayTable, blnError, CurrencyCode)
                        If blnError = False Then Exit Function
                    Case 3
                        GetFridayReport = ProcessFriday3(FridayTable, blnError, CurrencyCode)
                        If blnError = False Then Exit Function
                    Case 4
                        GetFridayReport = ProcessFriday4(FridayTable, blnError, CurrencyCode)
                        If blnError = False Then Exit Function
                End Select

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFridayReport", gModuleName, True)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Recomputes PreviousAmount, CurrentAmount and the account totals of every FridayMaster line
    ''' of intReportCode from GL balances, then moves the Fridayparameters dates on. Returns True
    ''' after an update or when no refresh is due. Returns False when the report has no lines or a
    ''' write fails.
    ''' </summary>
    Private Function UpdatePreviousBalance(ByVal WorkingDate As Object, ByVal mBranchCode As Integer, ByVal intYesNo As Short, ByVal CurrencyCode As String, Optional ByVal pRptDate As String = "") As Boolean
        Dim Qstring As String
        Dim Amount, PrevAmount As Double
        Dim TotalAmount, TotalPrevAmount As Decimal
        Dim flag As Boolean
        Dim dpDate As Object
        Dim rsTemp As New DataTable
        Dim rsMstr As New DataTable
        Dim rsFDMaster As New DataTable
        Dim rsFParameter As New DataTable
        Dim rsAccount As DataRow
        Dim Count As Short

        Try
            ' Quotes are doubled because CurrencyCode is placed inside string literals in the SQL
            ' built below.
            If CurrencyCode IsNot Nothing Then CurrencyCode = CurrencyCode.Replace("'", "''")

            ' Later code reads these columns by position: rsAccount(12) is SGlAcno1, rsAccount(13)
            ' is EGlAcno1, and so on up to EGlAcno12 at 35. The select list must keep this order.
            Qstring = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "PreviousAmount," & _
            "CurrentAmount," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & " Order by reportcode,acno"

            ' The table stays attached to FridayMaster, so the amounts set on its rows are written
            ' back by UpdateDataTable below.
            rsFDMaster = OpenDataTable(Qstring, "FridayMaster", True)
            ' takes the account no from the Branchglpl table and calculates the balance of previous and current day
            If rsFDMaster.Rows.Count > 0 Then
                Qstring = ""
                ' With a report date, amounts are taken as of that date and as of intDayUpdation
                ' days earlier. For example, DaysForUpdation 7 puts the previous date one week
                ' before the report date.
                If Not IsNothing(pRptDate) AndAlso pRptDate <> "" Then
                    dpDate = CDate(pRptDate).AddDays(intDayUpdation * -1)
                    With rsFDMaster
                        For Each rsAccount In rsFDMaster.Rows
                            TotalAmount = 0
                            TotalPrevAmount = 0
                            Count = 0
                            ' Ranges are summed only when DBType is not 2. For DBType 2, every
                            ' line gets zero amounts from this path.
                            If DBType <> 2 Then
                                Count = 12
                                ' Count walks the start columns 12, 14, up to 34, and Count + 1 is
                                ' the matching end column, so each line queries twelve ranges. An
                                ' unused 0 to 0 pair matches account 0 only.
                                Do While Count <= 35
                                    Amount = 0
                                    PrevAmount = 0

                                    If DBType = 2 Then
                                        Qstring = "select NotRate,Sum(Amount) as Amount,Sum(AmountPrev) as AmountPrev, CurrencyCode from (select C.NotRate, (NVL((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(pRptDate), False) & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & ")"
                                        Qstring = Qstring & "  * (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = UPPER(a.currencycode) and CH.Applcableratedate <='" & GetDateStringForSQL(CDate(pRptDate), False) & "' order by CH.Applcableratedate desc ) where rownum < 2) / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(CDate(pRptDate), False) & "' order by CH.Applcableratedate desc) where rownum < 2) "
                                        Qstring = Qstring & " ," & _
                                        " NVL((select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(pRptDate), False) & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & " order by b.trndate) where rownum < 2)" & _
                                        " * (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = UPPER(a.currencycode) and CH.Applcableratedate <='" & GetDateStringForSQL(CDate(pRptDate), False) & "' order by CH.Applcableratedate desc ) where rownum < 2) / ( select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(CDate(pRptDate), False) & "' order by CH.Applcableratedate desc) where rownum < 2) " & _
                                        " ,NVL(a.openingbalance,0)))) AS Amount" & _
                                        " ,(NVL((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(dpDate), False) & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & ") " & _
                                        " * (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = UPPER(a.currencycode) and CH.Applcableratedate<='" & GetDateStringForSQL(CDate(dpDate), False) & "' order by CH.Applcableratedate desc) where rownum < 2) / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate <='" & GetDateStringForSQL(CDate(dpDate), False) & "' order by CH.Applcableratedate desc) where rownum < 2) " & _
                                        " , " & _
                                        " NVL((Select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(dpDate), False) & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & " order by b.trndate) where rownum < 2) " & _
                                        "  *  ( Select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = UPPER(a.currencycode) and CH.Applcableratedate <='" & GetDateStringForSQL(CDate(dpDate), False) & "' order by CH.Applcableratedate desc ) where rownum < 2)  / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(CDate(dpDate), False) & "' order by CH.Applcableratedate desc) where rownum < 2) " & _
                                        " , NVL(a.openingbalance,0)))) AS AmountPrev" & _
                                        " ,A.CurrencyCode" & _
                                        " from Accounts A,Currency C" & _
                                        " where UPPER(C.Code) = UPPER(A.CurrencyCode)" & _
                                        " and a.acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1) & ") ab" & _
                                        " group by Ab.CurrencyCode,ab.NotRate "
                                    Else
                                        ' For each account in the range, Amount is the closing
                                        ' balance on the report date. If there is none, it is the
                                        ' opening balance of the first later Balances row, and if
                                        ' there is none of those, the account's own opening
                                        ' balance. The first two are multiplied by the account
                                        ' currency's latest NotRate on or before the date and
                                        ' divided by the target currency's; balance 1000 with
                                        ' rates 2 and 4 gives 500.
                                        Qstring = "select NotRate,Sum(Amount) as Amount,Sum(AmountPrev) as AmountPrev, CurrencyCode from (select C.NotRate, Amount = (isnull((select b.closingbalance from balances b where b.trndate='" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & ")"
                                        Qstring = Qstring & "  *  (Select top 1 NotRate from currencyhistory CH where CH.code = a.currencycode and CH.Applcableratedate <='" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc )  / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc) "
                                        Qstring = Qstring & " ," & _
                                        " isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & " order by b.trndate) " & _
                                        " *  (Select top 1 NotRate from currencyhistory CH where CH.code = a.currencycode and CH.Applcableratedate <='" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc )  / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & CDate(pRptDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc) " & _
                                        " ,isnull(a.openingbalance,0))))" & _
                                        " ,AmountPrev = (isnull((select b.closingbalance from balances b where b.trndate='" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & ") " & _
                                        " * (Select top 1 NotRate from currencyhistory CH where CH.code = a.currencycode and CH.Applcableratedate<='" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc)  / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate <='" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc) " & _
                                        " , " & _
                                        " isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' and b.acno=a.acno and b.branchcode=" & mBranchCode & " order by b.trndate)" & _
                                        "  *  (Select top 1 NotRate from currencyhistory CH where CH.code = a.currencycode and CH.Applcableratedate <='" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc )  / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & CurrencyCode.ToUpper & "' and CH.Applcableratedate<='" & CDate(dpDate).ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc) " & _
                                        " , isnull(a.openingbalance,0))))" & _
                                        " ,A.CurrencyCode" & _
                                        " from Accounts A,Currency C" & _
                                        " where C.Code = A.CurrencyCode" & _
                                        " and a.acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1) & ") ab" & _
                                        " group by Ab.CurrencyCode,ab.NotRate"
                                    End If

                                    ' The query returns one row per currency and rate, so all rows
                                    ' are added to get the range's Amount and AmountPrev. A range
                                    ' with no accounts adds nothing.
                                    rsMstr = OpenDataTable(Qstring, TableName, True)

                                    For Each rsRow As DataRow In rsMstr.Rows
                                        Amount += rsRow("Amount")
                                        PrevAmount += rsRow("AmountPrev")
                                    Next
                                    TotalAmount = TotalAmount + Amount
                                    TotalPrevAmount = TotalPrevAmount + PrevAmount
                                    Count += 2
                                Loop
                            End If

                            ' Each line is saved as soon as its amounts are set. A failed save
                            ' returns False and leaves the lines already written in place.
                            rsAccount("PreviousAmount") = TotalPrevAmount
                            ' On this path the previous account total is always reset to 0.
                            rsAccount("PreviousAccountTotal") = 0
                            rsAccount("CurrentAmount") = TotalAmount
                            If intRepType = 3 Then
                                ' CountTotalAccounts reads the ranges of the first row of
                                ' rsFDMaster, whichever line is being updated. A False flag ends
                                ' the method with False.
                                rsAccount("CurrentAccountTotal") = CountTotalAccounts(rsFDMaster, mBranchCode, flag)
                                If flag = False Then Exit Function
                            Else
                                rsAccount("CurrentAccountTotal") = 0
                            End If
                            If Not UpdateDataTable(rsFDMaster) Then
                                Exit Function
                            End If
                        Next
                    End With
                    ' Dates move only after all lines are saved: PreviousDate becomes the computed
                    ' previous date and CurrentDate becomes the report date.
                    Qstring = "Select ReportCode,PreviousDate,CurrentDate,TypeOfReport,PrintingFormat,  StatmentFrequency,DaysForUpdation,AmountRoundOff,CreateAsciiFile " & _
                              " From Fridayparameters where reportcode=" & intReportCode
                    rsFParameter = OpenDataTable(Qstring, TableName, True)
                    If rsFParameter.Rows.Count > 0 Then
                        rsFParameter.Rows(0)("PreviousDate") = CDate(dpDate)
                        rsFParameter.Rows(0)("currentdate") = pRptDate
                        If Not UpdateDataTable(rsFParameter) Then
                            Exit Function

                        End If
                    Else
                        ' A missing parameter row returns False, even though the line amounts have
                        ' already been saved.
                        Exit Function
                    End If
                Else
                    ' Without a report date, a refresh runs when the stored CurrentDate plus
                    ' DayUpdation days is on or before WorkingDate, or when intYesNo is 6.
                    ' Otherwise nothing is changed and True is returned. With CurrentDate D and 7
                    ' days, refreshes happen from D + 7 onwards.
                    If DateAdd(DateInterval.Day, intDayUpdation, CDate(varCurDate)) <= CDate(WorkingDate) Or intYesNo = 6 Then
                        With rsFDMaster
                            For Each rsAccount In rsFDMaster.Rows
                                TotalAmount = 0
                                Count = 0
                                ' For DBType 2, each range adds the absolute value of the summed
                                ' GL balance with no currency conversion. The sum uses glpl clear
                                ' plus pending balances when mBranchCode is 9999, and otherwise
                                ' that branch's Branchglpl closing balances.
                                If DBType = 2 Then
                                    Count = 12
                                    Do While Count <= 35
                                        If mBranchCode = 9999 Then
                                            Qstring = "select " & GetIsNullForSQL() & "(sum(clearbalance+pendingclg),0) from glpl where acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1)
                                        Else
                                            Qstring = "select " & GetIsNullForSQL() & "(sum(closingbalance),0) from Branchglpl where acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1) & " and branchcode = " & mBranchCode
                                        End If
                                        rsTemp = OpenDataTable(Qstring, TableName, True)
                                        If rsTemp.Rows.Count > 0 Then
                                            ' Math.Abs makes every range count as positive, so a
                                            ' range that sums to -300 adds 300.
                                            TotalAmount = TotalAmount + Math.Abs(rsTemp.Rows(0)(0))
                                        End If

                                        Count += 2
                                    Loop
                                Else
                                    ' Other database types convert per currency. Each group's sum
                                    ' is multiplied by its Currency NotRate and divided by the
                                    ' target currency's NotRate, using today's Currency table
                                    ' rather than the rate history, and the signed results are
                                    ' added.
                                    Count = 12
                                    Do While Count <= 35
                                        Amount = 0
                                        PrevAmount = 0
                                        If mBranchCode = 9999 Then
                                            Qstring = "select C.NotRate, " & GetIsNullForSQL() & "(Sum(G.ClearBalance+G.PendingClg),0) as Amount1, " & GetIsNullForSQL() & "(Sum(G.ClearBalance+G.PendingClg),0) * C.NotRate / (select notrate from currency where UPPER(code)='" & CurrencyCode.ToUpper & "') as Amount, A.CurrencyCode " & _
                                            "from Accounts A,glpl G,Currency C where UPPER(C.Code)=UPPER(A.CurrencyCode) and G.Acno=A.Acno " & _
                                            "and G.acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1) & " group by A.CurrencyCode,C.NotRate"
                                        Else
                                            Qstring = "select C.NotRate, " & GetIsNullForSQL() & "(Sum(G.closingbalance),0) as Amount1, " & GetIsNullForSQL() & "(Sum(G.closingbalance),0) * C.NotRate / (select notrate from currency where UPPER(code)='" & CurrencyCode.ToUpper & "') as Amount, A.CurrencyCode " & _
                                            "from Accounts A,Branchglpl G,Currency C where UPPER(C.Code)=UPPER(A.CurrencyCode) and G.Acno=A.Acno " & _
                                            "and G.acno between " & rsAccount(Count) & " and " & rsAccount(Count + 1) & " and G.BranchCode = " & mBranchCode & " group by A.CurrencyCode,C.NotRate"
                                        End If

                                        rsMstr = OpenDataTable(Qstring, TableName, True)
                                        For Each rsRow As DataRow In rsMstr.Rows
                                            Amount += rsRow("Amount")
                                        Next
                                        TotalAmount = TotalAmount + Amount
                                        Count += 2

                                    Loop
                                End If
                                ' The old current figures become the previous ones only when the
                                ' refresh is due by date. A refresh forced by intYesNo before that
                                ' date zeroes the previous amount and total instead.
                                If DateAdd(DateInterval.Day, intDayUpdation, CDate(varCurDate)) <= CDate(WorkingDate) Then
                                    rsAccount("PreviousAmount") = rsAccount("CurrentAmount")
                                    rsAccount("PreviousAccountTotal") = rsAccount("CurrentAccountTotal")
                                Else
                                    rsAccount("PreviousAmount") = 0
                                    rsAccount("PreviousAccountTotal") = 0
                                End If
                                ' The new current amount is written after the shift, so the old
                                ' value has already been copied to PreviousAmount.
                                rsAccount("CurrentAmount") = TotalAmount
                                If intRepType = 3 Then
                                    rsAccount("CurrentAccountTotal") = CountTotalAccounts(rsFDMaster, mBranchCode, flag)
                                    If flag = False Then Exit Function
                                Else
                                    rsAccount("CurrentAccountTotal") = 0
                                End If
                                If Not UpdateDataTable(rsFDMaster) Then
                                    Exit Function
                                End If
                            Next
                        End With
                        Qstring = "Select ReportCode,PreviousDate,CurrentDate,TypeOfReport,PrintingFormat,  StatmentFrequency,DaysForUpdation,AmountRoundOff,CreateAsciiFile " & _
                                  " From Fridayparameters where reportcode=" & intReportCode
                        rsFParameter = OpenDataTable(Qstring, TableName, True)
                        If rsFParameter.Rows.Count > 0 Then
                            ' The old CurrentDate becomes PreviousDate and WorkingDate becomes the
                            ' new CurrentDate, which starts the next DayUpdation countdown.
                            rsFParameter.Rows(0)("PreviousDate") = rsFParameter.Rows(0)("currentdate")
                            rsFParameter.Rows(0)("currentdate") = WorkingDate

                            If Not UpdateDataTable(rsFParameter) Then
                                Exit Function

                            End If
                        Else
                            Exit Function
                        End If
                    End If
                End If

                Return True
            End If

        Catch ex As Exception
            ' Errors in this method are wrapped under the name GetFridayReport.
            Throw LANVOVEXError(ex, "GetFridayReport", gModuleName, True)
        Finally
            rsTemp = Nothing
            rsMstr = Nothing

            rsFDMaster = Nothing
            rsFParameter = Nothing
        End Try
        ' Reached when the report has no FridayMaster lines. Nothing converts to False for this
        ' Boolean function.
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts accounts or deposits whose account type's GL number falls inside the twelve ranges of
    ''' dtTest's first row, limited to mBranchCode unless it is 9999. blnError is set True on
    ''' success, the opposite of the ProcessFriday methods, where True means failure.
    ''' </summary>
    Public Function CountTotalAccounts(ByRef dtTest As DataTable, ByVal mBranchCode As Integer, ByRef blnError As Boolean) As Double
        Dim rsaccount, rsTmp, rsTemp As New DataTable
        Dim Qstring, strBranch, strAccount As String
        Dim Tmp, Tmp1, Total As Double
        Dim i As Double
        Try
            ' Starts as False so that an early exit leaves the caller's flag showing failure.
            blnError = False
            Total = 0
            If mBranchCode <> 9999 Then
                strBranch = " and branchcode =" & mBranchCode
            Else
                strBranch = ""
            End If
            With dtTest
                ' j takes 12, 14, up to 34, pairing each start column with the end column at j +
                ' 1.
                For j As Integer = 12 To 35 Step 2
                    ' Appending an empty string before Val turns NULL bounds into 0.
                    Tmp = Val(dtTest.Rows(0)(j) & "")
                    Tmp1 = Val(dtTest.Rows(0)(j + 1) & "")
                    ' Every integer GL number in the range is looked up one at a time, so 5000 to
                    ' 5009 runs ten accounttype queries. Number 0 is skipped, so an empty 0 to 0
                    ' range costs nothing.
                    For i = Tmp To Tmp1
                        If Not i = 0 Then
                            ' The accounttype select comes from dbHelper, with the GL number
                            ' compared as a plain number.
                            strAccount = dbHelper.GetSelectQuery("accounttype") & " where glaccountnumber = " & i
                            rsaccount = OpenDataTable(strAccount, TableName, True)
                            For Each rsaccn As DataRow In rsaccount.Rows
                                ' Account types with BaseType 6 or more are counted in
                                ' depositmaster by scheme, and the rest in accounts by actype. A
                                ' type is counted once for each GL number in the ranges that it
                                ' matches.
                                If rsaccn("BaseType") >= 6 Then
                                    Qstring = " select Count(*) from depositmaster where scheme =" & rsaccn("Code") & strBranch
                                    rsTemp = OpenDataTable(Qstring, TableName, True)
                                    ' COUNT(*) always returns one row, so Rows(0) is present even
                                    ' when nothing matches.
                                    Total = Total + rsTemp.Rows(0)(0)
                                Else
                                    Qstring = " select Count(*) from accounts where actype =" & rsaccn("Code") & strBranch
                                    rsTmp = OpenDataTable(Qstring, TableName, True)
                                    Total = Total + rsTmp.Rows(0)(0)
                                End If
                            Next
                        End If
                    Next
                Next
            End With

            CountTotalAccounts = Total
            blnError = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CountTotalAccounts", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Writes one fixed-layout record per RecordType 1 line of the report to MyFile: branch alpha
    ''' code, working date, head-office code and current amount in thousands, joined by the chosen
    ''' delimiter. Returns True when the report has such lines, even if MyFile is blank and nothing
    ''' is written. Returns False when it has none.
    ''' </summary>
    Private Function CreateFridayASCII(ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal intDelimeter As Short, ByVal MyFile As String) As Boolean
        Dim rsMaster, rsBranch As New DataTable
        Dim Qstring As String = ""
        Dim rsAccount As DataRow

        Try

            ' Only RecordType 1 lines are exported, in Acno order. Page breaks, captions and level
            ' resets do not appear in the file.
            Qstring = " Select Acno,Description,HeadOfficeCode,AccountNature,PreviousAmount,CurrentAmount" & _
             " from FridayMaster where RecordType = 1 and ReportCode = " & intReportCode & " order by acno"
            rsMaster = OpenDataTable(Qstring, TableName, True)
            If rsMaster.Rows.Count > 0 Then

                ' branchmaster must have a row for mBranchCode. Otherwise Rows(0) below throws,
                ' and the error is wrapped and rethrown.
                Qstring = "select alphacode from branchmaster where code =" & mBranchCode
                rsBranch = OpenDataTable(Qstring, TableName, True)

                If Trim(MyFile) <> "" Then
                    With rsMaster
                        ' OpenMode.Output replaces any existing file. File number 2 is fixed and
                        ' shared with PrintDelimeter, which writes into the same file.
                        FileOpen(2, MyFile, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
                        'write the data into the file
                        For Each rsAccount In rsMaster.Rows
                            ' The branch code is trimmed, padded with spaces and cut to exactly 6
                            ' characters.
                            Print(2, Left(Trim(rsBranch.Rows(0)("AlphaCode")) & Space(6), 6))
                            PrintDelimeter(intDelimeter)
                            ' The date is written day, month, four-digit year, with slashes.
                            Print(2, WorkingDate.ToString("dd/MM/yyyy"))
                            PrintDelimeter(intDelimeter)
                            ' The head-office code is left-padded with zeros to 3 characters,
                            ' keeping the last three: '7' gives '007' and '1234' gives '234'.
                            Print(2, Right("000" & Trim(rsAccount("HeadOfficeCode")), 3))
                            PrintDelimeter(intDelimeter)
                            ' The amount is divided by 1000 and rounded with Math.Round's default
                            ' round-half-to-even, then left-aligned in 8 characters. 1234567 gives
                            ' '1235' followed by four spaces, and 2500 gives '2'.
                            Print(2, Left(Trim(Str(Math.Round(rsAccount("CurrentAmount") / 1000))) & Space(8), 8))
                            ' PrintLine with an empty string ends the record. Print on its own
                            ' adds no line break.
                            PrintLine(2, "")

                        Next
                        FileClose(2)
                    End With
                End If

                CreateFridayASCII = True
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateFridayASCII", gModuleName, True)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Writes the field separator to file number 2, so it must only run while CreateFridayASCII has
    ''' that file open. 0 writes a pipe, 1 a space, 2 a comma and 3 a tab; 4 and any other value
    ''' write nothing, so the fields run together.
    ''' </summary>
    Private Sub PrintDelimeter(ByVal intDelimeter As Short)
        Select Case intDelimeter
            Case 0
                Print(2, "|")
            Case 1
                Print(2, Space(1))
            Case 2
                Print(2, ",")
            Case 3
                Print(2, vbTab)
            Case 4

        End Select
    End Sub

    'ReportType - 1 Monthly Step Report
    'Includes in the Table - Previous Amount, Current Amount, Current Amount Total
    Public Function ProcessFriday1(ByVal FridayTable As String, ByRef blnError As Boolean, Optional ByVal CurrencyCode As String = "") As DataTable
        ' First holds the target currency's NotRate for the query, staying 1 when that currency is
        ' not found. It is then reused for each line's adjusted current amount.
        Dim previous As Decimal = 1
        Dim strQuery As String
        Dim BlnNewLevel As Boolean
        Dim rsFMaster, rsReportCheck, rsReport, rsCurr As New DataTable
        Dim NewRow As DataRow
        Dim MasterAccount As DataRow
        Dim strFriday_Table As String = ""

        Try
            blnError = False
            If CurrencyCode IsNot Nothing Then CurrencyCode = CurrencyCode.Replace("'", "''")
            ' The work table layout depends on intRepType. Type 1 adds Amount11, Amount21 and
            ' Amount31 for previous amounts and sets BlnNewLevel, type 2 has current amounts only,
            ' and type 3 adds TotalAccounts.
            If intRepType = 1 Then
                BlnNewLevel = True
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                      "([Amount11] [money],[Amount21] [money],[Amount31] [money],[Descr] [varchar] (50) ,[Code] [varchar] (10),[Amount1] [money],[Amount2] [money],[Amount3] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Amount11 numeric(15,2),Amount21 numeric(15,2),Amount31 numeric(15,2),Descr varchar2 (50) ,Code varchar2 (10),Amount1 numeric(15,2),Amount2 numeric(15,2),Amount3 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"
                End If
            ElseIf intRepType = 2 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10), [Amount1] [money],[Amount2] [money],[Amount3] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Amount3 numeric(15,2),Totals char(1),Acno numeric(15) DEFAULT 0,ReportCode numeric(15)  DEFAULT 0 )"
                End If
            ElseIf intRepType = 3 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                     "([Descr] [varchar] (50) ,[Code] [varchar] (10),[TotalAccounts] [int], [Amount1] [money],[Amount2] [money],[Amount3] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10),TotalAccounts numeric(15), Amount1 numeric(15,2),Amount2 numeric(15,2),Amount3 numeric(15,2),Totals char(1),Acno numeric(15) DEFAULT 0,ReportCode numeric(15) DEFAULT 0)"
                End If
            End If
            ' The work table is created fresh on each run. For DBType 2, any old table with that
            ' name is dropped first.
            CreateDummyTableBySQLString(FridayTable, strFriday_Table)

            strQuery = " select * from " & FridayTable
            ' Read only to get an empty DataTable with the work table's columns. New rows are
            ' added to it and saved from it.
            rsReportCheck = OpenDataTable(strQuery, FridayTable, False)
            rsCurr = OpenDataTable("Select NotRate from Currency where UPPER(Code) = '" & CurrencyCode.ToUpper & "'", "Currency", False)
            If rsCurr.Rows.Count <> 0 Then
                previous = rsCurr.Rows(0)("NotRate")
            End If
            ' Both amounts are divided by the target rate inside the query, so a stored 5000 with
            ' rate 2 comes out as 2500.
            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "  (PreviousAmount / " & previous & ") as PreviousAmount, (CurrentAmount / " & previous & ") as CurrentAmount ," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster F where reportcode=" & intReportCode & _
            " Order by reportcode,acno"
            rsFMaster = OpenDataTable(strQuery, "FridayMastser", False)

            ' With no lines, strError is set and control falls through to ExitProcess2, so the
            ' caller gets Nothing and blnError True.
            If rsFMaster.Rows.Count < 1 Then
                strError = "Record not found, Friday number may be wrong."
            Else
                For Each MasterAccount In rsFMaster.Rows

                    ' RecordType 1 lines produce amount rows, while 5, 7 and 9 produce a page
                    ' break, a level reset and a caption. Any other type, such as the 0 used by
                    ' PrintHeading, adds nothing.
                    If MasterAccount("RecordType") = 1 Then

                        'assigns data to Reportcode, SL, Acno, Description, code
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        NewRow("Code") = MasterAccount("HeadOfficeCode")

                        ' A total line first adds its level's running total into TotalLevel + 1,
                        ' then prints it and clears it. Details 100 and 50 give level 1 a total of
                        ' 150; a level-1 total prints 150 and carries it to level 2. After a
                        ' detail of 30, another level-1 total prints 30, and level 2 then holds
                        ' 180.
                        If MasterAccount("TotalItem") Then   'checks if it is total item else doesn't
                            ' The arrays have slots 0 to 4, so a total line needs TotalLevel 3 or
                            ' less for the roll-up into TotalLevel + 1 to stay in range. A higher
                            ' level raises IndexOutOfRangeException, which the Catch wraps and
                            ' rethrows.
                            If MasterAccount("TotalLevel") <= 9 Then
                                If MasterAccount("TotalLevel") < 9 Then
                                    LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                    If BlnNewLevel Then
                                        LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                    End If
                                End If
                                ' Coloumn picks the column that carries the figure: 0 or 1 the
                                ' first, 2 the second, 3 the third, with 0 in the other two. Any
                                ' other value leaves all amount columns empty on the row.
                                Select Case MasterAccount("Coloumn")
                                    Case 0, 1
                                        If BlnNewLevel Then
                                            NewRow("Amount11") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                            NewRow("Amount21") = 0
                                            NewRow("Amount31") = 0
                                        End If
                                        NewRow("Amount1") = LevelTotals(MasterAccount("TotalLevel"))
                                        NewRow("amount2") = 0
                                        NewRow("Amount3") = 0
                                    Case 2
                                        If BlnNewLevel Then
                                            NewRow("Amount11") = 0
                                            NewRow("Amount21") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                            NewRow("Amount31") = 0
                                        End If
                                        NewRow("Amount1") = 0
                                        NewRow("amount2") = LevelTotals(MasterAccount("TotalLevel"))
                                        NewRow("Amount3") = 0
                                    Case 3
                                        If BlnNewLevel Then
                                            NewRow("Amount11") = 0
                                            NewRow("Amount21") = 0
                                            NewRow("Amount31") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                        End If
                                        NewRow("Amount1") = 0
                                        NewRow("amount2") = 0
                                        NewRow("Amount3") = LevelTotals(MasterAccount("TotalLevel"))
                                End Select    'case Coloumn
                                ' Clearing happens after printing, so the next group at this level
                                ' starts from zero while the higher level keeps the carried
                                ' amount.
                                LevelTotals(MasterAccount("TotalLevel")) = 0
                                If BlnNewLevel Then LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                            End If    'master Totallevel
                            NewRow("Totals") = 1
                        Else  'by default "Total is 0"
                            ' Detail line: the adjusted current amount is both what prints and
                            ' what is added to level 1.
                            previous = MasterAccount("CurrentAmount")
                            ' Indicator 1 keeps only non-negative amounts and 2 only non-positive
                            ' ones, setting the other sign to 0. Null or 0 leaves the amount as it
                            ' is.
                            If Not IsDBNull(MasterAccount("Indicator")) Then
                                If Not MasterAccount("Indicator") = 0 Then
                                    If MasterAccount("Indicator") = 1 Then
                                        If previous < 0 Then previous = 0
                                    End If
                                    If MasterAccount("Indicator") = 2 Then
                                        If previous > 0 Then previous = 0
                                    End If
                                End If
                            End If
                            ' Any AccountNature other than 1 reverses the sign after the indicator
                            ' step. CurrentAmount -200 with Indicator 0 and nature 2 prints 200;
                            ' with Indicator 1 it prints 0.
                            If MasterAccount("AccountNature") <> 1 Then previous = -previous
                            Select Case MasterAccount("Coloumn")
                                Case 0, 1
                                    If BlnNewLevel Then
                                        NewRow("Amount11") = MasterAccount("PreviousAmount")
                                        NewRow("Amount21") = 0
                                        NewRow("Amount31") = 0
                                    End If
                                    NewRow("Amount1") = previous
                                    NewRow("amount2") = 0
                                    NewRow("Amount3") = 0
                                Case 2
                                    If BlnNewLevel Then
                                        NewRow("Amount11") = 0
                                        NewRow("Amount21") = MasterAccount("PreviousAmount")
                                        NewRow("Amount31") = 0
                                    End If
                                    NewRow("Amount1") = 0
                                    NewRow("amount2") = previous
                                    NewRow("Amount3") = 0
                                Case 3
                                    NewRow("Amount1") = 0
                                    If BlnNewLevel Then
                                        NewRow("Amount11") = 0
                                        NewRow("Amount21") = 0
                                        NewRow("Amount31") = MasterAccount("PreviousAmount")
                                    End If
                                    NewRow("amount2") = 0
                                    NewRow("Amount3") = previous
                            End Select
                            ' Level 1 collects every detail amount until a total line or a
                            ' RecordType 7 line moves it on.
                            LevelTotals(1) = LevelTotals(1) + previous
                            If BlnNewLevel Then
                                ' Previous amounts are added unadjusted; the indicator and sign
                                ' rules do not apply to them.
                                LevelTotalsPrevious(1) = LevelTotalsPrevious(1) + MasterAccount("PreviousAmount")
                            End If
                            NewRow("Totals") = 0
                        End If
                        ' Set for both total and detail lines in this layout.
                        If intRepType = 3 Then
                            NewRow("totalaccounts") = MasterAccount("CurrentAccountTotal")
                        End If

                        rsReportCheck.Rows.Add(NewRow)

                        ' Each row is saved as soon as it is added, so the table fills in Acno
                        ' order. A failed save jumps to ExitProcess2, leaving the rows saved so
                        ' far in the work table.
                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2
                        End Select

                    ElseIf MasterAccount("RecordType") = 5 Then

                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        ' Marker row: Descr holds PAGEBREAK and the amount columns stay empty. Its
                        ' Acno keeps it in position when the table is read back in Acno order.
                        NewRow("Descr") = "PAGEBREAK"
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                        'Level 7 clears Total  
                    ElseIf MasterAccount("RecordType") = 7 Then
                        ' RecordType 7 rolls its level up like a total line when TotalItem is set,
                        ' but prints nothing. It then clears that level's totals.
                        If MasterAccount("TotalItem") Then
                            If MasterAccount("TotalLevel") < 9 Then
                                LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                If BlnNewLevel Then
                                    LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                End If
                            End If
                        End If
                        LevelTotals(MasterAccount("TotalLevel")) = 0
                        ' Both arrays are cleared here whether or not previous totals are tracked
                        ' for this report type.
                        LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0

                        'Level 9 takes groping text .. RTF 1
                    ElseIf MasterAccount("RecordType") = 9 Then
                        ' Caption row: only ReportCode, AcNo and Descr are set.
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                    End If


                Next MasterAccount
                ' The saved rows are read back in report and Acno order and returned. The
                ' DataTable keeps them in memory after the Finally block drops or releases the
                ' work table.
                strQuery = " select * from " & FridayTable & " order by reportcode,acno"
                rsReport = OpenDataTable(strQuery, FridayTable, True)
                ProcessFriday1 = rsReport
                Exit Function
            End If
ExitProcess2:
            ' Reached on a failed save or when the report has no lines. The caller sees blnError
            ' True and a Nothing result.
            blnError = True
            ProcessFriday1 = Nothing
            Exit Function


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessFriday1", gModuleName, True)
        Finally
            ' Runs on every exit. DBType 2 drops the work table, and DBType 1 calls cnClose
            ' instead of dropping the '#' table.
            Select Case DBType
                Case 2
                    DeleteDummyTable(FridayTable)
                Case 1
                    cnClose()
            End Select
            rsReportCheck = Nothing
            rsFMaster = Nothing
            rsReport = Nothing
            rsCurr = Nothing
        End Try


    End Function

    'ReportType - 1 Annual report
    'Include the fields like Previous Amount , Current Amount and Difference 
    Public Function ProcessFriday2(ByVal FridayTable As String, ByRef blnError As Boolean, Optional ByVal CurrencyCode As String = "") As DataTable

        Dim strQuery As String
        Dim BlnNewLevel As Boolean
        Dim rsFMaster, rsReportCheck, rsReport, rsCurr As New DataTable
        Dim NewRow As DataRow
        Dim MasterAccount As DataRow
        Dim strFriday_Table As String = ""
        Dim previous As Decimal = 1

        Try
            blnError = False
            If CurrencyCode IsNot Nothing Then CurrencyCode = CurrencyCode.Replace("'", "''")
            ' Report type 1 is refused for this layout: strError is set and the method returns
            ' Nothing with blnError True. The Finally block still runs the DBType cleanup.
            If intRepType = 1 Then
                strError = "This Report type is not applicable for this printing format"
                GoTo ExitProcess2
            ElseIf intRepType = 2 Then
                ' BlnNewLevel stays False for types 2 and 3. The RecordType 1 total branch below
                ' does not check it and always keeps previous totals.
                BlnNewLevel = False
                If DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                     " (Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Amount3 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"
                ElseIf DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10),[Amount1] [money],[Amount2] [money],[Amount3] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                End If
            ElseIf intRepType = 3 Then
                BlnNewLevel = False
                If DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10),TotalAccounts numeric(15), Amount1 numeric(15,2),Amount2 numeric(15,2),Amount3 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"

                ElseIf DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10),[TotalAccounts] [int], [Amount1] [money],[Amount2] [money],[Amount3] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                End If
            End If

            'create table
            CreateDummyTableBySQLString(FridayTable, strFriday_Table)
            strQuery = " select * from " & FridayTable
            rsReportCheck = OpenDataTable(strQuery, FridayTable, False)
            rsCurr = OpenDataTable("Select NotRate from Currency where UPPER(Code) = '" & CurrencyCode.ToUpper & "'", "Currency", False)
            If rsCurr.Rows.Count <> 0 Then
                previous = rsCurr.Rows(0)("NotRate")
            End If
            ' Both amounts are divided by the target rate, as in ProcessFriday1, so previous and
            ' current figures share one currency.
            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "(PreviousAmount / " & previous & ") as PreviousAmount ," & _
            "(CurrentAmount / " & previous & ") as CurrentAmount ," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & _
            " Order by reportcode,acno"
            rsFMaster = OpenDataTable(strQuery, "FridayMaster", False)

            If rsFMaster.Rows.Count < 1 Then
                strError = "Record not found, Friday number may be wrong."
            Else
                For Each MasterAccount In rsFMaster.Rows
                    If MasterAccount("RecordType") = 1 Then
                        'assigns data to Reportcode, SL, Acno, Description, code
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        NewRow("Code") = MasterAccount("HeadOfficeCode")
                        If MasterAccount("TotalItem") Then   'checks if it is total item else doesn't
                            If MasterAccount("TotalLevel") <= 9 Then
                                If MasterAccount("TotalLevel") < 9 Then
                                    LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                    LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                End If
                                ' A total line prints previous, change and current: previous 800
                                ' and current 1000 give 800, 200 and 1000. Both levels are then
                                ' cleared.
                                NewRow("Amount1") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                NewRow("amount2") = LevelTotals(MasterAccount("TotalLevel")) - LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                NewRow("Amount3") = LevelTotals(MasterAccount("TotalLevel"))
                                LevelTotals(MasterAccount("TotalLevel")) = 0
                                LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                            End If    'master Totallevel
                            NewRow("Totals") = 1
                        Else  'by default "Total is 0"
                            ' Detail amounts are used as selected, after the rate division, with
                            ' no Coloumn, Indicator or AccountNature handling.
                            NewRow("Amount1") = MasterAccount("PreviousAmount")
                            NewRow("amount2") = MasterAccount("CurrentAmount") - MasterAccount("PreviousAmount")
                            NewRow("Amount3") = MasterAccount("CurrentAmount")
                            ' Both running totals get the detail line so that the total lines can
                            ' show the change between them.
                            LevelTotals(1) = LevelTotals(1) + MasterAccount("CurrentAmount")
                            LevelTotalsPrevious(1) = LevelTotalsPrevious(1) + MasterAccount("PreviousAmount")
                            ' TotalAccounts is filled only for detail lines in this layout.
                            If intRepType = 3 Then
                                NewRow("totalaccounts") = MasterAccount("CurrentAccountTotal")
                            End If
                            NewRow("Totals") = 0
                        End If
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2
                        End Select
                    ElseIf MasterAccount("RecordType") = 5 Then

                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = "PAGEBREAK"
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                        'Level 7 clears Total  
                    ElseIf MasterAccount("RecordType") = 7 Then
                        If MasterAccount("TotalItem") Then
                            If MasterAccount("TotalLevel") < 9 Then
                                LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                ' BlnNewLevel is False here, so RecordType 7 carries only the
                                ' current totals up a level before both arrays are cleared at its
                                ' level.
                                If BlnNewLevel Then
                                    LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                End If
                            End If
                        End If
                        LevelTotals(MasterAccount("TotalLevel")) = 0
                        LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                    ElseIf MasterAccount("RecordType") = 9 Then

                        'Level 9 takes groping text .. RTF 1

                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        rsReportCheck.Rows.Add(NewRow)
                        If DBType = 2 Then
                            If Not UpdateDataTable(rsReportCheck) Then
                                GoTo ExitProcess2
                            End If
                        ElseIf DBType = 1 Then
                            If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2
                        End If

                    End If

                Next MasterAccount

                ' The rows are read back in report and Acno order and returned before the Finally
                ' block drops or releases the work table.
                strQuery = " select * from " & FridayTable & " order by reportcode,acno"
                rsReport = OpenDataTable(strQuery, FridayTable, True)

                ProcessFriday2 = rsReport
                Exit Function
            End If
ExitProcess2:
            blnError = True
            ProcessFriday2 = Nothing
            Exit Function


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessFriday2", gModuleName, True)
        Finally
            Select Case DBType
                Case 2
                    DeleteDummyTable(FridayTable)
                Case 1
                    cnClose()
            End Select

            rsReportCheck = Nothing
            rsFMaster = Nothing
            rsReport = Nothing
            rsCurr = Nothing
        End Try


    End Function

    'ReportType - 1 Monthly Step report (Cr/Dr)Report
    'Include the fields like Previous Cr,Dr Amount(2),Current Cr,Dr Amount(2) and Current Cr,Dr Total Amount(2) 
    Public Function ProcessFriday3(ByVal FridayTable As String, ByRef blnError As Boolean, Optional ByVal CurrencyCode As String = "") As DataTable

        Dim strQuery As String
        Dim BlnNewLevel As Boolean
        Dim rsFMaster, rsReportCheck, rsReport, rsCurr As New DataTable
        Dim NewRow As DataRow
        Dim MasterAccount As DataRow
        Dim previous As Decimal

        Dim strFriday_Table As String = ""


        Try
            blnError = False
            If CurrencyCode IsNot Nothing Then CurrencyCode = CurrencyCode.Replace("'", "''")
            ' Layout: two current columns, with Amount1 for non-negative amounts and Amount2 for
            ' negative ones as absolute values. Report type 1 adds Amount11 and Amount21 for the
            ' previous amounts.
            If intRepType = 1 Then
                BlnNewLevel = True
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                   "([Amount11] [money],[Amount21] [money],[Descr] [varchar] (50) ,[Code] [varchar] (10), [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Amount11 numeric(15,2),Amount21 numeric(15,2),Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0 ,ReportCode numeric(15) Default 0 )"
                End If
            ElseIf intRepType = 2 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10), [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"
                End If
            ElseIf intRepType = 3 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                     "([Descr] [varchar] (50) ,[Code] [varchar] (10),[TotalAccounts] [int], [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10),TotalAccounts numeric(15), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"
                End If
            End If
            CreateDummyTableBySQLString(FridayTable, strFriday_Table)
            strQuery = " select * from " & FridayTable
            rsReportCheck = OpenDataTable(strQuery, FridayTable, False)
            rsCurr = OpenDataTable("Select NotRate from Currency where UPPER(Code) = '" & CurrencyCode.ToUpper & "'", "Currency", False)
            If rsCurr.Rows.Count <> 0 Then
                previous = rsCurr.Rows(0)("NotRate")
            End If
            ' Amounts are selected as stored, without being divided by a currency rate.
            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "PreviousAmount  as PreviousAmount ," & _
            "CurrentAmount as CurrentAmount," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal , Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & _
            " Order by reportcode,acno"
            rsFMaster = OpenDataTable(strQuery, "FridayMaster", False)
            If rsFMaster.Rows.Count < 1 Then
                strError = "Record not found, Friday number may be wrong."
            Else
                For Each MasterAccount In rsFMaster.Rows
                    If MasterAccount("RecordType") = 1 Then
                        'assigns data to Reportcode, SL, Acno, Description, code
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        NewRow("Code") = MasterAccount("HeadOfficeCode")
                        ' Total lines print the absolute running totals: details 300, -120 and 50
                        ' give Amount1 350 and amount2 120.
                        If MasterAccount("TotalItem") Then   'checks if it is total item else doesn't
                            If MasterAccount("TotalLevel") <= 9 Then
                                If MasterAccount("TotalLevel") < 9 Then
                                    CrLevelTotals(MasterAccount("TotalLevel") + 1) = CrLevelTotals(MasterAccount("TotalLevel") + 1) + CrLevelTotals(MasterAccount("TotalLevel"))
                                    DrLevelTotals(MasterAccount("TotalLevel") + 1) = DrLevelTotals(MasterAccount("TotalLevel") + 1) + DrLevelTotals(MasterAccount("TotalLevel"))
                                    If BlnNewLevel Then
                                        CrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = CrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + CrLevelTotalsPrevious(MasterAccount("TotalLevel"))
                                        DrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = DrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + DrLevelTotalsPrevious(MasterAccount("TotalLevel"))
                                    End If
                                End If
                                NewRow("Amount1") = Math.Abs(CrLevelTotals(MasterAccount("TotalLevel")))
                                NewRow("amount2") = Math.Abs(DrLevelTotals(MasterAccount("TotalLevel")))
                                If BlnNewLevel Then
                                    NewRow("Amount11") = Math.Abs(CrLevelTotalsPrevious(MasterAccount("TotalLevel")))
                                    NewRow("Amount21") = Math.Abs(DrLevelTotalsPrevious(MasterAccount("TotalLevel")))
                                End If
                                CrLevelTotals(MasterAccount("TotalLevel")) = 0
                                DrLevelTotals(MasterAccount("TotalLevel")) = 0
                                If BlnNewLevel Then
                                    CrLevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                                    DrLevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                                End If
                            End If    'master Totallevel
                            NewRow("Totals") = 1
                        Else  'by default "Total is 0"
                            ' Zero counts as a Cr amount. Dr totals collect the signed negatives
                            ' and are made positive only when printed.
                            If MasterAccount("CurrentAmount") >= 0 Then
                                NewRow("Amount1") = MasterAccount("CurrentAmount")
                                NewRow("amount2") = 0
                                CrLevelTotals(1) = CrLevelTotals(1) + MasterAccount("CurrentAmount")
                            ElseIf MasterAccount("CurrentAmount") < 0 Then
                                NewRow("Amount1") = 0
                                NewRow("amount2") = Math.Abs(MasterAccount("CurrentAmount"))
                                DrLevelTotals(1) = DrLevelTotals(1) + MasterAccount("CurrentAmount")
                            End If
                            ' For report type 1, the previous amount is split into Amount11 and
                            ' Amount21 by the same sign rule and added to the previous Cr or Dr
                            ' totals.
                            If BlnNewLevel Then
                                If MasterAccount("PreviousAmount") >= 0 Then
                                    NewRow("Amount11") = MasterAccount("PreviousAmount")
                                    NewRow("Amount21") = 0
                                    CrLevelTotalsPrevious(1) = CrLevelTotalsPrevious(1) + MasterAccount("PreviousAmount")
                                ElseIf MasterAccount("PreviousAmount") < 0 Then
                                    NewRow("Amount11") = 0
                                    NewRow("Amount21") = Math.Abs(MasterAccount("PreviousAmount"))
                                    DrLevelTotalsPrevious(1) = DrLevelTotalsPrevious(1) + MasterAccount("PreviousAmount")
                                End If
                            End If
                            If intRepType = 3 Then
                                NewRow("totalaccounts") = MasterAccount("CurrentAccountTotal")
                            End If
                            NewRow("Totals") = 0
                        End If

                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                    ElseIf MasterAccount("RecordType") = 5 Then

                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = "PAGEBREAK"
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                        'Level 7 clears Total  
                    ElseIf MasterAccount("RecordType") = 7 Then
                        If MasterAccount("TotalItem") Then
                            If MasterAccount("TotalLevel") < 9 Then
                                CrLevelTotals(MasterAccount("TotalLevel") + 1) = CrLevelTotals(MasterAccount("TotalLevel") + 1) + CrLevelTotals(MasterAccount("TotalLevel"))
                                DrLevelTotals(MasterAccount("TotalLevel") + 1) = DrLevelTotals(MasterAccount("TotalLevel") + 1) + DrLevelTotals(MasterAccount("TotalLevel"))
                                If BlnNewLevel Then
                                    CrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = CrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + CrLevelTotalsPrevious(MasterAccount("TotalLevel"))
                                    DrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = DrLevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + DrLevelTotalsPrevious(MasterAccount("TotalLevel"))
                                End If
                            End If
                        End If
                        ' All four arrays are cleared at the line's level, including the previous
                        ' ones that only report type 1 fills.
                        CrLevelTotals(MasterAccount("TotalLevel")) = 0
                        DrLevelTotals(MasterAccount("TotalLevel")) = 0
                        CrLevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                        DrLevelTotalsPrevious(MasterAccount("TotalLevel")) = 0

                        'Level 9 takes groping text .. RTF 1
                    ElseIf MasterAccount("RecordType") = 9 Then
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        rsReportCheck.Rows.Add(NewRow)
                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select
                    End If


                Next MasterAccount
                ' The rows are read back ordered by report and Acno and returned. The Finally
                ' cleanup runs afterwards.
                strQuery = " select * from " & FridayTable & " order by reportcode,acno "
                rsReport = OpenDataTable(strQuery, FridayTable, True)
                ProcessFriday3 = rsReport
                Exit Function
            End If
ExitProcess2:
            blnError = True
            ProcessFriday3 = Nothing
            Exit Function


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessFriday3", gModuleName, True)
        Finally
            Select Case DBType
                Case 2
                    DeleteDummyTable(FridayTable)
                Case 1
                    cnClose()
            End Select
            rsReportCheck = Nothing
            rsFMaster = Nothing
            rsReport = Nothing
            rsCurr = Nothing
        End Try


    End Function

    'ReportType - 1 All reports
    Public Function ProcessFriday4(ByVal FridayTable As String, ByRef blnError As Boolean, Optional ByVal CurrencyCode As String = "") As DataTable

        Dim strQuery As String
        Dim BlnNewLevel As Boolean
        Dim rsFMaster, rsReportCheck, rsReport, rsCurr As New DataTable
        Dim NewRow As DataRow
        Dim MasterAccount As DataRow
        Dim strFriday_Table As String = ""
        Dim rsFridayParameters As New DataTable
        Dim AmountRoundoff As Double = 0
        Dim Query As String = ""
        Dim previous As Decimal


        Try
            blnError = False
            If CurrencyCode IsNot Nothing Then CurrencyCode = CurrencyCode.Replace("'", "''")
            If intRepType = 1 Then
                BlnNewLevel = True
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                   "([Amount11] [money],[Amount21] [money],[Descr] [varchar] (50) ,[Code] [varchar] (10), [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Amount11 numeric(15,2),Amount21 numeric(15,2),Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0 )"

                End If
            ElseIf intRepType = 2 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10), [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & "(Descr varchar2 (50) ,Code varchar2 (10), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"

                End If
            ElseIf intRepType = 3 Then
                BlnNewLevel = False
                If DBType = 1 Then
                    strFriday_Table = "CREATE TABLE [dbo].[" & FridayTable & "] " & _
                    "([Descr] [varchar] (50) ,[Code] [varchar] (10),[TotalAccounts] [int], [Amount1] [money],[Amount2] [money],[Totals] [Bit],[Acno] [int] DEFAULT (0),[ReportCode] [int] DEFAULT (0))"
                ElseIf DBType = 2 Then
                    strFriday_Table = "CREATE TABLE " & FridayTable & _
                    " (Descr varchar2 (50) ,Code varchar2 (10),TotalAccounts numeric(15), Amount1 numeric(15,2),Amount2 numeric(15,2),Totals char(1),Acno numeric(15) Default 0,ReportCode numeric(15) Default 0)"
                End If
            End If
            ' AmountRoundOff is read from the table, not from the field. If there is no parameter
            ' row, Rows(0) throws and the error is rethrown.
            Query = "Select ReportCode," & _
            "PreviousDate," & _
            "CurrentDate," & _
            "TypeOfReport," & _
            "PrintingFormat,  " & _
            "StatmentFrequency," & _
            "DaysForUpdation," & _
            "AmountRoundOff," & _
            "CreateAsciiFile " & _
            " From Fridayparameters where reportcode=" & intReportCode & ""
            rsFridayParameters = OpenDataTable(Query, TableName, False)
            AmountRoundoff = rsFridayParameters.Rows(0)("AmountRoundOff")

            CreateDummyTableBySQLString(FridayTable, strFriday_Table)
            strQuery = " select * from " & FridayTable
            rsReportCheck = OpenDataTable(strQuery, FridayTable, False)
            rsCurr = OpenDataTable("Select NotRate from Currency where UPPER(Code) = '" & CurrencyCode.ToUpper & "'", "Currency", False)
            If rsCurr.Rows.Count <> 0 Then
                previous = rsCurr.Rows(0)("NotRate")
            End If
            ' Amounts are selected as stored, without being divided by a currency rate.
            strQuery = " Select ReportCode," & _
            "RecordType," & _
            "Acno," & _
            "Description," & _
            "HeadOfficeCode," & _
            "Coloumn," & _
            "  TotalItem," & _
            "TotalLevel," & _
            "AccountNature," & _
            "PreviousAmount as PreviousAmount," & _
            "CurrentAmount as CurrentAmount," & _
            "AmountPercentage," & _
            "  SGlAcno1," & _
            "EGlAcno1," & _
            "SGlAcno2," & _
            "EGlAcno2," & _
            "SGlAcno3," & _
            "EGlAcno3," & _
            "SGlAcno4," & _
            "EGlAcno4," & _
            "  SGlAcno5," & _
            "EGlAcno5," & _
            "SGlAcno6," & _
            "EGlAcno6," & _
            "SGlAcno7," & _
            "EGlAcno7," & _
            "SGlAcno8," & _
            "EGlAcno8," & _
            "  SGlAcno9," & _
            "EGlAcno9," & _
            "SGlAcno10," & _
            "EGlAcno10," & _
            "SGlAcno11," & _
            "EGlAcno11," & _
            "SGlAcno12," & _
            "EGlAcno12," & _
            "  PreviousAccountTotal , CurrentAccountTotal, Indicator " & _
            " From FridayMaster where reportcode=" & intReportCode & _
            " Order by reportcode,acno"
            rsFMaster = OpenDataTable(strQuery, "FridayMaster", False)
            If rsFMaster.Rows.Count < 1 Then
                strError = "Record not found, Friday number may be wrong."
            Else
                For Each MasterAccount In rsFMaster.Rows
                    If MasterAccount("RecordType") = 1 Then
                        'assigns data to Reportcode, SL, Acno, Description, code
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        NewRow("Code") = MasterAccount("HeadOfficeCode")
                        If MasterAccount("TotalItem") Then   'checks if it is total item else doesn't
                            If MasterAccount("TotalLevel") <= 9 Then
                                If MasterAccount("TotalLevel") < 9 Then
                                    LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                    If BlnNewLevel Then
                                        LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                    End If
                                End If
                                ' Amount1 keeps the full figure, and amount2 holds it divided by
                                ' AmountRoundOff and rounded: 1234567 with 1000 gives 1235.
                                ' Math.Round's default rounds halves to even, so 2500 gives 2. A
                                ' zero round-off copies the figure unchanged.
                                NewRow("Amount1") = LevelTotals(MasterAccount("TotalLevel"))
                                If LevelTotals(MasterAccount("TotalLevel")) <> 0 Then
                                    If AmountRoundoff <> 0 Then
                                        NewRow("amount2") = Math.Round(LevelTotals(MasterAccount("TotalLevel")) / AmountRoundoff)
                                    Else
                                        NewRow("amount2") = LevelTotals(MasterAccount("TotalLevel"))
                                    End If
                                Else
                                    NewRow("amount2") = 0
                                End If

                                If BlnNewLevel Then
                                    ' Report type 1 gets the same full and rounded pair for the
                                    ' previous total in Amount11 and Amount21.
                                    NewRow("Amount11") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                    If LevelTotalsPrevious(MasterAccount("TotalLevel")) <> 0 Then
                                        If AmountRoundoff <> 0 Then
                                            NewRow("Amount21") = Math.Round(LevelTotalsPrevious(MasterAccount("TotalLevel")) / AmountRoundoff)
                                        Else
                                            NewRow("Amount21") = LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                        End If
                                    Else
                                        NewRow("Amount21") = 0
                                    End If

                                End If
                                LevelTotals(MasterAccount("TotalLevel")) = 0
                                If BlnNewLevel Then
                                    LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0
                                End If
                            End If    'master Totallevel
                            NewRow("Totals") = 1
                        Else  'by default "Total is 0"
                            NewRow("Amount1") = MasterAccount("CurrentAmount")
                            If MasterAccount("CurrentAmount") <> 0 Then
                                If AmountRoundoff <> 0 Then
                                    NewRow("amount2") = Math.Round(MasterAccount("CurrentAmount") / AmountRoundoff)
                                Else
                                    NewRow("amount2") = MasterAccount("CurrentAmount")
                                End If
                            Else
                                NewRow("amount2") = 0
                            End If
                            ' When PreviousAmount is 0, Amount21 is left unset on the detail row,
                            ' whereas a zero current amount writes 0 to amount2.
                            If BlnNewLevel Then
                                NewRow("Amount11") = MasterAccount("PreviousAmount")
                                If MasterAccount("PreviousAmount") <> 0 Then
                                    If AmountRoundoff <> 0 Then
                                        NewRow("Amount21") = Math.Round(MasterAccount("PreviousAmount") / AmountRoundoff)
                                    Else
                                        NewRow("Amount21") = MasterAccount("PreviousAmount")
                                    End If
                                End If

                            End If
                            ' Level totals collect the unrounded amounts, so each total is rounded
                            ' once from the exact sum rather than from rounded parts.
                            LevelTotals(1) = LevelTotals(1) + MasterAccount("CurrentAmount")
                            If BlnNewLevel Then
                                LevelTotalsPrevious(1) = LevelTotalsPrevious(1) + MasterAccount("PreviousAmount")
                            End If
                            If intRepType = 3 Then
                                NewRow("totalaccounts") = MasterAccount("CurrentAccountTotal")
                            End If
                            NewRow("Totals") = 0
                        End If

                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If UpdateDataTable(rsReportCheck) = False Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                    ElseIf MasterAccount("RecordType") = 5 Then

                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = "PAGEBREAK"
                        rsReportCheck.Rows.Add(NewRow)

                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select

                        'Level 7 clears Total  
                    ElseIf MasterAccount("RecordType") = 7 Then
                        If MasterAccount("TotalItem") Then
                            If MasterAccount("TotalLevel") < 9 Then
                                LevelTotals(MasterAccount("TotalLevel") + 1) = LevelTotals(MasterAccount("TotalLevel") + 1) + LevelTotals(MasterAccount("TotalLevel"))
                                If BlnNewLevel Then
                                    LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) = LevelTotalsPrevious(MasterAccount("TotalLevel") + 1) + LevelTotalsPrevious(MasterAccount("TotalLevel"))
                                End If
                            End If
                        End If
                        LevelTotals(MasterAccount("TotalLevel")) = 0
                        LevelTotalsPrevious(MasterAccount("TotalLevel")) = 0

                        'Level 9 takes groping text .. RTF 1
                    ElseIf MasterAccount("RecordType") = 9 Then
                        NewRow = rsReportCheck.NewRow
                        NewRow("ReportCode") = MasterAccount("ReportCode")
                        NewRow("AcNo") = MasterAccount("AcNo")
                        NewRow("Descr") = MasterAccount("Description")
                        rsReportCheck.Rows.Add(NewRow)
                        Select Case DBType
                            Case 2
                                If Not UpdateDataTable(rsReportCheck) Then
                                    GoTo ExitProcess2
                                End If
                            Case 1
                                If Not UpdateDataTableOpenConn(rsReportCheck) Then GoTo ExitProcess2

                        End Select
                    End If


                Next MasterAccount
                ' The rows are read back in report and Acno order and returned. The Finally block
                ' then removes the work table.
                strQuery = " select * from " & FridayTable & " order by reportcode,acno "
                rsReport = OpenDataTable(strQuery, FridayTable, True)

                ProcessFriday4 = rsReport
                Exit Function
            End If
ExitProcess2:
            blnError = True
            ProcessFriday4 = Nothing
            Exit Function


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessFriday4", gModuleName, True)
        Finally
            Select Case DBType
                Case 2
                    DeleteDummyTable(FridayTable)
                Case 1
                    cnClose()
            End Select
            rsReportCheck = Nothing
            rsFMaster = Nothing
            rsReport = Nothing
            rsFridayParameters = Nothing
            rsCurr = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Runs a CREATE TABLE statement for a work table. DBType 2 first drops any existing table with
    ''' that name; other types run the statement as given.
    ''' </summary>
    Public Sub CreateDummyTableBySQLString(ByRef strTableName As String, ByRef strSQLString As String)

        Try
            If DBType = 2 Then
                DropTableExist(strTableName, True)
                ExecuteQuery(strSQLString, True, 180)
            Else
                ExecuteQuery(strSQLString, False, 180)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateDummyTableBySQLString", gModuleName, True)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Drops the named table through DropTableExist. The ProcessFriday methods call it for DBType 2
    ''' work tables once the report has been read.
    ''' </summary>
    Public Sub DeleteDummyTable(ByRef strTableName As String)

        Try
            DropTableExist(strTableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteDummyTable", gModuleName, True)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Appends a GL balance history to arrBalances and arrDate as '|'-terminated text: six earlier
    ''' balances plus one current figure, each negated and converted to Currencycode. With pDate at
    ''' its default it works as of WorkingDate, otherwise as of pDate. Returns True, including when
    ''' no GL account is found, in which case nothing is appended.
    ''' </summary>
    Public Function getPrintCashBalances(ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByRef arrBalances As Object, ByRef arrDate As Object, ByVal Currencycode As String, Optional ByVal pDate As Date = #12:00:00 AM#) As Boolean
        Dim glAcno As Double
        Dim rsGlacc, rstmp1, rsTmpCurr As New DataTable
        Dim i As Short
        Dim jPrev As Integer
        Dim strcd As String = String.Empty
        Dim NotRate As Double
        Dim strSelect As String

        Try
            ' Quotes are doubled because Currencycode is placed inside SQL string literals below.
            If Currencycode IsNot Nothing Then Currencycode = Currencycode.Replace("'", "''")
            ' The GL account number comes from account type code 1. None, or 0, ends the method
            ' with the strings unchanged.
            strcd = "select glaccountnumber from accounttype where code = 1"
            rsGlacc = OpenDataTable(strcd, TableName, True)
            If rsGlacc.Rows.Count <> 0 Then
                glAcno = rsGlacc.Rows(0)(0)
            Else
                glAcno = 0
            End If
            If glAcno = 0 Then
                getPrintCashBalances = True
                Exit Function
            End If
            'get Cash Balance for the working date
            If IsNothing(pDate) OrElse pDate = #12:00:00 AM# Then
                ' pDate equal to its default #12:00:00 AM# selects this path. Balances rows up to
                ' WorkingDate are read newest first.
                strcd = "select Acno,TrnDate,OpeningBalance,ClosingBalance,Branchcode from Balances where acno=" & glAcno & " and branchcode =" & mBranchCode & " and trndate  <= '" & GetDateStringForSQL(WorkingDate, False) & "'  order by trndate desc"
                rstmp1 = OpenDataTable(strcd, TableName, True)
                ' The conversion factor is the latest rate of the GL account's currency on or
                ' before WorkingDate divided by the target currency's rate. It stays 0 when the
                ' query gives no value.
                If DBType = 2 Then
                    strSelect = " select (select NotRate from (Select NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & _
                        "and UPPER(CH.code) = UPPER(a.currencycode) and CH.Applcableratedate <='" & GetDateStringForSQL(WorkingDate, False) & "' order by CH.Applcableratedate desc) " & _
                        "where rownum < 2) /  (Select NotRate from " & _
                        "(Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & Currencycode & "' and CH.Applcableratedate <='" & GetDateStringForSQL(WorkingDate, False) & "')   where rownum < 2) AS NotRate from Dual "
                Else
                    strSelect = " select NotRate=(Select top 1 NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and CH.code = a.currencycode " & _
                    "and CH.Applcableratedate <='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                    " order by CH.Applcableratedate desc ) / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & Currencycode & "' and CH.Applcableratedate<='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' order by CH.Applcableratedate desc )"
                End If
                rsTmpCurr = OpenDataTable(strSelect, "currencyhistory", True)
                If rsTmpCurr.Rows.Count > 0 AndAlso Not IsDBNull(rsTmpCurr.Rows(0)(0)) Then
                    NotRate = rsTmpCurr.Rows(0)(0)
                End If
                If rstmp1.Rows.Count > 0 Then
                    ' Six slots are filled, newest row first, with jPrev indexing the rows. With
                    ' three rows, the last three slots get zero balances and generated dates.
                    For i = 6 To 1 Step -1
                        If jPrev < rstmp1.Rows.Count Then
                            ' Balances are negated and converted: a closing balance of -5000 with
                            ' factor 1 is stored as 5000.
                            arrBalances = arrBalances & -(rstmp1.Rows(jPrev)("closingbalance") * NotRate) & "|"
                            arrDate = arrDate & rstmp1.Rows(jPrev)("TrnDate") & "|"
                        Else
                            arrBalances = arrBalances & 0 & "|"
                            If i = 1 Then
                                arrDate = arrDate & WorkingDate & "|"
                            Else
                                ' Once the history runs out, the slot for i = 1 gets WorkingDate.
                                ' Other slots get the day before the date at position i - 1 of the
                                ' date string built so far.
                                arrDate = arrDate & DateAdd(DateInterval.Day, -1, CDate(Split(arrDate.ToString, "|")(i - 1))) & "|"
                            End If
                        End If
                        jPrev += 1
                    Next

                Else
                    ' With no history rows, six empty '|' fields are still appended to each
                    ' string, keeping the field count fixed.
                    For i = 6 To 1 Step -1
                        arrBalances = arrBalances & "|"
                        arrDate = arrDate & "|"
                    Next
                End If
            Else
                ' The pDate path reads history up to pDate with the select that dbHelper builds
                ' for Balances.
                strcd = dbHelper.GetSelectQuery("Balances") & " where acno=" & glAcno & " and branchcode =" & mBranchCode & " and trndate  <= '" & pDate.ToString(SQLDATEFORMAT(False)) & "'  order by trndate desc"
                rstmp1 = OpenDataTable(strcd, TableName, True)
                If rstmp1.Rows.Count > 0 Then
                    For i = 6 To 1 Step -1
                        If jPrev < rstmp1.Rows.Count Then
                            arrBalances = arrBalances & -(rstmp1.Rows(jPrev)("closingbalance") * NotRate) & "|"
                            arrDate = arrDate & rstmp1.Rows(jPrev)("TrnDate") & "|"
                        Else
                            arrBalances = arrBalances & 0 & "|"
                            If i = 1 Then
                                arrDate = arrDate & pDate & "|"
                            Else
                                arrDate = arrDate & DateAdd(DateInterval.Day, -1, CDate(Split(arrDate.ToString, "|")(i - 1))) & "|"
                            End If
                        End If
                        jPrev += 1
                    Next

                Else
                    For i = 6 To 1 Step -1
                        arrBalances = arrBalances & "|"
                        arrDate = arrDate & "|"
                    Next
                End If
            End If

            'get Cash Balance for today's date
            If IsNothing(pDate) OrElse pDate = #12:00:00 AM# Then
                ' The current balance comes from glpl clear plus pending balances when mBranchCode
                ' is 9999, and otherwise from that branch's Branchglpl closing balance. It is
                ' converted with current Currency rates and negated, and NULL becomes 0.
                If mBranchCode = 9999 Then
                    strcd = "select ((clearbalance  + pendingclg) * (select notrate from currency c where c.code=a.currencycode)) / (select notrate from currency c where UPPER(c.code)='" & Currencycode.ToUpper & "')  as closingBalance from glpl,accounts a " & _
                " where glpl.acno = " & glAcno & " and glpl.acno=a.acno"
                Else
                    strcd = "select ((closingbalance) * (select notrate from currency c where c.code=a.currencycode)) / (select notrate from currency c where UPPER(c.code)='" & Currencycode.ToUpper & "') as closingBalance from Branchglpl,accounts a " & _
                " where Branchglpl.acno = " & glAcno & " and Branchglpl.BranchCode = " & mBranchCode & " and Branchglpl.acno=a.acno"
                End If
                rsGlacc = OpenDataTable(strcd, TableName, True)
                If rsGlacc.Rows.Count <> 0 Then

                    arrBalances = arrBalances & If(IsDBNull(rsGlacc.Rows(0)(0)), 0, -rsGlacc.Rows(0)(0)) & "|"
                    arrDate = arrDate & WorkingDate & "|"
                Else
                    ' With no current-balance row nothing is appended, so the strings hold only
                    ' the six history fields.
                    glAcno = 0
                End If
            Else
                Dim strBranch, strGl As String
                If mBranchCode <> 9999 Then
                    strBranch = "branchglpl"
                    strGl = "closingbalance"
                Else
                    strGl = "clearbalance"
                    strBranch = "glpl"
                End If
                strcd = "select ((closingbalance) * (select notrate from currency c where c.code=a.currencycode)) / (select notrate from currency c where UPPER(c.code)='" & Currencycode.ToUpper & "') as closingBalance from Branchglpl,accounts a " & _
                " where Branchglpl.acno = " & glAcno & " and Branchglpl.BranchCode = " & mBranchCode & " and Branchglpl.acno=a.acno"
                ' As of pDate, the figure is the closing balance on pDate. If there is none, it is
                ' the opening balance of the next later Balances row, and failing that the
                ' branch's current Branchglpl closing balance. Each is converted with rates in
                ' force on pDate.
                If DBType = 2 Then
                    strcd = "select " & _
                    "NVL((select closingbalance from balances where acno=" & glAcno & " and branchcode=" & mBranchCode & _
                    "  and trndate='" & GetDateStringForSQL(pDate, False) & "') *  (select * from (Select NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and UPPER(CH.code)=UPPER(a.currencycode) " & _
                    "and CH.Applcableratedate <='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc ) Where rownum < 2) / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & Currencycode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc) where rownum < 2)   " & _
                    ", " & _
                    " NVL((select * from (select openingbalance from balances where acno=" & glAcno & " and branchcode=" & mBranchCode & " and trndate>'" & GetDateStringForSQL(pDate, False) & "' order by trndate) where rownum < 2) " & _
                    " *  (select * from (Select NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and UPPER(CH.code)=UPPER(a.currencycode) " & _
                    "and CH.Applcableratedate <='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc ) where rownum < 2)" & _
                    " / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & Currencycode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc) where rownum < 2) " & _
                    " , " & _
                    " (select closingbalance from branchglpl where acno=" & glAcno & " and branchcode=" & mBranchCode & ") " & _
                    " *  (select * from (Select NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and UPPER(CH.code)=UPPER(a.currencycode) " & _
                    "and CH.Applcableratedate <='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc ) where rownum < 2) / (select * from (Select NotRate from currencyhistory CH where UPPER(CH.code) = '" & Currencycode.ToUpper & "' and CH.Applcableratedate<='" & GetDateStringForSQL(pDate, False) & "' order by CH.Applcableratedate desc) where rownum < 2)  ))" & _
                    " AS closingBalance from Dual"

                Else
                    strcd = "select " & _
                    "closingBalance=isnull((select closingbalance from balances where acno=" & glAcno & " and branchcode=" & mBranchCode & _
                    "  and trndate='" & pDate.ToString(SQLDATEFORMAT(False)) & "') *  (Select top 1 NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and CH.code = a.currencycode " & _
                    "and CH.Applcableratedate <='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc ) / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & Currencycode & "' and CH.Applcableratedate<='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc)   " & _
                    ", " & _
                    " isnull((select top 1 openingbalance from balances where acno=" & glAcno & " and branchcode=" & mBranchCode & " and trndate>'" & pDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate) * " & _
                    " (Select top 1 NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and CH.code = a.currencycode " & _
                    "and CH.Applcableratedate <='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc ) / (Select top 1 NotRate from currencyhistory CH where CH.code = '" & Currencycode & "' and CH.Applcableratedate<='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc)  " & _
                     ", " & _
                    " (select closingbalance from branchglpl where acno=" & glAcno & " and branchcode=" & mBranchCode & ")  * " & _
                    " (Select top 1 NotRate from currencyhistory CH,accounts a where a.acno=" & glAcno & " and CH.code = a.currencycode " & _
                    "and CH.Applcableratedate <='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc ) /(Select top 1 NotRate from currencyhistory CH where CH.code = '" & Currencycode & "' and CH.Applcableratedate<='" & pDate.ToString("dd/MMM/yyyy") & "' order by CH.Applcableratedate desc) " & _
                     " )" & _
                    ")"
                End If
                rsGlacc = OpenDataTable(strcd, TableName, True)
                If rsGlacc.Rows.Count <> 0 Then
                    ' A NULL result appends 0. Otherwise the negated value is appended, followed
                    ' by the '|' terminator and pDate.
                    If IsDBNull(rsGlacc.Rows(0)(0)) Then
                        arrBalances = arrBalances & 0
                    Else
                        arrBalances = arrBalances & -rsGlacc.Rows(0)(0)
                    End If
                    arrBalances = arrBalances & "|"
                    arrDate = arrDate & pDate & "|"
                Else
                    glAcno = 0
                End If
            End If
            getPrintCashBalances = True
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getPrintCashBalances", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns up to ten RecordType 0 lines of the given report in Acno order, joined by GetStrings
    ''' with '^' and '|' as its two separator arguments.
    ''' </summary>
    Public Function PrintHeading(ByVal intFridayNo As Short) As String
        Dim rsFmaster As New DataTable
        Dim strheading As String
        Dim strQuery As String
        Try

            ' DBType 2 limits the rows with rownum < 11 around an ordered subquery, so the
            ' ordering is applied before the cut. Other types use top 10.
            If DBType = 2 Then
                strQuery = "select * from (" & dbHelper.GetSelectQuery("FridayMaster") & " where RecordType = 0 and ReportCode = " & intFridayNo & _
                " order by acno) where rownum < 11"
            Else

                strQuery = "Select top 10 " & dbHelper.GetFieldNames("FridayMaster") & " from FridayMaster where RecordType = 0 and ReportCode = " & intFridayNo & _
                " order by acno"
            End If
            rsFmaster = OpenDataTable(strQuery, TableName, True)
            strheading = GetStrings(rsFmaster, "^", "|")
            PrintHeading = strheading
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintHeading", gModuleName, True)
        Finally
            rsFmaster = Nothing
        End Try
    End Function

End Class
