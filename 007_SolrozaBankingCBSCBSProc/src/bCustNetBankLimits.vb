' Loads, edits and saves one customer net-banking limit record, looked up by description and
' currency, and writes change-history entries for it. rsMain holds the DataTable returned by the
' dCustNetBankLimits data layer. FillProperties copies its first row into the limit properties,
' and FillRs copies the properties back before a save. An update needs an earlier successful
' GetRecord, because InsertUpdateRecord then has RecordChanges compare that loaded row with the
' edited properties before FillRs overwrites it. An insert logs one history entry after saving, an
' update logs one entry per changed field under a shared batch ID, and GetList and GetNextBaseType
' pass straight through to the data layer.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bCustNetBankLimits
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block, and the result of that
    ''' call is what gets thrown.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustNetBankLimits"

    Private mvarBaseType As Int32
    Private mvarDescription As String
    Private mvarDailyTrnLimit As Int32
    Private mvarDailyAmountLimit As Double
    Private mvarCurrencyCode As String
    Private mvarMobDailyTrnLimit As Int32
    Private mvarMobDailyAmountLimit As Double
    ''' <summary>
    ''' The weekly, monthly and yearly limits are Decimal while the daily amount limits above are
    ''' Double; FillProperties, FillRs and RecordChanges each keep these two groups in their own
    ''' types.
    ''' </summary>
    Private mvarWeeklyAmountLimit As Decimal
    Private mvarMonthlyAmountLimit As Decimal
    Private mvarYearlyAmountLimit As Decimal
    Private mvarMobWeeklyAmountLimit As Decimal
    Private mvarMobMonthlyAmountLimit As Decimal
    Private mvarMobYearlyAmountLimit As Decimal
    ''' <summary>
    ''' Drawn once per RecordChanges call, so every entry logged by one update carries the same
    ''' batch ID.
    ''' </summary>
    Private iBatchID As Int32
    ''' <summary>
    ''' Set to True by RecordChanges when any field differs; nothing here sets it back to False, so
    ''' once set it stays True for the life of the instance.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator, node and branch are stamped on every change-history entry. A branch of 0 is
    ''' replaced by 9999 before logging, and that replacement stays in the field after the call.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Holds the table last returned by the data layer, with row 0 as the record being edited. It
    ''' starts as an empty table, so anything reading Rows(0) throws until GetRecord has found a row
    ''' or an insert has added one.
    ''' </summary>
    Private rsMain As New DataTable

    ''' <summary>
    ''' Typed Double but backed by an Int32 field, so a set goes through VB's implicit rounding: 2.5
    ''' becomes 2 and 3.5 becomes 4, and a value outside the Int32 range throws OverflowException.
    ''' </summary>
    Public Property BaseType() As Double
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Double)
            mvarBaseType = Value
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
    Public Property DailyTrnLimit() As Int32
        Get
            DailyTrnLimit = mvarDailyTrnLimit
        End Get
        Set(ByVal Value As Int32)
            mvarDailyTrnLimit = Value
        End Set
    End Property
    Public Property DailyAmountLimit() As Double
        Get
            DailyAmountLimit = mvarDailyAmountLimit
        End Get
        Set(ByVal Value As Double)
            mvarDailyAmountLimit = Value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property MobDailyTrnLimit() As Int32
        Get
            MobDailyTrnLimit = mvarMobDailyTrnLimit
        End Get
        Set(ByVal Value As Int32)
            mvarMobDailyTrnLimit = Value
        End Set
    End Property
    Public Property MobDailyAmountLimit() As Double
        Get
            MobDailyAmountLimit = mvarMobDailyAmountLimit
        End Get
        Set(ByVal Value As Double)
            mvarMobDailyAmountLimit = Value
        End Set
    End Property
    Public Property WeeklyAmountLimit() As Decimal
        Get
            WeeklyAmountLimit = mvarWeeklyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarWeeklyAmountLimit = Value
        End Set
    End Property
    Public Property MonthlyAmountLimit() As Decimal
        Get
            MonthlyAmountLimit = mvarMonthlyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthlyAmountLimit = Value
        End Set
    End Property
    Public Property YearlyAmountLimit() As Decimal
        Get
            YearlyAmountLimit = mvarYearlyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarYearlyAmountLimit = Value
        End Set
    End Property
    Public Property MobWeeklyAmountLimit() As Decimal
        Get
            MobWeeklyAmountLimit = mvarMobWeeklyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMobWeeklyAmountLimit = Value
        End Set
    End Property
    Public Property MobMonthlyAmountLimit() As Decimal
        Get
            MobMonthlyAmountLimit = mvarMobMonthlyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMobMonthlyAmountLimit = Value
        End Set
    End Property
    Public Property MobYearlyAmountLimit() As Decimal
        Get
            MobYearlyAmountLimit = mvarMobYearlyAmountLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMobYearlyAmountLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numbers and "" for
    ''' text. IIf evaluates both branches and returns Object, so each value is converted implicitly
    ''' to the property type. An empty table or a missing column throws, and the error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim l_rsTemp As DataTable

        Try
            l_rsTemp = rsMain
            BaseType = IIf(IsDBNull(l_rsTemp.Rows(0)("BaseType")), 0, l_rsTemp.Rows(0)("BaseType"))
            Description = IIf(IsDBNull(l_rsTemp.Rows(0)("Description")), "", l_rsTemp.Rows(0)("Description"))
            DailyTrnLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("DailyTrnLimit")), 0, l_rsTemp.Rows(0)("DailyTrnLimit"))
            DailyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("DailyAmountLimit")), 0, l_rsTemp.Rows(0)("DailyAmountLimit"))
            CurrencyCode = IIf(IsDBNull(l_rsTemp.Rows(0)("CurrencyCode")), "", l_rsTemp.Rows(0)("CurrencyCode"))
            MobDailyTrnLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MobDailyTrnLimit")), 0, l_rsTemp.Rows(0)("MobDailyTrnLimit"))
            MobDailyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MobDailyAmountLimit")), 0, l_rsTemp.Rows(0)("MobDailyAmountLimit"))
            WeeklyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("WeeklyAmountLimit")), 0, l_rsTemp.Rows(0)("WeeklyAmountLimit"))
            MonthlyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MonthlyAmountLimit")), 0, l_rsTemp.Rows(0)("MonthlyAmountLimit"))
            YearlyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("YearlyAmountLimit")), 0, l_rsTemp.Rows(0)("YearlyAmountLimit"))
            MobWeeklyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MobWeeklyAmountLimit")), 0, l_rsTemp.Rows(0)("MobWeeklyAmountLimit"))
            MobMonthlyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MobMonthlyAmountLimit")), 0, l_rsTemp.Rows(0)("MobMonthlyAmountLimit"))
            MobYearlyAmountLimit = IIf(IsDBNull(l_rsTemp.Rows(0)("MobYearlyAmountLimit")), 0, l_rsTemp.Rows(0)("MobYearlyAmountLimit"))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 before a save. A BaseType of 0
    ''' and an empty Description or CurrencyCode are written as DBNull, and they read back as 0 or
    ''' "" on the next FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Dim l_rsTemp As DataTable
        Try
            l_rsTemp = rsMain
            l_rsTemp.Rows(0)("BaseType") = IIf(BaseType = 0, DBNull.Value, BaseType)
            l_rsTemp.Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
            ' Both IIf branches give the same number, so the count limits and daily amount limits
            ' are stored as their value, with 0 written as 0 and never as DBNull.
            l_rsTemp.Rows(0)("DailyTrnLimit") = IIf(DailyTrnLimit = 0, 0, DailyTrnLimit)
            l_rsTemp.Rows(0)("DailyAmountLimit") = IIf(DailyAmountLimit = 0, 0, DailyAmountLimit)
            l_rsTemp.Rows(0)("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            l_rsTemp.Rows(0)("MobDailyTrnLimit") = IIf(MobDailyTrnLimit = 0, 0, MobDailyTrnLimit)
            l_rsTemp.Rows(0)("MobDailyAmountLimit") = IIf(MobDailyAmountLimit = 0, 0, MobDailyAmountLimit)
            ' The Decimal limits are written as they stand, with no mapping to DBNull.
            l_rsTemp.Rows(0)("WeeklyAmountLimit") = WeeklyAmountLimit
            l_rsTemp.Rows(0)("MonthlyAmountLimit") = MonthlyAmountLimit
            l_rsTemp.Rows(0)("YearlyAmountLimit") = YearlyAmountLimit
            l_rsTemp.Rows(0)("MobWeeklyAmountLimit") = MobWeeklyAmountLimit
            l_rsTemp.Rows(0)("MobMonthlyAmountLimit") = MobMonthlyAmountLimit
            l_rsTemp.Rows(0)("MobYearlyAmountLimit") = MobYearlyAmountLimit

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs()", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for the description and currency,
    ''' passing an empty string as the third argument. When at least one row comes back, it fills
    ''' the properties from the first row and returns True. With no rows it returns False, leaves
    ''' the properties unchanged and leaves rsMain as the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal Descr As String, ByVal Currency As String) As Boolean
        Dim l_sqlPro As New dCustNetBankLimits

        Try
            rsMain = l_sqlPro.GetRecord(Descr, Currency, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Saves the current property values. Insert builds a fresh row; Update first logs
    ''' field-by-field differences against the row loaded by GetRecord. The data layer's Boolean is
    ''' returned unchanged, and on Insert the history entry is written whether that Boolean is True
    ''' or False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim l_sqlPro As New dCustNetBankLimits
        Dim l_bRetVal As Boolean
        Dim l_currency As Integer

        Try
            ' An Update with rsMain already set skips this block and saves over the row already
            ' held. For Insert, the lookup by the current Description and CurrencyCode loads the
            ' data layer's table into rsMain, so NewRow gets its columns.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' If this lookup finds a stored record, FillProperties replaces the property
                ' values with the stored ones. Row 0 used below is then that stored row, not the
                ' newly added one.
                GetRecord(Description, CurrencyCode)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Must run before FillRs, because RecordChanges reads the old values from row 0 and
            ' FillRs overwrites them with the new ones; in the other order no difference would be
            ' found.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()

            l_bRetVal = l_sqlPro.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save so the properties match what was written; for example,
            ' an empty Description stored as DBNull comes back as "".
            FillProperties()
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim bCurr As New bCurrency
                ' The currency's numeric code goes into the history entry; if the currency is not
                ' found, l_currency stays 0.
                If bCurr.GetRecord(CurrencyCode) = True Then
                    l_currency = bCurr.NumCode
                End If
                bCurr = Nothing
                ' Same 0-to-9999 branch default as RecordChanges applies.
                If CorrectedBranchCode = 0 Then
                  CorrectedBranchCode = 9999
                End If
                ' BaseType is taken from the saved row rather than from the property, and
                ' GetShortValue(Description) fills two argument positions of the entry.
                ADDChangeHistory(CorrectedBranchCode, "custnetbanklimits", "BaseType", GetDoubleValue(rsMain.Rows(0).Item("BaseType")), "New Customer Net Bank Limit " & Description & "-" & CurrencyCode, GetShortValue(Description), 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, GetShortValue(Description), l_currency)
            End If
            l_sqlPro = Nothing

            Return l_bRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list table directly; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim l_sqlPro As New dCustNetBankLimits
            Return l_sqlPro.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList()", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The value is only returned; this class does not assign it to BaseType, so the caller must
    ''' set BaseType itself before inserting.
    ''' </summary>
    Public Function GetNextBaseType() As Int32
        Try
            Dim l_sqlPro As New dCustNetBankLimits
            Dim l_iVal As Int32
            l_iVal = l_sqlPro.GetNextBaseType
            l_sqlPro = Nothing

            Return l_iVal

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBaseType", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Compares each of the 13 columns in row 0 of rsMain, which still hold the loaded values, with
    ''' the matching property. It adds one bChangeHistory entry per difference, each carrying the
    ''' old value, the new value and a readable text for both. A new batch ID is drawn on every
    ''' call, even when no field differs.
    ''' </summary>
    Private Sub RecordChanges()

        Dim l_dtWorkingDate As Object

        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            ' Fetched after the 0-to-9999 default is applied, and stamped on every entry of this
            ' batch.
            l_dtWorkingDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim bCurr As New bCurrency
            Dim l_currency As Short
            ' Stays 0 when the currency lookup fails.
            If bCurr.GetRecord(CurrencyCode) = True Then
                l_currency = bCurr.NumCode
            End If
            bCurr = Nothing

            With rsMain
                Dim clsCh As New bChangeHistory


                ' The stored side of each numeric column passes through a Get*Value helper before
                ' the comparison. For example, a stored DailyTrnLimit of 5000 against a property
                ' of 6000 logs old 5000 and new 6000 under this batch.
                If GetDoubleValue(rsMain.Rows(0).Item("BaseType")) <> BaseType Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "BaseType", GetDoubleValue(rsMain.Rows(0).Item("BaseType")), "Old BaseType : " & GetDoubleValue(rsMain.Rows(0).Item("BaseType")), BaseType, "New BaseType: " & BaseType, GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                ' Description passes through GetShortValue on both sides, so only a difference
                ' that remains after that conversion is logged. The converted current Description
                ' also fills two other argument positions in every entry.
                If GetShortValue(rsMain.Rows(0).Item("Description")) <> GetShortValue(Description) Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "Description", GetShortValue(rsMain.Rows(0).Item("Description")), "Old Description : " & GetShortValue(rsMain.Rows(0).Item("Description")), GetShortValue(Description), "New Description: " & GetShortValue(Description), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetIntegerValue(rsMain.Rows(0).Item("DailyTrnLimit")) <> DailyTrnLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "DailyTrnLimit", GetIntegerValue(rsMain.Rows(0).Item("DailyTrnLimit")), "Old DailyTrnLimit : " & GetIntegerValue(rsMain.Rows(0).Item("DailyTrnLimit")), DailyTrnLimit, "New DailyTrnLimit: " & DailyTrnLimit, GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDoubleValue(rsMain.Rows(0).Item("DailyAmountLimit")) <> DailyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "DailyAmountLimit", GetDoubleValue(rsMain.Rows(0).Item("DailyAmountLimit")), "Old DailyAmountLimit : " & GetDoubleValue(rsMain.Rows(0).Item("DailyAmountLimit")), GetDoubleValue(DailyAmountLimit), "New DailyAmountLimit: " & GetDoubleValue(DailyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                ' Compared as trimmed text: ToString on DBNull gives "" and String.Concat turns
                ' Nothing into "". A stored null against an unset or empty CurrencyCode therefore
                ' logs nothing, and "ABC " against "ABC" is also equal.
                If rsMain.Rows(0).Item("CurrencyCode").ToString.Trim <> String.Concat(CurrencyCode, "").Trim Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "CurrencyCode", rsMain.Rows(0).Item("CurrencyCode").ToString.Trim, "Old CurrencyCode : " & rsMain.Rows(0).Item("CurrencyCode").ToString.Trim, String.Concat(CurrencyCode, "").Trim, "New CurrencyCode: " & String.Concat(CurrencyCode, "").Trim, GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetIntegerValue(rsMain.Rows(0).Item("MobDailyTrnLimit")) <> MobDailyTrnLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MobDailyTrnLimit", GetIntegerValue(rsMain.Rows(0).Item("MobDailyTrnLimit")), "Old MobDailyTrnLimit : " & GetIntegerValue(rsMain.Rows(0).Item("MobDailyTrnLimit")), GetIntegerValue(MobDailyTrnLimit), "New MobDailyTrnLimit: " & GetIntegerValue(MobDailyTrnLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDoubleValue(rsMain.Rows(0).Item("MobDailyAmountLimit")) <> MobDailyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MobDailyAmountLimit", GetDoubleValue(rsMain.Rows(0).Item("MobDailyAmountLimit")), "Old MobDailyAmountLimit : " & GetDoubleValue(rsMain.Rows(0).Item("MobDailyAmountLimit")), GetDoubleValue(MobDailyAmountLimit), "New MobDailyAmountLimit: " & GetDoubleValue(MobDailyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                ' From here on the properties are Decimal, and the stored values pass through
                ' GetDecimalValue before the comparison.
                If GetDecimalValue(rsMain.Rows(0).Item("WeeklyAmountLimit")) <> WeeklyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "WeeklyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("WeeklyAmountLimit")), "Old WeeklyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("WeeklyAmountLimit")), GetDecimalValue(WeeklyAmountLimit), "New WeeklyAmountLimit: " & GetDecimalValue(WeeklyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDecimalValue(rsMain.Rows(0).Item("MonthlyAmountLimit")) <> MonthlyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MonthlyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("MonthlyAmountLimit")), "Old MonthlyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("MonthlyAmountLimit")), GetDecimalValue(MonthlyAmountLimit), "New MonthlyAmountLimit: " & GetDecimalValue(MonthlyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDecimalValue(rsMain.Rows(0).Item("YearlyAmountLimit")) <> YearlyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "YearlyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("YearlyAmountLimit")), "Old YearlyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("YearlyAmountLimit")), GetDecimalValue(YearlyAmountLimit), "New YearlyAmountLimit: " & GetDecimalValue(YearlyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDecimalValue(rsMain.Rows(0).Item("MobWeeklyAmountLimit")) <> MobWeeklyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MobWeeklyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("MobWeeklyAmountLimit")), "Old MobWeeklyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("MobWeeklyAmountLimit")), GetDecimalValue(MobWeeklyAmountLimit), "New MobWeeklyAmountLimit: " & GetDecimalValue(MobWeeklyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDecimalValue(rsMain.Rows(0).Item("MobMonthlyAmountLimit")) <> MobMonthlyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MobMonthlyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("MobMonthlyAmountLimit")), "Old MobMonthlyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("MobMonthlyAmountLimit")), GetDecimalValue(MobMonthlyAmountLimit), "New MobMonthlyAmountLimit: " & GetDecimalValue(MobMonthlyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If
                If GetDecimalValue(rsMain.Rows(0).Item("MobYearlyAmountLimit")) <> MobYearlyAmountLimit Then
                    bDataChanged = True
                    clsCh.AddChanges(CorrectedBranchCode, iBatchID, "custnetbanklimits", "MobYearlyAmountLimit", GetDecimalValue(rsMain.Rows(0).Item("MobYearlyAmountLimit")), "Old MobYearlyAmountLimit : " & GetDecimalValue(rsMain.Rows(0).Item("MobYearlyAmountLimit")), GetDecimalValue(MobYearlyAmountLimit), "New MobYearlyAmountLimit: " & GetDecimalValue(MobYearlyAmountLimit), GetShortValue(Description), 0, l_dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, GetShortValue(Description), l_currency)
                End If


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
