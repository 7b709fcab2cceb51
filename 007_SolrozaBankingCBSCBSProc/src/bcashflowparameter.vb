' Holds one cash-flow parameter record: a code, a description, a code type, twelve month-named
' values, twelve matching ...Amt values, five Account values and a ReceiptPayment value. GetRecord
' asks the data-layer dcashflowparameter for a table, keeps it in rsMain and copies its first row
' into the properties. Callers then change properties and call InsertUpdateRecord, which copies
' the properties back into the first row of rsMain and hands the whole table to the data layer to
' save. Because rsMain carries state from the load to the save, an update needs a successful
' GetRecord on the same instance first. On update, each differing field is logged to change
' history under one batch number before the row is overwritten; on insert, a single history entry
' is added after the save.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Public Class bcashflowparameter
    Inherits BusinessCommon
    ''' <summary>
    ''' Filled from the Auto column by FillProperties. InsertUpdateRecord passes the current value
    ''' to the data layer's GetRecord when it reloads the table for an insert, and FillRs writes it
    ''' back into the row.
    ''' </summary>
    Private mvarAuto As Long
    ''' <summary>
    ''' Used as the record identifier in every change-history entry, both the per-field entries in
    ''' RecordChanges and the single insert entry. RecordChanges does not compare Code itself, so a
    ''' changed Code is saved without a history entry for that field.
    ''' </summary>
    Private mvarCode As Long
    Private mvarDescription As String
    ''' <summary>
    ''' Byte, so FillProperties raises an overflow when the stored CodeType lies outside 0 to 255,
    ''' for example 256.
    ''' </summary>
    Private mvarCodeType As Byte
    ''' <summary>
    ''' The twelve month-named values default to 0 when their column is DBNull, and each one is
    ''' compared and logged on its own in RecordChanges.
    ''' </summary>
    Private mvarJanuary As Decimal
    Private mvarFebruary As Decimal
    Private mvarMarch As Decimal
    Private mvarApril As Decimal
    Private mvarMay As Decimal
    Private mvarJune As Decimal
    Private mvarJuly As Decimal
    Private mvarAugust As Decimal
    Private mvarSeptember As Decimal
    Private mvarOctober As Decimal
    Private mvarNovember As Decimal
    Private mvarDecember As Decimal
    ''' <summary>
    ''' The twelve ...Amt values are stored, loaded and change-logged independently of the
    ''' month-named values above. Nothing in this class derives one set from the other.
    ''' </summary>
    Private mvarJanuaryAmt As Decimal
    Private mvarFebruaryAmt As Decimal
    Private mvarMarchAmt As Decimal
    Private mvarAprilAmt As Decimal
    Private mvarMayAmt As Decimal
    Private mvarJuneAmt As Decimal
    Private mvarJulyAmt As Decimal
    Private mvarAugustAmt As Decimal
    Private mvarSeptemberAmt As Decimal
    Private mvarOctoberAmt As Decimal
    Private mvarNovemberAmt As Decimal
    Private mvarDecemberAmt As Decimal
    ''' <summary>
    ''' The five account fields are Doubles, so RecordChanges reads their stored values with
    ''' GetDoubleValue rather than the Decimal helper used for the monthly fields.
    ''' </summary>
    Private mvarAccount1 As Double
    Private mvarAccount2 As Double
    Private mvarAccount3 As Double
    Private mvarAccount4 As Double
    Private mvarAccount5 As Double
    ''' <summary>
    ''' Written only through the Byte-typed ReceiptPayment setter, so it always holds a whole number
    ''' from 0 to 255 despite its Double type.
    ''' </summary>
    Private mvarReceiptPayment As Double

    ''' <summary>
    ''' Module name passed to LANVOVEXError, so every rethrown error carries this class as its source.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bcashflowparameter"

    ''' <summary>
    ''' Besides serving callers, this value becomes the lookup key when an insert reloads the table.
    ''' </summary>
    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property
    Public Property Code() As Long
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Long)
            mvarCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property CodeType() As Byte
        Get
            CodeType = mvarCodeType
        End Get
        Set(ByVal Value As Byte)
            mvarCodeType = Value
        End Set
    End Property

    Public Property January() As Decimal
        Get
            January = mvarJanuary
        End Get
        Set(ByVal Value As Decimal)
            mvarJanuary = Value
        End Set
    End Property
    Public Property JanuaryAmt() As Decimal
        Get
            JanuaryAmt = mvarJanuaryAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarJanuaryAmt = Value
        End Set
    End Property
    Public Property February() As Decimal
        Get
            February = mvarFebruary
        End Get
        Set(ByVal Value As Decimal)
            mvarFebruary = Value
        End Set
    End Property
    Public Property FebruaryAmt() As Decimal
        Get
            FebruaryAmt = mvarFebruaryAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarFebruaryAmt = Value
        End Set
    End Property

    Public Property March() As Decimal
        Get
            March = mvarMarch
        End Get
        Set(ByVal Value As Decimal)
            mvarMarch = Value
        End Set
    End Property
    Public Property MarchAmt() As Decimal
        Get
            MarchAmt = mvarMarchAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMarchAmt = Value
        End Set
    End Property

    Public Property April() As Decimal
        Get
            April = mvarApril
        End Get
        Set(ByVal Value As Decimal)
            mvarApril = Value
        End Set
    End Property
    Public Property AprilAmt() As Decimal
        Get
            AprilAmt = mvarAprilAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarAprilAmt = Value
        End Set
    End Property
    Public Property May() As Decimal
        Get
            May = mvarMay
        End Get
        Set(ByVal Value As Decimal)
            mvarMay = Value
        End Set
    End Property
    Public Property MayAmt() As Decimal
        Get
            MayAmt = mvarMayAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMayAmt = Value
        End Set
    End Property
    Public Property June() As Decimal
        Get
            June = mvarJune
        End Get
        Set(ByVal Value As Decimal)
            mvarJune = Value
        End Set
    End Property
    Public Property JuneAmt() As Decimal
        Get
            JuneAmt = mvarJuneAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarJuneAmt = Value
        End Set
    End Property
    Public Property July() As Decimal
        Get
            July = mvarJuly
        End Get
        Set(ByVal Value As Decimal)
            mvarJuly = Value
        End Set
    End Property
    Public Property JulyAmt() As Decimal
        Get
            JulyAmt = mvarJulyAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarJulyAmt = Value
        End Set
    End Property
    Public Property August() As Decimal
        Get
            August = mvarAugust
        End Get
        Set(ByVal Value As Decimal)
            mvarAugust = Value
        End Set
    End Property
    Public Property AugustAmt() As Decimal
        Get
            AugustAmt = mvarAugustAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarAugustAmt = Value
        End Set
    End Property
    Public Property September() As Decimal
        Get
            September = mvarSeptember
        End Get
        Set(ByVal Value As Decimal)
            mvarSeptember = Value
        End Set
    End Property
    Public Property SeptemberAmt() As Decimal
        Get
            SeptemberAmt = mvarSeptemberAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarSeptemberAmt = Value
        End Set
    End Property
    Public Property October() As Decimal
        Get
            October = mvarOctober
        End Get
        Set(ByVal Value As Decimal)
            mvarOctober = Value
        End Set
    End Property
    Public Property OctoberAmt() As Decimal
        Get
            OctoberAmt = mvarOctoberAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarOctoberAmt = Value
        End Set
    End Property
    Public Property November() As Decimal
        Get
            November = mvarNovember
        End Get
        Set(ByVal Value As Decimal)
            mvarNovember = Value
        End Set
    End Property
    Public Property NovemberAmt() As Decimal
        Get
            NovemberAmt = mvarNovemberAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarNovemberAmt = Value
        End Set
    End Property
    Public Property December() As Decimal
        Get
            December = mvarDecember
        End Get
        Set(ByVal Value As Decimal)
            mvarDecember = Value
        End Set
    End Property

    Public Property DecemberAmt() As Decimal
        Get
            DecemberAmt = mvarDecemberAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarDecemberAmt = Value
        End Set
    End Property

    Public Property Account1() As Double
        Get
            Account1 = mvarAccount1
        End Get
        Set(ByVal Value As Double)
            mvarAccount1 = Value
        End Set
    End Property
    Public Property Account2() As Double
        Get
            Account2 = mvarAccount2
        End Get
        Set(ByVal Value As Double)
            mvarAccount2 = Value
        End Set
    End Property
    Public Property Account3() As Double
        Get
            Account3 = mvarAccount3
        End Get
        Set(ByVal Value As Double)
            mvarAccount3 = Value
        End Set
    End Property
    Public Property Account4() As Double
        Get
            Account4 = mvarAccount4
        End Get
        Set(ByVal Value As Double)
            mvarAccount4 = Value
        End Set
    End Property

    Public Property Account5() As Double
        Get
            Account5 = mvarAccount5
        End Get
        Set(ByVal Value As Double)
            mvarAccount5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Byte view of a Double field. The getter's implicit Double-to-Byte narrowing relies on Option
    ''' Strict Off and cannot overflow, because the setter supplies the only values the field ever
    ''' gets.
    ''' </summary>
    Public Property ReceiptPayment() As Byte
        Get
            ReceiptPayment = mvarReceiptPayment
        End Get
        Set(ByVal Value As Byte)
            mvarReceiptPayment = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty table with no columns and no rows. It gains a row only through GetRecord
    ''' or the insert branch of InsertUpdateRecord, and both FillProperties and FillRs index
    ''' Rows(0), so calling either before that raises an error.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Row being saved. In insert mode it is the freshly added row, which is also Rows(0) because
    ''' the table was cleared just before it was added.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' Copies the first row of rsMain into the properties, turning DBNull into 0, or into an empty
    ''' string for Description. Every listed column must exist in the table, and only row 0 is read
    ''' even when the data layer returns more rows.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' IIf returns Object, and Option Strict Off lets that Object convert implicitly to
                ' the property's type. For example, a DBNull Auto gives 0 and a stored 42 gives
                ' 42. IIf evaluates both branches, which does no harm here because both are plain
                ' column reads.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                ' A DBNull description becomes an empty string, so later string handling in
                ' RecordChanges never sees DBNull through this property.
                Description = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                CodeType = IIf(IsDBNull(.Rows(0).Item("CodeType")), 0, .Rows(0).Item("CodeType"))
                January = IIf(IsDBNull(.Rows(0).Item("January")), 0, .Rows(0).Item("January"))
                February = IIf(IsDBNull(.Rows(0).Item("February")), 0, .Rows(0).Item("February"))
                March = IIf(IsDBNull(.Rows(0).Item("March")), 0, .Rows(0).Item("March"))
                April = IIf(IsDBNull(.Rows(0).Item("April")), 0, .Rows(0).Item("April"))
                May = IIf(IsDBNull(.Rows(0).Item("May")), 0, .Rows(0).Item("May"))
                June = IIf(IsDBNull(.Rows(0).Item("June")), 0, .Rows(0).Item("June"))
                July = IIf(IsDBNull(.Rows(0).Item("July")), 0, .Rows(0).Item("July"))
                August = IIf(IsDBNull(.Rows(0).Item("August")), 0, .Rows(0).Item("August"))
                September = IIf(IsDBNull(.Rows(0).Item("September")), 0, .Rows(0).Item("September"))
                October = IIf(IsDBNull(.Rows(0).Item("October")), 0, .Rows(0).Item("October"))
                November = IIf(IsDBNull(.Rows(0).Item("November")), 0, .Rows(0).Item("November"))
                December = IIf(IsDBNull(.Rows(0).Item("December")), 0, .Rows(0).Item("December"))
                ' The test uses "JanuaryAmt" and the read uses "Januaryamt". DataTable column
                ' lookup by name ignores case when no two columns differ only in case, so both
                ' reach the same column.
                JanuaryAmt = IIf(IsDBNull(.Rows(0).Item("JanuaryAmt")), 0, .Rows(0).Item("Januaryamt"))
                FebruaryAmt = IIf(IsDBNull(.Rows(0).Item("Februaryamt")), 0, .Rows(0).Item("Februaryamt"))
                MarchAmt = IIf(IsDBNull(.Rows(0).Item("Marchamt")), 0, .Rows(0).Item("Marchamt"))
                AprilAmt = IIf(IsDBNull(.Rows(0).Item("Aprilamt")), 0, .Rows(0).Item("Aprilamt"))
                MayAmt = IIf(IsDBNull(.Rows(0).Item("Mayamt")), 0, .Rows(0).Item("Mayamt"))
                JuneAmt = IIf(IsDBNull(.Rows(0).Item("Juneamt")), 0, .Rows(0).Item("Juneamt"))
                JulyAmt = IIf(IsDBNull(.Rows(0).Item("Julyamt")), 0, .Rows(0).Item("Julyamt"))
                AugustAmt = IIf(IsDBNull(.Rows(0).Item("Augustamt")), 0, .Rows(0).Item("Augustamt"))
                SeptemberAmt = IIf(IsDBNull(.Rows(0).Item("Septemberamt")), 0, .Rows(0).Item("Septemberamt"))
                OctoberAmt = IIf(IsDBNull(.Rows(0).Item("Octoberamt")), 0, .Rows(0).Item("Octoberamt"))
                NovemberAmt = IIf(IsDBNull(.Rows(0).Item("Novemberamt")), 0, .Rows(0).Item("Novemberamt"))
                DecemberAmt = IIf(IsDBNull(.Rows(0).Item("Decemberamt")), 0, .Rows(0).Item("Decemberamt"))
                ' Account columns are converted to Double, so a stored value such as 1001 becomes
                ' 1001.0 in the property.
                Account1 = IIf(IsDBNull(.Rows(0).Item("Account1")), 0, .Rows(0).Item("Account1"))
                Account2 = IIf(IsDBNull(.Rows(0).Item("Account2")), 0, .Rows(0).Item("Account2"))
                Account3 = IIf(IsDBNull(.Rows(0).Item("Account3")), 0, .Rows(0).Item("Account3"))
                Account4 = IIf(IsDBNull(.Rows(0).Item("Account4")), 0, .Rows(0).Item("Account4"))
                Account5 = IIf(IsDBNull(.Rows(0).Item("Account5")), 0, .Rows(0).Item("Account5"))
                ' The implicit conversion to Byte is checked. A stored value such as 300 raises an
                ' overflow, which is rethrown through LANVOVEXError.
                ReceiptPayment = IIf(IsDBNull(.Rows(0).Item("ReceiptPayment")), 0, .Rows(0).Item("ReceiptPayment"))
            End With
        Catch ex As Exception
            ' Failures are wrapped with the method name and module name and rethrown. Examples are
            ' a missing column, which raises ArgumentException, or an empty table, which raises
            ' IndexOutOfRangeException at Rows(0).
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the first row of rsMain with the current property values. After this runs the row
    ''' no longer holds the loaded values, so RecordChanges must run before it for the comparison to
    ''' mean anything.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                ' Auto is written like every other column. An inserted row therefore carries
                ' whatever Auto the caller left on the object.
                .Rows(0).Item("Auto") = Auto
                .Rows(0).Item("Code") = Code
                .Rows(0).Item("Description") = Description
                .Rows(0).Item("CodeType") = CodeType
                .Rows(0).Item("January") = January
                .Rows(0).Item("February") = February
                .Rows(0).Item("March") = March
                .Rows(0).Item("April") = April
                .Rows(0).Item("May") = May
                .Rows(0).Item("June") = June
                .Rows(0).Item("July") = July
                .Rows(0).Item("August") = August
                .Rows(0).Item("September") = September
                .Rows(0).Item("October") = October
                .Rows(0).Item("November") = November
                .Rows(0).Item("December") = December
                .Rows(0).Item("Account1") = Account1
                .Rows(0).Item("Account2") = Account2
                .Rows(0).Item("Account3") = Account3
                .Rows(0).Item("Account4") = Account4
                .Rows(0).Item("Account5") = Account5
                ' Only a Byte is ever written here, since that is the ReceiptPayment property's
                ' type.
                .Rows(0).Item("ReceiptPayment") = ReceiptPayment
                .Rows(0).Item("JanuaryAmt") = JanuaryAmt
                .Rows(0).Item("FebruaryAmt") = FebruaryAmt
                .Rows(0).Item("MarchAmt") = MarchAmt
                .Rows(0).Item("AprilAmt") = AprilAmt
                .Rows(0).Item("MayAmt") = MayAmt
                .Rows(0).Item("JuneAmt") = JuneAmt
                .Rows(0).Item("JulyAmt") = JulyAmt
                .Rows(0).Item("AugustAmt") = AugustAmt
                .Rows(0).Item("SeptemberAmt") = SeptemberAmt
                .Rows(0).Item("OctoberAmt") = OctoberAmt
                .Rows(0).Item("NovemberAmt") = NovemberAmt
                .Rows(0).Item("DecemberAmt") = DecemberAmt
            End With
        Catch ex As Exception
            ' Any failure, such as a value the column's type cannot accept, reaches
            ' InsertUpdateRecord wrapped. It propagates from there, so the data layer's save is
            ' never called.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the data layer returned at least one row and the properties were filled
    ''' from the first row. Otherwise it returns the default False and the properties keep whatever
    ''' values they held before. sQuery is passed through unchanged to the data layer.
    ''' </summary>
    Public Function GetRecord(ByVal intAuto As Integer, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim objData As New CBSData.dcashflowparameter
        Try

            objData = New CBSData.dcashflowparameter
            ' rsMain is replaced whether or not a row came back. After a miss it holds the empty
            ' result, and a later InsertUpdateRecord in update mode then fails at Rows(0).
            rsMain = objData.GetRecord(intAuto, sQuery)
            ' Rows.Count converts implicitly to Boolean: 0 rows gives False and any positive count
            ' gives True. For example, 1 row makes the method return True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties and returns whatever the data layer's InsertUpdateRecord
    ''' returns. Any mode other than Insert reuses the row already in rsMain, and only Update also
    ''' logs field-level changes. UpdateMode is not changed here despite being ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dcashflowparameter
        Try

            objData = New CBSData.dcashflowparameter()
            ' Or evaluates both sides. rsMain is Nothing only if an earlier data-layer call
            ' returned Nothing, because the field starts as a new empty table. For an insert, the
            ' table is always refetched so that it has the columns FillRs writes to.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The table is fetched using the current Auto only to obtain its columns. Any rows
                ' it returns are discarded on the next step.
                rsMain = objData.GetRecord(Auto, Nothing)
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Rows.Clear removes the fetched rows outright rather than marking them Deleted.
                ' The save therefore sees only the one added row, and Rows(0) in FillRs refers to
                ' it.
                rsMain.Rows.Clear()
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Update relies on the row loaded by GetRecord still being in rsMain. Its values
                ' are the "old" side of the comparison in RecordChanges.
                dr = rsMain.Rows(0)
            End If
            ' This must come before FillRs. Once FillRs has copied the properties into the row,
            ' every comparison would find equal values and nothing would be logged.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then Call RecordChanges()
            FillRs()
            ' The data layer receives the whole table, holding either the single new row or the
            ' edited loaded row.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Runs after the save, and runs whatever Boolean the save returned, as long as it
                ' did not throw. Code fills several of the identifier arguments, and CorrectedOpr
                ' and CorrectedNode are passed as the caller set them, 0 if never set.
                Call ADDChangeHistory(9999, "cashflowparameter", "Code", Code, "New Pattern " & Code, Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0.0, Nothing, CorrectedNode, 0)
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's list table as is. It does not touch rsMain or any property, so it
    ''' can be called at any point without affecting a pending save.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim objData As New CBSData.dcashflowparameter
            Dim rsLocal As New DataTable
            rsLocal = objData.GetList
            GetList = rsLocal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each tracked column of the loaded row with the matching property and, for each
    ''' difference, records the old and new values through bChangeHistory. All entries from one call
    ''' share one batch number and one working date. Auto and Code are not among the compared
    ''' fields.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim objChangeHistory As bChangeHistory
            Dim dtCurDate As Object
            ' Fetched once per call and stamped on every entry, so all entries from one save carry
            ' the same date.
            dtCurDate = FetchWorkingDate(9999)
            ' Stored in the class field and reused by every AddChanges call below. A number is
            ' drawn even if no field turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                ' One bChangeHistory instance collects all entries for this save.
                objChangeHistory = New bChangeHistory

                ' Both sides are trimmed, and appending an empty string turns a Nothing
                ' description into an empty one. For example, a stored " Rent " and a property
                ' value of "Rent" both become "Rent", so no entry is written.
                If rsMain.Rows(0).Item("Description").ToString.Trim <> (Me.Description & "").Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Description", _
                    rsMain.Rows(0).Item("Description").ToString.Trim, _
                    "Old Description : " & rsMain.Rows(0).Item("Description").ToString.Trim, _
                    (Me.Description & "").Trim, _
                    "New Description: " & (Me.Description & "").Trim, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' Compares the stored CodeType, read through GetShortValue, with the Byte
                ' property. An entry holds the raw old and new values plus "Old CodeType :" and
                ' "New CodeType:" text.
                If GetShortValue(rsMain.Rows(0).Item("CodeType")) <> Me.CodeType Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "CodeType", _
                    GetShortValue(rsMain.Rows(0).Item("CodeType")), _
                    "Old CodeType : " & GetShortValue(rsMain.Rows(0).Item("CodeType")), _
                    Me.CodeType, _
                    "New CodeType: " & Me.CodeType, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' Each month comparison reads the stored column through GetDecimalValue and logs
                ' only when it differs from the property, using the field name both as the column
                ' argument and in the text.
                If GetDecimalValue(rsMain.Rows(0).Item("January")) <> Me.January Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "January", _
                    GetDecimalValue(rsMain.Rows(0).Item("January")), _
                    "Old January : " & GetDecimalValue(rsMain.Rows(0).Item("January")), _
                    Me.January, _
                    "New January: " & Me.January, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("February")) <> Me.February Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "February", _
                    GetDecimalValue(rsMain.Rows(0).Item("February")), _
                    "Old February : " & GetDecimalValue(rsMain.Rows(0).Item("February")), _
                    Me.February, _
                    "New February: " & Me.February, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("March")) <> Me.March Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "March", _
                    GetDecimalValue(rsMain.Rows(0).Item("March")), _
                    "Old March : " & GetDecimalValue(rsMain.Rows(0).Item("March")), _
                    Me.March, _
                    "New March: " & Me.March, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("April")) <> Me.April Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "April", _
                    GetDecimalValue(rsMain.Rows(0).Item("April")), _
                    "Old April : " & GetDecimalValue(rsMain.Rows(0).Item("April")), _
                    Me.April, _
                    "New April: " & Me.April, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("May")) <> Me.May Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "May", _
                    GetDecimalValue(rsMain.Rows(0).Item("May")), _
                    "Old May : " & GetDecimalValue(rsMain.Rows(0).Item("May")), _
                    Me.May, _
                    "New May: " & Me.May, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("June")) <> Me.June Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "June", _
                    GetDecimalValue(rsMain.Rows(0).Item("June")), _
                    "Old June : " & GetDecimalValue(rsMain.Rows(0).Item("June")), _
                    Me.June, _
                    "New June: " & Me.June, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("July")) <> Me.July Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "July", _
                    GetDecimalValue(rsMain.Rows(0).Item("July")), _
                    "Old July : " & GetDecimalValue(rsMain.Rows(0).Item("July")), _
                    Me.July, _
                    "New July: " & Me.July, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("August")) <> Me.August Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "August", _
                    GetDecimalValue(rsMain.Rows(0).Item("August")), _
                    "Old August : " & GetDecimalValue(rsMain.Rows(0).Item("August")), _
                    Me.August, _
                    "New August: " & Me.August, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("September")) <> Me.September Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "September", _
                    GetDecimalValue(rsMain.Rows(0).Item("September")), _
                    "Old September : " & GetDecimalValue(rsMain.Rows(0).Item("September")), _
                    Me.September, _
                    "New September: " & Me.September, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If


                ' Same pattern for October through December. Each month is logged separately, so
                ' changing three months in one save gives three entries in the same batch.
                If GetDecimalValue(rsMain.Rows(0).Item("October")) <> Me.October Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "October", _
                    GetDecimalValue(rsMain.Rows(0).Item("October")), _
                    "Old October : " & GetDecimalValue(rsMain.Rows(0).Item("October")), _
                    Me.October, _
                    "New October: " & Me.October, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("November")) <> Me.November Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "November", _
                    GetDecimalValue(rsMain.Rows(0).Item("November")), _
                    "Old November : " & GetDecimalValue(rsMain.Rows(0).Item("November")), _
                    Me.November, _
                    "New November: " & Me.November, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("December")) <> Me.December Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "December", _
                    GetDecimalValue(rsMain.Rows(0).Item("December")), _
                    "Old December : " & GetDecimalValue(rsMain.Rows(0).Item("December")), _
                    Me.December, _
                    "New December: " & Me.December, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' The account values are compared as Doubles read through GetDoubleValue, with the
                ' same entry layout as the monthly fields.
                If GetDoubleValue(rsMain.Rows(0).Item("Account1")) <> Me.Account1 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Account1", _
                    GetDoubleValue(rsMain.Rows(0).Item("Account1")), _
                    "Old Account1 : " & GetDoubleValue(rsMain.Rows(0).Item("Account1")), _
                    Me.Account1, _
                    "New Account1: " & Me.Account1, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDoubleValue(rsMain.Rows(0).Item("Account2")) <> Me.Account2 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Account2", _
                    GetDoubleValue(rsMain.Rows(0).Item("Account2")), _
                    "Old Account2 : " & GetDoubleValue(rsMain.Rows(0).Item("Account2")), _
                    Me.Account2, _
                    "New Account2: " & Me.Account2, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDoubleValue(rsMain.Rows(0).Item("Account3")) <> Me.Account3 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Account3", _
                    GetDoubleValue(rsMain.Rows(0).Item("Account3")), _
                    "Old Account3 : " & GetDoubleValue(rsMain.Rows(0).Item("Account3")), _
                    Me.Account3, _
                    "New Account3: " & Me.Account3, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDoubleValue(rsMain.Rows(0).Item("Account4")) <> Me.Account4 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Account4", _
                    GetDoubleValue(rsMain.Rows(0).Item("Account4")), _
                    "Old Account4 : " & GetDoubleValue(rsMain.Rows(0).Item("Account4")), _
                    Me.Account4, _
                    "New Account4: " & Me.Account4, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDoubleValue(rsMain.Rows(0).Item("Account5")) <> Me.Account5 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "Account5", _
                    GetDoubleValue(rsMain.Rows(0).Item("Account5")), _
                    "Old Account5 : " & GetDoubleValue(rsMain.Rows(0).Item("Account5")), _
                    Me.Account5, _
                    "New Account5: " & Me.Account5, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' The stored value is read through GetShortValue and compared with the Byte
                ' property. For example, a stored 1 and a new value of 2 produce one entry with
                ' old 1 and new 2.
                If GetShortValue(rsMain.Rows(0).Item("ReceiptPayment")) <> Me.ReceiptPayment Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "ReceiptPayment", _
                    GetShortValue(rsMain.Rows(0).Item("ReceiptPayment")), _
                    "Old ReceiptPayment : " & GetShortValue(rsMain.Rows(0).Item("ReceiptPayment")), _
                    Me.ReceiptPayment, _
                    "New ReceiptPayment: " & Me.ReceiptPayment, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' The ...Amt columns are checked after the account and ReceiptPayment fields,
                ' using the same Decimal comparison as the month-named values.
                If GetDecimalValue(rsMain.Rows(0).Item("JanuaryAmt")) <> Me.JanuaryAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "JanuaryAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("JanuaryAmt")), _
                    "Old JanuaryAmt : " & GetDecimalValue(rsMain.Rows(0).Item("JanuaryAmt")), _
                    Me.JanuaryAmt, _
                    "New JanuaryAmt: " & Me.JanuaryAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("FebruaryAmt")) <> Me.FebruaryAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "FebruaryAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("FebruaryAmt")), _
                    "Old FebruaryAmt : " & GetDecimalValue(rsMain.Rows(0).Item("FebruaryAmt")), _
                    Me.FebruaryAmt, _
                    "New FebruaryAmt: " & Me.FebruaryAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If


                If GetDecimalValue(rsMain.Rows(0).Item("MarchAmt")) <> Me.MarchAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "MarchAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("MarchAmt")), _
                    "Old MarchAmt : " & GetDecimalValue(rsMain.Rows(0).Item("MarchAmt")), _
                    Me.MarchAmt, _
                    "New MarchAmt: " & Me.MarchAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("AprilAmt")) <> Me.AprilAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "AprilAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("AprilAmt")), _
                    "Old AprilAmt : " & GetDecimalValue(rsMain.Rows(0).Item("AprilAmt")), _
                    Me.AprilAmt, _
                    "New AprilAmt: " & Me.AprilAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("MayAmt")) <> Me.MayAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "MayAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("MayAmt")), _
                    "Old MayAmt : " & GetDecimalValue(rsMain.Rows(0).Item("MayAmt")), _
                    Me.MayAmt, _
                    "New MayAmt: " & Me.MayAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("JuneAmt")) <> Me.JuneAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "JuneAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("JuneAmt")), _
                    "Old JuneAmt : " & GetDecimalValue(rsMain.Rows(0).Item("JuneAmt")), _
                    Me.JuneAmt, _
                    "New JuneAmt: " & Me.JuneAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("JulyAmt")) <> Me.JulyAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "JulyAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("JulyAmt")), _
                    "Old JulyAmt : " & GetDecimalValue(rsMain.Rows(0).Item("JulyAmt")), _
                    Me.JulyAmt, _
                    "New JulyAmt: " & Me.JulyAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("AugustAmt")) <> Me.AugustAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "AugustAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("AugustAmt")), _
                    "Old AugustAmt : " & GetDecimalValue(rsMain.Rows(0).Item("AugustAmt")), _
                    Me.AugustAmt, _
                    "New AugustAmt: " & Me.AugustAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("SeptemberAmt")) <> Me.SeptemberAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "SeptemberAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("SeptemberAmt")), _
                    "Old SeptemberAmt : " & GetDecimalValue(rsMain.Rows(0).Item("SeptemberAmt")), _
                    Me.SeptemberAmt, _
                    "New SeptemberAmt: " & Me.SeptemberAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("OctoberAmt")) <> Me.OctoberAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "OctoberAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("OctoberAmt")), _
                    "Old OctoberAmt : " & GetDecimalValue(rsMain.Rows(0).Item("OctoberAmt")), _
                    Me.OctoberAmt, _
                    "New OctoberAmt: " & Me.OctoberAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                If GetDecimalValue(rsMain.Rows(0).Item("NovemberAmt")) <> Me.NovemberAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "NovemberAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("NovemberAmt")), _
                    "Old NovemberAmt : " & GetDecimalValue(rsMain.Rows(0).Item("NovemberAmt")), _
                    Me.NovemberAmt, _
                    "New NovemberAmt: " & Me.NovemberAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If

                ' Last tracked column. Any column added to FillRs needs its own block here to get
                ' history entries on update.
                If GetDecimalValue(rsMain.Rows(0).Item("DecemberAmt")) <> Me.DecemberAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, iBatchID, "cashflowparameter", "DecemberAmt", _
                    GetDecimalValue(rsMain.Rows(0).Item("DecemberAmt")), _
                    "Old DecemberAmt : " & GetDecimalValue(rsMain.Rows(0).Item("DecemberAmt")), _
                    Me.DecemberAmt, _
                    "New DecemberAmt: " & Me.DecemberAmt, _
                    Me.Code, 0, dtCurDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0.0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            ' If fetching the date or batch number, or any AddChanges call, throws, the exception
            ' leaves through InsertUpdateRecord's handler. FillRs and the save then do not run,
            ' although entries added before the failure were already passed to bChangeHistory.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Batch number shared by all entries of the current RecordChanges call. It is overwritten on
    ''' each call.
    ''' </summary>
    Dim iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared field differs.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Set by the caller before InsertUpdateRecord and passed twice into each history entry, both
    ''' the per-field entries and the insert entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    ''' <summary>
    ''' Set by the caller before InsertUpdateRecord and passed into each history entry. The insert
    ''' entry uses it in two argument positions.
    ''' </summary>
    Public CorrectedNode As Integer
End Class
