' Keeps the settings and mapping rows of a report, identified by a numeric report code, in
' properties, and moves them between callers and CBSData.dFriday. A caller sets the key properties
' and then calls one method. getFdayParameterData loads the report's dates, type, format,
' frequency, day updation, rounding and ASCII flag into the fields, and getFdayParaInsertUpdate
' writes that same set back. GetFDayMapingInsertUpdate and GetFDayMapingDelete save or remove a
' mapping row keyed by ReportCode and Acno; the save also sends twelve start/end account-number
' pairs. The other methods pass the data layer's count check, maximum account number, list, report
' table, cash balances or heading back to the caller. State between calls lives only in this
' object's private fields, so values set or loaded by one call are what later calls send.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business wrapper over CBSData.dFriday. Each method creates a fresh dFriday, copies the fields
''' that call needs, and calls the data-layer method of the same name. On failure it copies the data
''' layer's strErr. Exceptions are rethrown through LANVOVEXError, tagged with the procedure name and
''' g_modName.
''' </summary>
Public Class bFriday
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError to identify this class in wrapped errors. Keep it in step with the
    ''' namespace and class name if either is renamed.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFriday"

    ''' <summary>
    ''' Within the methods, only failure paths write this, except GetFridayReport and PrintHeading,
    ''' which copy the data layer's strErr after every call. After a successful Boolean call it can
    ''' still hold a message from an earlier failure, so read it only when a method has just
    ''' returned False.
    ''' </summary>
    Private strError As String
    Public Property strErr() As String
        Get
            strErr = strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property


    ''' <summary>
    ''' Sent as the data layer's ReportCode by getFdayParameterData, getFdayParaInsertUpdate,
    ''' getFdayMasterMaxAcNo, getFdayMasterList and both mapping methods. getFdayMasterCntAcNo,
    ''' GetFridayReport and PrintHeading take their report number as an argument instead, so setting
    ''' this property has no effect on them.
    ''' </summary>
    Private intReportCode As System.Int16
    Public Property ReportCode() As System.Int16
        Get
            ReportCode = intReportCode
        End Get
        Set(ByVal Value As System.Int16)
            intReportCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so it holds whatever dFriday.PreviousDt returns without conversion. Only
    ''' getFdayParameterData fills it and only getFdayParaInsertUpdate sends it, so it is Nothing
    ''' until loaded or set.
    ''' </summary>
    Private varPrevDate As Object
    Public Property PreviousDt() As Object
        Get
            PreviousDt = varPrevDate
        End Get
        Set(ByVal Value As Object)
            varPrevDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Also Object. Besides the two parameter methods, GetFridayReport sends it as the data layer's
    ''' CurrentDt, so a report run uses the date last loaded or set here for that property, not its
    ''' WorkingDate argument.
    ''' </summary>
    Private varCurDate As Object
    Public Property CurrentDt() As Object
        Get
            CurrentDt = varCurDate
        End Get
        Set(ByVal Value As Object)
            varCurDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded and saved as it stands by the parameter methods and sent to GetFridayReport. Only
    ''' GetFDayMapingInsertUpdate rewrites a value of 8 to 9 before sending.
    ''' </summary>
    Private intRepType As System.Int16
    Public Property ReportType() As System.Int16
        Get
            ReportType = intRepType
        End Get
        Set(ByVal Value As System.Int16)
            intRepType = Value
        End Set
    End Property

    ''' <summary>
    ''' PrintFormat and DayUpdation are sent to GetFridayReport as well as saved. StatementFreq,
    ''' AmountRound and ASCIIField travel only through the two parameter methods.
    ''' </summary>
    Private intPrintFormat As System.Int16
    Public Property PrintFormat() As System.Int16
        Get
            PrintFormat = intPrintFormat
        End Get
        Set(ByVal Value As System.Int16)
            intPrintFormat = Value
        End Set
    End Property

    Private intStatementFreq As System.Int16
    Public Property StatementFreq() As System.Int16
        Get
            StatementFreq = intStatementFreq
        End Get
        Set(ByVal Value As System.Int16)
            intStatementFreq = Value
        End Set
    End Property

    Private intDayUpdation As System.Int16
    Public Property DayUpdation() As System.Int16
        Get
            DayUpdation = intDayUpdation
        End Get
        Set(ByVal Value As System.Int16)
            intDayUpdation = Value
        End Set
    End Property

    Private curAmountRound As System.Decimal
    Public Property AmountRound() As System.Decimal
        Get
            AmountRound = curAmountRound
        End Get
        Set(ByVal Value As System.Decimal)
            curAmountRound = Value
        End Set
    End Property

    Private blnAsciiField As Boolean
    Public Property ASCIIField() As Boolean
        Get
            ASCIIField = blnAsciiField
        End Get
        Set(ByVal Value As Boolean)
            blnAsciiField = Value
        End Set
    End Property


    ''' <summary>
    ''' Int16, while the range fields below are Double. Together with ReportCode it is the whole key
    ''' that GetFDayMapingDelete sends, so set both before deleting.
    ''' </summary>
    Private intAcno As System.Int16
    Public Property Acno() As System.Int16
        Get
            Acno = intAcno
        End Get
        Set(ByVal Value As System.Int16)
            intAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed of leading and trailing spaces when the mapping row is saved, e.g. "  Cash  " is
    ''' sent as "Cash". HeadOfficeCode is sent untrimmed.
    ''' </summary>
    Private strDescription As String
    Public Property Description() As String
        Get
            Description = strDescription
        End Get
        Set(ByVal Value As String)
            strDescription = Value
        End Set
    End Property

    Private strHeadOfficeCode As String
    Public Property HeadOfficeCode() As String
        Get
            HeadOfficeCode = strHeadOfficeCode
        End Get
        Set(ByVal Value As String)
            strHeadOfficeCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Coloumn, TotalItem, TotalLevel and AccountNature are sent only by GetFDayMapingInsertUpdate.
    ''' Each is wrapped in CShort(Val(...)), which returns the same Int16 it was given.
    ''' </summary>
    Private intColoumn As System.Int16
    Public Property Coloumn() As System.Int16
        Get
            Coloumn = intColoumn
        End Get
        Set(ByVal Value As System.Int16)
            intColoumn = Value
        End Set
    End Property

    Private intTotalItem As System.Int16
    Public Property TotalItem() As System.Int16
        Get
            TotalItem = intTotalItem
        End Get
        Set(ByVal Value As System.Int16)
            intTotalItem = Value
        End Set
    End Property

    Private intTotalLevel As System.Int16
    Public Property TotalLevel() As System.Int16
        Get
            TotalLevel = intTotalLevel
        End Get
        Set(ByVal Value As System.Int16)
            intTotalLevel = Value
        End Set
    End Property

    Private intAccountNature As System.Int16
    Public Property AccountNature() As System.Int16
        Get
            AccountNature = intAccountNature
        End Get
        Set(ByVal Value As System.Int16)
            intAccountNature = Value
        End Set
    End Property

    ''' <summary>
    ''' The three mapping amounts pass through Val on the way to the data layer, which turns each
    ''' Decimal into a Double. The conversion to the data-layer property types is implicit under
    ''' Option Strict Off.
    ''' </summary>
    Private curCurrentAmount As System.Decimal
    Private curPreviousAmount As System.Decimal
    Private curAmountPercentage As System.Decimal

    Public Property PreviousAmount() As System.Decimal
        Get
            PreviousAmount = curPreviousAmount
        End Get
        Set(ByVal Value As System.Decimal)
            curPreviousAmount = Value
        End Set
    End Property

    Public Property CurrentAmount() As System.Decimal
        Get
            CurrentAmount = curCurrentAmount
        End Get
        Set(ByVal Value As System.Decimal)
            curCurrentAmount = Value
        End Set
    End Property

    Public Property AmountPercentage() As System.Decimal
        Get
            AmountPercentage = curAmountPercentage
        End Get
        Set(ByVal Value As System.Decimal)
            curAmountPercentage = Value
        End Set
    End Property

    ''' <summary>
    ''' First of twelve start/end account-number pairs. GetFDayMapingInsertUpdate sends all
    ''' twenty-four values on every save, so pairs never set go as 0. On a reused instance, pairs
    ''' left from an earlier row are sent again unless the caller resets them.
    ''' </summary>
    Private dblStAcNo1 As System.Double
    Public Property StAcNo1() As System.Double
        Get
            StAcNo1 = dblStAcNo1
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo1 = Value
        End Set
    End Property

    Private dblEnAcNo1 As System.Double
    Public Property EnAcNo1() As System.Double
        Get
            EnAcNo1 = dblEnAcNo1
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo1 = Value
        End Set
    End Property

    Private dblStAcNo2 As System.Double
    Public Property StAcNo2() As System.Double
        Get
            StAcNo2 = dblStAcNo2
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo2 = Value
        End Set
    End Property

    Private dblEnAcNo2 As System.Double
    Public Property EnAcNo2() As System.Double
        Get
            EnAcNo2 = dblEnAcNo2
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo2 = Value
        End Set
    End Property

    Private dblStAcNo3 As System.Double
    Public Property StAcNo3() As System.Double
        Get
            StAcNo3 = dblStAcNo3
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo3 = Value
        End Set
    End Property

    Private dblEnAcNo3 As System.Double
    Public Property EnAcNo3() As System.Double
        Get
            EnAcNo3 = dblEnAcNo3
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo3 = Value
        End Set
    End Property

    Private dblStAcNo4 As System.Double
    Public Property StAcNo4() As System.Double
        Get
            StAcNo4 = dblStAcNo4
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo4 = Value
        End Set
    End Property

    Private dblEnAcNo4 As System.Double
    Public Property EnAcNo4() As System.Double
        Get
            EnAcNo4 = dblEnAcNo4
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo4 = Value
        End Set
    End Property


    Private dblStAcNo5 As System.Double
    Public Property StAcNo5() As System.Double
        Get
            StAcNo5 = dblStAcNo5
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo5 = Value
        End Set
    End Property

    Private dblEnAcNo5 As System.Double
    Public Property EnAcNo5() As System.Double
        Get
            EnAcNo5 = dblEnAcNo5
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo5 = Value
        End Set
    End Property

    Private dblStAcNo6 As System.Double
    Public Property StAcNo6() As System.Double
        Get
            StAcNo6 = dblStAcNo6
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo6 = Value
        End Set
    End Property

    Private dblEnAcNo6 As System.Double
    Public Property EnAcNo6() As System.Double
        Get
            EnAcNo6 = dblEnAcNo6
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo6 = Value
        End Set
    End Property
    Private dblStAcNo7 As System.Double
    Public Property StAcNo7() As System.Double
        Get
            StAcNo7 = dblStAcNo7
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo7 = Value
        End Set
    End Property

    Private dblEnAcNo7 As System.Double
    Public Property EnAcNo7() As System.Double
        Get
            EnAcNo7 = dblEnAcNo7
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo7 = Value
        End Set
    End Property

    Private dblStAcNo8 As System.Double
    Public Property StAcNo8() As System.Double
        Get
            StAcNo8 = dblStAcNo8
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo8 = Value
        End Set
    End Property

    Private dblEnAcNo8 As System.Double
    Public Property EnAcNo8() As System.Double
        Get
            EnAcNo8 = dblEnAcNo8
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo8 = Value
        End Set
    End Property

    Private dblStAcNo9 As System.Double
    Public Property StAcNo9() As System.Double
        Get
            StAcNo9 = dblStAcNo9
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo9 = Value
        End Set
    End Property

    Private dblEnAcNo9 As System.Double
    Public Property EnAcNo9() As System.Double
        Get
            EnAcNo9 = dblEnAcNo9
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo9 = Value
        End Set
    End Property

    Private dblStAcNo10 As System.Double
    Public Property StAcNo10() As System.Double
        Get
            StAcNo10 = dblStAcNo10
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo10 = Value
        End Set
    End Property

    Private dblEnAcNo10 As System.Double
    Public Property EnAcNo10() As System.Double
        Get
            EnAcNo10 = dblEnAcNo10
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo10 = Value
        End Set
    End Property
    Private dblStAcNo12 As System.Double
    Public Property StAcNo12() As System.Double
        Get
            StAcNo12 = dblStAcNo12
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo12 = Value
        End Set
    End Property

    Private dblEnAcNo12 As System.Double
    Public Property EnAcNo12() As System.Double
        Get
            EnAcNo12 = dblEnAcNo12
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo12 = Value
        End Set
    End Property

    Private dblStAcNo11 As System.Double
    Public Property StAcNo11()  As System.Double
        Get
            StAcNo11 = dblStAcNo11
        End Get
        Set(ByVal Value As System.Double)
            dblStAcNo11 = Value
        End Set
    End Property

    Private dblEnAcNo11 As System.Double
    Public Property EnAcNo11()  As System.Double
        Get
            EnAcNo11 = dblEnAcNo11
        End Get
        Set(ByVal Value As System.Double)
            dblEnAcNo11 = Value
        End Set
    End Property

    Private intPreviousAccountTotal As System.Int16
    Public Property PreviousAccountTotal() As System.Int16
        Get
            PreviousAccountTotal = intPreviousAccountTotal
        End Get
        Set(ByVal Value As System.Int16)
            intPreviousAccountTotal = value
        End Set
    End Property

    Private intCurrentAccountTotal As System.Int16
    Public Property CurrentAccountTotal() As System.Int16
        Get
            CurrentAccountTotal = intCurrentAccountTotal
        End Get
        Set(ByVal Value As System.Int16)
            intCurrentAccountTotal = value
        End Set
    End Property

    ''' <summary>
    ''' Sent by GetFDayMapingInsertUpdate as it stands, without the Val or CShort wrapping used on
    ''' the other numeric mapping fields.
    ''' </summary>
    Private mvarIndicator As System.Int16
    Public Property Indicator() As System.Int16
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As System.Int16)
            mvarIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' Needs ReportCode set first. On success it overwrites the eight parameter fields from the
    ''' data layer and returns True. On failure it leaves the old field values in place, copies
    ''' strErr and returns False.
    ''' </summary>
    Public Function getFdayParameterData() As Boolean

        Const PROC_NAME As String = "getFdayParameterData"

        Dim dbFriday As New CBSData.dFriday()

        Try
            dbFriday = New CBSData.dFriday
            ' Val turns the Int16 into a Double and CShort turns it back, so the key is unchanged,
            ' e.g. 5 goes out as 5.
            dbFriday.ReportCode = CShort(Val(intReportCode))

            If dbFriday.getFdayParameterData() = True Then
                varPrevDate = dbFriday.PreviousDt
                varCurDate = dbFriday.CurrentDt
                intRepType = dbFriday.ReportType
                intPrintFormat = dbFriday.PrintFormat
                intStatementFreq = dbFriday.StatementFreq
                intDayUpdation = dbFriday.DayUpdation
                curAmountRound = dbFriday.AmountRound
                blnAsciiField = dbFriday.ASCIIField
            Else
                strError = dbFriday.strErr
                ' The label sits inside the same Try, so this jump skips the True assignment and
                ' ends the function with False without leaving exception handling.
                GoTo ERR_Renamed
            End If

            getFdayParameterData = True
            Exit Function
