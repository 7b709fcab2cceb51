' Keeps one set of risk-category parameters, keyed by currency and base type, and loads and saves
' it through dRiskCategoryParameters. It also raises an account's debit or credit risk category
' when that account's turnover passes those thresholds. GetRecord loads rsMain and copies its
' first row into the property fields. InsertUpdateRecord either builds a new row or, on update,
' first logs each field difference through RecordChanges, then copies the properties back with
' FillRs and saves. The first row of rsMain and the property fields are two copies of one record,
' so the order of these calls decides which values count as old and which as new.
' ChangeRiskCategory works on its own separately loaded instance and on one account's master row.
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bRiskCategoryParameters
    Inherits BusinessCommon
    Private mvarCurrencyCode As String
    Private mvarDrLowRiskAmount As Decimal
    Private mvarDrMediumRiskAmount As Decimal
    Private mvarDrHighRiskAmount As Decimal
    Private mvarCrLowRiskAmount As Decimal
    Private mvarCrMediumRiskAmount As Decimal
    Private mvarCrHighRiskAmount As Decimal
    Private mvarLowReviewMonths As Integer
    Private mvarMediumReviewMonths As Integer
    Private mvarHighReviewMonths As Integer
    ''' <summary>
    ''' The base type is stored as Integer but exposed as Short: the setter widens the value and the
    ''' getter narrows it back with CShort.
    ''' </summary>
    Private mvarBaseType As Integer
    ''' <summary>
    ''' Operator number used as both entry and change operator in every history entry.
    ''' FillProperties never loads it and FillRs never saves it, so callers must set
    ''' Operator_Renamed before InsertUpdateRecord.
    ''' </summary>
    Private mvarOperator As Integer

    ''' <summary>
    ''' Node passed to every change-history call. Nothing in this class assigns it, so it is 0
    ''' unless a caller sets it.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Branch passed to the insert history entry; InsertUpdateRecord replaces 0 with 9999 before
    ''' using it.
    ''' </summary>
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Working copy of the record. GetRecord replaces this table, FillProperties, FillRs and
    ''' RecordChanges touch only Rows(0), and InsertUpdateRecord hands the whole table to the data
    ''' layer.
    ''' </summary>
    Private rsMain As New DataTable
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRiskCategoryParameters"
    Public ErrorStr As String

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property DrLowRiskAmount() As Decimal
        Get
            DrLowRiskAmount = mvarDrLowRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDrLowRiskAmount = value
        End Set
    End Property

    Public Property DrMediumRiskAmount() As Decimal
        Get
            DrMediumRiskAmount = mvarDrMediumRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDrMediumRiskAmount = value
        End Set
    End Property

    Public Property DrHighRiskAmount() As Decimal
        Get
            DrHighRiskAmount = mvarDrHighRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDrHighRiskAmount = value
        End Set
    End Property

    Public Property CrLowRiskAmount() As Decimal
        Get
            CrLowRiskAmount = mvarCrLowRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCrLowRiskAmount = value
        End Set
    End Property

    Public Property CrMediumRiskAmount() As Decimal
        Get
            CrMediumRiskAmount = mvarCrMediumRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCrMediumRiskAmount = value
        End Set
    End Property

    Public Property CrHighRiskAmount() As Decimal
        Get
            CrHighRiskAmount = mvarCrHighRiskAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCrHighRiskAmount = value
        End Set
    End Property

    Public Property LowReviewMonths() As Integer
        Get
            LowReviewMonths = mvarLowReviewMonths
        End Get
        Set(ByVal value As Integer)
            mvarLowReviewMonths = value
        End Set
    End Property

    Public Property MediumReviewMonths() As Integer
        Get
            MediumReviewMonths = mvarMediumReviewMonths
        End Get
        Set(ByVal value As Integer)
            mvarMediumReviewMonths = value
        End Set
    End Property

    Public Property HighReviewMonths() As Integer
        Get
            HighReviewMonths = mvarHighReviewMonths
        End Get
        Set(ByVal value As Integer)
            mvarHighReviewMonths = value
        End Set
    End Property

    Public Property BaseType() As Short
        Get
            BaseType = CShort(mvarBaseType)
        End Get
        Set(ByVal value As Short)
            mvarBaseType = value
        End Set
    End Property

    Public Property Operator_Renamed() As Short
        Get
            Operator_Renamed = CShort(mvarOperator)
        End Get
        Set(ByVal value As Short)
            mvarOperator = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the properties, so it needs at least one row; GetRecord calls it only
    ''' after checking the count. DBNull in a numeric column becomes 0, so a null threshold reads as
    ''' zero. CurrencyCode has no null guard: a DBNull there makes CStr throw, and that error is
    ''' wrapped and rethrown like any other.
    ''' </summary>
    Private Sub FillProperties()
        Const mProcName As String = "FillProperties"

        Try
            With rsMain
                CurrencyCode = CStr(.Rows(0).Item("CurrencyCode"))
                DrLowRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrLowRiskAmount")), 0, .Rows(0).Item("DrLowRiskAmount")))
                DrMediumRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrMediumRiskAmount")), 0, .Rows(0).Item("DrMediumRiskAmount")))
                DrHighRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrHighRiskAmount")), 0, .Rows(0).Item("DrHighRiskAmount")))
                CrLowRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrLowRiskAmount")), 0, .Rows(0).Item("CrLowRiskAmount")))
                CrMediumRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrMediumRiskAmount")), 0, .Rows(0).Item("CrMediumRiskAmount")))
                CrHighRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrHighRiskAmount")), 0, .Rows(0).Item("CrHighRiskAmount")))
                LowReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("LowReviewMonths")), 0, .Rows(0).Item("LowReviewMonths")))
                MediumReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("MediumReviewMonths")), 0, .Rows(0).Item("MediumReviewMonths")))
                HighReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("HighReviewMonths")), 0, .Rows(0).Item("HighReviewMonths")))
                ' BaseType is the last field read; the operator is not taken from the row.
                BaseType = CShort(IIf(IsDBNull(.Rows(0).Item("BaseType")), 0, .Rows(0).Item("BaseType")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of FillProperties. It writes the eleven property values back into Rows(0) and leaves
    ''' AutoNo untouched. On an empty table, Rows(0) throws and the error is wrapped and rethrown.
    ''' </summary>
    Private Sub FillRs()
        Const mProcName As String = "FillRs"

        Try
            With rsMain
                .Rows(0).Item("CurrencyCode") = CurrencyCode
                .Rows(0).Item("DrLowRiskAmount") = DrLowRiskAmount
                .Rows(0).Item("DrMediumRiskAmount") = DrMediumRiskAmount
                .Rows(0).Item("DrHighRiskAmount") = DrHighRiskAmount
                .Rows(0).Item("CrLowRiskAmount") = CrLowRiskAmount
                .Rows(0).Item("CrMediumRiskAmount") = CrMediumRiskAmount
                .Rows(0).Item("CrHighRiskAmount") = CrHighRiskAmount
                .Rows(0).Item("LowReviewMonths") = LowReviewMonths
                .Rows(0).Item("MediumReviewMonths") = MediumReviewMonths
                .Rows(0).Item("HighReviewMonths") = HighReviewMonths
                .Rows(0).Item("BaseType") = BaseType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer yields at least one row. Otherwise the result stays at
    ''' its default of False and the properties keep their previous values. In both cases rsMain is
    ''' replaced by the returned table, even when it is empty. A call such as GetRecord("INR") uses
    ''' base type 0.
    ''' </summary>
    Public Function GetRecord(ByVal pCurrencyCode As String, Optional ByVal baseType As Short = 0) As Boolean
        Const mProcName As String = "GetRecord"

        Try
            Dim rsData As New dRiskCategoryParameters
            rsMain = rsData.GetRecord(pCurrencyCode, baseType)

            ' The row count is converted to Boolean, so any non-zero count counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            rsData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For Insert, or when no table is held, it starts a fresh row. Otherwise it treats the loaded
    ''' row as the stored version and logs the differences before overwriting it. UpdateMode is
    ''' ByRef, but this method never reassigns it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const mProcName As String = "InsertUpdateRecord"

        Try
            Dim rsData As New dRiskCategoryParameters
            If (rsMain Is Nothing) Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Reloading with an empty currency code and base type 0 puts the data layer's
                ' table into rsMain, and the new row below is built from that table's columns.
                GetRecord("", 0)
                Dim rsNewRow As DataRow
                rsNewRow = rsMain.NewRow
                rsMain.Rows.Add(rsNewRow)
            Else
                ' RecordChanges must run before FillRs. At this point the row still holds the
                ' loaded values and the properties hold the edited ones; after FillRs both would
                ' match and no change would be logged.
                If rsMain.Rows.Count > 0 Then
                    RecordChanges()
                End If
            End If
            ' FillRs copies the properties into Rows(0) for both the insert path and the update
            ' path.
            FillRs()
            ' The data layer's success flag becomes this method's result unchanged.
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A zero branch is replaced by 9999 before the insert is logged.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = CInt(9999)
                ' AutoNo is read from the first row after the save. Val(x & "") turns DBNull into
                ' an empty string and then 0. For example, an autono of 12 gives the description
                ' "New Auto 12", and the same 12 is passed as record id and reference.
                ADDChangeHistory(CorrectedBranchCode, "RiskCategoryParameters", "autono", Val(rsMain.Rows(0).Item("autono") & ""), "New Auto " & Val(rsMain.Rows(0).Item("autono") & ""), Val(rsMain.Rows(0).Item("autono") & ""), 0, Operator_Renamed, Operator_Renamed, CShort(DataUpdateEnum.Insert), CShort(CorrectedNode), Val(rsMain.Rows(0).Item("autono") & ""), CDec(0), Nothing, Nothing, 0)
            End If
            rsData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the loaded row (old values) with the properties (new values) and adds one
    ''' AddChanges entry per differing field. All entries share one batch number taken from the
    ''' running numbers. InsertUpdateRecord calls it only on the update path when a row exists.
    ''' </summary>
    Private Sub RecordChanges()
        Const mProcName As String = "RecordChanges"

        Try
            ' These fixed values are passed as the change-by and node arguments of every entry
            ' this method writes.
            Dim changeBy As Short = 9999
            Dim changeNode As Short = 1

            Dim recordChanged As Boolean

            Dim bizHeaders As bChangeHistory
            Dim bizCurrency As bCurrency
            ' The working date is fetched once and stamped on every entry of this batch.
            Dim workingDate As Object = FetchWorkingDate(changeBy)

            Dim currAutono As Integer = 0
            bizCurrency = New bCurrency
            bizCurrency.GetRecord(mvarCurrencyCode)
            currAutono = bizCurrency.NumCode
            bizCurrency = Nothing
            ' A currency whose lookup returns NumCode 0 falls back to 1.
            If currAutono = 0 Then currAutono = 1
            Dim bizRunNum As New bRunningNumbers
            ' The batch number is drawn before any comparison, so one number is used up even when
            ' no field differs.
            Dim UpdateAuto As Integer = bizRunNum.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Dim autoNo As Integer

            ' These locals shadow the properties of the same names. Inside this method a bare name
            ' means the old row value and Me.Name means the new property value; dropping a Me.
            ' would compare a value with itself and log nothing.
            Dim DrLowRiskAmount As Decimal
            Dim DrMediumRiskAmount As Decimal
            Dim DrHighRiskAmount As Decimal
            Dim CrLowRiskAmount As Decimal
            Dim CrMediumRiskAmount As Decimal
            Dim CrHighRiskAmount As Decimal
            Dim LowReviewMonths As Integer
            Dim MediumReviewMonths As Integer
            Dim HighReviewMonths As Integer
            Dim BaseType As Short

            With rsMain
                ' AutoNo defaults to 1 when null and is passed as both the record id and the
                ' reference in each entry.
                autoNo = CInt(IIf(IsDBNull(.Rows(0).Item("AutoNo")), 1, .Rows(0).Item("AutoNo")))
                DrLowRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrLowRiskAmount")), 0, .Rows(0).Item("DrLowRiskAmount")))
                DrMediumRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrMediumRiskAmount")), 0, .Rows(0).Item("DrMediumRiskAmount")))
                DrHighRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("DrHighRiskAmount")), 0, .Rows(0).Item("DrHighRiskAmount")))
                CrLowRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrLowRiskAmount")), 0, .Rows(0).Item("CrLowRiskAmount")))
                CrMediumRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrMediumRiskAmount")), 0, .Rows(0).Item("CrMediumRiskAmount")))
                CrHighRiskAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CrHighRiskAmount")), 0, .Rows(0).Item("CrHighRiskAmount")))
                LowReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("LowReviewMonths")), 0, .Rows(0).Item("LowReviewMonths")))
                MediumReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("MediumReviewMonths")), 0, .Rows(0).Item("MediumReviewMonths")))
                HighReviewMonths = CInt(IIf(IsDBNull(.Rows(0).Item("HighReviewMonths")), 0, .Rows(0).Item("HighReviewMonths")))
                BaseType = CShort(IIf(IsDBNull(.Rows(0).Item("BaseType")), 0, .Rows(0).Item("BaseType")))

                bizHeaders = New bChangeHistory
                With bizHeaders
                    ' Example: the row holds 5000, the property holds 7500, and the currency is
                    ' USD. One entry is added with old text "5000", the description "USD Old
                    ' DrLowRiskAmount: 5000", new text "7500" and "USD New DrLowRiskAmount: 7500".
                    ' Equal values add nothing.
                    If DrLowRiskAmount <> Me.DrLowRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "DrLowRiskAmount", CStr(DrLowRiskAmount), Me.mvarCurrencyCode & " Old DrLowRiskAmount: " & DrLowRiskAmount, CStr(Me.DrLowRiskAmount), Me.mvarCurrencyCode & " New DrLowRiskAmount: " & Me.DrLowRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If DrMediumRiskAmount <> Me.DrMediumRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "DrMediumRiskAmount", CStr(DrMediumRiskAmount), Me.mvarCurrencyCode & " Old DrMediumRiskAmount: " & DrMediumRiskAmount, CStr(Me.DrMediumRiskAmount), Me.mvarCurrencyCode & " New DrMediumRiskAmount: " & Me.DrMediumRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If DrHighRiskAmount <> Me.DrHighRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "DrHighRiskAmount", CStr(DrHighRiskAmount), Me.mvarCurrencyCode & " Old DrHighRiskAmount: " & DrHighRiskAmount, CStr(Me.DrHighRiskAmount), Me.mvarCurrencyCode & " New DrHighRiskAmount: " & Me.DrHighRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If CrLowRiskAmount <> Me.CrLowRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "CrLowRiskAmount", CStr(CrLowRiskAmount), Me.mvarCurrencyCode & " Old CrLowRiskAmount: " & CrLowRiskAmount, CStr(Me.CrLowRiskAmount), Me.mvarCurrencyCode & " New CrLowRiskAmount: " & Me.CrLowRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If CrMediumRiskAmount <> Me.CrMediumRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "CrMediumRiskAmount", CStr(CrMediumRiskAmount), Me.mvarCurrencyCode & " Old CrMediumRiskAmount: " & CrMediumRiskAmount, CStr(Me.CrMediumRiskAmount), Me.mvarCurrencyCode & " New CrMediumRiskAmount: " & Me.CrMediumRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If CrHighRiskAmount <> Me.CrHighRiskAmount Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "CrHighRiskAmount", CStr(CrHighRiskAmount), Me.mvarCurrencyCode & " Old CrHighRiskAmount: " & CrHighRiskAmount, CStr(Me.CrHighRiskAmount), Me.mvarCurrencyCode & " New CrHighRiskAmount: " & Me.CrHighRiskAmount, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If LowReviewMonths <> Me.LowReviewMonths Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "LowReviewMonths", CStr(LowReviewMonths), Me.mvarCurrencyCode & " Old LowReviewMonths: " & LowReviewMonths, CStr(Me.LowReviewMonths), Me.mvarCurrencyCode & " New LowReviewMonths: " & Me.LowReviewMonths, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If MediumReviewMonths <> Me.MediumReviewMonths Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "MediumReviewMonths", CStr(MediumReviewMonths), Me.mvarCurrencyCode & " Old MediumReviewMonths: " & MediumReviewMonths, CStr(Me.MediumReviewMonths), Me.mvarCurrencyCode & " New MediumReviewMonths: " & Me.MediumReviewMonths, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    If HighReviewMonths <> Me.HighReviewMonths Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "HighReviewMonths", CStr(HighReviewMonths), Me.mvarCurrencyCode & " Old HighReviewMonths: " & HighReviewMonths, CStr(Me.HighReviewMonths), Me.mvarCurrencyCode & " New HighReviewMonths: " & Me.HighReviewMonths, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                    ' BaseType is compared as Short on both sides, like the property.
                    If BaseType <> Me.BaseType Then
                        recordChanged = True
                        bizHeaders.AddChanges(changeBy, UpdateAuto, "RiskCategoryParameters", "BaseType", CStr(BaseType), Me.mvarCurrencyCode & " Old BaseType: " & BaseType, CStr(Me.BaseType), Me.mvarCurrencyCode & " New BaseType: " & Me.BaseType, autoNo, 0, workingDate, Operator_Renamed, Operator_Renamed, 1, CShort(Me.CorrectedNode), DBNull.Value, autoNo, CDec(0), Val(CStr(changeNode)), Me.CorrectedNode)
                    End If
                End With
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one account against the thresholds for its currency and base type. It may raise the
    ''' debit category, the credit category or both, recording a history row and updating the
    ''' account master. The check runs only when the bank parameter switch is on and gBaseType for
    ''' the account returns more than 2.
    ''' </summary>
    Public Function ChangeRiskCategory(ByVal lngAuto As Long, ByVal dtTrnDate As Date, ByVal dblAcno As Double, ByVal bytCrDr As Byte, ByVal bytVoucherType As Byte, ByVal bytBankNature As Byte, ByVal intOpr As Integer, ByVal intNode As Integer) As Boolean
        Const mProcName As String = "ChangeRiskCategory"

        Try
            Dim dBankParameters As New dBankParameters
            Dim recordChanged As Boolean

            ' When the bank parameters disable the check, nothing below runs, including the
            ' customer update for co-operative banks.
            If dBankParameters.CheckChangeRiskCategory = True Then

                If Me.gBaseType(dblAcno) > 2 Then
                    If bytVoucherType = 1038 Then
                        Exit Function
                    End If

                    Dim dAccount As New dAccounts
                    Dim rsAccount As New DataTable
                    ' A separate instance keeps this object's own properties and rsMain untouched
                    ' while the account's parameters are loaded.
                    Dim bizRiskCategoryParameters As New bRiskCategoryParameters
                    Dim dAccountMaster As dAccountMaster
                    Dim rsMaster As DataTable
                    Dim bizRiskHistory As bRiskCategoryHistory
                    rsAccount = dAccount.GetRecord(dblAcno, "")

                    ' An account with no record leaves immediately, skipping the cleanup below.
                    If rsAccount.Rows.Count = 0 Then
                        Exit Function
                    End If

                    ' The key columns are passed as Objects and converted to String and Short at
                    ' the call. Without a parameter row nothing changes.
                    If bizRiskCategoryParameters.GetRecord(rsAccount.Rows(0).Item("Currencycode"), rsAccount.Rows(0).Item("basetype")) Then
                        dAccountMaster = New dAccountMaster
                        rsMaster = dAccountMaster.GetRecord(dblAcno, "")
                        If rsMaster.Rows.Count > 0 Then
                            bizRiskHistory = New bRiskCategoryHistory
                            ' Old and new categories start equal. A side that is not evaluated, or
                            ' does not cross a threshold, then carries its current category into
                            ' the history row and the master update.
                            bizRiskHistory.AcNo = CLng(dblAcno)
                            ' Val on ToString turns a null column into 0, so a missing category
                            ' counts as the lowest and a missing turnover counts as zero.
                            bizRiskHistory.OldDrRiskCategory = CShort(Val(rsMaster.Rows(0).Item("Riskcategory").ToString))
                            bizRiskHistory.NewDrRiskCategory = CShort(Val(rsMaster.Rows(0).Item("Riskcategory").ToString))
                            bizRiskHistory.DrTurnOver = CDec(Val(rsMaster.Rows(0).Item("DrTurnOver").ToString))
                            bizRiskHistory.OldCrRiskCategory = CShort(Val(rsMaster.Rows(0).Item("RiskCategoryCr").ToString))
                            bizRiskHistory.NewCrRiskCategory = CShort(Val(rsMaster.Rows(0).Item("RiskCategoryCr").ToString))
                            bizRiskHistory.CrTurnOver = CDec(Val(rsMaster.Rows(0).Item("CrTurnOver").ToString))
                            bizRiskHistory.ChangeBy = 1
                            bizRiskHistory.DailyAuto = CInt(lngAuto)
                            bizRiskHistory.EntryOpr = intOpr
                            bizRiskHistory.EntryNode = intNode
                            bizRiskHistory.EntryDate = dtTrnDate
                            bizRiskHistory.EntryTime = Now
                            Dim tranAmt As Decimal
                            Dim DrHRiskAmt As Decimal
                            Dim DrMRiskAmt As Decimal
                            Dim DrLRiskAmt As Decimal
                            Dim CrHRiskAmt As Decimal
                            Dim CrMRiskAmt As Decimal
                            Dim CrLRiskAmt As Decimal

                            ' Commercial banks use the stored amounts as absolute thresholds for
                            ' every base type; other banks do too, except for OD/CC/loan accounts.
                            If bytBankNature <> BankNatureEnum.CommercialBank AndAlso rsAccount.Rows(0).Item("basetype") = BaseTypeEnum.OD_CC_LOAN Then
                                ' Here the stored amounts act as multipliers of the account's
                                ' total limit. For example, a limit of 200000 and a
                                ' DrHighRiskAmount of 0.8 give a high debit threshold of 160000.
                                Dim limitAmt As Decimal = 0
                                Dim dLimit As New dLimitAccount
                                limitAmt = dLimit.getAcTotalLimit(dblAcno, dtTrnDate, False)
                                DrHRiskAmt = limitAmt * bizRiskCategoryParameters.DrHighRiskAmount
                                DrMRiskAmt = limitAmt * bizRiskCategoryParameters.DrMediumRiskAmount
                                DrLRiskAmt = limitAmt * bizRiskCategoryParameters.DrLowRiskAmount
                                CrHRiskAmt = limitAmt * bizRiskCategoryParameters.CrHighRiskAmount
                                CrMRiskAmt = limitAmt * bizRiskCategoryParameters.CrMediumRiskAmount
                                CrLRiskAmt = limitAmt * bizRiskCategoryParameters.CrLowRiskAmount
                            Else
                                ' In every other case the stored amounts are compared directly
                                ' with turnover.
                                DrHRiskAmt = bizRiskCategoryParameters.DrHighRiskAmount
                                DrMRiskAmt = bizRiskCategoryParameters.DrMediumRiskAmount
                                DrLRiskAmt = bizRiskCategoryParameters.DrLowRiskAmount
                                CrHRiskAmt = bizRiskCategoryParameters.CrHighRiskAmount
                                CrMRiskAmt = bizRiskCategoryParameters.CrMediumRiskAmount
                                CrLRiskAmt = bizRiskCategoryParameters.CrLowRiskAmount
                            End If

                            ' The debit test runs when bytCrDr is at or above AccountDebited, and
                            ' the credit test when it is at or below AccountCredited. A value that
                            ' meets both runs both sides.
                            If bytCrDr >= TranType.AccountDebited Then
                                tranAmt = dAccountMaster.GetTodaysDebitTotal(CLng(dblAcno))
                                ' Projected turnover is the stored turnover plus today's debit
                                ' total. High is tested first, then medium, then low, and each
                                ' level is reachable only from a lower category, so categories
                                ' only rise. Example with thresholds 10000/50000/100000, category
                                ' 1, turnover 40000 and today 15000: 55000 fails high, passes
                                ' medium, so the category becomes 2. The projected turnover is
                                ' stored only when a change happens.
                                If Val(rsMaster.Rows(0).Item("Riskcategory").ToString) < 3 And Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt > DrHRiskAmt Then
                                    bizRiskHistory.NewDrRiskCategory = 3
                                    bizRiskHistory.DrTurnOver = CDec(Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt)
                                    recordChanged = True
                                ElseIf Val(rsMaster.Rows(0).Item("Riskcategory").ToString) < 2 And Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt > DrMRiskAmt Then
                                    bizRiskHistory.NewDrRiskCategory = 2
                                    bizRiskHistory.DrTurnOver = CDec(Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt)
                                    recordChanged = True
                                ElseIf Val(rsMaster.Rows(0).Item("Riskcategory").ToString) < 1 And Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt > DrLRiskAmt Then
                                    bizRiskHistory.NewDrRiskCategory = 1
                                    bizRiskHistory.DrTurnOver = CDec(Val(rsMaster.Rows(0).Item("DrTurnOver").ToString) + tranAmt)
                                    recordChanged = True
                                End If
                            End If

                            ' The credit total is read through a fresh dAccountMaster, but the
                            ' same first-match-wins order applies as on the debit side.
                            If bytCrDr <= TranType.AccountCredited Then
                                Dim creditAccountMaster As New dAccountMaster
                                tranAmt = creditAccountMaster.GetTodaysCreditTotal(CLng(dblAcno))
                                ' Same rule as the debit side, using RiskCategoryCr, CrTurnOver
                                ' and the credit thresholds.
                                If Val(rsMaster.Rows(0).Item("RiskCategoryCr").ToString) < 3 And Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt > CrHRiskAmt Then
                                    bizRiskHistory.NewCrRiskCategory = 3
                                    bizRiskHistory.CrTurnOver = CDec(Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt)
                                    recordChanged = True

                                ElseIf Val(rsMaster.Rows(0).Item("RiskCategoryCr").ToString) < 2 And Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt > CrMRiskAmt Then
                                    bizRiskHistory.NewCrRiskCategory = 2
                                    bizRiskHistory.CrTurnOver = CDec(Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt)
                                    recordChanged = True

                                ElseIf Val(rsMaster.Rows(0).Item("RiskCategoryCr").ToString) < 1 And Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt > CrLRiskAmt Then
                                    bizRiskHistory.NewCrRiskCategory = 1
                                    bizRiskHistory.CrTurnOver = CDec(Val(rsMaster.Rows(0).Item("CrTurnOver").ToString) + tranAmt)
                                    recordChanged = True
                                End If
                            End If
                            ' The master row is updated only after the history insert reports
                            ' success, so within this method a category never changes on the
                            ' master without a history row.
                            If recordChanged Then
                                If bizRiskHistory.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    ' Both category columns are written even when only one side
                                    ' changed; the other keeps its current value.
                                    rsMaster.Rows(0).Item(("RiskCategory")) = bizRiskHistory.NewDrRiskCategory
                                    rsMaster.Rows(0).Item(("RiskCategoryCr")) = bizRiskHistory.NewCrRiskCategory
                                    dAccountMaster.InsertUpdateRecord(rsMaster)
                                End If
                            End If

                            ' For co-operative banks the customer-level update runs whenever the
                            ' master row exists, whether or not a category changed.
                            If bytBankNature = BankNatureEnum.CoOperativeBank Then
                                dAccount.UpdateCustomerRiskCategory(CLng(dblAcno), CInt(Val(rsAccount.Rows(0).Item("CustomerNumber").ToString)))
                            End If
                        End If
                    End If
                    ' Releases the helper objects; rsMaster may still be Nothing here when no
                    ' parameter row was found.
                    bizRiskCategoryParameters = Nothing
                    bizRiskHistory = Nothing
                    dAccountMaster = Nothing
                    dAccount = Nothing

                    ' rsMaster is assigned only after a parameter row is found, so the Nothing
                    ' check keeps this cleanup from failing on that path.
                    If rsMaster IsNot Nothing Then
                        rsMaster.Rows.Clear()
                        rsMaster.Clear()
                        rsMaster.Dispose()
                        rsMaster = Nothing
                    End If

                    ' The account table is cleared and disposed the same way once checks are done.
                    If rsAccount IsNot Nothing Then
                        rsAccount.Rows.Clear()
                        rsAccount.Clear()
                        rsAccount.Dispose()
                        rsAccount = Nothing
                    End If

                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, mProcName, gModuleName)
        End Try
    End Function
End Class
