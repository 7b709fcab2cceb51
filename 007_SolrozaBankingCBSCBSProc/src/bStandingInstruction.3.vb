' Moves one standing instruction between this object's properties and the single-row table rsMain,
' and saves it through dStandingInstruction. GetRecord loads the row by code and then fills the
' properties and the display names. InsertUpdateRecord and InsertUpdateRecordforSI set the
' instruction date and the authorisation state, and set the priority on insert. They then call
' FillRs to copy the properties into the row, let the data class save it, and read the row back
' with FillProperties. rsMain and dr are shared state, so rsMain must hold a row before FillRs
' runs.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bStandingInstruction
    Inherits BusinessCommon

    'Variables to get extra info

    Private Sub FillRs()
        Try
            'If they are not in correct order instead of default
            'fields sequence in table you can use same sequence (in respect of rs) as below

            'Make Sure that it is in the order of FILLING of recordset
            'generally in the Order of estension
            dr = rsMain.Rows(0)

            dr("BranchCode") = BranchCode
            dr("Code") = Code
            dr("SIdate") = SIdate
            dr("ExpiryDate") = ExpiryDate
            dr("CreditTO") = CreditTO
            ' The convention used below is that 0 for a number, "" for a string and Nothing for a
            ' date are stored as DBNull. For example, CreditAcno = 0 writes a null credit account,
            ' and 1234 writes 1234.
            dr("CreditAcno") = IIf(CreditAcno = 0, System.DBNull.Value, CreditAcno)
            dr("DepositNumber") = DepositNumber
            dr("NextMaturityDate") = IIf(IsNothing(NextMaturityDate), System.DBNull.Value, NextMaturityDate)
            dr("LockerAlpha") = IIf(LockerAlpha = "", System.DBNull.Value, LockerAlpha)
            dr("LockerNumber") = IIf(LockerNumber = 0, System.DBNull.Value, LockerNumber)
            dr("DebitAcno") = IIf(DebitAcno = 0, System.DBNull.Value, DebitAcno)
            dr("FixedVariable") = FixedVariable
            dr("GracePeriod") = IIf(GracePeriod = 0, System.DBNull.Value, GracePeriod)
            dr("Period") = IIf(Period = 0, System.DBNull.Value, Period)
            dr("TrnType") = IIf(TrnType = 0, System.DBNull.Value, TrnType)

            ' Amount, like BranchCode, Code, FixedVariable, Indicator and Authorised, is written
            ' as it is, even when it is 0 or empty.
            dr("Amount") = Amount
            dr("MinBalance") = IIf(Minbalance = 0, System.DBNull.Value, Minbalance)
            dr("MultipleOf") = IIf(MultipleOf = 0, System.DBNull.Value, MultipleOf)
            dr("Commission") = IIf(Commission = 0, System.DBNull.Value, Commission)
            dr("TTcharges") = IIf(TTcharges = 0, System.DBNull.Value, TTcharges)
            dr("Exchange") = IIf(Exchange = 0, System.DBNull.Value, Exchange)
            dr("Postage") = IIf(Postage = 0, System.DBNull.Value, Postage)
            dr("SIcharges") = IIf(SIcharges = 0, System.DBNull.Value, SIcharges)
            dr("CreditParticulars") = IIf(CreditParticulars = "", System.DBNull.Value, CreditParticulars)
            dr("DebitParticulars") = IIf(DebitParticulars = "", System.DBNull.Value, DebitParticulars)
            dr("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
            dr("Indicator") = Indicator
            dr("RemBranchCode") = IIf(RemBranchCode = 0, System.DBNull.Value, RemBranchCode)
            dr("Favouring") = IIf(Favouring = "", System.DBNull.Value, Favouring)
            dr("LastExecutedOn") = IIf(IsNothing(LastExecutedOn), System.DBNull.Value, LastExecutedOn)
            dr("DDCommPattern") = IIf(DDCommPattern = 0, System.DBNull.Value, DDCommPattern)
            dr("DDExchPattern") = IIf(DDExchPattern = 0, System.DBNull.Value, DDExchPattern)
            dr("SIChargesCode") = IIf(SIChargesCode = 0, System.DBNull.Value, SIChargesCode)
            dr("SIPostageCode") = IIf(SIPostageCode = 0, System.DBNull.Value, SIPostageCode)
            dr("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            ' Unlike its neighbours, SIPriority is never turned into DBNull: both branches give
            ' the same value, so 0 is stored as 0.
            dr("SIPriority") = IIf(SIPriority = 0, 0, SIPriority)
            dr("SICHGSubPatt") = IIf(SIChargesSubCode = 0, System.DBNull.Value, SIChargesSubCode)
            dr("SIPostSubPatt") = IIf(SIPostageSubCode = 0, System.DBNull.Value, SIPostageSubCode)
            dr("DDCommSubPattern") = IIf(DDCommSubPattern = 0, System.DBNull.Value, DDCommSubPattern)
            dr("DDExchSubPattern") = IIf(DDExchSubPattern = 0, System.DBNull.Value, DDExchSubPattern)
            dr("STCommissionVoucherInfo") = IIf(String.IsNullOrEmpty(STCommissionVoucherInfo), System.DBNull.Value, STCommissionVoucherInfo)
            dr("STExchangeVoucherInfo") = IIf(String.IsNullOrEmpty(STExchangeVoucherInfo), System.DBNull.Value, STExchangeVoucherInfo)
            dr("STPostageVoucherInfo") = IIf(String.IsNullOrEmpty(STPostageVoucherInfo), System.DBNull.Value, STPostageVoucherInfo)
            dr("STSIChargesVoucherInfo") = IIf(String.IsNullOrEmpty(STSIChargesVoucherInfo), System.DBNull.Value, STSIChargesVoucherInfo)
            dr("SysCalcCommission") = IIf(SysCalcCommission = 0, System.DBNull.Value, SysCalcCommission)
            dr("SysCalcExchange") = IIf(SysCalcExchange = 0, System.DBNull.Value, SysCalcExchange)
            dr("SysCalcPostage") = IIf(SysCalcPostage = 0, System.DBNull.Value, SysCalcPostage)
            dr("SysCalcSICharges") = IIf(SysCalcSICharges = 0, System.DBNull.Value, SysCalcSICharges)
            dr("CrossMarking") = IIf(CrossMarking = 0, System.DBNull.Value, CrossMarking)
            dr("IsForConstituentBank") = IIf(IsForConstituentBank = 0, System.DBNull.Value, IsForConstituentBank)
            dr("RemConstituentBankCode") = IIf(RemConstituentBankCode = 0, System.DBNull.Value, RemConstituentBankCode)
            dr("RemConstituentBranchCode") = IIf(RemConstituentBranchCode = 0, System.DBNull.Value, RemConstituentBranchCode)

            dr("CreationCharges") = IIf(CreationCharges = 0, System.DBNull.Value, CreationCharges)
            dr("CreationChgCode") = IIf(CreationChgCode = 0, System.DBNull.Value, CreationChgCode)
            dr("STCreatChgVoucherInfo") = IIf(String.IsNullOrEmpty(STCreatChgVoucherInfo), System.DBNull.Value, STCreatChgVoucherInfo)

            dr("UnExecutionChg") = IIf(UnExecutionChg = 0, System.DBNull.Value, UnExecutionChg)
            dr("unExecChgCode") = IIf(unExecChgCode = 0, System.DBNull.Value, unExecChgCode)

            dr("unExecChgCode") = IIf(unExecChgCode = 0, System.DBNull.Value, unExecChgCode)
            dr("STUnExecChgVoucherInfo") = IIf(String.IsNullOrEmpty(STUnExecChgVoucherInfo), System.DBNull.Value, STUnExecChgVoucherInfo)
            dr("ECSRefAuto") = IIf(ECSRefAuto = 0, System.DBNull.Value, ECSRefAuto)
            dr("OverdueOnly") = IIf(OverdueOnly = 0, System.DBNull.Value, OverdueOnly)
            dr("IsFromIB") = IIf(IsFromIB = 0, System.DBNull.Value, IsFromIB)

        Catch ex As Exception
            ' Any failure while filling is wrapped with the method name and gModuleName and then
            ' rethrown.
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    Public Sub SetComplete()
        Try
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SetComplete", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up the display names for the codes held in the properties. It runs after
    ''' FillProperties, because every lookup below reads those codes.
    ''' </summary>
    Public Sub FillRelatedProperties()
        Dim obj As bAccounts
        Dim objBranchMaster As bBranchMaster
        Try
            ' The account lookups run only while the cached name is empty. So a name already
            ' filled is kept, and no second lookup is made.
            If Me.mvarCrAcName = "" Then
                obj = New bAccounts
                ' The name, alpha code and currency are copied only when GetRecord returns True.
                ' If the account is not found, they keep their previous values.
                If obj.GetRecord(Me.CreditAcno, Nothing, 0, 0.0F, True, True) Then
                    Me.mvarCrAcName = obj.Name
                    Me.CrAcAlpha = obj.AccountType.AlphaCode
                    Me.CrAcCurrency = obj.CurrencyCode
                End If
                obj = Nothing
            End If

            If Me.mvarDrAcName = "" Then
                obj = New bAccounts
                If obj.GetRecord(Me.DebitAcno, Nothing, 0, 0.0F, True, True) Then
                    Me.mvarDrAcName = obj.Name
                    Me.DrAcAlpha = obj.AccountType.AlphaCode
                    Me.DrAcCurrency = obj.CurrencyCode
                End If
                obj = Nothing
            End If

            ' When IsForConstituentBank is 0, the remitting branch name comes from bBranchMaster.
            ' The lookup needs RemBranchCode > 0 and a name not yet filled.
            If Me.mvarIsForConstituentBank = 0 Then
                If Me.RemBranchCode > 0 And Me.mvarRemBrName = "" Then
                    objBranchMaster = New bBranchMaster
                    If objBranchMaster.GetRecord(Me.RemBranchCode) Then
                        Me.mvarRemBrName = objBranchMaster.Name
                    End If
                    objBranchMaster = Nothing
                End If
            Else
                ' For a constituent bank, both codes must be positive. A name that is found
                ' replaces any existing mvarRemBrName, because here the name is not checked for
                ' being empty first.
                If Me.mvarRemConstituentBankCode > 0 And Me.mvarRemConstituentBranchCode > 0 Then
                    Dim objConstituentBranch As New bConstituentBranch
                    If objConstituentBranch.GetRecord(Me.mvarRemConstituentBankCode, Me.mvarRemConstituentBranchCode) Then
                        Me.mvarRemBrName = objConstituentBranch.Name
                    End If
                End If
            End If

            If Me.TrnType > 0 Then
                Dim objTrnType As bTransactionType
                objTrnType = New bTransactionType
                If objTrnType.GetRecord(Me.TrnType) Then
                    Me.mvarTrnTypeDesc = objTrnType.Name
                End If
                objTrnType = Nothing
            End If
            ' One bCommission instance serves all four pattern lookups. Each lookup runs only for
            ' a positive code and passes the ChargesPatternIdEnum that matches that charge kind.
            Dim objComm As bCommission
            objComm = New bCommission

            If Me.DDCommPattern > 0 Then
                Me.mvarDDCommDesc = objComm.GetPatternName(Me.DDCommPattern, ChargesPatternIdEnum.StandingInstDDComm)
            End If

            If Me.DDExchPattern > 0 Then
                Me.mvarDDExchDesc = objComm.GetPatternName(Me.DDExchPattern, ChargesPatternIdEnum.StandingInstDDExch)
            End If

            If Me.SIChargesCode > 0 Then
                Me.mvarSIChgDesc = objComm.GetPatternName(Me.SIChargesCode, ChargesPatternIdEnum.StandingInstSICharges)
            End If

            If Me.SIPostageCode > 0 Then
                Me.mvarSIPostageDesc = objComm.GetPatternName(Me.SIPostageCode, ChargesPatternIdEnum.StandingInstPostage)
            End If

            objComm = Nothing
            obj = Nothing
            objBranchMaster = Nothing

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRelatedProperties", gModuleName)
        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when the data class finds a row for SiCode. Otherwise the function keeps
    ''' its default value of False, but rsMain still holds the table that came back, even if it is
    ''' empty.
    ''' </summary>
    Public Function GetRecord(ByVal SiCode As Integer) As Boolean
        Try
            Me.rsMain = New dStandingInstruction().GetRecord(SiCode)
            If rsMain.Rows.Count <> 0 Then
                ' FillProperties must run first, because FillRelatedProperties reads the codes it
                ' sets.
                FillProperties()
                FillRelatedProperties()
                GetRecord = True
                Exit Function
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Prepares rsMain and the properties for the UpdateMode, copies the properties into the row,
    ''' and saves it. On an edit that is neither a pass nor a reject, it also records the changes
    ''' and marks the record unauthorised-modified.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        '  is a wrapper function on DB-class's corresponding function.
        '  It is needed when any particular function need some extra processing 'either before or after or both
        '  Otherwise simply call corresponding function of DB Functions
        Try
            Dim trandate As Object
            Dim ds As dStandingInstruction = New dStandingInstruction()
            ' The branch's working date becomes SIdate for new records and is also used in the
            ' priority calculation.
            trandate = FetchWorkingDate(Me.BranchCode)

            ' A new record, or one saved without loading first, is loaded by Code here. It then
            ' gets the branch working date as SIdate and starts unauthorised (1; a passed SI is 0).
            If Me.rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Even when no row is found, this call sets rsMain to the table the data class
                ' returns, so NewRow below gets that table's columns.
                GetRecord(Me.Code)
                ' SIdate and Authorised are set after GetRecord, so a row it loads cannot replace
                ' them through FillProperties.
                Me.SIdate = trandate
                Me.Authorised = 1

            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                Me.rsMain.Rows.Add(dr)
            ElseIf UpdateMode = DataUpdateEnum.Update Then
                dr = rsMain.Rows(0)
                ' The Authorised value is left alone while a pass or a reject is in progress. Any
                ' other update records its changes and resets the state to UNAUTHORISED_MODIFIED.
                If Not Me.blnPass And Not Me.blnReject Then
                    Me.RecordChanges()
                    Me.Authorised = AuthorisedEnum.UNAUTHORISED_MODIFIED
                End If
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                '* Fetching max of SIPriority 
                Dim objSiDb As New dStandingInstruction
                ' The priority is computed only on insert, from NextMaturityDate, DebitAcno and
                ' the working date. FillRs then stores it without nulling it.
                Me.SIPriority = objSiDb.GetNextPriority(Me.NextMaturityDate, Me.DebitAcno, trandate)
                objSiDb = Nothing
            End If


            Call FillRs()
            ' The result is whatever the data class returns from the save. FillProperties then
            ' reads the properties back from rsMain.
            InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)
            Me.FillProperties()
            ' When IsFromIB is nonzero, a normal save is followed at once by Pass with UpdateIBsi.
            ' The check on blnPass and blnReject skips this while a pass or reject is already
            ' running.
            If Me.IsFromIB Then
                If Not Me.blnPass And Not Me.blnReject Then
                    Me.Pass(Me.BranchCode, AuthoIDEnum.UpdateIBsi)
                End If

            End If


            ds = Nothing

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as InsertUpdateRecord, with some differences. It calls no
    ''' RecordChanges, computes no SIPriority on insert, sets Authorised to 3 on a plain edit, and
    ''' runs no IB pass after saving.
    ''' </summary>
    Public Function InsertUpdateRecordforSI(ByRef UpdateMode As DataUpdateEnum) As Boolean
        '  is a wrapper function on DB-class's corresponding function.
        '  It is needed when any particular function need some extra processing 'either before or after or both
        '  Otherwise simply call corresponding function of DB Functions
        Try
            Dim trandate As Object
            Dim ds As dStandingInstruction = New dStandingInstruction

            trandate = FetchWorkingDate(Me.BranchCode)

            ' As in InsertUpdateRecord, the table is loaded by Code when it is missing or when
            ' inserting. SIdate and Authorised are set afterwards, so loaded values do not replace
            ' them.
            If Me.rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Me.Code)
                Me.SIdate = trandate
                Me.Authorised = 1

            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                Me.rsMain.Rows.Add(dr)
            ElseIf UpdateMode = DataUpdateEnum.Update Then
                dr = rsMain.Rows(0)
                If Not Me.blnPass And Not Me.blnReject Then
                    ' A plain edit here sets Authorised to 3, not to AuthorisedEnum.UNAUTHORISED_MODIFIED.
                    Me.Authorised = 3
                End If
            End If

            ' On insert, SIPriority keeps the value already in the property, because this method
            ' does not compute it.
            Call FillRs()
            InsertUpdateRecordforSI = ds.InsertUpdateRecord(rsMain)
            Me.FillProperties()

            ds = Nothing

        Catch ex As Exception
            ' Errors from this method are reported under the name "InsertUpdateRecord", the same
            ' name used by the method above.
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
End Class