ERR_Renamed:
            dbFriday = Nothing
            getFdayParameterData = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sends all nine parameter fields together with intInsert, whose meaning is settled by
    ''' dFriday. Any field not loaded by getFdayParameterData or set by the caller goes out as its
    ''' default (Nothing, 0 or False), so load or set the full set before saving.
    ''' </summary>
    Public Function getFdayParaInsertUpdate(ByVal intInsert As Int16) As Boolean

        Const PROC_NAME As String = "getFdayParaInsertUpdate"

        Dim dbFriday As New CBSData.dFriday()

        Try
            dbFriday = New CBSData.dFriday
            With dbFriday
                .ReportCode = intReportCode
                .PreviousDt = varPrevDate
                .CurrentDt = varCurDate
                .ReportType = intRepType
                .PrintFormat = intPrintFormat
                .StatementFreq = intStatementFreq
                .DayUpdation = intDayUpdation
                .AmountRound = curAmountRound
                .ASCIIField = blnAsciiField
            End With

            ' When the data layer reports failure, the function copies strErr and runs to its end
            ' without assigning a result, so it returns the Boolean default False.
            If dbFriday.getFdayParaInsertUpdate(intInsert) = False Then
                strError = dbFriday.strErr
            Else
                getFdayParaInsertUpdate = True
                Exit Function
            End If
            dbFriday = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Double for the current ReportCode as it is. No strErr is copied, so
    ''' a failure reaches the caller only as an exception or as whatever value the data layer
    ''' returns.
    ''' </summary>
    Public Function getFdayMasterMaxAcNo() As Double

        Const PROC_NAME As String = "getFdayMasterMaxAcNo"

        Dim dbFriday As New CBSData.dFriday()

        Try
            dbFriday = New CBSData.dFriday
            dbFriday.ReportCode = intReportCode
            getFdayMasterMaxAcNo = dbFriday.getFdayMasterMaxAcNo()
            dbFriday = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    
    ''' <summary>
    ''' strCond goes to the data layer unchanged, as "" when omitted. ReportCode is set from the
    ''' field, and the DataTable comes back exactly as the data layer built it.
    ''' </summary>
    Public Function getFdayMasterList(Optional ByVal strCond As String = "") As DataTable

        Const PROC_NAME As String = "getFdayMasterList"

        Dim dbFriday As New CBSData.dFriday()
        Try
            dbFriday = New CBSData.dFriday()
            dbFriday.ReportCode = intReportCode
            getFdayMasterList = dbFriday.getFdayMasterList(strCond)
            getFdayMasterList = getFdayMasterList
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Takes the report code and account number as arguments and ignores this object's fields, so
    ''' it can be called without setting ReportCode. True is passed through; on False the data
    ''' layer's strErr is copied.
    ''' </summary>
    Public Function getFdayMasterCntAcNo(ByVal intRepCode As Int16, ByVal dblAcNo As Double) As Boolean

        Const PROC_NAME As String = "getFdayMasterCntAcNo"

        Dim dbFriday As New CBSData.dFriday()

        Try
            dbFriday = New CBSData.dFriday
            If dbFriday.getFdayMasterCntAcNo(intRepCode, dblAcNo) = False Then
                strError = dbFriday.strErr
            Else
                getFdayMasterCntAcNo = True
                Exit Function
            End If
            dbFriday = Nothing
            getFdayMasterCntAcNo = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves one mapping row built from the fields, with intInsert passed through unchanged. As in
    ''' getFdayParaInsertUpdate, a failed call copies strErr and falls to the end, returning False.
    ''' </summary>
    Public Function GetFDayMapingInsertUpdate(ByVal intInsert As Int16) As Boolean

        Const PROC_NAME As String = "GetFDayMapingInsertUpdate"

        Dim dbFriday As New CBSData.dFriday()
        Dim strExecQuery As String = ""
        Try
            dbFriday = New CBSData.dFriday()

            With dbFriday
                .ReportCode = CShort(Val(intReportCode))
                ' Report type 8 is sent as 9 and every other value is sent unchanged, e.g. 3 stays
                ' 3. IIf returns Object, and assigning it to the property relies on Option Strict
                ' Off.
                .ReportType = IIf(intRepType = 8, 9, intRepType)
                .AcNo = CShort(Val(intAcno))
                ' Trim also turns a Description that was never set (Nothing) into an empty string.
                .Description = Trim(strDescription)
                .HeadOfficeCode = strHeadOfficeCode
                .Coloumn = CShort(Val(intColoumn))
                .TotalItem = CShort(Val(intTotalItem))
                .TotalLevel = CShort(Val(intTotalLevel))
                .AccountNature = CShort(Val(intAccountNature))
                .PreviousAmount = Val(curPreviousAmount)
                .CurrentAmount = Val(curCurrentAmount)
                .AmountPercentage = Val(curAmountPercentage)
                ' Val on a Double returns the same Double, so each account number is sent
                ' unchanged, e.g. 1001 goes out as 1001.
                .StAcNo1 = Val(dblStAcNo1)
                .EnAcNo1 = Val(dblEnAcNo1)
                .StAcNo2 = Val(dblStAcNo2)
                .EnAcNo2 = Val(dblEnAcNo2)
                .StAcNo3 = Val(dblStAcNo3)
                .EnAcNo3 = Val(dblEnAcNo3)
                .StAcNo4 = Val(dblStAcNo4)
                .EnAcNo4 = Val(dblEnAcNo4)
                .StAcNo5 = Val(dblStAcNo5)
                .EnAcNo5 = Val(dblEnAcNo5)
                .StAcNo6 = Val(dblStAcNo6)
                .EnAcNo6 = Val(dblEnAcNo6)
                .StAcNo7 = Val(dblStAcNo7)
                .EnAcNo7 = Val(dblEnAcNo7)
                .StAcNo8 = Val(dblStAcNo8)
                .EnAcNo8 = Val(dblEnAcNo8)
                .StAcNo9 = Val(dblStAcNo9)
                .EnAcNo9 = Val(dblEnAcNo9)
                .StAcNo10 = Val(dblStAcNo10)
                .EnAcNo10 = Val(dblEnAcNo10)
                .StAcNo11 = Val(dblStAcNo11)
                .EnAcNo11 = Val(dblEnAcNo11)
                .StAcNo12 = Val(dblStAcNo12)
                .EnAcNo12 = Val(dblEnAcNo12)
                .Indicator = mvarIndicator
            End With

            If dbFriday.GetFDayMapingInsertUpdate(intInsert) = False Then
                strError = dbFriday.strErr
            Else
                GetFDayMapingInsertUpdate = True
                Exit Function
            End If

            dbFriday = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by ReportCode and Acno alone; none of the other mapping fields are sent.
    ''' </summary>
    Public Function GetFDayMapingDelete() As Boolean

        Const PROC_NAME As String = "GetFDayMapingDelete"

        Dim dbFriday As New CBSData.dFriday()
        Dim strExecQuery As String = ""

        Try
            dbFriday = New CBSData.dFriday()

            With dbFriday
                .ReportCode = CShort(Val(intReportCode))
                .AcNo = CShort(Val(intAcno))
            End With

            If dbFriday.GetFDayMapingDelete() = False Then
                strError = dbFriday.strErr
                ' The label is at the end of the Try, so failure skips the True assignment. The
                ' function then returns the Boolean default False, with strErr holding the
                ' message.
                GoTo ERR_Renamed
            End If

            GetFDayMapingDelete = True

            Exit Function
