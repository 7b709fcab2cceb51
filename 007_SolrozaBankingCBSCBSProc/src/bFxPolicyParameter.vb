''' <summary>
''' Keeps one row of foreign-exchange policy settings in memory and moves it between typed
''' properties and a DataTable from the dFxPolicyParameter data layer. GetRecord loads the table
''' into rsMain and copies row 0 into the properties. Callers then change properties and call
''' InsertUpdateRecord, which copies them back into row 0 through FillRs and hands the table to the
''' data layer. When a stored row is edited, RecordChanges first compares that row with the
''' properties and logs each differing field to change history under one batch number. Only row 0 of
''' the table is ever read or written.
''' </summary>
Public Class bFxPolicyParameter
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch, so wrapped exceptions identify
    ''' this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFxPolicyParameter"

    ''' <summary>
    ''' The Integer settings below are read with DBNull mapped to 0 and written with 0 mapped to
    ''' DBNull, so 0 and a null column count as the same value.
    ''' </summary>
    Private mvarFXRevaluation As Integer
    Private mvarAdjustCurrPurSales As Integer
    Private mvarGenRealizedGainLossVoucher As Integer
    Private mvarProcessUnRealizedGainLoss As Integer
    Private mvarGenUnRealizedGainLossVoucher As Integer
    Private mvarGLRevaluationApplicable As Integer
    Private mvarAdjBoxBalOnDaily As Integer
    ''' <summary>
    ''' Stored as Decimal though Entry_Operator exposes it as String, so each get and set converts
    ''' between the two, and assigning a non-numeric string to Entry_Operator fails in the setter.
    ''' </summary>
    Private mvarOperator As Decimal
    ''' <summary>
    ''' Object so it can hold either a date or DBNull.Value; FillProperties stores DBNull whenever
    ''' the column does not hold a date.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarStatus As Integer
    Private mvarTrfFxPLInBaseCurrency As Integer
    Private mvarFxPolicyType As Integer


    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; it stays Nothing until
    ''' GetRecord or InsertUpdateRecord assigns it, and only its row 0 is used.
    ''' </summary>
    Private rsMain As DataTable

    Public mLcControl As bFxPolicyParameter

    Public ErrorStr As String

    Public Property FXRevaluation() As Integer
        Get
            FXRevaluation = mvarFXRevaluation
        End Get
        Set(ByVal Value As Integer)
            mvarFXRevaluation = Value
        End Set
    End Property


    Public Property AdjustCurrPurSales() As Integer
        Get
            AdjustCurrPurSales = mvarAdjustCurrPurSales
        End Get
        Set(ByVal Value As Integer)
            mvarAdjustCurrPurSales = Value
        End Set
    End Property


    Public Property GenRealizedGainLossVoucher() As Integer
        Get
            GenRealizedGainLossVoucher = mvarGenRealizedGainLossVoucher
        End Get
        Set(ByVal Value As Integer)
            mvarGenRealizedGainLossVoucher = Value
        End Set
    End Property


    Public Property ProcessUnRealizedGainLoss() As Integer
        Get
            ProcessUnRealizedGainLoss = mvarProcessUnRealizedGainLoss
        End Get
        Set(ByVal Value As Integer)
            mvarProcessUnRealizedGainLoss = Value
        End Set
    End Property


    Public Property GenUnRealizedGainLossVoucher() As Integer
        Get
            GenUnRealizedGainLossVoucher = mvarGenUnRealizedGainLossVoucher
        End Get
        Set(ByVal Value As Integer)
            mvarGenUnRealizedGainLossVoucher = Value
        End Set
    End Property


    Public Property GLRevaluationApplicable() As Integer
        Get
            GLRevaluationApplicable = mvarGLRevaluationApplicable
        End Get
        Set(ByVal Value As Integer)
            mvarGLRevaluationApplicable = Value
        End Set
    End Property


    Public Property AdjBoxBalOnDaily() As Integer
        Get
            AdjBoxBalOnDaily = mvarAdjBoxBalOnDaily
        End Get
        Set(ByVal Value As Integer)
            mvarAdjBoxBalOnDaily = Value
        End Set
    End Property


    ''' <summary>
    ''' Converts between String and the Decimal field on each access, so reading returns the
    ''' number's string form, for example "0" after a null Operator column is loaded.
    ''' </summary>
    Public Property Entry_Operator() As String
        Get
            Entry_Operator = mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property


    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property


    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property


    Public Property TrfFxPLInBaseCurrency() As Integer
        Get
            TrfFxPLInBaseCurrency = mvarTrfFxPLInBaseCurrency
        End Get
        Set(ByVal Value As Integer)
            mvarTrfFxPLInBaseCurrency = Value
        End Set
    End Property


    Public Property FxPolicyType() As Integer
        Get
            FxPolicyType = mvarFxPolicyType
        End Get
        Set(ByVal Value As Integer)
            mvarFxPolicyType = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, replacing DBNull with 0 so every Integer
    ''' property has a value. It assumes rsMain holds at least one row, which GetRecord checks
    ''' before calling it. Any failure, such as a missing column, is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With Me.rsMain
                Me.FXRevaluation = IIf(IsDBNull(.Rows(0)("FXRevaluation")), 0, .Rows(0)("FXRevaluation"))
                Me.AdjustCurrPurSales = IIf(IsDBNull(.Rows(0)("AdjustCurrPurSales")), 0, .Rows(0)("AdjustCurrPurSales"))
                Me.GenRealizedGainLossVoucher = IIf(IsDBNull(.Rows(0)("GenRealizedGainLossVoucher")), 0, .Rows(0)("GenRealizedGainLossVoucher"))
                Me.ProcessUnRealizedGainLoss = IIf(IsDBNull(.Rows(0)("ProcessUnRealizedGainLoss")), 0, .Rows(0)("ProcessUnRealizedGainLoss"))
                Me.GenUnRealizedGainLossVoucher = IIf(IsDBNull(.Rows(0)("GenUnRealizedGainLossVoucher")), 0, .Rows(0)("GenUnRealizedGainLossVoucher"))
                Me.GLRevaluationApplicable = IIf(IsDBNull(.Rows(0)("GLRevaluationApplicable")), 0, .Rows(0)("GLRevaluationApplicable"))
                Me.AdjBoxBalOnDaily = IIf(IsDBNull(.Rows(0)("AdjBoxBalOnDaily")), 0, .Rows(0)("AdjBoxBalOnDaily"))
                ' Operator goes through Entry_Operator, so a null column becomes 0 and is held as
                ' Decimal 0.
                Me.Entry_Operator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                ' IsDate decides here instead of IsDBNull, so any value that is not a date, null
                ' included, is kept as DBNull.Value.
                Me.EntryDate = IIf(Not IsDate(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Me.TrfFxPLInBaseCurrency = IIf(IsDBNull(.Rows(0)("TrfFxPLInBaseCurrency")), 0, .Rows(0)("TrfFxPLInBaseCurrency"))
                Me.FxPolicyType = IIf(IsDBNull(.Rows(0)("FxPolicyType")), 0, .Rows(0)("FxPolicyType"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Does the reverse of FillProperties: it writes each property into row 0 and stores DBNull for
    ''' 0, so a value loaded from a null column goes back as null. For example, FXRevaluation 1 is
    ''' written as 1 and FXRevaluation 0 as DBNull. It needs rsMain to hold a row, which
    ''' InsertUpdateRecord ensures before calling it.
    ''' </summary>
    Private Sub FillRs()
        Try
            With Me.rsMain
                .Rows(0)("FXRevaluation") = IIf(Me.FXRevaluation = 0, System.DBNull.Value, Me.FXRevaluation)

                .Rows(0)("AdjustCurrPurSales") = IIf(Me.AdjustCurrPurSales = 0, System.DBNull.Value, Me.AdjustCurrPurSales)

                .Rows(0)("GenRealizedGainLossVoucher") = IIf(Me.GenRealizedGainLossVoucher = 0, System.DBNull.Value, Me.GenRealizedGainLossVoucher)

                .Rows(0)("ProcessUnRealizedGainLoss") = IIf(Me.ProcessUnRealizedGainLoss = 0, System.DBNull.Value, Me.ProcessUnRealizedGainLoss)

                .Rows(0)("GenUnRealizedGainLossVoucher") = IIf(Me.GenUnRealizedGainLossVoucher = 0, System.DBNull.Value, Me.GenUnRealizedGainLossVoucher)

                .Rows(0)("GLRevaluationApplicable") = IIf(Me.GLRevaluationApplicable = 0, System.DBNull.Value, Me.GLRevaluationApplicable)

                .Rows(0)("AdjBoxBalOnDaily") = IIf(Me.AdjBoxBalOnDaily = 0, System.DBNull.Value, Me.AdjBoxBalOnDaily)

                ' Entry_Operator is a String here, so the comparison with 0 converts it to a
                ' number, and "0" is written as DBNull.
                .Rows(0)("Operator") = IIf(Me.Entry_Operator = 0, System.DBNull.Value, Me.Entry_Operator)

                ' EntryDate is written only when it is a date; otherwise the column is set to
                ' DBNull.
                .Rows(0)("EntryDate") = IIf(Not IsDate(Me.EntryDate), System.DBNull.Value, Me.EntryDate)

                .Rows(0)("Status") = IIf(Me.Status = 0, System.DBNull.Value, Me.Status)

                .Rows(0)("TrfFxPLInBaseCurrency") = IIf(Me.TrfFxPLInBaseCurrency = 0, System.DBNull.Value, Me.TrfFxPLInBaseCurrency)

                .Rows(0)("FxPolicyType") = IIf(Me.FxPolicyType = 0, System.DBNull.Value, Me.FxPolicyType)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the stored table into rsMain and fills the properties from row 0, returning True only
    ''' when a row exists. With an empty table the properties keep their previous values and the
    ''' function returns its default of False.
    ''' </summary>
    Public Function GetRecord() As Boolean
        Try
            Dim dbFxPolicyParameter As New Solroza.Banking.CBS.CBSData.dFxPolicyParameter
            '---FillProperties
            Me.rsMain = dbFxPolicyParameter.GetRecord
            If Me.rsMain.Rows.Count <> 0 Then
                Me.FillProperties()
                GetRecord = True
                Exit Function
            End If
            dbFxPolicyParameter = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Prepares rsMain so it holds the row to be saved, copies the properties into it with FillRs
    ''' and returns the result of dFxPolicyParameter.InsertUpdateRecord. UpdateMode is declared
    ''' ByRef but is only read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim dbFxPolicyParameter As New Solroza.Banking.CBS.CBSData.dFxPolicyParameter
            Dim retval As Boolean
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update Then
                'this code is written to store the new value in Operator With Operator Code
                'When Editing, table(dFxPolicyParameter) returns nothing.So Don't change "If" to "If not"
                'This logic can be verified in Private Sub RecordChanges()
                If dbFxPolicyParameter.GetRecord.Rows.Count = 0 Then
                    ' No row is stored yet, so the empty table is fetched and a new row added,
                    ' which turns the update into an insert without logging any changes.
                    Me.rsMain = dbFxPolicyParameter.GetRecord
                    Dim DR As DataRow = Me.rsMain.NewRow
                    Me.rsMain.Rows.Add(DR)
                Else
                    ' On this path rsMain is not reloaded, so the table from an earlier GetRecord
                    ' is what gets written, and GetRecord must run before an existing row is
                    ' updated. RecordChanges reads the stored row on its own to log differences
                    ' before the write.
                    RecordChanges()
                End If

            Else
                ' Every mode other than edit takes the add path and appends a new row to the table
                ' that was read when it holds no row yet; otherwise row 0 is written.
                Me.rsMain = dbFxPolicyParameter.GetRecord
                If Me.rsMain.Rows.Count = 0 Then
                    Dim DR As DataRow = Me.rsMain.NewRow
                    Me.rsMain.Rows.Add(DR)
                End If
            End If

            ' Properties are copied only now, after rsMain is settled, so the add and edit paths
            ' fill the row the same way.
            Me.FillRs()
            ' The return value comes straight from the data layer; exceptions are rethrown through
            ' LANVOVEXError rather than returned as False.
            retval = dbFxPolicyParameter.InsertUpdateRecord(Me.rsMain)
            dbFxPolicyParameter = Nothing
            InsertUpdateRecord = retval
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the stored row with the current properties and adds one change-history entry for
    ''' each differing field, all sharing one batch number and one effective date. It reads the row
    ''' fresh from the data layer, so it must run before FillRs and the write, or it would see the
    ''' new values. It returns without logging anything when no row is stored.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            ' Passed both to FetchWorkingDate and as the first argument of every AddChanges call.
            Const oAType As Integer = 9999
            Dim CHANGED As Boolean
            Dim oANumber As Integer
            Dim cUpdateIndicator As Integer
            Dim bchangehistory As bChangeHistory
            Dim oEffectiveDate As Object
            Dim oDateOfEntry As Object
            Dim lngOldFXRevaluation As Integer
            Dim lngOldAdjustCurrPurSales As Integer
            Dim lngOldGenRealizedGainLossVoucher As Integer
            Dim lngOldProcessUnRealizedGainLoss As Integer
            Dim lngOldGenUnRealizedGainLossVoucher As Integer
            Dim lngOldGLRevaluationApplicable As Integer
            Dim lngOldAdjBoxBalOnDaily As Integer
            Dim curOldOperator As Decimal
            Dim lngOldStatus As Integer
            Dim lngOldTrfFxPLInBaseCurrency As Integer
            Dim lngOldFxPolicyType As Integer

            ' Every entry from this save uses this same working date as its effective date.
            oEffectiveDate = FetchWorkingDate(oAType)
            Dim dbRunningNumbers As New bRunningNumbers
            ' The batch number is drawn before the stored row is checked, so a number is used up
            ' even when nothing is logged.
            oANumber = dbRunningNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            Dim rstable As DataTable = (New Solroza.Banking.CBS.CBSData.dFxPolicyParameter).GetRecord
            If rstable Is Nothing OrElse rstable.Rows.Count = 0 Then Exit Sub

            With rstable
                ' The stored Auto column, with null treated as 0, is passed as the update
                ' indicator of every entry.
                cUpdateIndicator = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))


                ' Old values are read with the same DBNull-to-0 rule as FillProperties, so a null
                ' column and a property of 0 count as unchanged.
                lngOldFXRevaluation = IIf(IsDBNull(.Rows(0)("FXRevaluation")), 0, .Rows(0)("FXRevaluation"))

                lngOldAdjustCurrPurSales = IIf(IsDBNull(.Rows(0)("AdjustCurrPurSales")), 0, .Rows(0)("AdjustCurrPurSales"))

                lngOldGenRealizedGainLossVoucher = IIf(IsDBNull(.Rows(0)("GenRealizedGainLossVoucher")), 0, .Rows(0)("GenRealizedGainLossVoucher"))

                lngOldProcessUnRealizedGainLoss = IIf(IsDBNull(.Rows(0)("ProcessUnRealizedGainLoss")), 0, .Rows(0)("ProcessUnRealizedGainLoss"))

                lngOldGenUnRealizedGainLossVoucher = IIf(IsDBNull(.Rows(0)("GenUnRealizedGainLossVoucher")), 0, .Rows(0)("GenUnRealizedGainLossVoucher"))

                lngOldGLRevaluationApplicable = IIf(IsDBNull(.Rows(0)("GLRevaluationApplicable")), 0, .Rows(0)("GLRevaluationApplicable"))

                lngOldAdjBoxBalOnDaily = IIf(IsDBNull(.Rows(0)("AdjBoxBalOnDaily")), 0, .Rows(0)("AdjBoxBalOnDaily"))

                curOldOperator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))

                oDateOfEntry = IIf(Not IsDate(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))

                lngOldStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

                lngOldTrfFxPLInBaseCurrency = IIf(IsDBNull(.Rows(0)("TrfFxPLInBaseCurrency")), 0, .Rows(0)("TrfFxPLInBaseCurrency"))

                lngOldFxPolicyType = IIf(IsDBNull(.Rows(0)("FxPolicyType")), 0, .Rows(0)("FxPolicyType"))


                bchangehistory = New bChangeHistory
                ' Example: a null stored FXRevaluation with a property of 1 gives old 0 and new 1,
                ' so one entry is added with the values "0" and "1" and the texts "Old
                ' FXRevaluation: 0" and "New FXRevaluation: 1". Every entry records
                ' CInt(Entry_Operator) as its operator, so a non-numeric operator makes the call
                ' fail.
                If lngOldFXRevaluation <> Me.FXRevaluation Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "FXRevaluation", CStr(lngOldFXRevaluation), "Old FXRevaluation: " & CStr(lngOldFXRevaluation), CStr(Me.FXRevaluation), "New FXRevaluation: " & CStr(Me.FXRevaluation), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldAdjustCurrPurSales <> Me.AdjustCurrPurSales Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "AdjustCurrPurSales", CStr(lngOldAdjustCurrPurSales), "Old AdjustCurrPurSales: " & CStr(lngOldAdjustCurrPurSales), CStr(Me.AdjustCurrPurSales), "New AdjustCurrPurSales: " & CStr(Me.AdjustCurrPurSales), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldGenRealizedGainLossVoucher <> Me.GenRealizedGainLossVoucher Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "GenRealizedGainLossVoucher", CStr(lngOldGenRealizedGainLossVoucher), "Old GenRealizedGainLossVoucher: " & CStr(lngOldGenRealizedGainLossVoucher), CStr(Me.GenRealizedGainLossVoucher), "New GenRealizedGainLossVoucher: " & CStr(Me.GenRealizedGainLossVoucher), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldProcessUnRealizedGainLoss <> Me.ProcessUnRealizedGainLoss Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "ProcessUnRealizedGainLoss", CStr(lngOldProcessUnRealizedGainLoss), "Old ProcessUnRealizedGainLoss: " & CStr(lngOldProcessUnRealizedGainLoss), CStr(Me.ProcessUnRealizedGainLoss), "New ProcessUnRealizedGainLoss: " & CStr(Me.ProcessUnRealizedGainLoss), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldGenUnRealizedGainLossVoucher <> Me.GenUnRealizedGainLossVoucher Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "GenUnRealizedGainLossVoucher", CStr(lngOldGenUnRealizedGainLossVoucher), "Old GenUnRealizedGainLossVoucher: " & CStr(lngOldGenUnRealizedGainLossVoucher), CStr(Me.GenUnRealizedGainLossVoucher), "New GenUnRealizedGainLossVoucher: " & CStr(Me.GenUnRealizedGainLossVoucher), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldGLRevaluationApplicable <> Me.GLRevaluationApplicable Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "GLRevaluationApplicable", CStr(lngOldGLRevaluationApplicable), "Old GLRevaluationApplicable: " & CStr(lngOldGLRevaluationApplicable), CStr(Me.GLRevaluationApplicable), "New GLRevaluationApplicable: " & CStr(Me.GLRevaluationApplicable), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldAdjBoxBalOnDaily <> Me.AdjBoxBalOnDaily Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "AdjBoxBalOnDaily", CStr(lngOldAdjBoxBalOnDaily), "Old AdjBoxBalOnDaily: " & CStr(lngOldAdjBoxBalOnDaily), CStr(Me.AdjBoxBalOnDaily), "New AdjBoxBalOnDaily: " & CStr(Me.AdjBoxBalOnDaily), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                ' The old operator is converted to Double and the String property is converted to
                ' a number for the comparison; the new value is passed on as that string.
                If CDbl(curOldOperator) <> Me.Entry_Operator Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "Operator", CStr(curOldOperator), "Old Operator: " & CStr(curOldOperator), Me.Entry_Operator, "New Operator: " & Me.Entry_Operator, 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                ' Both dates are joined with an empty string and compared as text, so DBNull and
                ' date values can be compared without a type check.
                If oDateOfEntry & "" <> Me.EntryDate & "" Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "EntryDate", oDateOfEntry & "", "Old EntryDate: " & oDateOfEntry, Me.EntryDate & "", "New EntryDate: " & Me.EntryDate, 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldStatus <> Me.Status Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "Status", CStr(lngOldStatus), "Old Status: " & CStr(lngOldStatus), CStr(Me.Status), "New Status: " & CStr(Me.Status), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)
                End If

                If lngOldTrfFxPLInBaseCurrency <> Me.TrfFxPLInBaseCurrency Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "TrfFxPLInBaseCurrency", CStr(lngOldTrfFxPLInBaseCurrency), "Old TrfFxPLInBaseCurrency: " & CStr(lngOldTrfFxPLInBaseCurrency), CStr(Me.TrfFxPLInBaseCurrency), "New TrfFxPLInBaseCurrency: " & CStr(Me.TrfFxPLInBaseCurrency), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)

                End If
                ' This is the last check; the method writes nothing to the policy table itself and
                ' leaves the save to InsertUpdateRecord.
                If lngOldFxPolicyType <> Me.FxPolicyType Then
                    CHANGED = True
                    bchangehistory.AddChanges(oAType, oANumber, "FXPolicyParameter", "FxPolicyType", CStr(lngOldFxPolicyType), "Old FxPolicyType: " & CStr(lngOldFxPolicyType), CStr(Me.FxPolicyType), "New FxPolicyType: " & CStr(Me.FxPolicyType), 0, 0, oEffectiveDate, CInt(Me.Entry_Operator), 0, 0, 0, System.DBNull.Value, cUpdateIndicator, 0, 0, Nothing)

                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
