''' <summary>
''' Holds one NPA parameter record in memory and moves it between its properties and a DataTable
''' supplied by CBSData.diNPAParameter. GetRecord or GetRecordByCode loads rsMain and copies its
''' first row into the fields through FillProperties. Callers then change properties and call
''' InsertUpdateRecord. For an update, RecordChanges compares the stored row with the properties and
''' logs each difference to change history; FillRs then writes the properties into that row and the
''' table goes to the data layer. Row 0 of rsMain is the state all these methods share, so a load
''' must come before an update.
''' </summary>
Public Class biNPAParameter
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every method except InsertUpdateRecord, which passes
    ''' the shorter "NPAParameter".
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.biNPAParameter"

    ''' <summary>
    ''' Backing field of Auto_Renamed, filled from the Auto column. Every change-history entry uses
    ''' it as the record reference, and InsertUpdateRecord uses it as the key when nothing is
    ''' loaded. FillRs never writes it back to the table.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarCode As Short
    Private mvarClassification As String
    Private mvarStartRangeInstallment As Integer
    Private mvarEndRangeInstallment As Integer
    Private mvarStartRangeInterest As Integer
    Private mvarEndRangeInterest As Integer
    Private mvarStartAcType As Short
    Private mvarEndAcType As Short
    Private mvarAmtProRate As Decimal
    Private mvarIntProRate As Decimal
    Private mvarStartAmount As Decimal
    Private mvarEndAmount As Decimal
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value when the column is null. FillRs turns Nothing,
    ''' DBNull or any non-date value into DBNull before saving.
    ''' </summary>
    Private mvarCreatDate As Object 'Date
    ''' <summary>
    ''' Operator id. FillRs saves 0 as NULL, and RecordChanges passes this value twice as the
    ''' operator arguments of each history entry.
    ''' </summary>
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Object for the same reason as mvarCreatDate, and saved under the same rule.
    ''' </summary>
    Private mvarAuthoriseDate As Object 'Date
    ''' <summary>
    ''' FillRs saves 0 as NULL and FillProperties reads NULL back as 0, so 0 and NULL are the same
    ''' state for this field; StdAssets below follows the same rule.
    ''' </summary>
    Private mvarStatus As Short
    Private mvarStdAssets As Short
    Private mvarMarkAcAsNPA As Short
    Private mvarDrIntIndicator As Short
    Private mvarPnlIntIndicator As Short
    Private mvarIntProvFreq As Short
    Private mvarPrinProvFreq As Short
    Private mvarPrinProvOn As Short
    Private mvarUnSecAmtProvRate As Decimal
    ''' <summary>
    ''' Backs the ReverseNotRequired property and the ReverseNotRequired column despite the shorter
    ''' field name.
    ''' </summary>
    Private mvarReverseNoRequired As Short
    Private mvarNPADateAsPerStartRange As Short
    Private mvarStartRangeReceivable As Integer
    Private mvarEndRangeReceivable As Integer
    Private mvarPrinProvReqd As Short
    Private mvarInstallmentsForProjection As Integer
    Private mvarNPASubCode As Short


    ''' <summary>
    ''' Table from the data layer whose first row holds the stored record. GetRecord or
    ''' GetRecordByCode loads it, RecordChanges reads it as the old values, FillRs overwrites it and
    ''' the data layer receives it on save.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Copied into each change-history entry written by RecordChanges and InsertUpdateRecord. The
    ''' class never sets it, so callers assign it before saving.
    ''' </summary>
    Public CorrectedNode As Integer

    Public Property StartRangeReceivable() As Integer
        Get
            StartRangeReceivable = mvarStartRangeReceivable
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeReceivable = Value
        End Set
    End Property

    Public Property EndRangeReceivable() As Integer
        Get
            EndRangeReceivable = mvarEndRangeReceivable
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeReceivable = Value
        End Set
    End Property

    Public Property ReverseNotRequired() As Short
        Get
            ReverseNotRequired = mvarReverseNoRequired
        End Get
        Set(ByVal Value As Short)
            mvarReverseNoRequired = Value
        End Set
    End Property

    Public Property NPADateAsPerStartRange() As Short
        Get
            NPADateAsPerStartRange = mvarNPADateAsPerStartRange
        End Get
        Set(ByVal Value As Short)
            mvarNPADateAsPerStartRange = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the record. After a successful save it is refreshed from row 0 by FillProperties, so
    ''' it reflects whatever Auto value the saved row holds.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Classification() As String
        Get
            Classification = mvarClassification
        End Get
        Set(ByVal Value As String)
            mvarClassification = Value
        End Set
    End Property

    Public Property StartRangeInstallment() As Integer
        Get
            StartRangeInstallment = mvarStartRangeInstallment
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeInstallment = Value
        End Set
    End Property

    Public Property EndRangeInstallment() As Integer
        Get
            EndRangeInstallment = mvarEndRangeInstallment
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeInstallment = Value
        End Set
    End Property

    Public Property StartRangeInterest() As Integer
        Get
            StartRangeInterest = mvarStartRangeInterest
        End Get
        Set(ByVal Value As Integer)
            mvarStartRangeInterest = Value
        End Set
    End Property

    Public Property EndRangeInterest() As Integer
        Get
            EndRangeInterest = mvarEndRangeInterest
        End Get
        Set(ByVal Value As Integer)
            mvarEndRangeInterest = Value
        End Set
    End Property

    Public Property StartAcType() As Short
        Get
            StartAcType = mvarStartAcType
        End Get
        Set(ByVal Value As Short)
            mvarStartAcType = Value
        End Set
    End Property

    Public Property EndAcType() As Short
        Get
            EndAcType = mvarEndAcType
        End Get
        Set(ByVal Value As Short)
            mvarEndAcType = Value
        End Set
    End Property

    Public Property AmtProRate() As Decimal
        Get
            AmtProRate = mvarAmtProRate
        End Get
        Set(ByVal Value As Decimal)
            mvarAmtProRate = Value
        End Set
    End Property

    Public Property IntProRate() As Decimal
        Get
            IntProRate = mvarIntProRate
        End Get
        Set(ByVal Value As Decimal)
            mvarIntProRate = Value
        End Set
    End Property

    Public Property StartAmount() As Decimal
        Get
            StartAmount = mvarStartAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarStartAmount = Value
        End Set
    End Property

    Public Property EndAmount() As Decimal
        Get
            EndAmount = mvarEndAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarEndAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any object. Only a value IsDate accepts survives FillRs; for example the string
    ''' "abc" is stored as NULL.
    ''' </summary>
    Public Property CreatDate() As Object 'Date
        Get
            CreatDate = mvarCreatDate
        End Get
        Set(ByVal Value As Object)
            mvarCreatDate = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoriseDate() As Object 'Date
        Get
            AuthoriseDate = mvarAuthoriseDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoriseDate = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property StdAssets() As Short
        Get
            StdAssets = mvarStdAssets
        End Get
        Set(ByVal Value As Short)
            mvarStdAssets = Value
        End Set
    End Property

    Public Property MarkAcAsNPA() As Short
        Get
            MarkAcAsNPA = mvarMarkAcAsNPA
        End Get
        Set(ByVal Value As Short)
            mvarMarkAcAsNPA = Value
        End Set
    End Property

    Public Property DrIntIndicator() As Short
        Get
            DrIntIndicator = mvarDrIntIndicator
        End Get
        Set(ByVal Value As Short)
            mvarDrIntIndicator = Value
        End Set
    End Property

    Public Property PnlIntIndicator() As Short
        Get
            PnlIntIndicator = mvarPnlIntIndicator
        End Get
        Set(ByVal Value As Short)
            mvarPnlIntIndicator = Value
        End Set
    End Property

    Public Property IntProvFreq() As Short
        Get
            IntProvFreq = mvarIntProvFreq
        End Get
        Set(ByVal Value As Short)
            mvarIntProvFreq = Value
        End Set
    End Property

    Public Property PrinProvFreq() As Short
        Get
            PrinProvFreq = mvarPrinProvFreq
        End Get
        Set(ByVal Value As Short)
            mvarPrinProvFreq = Value
        End Set
    End Property

    Public Property PrinProvReqd() As Short
        Get
            PrinProvReqd = mvarPrinProvReqd
        End Get
        Set(ByVal Value As Short)
            mvarPrinProvReqd = Value
        End Set
    End Property
    Public Property PrinProvOn() As Short
        Get
            PrinProvOn = mvarPrinProvOn
        End Get
        Set(ByVal Value As Short)
            mvarPrinProvOn = Value
        End Set
    End Property

    Public Property UnSecAmtProvRate() As Decimal
        Get
            UnSecAmtProvRate = mvarUnSecAmtProvRate
        End Get
        Set(ByVal Value As Decimal)
            mvarUnSecAmtProvRate = Value
        End Set
    End Property

    Public Property InstallmentsForProjection() As Integer
        Get
            Return mvarInstallmentsForProjection
        End Get
        Set(ByVal Value As Integer)
            mvarInstallmentsForProjection = Value
        End Set
    End Property

    Public Property NPASubCode() As Short
        Get
            NPASubCode = mvarNPASubCode
        End Get
        Set(ByVal Value As Short)
            mvarNPASubCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields and replaces each NULL column with 0, an empty
    ''' string, or DBNull.Value for the two date columns. rsMain must hold at least one row, because
    ''' Rows(0) on an empty table throws. Values are narrowed implicitly, so a column value that
    ''' does not fit the target type, such as 40000 for a Short, raises an overflow error.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            ' IIf evaluates both branches, which does no harm here because each branch only reads
            ' the same column.
            Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
            Classification = IIf(IsDBNull(.Rows(0)("Classification")), "", .Rows(0)("Classification"))
            StartRangeInstallment = IIf(IsDBNull(.Rows(0)("StartRangeInstallment")), 0, .Rows(0)("StartRangeInstallment"))
            EndRangeInstallment = IIf(IsDBNull(.Rows(0)("EndRangeInstallment")), 0, .Rows(0)("EndRangeInstallment"))
            StartRangeInterest = IIf(IsDBNull(.Rows(0)("StartRangeInterest")), 0, .Rows(0)("StartRangeInterest"))
            EndRangeInterest = IIf(IsDBNull(.Rows(0)("EndRangeInterest")), 0, .Rows(0)("EndRangeInterest"))
            StartAcType = IIf(IsDBNull(.Rows(0)("StartAcType")), 0, .Rows(0)("StartAcType"))
            EndAcType = IIf(IsDBNull(.Rows(0)("EndAcType")), 0, .Rows(0)("EndAcType"))
            AmtProRate = IIf(IsDBNull(.Rows(0)("AmtProRate")), 0, .Rows(0)("AmtProRate"))
            IntProRate = IIf(IsDBNull(.Rows(0)("IntProRate")), 0, .Rows(0)("IntProRate"))
            StartAmount = IIf(IsDBNull(.Rows(0)("StartAmount")), 0, .Rows(0)("StartAmount"))
            EndAmount = IIf(IsDBNull(.Rows(0)("EndAmount")), 0, .Rows(0)("EndAmount"))
            ' Date columns keep DBNull.Value instead of a default date, so an unset date stays
            ' distinguishable from a real one.
            CreatDate = IIf(IsDBNull(.Rows(0)("CreatDate")), DBNull.Value, .Rows(0)("CreatDate"))
            Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
            AuthoriseDate = IIf(IsDBNull(.Rows(0)("AuthoriseDate")), DBNull.Value, .Rows(0)("AuthoriseDate"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            StdAssets = IIf(IsDBNull(.Rows(0)("StdAssets")), 0, .Rows(0)("StdAssets"))
            MarkAcAsNPA = IIf(IsDBNull(.Rows(0)("MarkAcAsNPA")), 0, .Rows(0)("MarkAcAsNPA"))
            DrIntIndicator = IIf(IsDBNull(.Rows(0)("DrIntIndicator")), 0, .Rows(0)("DrIntIndicator"))
            PnlIntIndicator = IIf(IsDBNull(.Rows(0)("PnlIntIndicator")), 0, .Rows(0)("PnlIntIndicator"))
            IntProvFreq = IIf(IsDBNull(.Rows(0)("IntProvFreq")), 0, .Rows(0)("IntProvFreq"))
            PrinProvFreq = IIf(IsDBNull(.Rows(0)("PrinProvFreq")), 0, .Rows(0)("PrinProvFreq"))
            ' These four assign the fields directly. The matching properties have plain setters,
            ' so the result is the same as going through them.
            mvarPrinProvReqd = IIf(IsDBNull(.Rows(0)("PrinProvReqd")), 0, .Rows(0)("PrinProvReqd"))
            mvarPrinProvOn = IIf(IsDBNull(.Rows(0)("PrinProvOn")), 0, .Rows(0)("PrinProvOn"))
            mvarUnSecAmtProvRate = IIf(IsDBNull(.Rows(0)("UnSecAmtProvRate")), 0, .Rows(0)("UnSecAmtProvRate"))
            mvarInstallmentsForProjection = IIf(IsDBNull(.Rows(0)("InstallmentsForProjection")), 0, .Rows(0)("InstallmentsForProjection"))
            ReverseNotRequired = IIf(IsDBNull(.Rows(0)("ReverseNotRequired")), 0, .Rows(0)("ReverseNotRequired"))
            NPASubCode = IIf(IsDBNull(.Rows(0)("NPASubCode")), 0, .Rows(0)("NPASubCode"))
            StartRangeReceivable = IIf(IsDBNull(.Rows(0)("StartRangeReceivable")), 0, .Rows(0)("StartRangeReceivable"))
            EndRangeReceivable = IIf(IsDBNull(.Rows(0)("EndRangeReceivable")), 0, .Rows(0)("EndRangeReceivable"))
            ' RecordChanges does not read this column into a local like the others; it reads it
            ' from the row through GetShortValue.
            NPADateAsPerStartRange = IIf(IsDBNull(.Rows(0)("NPADateAsPerStartRange")), 0, .Rows(0)("NPADateAsPerStartRange"))
        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, ready for the data layer. The Auto column is not
    ''' touched, so the row keeps its stored key. Date columns get DBNull unless they hold a real
    ''' date. Operator, Supervisor, Status and StdAssets map 0 to NULL, and every other numeric
    ''' field, 0 included, is written as is.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("Code") = Code
            .Rows(0)("Classification") = Classification
            .Rows(0)("StartRangeInstallment") = StartRangeInstallment
            .Rows(0)("EndRangeInstallment") = EndRangeInstallment
            .Rows(0)("StartRangeInterest") = StartRangeInterest
            .Rows(0)("EndRangeInterest") = EndRangeInterest
            .Rows(0)("StartAcType") = StartAcType
            .Rows(0)("EndAcType") = EndAcType
            .Rows(0)("AmtProRate") = AmtProRate
            .Rows(0)("IntProRate") = IntProRate
            .Rows(0)("StartAmount") = StartAmount
            .Rows(0)("EndAmount") = EndAmount
            ' Example: CreatDate set to Nothing, to DBNull.Value or to the string "abc" stores
            ' NULL each time; only a value IsDate accepts is stored.
            .Rows(0)("CreatDate") = IIf(IsNothing(CreatDate) OrElse IsDBNull(CreatDate) OrElse Not IsDate(CreatDate), DBNull.Value, CreatDate)
            ' Example: Operator_Renamed 0 stores NULL and 57 stores 57. FillProperties turns NULL
            ' back into 0, so a load and save round trip gives the same values.
            .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0)("AuthoriseDate") = IIf(IsNothing(AuthoriseDate) OrElse IsDBNull(AuthoriseDate) OrElse Not IsDate(AuthoriseDate), DBNull.Value, AuthoriseDate)
            .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0)("StdAssets") = IIf(StdAssets = 0, DBNull.Value, StdAssets)
            .Rows(0)("MarkAcAsNPA") = mvarMarkAcAsNPA
            .Rows(0)("DrIntIndicator") = mvarDrIntIndicator
            .Rows(0)("PnlIntIndicator") = mvarPnlIntIndicator
            .Rows(0)("IntProvFreq") = mvarIntProvFreq
            .Rows(0)("PrinProvFreq") = mvarPrinProvFreq
            .Rows(0)("PrinProvReqd") = mvarPrinProvReqd
            .Rows(0)("PrinProvOn") = mvarPrinProvOn
            .Rows(0)("UnSecAmtProvRate") = mvarUnSecAmtProvRate
            .Rows(0)("InstallmentsForProjection") = mvarInstallmentsForProjection
            .Rows(0)("ReverseNotRequired") = mvarReverseNoRequired
            .Rows(0)("NPADateAsPerStartRange") = mvarNPADateAsPerStartRange
            .Rows(0)("NPASubCode") = mvarNPASubCode
            .Rows(0)("StartRangeReceivable") = mvarStartRangeReceivable
            .Rows(0)("EndRangeReceivable") = mvarEndRangeReceivable
        End With
    End Sub



    ''' <summary>
    ''' Loads the record with this Auto into rsMain and the properties. It returns True only when a
    ''' row was found. Errors are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Integer) As Boolean
        Try
            Dim dXXX As New CBSData.diNPAParameter
            ' rsMain is replaced even when no row comes back, so a later save works on this new,
            ' possibly empty, table.
            rsMain = dXXX.GetRecord(iAuto)
            ' A nonzero row count converts to True. With 0 rows the properties keep their previous
            ' values and the function returns its default, False.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
            ' Runs only on the normal path; when an exception is thrown the catch block takes
            ' over.
            dXXX = Nothing
        Catch ex As Exception
            ' The exception is wrapped with the method and module names and rethrown, so a failed
            ' lookup never shows up as False; False means only that no row matched.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Saves the current property values and returns the data layer's result. Insert appends a
    ''' blank row, and any other mode first logs field changes through RecordChanges. FillRs then
    ''' fills row 0, and diNPAParameter.InsertUpdateRecord stores the table. A True result reloads
    ''' the properties from row 0. Exceptions are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim dXXX As CBSData.diNPAParameter
        Try
            dXXX = New CBSData.diNPAParameter

            ' When nothing is loaded yet, the record for the current Auto_Renamed is fetched. This
            ' gives rsMain the table's columns and, for an update, the stored values that
            ' RecordChanges compares against.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Auto_Renamed)
            End If


            ' FillRs always writes Rows(0), so the appended row is the one filled only when rsMain
            ' held no rows before it. For example, after GetRecord with an Auto that matched
            ' nothing, the new row becomes row 0.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim rw As DataRow
                rw = rsMain.NewRow
                rsMain.Rows.Add(rw)
            Else
                ' Must run before FillRs, because it reads the old values from row 0 and FillRs
                ' overwrites them.
                RecordChanges()
            End If
            FillRs()
            ' The data layer receives the whole table, and its Boolean becomes this method's
            ' result.
            InsertUpdateRecord = dXXX.InsertUpdateRecord(rsMain)
            dXXX = Nothing
            ' Reloading copies back any value the data layer left in row 0, so fields such as
            ' Auto_Renamed match the saved row.
            If InsertUpdateRecord Then FillProperties()
            ' The insert history entry is written whenever the mode is Insert, whether or not the
            ' save returned True. It uses module 9999 and the Auto_Renamed key, passes the
            ' operator as both user arguments, and leaves one optional argument at its default.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then ADDChangeHistory(9999, "iNPAParameter", "Auto", Auto_Renamed, "New NPA Parameter" & Auto_Renamed, Auto_Renamed, 0, Operator_Renamed, Operator_Renamed, , CorrectedNode, Auto_Renamed)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", "NPAParameter")
        Finally
            ' Releases dXXX on every exit path, including after a thrown error.
            dXXX = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compares the stored values in row 0 of rsMain with the current properties and adds one
    ''' change-history entry for each field that differs, all under one batch id. NULL columns read
    ''' as 0 or an empty string, so a change from NULL to 0 is not recorded. The date, Operator and
    ''' Supervisor fields are not compared at all.
    ''' </summary>
    Private Sub RecordChanges()
        Try

            Dim sModuleName As Short = 9999
            ' Working date for module 9999, passed as the date argument of every AddChanges call
            ' below.
            Dim dXXX As Object = FetchWorkingDate(sModuleName)
            Dim OldCode As Short
            Dim OldClassification As String
            Dim OldStartRangeInstallment As Integer
            Dim OldEndRangeInstallment As Integer
            Dim OldStartRangeInterest As Integer
            Dim OldEndRangeInterest As Integer
            Dim OldStartAcType As Short
            Dim OldEndAcType As Short
            Dim OldAmtProRate As Decimal
            Dim OldIntProRate As Decimal
            Dim OldStartAmount As Decimal
            Dim OldEndAmount As Decimal
            Dim OldStatus As Short
            Dim OldStdAssets As Short
            Dim OldMarkAcAsNPA As Short
            Dim OldDrIntIndicator As Short
            Dim OldPnlIntIndicator As Short
            Dim OldIntProvFreq As Short
            Dim OldPrinProvFreq As Short
            Dim OldPrinProvReqd As Short
            Dim OldPrinProvOn As Short
            Dim OldUnSecAmtProvRate As Decimal
            Dim OldInstallmentsForProjection As Integer
            Dim OldReverseNoRequired As Short
            Dim OldNPASubCode As Short
            Dim OldStartRangeReceivable As Integer
            Dim OldEndRangeReceivable As Integer

            Dim bolDataChanged As Boolean
            Dim xRNT As New bRunningNumbers()
            ' The batch id is drawn before any comparison, so each update consumes one number even
            ' when no field changed. Every entry from this call shares it.
            Dim xAuto As Integer = xRNT.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                ' Old values come from row 0 as loaded. They reflect the stored record only
                ' because this method runs before FillRs.
                OldCode = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
                OldClassification = IIf(IsDBNull(.Rows(0)("Classification")), "", .Rows(0)("Classification"))
                OldStartRangeInstallment = IIf(IsDBNull(.Rows(0)("StartRangeInstallment")), 0, .Rows(0)("StartRangeInstallment"))
                OldEndRangeInstallment = IIf(IsDBNull(.Rows(0)("EndRangeInstallment")), 0, .Rows(0)("EndRangeInstallment"))
                OldStartRangeInterest = IIf(IsDBNull(.Rows(0)("StartRangeInterest")), 0, .Rows(0)("StartRangeInterest"))
                OldEndRangeInterest = IIf(IsDBNull(.Rows(0)("EndRangeInterest")), 0, .Rows(0)("EndRangeInterest"))
                OldStartAcType = IIf(IsDBNull(.Rows(0)("StartAcType")), 0, .Rows(0)("StartAcType"))
                OldEndAcType = IIf(IsDBNull(.Rows(0)("EndAcType")), 0, .Rows(0)("EndAcType"))
                OldAmtProRate = IIf(IsDBNull(.Rows(0)("AmtProRate")), 0, .Rows(0)("AmtProRate"))
                OldIntProRate = IIf(IsDBNull(.Rows(0)("IntProRate")), 0, .Rows(0)("IntProRate"))
                OldStartAmount = IIf(IsDBNull(.Rows(0)("StartAmount")), 0, .Rows(0)("StartAmount"))
                OldEndAmount = IIf(IsDBNull(.Rows(0)("EndAmount")), 0, .Rows(0)("EndAmount"))
                OldStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                OldStdAssets = IIf(IsDBNull(.Rows(0)("StdAssets")), 0, .Rows(0)("StdAssets"))
                OldMarkAcAsNPA = IIf(IsDBNull(.Rows(0)("MarkAcAsNPA")), 0, .Rows(0)("MarkAcAsNPA"))
                OldDrIntIndicator = IIf(IsDBNull(.Rows(0)("DrIntIndicator")), 0, .Rows(0)("DrIntIndicator"))
                OldPnlIntIndicator = IIf(IsDBNull(.Rows(0)("PnlIntIndicator")), 0, .Rows(0)("PnlIntIndicator"))
                OldIntProvFreq = IIf(IsDBNull(.Rows(0)("IntProvFreq")), 0, .Rows(0)("IntProvFreq"))
                OldPrinProvFreq = IIf(IsDBNull(.Rows(0)("PrinProvFreq")), 0, .Rows(0)("PrinProvFreq"))
                OldPrinProvReqd = IIf(IsDBNull(.Rows(0)("PrinProvReqd")), 0, .Rows(0)("PrinProvReqd"))
                OldPrinProvOn = IIf(IsDBNull(.Rows(0)("PrinProvOn")), 0, .Rows(0)("PrinProvOn"))
                OldUnSecAmtProvRate = IIf(IsDBNull(.Rows(0)("UnSecAmtProvRate")), 0, .Rows(0)("UnSecAmtProvRate"))
                OldInstallmentsForProjection = IIf(IsDBNull(.Rows(0)("InstallmentsForProjection")), 0, .Rows(0)("InstallmentsForProjection"))
                OldReverseNoRequired = IIf(IsDBNull(.Rows(0)("ReverseNotRequired")), 0, .Rows(0)("ReverseNotRequired"))
                OldNPASubCode = IIf(IsDBNull(.Rows(0)("NPASubCode")), 0, .Rows(0)("NPASubCode"))
                OldStartRangeReceivable = IIf(IsDBNull(.Rows(0)("StartRangeReceivable")), 0, .Rows(0)("StartRangeReceivable"))
                OldEndRangeReceivable = IIf(IsDBNull(.Rows(0)("EndRangeReceivable")), 0, .Rows(0)("EndRangeReceivable"))



                ' One bChangeHistory instance serves every comparison in this call.
                Dim bHistory As bChangeHistory = New bChangeHistory
                ' Example: stored Code 3 and property Code 5 add an entry with old "3", text "Old
                ' Code: 3", new "5" and text "New Code: 5", keyed by mvarAuto.
                If OldCode <> Code Then
                    bolDataChanged = True
                    ' After the old and new values come the key, 0, the working date, the operator
                    ' twice, 1, CorrectedNode, DBNull.Value and the key again; every AddChanges
                    ' call here uses the same pattern.
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "Code", CStr(OldCode), "Old Code: " & CStr(OldCode), CStr(Code), "New Code: " & CStr(Code), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                ' A NULL stored classification reads as an empty string, so setting the property
                ' to "" logs nothing.
                If OldClassification <> Classification Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "Classification", CStr(OldClassification), "Old Classification: " & CStr(OldClassification), CStr(Classification), "New Classification: " & CStr(Classification), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldStartRangeInstallment <> StartRangeInstallment Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StartRangeInstallment", CStr(OldStartRangeInstallment), "Old StartRangeInstallment: " & CStr(OldStartRangeInstallment), CStr(StartRangeInstallment), "New StartRangeInstallment: " & CStr(StartRangeInstallment), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldEndRangeInstallment <> EndRangeInstallment Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "EndRangeInstallment", CStr(OldEndRangeInstallment), "Old EndRangeInstallment: " & CStr(OldEndRangeInstallment), CStr(EndRangeInstallment), "New EndRangeInstallment: " & CStr(EndRangeInstallment), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldStartRangeInterest <> StartRangeInterest Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StartRangeInterest", CStr(OldStartRangeInterest), "Old StartRangeInterest: " & CStr(OldStartRangeInterest), CStr(StartRangeInterest), "New StartRangeInterest: " & CStr(StartRangeInterest), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldEndRangeInterest <> EndRangeInterest Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "EndRangeInterest", CStr(OldEndRangeInterest), "Old EndRangeInterest: " & CStr(OldEndRangeInterest), CStr(EndRangeInterest), "New EndRangeInterest: " & CStr(EndRangeInterest), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)

                End If
                If OldStartAcType <> StartAcType Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StartAcType", CStr(OldStartAcType), "Old StartAcType: " & CStr(OldStartAcType), CStr(StartAcType), "New StartAcType: " & CStr(StartAcType), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)

                End If
                If OldEndAcType <> EndAcType Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "EndAcType", CStr(OldEndAcType), "Old EndAcType: " & CStr(OldEndAcType), CStr(EndAcType), "New EndAcType: " & CStr(EndAcType), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                ' Decimal comparison, so 1.50 and 1.5 count as equal and log nothing. CStr formats
                ' the values using the current culture.
                If OldAmtProRate <> AmtProRate Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "AmtProRate", CStr(OldAmtProRate), "Old AmtProRate: " & CStr(OldAmtProRate), CStr(AmtProRate), "New AmtProRate: " & CStr(AmtProRate), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)

                End If
                If OldIntProRate <> IntProRate Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "IntProRate", CStr(OldIntProRate), "Old IntProRate: " & CStr(OldIntProRate), CStr(IntProRate), "New IntProRate: " & CStr(IntProRate), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldStartAmount <> StartAmount Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StartAmount", CStr(OldStartAmount), "Old StartAmount: " & CStr(OldStartAmount), CStr(StartAmount), "New StartAmount: " & CStr(StartAmount), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldEndAmount <> EndAmount Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "EndAmount", CStr(OldEndAmount), "Old EndAmount: " & CStr(OldEndAmount), CStr(EndAmount), "New EndAmount: " & CStr(EndAmount), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                ' Status 0 and a NULL column both read as 0 here, which matches FillRs storing 0
                ' as NULL.
                If OldStatus <> Status Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "Status", CStr(OldStatus), "Old Status: " & CStr(OldStatus), CStr(Status), "New Status: " & CStr(Status), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldStdAssets <> StdAssets Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StdAssets", CStr(OldStdAssets), "Old StdAssets: " & CStr(OldStdAssets), CStr(StdAssets), "New StdAssets: " & CStr(StdAssets), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldMarkAcAsNPA <> MarkAcAsNPA Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "MarkAcAsNPA", CStr(OldMarkAcAsNPA), "Old MarkAcAsNPA: " & CStr(OldMarkAcAsNPA), CStr(MarkAcAsNPA), "New MarkAcAsNPA: " & CStr(MarkAcAsNPA), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldDrIntIndicator <> DrIntIndicator Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "DrIntIndicator", CStr(OldDrIntIndicator), "Old DrIntIndicator: " & CStr(OldDrIntIndicator), CStr(DrIntIndicator), "New DrIntIndicator: " & CStr(DrIntIndicator), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldPnlIntIndicator <> PnlIntIndicator Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "PnlIntIndicator", CStr(OldPnlIntIndicator), "Old PnlIntIndicator: " & CStr(OldPnlIntIndicator), CStr(PnlIntIndicator), "New PnlIntIndicator: " & CStr(PnlIntIndicator), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldIntProvFreq <> IntProvFreq Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "IntProvFreq", CStr(OldIntProvFreq), "Old IntProvFreq: " & CStr(OldIntProvFreq), CStr(IntProvFreq), "New IntProvFreq: " & CStr(IntProvFreq), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldPrinProvFreq <> PrinProvFreq Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "PrinProvFreq", CStr(OldPrinProvFreq), "Old PrinProvFreq: " & CStr(OldPrinProvFreq), CStr(PrinProvFreq), "New PrinProvFreq: " & CStr(PrinProvFreq), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldPrinProvReqd <> PrinProvReqd Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "PrinProvReqd", CStr(OldPrinProvReqd), "Old PrinProvReqd: " & CStr(OldPrinProvReqd), CStr(PrinProvReqd), "New PrinProvReqd: " & CStr(PrinProvReqd), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldPrinProvOn <> PrinProvOn Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "PrinProvOn", CStr(OldPrinProvOn), "Old PrinProvOn: " & CStr(OldPrinProvOn), CStr(PrinProvOn), "New PrinProvOn: " & CStr(PrinProvOn), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldUnSecAmtProvRate <> UnSecAmtProvRate Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "UnSecAmtProvRate", CStr(OldUnSecAmtProvRate), "Old UnSecAmtProvRate: " & CStr(OldUnSecAmtProvRate), CStr(UnSecAmtProvRate), "New UnSecAmtProvRate: " & CStr(UnSecAmtProvRate), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldInstallmentsForProjection <> InstallmentsForProjection Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "InstallmentsForProjection", CStr(OldInstallmentsForProjection), "Old InstallmentsForProjection: " & CStr(OldInstallmentsForProjection), CStr(InstallmentsForProjection), "New InstallmentsForProjection: " & CStr(InstallmentsForProjection), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                ' The old value comes from the ReverseNotRequired column. It is compared with the
                ' property of the same name, which reads mvarReverseNoRequired.
                If OldReverseNoRequired <> ReverseNotRequired Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "ReverseNotRequired", CStr(OldReverseNoRequired), "Old ReverseNotRequired: " & CStr(OldReverseNoRequired), CStr(ReverseNotRequired), "New ReverseNotRequired: " & CStr(ReverseNotRequired), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldNPASubCode <> NPASubCode Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "NPASubCode", CStr(OldNPASubCode), "Old NPASubCode: " & CStr(OldNPASubCode), CStr(NPASubCode), "New NPASubCode: " & CStr(NPASubCode), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldStartRangeReceivable <> StartRangeReceivable Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "StartRangeReceivable", CStr(OldStartRangeReceivable), "Old StartRangeReceivable: " & CStr(OldStartRangeReceivable), CStr(StartRangeReceivable), "New StartRangeReceivable: " & CStr(StartRangeReceivable), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                If OldEndRangeReceivable <> EndRangeReceivable Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "EndRangeReceivable", CStr(OldEndRangeReceivable), "Old EndRangeReceivable: " & CStr(OldEndRangeReceivable), CStr(EndRangeReceivable), "New EndRangeReceivable: " & CStr(EndRangeReceivable), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
                ' Unlike the other fields, the stored value is read from the row through
                ' GetShortValue, up to three times, instead of being copied into a local first.
                If GetShortValue(rsMain.Rows(0)("NPADateAsPerStartRange")) <> NPADateAsPerStartRange Then
                    bolDataChanged = True
                    bHistory.AddChanges(sModuleName, xAuto, "iNPAParameter", "NPADateAsPerStartRange", CStr(GetShortValue(rsMain.Rows(0)("NPADateAsPerStartRange"))), "Old NPADateAsPerStartRange: " & CStr(GetShortValue(rsMain.Rows(0)("NPADateAsPerStartRange"))), CStr(NPADateAsPerStartRange), "New NPADateAsPerStartRange: " & CStr(NPADateAsPerStartRange), mvarAuto, 0, dXXX, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarAuto)
                End If
            End With
        Catch ex As Exception
            ' The error is wrapped with this method's name and rethrown, which aborts
            ' InsertUpdateRecord before FillRs runs.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parameter rows the data layer lists for the given account type. rsMain and the
    ''' properties are not touched.
    ''' </summary>
    Public Function GetList(ByVal pAcType As Short) As DataTable
        Dim dXXX As CBSData.diNPAParameter
        Dim Table As DataTable
        Try
            dXXX = New CBSData.diNPAParameter
            Table = dXXX.GetList(pAcType)
            GetList = Table
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dXXX = Nothing
            ' Clearing the local does not affect the caller, because the function's return value
            ' already holds the table reference.
            Table = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Loads by NPA code instead of by key, passing an empty string as the second argument. Like
    ''' GetRecord it replaces rsMain, fills the properties only when a row exists and otherwise
    ''' returns False. A later update then works on this loaded row.
    ''' </summary>
    Public Function GetRecordByCode(ByVal pNPACode As Short) As Boolean
        Dim dXXX As CBSData.diNPAParameter
        Try
            dXXX = New CBSData.diNPAParameter
            rsMain = dXXX.GetRecordByCode(pNPACode, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordByCode = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCode", gModuleName)
        Finally
            dXXX = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The parameter Code hides the Code property, so the data layer receives the value passed in,
    ''' not the loaded record's code. Its result is returned unchanged.
    ''' </summary>
    Public Function GetNPADescritpion(ByVal Code As Short) As String
        Dim dXXX As CBSData.diNPAParameter
        Try
            dXXX = New CBSData.diNPAParameter
            GetNPADescritpion = dXXX.GetNPADescritpion(Code)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPADescritpion", gModuleName)
        Finally
            dXXX = Nothing
        End Try
    End Function

End Class
