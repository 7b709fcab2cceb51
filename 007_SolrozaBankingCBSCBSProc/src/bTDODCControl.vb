' Keeps one control record, selected by ACType and currency code, as a set of properties. It loads
' and saves the record through dTDODCCOntrol and logs field changes through bChangeHistory.
' GetRecord keeps the fetched table in rsMain and copies its first row into the properties with
' FillProperties. Callers then edit the properties and call InsertUpdateRecord. On update,
' RecordChanges compares the still-unchanged row with the properties before FillRs overwrites that
' row, the data layer saves the table, and FillProperties reads the stored values back. The other
' public functions pass lookups straight to the data layer and return its tables without touching
' rsMain.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bTDODCControl
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so a rethrown error identifies this class and
    ''' the method that failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTDODCControl"
    ''' <summary>
    ''' Backing fields for the public properties. FillProperties fills them from Rows(0) with nulls
    ''' read as 0, and FillRs writes them back, turning some zero or 2 values into nulls.
    ''' </summary>
    Private mvarCurrencyCode As String
    Private mvarAcType As Integer
    Private mvarMargin As Double
    Private mvarBaseIntRate As Double
    Private mvarMinIntRate As Double
    Private mvarMaxIntRate As Double
    Private mvarMinMargin As Double
    Private mvarMaxMargin As Double
    ''' <summary>
    ''' These Short fields hold flags exactly as read from the row. RecordChanges treats 1 as set
    ''' and logs the new value as True/False.
    ''' </summary>
    Private mvarODOnOtherFD As Short
    Private mvarODOnGovtSecurity As Short
    Private mvarNoOfInstallments As Integer
    Private mvarNextInstAfterMonths As Integer
    ''' <summary>
    ''' An InstType of 2 makes FillRs store InstType and the three instalment columns as null, and
    ''' these come back as 0 on the next FillProperties.
    ''' </summary>
    Private mvarInstType As Integer
    Private mvarFinalAdjustment As Integer
    Private mvarPrematureIntRate As Short
    Private mvarInstDateAsMatDate As Short

    ''' <summary>
    ''' Holds the table from the last GetRecord, and only Rows(0) is read or written. An update
    ''' needs this row to still hold the loaded values, so RecordChanges can use them as the old
    ''' values.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Batch number shared by all history entries of one update. It is set by RecordChanges and
    ''' stays readable here after InsertUpdateRecord returns.
    ''' </summary>
    Public iBatchID As Integer

    ''' <summary>
    ''' Result of RecordChanges. It is reset to False on each call and set True when the mode is
    ''' Insert or any compared field differs.
    ''' </summary>
    Private bFieldsUpdated As Boolean

    ''' <summary>
    ''' Created here, then set to Nothing in the Finally of every RecordChanges call. It is
    ''' recreated at the start of the next comparison.
    ''' </summary>
    Private objHist As New bChangeHistory

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Public Properties
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property ACType() As Integer
        Get
            ACType = mvarAcType
        End Get
        Set(ByVal Value As Integer)
            mvarAcType = Value
        End Set
    End Property
    Public Property Margin() As Double
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Double)
            mvarMargin = Value
        End Set
    End Property
    Public Property BaseIntRate() As Double
        Get
            BaseIntRate = mvarBaseIntRate
        End Get
        Set(ByVal Value As Double)
            mvarBaseIntRate = Value
        End Set
    End Property
    Public Property MinIntRate() As Double
        Get
            MinIntRate = mvarMinIntRate
        End Get
        Set(ByVal Value As Double)
            mvarMinIntRate = Value
        End Set
    End Property
    Public Property MaxIntRate() As Double
        Get
            MaxIntRate = mvarMaxIntRate
        End Get
        Set(ByVal Value As Double)
            mvarMaxIntRate = Value
        End Set
    End Property
    Public Property MinMargin() As Double
        Get
            MinMargin = mvarMinMargin
        End Get
        Set(ByVal Value As Double)
            mvarMinMargin = Value
        End Set
    End Property
    Public Property MaxMargin() As Double
        Get
            MaxMargin = mvarMaxMargin
        End Get
        Set(ByVal Value As Double)
            mvarMaxMargin = Value
        End Set
    End Property
    Public Property ODOnOtherFD() As Short
        Get
            ODOnOtherFD = mvarODOnOtherFD
        End Get
        Set(ByVal Value As Short)
            mvarODOnOtherFD = Value
        End Set
    End Property

    Public Property ODOnGovtSecurity() As Short
        Get
            ODOnGovtSecurity = mvarODOnGovtSecurity
        End Get
        Set(ByVal Value As Short)
            mvarODOnGovtSecurity = Value
        End Set
    End Property
    Public Property NoOfInstallments() As Integer
        Get
            NoOfInstallments = mvarNoOfInstallments
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfInstallments = Value
        End Set
    End Property
    Public Property NextInstAfterMonths() As Integer
        Get
            NextInstAfterMonths = mvarNextInstAfterMonths
        End Get
        Set(ByVal Value As Integer)
            mvarNextInstAfterMonths = Value
        End Set
    End Property
    Public Property InstType() As Integer
        Get
            InstType = mvarInstType
        End Get
        Set(ByVal Value As Integer)
            mvarInstType = Value
        End Set
    End Property
    Public Property FinalAdjustment() As Integer
        Get
            FinalAdjustment = mvarFinalAdjustment
        End Get
        Set(ByVal Value As Integer)
            mvarFinalAdjustment = Value
        End Set
    End Property
    Public Property PrematureIntRate() As Short
        Get
            PrematureIntRate = mvarPrematureIntRate
        End Get
        Set(ByVal Value As Short)
            mvarPrematureIntRate = Value
        End Set
    End Property

    Public Property InstDateAsMatDate() As Short
        Get
            InstDateAsMatDate = mvarInstDateAsMatDate
        End Get
        Set(ByVal Value As Short)
            mvarInstDateAsMatDate = Value
        End Set
    End Property


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : FillProperties()
    '~
    '~ Purpose   : Fills properties from values from disc
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub FillProperties()
        ' Copies Rows(0) into the properties, so rsMain must have at least one row. GetRecord
        ' checks the count before calling this, and InsertUpdateRecord calls it after a row
        ' exists. IIf returns Object, so each value is converted to the property's type on
        ' assignment; for example, a null MaxIntRate becomes 0.0.
        Try
            With rsMain
                ' CurrencyCode is the only column read without a null check. A null value fails
                ' this assignment and is rethrown through LANVOVEXError.
                CurrencyCode = .Rows(0)("CurrencyCode")
                ' IIf evaluates both branches, but reading a null column as Object does not fail,
                ' so only the converted result of the chosen branch matters.
                ACType = IIf(IsDBNull(.Rows(0)("ACType")), 0, .Rows(0)("ACType"))
                Margin = IIf(IsDBNull(.Rows(0)("Margin")), 0, .Rows(0)("Margin"))
                BaseIntRate = IIf(IsDBNull(.Rows(0)("BaseIntRate")), 0, .Rows(0)("BaseIntRate"))
                MinIntRate = IIf(IsDBNull(.Rows(0)("MinIntRate")), 0, .Rows(0)("MinIntRate"))
                MaxIntRate = IIf(IsDBNull(.Rows(0)("MaxIntRate")), 0, .Rows(0)("MaxIntRate"))
                MinMargin = IIf(IsDBNull(.Rows(0)("MinMargin")), 0, .Rows(0)("MinMargin"))
                MaxMargin = IIf(IsDBNull(.Rows(0)("MaxMargin")), 0, .Rows(0)("MaxMargin"))

                ' Flags come back exactly as stored, and a null flag reads as 0, the same as not
                ' set.
                ODOnOtherFD = IIf(IsDBNull(.Rows(0)("ODOnOtherFD")), 0, .Rows(0)("ODOnOtherFD"))
                ODOnGovtSecurity = IIf(IsDBNull(.Rows(0)("ODOnGovtSecurity")), 0, .Rows(0)("ODOnGovtSecurity"))

                ' FillRs stores these as null when InstType is 2 or when the value is zero, so
                ' after such a save they read back as 0.
                NoOfInstallments = IIf(IsDBNull(.Rows(0)("NoOfInstallments")), 0, .Rows(0)("NoOfInstallments"))
                NextInstAfterMonths = IIf(IsDBNull(.Rows(0)("NextInstAfterMonths")), 0, .Rows(0)("NextInstAfterMonths"))

                ' FillRs saves InstType 2 as null, so a record saved with InstType 2 reloads here
                ' with InstType 0.
                InstType = IIf(IsDBNull(.Rows(0)("InstType")), 0, .Rows(0)("InstType"))
                FinalAdjustment = IIf(IsDBNull(.Rows(0)("FinalAdjustment")), 0, .Rows(0)("FinalAdjustment"))
                PrematureIntRate = IIf(IsDBNull(.Rows(0)("PrematureIntRate")), 0, .Rows(0)("PrematureIntRate"))
                ' A value of 2 is saved as null, so it reloads as 0, while 0 and 1 come back
                ' unchanged.
                InstDateAsMatDate = IIf(IsDBNull(.Rows(0)("InstDateAsMatDate")), 0, .Rows(0)("InstDateAsMatDate"))

            End With
        Catch ex As Exception
            ' Properties assigned before the failing column keep their new values; the error is
            ' wrapped with the method and module names and rethrown.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : FillRs()
    '~
    '~ Purpose   : Fills Resultset for updation
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

    Private Sub FillRs()
        ' Writes the properties into Rows(0) just before the save. It must run after
        ' RecordChanges, which reads the old values from this same row.
        Try
            With rsMain


                .Rows(0)("CurrencyCode") = CurrencyCode
                ' ACType, Margin and BaseIntRate are stored as their value even when zero. The
                ' four limit columns below instead turn 0 into null; for example, MinMargin 0 is
                ' saved as null and reloads as 0.
                .Rows(0)("ACType") = IIf(ACType = 0, 0, ACType)
                .Rows(0)("Margin") = IIf(Margin = 0, 0, Margin)
                .Rows(0)("BaseIntRate") = IIf(BaseIntRate = 0, 0, BaseIntRate)
                .Rows(0)("MinIntRate") = IIf(MinIntRate = 0, DBNull.Value, MinIntRate)
                .Rows(0)("MaxIntRate") = IIf(MaxIntRate = 0, DBNull.Value, MaxIntRate)
                .Rows(0)("MinMargin") = IIf(MinMargin = 0, DBNull.Value, MinMargin)
                .Rows(0)("MaxMargin") = IIf(MaxMargin = 0, DBNull.Value, MaxMargin)
                ' The two flags, and FinalAdjustment and PrematureIntRate further down, are
                ' written unchanged.
                .Rows(0)("ODOnOtherFD") = ODOnOtherFD
                .Rows(0)("ODOnGovtSecurity") = ODOnGovtSecurity

                ' InstType 2 stores null in InstType and in the three instalment columns, whatever
                ' those properties hold. For example, InstType 2 with NoOfInstallments 12 saves
                ' null for both.
                .Rows(0)("InstType") = IIf(InstType = 2, DBNull.Value, InstType)
                If InstType = 2 Then
                    .Rows(0)("NoOfInstallments") = DBNull.Value
                    .Rows(0)("NextInstAfterMonths") = DBNull.Value
                    .Rows(0)("InstDateAsMatDate") = DBNull.Value
                Else
                    ' For other types, a zero count or interval is stored as null.
                    ' InstDateAsMatDate 2 is also stored as null, while 0 and 1 are stored as they
                    ' are.
                    .Rows(0)("NoOfInstallments") = IIf(NoOfInstallments = 0, DBNull.Value, NoOfInstallments)
                    .Rows(0)("NextInstAfterMonths") = IIf(NextInstAfterMonths = 0, DBNull.Value, NextInstAfterMonths)
                    .Rows(0)("InstDateAsMatDate") = IIf(InstDateAsMatDate = 2, DBNull.Value, InstDateAsMatDate)
                End If
                .Rows(0)("FinalAdjustment") = FinalAdjustment
                .Rows(0)("PrematureIntRate") = PrematureIntRate
            End With
        Catch ex As Exception
            ' A failure here leaves Rows(0) partly overwritten; the error is rethrown before any
            ' save is attempted.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    Public Function GetCurrency() As DataTable
        ' This new table is replaced by the data layer's result.
        Dim rsTemp As New DataTable
        Dim objData As dTDODCCOntrol
        ' Returns the data layer's currency table unchanged. Setting rsTemp to Nothing in Finally
        ' does not affect the reference already returned.
        Try
            objData = New dTDODCCOntrol
            rsTemp = objData.GetCurrency()
            Return rsTemp
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetACType", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing

        End Try
    End Function


    Public Function GetACType(ByVal Code As String) As DataTable
        Dim rsTemp As New DataTable
        Dim objData As dTDODCCOntrol
        ' Passes Code to the data layer and returns its table, leaving rsMain and the properties
        ' unchanged.
        Try
            objData = New dTDODCCOntrol
            rsTemp = objData.GetACType(Code)
            Return rsTemp
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetACType", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try

    End Function

    Public Function GetListRecord(ByVal ACtype As Integer, ByVal Currencycode As String) As DataTable
        Dim rsTemp As New DataTable
        Dim objData As dTDODCCOntrol
        ' Asks the data layer for the same table GetRecord would fetch for this ACType and
        ' currency. It only returns the table and keeps rsMain and the properties as they were.
        Try
            objData = New dTDODCCOntrol
            rsTemp = objData.GetRecord(ACtype, Currencycode, Nothing)
            Return rsTemp
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetACType", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing

        End Try
    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : GetBaseType()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

    Public Function GetBaseType(ByVal AcTypeCode As Integer) As Integer
        Dim objData As New dTDODCCOntrol
        Dim iReturn As Integer
        ' Returns the integer the data layer gives for the type code, with no checks or mapping at
        ' this level.
        Try

            iReturn = objData.GetBaseType(AcTypeCode)
            Return iReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : GetRecord()
    '~
    '~ Purpose   : Retrieves the control record and fills Properties
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Function GetRecord(ByVal PACType As Integer, ByVal Currencycode As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        ' Returns True only when a row was found and copied into the properties. On False the
        ' properties keep their earlier values.
        Try

            Dim objData As New dTDODCCOntrol

            ' rsMain is replaced even when the result is Nothing or empty, so a failed lookup also
            ' drops any row loaded earlier.
            rsMain = objData.GetRecord(PACType, Currencycode, Nothing)

            GetRecord = False

            If Not rsMain Is Nothing Then
                ' When several rows come back, only the first is used.
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : InsertUpdateRecord()
    '~
    '~ Purpose   : Inserts / Updates the control record
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, ByVal Userid As Integer) As Boolean
        Dim objData As New dTDODCCOntrol
        ' Saves the properties through the data layer. An update needs an earlier successful
        ' GetRecord, because RecordChanges and FillRs both work on Rows(0) of that table.
        Try
            objData = New dTDODCCOntrol

            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable()
                End If
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain with the table for ACType 0 and currency INR, so the new row gets
                ' that table's columns. If that lookup returns a row, FillProperties also
                ' overwrites the properties with it first.
                GetRecord(0, "INR")

                Dim drMainRow As DataRow

                ' FillRs writes to Rows(0), which is this added row only when the reloaded table
                ' had no rows.
                drMainRow = rsMain.NewRow()
                rsMain.Rows.Add(drMainRow)

            End If


            ' Must run before FillRs. Once the properties are written into Rows(0), old and new
            ' values match and nothing would be logged.
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges(UpdateMode, Userid)
            End If

            'Update Records and commit
            FillRs()

            ' The data layer's Boolean becomes this function's result as it is.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' Reloads the properties from the saved row, so values FillRs stored as null come back
            ' as 0. For example, an InstType of 2 becomes 0 after the save.
            FillProperties()


            objData = Nothing


        Catch ex As Exception
            ' Errors from RecordChanges, FillRs or the data layer all arrive here and are rethrown
            ' under this method's name.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name      : RecordChanges()
    '~
    '~ Purpose   : Enters Changes done for a single Control field 
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum, ByVal USerid As Integer) As Boolean
        Dim gdDate As Object
        Dim objCommon As bRunningNumbers
        ' Adds one history entry for each field whose stored value in Rows(0) differs from its
        ' property. All entries share one new batch number and the working date, and the function
        ' returns True if any entry was added.
        Try
            bFieldsUpdated = False

            ' The working date is fetched before the Insert check, so it is read even when nothing
            ' is logged.
            gdDate = FetchWorkingDate(9999)

            ' An insert has no old values to compare, so it counts as changed without logging. The
            ' Return still passes through Finally, which clears objHist.
            If UpdateMode = DataUpdateEnum.Insert Then
                bFieldsUpdated = True
                Return bFieldsUpdated
            End If

            ' objHist is cleared at the end of each call, so a second update on the same object
            ' needs a fresh instance here.
            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            objCommon = New bRunningNumbers
            ' One number is taken per call, even when no field turns out to differ, and every
            ' entry below uses it.
            iBatchID = objCommon.NextNumber(9)
            With rsMain

                ' Recorded in each history entry as the table the change belongs to.
                Dim gsTableName As String = "FDODControl"


                ' A null stored value counts as 0 both in the comparison and in the logged old
                ' value, so a stored null against a property of 0 logs nothing.
                If IIf(IsDBNull(.Rows(0)("AcType")), 0, .Rows(0)("AcType")) <> ACType Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "ACType", _
                        IIf(IsDBNull(.Rows(0)("ACType")), 0, .Rows(0)("AcType")), "Old AC Type Value:" & IIf(IsDBNull(.Rows(0)("AcType")), 0, .Rows(0)("ACType")), _
                        ACType, "New AC Type Value:" & ACType, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If
                ' CurrencyCode is compared as stored, with no null mapping, just as FillProperties
                ' reads it.
                If .Rows(0)("CurrencyCode") <> CurrencyCode Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "CurrencyCode", _
                        .Rows(0)("CurrencyCode"), "Old CurrencyCode:" & .Rows(0)("CurrencyCode"), _
                        CurrencyCode, "New CurrencyCode:" & CurrencyCode, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If
                ' Margin and BaseIntRate are never stored as null by FillRs, so the null mapping
                ' only matters for rows written elsewhere.
                If IIf(IsDBNull(.Rows(0)("Margin")), 0, .Rows(0)("Margin")) <> Margin Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "Margin", _
                        IIf(IsDBNull(.Rows(0)("Margin")), 0, .Rows(0)("Margin")), "Old Margin:" & IIf(IsDBNull(.Rows(0)("Margin")), 0, .Rows(0)("Margin")), _
                        Margin, "New Margin:" & Margin, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                If IIf(IsDBNull(.Rows(0)("BaseIntRate")), 0, .Rows(0)("BaseIntRate")) <> BaseIntRate Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "BaseIntRate", _
                        IIf(IsDBNull(.Rows(0)("BaseIntRate")), 0, .Rows(0)("BaseIntRate")), "Old BaseIntRate:" & IIf(IsDBNull(.Rows(0)("BaseIntRate")), 0, .Rows(0)("BaseIntRate")), _
                        BaseIntRate, "New BaseIntRate:" & BaseIntRate, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                ' FillRs stores a zero limit as null, and null reads as 0 here. A change from
                ' stored null to 0 logs nothing, while a change from 5.5 to 0 logs old 5.5 and new
                ' 0.
                If IIf(IsDBNull(.Rows(0)("MinIntRate")), 0, .Rows(0)("MinIntRate")) <> MinIntRate Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "MinIntRate", _
                        IIf(IsDBNull(.Rows(0)("MinIntRate")), 0, .Rows(0)("MinIntRate")), "Old MinIntRate:" & IIf(IsDBNull(.Rows(0)("MinIntRate")), 0, .Rows(0)("MinIntRate")), _
                        MinIntRate, "New MinIntRate:" & MinIntRate, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                If IIf(IsDBNull(.Rows(0)("MaxIntRate")), 0, .Rows(0)("MaxIntRate")) <> MaxIntRate Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "MaxIntRate", _
                        IIf(IsDBNull(.Rows(0)("MaxIntRate")), 0, .Rows(0)("MaxIntRate")), "Old MaxIntRate:" & IIf(IsDBNull(.Rows(0)("MaxIntRate")), 0, .Rows(0)("MaxIntRate")), _
                        MaxIntRate, "New MaxIntRate:" & MaxIntRate, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                If IIf(IsDBNull(.Rows(0)("MinMargin")), 0, .Rows(0)("MinMargin")) <> MinMargin Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "MinMargin", _
                        IIf(IsDBNull(.Rows(0)("MinMargin")), 0, .Rows(0)("MinMargin")), "Old MinMargin:" & IIf(IsDBNull(.Rows(0)("MinMargin")), 0, .Rows(0)("MinMargin")), _
                        MinMargin, "New MinMargin:" & MinMargin, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                If IIf(IsDBNull(.Rows(0)("MaxMargin")), 0, .Rows(0)("MaxMargin")) <> MaxMargin Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "MaxMargin", _
                        IIf(IsDBNull(.Rows(0)("MaxMargin")), 0, .Rows(0)("MaxMargin")), "Old MaxMargin:" & IIf(IsDBNull(.Rows(0)("MaxMargin")), 0, .Rows(0)("MaxMargin")), _
                        MaxMargin, "New MaxMargin:" & MaxMargin, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If


                ' The property is a Short flag where 1 means set and any other value means not
                ' set. It is compared with the stored value as written by FillRs and turned into
                ' True/False only for the logged new value, while a null stored value counts as 0.
                If IIf(IsDBNull(.Rows(0)("ODOnOtherFD")), 0, .Rows(0)("ODOnOtherFD")) <> ODOnOtherFD Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "ODOnOtherFD", _
                        IIf(IsDBNull(.Rows(0)("ODOnOtherFD")), 0, .Rows(0)("ODOnOtherFD")), "Old ODOnOtherFD:" & IIf(IsDBNull(.Rows(0)("ODOnOtherFD")), 0, .Rows(0)("ODOnOtherFD")), _
                        IIf(ODOnOtherFD = 1, True, False), "New ODOnOtherFD:" & IIf(ODOnOtherFD = 1, True, False), 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If


                ' Compared and logged the same way as ODOnOtherFD: stored value against the Short,
                ' with the new value shown as True/False.
                If IIf(IsDBNull(.Rows(0)("ODOnGovtSecurity")), 0, .Rows(0)("ODOnGovtSecurity")) <> ODOnGovtSecurity Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "ODOnGovtSecurity", _
                        IIf(IsDBNull(.Rows(0)("ODOnGovtSecurity")), 0, .Rows(0)("ODOnGovtSecurity")), "Old ODOnGovtSecurity:" & IIf(IsDBNull(.Rows(0)("ODOnGovtSecurity")), 0, .Rows(0)("ODOnGovtSecurity")), _
                        IIf(ODOnGovtSecurity = 1, True, False), "New ODOnGovtSecurity:" & IIf(ODOnGovtSecurity = 1, True, False), 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If


                ' FinalAdjustment is compared as a number, while PrematureIntRate below is
                ' compared as stored and logged as a True/False flag in the same way as ODOnOtherFD.
                If IIf(IsDBNull(.Rows(0)("FinalAdjustment")), 0, .Rows(0)("FinalAdjustment")) <> FinalAdjustment Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "FinalAdjustment", _
                        IIf(IsDBNull(.Rows(0)("FinalAdjustment")), 0, .Rows(0)("FinalAdjustment")), "Old FinalAdjustment:" & IIf(IsDBNull(.Rows(0)("FinalAdjustment")), 0, .Rows(0)("FinalAdjustment")), _
                        FinalAdjustment, "New FinalAdjustment:" & FinalAdjustment, 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                If IIf(IsDBNull(.Rows(0)("PrematureIntRate")), 0, .Rows(0)("PrematureIntRate")) <> PrematureIntRate Then
                    objHist.AddChanges(9999, iBatchID, gsTableName, "PrematureIntRate", _
                        IIf(IsDBNull(.Rows(0)("PrematureIntRate")), 0, .Rows(0)("PrematureIntRate")), "Old PrematureIntRate:" & IIf(IsDBNull(.Rows(0)("PrematureIntRate")), 0, .Rows(0)("PrematureIntRate")), _
                        IIf(PrematureIntRate = 1, True, False), "New PrematureIntRate:" & IIf(PrematureIntRate = 1, True, False), 0, 0, gdDate, _
                        USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                    bFieldsUpdated = True
                End If

                ' The four instalment fields are compared whether or not the stored row has an
                ' instalment count. After a save with InstType 2 or with NoOfInstallments 0 that
                ' column is null and is compared as 0. The date flag is compared as stored (1 set,
                ' else 0) and logged as True/False.
                    If IIf(IsDBNull(.Rows(0)("NoOfInstallments")), 0, .Rows(0)("NoOfInstallments")) <> NoOfInstallments Then
                        objHist.AddChanges(9999, iBatchID, gsTableName, "NoOfInstallments", _
                            IIf(IsDBNull(.Rows(0)("NoOfInstallments")), 0, .Rows(0)("NoOfInstallments")), "Old NoOfInstallments:" & IIf(IsDBNull(.Rows(0)("NoOfInstallments")), 0, .Rows(0)("NoOfInstallments")), _
                            NoOfInstallments, "New NoOfInstallments:" & NoOfInstallments, 0, 0, gdDate, _
                            USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                        bFieldsUpdated = True
                    End If

                    If IIf(IsDBNull(.Rows(0)("NextInstAfterMonths")), 0, .Rows(0)("NextInstAfterMonths")) <> NextInstAfterMonths Then
                        objHist.AddChanges(9999, iBatchID, gsTableName, "NextInstAfterMonths", _
                            IIf(IsDBNull(.Rows(0)("NextInstAfterMonths")), 0, .Rows(0)("NextInstAfterMonths")), "Old NextInstAfterMonths:" & IIf(IsDBNull(.Rows(0)("NextInstAfterMonths")), 0, .Rows(0)("NextInstAfterMonths")), _
                            NextInstAfterMonths, "New NextInstAfterMonths:" & NextInstAfterMonths, 0, 0, gdDate, _
                            USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                        bFieldsUpdated = True
                    End If


                    ' A stored null InstType reads as 0. A record last saved with InstType 2
                    ' therefore logs a change from 0 to 2 when saved again with 2.
                    If IIf(IsDBNull(.Rows(0)("InstType")), 0, .Rows(0)("InstType")) <> InstType Then
                        objHist.AddChanges(9999, iBatchID, gsTableName, "InstType", _
                            IIf(IsDBNull(.Rows(0)("InstType")), 0, .Rows(0)("InstType")), "Old InstType:" & IIf(IsDBNull(.Rows(0)("InstType")), 0, .Rows(0)("InstType")), _
                            InstType, "New InstType:" & InstType, 0, 0, gdDate, _
                            USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                        bFieldsUpdated = True
                    End If

                    ' For example, a property of 2 with a stored null compares 0 with 0 and logs
                    ' nothing, while a property of 1 with a stored 0 logs old 0 and new True.
                    If IIf(IsDBNull(.Rows(0)("InstDateAsMatDate")), 0, .Rows(0)("InstDateAsMatDate")) <> IIf(InstDateAsMatDate = 1, 1, 0) Then
                        objHist.AddChanges(9999, iBatchID, gsTableName, "InstDateAsMatDate", _
                            IIf(IsDBNull(.Rows(0)("InstDateAsMatDate")), 0, .Rows(0)("InstDateAsMatDate")), "Old InstDateAsMatDate:" & IIf(IsDBNull(.Rows(0)("InstDateAsMatDate")), 0, .Rows(0)("InstDateAsMatDate")), _
                            IIf(InstDateAsMatDate = 1, True, False), "New InstDateAsMatDate:" & IIf(InstDateAsMatDate = 1, True, False), 0, 0, gdDate, _
                            USerid, 0, 0, 0, DBNull.Value, 0, 0, Nothing, Nothing)
                        bFieldsUpdated = True
                    End If

            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objCommon = Nothing
            ' objHist is released whether the method returns early, finishes or fails.
            objHist = Nothing

        End Try

        ' Reached only when no exception was thrown; it carries True if any field was logged.
        Return bFieldsUpdated
    End Function


    Public Function GetList() As DataTable
        Dim rsTemp As New DataTable
        Dim objData As dTDODCCOntrol
        ' Returns the data layer's full list table. Unlike GetRecord, it leaves rsMain and the
        ' properties untouched.
        Try
            objData = New dTDODCCOntrol
            rsTemp = objData.GetList()
            Return rsTemp
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing

        End Try
    End Function

End Class
