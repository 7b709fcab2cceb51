' Holds one fixed-maturity parameter row, keyed by account type and currency code, as string
' properties, and saves it through dFixedMaturityPara with change-history logging. GetRecord loads
' the row into the shared table rsMain, and FillProperties copies its first row into the
' properties. InsertUpdateRecord reloads that table and picks insert or update from its row count.
' It then logs field differences with RecordChanges, writes the properties back with FillRs and
' persists the table. The order matters because RecordChanges compares against the unchanged row
' that FillRs then overwrites.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class bFixedMaturityPara
    Inherits BusinessCommon
    ''' <summary>
    ''' Table last returned by dFixedMaturityPara.GetRecord. FillProperties, FillRs, RecordChanges
    ''' and InsertUpdateRecord all work on its first row, so each new GetRecord call replaces what
    ''' they see.
    ''' </summary>
    Dim rsMain As New DataTable
    Private ErrorStr As String = ""
    ''' <summary>
    ''' Row being saved. On insert it is the freshly added row, which is Rows(0) because the
    ''' reloaded table had no rows.
    ''' </summary>
    Dim dr As DataRow
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.bFixedMaturityPara"

    Private mvarAcType As String
    Private mvarCurrenyCode As String
    ''' <summary>
    ''' Freq, NormalPattern, NormalMonth, NormalDays and StaffMonths are stored as numbers behind
    ''' string properties. Their getters never return "", and their setters reject text that CInt or
    ''' CLng cannot convert.
    ''' </summary>
    Private mvarFreq As Integer
    'local variable(s) to hold property value(s)
    Private mvarNormalPattern As Integer
    'local variable(s) to hold property value(s)

    Private mvarNormalMonth As Integer 'local copy
    'local variable(s) to hold property value(s)

    Private mvarNormalDays As Long
    'local variable(s) to hold property value(s)
    Private mvarStaffPattern As Object
    'local variable(s) to hold property value(s)

    Private mvarStaffMonth As Long
    ''' <summary>
    ''' StaffPattern and StaffDays keep the assigned string unconverted in Object fields, and CStr
    ''' in their getters hands it back as text.
    ''' </summary>
    Private mvarStaffDays As Object
    'local variable(s) to hold property value(s)
    Private mvarSrCtznPattern As String 'local copy
    'local variable(s) to hold property value(s)

    Private mvarSrCtznMonth As String
    'local variable(s) to hold property value(s)
    Private mvarSrCtznDays As String
    'local variable(s) to hold property value(s)

    Private mvarStaffSrCtznPattern As String
    Private mvarStaffSrCtznMonth As String
    'local variable(s) to hold property value(s)

    Private mvarStaffSrCtznDays As String
    'local variable(s) to hold property value(s)
    Private mvarStatus As String
    ''' <summary>
    ''' Batch number drawn once per RecordChanges call and shared by every change-history entry of
    ''' that save, so one update's entries carry the same batch.
    ''' </summary>
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator and node identifiers the caller sets before InsertUpdateRecord. They are copied
    ''' into every change-history entry, including the single insert entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public Property AcType() As String
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As String)

            mvarAcType = Value

        End Set
    End Property
    Public Property CurrenyCode() As String
        Get
            CurrenyCode = mvarCurrenyCode
        End Get
        Set(ByVal Value As String)

            mvarCurrenyCode = Value

        End Set
    End Property
    ''' <summary>
    ''' Exposed as text but stored as Integer: "12" stores 12 and reads back "12", while "" or
    ''' non-numeric text throws from CInt.
    ''' </summary>
    Public Property Freq() As String
        Get
            Freq = CStr(mvarFreq)
        End Get
        Set(ByVal Value As String)

            mvarFreq = CInt(Value)

        End Set
    End Property
    Public Property NormalPattern() As String
        Get
            NormalPattern = CStr(mvarNormalPattern)
        End Get
        Set(ByVal Value As String)

            mvarNormalPattern = CInt(Value)
        End Set
    End Property

    Public Property NormalMonth() As String


        Get
            NormalMonth = CStr(mvarNormalMonth)

        End Get
        Set(ByVal Value As String)

            mvarNormalMonth = CInt(Value)

        End Set
    End Property

    Public Property NormalDays() As String
        Get
            NormalDays = CStr(mvarNormalDays)

        End Get
        Set(ByVal Value As String)

            mvarNormalDays = CLng(Value)

        End Set
    End Property

    Public Property StaffPattern() As String
        Get
            StaffPattern = CStr(mvarStaffPattern)

        End Get
        Set(ByVal Value As String)

            mvarStaffPattern = Value

        End Set
    End Property

    Public Property StaffMonths() As String
        Get
            StaffMonths = CStr(mvarStaffMonth)

        End Get
        Set(ByVal Value As String)

            mvarStaffMonth = CLng(Value)

        End Set
    End Property

    Public Property StaffDays() As String


        Get
            StaffDays = CStr(mvarStaffDays)

        End Get
        Set(ByVal Value As String)

            mvarStaffDays = Value

        End Set
    End Property

    ''' <summary>
    ''' The SrCtzn and StaffSrCtzn properties keep strings exactly as given, with no conversion,
    ''' until FillRs writes them to the row.
    ''' </summary>
    Public Property SrctznPattern() As String

        Get
            SrctznPattern = mvarSrCtznPattern

        End Get
        Set(ByVal Value As String)

            mvarSrCtznPattern = Value

        End Set
    End Property

    ''' <summary>
    ''' Backed by the StCtznMonth column, whose name differs from this property; FillProperties,
    ''' FillRs and RecordChanges map between the two.
    ''' </summary>
    Public Property SrCtznMonth() As String
        Get
            SrCtznMonth = mvarSrCtznMonth

        End Get
        Set(ByVal Value As String)

            mvarSrCtznMonth = Value

        End Set
    End Property

    Public Property SrCtznDays() As String
        Get
            SrCtznDays = mvarSrCtznDays

        End Get
        Set(ByVal Value As String)

            mvarSrCtznDays = Value

        End Set
    End Property
    Public Property StaffSrCtznPattrn() As String
        Get
            StaffSrCtznPattrn = mvarStaffSrCtznPattern

        End Get
        Set(ByVal Value As String)

            mvarStaffSrCtznPattern = Value

        End Set
    End Property
    Public Property StaffSrCtznMonth() As String
        Get
            StaffSrCtznMonth = mvarStaffSrCtznMonth

        End Get
        Set(ByVal Value As String)

            mvarStaffSrCtznMonth = Value

        End Set
    End Property
    Public Property StaffSrCtznDays() As String
        Get
            StaffSrCtznDays = mvarStaffSrCtznDays

        End Get
        Set(ByVal Value As String)

            mvarStaffSrCtznDays = Value

        End Set
    End Property

    Public Property Status() As String
        Get
            Status = mvarStatus

        End Get
        Set(ByVal Value As String)

            mvarStatus = Value

        End Set
    End Property

    ''' <summary>
    ''' Passes both optional filters straight to the data class and returns its table unchanged.
    ''' Exceptions are rethrown through LANVOVEXError with this module name.
    ''' </summary>
    Public Function GetAccountTypeCodeDescr(Optional ByVal CurrencyCode As String = "", Optional ByVal Condition As String = "") As DataTable
        Dim ldbMsgs As New DataTable
        Dim pData As Solroza.Banking.CBS.CBSData.dFixedMaturityPara
        Try
            pData = New Solroza.Banking.CBS.CBSData.dFixedMaturityPara()
            Return pData.GetAccountTypeCodeDescr(CurrencyCode, Condition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeCodeDescr", gModuleName)
        Finally
            pData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through pattern for a single code, returning the data class's string.
    ''' </summary>
    Public Function GetAccountTypeName(ByVal Code As Long) As String
        Dim ldbMsgs As New DataTable
        Dim pData As Solroza.Banking.CBS.CBSData.dFixedMaturityPara
        Try
            pData = New Solroza.Banking.CBS.CBSData.dFixedMaturityPara()
            Return pData.GetAccountTypeName(Code)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeCodeDescr", gModuleName)
        Finally
            pData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data class finds a row for the pair. With no row it returns False
    ''' but still leaves the row-less table in rsMain, which InsertUpdateRecord then uses to add a
    ''' new row.
    ''' </summary>
    Public Function GetRecord(ByVal AcType As Long, ByVal CurrenyCode As String, ByVal Status1 As Long) As Boolean

        Dim dData As Solroza.Banking.CBS.CBSData.dFixedMaturityPara
        Try

            dData = New Solroza.Banking.CBS.CBSData.dFixedMaturityPara
            rsMain = dData.GetRecord(AcType, CurrenyCode)
            If rsMain.Rows.Count <> 0 Then
                ' Status1 is passed on, so a find-mode call loads the table without touching the
                ' properties.
                FillProperties(Status1)
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Copies the first row of rsMain into the properties, turning DBNull into "" first, and does
    ''' nothing when Status1 is btnFind. It needs rsMain to hold at least one row, or Rows(0)
    ''' throws.
    ''' </summary>
    Private Sub FillProperties(ByVal Status1 As Long)

        Dim pFuncs As New Solroza.General.clsFunctions
        Dim rsMain As DataTable
        Try

            ' The local variable shadows the field, so clearing it below leaves Me.rsMain intact.
            rsMain = Me.rsMain

            If Status1 <> EnumClass.ButtonMode.btnFind Then
                AcType = IIf(IsDBNull(rsMain.Rows(0).Item("Actype")) = True, "", rsMain.Rows(0).Item("Actype"))
                CurrenyCode = IIf(IsDBNull(rsMain.Rows(0).Item("currencyCode")) = True, "", rsMain.Rows(0).Item("currencyCode"))
                ' For the numeric-backed properties, a DBNull becomes "" and the CInt or CLng in
                ' the setter then throws; the catch rethrows it through LANVOVEXError.
                Freq = IIf(IsDBNull(rsMain.Rows(0).Item("Freq")) = True, "", rsMain.Rows(0).Item("Freq"))
                NormalPattern = IIf(IsDBNull(rsMain.Rows(0).Item("NormalPattern")) = True, "", rsMain.Rows(0).Item("NormalPattern"))
                NormalMonth = IIf(IsDBNull(rsMain.Rows(0).Item("NormalMonth")) = True, "", rsMain.Rows(0).Item("NormalMonth"))
                NormalDays = IIf(IsDBNull(rsMain.Rows(0).Item("NormalDays")) = True, "", rsMain.Rows(0).Item("NormalDays"))
                StaffPattern = IIf(IsDBNull(rsMain.Rows(0).Item("StaffPattern")) = True, "", rsMain.Rows(0).Item("StaffPattern"))
                StaffMonths = IIf(IsDBNull(rsMain.Rows(0).Item("StaffMonths")) = True, "", rsMain.Rows(0).Item("StaffMonths"))
                StaffDays = IIf(IsDBNull(rsMain.Rows(0).Item("StaffDays")) = True, "", rsMain.Rows(0).Item("StaffDays"))
                SrctznPattern = IIf(IsDBNull(rsMain.Rows(0).Item("SrctznPattern")) = True, "", rsMain.Rows(0).Item("SrctznPattern"))
                ' Columns StCtznMonth and StCtznDays feed the properties SrCtznMonth and
                ' SrCtznDays.
                SrCtznMonth = IIf(IsDBNull(rsMain.Rows(0).Item("StCtznMonth")) = True, "", rsMain.Rows(0).Item("StCtznMonth"))
                SrCtznDays = IIf(IsDBNull(rsMain.Rows(0).Item("StCtznDays")) = True, "", rsMain.Rows(0).Item("StCtznDays"))
                StaffSrCtznPattrn = IIf(IsDBNull(rsMain.Rows(0).Item("StaffSrCtznPattrn")) = True, "", rsMain.Rows(0).Item("StaffSrCtznPattrn"))
                StaffSrCtznMonth = IIf(IsDBNull(rsMain.Rows(0).Item("StaffSrCtznMonth")) = True, "", rsMain.Rows(0).Item("StaffSrCtznMonth"))
                StaffSrCtznDays = IIf(IsDBNull(rsMain.Rows(0).Item("StaffSrCtznDays")) = True, "", rsMain.Rows(0).Item("StaffSrCtznDays"))
                Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")) = True, "", rsMain.Rows(0).Item("Status"))
            End If
            rsMain = Nothing
            pFuncs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties into rsMain's first row, turning empty strings into 0 except for the
    ''' currency code, which stays "". It must run after RecordChanges, because it overwrites the
    ''' stored values that comparison reads.
    ''' </summary>
    Private Sub FillRs()
        Try


            dr = rsMain.Rows(0)

            ' An empty AcType is written as 0; "15" is written as "15".
            dr("Actype") = IIf(AcType = "", 0, AcType)
            dr("currencyCode") = IIf(CurrenyCode = "", "", CurrenyCode)
            ' Freq is compared numerically under Option Strict Off. Both branches give the same
            ' number, so the integer held in mvarFreq is what reaches the row.
            dr("Freq") = IIf(Freq = 0, 0, Freq)
            dr("NormalPattern") = IIf(NormalPattern = "", 0, NormalPattern)
            dr("NormalMonth") = IIf(NormalMonth = "", 0, NormalMonth)
            dr("NormalDays") = IIf(NormalDays = "", 0, NormalDays)
            dr("StaffPattern") = IIf(StaffPattern = "", 0, StaffPattern)
            dr("StaffMonths") = IIf(StaffMonths = "", 0, StaffMonths)
            dr("StaffDays") = IIf(StaffDays = "", 0, StaffDays)
            dr("SrctznPattern") = IIf(SrctznPattern = "", 0, SrctznPattern)
            dr("StCtznMonth") = IIf(SrCtznMonth = "", 0, SrCtznMonth)
            dr("StCtznDays") = IIf(SrCtznDays = "", 0, SrCtznDays)
            dr("StaffSrCtznPattrn") = IIf(StaffSrCtznPattrn = "", 0, StaffSrCtznPattrn)
            dr("StaffSrCtznMonth") = IIf(StaffSrCtznMonth = "", 0, StaffSrCtznMonth)
            dr("StaffSrCtznDays") = IIf(StaffSrCtznDays = "", 0, StaffSrCtznDays)
            dr("Status") = IIf(Status = "", 0, Status)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Saves the current properties. It reloads the stored row for AcType and CurrenyCode, updates
    ''' it if found or adds a new one, logs history and returns the data class's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal Status1 As EnumClass.ButtonMode) As Boolean

        Dim dData As Solroza.Banking.CBS.CBSData.dFixedMaturityPara
        Dim rowNum As Integer
        Dim saveMode As EnumClass.DataUpdateEnum
        Try


            ErrorStr = ""
            dData = New Solroza.Banking.CBS.CBSData.dFixedMaturityPara
            ' This reload copies the stored values over the properties unless Status1 is btnFind,
            ' so the caller's values reach FillRs only in find mode. AcType is converted to Long
            ' here, so non-numeric text throws.
            GetRecord(AcType, CurrenyCode, Status1)
            ' Replaced with btnAdd so the post-save FillProperties copies the saved row back into
            ' the properties, provided btnAdd differs from btnFind.
            Status1 = EnumClass.ButtonMode.btnAdd
            Dim lReturn As Boolean
            ' A found row means update. An empty result means insert, and the row added to the
            ' empty table becomes Rows(0), as FillRs expects.
            If rsMain.Rows.Count <> 0 Then
                dr = rsMain.Rows(0)
                saveMode = EnumClass.DataUpdateEnum.Update
            Else
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                saveMode = EnumClass.DataUpdateEnum.Insert
            End If
            ' Only updates are compared field by field, and this must happen before FillRs while
            ' the row still holds the stored values.
            If saveMode = EnumClass.DataUpdateEnum.Update Then RecordChanges()
            FillRs()
            ' The whole table, with its one modified or added row, goes to the data class, and its
            ' Boolean result decides whether the properties are refreshed.
            lReturn = dData.InsertUpdateRecord(rsMain)
            If (lReturn) Then
                FillProperties(Status1)
            End If

            ' An insert gets one history entry for the new AcType instead of per-field entries.
            ' The currency's numeric code stays 0 if bCurrency finds no record.
            If saveMode = EnumClass.DataUpdateEnum.Insert Then
                Dim crnBussObj As New bCurrency
                Dim currencyCode As Integer
                If crnBussObj.GetRecord(CurrenyCode) Then currencyCode = crnBussObj.NumCode
                crnBussObj = Nothing
                ADDChangeHistory(9999, "fixedMaturityPara", "AcType", AcType, "New AcType " + AcType, AcType, currencyCode, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, AcType, currencyCode, Nothing, Nothing, 0)
            End If

            Return lReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function
    Public Function GetTermDepoSchme(ByVal Code As Long) As String
        Dim ldbMsgs As New DataTable
        Dim pData As Solroza.Banking.CBS.CBSData.dFixedMaturityPara
        Try
            pData = New Solroza.Banking.CBS.CBSData.dFixedMaturityPara()
            Return pData.GetTermDepoSchme(Code)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeCodeDescr", gModuleName)
        Finally
            pData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares each column except Actype and currencyCode with its property and writes one
    ''' AddChanges entry per difference, all under one batch number and the working date. Comparison
    ''' is on trimmed text: stored Freq 12 against property "12" logs nothing, while against "6" it
    ''' logs old 12 and new 6.
    ''' </summary>
    Private Sub RecordChanges()
        Dim AuthDate As Object
        Dim code As Short

        Try
            AuthDate = FetchWorkingDate(9999)
            ' A new batch number is taken on every call, even when no field turns out to differ.
            iBatchID = CInt(New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID))
            Dim crnBussObj As New bCurrency
            ' code stays 0 when the currency lookup finds nothing, and that value is passed into
            ' every entry.
            If crnBussObj.GetRecord(CurrenyCode) Then code = crnBussObj.NumCode
            crnBussObj = Nothing

            Dim dbRows As DataTable
            dbRows = rsMain
            Dim Obj As New bChangeHistory
            ' Appending "" turns a Nothing property into an empty string, so Trim cannot fail. A
            ' DBNull column gives "" through ToString, so a null column and an empty property
            ' compare equal.
            If rsMain.Rows(0)("Freq").ToString.Trim <> (Freq & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "Freq", rsMain.Rows(0)("Freq").ToString.Trim, "Old Freq : " + rsMain.Rows(0)("Freq").ToString.Trim, (Freq & "").Trim, "New Freq: " + (Freq & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("NormalPattern").ToString.Trim <> (NormalPattern & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "NormalPattern", rsMain.Rows(0)("NormalPattern").ToString.Trim, "Old NormalPattern : " + rsMain.Rows(0)("NormalPattern").ToString.Trim, (NormalPattern & "").Trim, "New NormalPattern: " + (NormalPattern & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("NormalMonth").ToString.Trim <> (NormalMonth & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "NormalMonth", rsMain.Rows(0)("NormalMonth").ToString.Trim, "Old NormalMonth : " + rsMain.Rows(0)("NormalMonth").ToString.Trim, (NormalMonth & "").Trim, "New NormalMonth: " + (NormalMonth & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("NormalDays").ToString.Trim <> (NormalDays & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "NormalDays", rsMain.Rows(0)("NormalDays").ToString.Trim, "Old NormalDays : " + rsMain.Rows(0)("NormalDays").ToString.Trim, (NormalDays & "").Trim, "New NormalDays: " + (NormalDays & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StaffPattern").ToString.Trim <> (StaffPattern & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffPattern", rsMain.Rows(0)("StaffPattern").ToString.Trim, "Old StaffPattern : " + rsMain.Rows(0)("StaffPattern").ToString.Trim, (StaffPattern & "").Trim, "New StaffPattern: " + (StaffPattern & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StaffMonths").ToString.Trim <> (StaffMonths & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffMonths", rsMain.Rows(0)("StaffMonths").ToString.Trim, "Old StaffMonths : " + rsMain.Rows(0)("StaffMonths").ToString.Trim, (StaffMonths & "").Trim, "New StaffMonths: " + (StaffMonths & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StaffDays").ToString.Trim <> (StaffDays & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffDays", rsMain.Rows(0)("StaffDays").ToString.Trim, "Old StaffDays : " + rsMain.Rows(0)("StaffDays").ToString.Trim, (StaffDays & "").Trim, "New StaffDays: " + (StaffDays & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("SrctznPattern").ToString.Trim <> (SrctznPattern & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "SrctznPattern", rsMain.Rows(0)("SrctznPattern").ToString.Trim, "Old SrctznPattern : " + rsMain.Rows(0)("SrctznPattern").ToString.Trim, (SrctznPattern & "").Trim, "New SrctznPattern: " + (SrctznPattern & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            ' The logged field name is the column StCtznMonth, while the new value comes from the
            ' property SrCtznMonth.
            If rsMain.Rows(0)("StCtznMonth").ToString.Trim <> (SrCtznMonth & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StCtznMonth", rsMain.Rows(0)("StCtznMonth").ToString.Trim, "Old StCtznMonth : " + rsMain.Rows(0)("StCtznMonth").ToString.Trim, (SrCtznMonth & "").Trim, "New StCtznMonth: " + (SrCtznMonth & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StCtznDays").ToString.Trim <> (SrCtznDays & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StCtznDays", rsMain.Rows(0)("StCtznDays").ToString.Trim, "Old StCtznDays : " + rsMain.Rows(0)("StCtznDays").ToString.Trim, (SrCtznDays & "").Trim, "New StCtznDays: " + (SrCtznDays & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If

            If rsMain.Rows(0)("StaffSrCtznPattrn").ToString.Trim <> (StaffSrCtznPattrn & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffSrCtznPattrn", rsMain.Rows(0)("StaffSrCtznPattrn").ToString.Trim, "Old StaffSrCtznPattrn : " + rsMain.Rows(0)("StaffSrCtznPattrn").ToString.Trim, (StaffSrCtznPattrn & "").Trim, "New StaffSrCtznPattrn: " + (StaffSrCtznPattrn & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StaffSrCtznMonth").ToString.Trim <> (StaffSrCtznMonth & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffSrCtznMonth", rsMain.Rows(0)("StaffSrCtznMonth").ToString.Trim, "Old StaffSrCtznMonth : " + rsMain.Rows(0)("StaffSrCtznMonth").ToString.Trim, (StaffSrCtznMonth & "").Trim, "New StaffSrCtznMonth: " + (StaffSrCtznMonth & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            If rsMain.Rows(0)("StaffSrCtznDays").ToString.Trim <> (StaffSrCtznDays & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "StaffSrCtznDays", rsMain.Rows(0)("StaffSrCtznDays").ToString.Trim, "Old StaffSrCtznDays : " + rsMain.Rows(0)("StaffSrCtznDays").ToString.Trim, (StaffSrCtznDays & "").Trim, "New StaffSrCtznDays: " + (StaffSrCtznDays & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If
            ' Status is compared as trimmed text, so values differing only in surrounding spaces
            ' produce no entry.
            If rsMain.Rows(0)("Status").ToString.Trim <> (Status & "").Trim Then
                bDataChanged = True
                Obj.AddChanges(9999, iBatchID, "fixedMaturityPara", "Status", rsMain.Rows(0)("Status").ToString.Trim, "Old Status : " + rsMain.Rows(0)("Status").ToString.Trim, (Status & "").Trim, "New Status: " + (Status & "").Trim, AcType, code, AuthDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AcType, code, Nothing, Nothing)
            End If

            dbRows = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
