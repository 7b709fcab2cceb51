' Loads and saves one row of the IBTrnLmtMaster table, found by user id and account number,
' through the dIBTrnLmtMaster data class. GetRecord fetches a DataTable into rsMain and copies row
' 0 into the properties. Callers then change the properties and call InsertUpdateRecord, which
' copies them back into row 0 and hands the whole table to the data layer. The properties and
' rsMain are state shared by these calls, so an update needs a successful GetRecord first, while
' an insert rebuilds rsMain itself. NULL columns are read as an empty string or 0, and empty
' strings and zeros are written back as NULL.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' An instance holds one loaded table at a time, so reusing it for another user or account needs a
''' fresh GetRecord before any non-insert save.
''' </summary>
Public Class bIBTrnLmtMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that a wrapped exception names this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bIBTrnLmtMaster"

    ''' <summary>
    ''' UserId and AcNo hold the row's key columns as loaded or as set by the caller. GetRecord
    ''' takes its keys as arguments, not from these fields, so setting them does not choose which
    ''' row is read.
    ''' </summary>
    Private mvarUserId As String '-->  dbo.IBTrnLmtMaster.UserId
    Private mvarAcNo As String  '-->  dbo.IBTrnLmtMaster.AcNo
    ''' <summary>
    ''' The limits come in ten numbered sets of TrnLimit, DayLimit and MonthLimit. A value of 0 in
    ''' any of them means either a stored NULL or a stored zero, and FillRs writes it back as NULL.
    ''' </summary>
    Private mvarTrnLimit1 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit1
    Private mvarDayLimit1 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit1
    Private mvarMonthLimit1 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit1
    Private mvarTrnLimit2 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit2
    Private mvarDayLimit2 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit2
    Private mvarMonthLimit2 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit2
    Private mvarTrnLimit3 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit3
    Private mvarDayLimit3 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit3
    Private mvarMonthLimit3 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit3
    Private mvarTrnLimit4 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit4
    Private mvarDayLimit4 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit4
    Private mvarMonthLimit4 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit4
    Private mvarTrnLimit5 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit5
    Private mvarDayLimit5 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit5
    Private mvarMonthLimit5 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit5
    Private mvarTrnLimit6 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit6
    Private mvarDayLimit6 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit6
    Private mvarMonthLimit6 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit6
    Private mvarTrnLimit7 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit7
    Private mvarDayLimit7 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit7
    Private mvarMonthLimit7 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit7
    Private mvarTrnLimit8 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit8
    Private mvarDayLimit8 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit8
    Private mvarMonthLimit8 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit8
    Private mvarTrnLimit9 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit9
    Private mvarDayLimit9 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit9
    Private mvarMonthLimit9 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit9
    Private mvarTrnLimit10 As Decimal        '-->  dbo.IBTrnLmtMaster.TrnLimit10
    Private mvarDayLimit10 As Decimal        '-->  dbo.IBTrnLmtMaster.DayLimit10
    Private mvarMonthLimit10 As Decimal      '-->  dbo.IBTrnLmtMaster.MonthLimit10

    ''' <summary>
    ''' This is the one table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord.
    ''' Only row 0 is ever read or written; it stays Nothing until the first GetRecord or insert.
    ''' </summary>
    Private rsMain As DataTable

    Public Property UserId() As String
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As String)
            mvarUserId = Value
        End Set
    End Property

    Public Property AcNo() As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As String)
            mvarAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the properties around it, this is a plain pass-through with no range check, so any
    ''' Decimal, negative values included, is kept as given. Only exactly 0 gets special handling,
    ''' in FillRs.
    ''' </summary>
    Public Property TrnLimit1() As Decimal
        Get
            TrnLimit1 = mvarTrnLimit1
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit1 = Value
        End Set
    End Property

    Public Property DayLimit1() As Decimal
        Get
            DayLimit1 = mvarDayLimit1
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit1 = Value
        End Set
    End Property

    Public Property MonthLimit1() As Decimal
        Get
            MonthLimit1 = mvarMonthLimit1
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit1 = Value
        End Set
    End Property

    Public Property TrnLimit2() As Decimal
        Get
            TrnLimit2 = mvarTrnLimit2
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit2 = Value
        End Set
    End Property

    Public Property DayLimit2() As Decimal
        Get
            DayLimit2 = mvarDayLimit2
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit2 = Value
        End Set
    End Property

    Public Property MonthLimit2() As Decimal
        Get
            MonthLimit2 = mvarMonthLimit2
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit2 = Value
        End Set
    End Property

    Public Property TrnLimit3() As Decimal
        Get
            TrnLimit3 = mvarTrnLimit3
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit3 = Value
        End Set
    End Property

    Public Property DayLimit3() As Decimal
        Get
            DayLimit3 = mvarDayLimit3
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit3 = Value
        End Set
    End Property

    Public Property MonthLimit3() As Decimal
        Get
            MonthLimit3 = mvarMonthLimit3
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit3 = Value
        End Set
    End Property

    Public Property TrnLimit4() As Decimal
        Get
            TrnLimit4 = mvarTrnLimit4
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit4 = Value
        End Set
    End Property

    Public Property DayLimit4() As Decimal
        Get
            DayLimit4 = mvarDayLimit4
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit4 = Value
        End Set
    End Property

    Public Property MonthLimit4() As Decimal
        Get
            MonthLimit4 = mvarMonthLimit4
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit4 = Value
        End Set
    End Property

    Public Property TrnLimit5() As Decimal
        Get
            TrnLimit5 = mvarTrnLimit5
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit5 = Value
        End Set
    End Property

    Public Property DayLimit5() As Decimal
        Get
            DayLimit5 = mvarDayLimit5
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit5 = Value
        End Set
    End Property

    Public Property MonthLimit5() As Decimal
        Get
            MonthLimit5 = mvarMonthLimit5
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit5 = Value
        End Set
    End Property

    Public Property TrnLimit6() As Decimal
        Get
            TrnLimit6 = mvarTrnLimit6
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit6 = Value
        End Set
    End Property

    Public Property DayLimit6() As Decimal
        Get
            DayLimit6 = mvarDayLimit6
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit6 = Value
        End Set
    End Property

    Public Property MonthLimit6() As Decimal
        Get
            MonthLimit6 = mvarMonthLimit6
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit6 = Value
        End Set
    End Property

    Public Property TrnLimit7() As Decimal
        Get
            TrnLimit7 = mvarTrnLimit7
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit7 = Value
        End Set
    End Property

    Public Property DayLimit7() As Decimal
        Get
            DayLimit7 = mvarDayLimit7
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit7 = Value
        End Set
    End Property

    Public Property MonthLimit7() As Decimal
        Get
            MonthLimit7 = mvarMonthLimit7
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit7 = Value
        End Set
    End Property

    Public Property TrnLimit8() As Decimal
        Get
            TrnLimit8 = mvarTrnLimit8
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit8 = Value
        End Set
    End Property

    Public Property DayLimit8() As Decimal
        Get
            DayLimit8 = mvarDayLimit8
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit8 = Value
        End Set
    End Property

    Public Property MonthLimit8() As Decimal
        Get
            MonthLimit8 = mvarMonthLimit8
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit8 = Value
        End Set
    End Property

    Public Property TrnLimit9() As Decimal
        Get
            TrnLimit9 = mvarTrnLimit9
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit9 = Value
        End Set
    End Property

    Public Property DayLimit9() As Decimal
        Get
            DayLimit9 = mvarDayLimit9
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit9 = Value
        End Set
    End Property

    Public Property MonthLimit9() As Decimal
        Get
            MonthLimit9 = mvarMonthLimit9
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit9 = Value
        End Set
    End Property

    Public Property TrnLimit10() As Decimal
        Get
            TrnLimit10 = mvarTrnLimit10
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnLimit10 = Value
        End Set
    End Property

    Public Property DayLimit10() As Decimal
        Get
            DayLimit10 = mvarDayLimit10
        End Get
        Set(ByVal Value As Decimal)
            mvarDayLimit10 = Value
        End Set
    End Property

    Public Property MonthLimit10() As Decimal
        Get
            MonthLimit10 = mvarMonthLimit10
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthLimit10 = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into "" for the two strings
    ''' and 0 for the limits. It is called only from GetRecord after a non-empty check, because
    ''' Rows(0) throws on a table without rows. IIf returns Object, so each value reaches its String
    ''' or Decimal property by late-bound conversion. IIf also evaluates both branches, which here
    ''' only reads the same cell twice.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            UserId = IIf(IsDBNull(.Rows(0).Item("UserId")), "", .Rows(0).Item("UserId"))
            AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), "", .Rows(0).Item("AcNo"))
            ' Worked example: a row with TrnLimit1 NULL and DayLimit1 2500 leaves TrnLimit1 = 0
            ' and DayLimit1 = 2500. A column missing from the table throws and is rethrown from
            ' GetRecord.
            TrnLimit1 = IIf(IsDBNull(.Rows(0).Item("TrnLimit1")), 0, .Rows(0).Item("TrnLimit1"))
            DayLimit1 = IIf(IsDBNull(.Rows(0).Item("DayLimit1")), 0, .Rows(0).Item("DayLimit1"))
            MonthLimit1 = IIf(IsDBNull(.Rows(0).Item("MonthLimit1")), 0, .Rows(0).Item("MonthLimit1"))
            TrnLimit2 = IIf(IsDBNull(.Rows(0).Item("TrnLimit2")), 0, .Rows(0).Item("TrnLimit2"))
            DayLimit2 = IIf(IsDBNull(.Rows(0).Item("DayLimit2")), 0, .Rows(0).Item("DayLimit2"))
            MonthLimit2 = IIf(IsDBNull(.Rows(0).Item("MonthLimit2")), 0, .Rows(0).Item("MonthLimit2"))
            TrnLimit3 = IIf(IsDBNull(.Rows(0).Item("TrnLimit3")), 0, .Rows(0).Item("TrnLimit3"))
            DayLimit3 = IIf(IsDBNull(.Rows(0).Item("DayLimit3")), 0, .Rows(0).Item("DayLimit3"))
            MonthLimit3 = IIf(IsDBNull(.Rows(0).Item("MonthLimit3")), 0, .Rows(0).Item("MonthLimit3"))
            TrnLimit4 = IIf(IsDBNull(.Rows(0).Item("TrnLimit4")), 0, .Rows(0).Item("TrnLimit4"))
            DayLimit4 = IIf(IsDBNull(.Rows(0).Item("DayLimit4")), 0, .Rows(0).Item("DayLimit4"))
            MonthLimit4 = IIf(IsDBNull(.Rows(0).Item("MonthLimit4")), 0, .Rows(0).Item("MonthLimit4"))
            TrnLimit5 = IIf(IsDBNull(.Rows(0).Item("TrnLimit5")), 0, .Rows(0).Item("TrnLimit5"))
            DayLimit5 = IIf(IsDBNull(.Rows(0).Item("DayLimit5")), 0, .Rows(0).Item("DayLimit5"))
            MonthLimit5 = IIf(IsDBNull(.Rows(0).Item("MonthLimit5")), 0, .Rows(0).Item("MonthLimit5"))
            TrnLimit6 = IIf(IsDBNull(.Rows(0).Item("TrnLimit6")), 0, .Rows(0).Item("TrnLimit6"))
            DayLimit6 = IIf(IsDBNull(.Rows(0).Item("DayLimit6")), 0, .Rows(0).Item("DayLimit6"))
            MonthLimit6 = IIf(IsDBNull(.Rows(0).Item("MonthLimit6")), 0, .Rows(0).Item("MonthLimit6"))
            TrnLimit7 = IIf(IsDBNull(.Rows(0).Item("TrnLimit7")), 0, .Rows(0).Item("TrnLimit7"))
            DayLimit7 = IIf(IsDBNull(.Rows(0).Item("DayLimit7")), 0, .Rows(0).Item("DayLimit7"))
            MonthLimit7 = IIf(IsDBNull(.Rows(0).Item("MonthLimit7")), 0, .Rows(0).Item("MonthLimit7"))
            TrnLimit8 = IIf(IsDBNull(.Rows(0).Item("TrnLimit8")), 0, .Rows(0).Item("TrnLimit8"))
            DayLimit8 = IIf(IsDBNull(.Rows(0).Item("DayLimit8")), 0, .Rows(0).Item("DayLimit8"))
            MonthLimit8 = IIf(IsDBNull(.Rows(0).Item("MonthLimit8")), 0, .Rows(0).Item("MonthLimit8"))
            TrnLimit9 = IIf(IsDBNull(.Rows(0).Item("TrnLimit9")), 0, .Rows(0).Item("TrnLimit9"))
            DayLimit9 = IIf(IsDBNull(.Rows(0).Item("DayLimit9")), 0, .Rows(0).Item("DayLimit9"))
            MonthLimit9 = IIf(IsDBNull(.Rows(0).Item("MonthLimit9")), 0, .Rows(0).Item("MonthLimit9"))
            TrnLimit10 = IIf(IsDBNull(.Rows(0).Item("TrnLimit10")), 0, .Rows(0).Item("TrnLimit10"))
            DayLimit10 = IIf(IsDBNull(.Rows(0).Item("DayLimit10")), 0, .Rows(0).Item("DayLimit10"))
            MonthLimit10 = IIf(IsDBNull(.Rows(0).Item("MonthLimit10")), 0, .Rows(0).Item("MonthLimit10"))

        End With
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties. It writes each property into row 0 of rsMain and sends "" and 0
    ''' as DBNull, so the database receives NULL rather than an empty string or a zero. Because VB
    ''' compares Nothing as equal to "", a string property that was never set is also written as
    ''' NULL. rsMain must already hold a row with all these columns, or Rows(0) or the column lookup
    ''' throws.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("UserId") = IIf(UserId = "", System.DBNull.Value, UserId)
            .Rows(0).Item("AcNo") = IIf(AcNo = "", System.DBNull.Value, AcNo)
            ' Worked example: TrnLimit1 = 0 is written as NULL and reads back through
            ' FillProperties as 0, so a zero limit survives a round trip only as NULL. TrnLimit1 =
            ' 500 is written and read back as 500.
            .Rows(0).Item("TrnLimit1") = IIf(TrnLimit1 = 0, System.DBNull.Value, TrnLimit1)
            .Rows(0).Item("DayLimit1") = IIf(DayLimit1 = 0, System.DBNull.Value, DayLimit1)
            .Rows(0).Item("MonthLimit1") = IIf(MonthLimit1 = 0, System.DBNull.Value, MonthLimit1)
            .Rows(0).Item("TrnLimit2") = IIf(TrnLimit2 = 0, System.DBNull.Value, TrnLimit2)
            .Rows(0).Item("DayLimit2") = IIf(DayLimit2 = 0, System.DBNull.Value, DayLimit2)
            .Rows(0).Item("MonthLimit2") = IIf(MonthLimit2 = 0, System.DBNull.Value, MonthLimit2)
            .Rows(0).Item("TrnLimit3") = IIf(TrnLimit3 = 0, System.DBNull.Value, TrnLimit3)
            .Rows(0).Item("DayLimit3") = IIf(DayLimit3 = 0, System.DBNull.Value, DayLimit3)
            .Rows(0).Item("MonthLimit3") = IIf(MonthLimit3 = 0, System.DBNull.Value, MonthLimit3)
            .Rows(0).Item("TrnLimit4") = IIf(TrnLimit4 = 0, System.DBNull.Value, TrnLimit4)
            .Rows(0).Item("DayLimit4") = IIf(DayLimit4 = 0, System.DBNull.Value, DayLimit4)
            .Rows(0).Item("MonthLimit4") = IIf(MonthLimit4 = 0, System.DBNull.Value, MonthLimit4)
            .Rows(0).Item("TrnLimit5") = IIf(TrnLimit5 = 0, System.DBNull.Value, TrnLimit5)
            .Rows(0).Item("DayLimit5") = IIf(DayLimit5 = 0, System.DBNull.Value, DayLimit5)
            .Rows(0).Item("MonthLimit5") = IIf(MonthLimit5 = 0, System.DBNull.Value, MonthLimit5)
            .Rows(0).Item("TrnLimit6") = IIf(TrnLimit6 = 0, System.DBNull.Value, TrnLimit6)
            .Rows(0).Item("DayLimit6") = IIf(DayLimit6 = 0, System.DBNull.Value, DayLimit6)
            .Rows(0).Item("MonthLimit6") = IIf(MonthLimit6 = 0, System.DBNull.Value, MonthLimit6)
            .Rows(0).Item("TrnLimit7") = IIf(TrnLimit7 = 0, System.DBNull.Value, TrnLimit7)
            .Rows(0).Item("DayLimit7") = IIf(DayLimit7 = 0, System.DBNull.Value, DayLimit7)
            .Rows(0).Item("MonthLimit7") = IIf(MonthLimit7 = 0, System.DBNull.Value, MonthLimit7)
            .Rows(0).Item("TrnLimit8") = IIf(TrnLimit8 = 0, System.DBNull.Value, TrnLimit8)
            .Rows(0).Item("DayLimit8") = IIf(DayLimit8 = 0, System.DBNull.Value, DayLimit8)
            .Rows(0).Item("MonthLimit8") = IIf(MonthLimit8 = 0, System.DBNull.Value, MonthLimit8)
            .Rows(0).Item("TrnLimit9") = IIf(TrnLimit9 = 0, System.DBNull.Value, TrnLimit9)
            .Rows(0).Item("DayLimit9") = IIf(DayLimit9 = 0, System.DBNull.Value, DayLimit9)
            .Rows(0).Item("MonthLimit9") = IIf(MonthLimit9 = 0, System.DBNull.Value, MonthLimit9)
            .Rows(0).Item("TrnLimit10") = IIf(TrnLimit10 = 0, System.DBNull.Value, TrnLimit10)
            .Rows(0).Item("DayLimit10") = IIf(DayLimit10 = 0, System.DBNull.Value, DayLimit10)
            .Rows(0).Item("MonthLimit10") = IIf(MonthLimit10 = 0, System.DBNull.Value, MonthLimit10)
        End With

    End Sub

    ''' <summary>
    ''' Asks the data layer for the row matching pUserId and pAcno and keeps the returned table in
    ''' rsMain, whatever its row count. It returns True only when at least one row came back, after
    ''' row 0 has been loaded into the properties. When the result is Nothing or has no rows, it
    ''' returns the default False and leaves the properties as they were, so values from an earlier
    ''' load or set by the caller remain.
    ''' </summary>
    Public Function GetRecord(ByVal pUserId As String, ByVal pAcno As String) As Boolean
        Try
            With New dIBTrnLmtMaster
                ' The third argument is passed as Nothing. rsMain is replaced even when the result
                ' is Nothing or empty, and that is the table a later InsertUpdateRecord will see.
                rsMain = .GetRecord(pUserId, pAcno, Nothing)
                If Not rsMain Is Nothing Then
                    ' Only row 0 is read. Any further rows returned for the same keys stay in
                    ' rsMain but never reach the properties.
                    If rsMain.Rows.Count <> 0 Then
                        FillProperties()
                        GetRecord = True
                    End If
                End If
            End With
        Catch ex As Exception
            ' Every failure, including one from the data layer, is rethrown through LANVOVEXError with
            ' this method's name.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Writes the current property values through the data layer and returns its result. For Insert
    ''' it reloads a table and appends a blank row. For any other mode it reuses the table left by
    ''' the last GetRecord, so that call must have returned True for row 0 to exist. UpdateMode is
    ''' only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            With New dIBTrnLmtMaster
                ' Or evaluates both sides, which does nothing harmful here. An insert always takes
                ' this branch, and so does any mode when no table has been loaded yet.
                If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                    rsMain = New DataTable
                    ' GetRecord with empty keys replaces the new DataTable with the data layer's
                    ' result, which gives rsMain the columns FillRs writes. FillProperties runs
                    ' only if that call finds a row, so the caller's property values survive to
                    ' FillRs only when it finds none.
                    GetRecord("", "")
                End If

                If UpdateMode = DataUpdateEnum.Insert Then
                    ' NewRow creates a row with the table's columns and their default values.
                    ' FillRs writes row 0, so this appended row is the one filled only when the
                    ' reload above returned no rows. For example, 0 rows before Add makes it row
                    ' 0, but 1 row before Add makes it row 1.
                    rsMain.Rows.Add(rsMain.NewRow())
                End If

                ' FillRs must run after the row exists and before the table is handed over, so
                ' that the data layer sees the current property values rather than the loaded or
                ' default ones.
                FillRs()
                ' The whole table, not just row 0, goes to the data layer, and its Boolean result
                ' is returned unchanged. Any exception from FillRs or from this call reaches the
                ' Catch below.
                InsertUpdateRecord = .InsertUpdateRecord(rsMain)
            End With

        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with this method's name, the same as in
            ' GetRecord.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
