' Fills one DataRow of rsMain for a reference table picked by StatCode. On insert it builds a
' fresh row and appends it at the end; in every other mode it edits rsMain.Rows(0) in place. The
' values come from instance properties that the caller sets beforehand. Each table goes through
' the same pipeline: an If chain that picks the description column, then LangId for tables outside
' a long exclusion list, then a Select Case of table-specific columns, then RiskScore and RiskType
' for sector and industry-type tables. On the update path, comparisons of stored against new
' values feed objHist.AddChanges ahead of the assignments. Those entries are grouped under
' iBatchID and keyed by iFirstCode and iSecondCode, which are not locals, so they outlive the
' call. Option Strict Off lets the Object values read from the row be compared with, and assigned
' from, the properties late-bound.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSDBConnection
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bStatistics
    Inherits BusinessCommon

    ''' <summary>
    ''' Fills the row for one reference table, chosen by StatCode. On insert it builds a new row
    ''' and appends it to rsMain. On any other mode it changes rsMain.Rows(0) in place. On
    ''' update, each column whose value changes gets an entry through objHist before it is
    ''' overwritten. The entry carries the batch id, the table name, the column, the old and new
    ''' values, the working date, Operator, NodeId, iFirstCode and iSecondCode. PEnUS decides
    ''' LangId: zero means the current UI culture name, anything else means "en-US". When rsMain
    ''' is Nothing the method does nothing and raises nothing.
    ''' </summary>
    Private Sub FillRs(ByVal StatCode As iEnumClass.spStatictics, ByRef UpdateMode As DataUpdateEnum, ByVal PEnUS As Integer)
        Dim AllowHis As Boolean
        ' With no table loaded, neither a row nor a history entry is produced, and no error is
        ' raised.
        If Not rsMain Is Nothing Then
            ' Names the row this call works on: the detached new row on insert, or the first
            ' loaded row on update. Every column read and write below goes through it, so both
            ' branches use one set of column names and one point of failure when a name does not
            ' exist in rsMain's schema.
            Dim rstTemp As DataRow
            ' Computed once, before the Try, so both branches and every LangId comparison in this
            ' call see the same culture tag. Only tables outside the LangId exclusion list ever
            ' use it.
            Dim sLanguage As String
            sLanguage = ""
            Dim oInfo As System.Globalization.CultureInfo
            ' The UI culture of the calling thread, not the system culture, decides the
            ' language written when PEnUS is 0.
            oInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' CultureName gives the full tag, for example "fr-FR", so the stored LangId
            ' includes the region.
            sLanguage = oInfo.TextInfo.CultureName
            ' The row and history work all sits inside this Try, so each of these reaches the
            ' single Catch at the bottom: an unknown column name, a failed CDbl or late-bound
            ' conversion, an empty rsMain on update, or a Nothing CatType. The culture lookup
            ' above runs outside it.
            Try


                ' Only CBSInsert creates a row. Every other DataUpdateEnum value takes the
                ' modification path.
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' NewRow gives a row shaped like rsMain but not yet part of it, with each
                    ' column at its default, usually DBNull. Writing to it changes nothing in
                    ' rsMain until Rows.Add at the end of this branch.
                    rstTemp = rsMain.NewRow
                    If AllowHis Then
                        If Not IsDate(dWorkingDate) OrElse dWorkingDate = CDate("00:00:00") Then
                            dWorkingDate = (New DataCommon).getBankWorkingDate()
                        End If
                        If iBatchID = 0 Then
                            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                        End If
                        ' On insert, the key comes from the Code property. When Code converts
                        ' to 0, ChargesNo is used instead. For example, Code 0 and ChargesNo
                        ' 17 give iFirstCode 17, while Code 42 gives 42 whatever ChargesNo
                        ' holds. CDbl throws on text that is not a number, and that error is
                        ' rethrown through LANVOVEXError.
                        iFirstCode = Code
                        If CDbl(iFirstCode) = 0 Then
                            iFirstCode = ChargesNo
                        End If
                        iSecondCode = PEnUS
                    End If
                    ' Created on insert as well as on update, and kept on the instance afterwards.
                    ' An insert followed by an update on the same object therefore hands both
                    ' calls the same history collector.
                    If objHist Is Nothing Then
                        objHist = New bChangeHistory
                    End If
                    ' The If chain picks the one column that holds the table's text: Name,
                    ' Charges, companyname, GuaranteeType, institutionname, Pilgrimname or
                    ' Description, and Descr for every table not named. Only the first true test
                    ' runs. The update branch repeats the same chain in the same order, so moving
                    ' a table to another description column means editing both.
                    If StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or StatCode = iEnumClass.spStatictics.cCompanyShareholderAssociation Then
                        If AllowHis Then
                            If rstTemp("Name").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Name", rstTemp("Name").ToString, "Old Name: " & rstTemp("Name").ToString, Descr, "New Name: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' An empty Descr is stored as DBNull.
                        rstTemp("Name") = IIf(Descr = "", DBNull.Value, Descr)
                    ElseIf StatCode = iEnumClass.spStatictics.cChargeType Then
                        If AllowHis Then
                            If rstTemp("Charges").ToString.Trim.ToUpper <> CStr("" & Charges).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Charges", rstTemp("Charges").ToString, "Old Charges: " & rstTemp("Charges").ToString, Charges, "New Name: " & Charges, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' On insert an empty Charges is stored as DBNull.
                        rstTemp("Charges") = IIf(Charges = "", DBNull.Value, Charges)
                    ElseIf StatCode = iEnumClass.spStatictics.cIBCompanyTable Or StatCode = iEnumClass.spStatictics.cTFCompanyTable Then
                        If AllowHis Then
                            If rstTemp("companyname").ToString.Trim.ToUpper <> CStr("" & IBCompanyName).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "companyname", rstTemp("companyname").ToString, "Old companyname: " & rstTemp("companyname").ToString, IBCompanyName, "New companyname: " & IBCompanyName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' Stored as given, with no DBNull for empty text.
                        rstTemp("companyname") = IBCompanyName
                    ElseIf StatCode = iEnumClass.spStatictics.cGuaranteeType Then
                        If AllowHis Then
                            If rstTemp("GuaranteeType").ToString.Trim.ToUpper <> CStr("" & GuaranteeType).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "GuaranteeType", rstTemp("GuaranteeType").ToString, "Old GuaranteeType: " & rstTemp("GuaranteeType").ToString, GuaranteeType, "New GuaranteeType: " & GuaranteeType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' GuaranteeType is copied straight from the property. Empty text therefore
                        ' stays empty rather than becoming DBNull, unlike the Name, Charges and
                        ' Descr columns on this path.
                        rstTemp("GuaranteeType") = GuaranteeType
                    ElseIf StatCode = iEnumClass.spStatictics.cInstitution Then
                        If AllowHis Then
                            If rstTemp("institutionname").ToString.Trim.ToUpper <> CStr("" & IBInstitutionName).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "institutionname", rstTemp("institutionname").ToString, "Old institutionname: " & rstTemp("institutionname").ToString, IBInstitutionName, "New institutionname: " & IBInstitutionName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' institutionname is copied as given, with no IIf to turn empty text into
                        ' DBNull. This matches how the update branch treats the same table.
                        rstTemp("institutionname") = IBInstitutionName
                    ElseIf StatCode = iEnumClass.spStatictics.cPilgrims Then
                        If AllowHis Then
                            If rstTemp("Pilgrimname").ToString.Trim.ToUpper <> CStr("" & IBPilgrimName).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Pilgrimname", rstTemp("Pilgrimname").ToString, "Old Pilgrimname: " & rstTemp("Pilgrimname").ToString, IBPilgrimName, "New Pilgrimname: " & IBPilgrimName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' The pilgrim name takes IBPilgrimName unchanged. Like the company and
                        ' institution columns, it keeps empty text instead of storing DBNull.
                        rstTemp("Pilgrimname") = IBPilgrimName
                    ElseIf StatCode = iEnumClass.spStatictics.cEventsTable Or StatCode = iEnumClass.spStatictics.cNotesEventsTable Then
                        If AllowHis Then
                            If rstTemp("Description").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Description", rstTemp("Description").ToString, "Old Description: " & rstTemp("Description").ToString, Descr, "New Description: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' Stored as given, with no DBNull for empty text.
                        rstTemp("Description") = Descr
                    ElseIf StatCode = iEnumClass.spStatictics.cVouchers Then
                        If AllowHis Then
                            If Val(rstTemp("RefNoRequired").ToString) <> RefNoRequired Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RefNoRequired", rstTemp("RefNoRequired").ToString, "Old RefNoRequired: " & rstTemp("RefNoRequired").ToString, RefNoRequired, "New RefNoRequired: " & RefNoRequired, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        If AllowHis Then
                            If Val(rstTemp("RefNoUnique").ToString) <> RefNoUnique Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RefNoUnique", rstTemp("RefNoUnique").ToString, "Old RefNoUnique: " & rstTemp("RefNoUnique").ToString, RefNoUnique, "New RefNoUnique: " & RefNoUnique, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        If AllowHis Then
                            If rstTemp("Descr").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Descr", rstTemp("Descr").ToString, "Old Descr: " & rstTemp("Descr").ToString, Descr, "New Descr: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' The three voucher columns are assigned together after their checks.
                        ' Only Descr turns empty text into DBNull.
                        rstTemp("RefNoRequired") = RefNoRequired
                        rstTemp("RefNoUnique") = RefNoUnique
                        ' Descr = "" is True for Nothing as well as for empty text, because VB
                        ' string comparison treats Nothing as an empty string. Either one leaves
                        ' the column DBNull. IIf evaluates both DBNull.Value and Descr before it
                        ' chooses, and its Object result is what the column receives.
                        rstTemp("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    Else
                        If AllowHis Then
                            If rstTemp("Descr").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Descr", rstTemp("Descr").ToString, "Old Descr: " & rstTemp("Descr").ToString, Descr, "New Descr: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' The default description column for tables not matched above. Empty
                        ' text becomes DBNull.
                        rstTemp("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    End If

                    ' LangId is written only for tables outside this list. Tables in the list
                    ' get no LangId handling in this method. The update branch checks the same
                    ' set of tables in a slightly different order, and both must be kept in
                    ' step. Otherwise an insert and a later update of the same table would
                    ' disagree on whether LangId is written. Or and And here do not
                    ' short-circuit, so every comparison is evaluated.
                    If Not (StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or _
                    StatCode = iEnumClass.spStatictics.cChargeType Or _
                    StatCode = iEnumClass.spStatictics.cCode4) And _
                    StatCode <> iEnumClass.spStatictics.cIBCompanyTable And _
                    StatCode <> iEnumClass.spStatictics.cInstitution And _
                        StatCode <> iEnumClass.spStatictics.cTFCompanyTable And _
                        StatCode <> iEnumClass.spStatictics.cPilgrims And _
                        StatCode <> iEnumClass.spStatictics.cGuaranteeType And _
                        StatCode <> iEnumClass.spStatictics.cEventsTable And _
                        StatCode <> iEnumClass.spStatictics.cNotesEventsTable And _
                        StatCode <> iEnumClass.spStatictics.cTransactionCode And _
                        StatCode <> iEnumClass.spStatictics.cSweep And _
                        StatCode <> iEnumClass.spStatictics.cRevokeform And _
                        StatCode <> iEnumClass.spStatictics.cInstituteNotesMaster And _
                        StatCode <> iEnumClass.spStatictics.cAlertErrorCodes And _
                        StatCode <> iEnumClass.spStatictics.cCustomerDedupeCriteria And _
                        StatCode <> iEnumClass.spStatictics.cEntityAttributeFlags And _
                        StatCode <> iEnumClass.spStatictics.cCDDEventLOG And _
                        StatCode <> iEnumClass.spStatictics.cDirectorScreeningList And _
                        StatCode <> iEnumClass.spStatictics.cInstitutions And _
                        StatCode <> iEnumClass.spStatictics.cIslamicSwitchCodes And _
                        StatCode <> iEnumClass.spStatictics.cDepreciationAppreciation And _
                        StatCode <> iEnumClass.spStatictics.AccountType And _
                        StatCode <> iEnumClass.spStatictics.cAccountSchemeType And _
                        StatCode <> iEnumClass.spStatictics.cCurrency And _
                        StatCode <> iEnumClass.spStatictics.cAccountClassification And _
                        StatCode <> iEnumClass.spStatictics.cRemittanceType And _
                        StatCode <> iEnumClass.spStatictics.cKeyMapforProducts And _
                        StatCode <> iEnumClass.spStatictics.cTradeProduct And _
                        StatCode <> iEnumClass.spStatictics.cSwiftMsgType And _
                        StatCode <> iEnumClass.spStatictics.Country And _
                        StatCode <> iEnumClass.spStatictics.cTradeBancs And _
                        StatCode <> iEnumClass.spStatictics.cFinacleScriptMaster And _
                        StatCode <> iEnumClass.spStatictics.cScriptMaster And _
                        StatCode <> iEnumClass.spStatictics.Purpose And _
                        StatCode <> iEnumClass.spStatictics.cSourceOfFunds And _
                        StatCode <> iEnumClass.spStatictics.DocumentTypeMst Then
                        ' Only zero takes the culture path. Any other value, negative ones
                        ' included, goes to the fixed tag below. For example, PEnUS 2 on a thread
                        ' whose UI culture is "de-DE" still stores "en-US", while PEnUS 0 on that
                        ' thread stores "de-DE".
                        If PEnUS = 0 Then
                            If AllowHis Then
                                If rstTemp("LangId").ToString.Trim.ToUpper <> CStr("" & sLanguage).Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LangId", rstTemp("LangId").ToString, "Old LangId: " & rstTemp("LangId").ToString, sLanguage, "New LangId: " & sLanguage, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' An empty culture name is stored as DBNull.
                            rstTemp("LangId") = IIf(sLanguage = "", DBNull.Value, sLanguage)
                        Else
                            If AllowHis Then
                                If rstTemp("LangId").ToString.Trim.ToUpper <> CStr("" & "en-US").Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LangId", rstTemp("LangId").ToString, "Old LangId: " & rstTemp("LangId").ToString, "en-US", "New LangId: en-US", 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' Any nonzero PEnUS fixes LangId at "en-US".
                            rstTemp("LangId") = "en-US"
                        End If
                    End If
                    ' Extra columns per table on insert, using the same groups as the update
                    ' branch. Only the first matching Case runs.
                    Select Case StatCode
                        ' cSecurity adds only StockRequired here. It appears in neither exclusion
                        ' list, so its description already went to Descr and its LangId was
                        ' written by the block above.
                        Case iEnumClass.spStatictics.cSecurity
                            If AllowHis Then
                                If Val(rstTemp("StockRequired").ToString) <> StockRequired Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StockRequired", Val(rstTemp("StockRequired").ToString), "Old StockRequired: " & Val(rstTemp("StockRequired").ToString), StockRequired, "New StockRequired: " & StockRequired, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' The DataRow setter converts the property to the column's type. A
                            ' value it cannot convert raises an error, which ends in the Catch and
                            ' is rethrown, and the detached row is never added.
                            rstTemp("StockRequired") = StockRequired
                        ' cKyc carries the largest group of columns. First come five code and flag
                        ' columns: BaseCode, InsuranceReqd, DisplayCode, TODENTRYALLOWED and
                        ' InspectionReqd. Then come twelve valuation columns copied straight from
                        ' the properties.
                        Case iEnumClass.spStatictics.cKyc
                            If AllowHis Then
                                If Val(rstTemp("BaseCode").ToString) <> BaseCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "BaseCode", Val(rstTemp("BaseCode").ToString), "Old BaseCode: " & Val(rstTemp("BaseCode").ToString), BaseCode, "New BaseCode: " & BaseCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("BaseCode") = BaseCode
                            If AllowHis Then
                                If Val(rstTemp("InsuranceReqd").ToString) <> InsuranceReqd Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "InsuranceReqd", Val(rstTemp("InsuranceReqd").ToString), "Old InsuranceReqd: " & Val(rstTemp("InsuranceReqd").ToString), InsuranceReqd, "New InsuranceReqd: " & InsuranceReqd, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("InsuranceReqd") = InsuranceReqd
                            If AllowHis Then
                                If Val(rstTemp("DisplayCode").ToString) <> DisplayCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "DisplayCode", Val(rstTemp("DisplayCode").ToString), "Old DisplayCode: " & Val(rstTemp("DisplayCode").ToString), DisplayCode, "New DisplayCode: " & DisplayCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' DisplayCode is also written for cProductCode further down, from the
                            ' same DisplayCode property. A caller filling both kinds of row must
                            ' set it for each.
                            rstTemp("DisplayCode") = DisplayCode
                            If AllowHis Then
                                If Val(rstTemp("TODENTRYALLOWED").ToString) <> TODENTRYALLOWED Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "TODENTRYALLOWED", Val(rstTemp("TODENTRYALLOWED").ToString), "Old TODENTRYALLOWED: " & Val(rstTemp("TODENTRYALLOWED").ToString), TODENTRYALLOWED, "New TODENTRYALLOWED: " & TODENTRYALLOWED, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("TODENTRYALLOWED") = TODENTRYALLOWED
                            If AllowHis Then
                                If Val(rstTemp("InspectionReqd").ToString) <> InspectionReqd Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "InspectionReqd", Val(rstTemp("InspectionReqd").ToString), "Old InspectionReqd: " & Val(rstTemp("InspectionReqd").ToString), InspectionReqd, "New InspectionReqd: " & InspectionReqd, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("InspectionReqd") = InspectionReqd
                            ' Written straight from the properties, with no comparison against
                            ' the stored value.
                            rstTemp("TypeOfSecurity") = TypeOfSecurity
                            ' The column names here must match rsMain's schema, misspellings
                            ' included. An unknown name makes the DataRow indexer throw
                            ' ArgumentException, which is rethrown from the Catch.
                            rstTemp("ValuationReq") = ValuationReq
                            rstTemp("AutoCalcReq") = AutoCalcReq
                            rstTemp("DepriciationReq") = DepriciationReq
                            rstTemp("Appriciationreq") = Appriciationreq
                            ' Rates and frequencies are copied as the properties hold them. No
                            ' range check is applied here, so whatever the caller set is what the
                            ' row receives.
                            rstTemp("DepriciationRate") = DepriciationRate
                            rstTemp("AppriciationRate") = AppriciationRate
                            rstTemp("Depriciationfreq") = Depriciationfreq
                            rstTemp("AppreciationFreq") = AppreciationFreq
                            rstTemp("Margin") = Margin
                            rstTemp("SecurityRateVariance") = SecurityRateVariance
                            rstTemp("SecVarianceApplyToStaff") = SecVarianceApplyToStaff
                        ' cInterest writes an age band and two holder flags: LowerAge, HigherAge,
                        ' Joint and Minor. None of them touches the description column written
                        ' above.
                        Case iEnumClass.spStatictics.cInterest
                            If AllowHis Then
                                If Val(rstTemp("LowerAge").ToString) <> LowerAge Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LowerAge", Val(rstTemp("LowerAge").ToString), "Old LowerAge: " & Val(rstTemp("LowerAge").ToString), LowerAge, "New LowerAge: " & LowerAge, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' Nothing here ties LowerAge to HigherAge. A band such as 60 to 18 is
                            ' stored exactly as given.
                            rstTemp("LowerAge") = LowerAge
                            If AllowHis Then
                                If Val(rstTemp("HigherAge").ToString) <> HigherAge Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "HigherAge", Val(rstTemp("HigherAge").ToString), "Old HigherAge: " & Val(rstTemp("HigherAge").ToString), HigherAge, "New HigherAge: " & HigherAge, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("HigherAge") = HigherAge
                            If AllowHis Then
                                If Val(rstTemp("Joint").ToString) <> IsJoint Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Joint", Val(rstTemp("Joint").ToString), "Old IsJoint: " & Val(rstTemp("Joint").ToString), IsJoint, "New IsJoint: " & IsJoint, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' The row column is Joint while the property is IsJoint. In the same
                            ' way, the Minor column takes IsMinor two steps further down.
                            rstTemp("Joint") = IsJoint
                            If AllowHis Then
                                If Val(rstTemp("Minor").ToString) <> IsMinor Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Minor", Val(rstTemp("Minor").ToString), "Old IsMinor: " & Val(rstTemp("Minor").ToString), IsMinor, "New IsMinor: " & IsMinor, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Minor") = IsMinor
                        ' Religion rows hold one extra numeric column, ReligionCode, beside the
                        ' shared description and LangId.
                        Case iEnumClass.spStatictics.Religion
                            If AllowHis Then
                                If Val(rstTemp("ReligionCode").ToString) <> ReligionCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ReligionCode", Val(rstTemp("ReligionCode").ToString), "Old ReligionCode: " & Val(rstTemp("ReligionCode").ToString), ReligionCode, "New ReligionCode: " & ReligionCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("ReligionCode") = ReligionCode
                        ' Relation rows store RelationWithMinor and MultipleRelation, both taken
                        ' from properties with the same names.
                        Case iEnumClass.spStatictics.Relation
                            If AllowHis Then
                                If Val(rstTemp("RelationWithMinor").ToString) <> RelationWithMinor Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RelationWithMinor", Val(rstTemp("RelationWithMinor").ToString), "Old RelationWithMinor: " & Val(rstTemp("RelationWithMinor").ToString), RelationWithMinor, "New RelationWithMinor: " & RelationWithMinor, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RelationWithMinor") = RelationWithMinor
                            If AllowHis Then
                                If Val(rstTemp("MultipleRelation").ToString) <> MultipleRelation Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "MultipleRelation", Val(rstTemp("MultipleRelation").ToString), "Old MultipleRelation: " & Val(rstTemp("MultipleRelation").ToString), MultipleRelation, "New MultipleRelation: " & MultipleRelation, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("MultipleRelation") = MultipleRelation
                        ' cCustomerProfile writes eight flags: Applicable, five period columns
                        ' (Monthly to OnMaturity), Staff and SeniorCitizen. IntInd follows them.
                        Case iEnumClass.spStatictics.cCustomerProfile
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("Applicable")), 0, rstTemp("Applicable"))) <> Applicable Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Applicable", Val(rstTemp("Applicable").ToString), "Old Applicable: " & Val(rstTemp("Applicable").ToString), Applicable, "New Applicable: " & Applicable, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Applicable") = Applicable
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("Monthly")), 0, rstTemp("Monthly"))) <> Monthly Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Monthly", Val(rstTemp("Monthly").ToString), "Old Monthly: " & Val(rstTemp("Monthly").ToString), Monthly, "New Monthly: " & Monthly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Monthly") = Monthly
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("Quarterly")), 0, rstTemp("Quarterly"))) <> Quarterly Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Quarterly", Val(rstTemp("Quarterly").ToString), "Old Quarterly: " & Val(rstTemp("Quarterly").ToString), Quarterly, "New Quarterly: " & Quarterly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Quarterly") = Quarterly
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("HalfYearly")), 0, rstTemp("HalfYearly"))) <> HalfYearly Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "HalfYearly", Val(rstTemp("HalfYearly").ToString), "Old HalfYearly: " & Val(rstTemp("HalfYearly").ToString), HalfYearly, "New HalfYearly: " & HalfYearly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("HalfYearly") = HalfYearly
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("Yearly")), 0, rstTemp("Yearly"))) <> Yearly Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Yearly", Val(rstTemp("Yearly").ToString), "Old Yearly: " & Val(rstTemp("Yearly").ToString), Yearly, "New Yearly: " & Yearly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Yearly") = Yearly
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("OnMaturity")), 0, rstTemp("OnMaturity"))) <> OnMaturity Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "OnMaturity", Val(rstTemp("OnMaturity").ToString), "Old OnMaturity: " & Val(rstTemp("OnMaturity").ToString), OnMaturity, "New OnMaturity: " & OnMaturity, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("OnMaturity") = OnMaturity
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("Staff")), 0, rstTemp("Staff"))) <> Staff Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Staff", Val(rstTemp("Staff").ToString), "Old Staff: " & Val(rstTemp("Staff").ToString), Staff, "New Staff: " & Staff, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Staff") = Staff
                            If AllowHis Then
                                If Math.Abs(IIf(IsDBNull(rstTemp("SeniorCitizen")), 0, rstTemp("SeniorCitizen"))) <> SeniorCitizen Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "SeniorCitizen", Val(rstTemp("SeniorCitizen").ToString), "Old SeniorCitizen: " & Val(rstTemp("SeniorCitizen").ToString), SeniorCitizen, "New SeniorCitizen: " & SeniorCitizen, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("SeniorCitizen") = SeniorCitizen
                            ' IntInd goes into the new row with no comparison.
                            rstTemp("IntInd") = IntInd
                        ' Product code rows get seven columns: a code range (StartCode, EndCode),
                        ' DisplayCode, MRTPCode, WeakerCodeReq, RiskScore and RiskType.
                        Case iEnumClass.spStatictics.cProductCode
                            If AllowHis Then
                                If Val(rstTemp("StartCode").ToString) <> StartCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StartCode", Val(rstTemp("StartCode").ToString), "Old StartCode: " & Val(rstTemp("StartCode").ToString), StartCode, "New StartCode: " & StartCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' StartCode and EndCode are stored independently. Nothing here
                            ' requires StartCode to be lower than EndCode.
                            rstTemp("StartCode") = StartCode
                            If AllowHis Then
                                If Val(rstTemp("EndCode").ToString) <> EndCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "EndCode", Val(rstTemp("EndCode").ToString), "Old EndCode: " & Val(rstTemp("EndCode").ToString), EndCode, "New EndCode: " & EndCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("EndCode") = EndCode
                            If AllowHis Then
                                If Val(rstTemp("DisplayCode").ToString) <> DisplayCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "DisplayCode", Val(rstTemp("DisplayCode").ToString), "Old DisplayCode: " & Val(rstTemp("DisplayCode").ToString), DisplayCode, "New DisplayCode: " & DisplayCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("DisplayCode") = DisplayCode
                            If AllowHis Then
                                If Val(rstTemp("MRTPCode").ToString) <> MRTPCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "MRTPCode", Val(rstTemp("MRTPCode").ToString), "Old MRTPCode: " & Val(rstTemp("MRTPCode").ToString), MRTPCode, "New MRTPCode: " & MRTPCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("MRTPCode") = MRTPCode
                            If AllowHis Then
                                If Val(rstTemp("WeakerCodeReq").ToString) <> WeakerCodeReq Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "WeakerCodeReq", Val(rstTemp("WeakerCodeReq").ToString), "Old WeakerCodeReq: " & Val(rstTemp("WeakerCodeReq").ToString), WeakerCodeReq, "New WeakerCodeReq: " & WeakerCodeReq, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("WeakerCodeReq") = WeakerCodeReq
                            If AllowHis Then
                                If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskScore") = RiskScore
                            If AllowHis Then
                                If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskType") = RiskType
                        ' cOtherProductCode keeps only the range pair. It has none of the display,
                        ' MRTP, weaker-section or risk columns that cProductCode writes.
                        Case iEnumClass.spStatictics.cOtherProductCode
                            If AllowHis Then
                                If Val(rstTemp("StartCode").ToString) <> StartCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StartCode", Val(rstTemp("StartCode").ToString), "Old StartCode: " & Val(rstTemp("StartCode").ToString), StartCode, "New StartCode: " & StartCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("StartCode") = StartCode
                            If AllowHis Then
                                If Val(rstTemp("EndCode").ToString) <> EndCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "EndCode", Val(rstTemp("EndCode").ToString), "Old EndCode: " & Val(rstTemp("EndCode").ToString), EndCode, "New EndCode: " & EndCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("EndCode") = EndCode
                        ' Client type rows add a single numeric column, taken from the ClientType
                        ' property.
                        Case iEnumClass.spStatictics.cClientType
                            If AllowHis Then
                                If Val(rstTemp("ClientType").ToString) <> ClientType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ClientType", Val(rstTemp("ClientType").ToString), "Old ClientType: " & Val(rstTemp("ClientType").ToString), ClientType, "New ClientType: " & ClientType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("ClientType") = ClientType
                        ' Bullion rows add BullionType only, beside the description and LangId.
                        Case iEnumClass.spStatictics.cBullion
                            If AllowHis Then
                                If Val(rstTemp("BullionType").ToString) <> BullionType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "BullionType", Val(rstTemp("BullionType").ToString), "Old BullionType: " & Val(rstTemp("BullionType").ToString), BullionType, "New BullionType: " & BullionType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("BullionType") = BullionType
                        ' Nationality rows store three text columns: Nationality, NameLocal and
                        ' ShortCode. Each is written from its property without trimming.
                        Case iEnumClass.spStatictics.cNationality
                            If AllowHis Then
                                If rstTemp("Nationality").ToString.Trim.ToUpper <> CStr("" & Nationality).Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Nationality", rstTemp("Nationality").ToString.Trim, "Old Nationality: " & rstTemp("Nationality").ToString.Trim, CStr("" & Nationality).Trim, "New Nationality: " & CStr("" & Nationality).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' Written untrimmed even though the comparison above it trims both
                            ' sides, so surrounding spaces in the property reach the column.
                            rstTemp("Nationality") = Nationality
                            If AllowHis Then
                                If rstTemp("NameLocal").ToString.Trim.ToUpper <> CStr("" & NameLocal).Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "NameLocal", rstTemp("NameLocal").ToString.Trim, "Old NameLocal: " & rstTemp("NameLocal").ToString.Trim, CStr("" & NameLocal).Trim, "New NameLocal: " & CStr("" & NameLocal).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("NameLocal") = NameLocal
                            If AllowHis Then
                                If rstTemp("ShortCode").ToString.Trim.ToUpper <> CStr("" & ShortCode).Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ShortCode", rstTemp("ShortCode").ToString.Trim, "Old ShortCode: " & rstTemp("ShortCode").ToString.Trim, CStr("" & ShortCode).Trim, "New ShortCode: " & CStr("" & ShortCode).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("ShortCode") = ShortCode
                        ' Prime lending rate rows hold Limit, Rate, Member and FormType.
                        Case iEnumClass.spStatictics.cPrimeLendingRate
                            If AllowHis Then
                                If Val(rstTemp("Limit").ToString) <> CDbl(Limit) Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Limit", Val(rstTemp("Limit").ToString), "Old Limit: " & Val(rstTemp("Limit").ToString), Limit, "New Limit: " & Limit, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' Limit goes in without CDbl. The column's type decides how the
                            ' property converts, and the CDbl above only serves the comparison.
                            rstTemp("Limit") = Limit
                            If AllowHis Then
                                If Val(rstTemp("Rate").ToString) <> CDbl(Rate) Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Rate", Val(rstTemp("Rate").ToString), "Old Rate: " & Val(rstTemp("Rate").ToString), Rate, "New Rate: " & Rate, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Rate") = Rate
                            If AllowHis Then
                                If Val(rstTemp("Member").ToString) <> Member Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Member", Val(rstTemp("Member").ToString), "Old Member: " & Val(rstTemp("Member").ToString), Member, "New Member: " & Member, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Member") = Member
                            ' FormType goes into the new row with no comparison.
                            rstTemp("FormType") = FormType
                        ' Credit card limit rows add Indicator only.
                        Case iEnumClass.spStatictics.cCreditCardLimit
                            If AllowHis Then
                                If Val(rstTemp("Indicator").ToString) <> Indicator Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Indicator", Val(rstTemp("Indicator").ToString), "Old Indicator: " & Val(rstTemp("Indicator").ToString), Indicator, "New Indicator: " & Indicator, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Indicator") = Indicator
                        ' InsuranceCompanyMst is matched twice in this branch. The description
                        ' chain filled Name, and this Case fills CompCode, so a new insurance row
                        ' carries both.
                        Case iEnumClass.spStatictics.InsuranceCompanyMst
                            If AllowHis Then
                                If Val(rstTemp("CompCode").ToString) <> InsuranceCompanyCode Then
                                    ' The insurance company code goes into CompCode, while its
                                    ' description went into Name above.
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CompCode", Val(rstTemp("CompCode").ToString), "Old InsuranceCompanyCode: " & Val(rstTemp("CompCode").ToString), InsuranceCompanyCode, "New InsuranceCompanyCode: " & InsuranceCompanyCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' CompCode takes InsuranceCompanyCode. The property name differs from
                            ' the column name.
                            rstTemp("CompCode") = InsuranceCompanyCode
                        ' Shareholder association rows carry PositionInCompany, CustNo and a
                        ' FromDate to ToDate period. The description went to Name through the
                        ' first test of the chain.
                        Case iEnumClass.spStatictics.cCompanyShareholderAssociation
                            If AllowHis Then
                                If rstTemp("PositionInCompany").ToString.Trim.ToUpper <> CStr("" & PositionInCompany).Trim.ToUpper Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "PositionInCompany", rstTemp("PositionInCompany").ToString.Trim, "Old PositionInCompany: " & rstTemp("PositionInCompany").ToString.Trim, CStr("" & PositionInCompany).Trim, "New PositionInCompany: " & CStr("" & PositionInCompany).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("PositionInCompany") = PositionInCompany
                            If AllowHis Then
                                If Val(rstTemp("CustNo").ToString) <> CustNo Then
                                    ' CustNo is compared numerically through Val but recorded
                                    ' as trimmed text.
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CustNo", rstTemp("CustNo").ToString.Trim, "Old CustNo: " & rstTemp("CustNo").ToString.Trim, CStr("" & CustNo).Trim, "New CustNo: " & CStr("" & CustNo).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("CustNo") = CustNo
                            ' Both dates pass through GetDateForDB before being stored.
                            rstTemp("FromDate") = GetDateForDB(FromDate)
                            ' FromDate and ToDate are converted separately. Nothing here checks
                            ' that FromDate comes before ToDate.
                            rstTemp("ToDate") = GetDateForDB(ToDate)
                        ' City rows write the code into CityCode from the City property.
                        Case iEnumClass.spStatictics.cCity
                            If AllowHis Then
                                If Val(rstTemp("CityCode").ToString) <> City Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CityCode", Val(rstTemp("CityCode").ToString), "Old City: " & Val(rstTemp("CityCode").ToString), City, "New City: " & City, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("CityCode") = City
                        ' Charge types are the one table where this method writes the key column
                        ' ChargesNo, and it does so only here on insert.
                        Case iEnumClass.spStatictics.cChargeType
                            If AllowHis Then
                                If Val(rstTemp("PLACNo").ToString) <> PLACNo Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "PLACNo", Val(rstTemp("PLACNo").ToString), "Old PLACNo: " & Val(rstTemp("PLACNo").ToString), PLACNo, "New PLACNo: " & PLACNo, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' ChargesNo is set only on insert. On update it is left as stored,
                            ' because it serves as the history key there.
                            rstTemp("ChargesNo") = ChargesNo
                            ' PLAcNo and PLACNo name the same column. A DataTable looks columns up
                            ' by name without regard to case when only one column matches, so the
                            ' written value lands where the comparison above reads.
                            rstTemp("PLAcNo") = PLACNo
                            If AllowHis Then
                                If Val(rstTemp("Opr").ToString) <> Opr Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Opr", Val(rstTemp("Opr").ToString), "Old Opr: " & Val(rstTemp("Opr").ToString), Opr, "New Opr: " & Opr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Opr") = Opr
                            ' On insert EntryTime is written directly, without the date checks
                            ' used on update.
                            rstTemp("EntryTime") = EntryTime
                            If AllowHis Then
                                If Val(rstTemp("Status").ToString) <> Status Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Status", Val(rstTemp("Status").ToString), "Old Status: " & Val(rstTemp("Status").ToString), Status, "New Status: " & Status, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' Status is copied from the property. It is the last column set for a
                            ' new charge type row.
                            rstTemp("Status") = Status
                        ' Holiday maintenance and the five company, guarantee, institution and
                        ' pilgrim tables all store GLAccountNo.
                        Case iEnumClass.spStatictics.cIBCompanyTable, iEnumClass.spStatictics.cGuaranteeType, iEnumClass.spStatictics.cInstitution, iEnumClass.spStatictics.cPilgrims, iEnumClass.spStatictics.cTFCompanyTable, iEnumClass.spStatictics.cHolidayMaintenance
                            ' All six tables in this Case take GLAccountNo from the GLACNo
                            ' property. cHolidayMaintenance is not matched in the description
                            ' chain, so it also has Descr and LangId written.
                            If AllowHis Then
                                If Val(rstTemp("GLAccountNo").ToString) <> GLACNo Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "GLAccountNo", Val(rstTemp("GLAccountNo").ToString), "Old GLAccountNo: " & Val(rstTemp("GLAccountNo").ToString), GLACNo, "New GLAccountNo: " & GLACNo, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("GLAccountNo") = GLACNo
                        ' On insert, occupation rows get OccupationCode from the property.
                        Case iEnumClass.spStatictics.Occupation
                            If AllowHis Then
                                If Val(rstTemp("OccupationCode").ToString) <> OccupationCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "OccupationCode", Val(rstTemp("OccupationCode").ToString), "Old OccupationCode: " & Val(rstTemp("OccupationCode").ToString), OccupationCode, "New OccupationCode: " & OccupationCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("OccupationCode") = OccupationCode
                        ' cGoodCode writes ClassificationCode, constType (from CatType), RiskScore
                        ' and RiskType. That makes it one of the three tables, with cProductCode
                        ' and the sector and industry pair, that carry the risk columns.
                        Case iEnumClass.spStatictics.cGoodCode
                            If AllowHis Then
                                If Val(rstTemp("ClassificationCode").ToString) <> ClassificationCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ClassificationCode", Val(rstTemp("ClassificationCode").ToString), "Old ClassificationCode: " & Val(rstTemp("ClassificationCode").ToString), ClassificationCode, "New ClassificationCode: " & ClassificationCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("ClassificationCode") = ClassificationCode
                            ' CatType is trimmed before storing. A Nothing CatType throws
                            ' here.
                            rstTemp("constType") = CatType.Trim
                            If AllowHis Then
                                If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskScore") = RiskScore
                            If AllowHis Then
                                If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskType") = RiskType
                        ' Card data rows write five columns: CardLimitAmount, ExpiryMonths,
                        ' SwitchCode, LimitCount and Active.
                        Case iEnumClass.spStatictics.cCardData
                            If AllowHis Then
                                If Val(rstTemp("CardLimitAmount").ToString) <> CDbl(CardLimitAmount) Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CardLimitAmount", Val(rstTemp("CardLimitAmount").ToString), "Old CardLimitAmount: " & Val(rstTemp("CardLimitAmount").ToString), CardLimitAmount, "New CardLimitAmount: " & CardLimitAmount, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' CardLimitAmount goes to the row unconverted. The CDbl above it only
                            ' serves the comparison.
                            rstTemp("CardLimitAmount") = CardLimitAmount
                            If AllowHis Then
                                If Val(rstTemp("ExpiryMonths").ToString) <> ExpiryMonths Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ExpiryMonths", Val(rstTemp("ExpiryMonths").ToString), "Old ExpiryMonths: " & Val(rstTemp("ExpiryMonths").ToString), ExpiryMonths, "New ExpiryMonths: " & ExpiryMonths, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("ExpiryMonths") = ExpiryMonths
                            If AllowHis Then
                                If Val(rstTemp("SwitchCode").ToString) <> SwitchCode Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "SwitchCode", Val(rstTemp("SwitchCode").ToString), "Old SwitchCode: " & Val(rstTemp("SwitchCode").ToString), SwitchCode, "New SwitchCode: " & SwitchCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("SwitchCode") = SwitchCode
                            If AllowHis Then
                                If Val(rstTemp("LimitCount").ToString) <> LimitCount Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LimitCount", Val(rstTemp("LimitCount").ToString), "Old LimitCount: " & Val(rstTemp("LimitCount").ToString), LimitCount, "New LimitCount: " & LimitCount, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("LimitCount") = LimitCount
                            If AllowHis Then
                                If Val(rstTemp("Active").ToString) <> Active Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Active", Val(rstTemp("Active").ToString), "Old Active: " & Val(rstTemp("Active").ToString), Active, "New Active: " & Active, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Active") = Active
                        ' Customer type rows store CustomerType and a trimmed CatType. cGoodCode
                        ' writes the same CatType into constType instead.
                        Case iEnumClass.spStatictics.cCustType
                            If AllowHis Then
                                If Val(rstTemp("CustomerType").ToString) <> CustomerType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CustomerType", Val(rstTemp("CustomerType").ToString), "Old CustomerType: " & Val(rstTemp("CustomerType").ToString), CustomerType, "New CustomerType: " & CustomerType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("CustomerType") = CustomerType
                            ' CatType is trimmed before storing. A Nothing value throws.
                            rstTemp("CatType") = CatType.Trim
                        Case iEnumClass.spStatictics.cEventsTable
                            If AllowHis Then
                                ' Type applies only to cEventsTable, not to cNotesEventsTable.
                                If Val(rstTemp("Type").ToString) <> Type Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Type", Val(rstTemp("Type").ToString), "Old Type : " & Val(rstTemp("Type").ToString), Type, "New Type : " & Type, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("Type") = Type
                    End Select
                    ' Sector and industry-type tables get RiskScore and RiskType here, outside
                    ' the Select, because no Case above matches them.
                    If StatCode = iEnumClass.spStatictics.cSector Or StatCode = iEnumClass.spStatictics.cIndustryType Then
                        If AllowHis Then
                            If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' Sector and industry-type rows take no other extra columns, so RiskScore
                        ' and RiskType are all this block adds beside the description and LangId.
                        rstTemp("RiskScore") = RiskScore
                        If AllowHis Then
                            If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        rstTemp("RiskType") = RiskType
                    End If
                    ' The new row joins rsMain only after every column is set. If an exception
                    ' is raised earlier, the row is discarded and rsMain is unchanged.
                    rsMain.Rows.Add(rstTemp)
                Else
                    'Modification
                    If Not IsDate(dWorkingDate) OrElse dWorkingDate = CDate("00:00:00") Then
                        ' CDate("00:00:00") is the default Date value, so an unset dWorkingDate
                        ' triggers a fetch of the bank working date. Later calls on the same
                        ' instance reuse the value stored here rather than fetching it again.
                        dWorkingDate = (New DataCommon).getBankWorkingDate()
                    End If
                    ' A batch id is drawn from the cBatchNumber running number only while
                    ' iBatchID is 0. It is fetched before any history entry is added, so every
                    ' change made here shares one batch. This method never resets iBatchID, so
                    ' later calls on the same instance reuse the same batch.
                    If iBatchID = 0 Then
                        iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                    End If
                    ' Update always works on the first row of rsMain, so the caller must load
                    ' exactly the row being changed before calling. Any further rows are left
                    ' untouched. An empty table throws here, and the Catch below rethrows it
                    ' through LANVOVEXError.
                    rstTemp = rsMain.Rows(0)
                    If StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or _
                        StatCode = iEnumClass.spStatictics.cCode4 Or _
                        StatCode = iEnumClass.spStatictics.cTransactionCode Or StatCode = iEnumClass.spStatictics.cSweep Or StatCode = iEnumClass.spStatictics.cRevokeform Or StatCode = iEnumClass.spStatictics.cInstituteNotesMaster Or _
                        StatCode = iEnumClass.spStatictics.cAlertErrorCodes Or _
                        StatCode = iEnumClass.spStatictics.cCustomerDedupeCriteria Or _
                        StatCode = iEnumClass.spStatictics.cEntityAttributeFlags Or _
                        StatCode = iEnumClass.spStatictics.cCDDEventLOG Or _
                        StatCode = iEnumClass.spStatictics.cDirectorScreeningList Or _
                        StatCode = iEnumClass.spStatictics.cInstitutions Or _
                        StatCode = iEnumClass.spStatictics.cIslamicSwitchCodes Or _
                        StatCode = iEnumClass.spStatictics.cDepreciationAppreciation Or _
                        StatCode = iEnumClass.spStatictics.AccountType Or _
                        StatCode = iEnumClass.spStatictics.cAccountSchemeType Or _
                        StatCode = iEnumClass.spStatictics.cCurrency Or _
                        StatCode = iEnumClass.spStatictics.cAccountClassification Or _
                        StatCode = iEnumClass.spStatictics.cRemittanceType Or _
                        StatCode = iEnumClass.spStatictics.cKeyMapforProducts Or _
                        StatCode = iEnumClass.spStatictics.cTradeProduct Or _
                        StatCode = iEnumClass.spStatictics.cSwiftMsgType Or _
                        StatCode = iEnumClass.spStatictics.Country Or _
                        StatCode = iEnumClass.spStatictics.cTradeBancs Or _
                        StatCode = iEnumClass.spStatictics.cFinacleScriptMaster Or _
                        StatCode = iEnumClass.spStatictics.cScriptMaster Or _
                        StatCode = iEnumClass.spStatictics.Purpose Or _
                        StatCode = iEnumClass.spStatictics.cSourceOfFunds Or _
                        StatCode = iEnumClass.spStatictics.DocumentTypeMst Then
                        ' iFirstCode keys every history entry written below. Both this branch
                        ' and the Else read the row's Code column. Only cChargeType reads
                        ' ChargesNo instead. The key comes from the stored row, not from the
                        ' Code property, so it names the row as it was loaded.
                        iFirstCode = rstTemp("Code")
                    ElseIf StatCode = iEnumClass.spStatictics.cChargeType Then
                        ' For charge types the stored ChargesNo names the history entries. The
                        ' Select below does not write ChargesNo on update, so the key and the row
                        ' stay consistent throughout the call.
                        iFirstCode = rstTemp("ChargesNo")
                    Else
                        iFirstCode = rstTemp("Code")
                    End If
                    ' PEnUS is the second key of every history entry, so entries for the same
                    ' Code are told apart by this flag.
                    iSecondCode = PEnUS
                    ' The history object is created on first use and kept on the instance, so
                    ' later calls add to the same object rather than starting a new one.
                    If objHist Is Nothing Then
                        objHist = New bChangeHistory
                    End If
                    If StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or StatCode = iEnumClass.spStatictics.cCompanyShareholderAssociation Then
                        ' On update, every column follows the same order: compare the stored
                        ' value with the new one, add a history entry if they differ, then
                        ' assign. Assigning first would make the old and new values equal and
                        ' lose the history entry. Text comparisons trim and upper-case both
                        ' sides, so a change in case or padding alone adds no entry but is
                        ' still written. For example, a stored "Head Office " and a new "HEAD
                        ' OFFICE" give no entry, and the column becomes "HEAD OFFICE". A
                        ' stored DBNull reads as "" through ToString, and "" & Descr turns
                        ' Nothing into "", so null on both sides also counts as no change.
                        If rstTemp("Name").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                            ' Each history call in this method passes the same fixed arguments in
                            ' this order: 9999, the batch, the table name, the column, the old
                            ' value, an old label, the new value, a new label, two zeros, the
                            ' working date, Operator_Renamed twice, 1, NodeId, DBNull.Value, then
                            ' the two keys. Calls differ only in column and values.
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Name", rstTemp("Name").ToString, "Old Name: " & rstTemp("Name").ToString, Descr, "New Name: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' For insurance company and shareholder association tables the
                        ' description goes into Name, not Descr. An empty Descr is stored as
                        ' DBNull.
                        rstTemp("Name") = IIf(Descr = "", DBNull.Value, Descr)
                    ElseIf StatCode = iEnumClass.spStatictics.cChargeType Then
                        ' A stored DBNull and an empty Charges compare equal, since both read as
                        ' "". The assignment below still stores the empty text, so the column can
                        ' move from DBNull to "" without a history entry.
                        If rstTemp("Charges").ToString.Trim.ToUpper <> CStr("" & Charges).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Charges", rstTemp("Charges").ToString, "Old Charges: " & rstTemp("Charges").ToString, Charges, "New Name: " & Charges, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' On update the Charges text is stored exactly as given, with no
                        ' DBNull for empty text.
                        rstTemp("Charges") = Charges
                    ElseIf StatCode = iEnumClass.spStatictics.cIBCompanyTable Or StatCode = iEnumClass.spStatictics.cTFCompanyTable Then
                        ' IB and TF company tables keep their description in companyname. The
                        ' value is stored as given, so empty text stays empty rather than
                        ' becoming DBNull.
                        If rstTemp("companyname").ToString.Trim.ToUpper <> CStr("" & IBCompanyName).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "companyname", rstTemp("companyname").ToString, "Old companyname: " & rstTemp("companyname").ToString, IBCompanyName, "New companyname: " & IBCompanyName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        rstTemp("companyname") = IBCompanyName
                    ElseIf StatCode = iEnumClass.spStatictics.cGuaranteeType Then
                        ' Trimming and upper-casing mean a stored "Bank " and a new "BANK" count
                        ' as the same and add no entry. The assignment below still stores the new
                        ' spelling.
                        If rstTemp("GuaranteeType").ToString.Trim.ToUpper <> CStr("" & GuaranteeType).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "GuaranteeType", rstTemp("GuaranteeType").ToString, "Old GuaranteeType: " & rstTemp("GuaranteeType").ToString, GuaranteeType, "New GuaranteeType: " & GuaranteeType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' Written unchanged, so empty text stays empty and the stored value takes
                        ' the caller's exact case and padding.
                        rstTemp("GuaranteeType") = GuaranteeType
                    ElseIf StatCode = iEnumClass.spStatictics.cInstitution Then
                        ' A stored DBNull and a new empty institution name compare equal, because
                        ' DBNull's ToString is "". In that case no entry is added, and the column
                        ' receives the empty text.
                        If rstTemp("institutionname").ToString.Trim.ToUpper <> CStr("" & IBInstitutionName).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "institutionname", rstTemp("institutionname").ToString, "Old institutionname: " & rstTemp("institutionname").ToString, IBInstitutionName, "New institutionname: " & IBInstitutionName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' The institution name is stored as given, including any padding that the
                        ' comparison above ignored.
                        rstTemp("institutionname") = IBInstitutionName
                    ElseIf StatCode = iEnumClass.spStatictics.cPilgrims Then
                        ' Same trimmed, case-insensitive test as the other name columns. For
                        ' example, "Group A" against "group a " adds no entry.
                        If rstTemp("Pilgrimname").ToString.Trim.ToUpper <> CStr("" & IBPilgrimName).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Pilgrimname", rstTemp("Pilgrimname").ToString, "Old Pilgrimname: " & rstTemp("Pilgrimname").ToString, IBPilgrimName, "New Pilgrimname: " & IBPilgrimName, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' The pilgrim name is written exactly as the property holds it.
                        rstTemp("Pilgrimname") = IBPilgrimName
                    ElseIf StatCode = iEnumClass.spStatictics.cEventsTable Or StatCode = iEnumClass.spStatictics.cNotesEventsTable Then
                        ' Events and notes-events tables keep their text in Description. An
                        ' empty Descr is stored as empty text, not DBNull.
                        If rstTemp("Description").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                            ' AddChanges receives the raw stored text and the raw Descr, not the
                            ' trimmed upper-case forms used in the test. The entry therefore shows
                            ' the values as they were.
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Description", rstTemp("Description").ToString, "Old Description: " & rstTemp("Description").ToString, Descr, "New Description: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        rstTemp("Description") = Descr
                    ElseIf StatCode = iEnumClass.spStatictics.cVouchers Then
                        ' Flag columns are compared with Val on the stored text. DBNull gives
                        ' "", and Val("") is 0, so a null stored value counts as equal to a
                        ' new value of 0 and adds no entry. The history entry still records
                        ' the raw stored text, not the Val result.
                        If Val(rstTemp("RefNoRequired").ToString) <> RefNoRequired Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RefNoRequired", rstTemp("RefNoRequired").ToString, "Old RefNoRequired: " & rstTemp("RefNoRequired").ToString, RefNoRequired, "New RefNoRequired: " & RefNoRequired, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' Worked case: a stored "1" gives Val 1, so with RefNoUnique 1 no entry is
                        ' added. A stored DBNull gives Val("") = 0, so with RefNoUnique 1 an entry
                        ' is added whose old value is empty text.
                        If Val(rstTemp("RefNoUnique").ToString) <> RefNoUnique Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RefNoUnique", rstTemp("RefNoUnique").ToString, "Old RefNoUnique: " & rstTemp("RefNoUnique").ToString, RefNoUnique, "New RefNoUnique: " & RefNoUnique, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' All three voucher comparisons run before any of the three columns is
                        ' assigned. This way each comparison sees the stored value and none
                        ' sees a value already changed in this call.
                        If rstTemp("Descr").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Descr", rstTemp("Descr").ToString, "Old Descr: " & rstTemp("Descr").ToString, Descr, "New Descr: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' Assigned only after the three comparisons above. An empty Descr is
                        ' stored as DBNull, while the two flags are stored as given.
                        rstTemp("RefNoRequired") = RefNoRequired
                        rstTemp("RefNoUnique") = RefNoUnique
                        rstTemp("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    Else
                        ' Default for every table not matched above: the description lives in
                        ' Descr, and an empty Descr is stored as DBNull rather than as empty
                        ' text.
                        If rstTemp("Descr").ToString.Trim.ToUpper <> CStr("" & Descr).Trim.ToUpper Then
                            ' Descr is logged as given, untrimmed and in its own case, while the
                            ' test above ignored padding and case.
                            objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Descr", rstTemp("Descr").ToString, "Old Descr: " & rstTemp("Descr").ToString, Descr, "New Descr: " & Descr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                        End If
                        ' IIf returns Object, so the column receives either DBNull.Value or the
                        ' Descr string. A Nothing Descr also matches "" and gives DBNull.
                        rstTemp("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    End If


                    ' Same table set as the insert branch, which makes an update write LangId
                    ' exactly where an insert does. Adding a table to one list means adding it
                    ' to the other.
                    If Not (StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or _
                    StatCode = iEnumClass.spStatictics.cChargeType Or _
                    StatCode = iEnumClass.spStatictics.cCode4) And _
                    StatCode <> iEnumClass.spStatictics.cIBCompanyTable And _
                    StatCode <> iEnumClass.spStatictics.cTFCompanyTable And _
                    StatCode <> iEnumClass.spStatictics.cInstitution And _
                        StatCode <> iEnumClass.spStatictics.cPilgrims And _
                        StatCode <> iEnumClass.spStatictics.cGuaranteeType And _
                        StatCode <> iEnumClass.spStatictics.cEventsTable And _
                        StatCode <> iEnumClass.spStatictics.cNotesEventsTable And _
                        StatCode <> iEnumClass.spStatictics.cTransactionCode And _
                        StatCode <> iEnumClass.spStatictics.cSweep And _
                        StatCode <> iEnumClass.spStatictics.cRevokeform And _
                        StatCode <> iEnumClass.spStatictics.cInstituteNotesMaster And _
                        StatCode <> iEnumClass.spStatictics.cAlertErrorCodes And _
                        StatCode <> iEnumClass.spStatictics.cCustomerDedupeCriteria And _
                        StatCode <> iEnumClass.spStatictics.cEntityAttributeFlags And _
                        StatCode <> iEnumClass.spStatictics.cCDDEventLOG And _
                        StatCode <> iEnumClass.spStatictics.cDirectorScreeningList And _
                        StatCode <> iEnumClass.spStatictics.cInstitutions And _
                        StatCode <> iEnumClass.spStatictics.cIslamicSwitchCodes And _
                        StatCode <> iEnumClass.spStatictics.cDepreciationAppreciation And _
                        StatCode <> iEnumClass.spStatictics.AccountType And _
                        StatCode <> iEnumClass.spStatictics.cAccountSchemeType And _
                        StatCode <> iEnumClass.spStatictics.cCurrency And _
                        StatCode <> iEnumClass.spStatictics.cAccountClassification And _
                        StatCode <> iEnumClass.spStatictics.cRemittanceType And _
                        StatCode <> iEnumClass.spStatictics.cKeyMapforProducts And _
                        StatCode <> iEnumClass.spStatictics.cTradeProduct And _
                        StatCode <> iEnumClass.spStatictics.cSwiftMsgType And _
                        StatCode <> iEnumClass.spStatictics.Country And _
                        StatCode <> iEnumClass.spStatictics.cTradeBancs And _
                        StatCode <> iEnumClass.spStatictics.cFinacleScriptMaster And _
                        StatCode <> iEnumClass.spStatictics.cScriptMaster And _
                        StatCode <> iEnumClass.spStatictics.Purpose And _
                        StatCode <> iEnumClass.spStatictics.cSourceOfFunds And _
                        StatCode <> iEnumClass.spStatictics.DocumentTypeMst Then
                        ' PEnUS 0 takes the thread's UI culture. For example, a thread running
                        ' under "fr-FR" stores "fr-FR". Any other PEnUS value stores "en-US"
                        ' whatever the culture.
                        If PEnUS = 0 Then
                            ' The test ignores case, so a stored "FR-FR" matches a thread culture
                            ' of "fr-FR" and adds no entry. The assignment below then rewrites the
                            ' stored spelling anyway.
                            If rstTemp("LangId").ToString.Trim.ToUpper <> CStr("" & sLanguage).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LangId", rstTemp("LangId").ToString, "Old LangId: " & rstTemp("LangId").ToString, sLanguage, "New LangId: " & sLanguage, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' An empty culture name is stored as DBNull rather than as empty
                            ' text.
                            rstTemp("LangId") = IIf(sLanguage = "", DBNull.Value, sLanguage)
                        Else
                            ' For nonzero PEnUS the stored tag is tested against the fixed "en-US"
                            ' only. The thread's culture plays no part in this branch.
                            If rstTemp("LangId").ToString.Trim.ToUpper <> CStr("" & "en-US").Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LangId", rstTemp("LangId").ToString, "Old LangId: " & rstTemp("LangId").ToString, "en-US", "New LangId: en-US", 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' A fixed "en-US" for any nonzero PEnUS. Its comparison above
                            ' ignores case, so a stored "EN-US" adds no entry.
                            rstTemp("LangId") = "en-US"
                        End If
                    End If
                    ' Select Case runs only the first matching Case, so each table gets at
                    ' most one of these column groups. The description column was already set
                    ' above, so tables such as cInsuranceCompanyCode get both Name and
                    ' CompCode. Tables with no Case here get only the description and, where
                    ' allowed, LangId.
                    Select Case StatCode
                        ' On update, cSecurity compares and rewrites StockRequired only. Its
                        ' description and LangId were handled above.
                        Case iEnumClass.spStatictics.cSecurity
                            ' Numeric columns compare Val of the stored text with the property. A
                            ' stored "1.0" and a new 1 are therefore equal, and a stored DBNull
                            ' counts as 0.
                            If Val(rstTemp("StockRequired").ToString) <> StockRequired Then
                                ' The logged old value is the Val result, so a stored DBNull
                                ' appears as 0 in history rather than as the empty text logged for
                                ' the text columns.
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StockRequired", Val(rstTemp("StockRequired").ToString), "Old StockRequired: " & Val(rstTemp("StockRequired").ToString), StockRequired, "New StockRequired: " & StockRequired, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("StockRequired") = StockRequired
                        ' Each of the five cKyc code and flag columns runs its own compare, log
                        ' and assign. A change to BaseCode alone adds one entry, and the other
                        ' four add none if unchanged.
                        Case iEnumClass.spStatictics.cKyc
                            If Val(rstTemp("BaseCode").ToString) <> BaseCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "BaseCode", Val(rstTemp("BaseCode").ToString), "Old BaseCode: " & Val(rstTemp("BaseCode").ToString), BaseCode, "New BaseCode: " & BaseCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("BaseCode") = BaseCode
                            If Val(rstTemp("InsuranceReqd").ToString) <> InsuranceReqd Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "InsuranceReqd", Val(rstTemp("InsuranceReqd").ToString), "Old InsuranceReqd: " & Val(rstTemp("InsuranceReqd").ToString), InsuranceReqd, "New InsuranceReqd: " & InsuranceReqd, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("InsuranceReqd") = InsuranceReqd
                            ' DisplayCode is handled here the same way as in the product code
                            ' Case. A stored "05" and a new 5 compare equal.
                            If Val(rstTemp("DisplayCode").ToString) <> DisplayCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "DisplayCode", Val(rstTemp("DisplayCode").ToString), "Old DisplayCode: " & Val(rstTemp("DisplayCode").ToString), DisplayCode, "New DisplayCode: " & DisplayCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("DisplayCode") = DisplayCode
                            If Val(rstTemp("TODENTRYALLOWED").ToString) <> TODENTRYALLOWED Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "TODENTRYALLOWED", Val(rstTemp("TODENTRYALLOWED").ToString), "Old TODENTRYALLOWED: " & Val(rstTemp("TODENTRYALLOWED").ToString), TODENTRYALLOWED, "New TODENTRYALLOWED: " & TODENTRYALLOWED, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("TODENTRYALLOWED") = TODENTRYALLOWED
                            If Val(rstTemp("InspectionReqd").ToString) <> InspectionReqd Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "InspectionReqd", Val(rstTemp("InspectionReqd").ToString), "Old InspectionReqd: " & Val(rstTemp("InspectionReqd").ToString), InspectionReqd, "New InspectionReqd: " & InspectionReqd, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("InspectionReqd") = InspectionReqd
                            ' These security columns are written on every update with no
                            ' comparison and no history entry. A change to any of them leaves
                            ' nothing in objHist.
                            rstTemp("TypeOfSecurity") = TypeOfSecurity
                            rstTemp("ValuationReq") = ValuationReq
                            rstTemp("AutoCalcReq") = AutoCalcReq
                            rstTemp("DepriciationReq") = DepriciationReq
                            rstTemp("Appriciationreq") = Appriciationreq
                            rstTemp("DepriciationRate") = DepriciationRate
                            rstTemp("AppriciationRate") = AppriciationRate
                            rstTemp("Depriciationfreq") = Depriciationfreq
                            rstTemp("AppreciationFreq") = AppreciationFreq
                            rstTemp("Margin") = Margin
                            rstTemp("SecurityRateVariance") = SecurityRateVariance
                            rstTemp("SecVarianceApplyToStaff") = SecVarianceApplyToStaff
                        ' The age band and holder flags are compared numerically. A stored "18"
                        ' and a new 18 are equal and add no entry.
                        Case iEnumClass.spStatictics.cInterest
                            If Val(rstTemp("LowerAge").ToString) <> LowerAge Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LowerAge", Val(rstTemp("LowerAge").ToString), "Old LowerAge: " & Val(rstTemp("LowerAge").ToString), LowerAge, "New LowerAge: " & LowerAge, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("LowerAge") = LowerAge
                            If Val(rstTemp("HigherAge").ToString) <> HigherAge Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "HigherAge", Val(rstTemp("HigherAge").ToString), "Old HigherAge: " & Val(rstTemp("HigherAge").ToString), HigherAge, "New HigherAge: " & HigherAge, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("HigherAge") = HigherAge
                            ' The column is Joint, while the history labels say IsJoint after the
                            ' property. Minor and IsMinor follow the same pattern below.
                            If Val(rstTemp("Joint").ToString) <> IsJoint Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Joint", Val(rstTemp("Joint").ToString), "Old IsJoint: " & Val(rstTemp("Joint").ToString), IsJoint, "New IsJoint: " & IsJoint, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Joint") = IsJoint
                            If Val(rstTemp("Minor").ToString) <> IsMinor Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Minor", Val(rstTemp("Minor").ToString), "Old IsMinor: " & Val(rstTemp("Minor").ToString), IsMinor, "New IsMinor: " & IsMinor, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Minor") = IsMinor
                        ' Religion rows compare and rewrite ReligionCode only.
                        Case iEnumClass.spStatictics.Religion
                            If Val(rstTemp("ReligionCode").ToString) <> ReligionCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ReligionCode", Val(rstTemp("ReligionCode").ToString), "Old ReligionCode: " & Val(rstTemp("ReligionCode").ToString), ReligionCode, "New ReligionCode: " & ReligionCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("ReligionCode") = ReligionCode
                        Case iEnumClass.spStatictics.cCustomerProfile
                            ' Math.Abs makes a stored -1 compare equal to a new 1, so the same
                            ' flag held in either form adds no entry. IIf evaluates both of
                            ' its branches, so rstTemp("Applicable") is read even when it is
                            ' DBNull. Only the returned 0 is used in that case.
                            If Math.Abs(IIf(IsDBNull(rstTemp("Applicable")), 0, rstTemp("Applicable"))) <> Applicable Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Applicable", Val(rstTemp("Applicable").ToString), "Old Applicable: " & Val(rstTemp("Applicable").ToString), Applicable, "New Applicable: " & Applicable, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Written even when the test above found no change. For example, a
                            ' stored -1 becomes 1 with no entry recorded.
                            rstTemp("Applicable") = Applicable
                            ' This comparison has no Math.Abs, so a stored -1 against a new 1
                            ' counts as a change and adds an entry. A stored DBNull is taken
                            ' as 0.
                            If IIf(IsDBNull(rstTemp("Monthly")), 0, rstTemp("Monthly")) <> Monthly Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Monthly", Val(rstTemp("Monthly").ToString), "Old Monthly: " & Val(rstTemp("Monthly").ToString), Monthly, "New Monthly: " & Monthly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Monthly") = Monthly
                            If IIf(IsDBNull(rstTemp("Quarterly")), 0, rstTemp("Quarterly")) <> Quarterly Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Quarterly", Val(rstTemp("Quarterly").ToString), "Old Quarterly: " & Val(rstTemp("Quarterly").ToString), Quarterly, "New Quarterly: " & Quarterly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Quarterly") = Quarterly
                            If IIf(IsDBNull(rstTemp("HalfYearly")), 0, rstTemp("HalfYearly")) <> HalfYearly Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "HalfYearly", Val(rstTemp("HalfYearly").ToString), "Old HalfYearly: " & Val(rstTemp("HalfYearly").ToString), HalfYearly, "New HalfYearly: " & HalfYearly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("HalfYearly") = HalfYearly
                            If IIf(IsDBNull(rstTemp("Yearly")), 0, rstTemp("Yearly")) <> Yearly Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Yearly", Val(rstTemp("Yearly").ToString), "Old Yearly: " & Val(rstTemp("Yearly").ToString), Yearly, "New Yearly: " & Yearly, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Yearly") = Yearly
                            If IIf(IsDBNull(rstTemp("OnMaturity")), 0, rstTemp("OnMaturity")) <> OnMaturity Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "OnMaturity", Val(rstTemp("OnMaturity").ToString), "Old OnMaturity: " & Val(rstTemp("OnMaturity").ToString), OnMaturity, "New OnMaturity: " & OnMaturity, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("OnMaturity") = OnMaturity
                            ' Staff and SeniorCitizen go back to Math.Abs like Applicable, so -1
                            ' and 1 compare equal for them. This differs from the five period
                            ' columns between.
                            If Math.Abs(IIf(IsDBNull(rstTemp("Staff")), 0, rstTemp("Staff"))) <> Staff Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Staff", Val(rstTemp("Staff").ToString), "Old Staff: " & Val(rstTemp("Staff").ToString), Staff, "New Staff: " & Staff, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Staff") = Staff
                            If Math.Abs(IIf(IsDBNull(rstTemp("SeniorCitizen")), 0, rstTemp("SeniorCitizen"))) <> SeniorCitizen Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "SeniorCitizen", Val(rstTemp("SeniorCitizen").ToString), "Old SeniorCitizen: " & Val(rstTemp("SeniorCitizen").ToString), SeniorCitizen, "New SeniorCitizen: " & SeniorCitizen, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("SeniorCitizen") = SeniorCitizen
                            ' IntInd is written without a history entry in either branch.
                            rstTemp("IntInd") = IntInd
                        ' Relation rows compare and rewrite RelationWithMinor and
                        ' MultipleRelation, each with its own entry.
                        Case iEnumClass.spStatictics.Relation
                            If Val(rstTemp("RelationWithMinor").ToString) <> RelationWithMinor Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RelationWithMinor", Val(rstTemp("RelationWithMinor").ToString), "Old RelationWithMinor: " & Val(rstTemp("RelationWithMinor").ToString), RelationWithMinor, "New RelationWithMinor: " & RelationWithMinor, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("RelationWithMinor") = RelationWithMinor
                            If Val(rstTemp("MultipleRelation").ToString) <> MultipleRelation Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "MultipleRelation", Val(rstTemp("MultipleRelation").ToString), "Old MultipleRelation: " & Val(rstTemp("MultipleRelation").ToString), MultipleRelation, "New MultipleRelation: " & MultipleRelation, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("MultipleRelation") = MultipleRelation
                        ' Product code rows compare the range, display, MRTP and weaker-section
                        ' columns numerically before assigning each of them.
                        Case iEnumClass.spStatictics.cProductCode
                            If Val(rstTemp("StartCode").ToString) <> StartCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StartCode", Val(rstTemp("StartCode").ToString), "Old StartCode: " & Val(rstTemp("StartCode").ToString), StartCode, "New StartCode: " & StartCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("StartCode") = StartCode
                            If Val(rstTemp("EndCode").ToString) <> EndCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "EndCode", Val(rstTemp("EndCode").ToString), "Old EndCode: " & Val(rstTemp("EndCode").ToString), EndCode, "New EndCode: " & EndCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("EndCode") = EndCode
                            If Val(rstTemp("DisplayCode").ToString) <> DisplayCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "DisplayCode", Val(rstTemp("DisplayCode").ToString), "Old DisplayCode: " & Val(rstTemp("DisplayCode").ToString), DisplayCode, "New DisplayCode: " & DisplayCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("DisplayCode") = DisplayCode
                            If Val(rstTemp("MRTPCode").ToString) <> MRTPCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "MRTPCode", Val(rstTemp("MRTPCode").ToString), "Old MRTPCode: " & Val(rstTemp("MRTPCode").ToString), MRTPCode, "New MRTPCode: " & MRTPCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("MRTPCode") = MRTPCode
                            If Val(rstTemp("WeakerCodeReq").ToString) <> WeakerCodeReq Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "WeakerCodeReq", Val(rstTemp("WeakerCodeReq").ToString), "Old WeakerCodeReq: " & Val(rstTemp("WeakerCodeReq").ToString), WeakerCodeReq, "New WeakerCodeReq: " & WeakerCodeReq, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("WeakerCodeReq") = WeakerCodeReq
                            If AllowHis Then
                                If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' RiskScore is written for product codes whether or not an entry was
                            ' added above.
                            rstTemp("RiskScore") = RiskScore
                            If AllowHis Then
                                If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskType") = RiskType
                        ' Only the range pair is compared and rewritten for other product codes.
                        Case iEnumClass.spStatictics.cOtherProductCode
                            If Val(rstTemp("StartCode").ToString) <> StartCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "StartCode", Val(rstTemp("StartCode").ToString), "Old StartCode: " & Val(rstTemp("StartCode").ToString), StartCode, "New StartCode: " & StartCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("StartCode") = StartCode
                            If Val(rstTemp("EndCode").ToString) <> EndCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "EndCode", Val(rstTemp("EndCode").ToString), "Old EndCode: " & Val(rstTemp("EndCode").ToString), EndCode, "New EndCode: " & EndCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("EndCode") = EndCode
                        ' Client type is compared through Val, so a stored " 3" and a new 3 are
                        ' equal.
                        Case iEnumClass.spStatictics.cClientType
                            If Val(rstTemp("ClientType").ToString) <> ClientType Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ClientType", Val(rstTemp("ClientType").ToString), "Old ClientType: " & Val(rstTemp("ClientType").ToString), ClientType, "New ClientType: " & ClientType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("ClientType") = ClientType
                        ' BullionType follows the same numeric compare, log and assign order.
                        Case iEnumClass.spStatictics.cBullion
                            If Val(rstTemp("BullionType").ToString) <> BullionType Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "BullionType", Val(rstTemp("BullionType").ToString), "Old BullionType: " & Val(rstTemp("BullionType").ToString), BullionType, "New BullionType: " & BullionType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("BullionType") = BullionType
                        Case iEnumClass.spStatictics.cNationality
                            ' Trimming and upper-casing both sides mean a stored "in" and a new "
                            ' IN " count as unchanged.
                            If rstTemp("Nationality").ToString.Trim.ToUpper <> CStr("" & Nationality).Trim.ToUpper Then
                                ' The history entry records trimmed text on both sides, while
                                ' the line below stores Nationality untrimmed. The logged
                                ' value can therefore differ from the stored one by
                                ' surrounding spaces.
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Nationality", rstTemp("Nationality").ToString.Trim, "Old Nationality: " & rstTemp("Nationality").ToString.Trim, CStr("" & Nationality).Trim, "New Nationality: " & CStr("" & Nationality).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Stored as given, without trimming.
                            rstTemp("Nationality") = Nationality
                            If rstTemp("NameLocal").ToString.Trim.ToUpper <> CStr("" & NameLocal).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "NameLocal", rstTemp("NameLocal").ToString.Trim, "Old NameLocal: " & rstTemp("NameLocal").ToString.Trim, CStr("" & NameLocal).Trim, "New NameLocal: " & CStr("" & NameLocal).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Stored as given, without trimming.
                            rstTemp("NameLocal") = NameLocal
                            If rstTemp("ShortCode").ToString.Trim.ToUpper <> CStr("" & ShortCode).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ShortCode", rstTemp("ShortCode").ToString.Trim, "Old ShortCode: " & rstTemp("ShortCode").ToString.Trim, CStr("" & ShortCode).Trim, "New ShortCode: " & CStr("" & ShortCode).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Stored as given, without trimming.
                            rstTemp("ShortCode") = ShortCode
                        Case iEnumClass.spStatictics.cPrimeLendingRate
                            ' Val reads the text only up to the first character it cannot
                            ' parse, and it takes only "." as the decimal point. For example,
                            ' Val("12.5") is 12.5 and Val("12,5") is 12. If Limit holds text
                            ' that is not a number, CDbl throws, and the error is rethrown
                            ' through LANVOVEXError.
                            If Val(rstTemp("Limit").ToString) <> CDbl(Limit) Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Limit", Val(rstTemp("Limit").ToString), "Old Limit: " & Val(rstTemp("Limit").ToString), Limit, "New Limit: " & Limit, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Limit is written as the property holds it. Only the comparison
                            ' passes through CDbl.
                            rstTemp("Limit") = Limit
                            ' Compared the same way as Limit: Val on the stored text against
                            ' CDbl of the property.
                            If Val(rstTemp("Rate").ToString) <> CDbl(Rate) Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Rate", Val(rstTemp("Rate").ToString), "Old Rate: " & Val(rstTemp("Rate").ToString), Rate, "New Rate: " & Rate, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Rate is written unconverted, the same way as Limit.
                            rstTemp("Rate") = Rate
                            ' Member is compared through Val on the stored text, so a stored
                            ' DBNull and a new 0 add no entry.
                            If Val(rstTemp("Member").ToString) <> Member Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Member", Val(rstTemp("Member").ToString), "Old Member: " & Val(rstTemp("Member").ToString), Member, "New Member: " & Member, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Member") = Member
                            ' FormType is written without a history entry in either branch.
                            rstTemp("FormType") = FormType
                        ' Credit card limit rows compare and rewrite Indicator only.
                        Case iEnumClass.spStatictics.cCreditCardLimit
                            If Val(rstTemp("Indicator").ToString) <> Indicator Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Indicator", Val(rstTemp("Indicator").ToString), "Old Indicator: " & Val(rstTemp("Indicator").ToString), Indicator, "New Indicator: " & Indicator, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Indicator") = Indicator
                        Case iEnumClass.spStatictics.InsuranceCompanyMst
                            ' Compared numerically through Val. The history labels call it
                            ' InsuranceCompanyCode although the column is CompCode.
                            If Val(rstTemp("CompCode").ToString) <> InsuranceCompanyCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CompCode", Val(rstTemp("CompCode").ToString), "Old InsuranceCompanyCode: " & Val(rstTemp("CompCode").ToString), InsuranceCompanyCode, "New InsuranceCompanyCode: " & InsuranceCompanyCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' CompCode receives the insurance company code whether or not an entry
                            ' was added.
                            rstTemp("CompCode") = InsuranceCompanyCode
                        Case iEnumClass.spStatictics.cCompanyShareholderAssociation
                            ' The position text is logged trimmed on both sides. The untrimmed
                            ' property is what gets stored below.
                            If rstTemp("PositionInCompany").ToString.Trim.ToUpper <> CStr("" & PositionInCompany).Trim.ToUpper Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "PositionInCompany", rstTemp("PositionInCompany").ToString.Trim, "Old PositionInCompany: " & rstTemp("PositionInCompany").ToString.Trim, CStr("" & PositionInCompany).Trim, "New PositionInCompany: " & CStr("" & PositionInCompany).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' PositionInCompany is stored as given, padding included.
                            rstTemp("PositionInCompany") = PositionInCompany
                            If AllowHis Then
                                ' CustNo is compared as a number through Val but logged as
                                ' trimmed text. A stored "0012" against a new 12 therefore
                                ' counts as equal.
                                If Val(rstTemp("CustNo").ToString) <> CustNo Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CustNo", rstTemp("CustNo").ToString.Trim, "Old CustNo: " & rstTemp("CustNo").ToString.Trim, CStr("" & CustNo).Trim, "New CustNo: " & CStr("" & CustNo).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' CustNo is written every time, whether or not an entry was added for
                            ' it.
                            rstTemp("CustNo") = CustNo
                            ' Both dates pass through GetDateForDB before being stored, and
                            ' neither is compared or logged.
                            rstTemp("FromDate") = GetDateForDB(FromDate)
                            rstTemp("ToDate") = GetDateForDB(ToDate)
                        Case iEnumClass.spStatictics.cCity
                            ' The entry names the column CityCode, while its old and new
                            ' labels say City.
                            If Val(rstTemp("CityCode").ToString) <> City Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CityCode", Val(rstTemp("CityCode").ToString), "Old City: " & Val(rstTemp("CityCode").ToString), City, "New City: " & City, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' CityCode takes the City property as given.
                            rstTemp("CityCode") = City
                        ' The charge key ChargesNo is not written on update, because it was
                        ' read above as the history key. Only PLAcNo, Opr, EntryTime and
                        ' Status change.
                        Case iEnumClass.spStatictics.cChargeType
                            ' History names the column PLACNo while the write below uses PLAcNo.
                            ' Both resolve to one column because DataTable name lookup ignores
                            ' case.
                            If Val(rstTemp("PLACNo").ToString) <> PLACNo Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "PLACNo", Val(rstTemp("PLACNo").ToString), "Old PLACNo: " & Val(rstTemp("PLACNo").ToString), PLACNo, "New PLACNo: " & PLACNo, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("PLAcNo") = PLACNo
                            ' Opr is compared numerically and then rewritten with the property
                            ' value.
                            If Val(rstTemp("Opr").ToString) <> Opr Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Opr", Val(rstTemp("Opr").ToString), "Old Opr: " & Val(rstTemp("Opr").ToString), Opr, "New Opr: " & Opr, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Opr") = Opr
                            ' EntryTime gets an entry only when both sides are real dates. The
                            ' stored value must be non-null, a date, and not
                            ' CDate("00:00:00"). The new value must be a date and not
                            ' CDate("00:00:00"). The two must also differ as dates. A null
                            ' stored time or an unset new time therefore adds no entry, yet
                            ' the line after this block still writes EntryTime.
                            If (Not IsDBNull(rstTemp("EntryTime")) AndAlso IsDate(rstTemp("EntryTime"))) AndAlso rstTemp("EntryTime") <> CDate("00:00:00") AndAlso IsDate(EntryTime) And EntryTime <> CDate("00:00:00") AndAlso _
                                EntryTime <> CDate("00:00:00") AndAlso CDate(rstTemp("EntryTime")) <> CDate(EntryTime) Then
                                ' Both logged dates are trimmed string forms, and the new one is
                                ' built by concatenation, so their text follows the current
                                ' culture's date format.
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "EntryTime", rstTemp("EntryTime").ToString.Trim, "Old EntryTime: " & rstTemp("EntryTime").ToString.Trim, CStr("" & EntryTime).Trim, "New EntryTime: " & CStr("" & EntryTime).Trim, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' Written in every case, including when no entry was added above.
                            rstTemp("EntryTime") = EntryTime
                            ' Status is compared through Val. A stored DBNull and a new 0 count as
                            ' equal.
                            If Val(rstTemp("Status").ToString) <> Status Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Status", Val(rstTemp("Status").ToString), "Old Status: " & Val(rstTemp("Status").ToString), Status, "New Status: " & Status, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Status") = Status
                        ' GLAccountNo is shared by six tables. cHolidayMaintenance is not
                        ' matched in the description chain above, so it also gets Descr and
                        ' LangId.
                        Case iEnumClass.spStatictics.cHolidayMaintenance, iEnumClass.spStatictics.cGuaranteeType, iEnumClass.spStatictics.cIBCompanyTable, iEnumClass.spStatictics.cInstitution, iEnumClass.spStatictics.cPilgrims, iEnumClass.spStatictics.cTFCompanyTable
                            ' Val reads the stored account number as a number, so a stored "1001"
                            ' and a new 1001 match and add no entry.
                            If Val(rstTemp("GLAccountNo").ToString) <> GLACNo Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "GLAccountNo", Val(rstTemp("GLAccountNo").ToString), "Old GLAccountNo: " & Val(rstTemp("GLAccountNo").ToString), GLACNo, "New GLAccountNo: " & GLACNo, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("GLAccountNo") = GLACNo
                        Case iEnumClass.spStatictics.Occupation
                            If Val(rstTemp("OccupationCode").ToString) <> OccupationCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "OccupationCode", Val(rstTemp("OccupationCode").ToString), "Old OccupationCode: " & Val(rstTemp("OccupationCode").ToString), OccupationCode, "New OccupationCode: " & OccupationCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' OccupationCode is written from the property.
                            rstTemp("OccupationCode") = OccupationCode
                            If AllowHis Then
                                If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                        ' Good code rows compare ClassificationCode numerically, then store
                        ' constType, RiskScore and RiskType.
                        Case iEnumClass.spStatictics.cGoodCode
                            If Val(rstTemp("ClassificationCode").ToString) <> ClassificationCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ClassificationCode", Val(rstTemp("ClassificationCode").ToString), "Old ClassificationCode: " & Val(rstTemp("ClassificationCode").ToString), ClassificationCode, "New ClassificationCode: " & ClassificationCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' ClassificationCode is written whether or not an entry was added.
                            rstTemp("ClassificationCode") = ClassificationCode
                            ' CatType is trimmed before being stored in constType. Calling
                            ' Trim on Nothing throws, and that error is rethrown through
                            ' LANVOVEXError.
                            rstTemp("constType") = CatType.Trim
                            If AllowHis Then
                                If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            ' RiskScore for good codes is written from the property whether or not
                            ' an entry was added.
                            rstTemp("RiskScore") = RiskScore
                            If AllowHis Then
                                If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                    objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                                End If
                            End If
                            rstTemp("RiskType") = RiskType
                        Case iEnumClass.spStatictics.cCardData
                            ' CDbl throws if CardLimitAmount holds text that is not a number, and
                            ' the Catch rethrows it. History entries added earlier in this call
                            ' stay in objHist.
                            If Val(rstTemp("CardLimitAmount").ToString) <> CDbl(CardLimitAmount) Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CardLimitAmount", Val(rstTemp("CardLimitAmount").ToString), "Old CardLimitAmount: " & Val(rstTemp("CardLimitAmount").ToString), CardLimitAmount, "New CardLimitAmount: " & CardLimitAmount, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' The row receives CardLimitAmount unconverted. The CDbl above serves
                            ' only the test.
                            rstTemp("CardLimitAmount") = CardLimitAmount
                            If Val(rstTemp("ExpiryMonths").ToString) <> ExpiryMonths Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "ExpiryMonths", Val(rstTemp("ExpiryMonths").ToString), "Old ExpiryMonths: " & Val(rstTemp("ExpiryMonths").ToString), ExpiryMonths, "New ExpiryMonths: " & ExpiryMonths, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            ' ExpiryMonths, SwitchCode, LimitCount and Active each follow the same
                            ' Val compare, log and assign order.
                            rstTemp("ExpiryMonths") = ExpiryMonths
                            If Val(rstTemp("SwitchCode").ToString) <> SwitchCode Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "SwitchCode", Val(rstTemp("SwitchCode").ToString), "Old SwitchCode: " & Val(rstTemp("SwitchCode").ToString), SwitchCode, "New SwitchCode: " & SwitchCode, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("SwitchCode") = SwitchCode
                            If Val(rstTemp("LimitCount").ToString) <> LimitCount Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "LimitCount", Val(rstTemp("LimitCount").ToString), "Old LimitCount: " & Val(rstTemp("LimitCount").ToString), LimitCount, "New LimitCount: " & LimitCount, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("LimitCount") = LimitCount
                            If Val(rstTemp("Active").ToString) <> Active Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Active", Val(rstTemp("Active").ToString), "Old Active: " & Val(rstTemp("Active").ToString), Active, "New Active: " & Active, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Active") = Active
                        Case iEnumClass.spStatictics.cCustType
                            ' CustomerType is compared through Val before CatType is trimmed and
                            ' stored.
                            If Val(rstTemp("CustomerType").ToString) <> CustomerType Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "CustomerType", Val(rstTemp("CustomerType").ToString), "Old CustomerType: " & Val(rstTemp("CustomerType").ToString), CustomerType, "New CustomerType: " & CustomerType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("CustomerType") = CustomerType
                            ' CatType is trimmed before storing, and it is not compared or
                            ' logged.
                            rstTemp("CatType") = CatType.Trim
                        ' Only the events table has a Type column here. cNotesEventsTable
                        ' shares Description above but gets no Type.
                        Case iEnumClass.spStatictics.cEventsTable
                            ' Type is compared numerically. A stored DBNull counts as 0.
                            If Val(rstTemp("Type").ToString) <> Type Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "Type", Val(rstTemp("Type").ToString), "Old Type : " & Val(rstTemp("Type").ToString), Type, "New Type : " & Type, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                            rstTemp("Type") = Type
                    End Select
                    ' Sector and industry-type tables have no Case above. This check sits
                    ' outside the Select so that they still get RiskScore and RiskType.
                    If StatCode = iEnumClass.spStatictics.cSector Or StatCode = iEnumClass.spStatictics.cIndustryType Then
                        If AllowHis Then
                            If Val(rstTemp("RiskScore").ToString) <> RiskScore Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskScore", Val(rstTemp("RiskScore").ToString), "Old RiskScore: " & Val(rstTemp("RiskScore").ToString), RiskScore, "New RiskScore: " & RiskScore, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' Sector and industry-type rows receive RiskScore on update whether or not
                        ' an entry was added.
                        rstTemp("RiskScore") = RiskScore
                        If AllowHis Then
                            If Val(rstTemp("RiskType").ToString) <> RiskType Then
                                objHist.AddChanges(9999, iBatchID, rstTemp.Table.TableName, "RiskType", Val(rstTemp("RiskType").ToString), "Old RiskType: " & Val(rstTemp("RiskType").ToString), RiskType, "New RiskType: " & RiskType, 0, 0, dWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, DBNull.Value, iFirstCode, iSecondCode)
                            End If
                        End If
                        ' RiskType is the last column this branch writes for sector and
                        ' industry-type rows.
                        rstTemp("RiskType") = RiskType
                    End If

                End If
            Catch ex As Exception
                ' Every failure is rethrown wrapped with the method name and gModuleName.
                ' History entries already added before the failure stay in objHist.
                Throw LANVOVEXError(ex, "FillRs", gModuleName)
            End Try
        End If
    End Sub
End Class