ERR_Renamed:

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ' Code for cash balance starts here
    Public Function GetFridayReport _
(ByVal intRepNo As Int16, _
    ByVal intCashBal As Int16, _
    ByVal intASCII As Int16, _
    ByVal intDelimeter As Int16, _
    ByVal WorkingDate As Object, _
    ByVal mbranchcode As Integer, _
    ByVal MyFile As String, _
    ByVal intYesNo As Int16, ByVal FridayTable As String, Optional ByVal CurrencyCode As String = "", Optional ByVal pRptDate As String = "") As DataTable

        ' Runs a report for intRepNo. The number is set as the data layer's ReportCode and also
        ' passed as the first argument. CurrentDt, ReportType, PrintFormat and DayUpdation come
        ' from this object's fields, so they carry whatever getFdayParameterData or the setters
        ' last stored.
        Const PROC_NAME As String = "GetFridayReport"


        Dim dbFriday As New CBSData.dFriday
        Dim strExecQuery As String = ""
        Try
            dbFriday = New CBSData.dFriday

            dbFriday.ReportCode = intRepNo
            dbFriday.CurrentDt = varCurDate
            dbFriday.ReportType = intRepType
            dbFriday.PrintFormat = intPrintFormat
            dbFriday.DayUpdation = intDayUpdation

            ' Every argument is passed on in order, including the optional CurrencyCode and
            ' pRptDate (both "" when omitted). The returned DataTable goes back to the caller as
            ' it is.
            GetFridayReport = dbFriday.GetFridayReport(intRepNo, intCashBal, intASCII, intDelimeter, WorkingDate, mbranchcode, MyFile, intYesNo, FridayTable, CurrencyCode, pRptDate)

            ' Copied on success and failure alike, so after this call strErr reflects only the
            ' data layer's message from this run.
            strError = dbFriday.strErr

            dbFriday = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Uses no fields of this object. arrBalances and arrDate are ByRef, so values assigned to them
    ''' during the call reach the caller.
    ''' </summary>
    Public Function getPrintCashBalances(ByVal WorkingDate As Object, ByVal mbranchcode As Integer, ByRef arrBalances As Object, ByRef arrDate As Object, ByVal Currencycode As String, Optional ByVal pDate As Date = #12:00:00 AM#) As Boolean

        Const PROC_NAME As String = "getPrintCashBalances"
        Dim dbFriday As New CBSData.dFriday
        Try
            dbFriday = New CBSData.dFriday
            ' CDate throws if WorkingDate cannot be converted to a date. That exception is caught
            ' below and rethrown through LANVOVEXError. The default pDate of #12:00:00 AM# is the Date
            ' type's default value and is passed on unchanged.
            If dbFriday.getPrintCashBalances(CDate(WorkingDate), mbranchcode, arrBalances, arrDate, Currencycode, pDate) = False Then
                ' On this failure path strErr is copied from the data layer, so callers get False
                ' with its message.
                strError = dbFriday.strErr
                GoTo ERR_Renamed
            Else
                getPrintCashBalances = True
                Exit Function
            End If

            dbFriday = Nothing
            getPrintCashBalances = False

' Reached only from the failure branch; control leaves the Try here without assigning a result.
ERR_Renamed:

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the heading text the data layer builds for intFridayNo and uses no fields of this
    ''' object. strErr is overwritten from the data layer after every call, successful or not.
    ''' </summary>
    Public Function PrintHeading(ByVal intFridayNo As Int16) As String

        Const PROC_NAME As String = "PrintHeading"
        Dim dbFriday As New CBSData.dFriday

        Try
            dbFriday = New CBSData.dFriday
            PrintHeading = dbFriday.PrintHeading(intFridayNo)
            strError = dbFriday.strErr
            dbFriday = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try

    End Function
End Class
