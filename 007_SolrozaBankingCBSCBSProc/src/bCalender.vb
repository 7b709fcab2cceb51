' Keeps a branch holiday calendar. It loads one calendar row into four properties, writes them
' back through CBSData.dCalender, and records change history for what it saves. GetRecord and
' GetRecordByHolidayDate replace the shared rsMain table and copy row 0 into the properties
' through FillProperties. InsertUpdateRecord turns the properties back into row 0 through FillRs
' before saving. The bulk methods MarkHolidays, MarkWeeklyOff and MarkWeeklyOffInMutlipleBranchs
' set the properties for each branch and date and call InsertUpdateRecord in a loop, so every
' saved row passes through the same rsMain and property state. Operator, node and branch values
' for each history entry come from the public Corrected* fields, which the caller sets beforehand.
Option Strict Off
Option Explicit On

Public Class bCalender
	Inherits BusinessCommon
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' bCalender - Business Object
    ' Class Module to provide GetRecord, InsertUpdateRecord
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' All Variables and Property get/set procedure based temp. variables are declared here
    '

	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCalender"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property get/set procedure based temp. variables
    ' All properties are to be stored in database

    Private mvarBranchCode As Integer 'local copy
    Private mvarHolidayCode As Short 'local copy
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value, which FillProperties stores when the column
    ''' is null and FillRs writes back unchanged.
    ''' </summary>
    Private mvarHolidayDate As Object 'local copy
    Private mvarHolidayType As Short 'local copy

    ' Other module based variables

	Public ErrorStr As String
	''' <summary>
	''' RecordChanges and MarkWeeklyOffInMutlipleBranchs overwrite this with a fresh
	''' ChangeHistoryBatchID number.
	''' </summary>
	Public iBatchID As Integer 'To hold the correction batch no.
	Public LastCorrectionOpr As Integer 'Holds iBatchID of the last correct batch
	''' <summary>
	''' Set to True by RecordChanges whenever a compared field differs; nothing in this class resets
	''' it to False.
	''' </summary>
	Private bDataChanged As Boolean
	''' <summary>
	''' CorrectedOpr is passed twice and CorrectedNode once to every change-history call made here.
	''' </summary>
	Public CorrectedOpr As Integer
	Public CorrectedNode As Integer
	''' <summary>
	''' Branch under which change history is filed and whose working date RecordChanges fetches;
	''' before writing insert or weekly history, a value of 0 is replaced by 9999.
	''' </summary>
	Public CorrectedBranchCode As Integer
	Public AddEdit As Enums.EnumClass.AcAddEditEnum

    ' Recordset based on this table
    Private rsMain As DataTable

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' PROPERTY PROCEDURES
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property HolidayCode() As Short
        Get
            HolidayCode = mvarHolidayCode
        End Get
        Set(ByVal value As Short)
            mvarHolidayCode = value
        End Set
    End Property

    Public Property HolidayDate() As Object
        Get
            HolidayDate = mvarHolidayDate
        End Get
        Set(ByVal value As Object)
            mvarHolidayDate = value
        End Set
    End Property

    Public Property HolidayType() As Short
        Get
            HolidayType = mvarHolidayType
        End Get
        Set(ByVal value As Short)
            mvarHolidayType = value
        End Set
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Private functions
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' FillProperties function will fill all property based variables to perform Get operation,
    ' based on values from database
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''    
    Private Sub FillProperties()
        Try
            With rsMain
                ' Reads row 0 only, so callers check Rows.Count first. Null numeric columns become
                ' 0 and a null date stays DBNull. This mirrors FillRs, so a row round-trips
                ' without change.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                HolidayCode = IIf(IsDBNull(.Rows(0).Item("HolidayCode")), 0, .Rows(0).Item("HolidayCode"))
                HolidayDate = IIf(IsDBNull(.Rows(0).Item("HolidayDate")), DBNull.Value, .Rows(0).Item("HolidayDate"))
                HolidayType = IIf(IsDBNull(.Rows(0).Item("HolidayType")), 0, .Rows(0).Item("HolidayType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' FillRs function will refresh recordset with property based
    ' variables, to persist values to table based on this recordset
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub FillRs()
        Try
            With rsMain
                ' A zero BranchCode or HolidayCode is stored as database null, the reverse of
                ' FillProperties. HolidayDate and HolidayType are written as they stand, so a
                ' DBNull date stays null.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("HolidayCode") = IIf(HolidayCode = 0, DBNull.Value, HolidayCode)
                .Rows(0).Item("HolidayDate") = HolidayDate
                .Rows(0).Item("HolidayType") = HolidayType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Functions Exposed by Class (Programmer Defined)
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetRecord(ByVal BranchID As Integer, ByVal HolidayID As Short, ByVal dtHolidayDate As Object) As Boolean
        Dim UserDt As CBSData.dCalender
        Try
            UserDt = New CBSData.dCalender

            ' rsMain is replaced by the lookup result whether or not it has rows, so the table
            ' kept by the object always reflects the latest lookup.
            rsMain = UserDt.GetRecord(BranchID, HolidayID, dtHolidayDate, "")

            ' When nothing is found the function returns its default False and leaves the
            ' properties untouched.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            UserDt = Nothing
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' InsertUpdate performs the dual function of inserting a new record if the record doesnt
    ' already exist as determined by rsMain being a valid recordset, otherwise performing an
    ' update based on the recordset

    ' Holidays can only be added & not updated or deleted, So the UpdateMode passed will be added
    ' In case of those functions, Record change will also be done, so need to specify the flag
    ' rather than go by rsMain
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dtCal As CBSData.dCalender
        Dim bOp As Boolean
        Try
            dtCal = New CBSData.dCalender
            ' Insert is chosen when no table has been loaded yet or the caller asks for Insert;
            ' otherwise the loaded rsMain is treated as the row to update. Because UpdateMode is
            ' ByRef, the caller's variable comes back set to the mode actually used.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Reloading through GetRecord with zero branch and holiday codes gives rsMain the
                ' calendar columns from the data layer. The blank row added next gives FillRs a
                ' row to write into.
                GetRecord(0, 0, mvarHolidayDate)
                Dim newRow As DataRow
                newRow = rsMain.NewRow()
                rsMain.Rows.Add(newRow)
                UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert
            Else
                UpdateMode = Enums.EnumClass.DataUpdateEnum.Update
            End If
            ' RecordChanges must run before FillRs because it compares the stored values still in
            ' row 0 with the new property values. After FillRs they would match, and no history
            ' would be written.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then RecordChanges()
            FillRs()
            bOp = dtCal.InsertUpdateRecord(rsMain)
            ' Re-reading the properties from the saved row makes them reflect what rsMain holds
            ' after the data layer's InsertUpdateRecord has run.
            FillProperties()
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Insert history is filed under branch 9999 when no corrected branch was set. For
                ' branch 12, type 1, the text reads "New Branch Holiday 12-1-" followed by the
                ' date.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999

                ADDChangeHistory(CorrectedBranchCode, "Calender", "BranchCode", BranchCode, "New Branch Holiday " & BranchCode & "-" & HolidayType & "-" & HolidayDate, HolidayCode, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, BranchCode, HolidayCode, HolidayDate, Nothing, 0)
            End If

            dtCal = Nothing
            ' Returns the data layer's result. Any exception is wrapped by LANVOVEXError and
            ' rethrown, so a False result can only come from the data layer itself.
            InsertUpdateRecord = bOp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Marks the current HolidayCode and HolidayDate as a holiday for each branch in a
    ''' pipe-separated list such as "3|7", or for every branch returned by GetBranchList(1) when the
    ''' list is "9999". The result is that of the last InsertUpdateRecord call made, and stays False
    ''' if no row was written.
    ''' </summary>
    Public Function MarkHolidays(ByVal sBranchArray As String) As Boolean
        Dim bOp As Boolean
        Dim rsData As New DataTable
        Dim i As Integer
        Dim HolidayDt As Object
        Dim HolidayCd As Short
        Dim cBranchMaster As bBranchMaster
        Dim tmpbrnchIDs As String = ""
        Try
            ' The code and date are copied first because GetRecord and GetRecordByHolidayDate call
            ' FillProperties on a hit, which overwrites the properties with the stored row.
            HolidayCd = HolidayCode
            HolidayDt = HolidayDate

            ' tmpbrnchIDs remembers the "9999" request after sBranchArray is replaced by the real
            ' branch list. The loop uses it to pick the all-branches path.
            If sBranchArray = "9999" Then
                tmpbrnchIDs = sBranchArray
                cBranchMaster = New bBranchMaster

                sBranchArray = cBranchMaster.GetBranchList(1)
            End If
            If sBranchArray <> "" Then
                Dim BranchIDs() As String = Split(sBranchArray, "|")
                For i = 0 To UBound(BranchIDs)
                    Dim UpdateMode As Enums.EnumClass.DataUpdateEnum
                    If tmpbrnchIDs = "9999" Then
                        ' For all branches, a row already on that date, whatever its code, is
                        ' updated with change recording, and a missing one is inserted. The IIf
                        ' picks the mode from whether the lookup found a row.
                        bOp = GetRecordByHolidayDate(Val(BranchIDs(i)), HolidayDt)
                        BranchCode = Val(BranchIDs(i))
                        HolidayDate = HolidayDt
                        HolidayCode = HolidayCd
                        UpdateMode = IIf(bOp, Enums.EnumClass.DataUpdateEnum.Update, Enums.EnumClass.DataUpdateEnum.Insert)
                        bOp = InsertUpdateRecord(UpdateMode)
                    Else
                        ' For named branches, an insert happens only where no row matches branch,
                        ' code and date. Existing rows are left alone and do not change bOp.
                        If GetRecord(Val(BranchIDs(i)), HolidayCd, HolidayDt) = False Then
                            HolidayCode = HolidayCd
                            HolidayDate = HolidayDt
                            BranchCode = Val(BranchIDs(i))
                            bOp = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        End If
                    End If
                Next i
            End If

            If bOp = True Then
                MarkHolidays = True
            Else
                MarkHolidays = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkHolidays", gModuleName)
        Finally
            cBranchMaster = Nothing
        End Try
    End Function

    Public Function IsValid(ByVal pBranchList As String, ByVal pHolidayDate As Object, ByVal pHolidayCode As Short) As Boolean

        Dim dtCalender As CBSData.dCalender
        Try
            dtCalender = New CBSData.dCalender
            If pBranchList <> "9999" Then
                ' The pipe list must end with a separator: "3|7|" becomes "3,7|" after the
                ' replace, then "3,7" once the last character is dropped. The value "9999" is
                ' passed through unchanged.
                pBranchList = Replace(pBranchList, "|", ",")
                pBranchList = Microsoft.VisualBasic.Left(pBranchList, Len(pBranchList) - 1)
            End If
            ' If the data layer reports the holiday already exists, ErrorStr receives the common
            ' resource message Msg0121 followed by "|" and the check fails.
            If dtCalender.CheckHolidayExists(pBranchList, pHolidayDate, pHolidayCode) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0121") & "|"
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            dtCalender = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up by branch and date only, ignoring the holiday code. CDate throws for a value that
    ''' is not a date, and that error is wrapped like the others. It returns True and fills the
    ''' properties only when a row is found.
    ''' </summary>
    Public Function GetRecordByHolidayDate(ByVal pBranchId As Integer, ByVal pHolidayDate As Object) As Boolean

        Dim dtcalender As CBSData.dCalender
        Try
            dtcalender = New CBSData.dCalender
            rsMain = dtcalender.GetRecordByHolidayDate(pBranchId, CDate(pHolidayDate))
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByHolidayDate = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByHolidayDate", gModuleName)
        Finally
            dtcalender = Nothing
        End Try

    End Function
    ''' <summary>
    ''' pWeekOffDays is a string of weekday digits matching Weekday with its default Sunday start, 1
    ''' for Sunday through 7 for Saturday. For example, "17" marks Sundays and Saturdays between the
    ''' two dates inclusive.
    ''' </summary>
    Public Function MarkWeeklyOff(ByVal pBranchId As Integer, ByVal pWeekOffDays As String, ByVal pFromDate As Object, ByVal pToDate As Object) As Boolean
        Dim ixCount1, iWeekCount, iCurrentWeekDay As Short
        Dim iDayCount As Object
        Dim bOp As Boolean
        Dim dtCalender As CBSData.dCalender
        Dim dStartDate As Object
        Dim dEnddate As Object
        dStartDate = pFromDate
        dEnddate = pToDate

        Try
            dtCalender = New CBSData.dCalender
            'To insert WeeklyOff as a code
            dtCalender.CheckAndInsertWeeklyHolidayCode()

            'To Delete Existing Entries in Calendar
            bOp = dtCalender.DeleteWeekDaysOff(pBranchId, dStartDate, dEnddate)

            dtCalender = Nothing
            ' Existing week-off rows in the range were already deleted above, so "999" clears the
            ' range, inserts nothing and returns True.
            If pWeekOffDays = "999" Then 'All days off
                bOp = True
            Else
                For ixCount1 = 1 To Len(pWeekOffDays)
                    ' Each digit is converted with CShort, so a non-digit character throws and the
                    ' error is wrapped.
                    iWeekCount = CShort(Mid(pWeekOffDays, ixCount1, 1))
                    iCurrentWeekDay = CShort(Microsoft.VisualBasic.Weekday(CDate(dStartDate)))
                    If iCurrentWeekDay <> iWeekCount Then
                        If iCurrentWeekDay > iWeekCount Then
                            ' Finds the offset to the first matching day on or after the start
                            ' date. For a Wednesday start (4) and a wanted Monday (2), the offset
                            ' is 7 - (4 - 2) = 5 days. For a wanted Friday (6), it is 6 - 4 = 2,
                            ' and a Wednesday wanted on a Wednesday start gives 0.
                            iWeekCount = 7 - (iCurrentWeekDay - iWeekCount)
                        Else
                            iWeekCount = iWeekCount - iCurrentWeekDay
                        End If
                    Else
                        iWeekCount = 0
                    End If
                    iDayCount = DateAdd(DateInterval.Day, iWeekCount, dStartDate)
                    ' Steps a week at a time up to and including the end date, inserting one row
                    ' per date with HolidayCode 999 and HolidayType 1. Each insert also writes its
                    ' own change-history entry through InsertUpdateRecord.
                    Do While CDate(iDayCount) <= CDate(dEnddate)
                        BranchCode = pBranchId
                        HolidayCode = 999
                        HolidayDate = iDayCount
                        HolidayType = 1
                        bOp = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        iDayCount = DateAdd(DateInterval.Day, 7, iDayCount)
                    Loop
                Next ixCount1
            End If
            ' bOp holds the last insert's result, or the delete result when no date fell inside
            ' the range.
            MarkWeeklyOff = bOp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkWeeklyOff", gModuleName)
        Finally
            dtCalender = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Does the same work as MarkWeeklyOff for a comma-separated branch list such as "3,7". It also
    ''' adds one summary history entry per branch naming the weekdays that were set.
    ''' </summary>
    Public Function MarkWeeklyOffInMutlipleBranchs(ByVal pBranchId As String, ByVal pWeekOffDays As String, ByVal pFromDate As Object, ByVal pToDate As Object) As Boolean
        Dim ixCount1, iWeekCount, iCurrentWeekDay As Short
        Dim iDayCount As Object
        Dim bOp As Boolean
        Dim dtCalender As CBSData.dCalender
        Dim dStartDate As Object
        Dim dEnddate As Object
        Dim bChangeHistory As bChangeHistory
        dStartDate = pFromDate
        dEnddate = pToDate
        bChangeHistory = New bChangeHistory
        Dim strChangeHistory As String
        Dim ChangedData As String = String.Empty
        strChangeHistory = String.Empty
        Try
            dtCalender = New CBSData.dCalender
            'To insert WeeklyOff as a code
            dtCalender.CheckAndInsertWeeklyHolidayCode()

            'To Delete Existing Entries in Calendar
            bOp = dtCalender.DeleteWeekDaysOffinMultipleBranches(pBranchId, dStartDate, dEnddate)

            dtCalender = Nothing

            If pWeekOffDays = "999" Then 'All days off
                bOp = True
            Else
                ' The batch number is taken once, before the branch loop, so all branches in this
                ' call share it in iBatchID.
                iBatchID = (New bRunningNumbers).NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                Dim WorkingDate As Date = FetchWorkingDate(CorrectedBranchCode)
                Dim strBranchCode() As String = pBranchId.Split(",")
                Dim i_CountBanchCode As Short = 0
                If strBranchCode.Length > 0 Then
                    For i_CountBanchCode = 0 To strBranchCode.Length - 1
                        strChangeHistory = String.Empty
                        For ixCount1 = 1 To Len(pWeekOffDays)
                            iWeekCount = CShort(Mid(pWeekOffDays, ixCount1, 1))
                            iCurrentWeekDay = CShort(Microsoft.VisualBasic.Weekday(CDate(dStartDate)))
                            If iCurrentWeekDay <> iWeekCount Then
                                If iCurrentWeekDay > iWeekCount Then
                                    iWeekCount = 7 - (iCurrentWeekDay - iWeekCount)
                                Else
                                    iWeekCount = iWeekCount - iCurrentWeekDay
                                End If
                            Else
                                iWeekCount = 0
                            End If
                            iDayCount = DateAdd(DateInterval.Day, iWeekCount, dStartDate)
                            Do While CDate(iDayCount) <= CDate(dEnddate)
                                ' Under Option Strict Off the string entry is converted implicitly
                                ' to Integer, so a non-numeric entry in the list throws during the
                                ' conversion.
                                BranchCode = strBranchCode(i_CountBanchCode)
                                HolidayCode = 999
                                HolidayDate = iDayCount
                                HolidayType = 1
                                bOp = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                                iDayCount = DateAdd(DateInterval.Day, 7, iDayCount)
                            Loop
                        Next ixCount1
                        ' The digits become day names for the history text; "17" builds
                        ' "Sunday,Saturday,", and the trailing comma is trimmed when ChangedData
                        ' is built.
                        For ixCount1 = 1 To Len(pWeekOffDays)
                                Select Case CShort(Mid(pWeekOffDays, ixCount1, 1))
                                    Case 1
                                        strChangeHistory = strChangeHistory & "Sunday,"
                                    Case 2
                                        strChangeHistory = strChangeHistory & "Monday,"

                                    Case 3
                                        strChangeHistory = strChangeHistory & "Tuesday,"
                                    Case 4
                                        strChangeHistory = strChangeHistory & "WednesDay,"

                                    Case 5
                                        strChangeHistory = strChangeHistory & "Thursday,"

                                    Case 6
                                        strChangeHistory = strChangeHistory & "Friday,"
                                    Case 7
                                        strChangeHistory = strChangeHistory & "Saturday,"
                                End Select

                        Next ixCount1
                        If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                        ' The dates are formatted with the fixed en-GB culture as dd-MMM-yyyy, so
                        ' the history text does not depend on the server's regional settings.
                        ChangedData = "New Weekly from " & CDate(dStartDate).ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-GB")) & " to " & CDate(dEnddate).ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-GB")) & ":" & strChangeHistory.TrimEnd(",")
                        ' This entry is written per branch even when no date fell in the range.
                        ' strChangeHistory is reset at the start of each branch, so one branch's
                        ' days never carry into the next.
                        ADDChangeHistory(CorrectedBranchCode, "Calender", "BranchCode", strChangeHistory, ChangedData, strBranchCode(i_CountBanchCode), 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, strBranchCode(i_CountBanchCode), HolidayCode, Nothing, Nothing, 0)
                    Next
                End If
            End If
            MarkWeeklyOffInMutlipleBranchs = bOp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkWeeklyOff", gModuleName)
        Finally
            dtCalender = Nothing
        End Try

    End Function
    Public Function GetWeeklyOff(ByVal pBranchId As Integer, ByVal pWorkingDate As Object) As String
        Dim dtCalender As CBSData.dCalender
        Dim dWeekDay1, dWeekDay2, dWorkingDate As Object
        Dim strWeekDays As String
        ' Empty strings mark both dates as unset, which the ToString tests in the loop rely on.
        dWeekDay1 = "" : dWeekDay2 = "" : dWorkingDate = ""
        Try
            dtCalender = New CBSData.dCalender
            Dim rsData As DataTable = dtCalender.GetWeeklyOff(pBranchId, pWorkingDate)
            Dim dRow As DataRow
            strWeekDays = ""
            ' Reads dates from the first column and appends each date's weekday digit, stopping
            ' once a date falls exactly seven days after the first, because the weekly pattern has
            ' then repeated. With rows in date order for a Sunday, the Wednesday after it and the
            ' next Sunday, it appends "1", then "4", then stops, returning "14". That is the same
            ' format MarkWeeklyOff accepts. Null rows are skipped.
            For Each dRow In rsData.Rows
                If Not IsDBNull(dRow.Item(0)) Then
                    If dWeekDay1.ToString = "" Then
                        dWeekDay1 = CDate(dRow.Item(0))
                    Else
                        dWeekDay2 = CDate(dRow.Item(0))
                    End If
                    If dWeekDay1.ToString <> "" And dWeekDay2.ToString <> "" Then
                        If Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(dWeekDay1), CDate(dWeekDay2)) = 7 Then
                            Exit For
                        End If
                    End If

                    If Not IsDBNull(dRow.Item(0)) Then
                        dWorkingDate = dRow.Item(0)
                    End If

                    strWeekDays = strWeekDays & Microsoft.VisualBasic.Weekday(CDate(dWorkingDate))
                End If
            Next
            GetWeeklyOff = strWeekDays
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetWeeklyOff", gModuleName)
        Finally
            dtCalender = Nothing
        End Try

    End Function

	''' <summary>
	''' Converts both dates with CDate, then leaves moving the holiday from the old date to the new
	''' one for the listed branches to the data layer, returning its result.
	''' </summary>
	Public Function UpdateHolidayDate(ByVal pstrBranchIds As String, ByVal pOldHolidayDate As Object, ByVal pNewHolidayDate As Object) As Boolean
		Dim dtcalender As CBSData.dCalender
		Try
			dtcalender = New CBSData.dCalender
			Return dtcalender.UpdateHolidayDate(pstrBranchIds, CDate(pOldHolidayDate), CDate(pNewHolidayDate))
		Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateHolidayDate", gModuleName)
        Finally
            dtcalender = Nothing
        End Try
    End Function
	''' <summary>
	''' Converts the date with CDate and returns the data layer's delete result for the listed
	''' branches. A value that is not a date throws before any delete is attempted.
	''' </summary>
	Public Function DeleteHoliday(ByVal pstrBranchIds As String, ByVal pHolidayDate As Object) As Boolean
		Dim dtcalender As CBSData.dCalender
		Try
			dtcalender = New CBSData.dCalender
			DeleteHoliday = dtcalender.DeleteHoliday(pstrBranchIds, CDate(pHolidayDate))
		Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteHoliday", gModuleName)
        Finally
            dtcalender = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each call consumes the next ChangeHistoryBatchID running number, so each RecordChanges call
    ''' opens a new batch.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        ' This has to be common across all tables
        Dim obj As New bRunningNumbers

        Try
            GetCorrectionBatchID = obj.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Compares the stored values in row 0 of rsMain with the properties field by field and writes
    ''' one AddChanges entry for each field that differs. All entries share one new batch number and
    ''' carry the working date of CorrectedBranchCode.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dtmNow As Object
        Dim bChangeHistory As bChangeHistory
        Dim mvarBranchCode_Old As Integer
        Dim mvarHolidayCode_Old As Short
        Dim mvarHolidayDate_Old As Object
        Dim mvarHolidayType_Old As Short

        Try
            dtmNow = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = GetCorrectionBatchID()
            With rsMain
                ' Nulls are mapped to 0 or DBNull the same way FillProperties maps them, so a null
                ' stored code compared with a property of 0 does not count as a change.
                mvarBranchCode_Old = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                mvarHolidayCode_Old = IIf(IsDBNull(.Rows(0).Item("HolidayCode")), 0, .Rows(0).Item("HolidayCode"))
                mvarHolidayDate_Old = IIf(IsDBNull(.Rows(0).Item("HolidayDate")), DBNull.Value, .Rows(0).Item("HolidayDate"))
                mvarHolidayType_Old = IIf(IsDBNull(.Rows(0).Item("HolidayType")), 0, .Rows(0).Item("HolidayType"))

                bChangeHistory = New bChangeHistory

                If mvarBranchCode_Old <> BranchCode Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "Calender", "BranchCode", mvarBranchCode_Old, "Old BranchCode: " & mvarBranchCode_Old, BranchCode, "New BranchCode: " & BranchCode, HolidayCode, 0, dtmNow, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, HolidayDate, BranchCode, HolidayCode, Nothing, Nothing)
                End If

                If mvarHolidayCode_Old <> HolidayCode Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "Calender", "HolidayCode", mvarHolidayCode_Old, "Old HolidayCode : " & mvarHolidayCode_Old, HolidayCode, "New HolidayCode : " & HolidayCode, HolidayCode, 0, dtmNow, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, HolidayDate, BranchCode, HolidayCode, Nothing, Nothing)
                End If

                ' The date is compared only when both the old and new values are non-null, so a
                ' date changing to or from null writes no history entry.
                If Not IsDBNull(mvarHolidayDate_Old) AndAlso Not IsDBNull(HolidayDate) Then
                    If mvarHolidayDate_Old <> HolidayDate Then
                        bDataChanged = True
                        bChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "Calender", "HolidayDate", mvarHolidayDate_Old, "Old HolidayDate : " & mvarHolidayDate_Old, HolidayDate, "New HolidayDate : " & HolidayDate, HolidayCode, 0, dtmNow, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, HolidayDate, BranchCode, HolidayCode, Nothing, Nothing)
                    End If
                End If

                If mvarHolidayType_Old <> HolidayType Then
                    bDataChanged = True
                    bChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "Calender", "HolidayType", mvarHolidayType_Old, "Old HolidayType : " & mvarHolidayType_Old, HolidayType, "New HolidayType : " & HolidayType, HolidayCode, 0, dtmNow, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, HolidayDate, BranchCode, HolidayCode, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
