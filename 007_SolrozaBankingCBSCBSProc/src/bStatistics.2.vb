' Copies the first row of rsMain into this object's properties, picking the columns to read from
' the statistics code passed in. Four stages run in order: a key column, then a description-style
' column, then a Select Case adding columns specific to certain codes, and finally risk fields for
' two codes. Most database nulls become 0 or an empty string. Errors inside the Try are rethrown
' through LANVOVEXError with the method name and gModuleName. rsMain must be loaded before this is
' called.
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bStatistics
    Inherits BusinessCommon
    ''' <summary>
    ''' StatCode fixes which columns the row must hold. Looking up a column the row lacks throws,
    ''' and that error is wrapped below. A given code can match branches in several stages, so its
    ''' row needs the union of their columns.
    ''' </summary>
    Private Sub FillProperties(ByVal StatCode As iEnumClass.spStatictics)
        ' With no table loaded the method returns quietly and every property keeps its previous
        ' value.
        If rsMain Is Nothing Then Exit Sub
        Dim objrs As DataRow
        Dim CultureName As String = ""
        Dim objCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        CultureName = objCulture.TextInfo.CultureName
        ' Only the first row is read and any further rows are ignored. This line is outside the
        ' Try, so an empty table raises an index error that LANVOVEXError does not wrap.
        objrs = rsMain.Rows(0)
        Try
            ' Charges rows are keyed by ChargesNo. Every other code reads Code, so only the
            ' Charges table can do without a Code column.
            If StatCode = iEnumClass.spStatictics.Charges Then
                ' IIf evaluates both arguments before choosing, so the column is read even when it
                ' holds null. The column must therefore exist in every case.
                ChargesNo = IIf(IsDBNull(objrs("ChargesNo")), 0, objrs("ChargesNo"))
            Else
                Code = IIf(IsDBNull(objrs("Code")), 0, objrs("Code"))
            End If
            ' Both insurance codes take their description from the Name column instead of Descr.
            If StatCode = iEnumClass.spStatictics.InsuranceCompanyMst Or StatCode = iEnumClass.spStatictics.InsuranceType Then
                Descr = IIf(IsDBNull(objrs("Name")), "", objrs("Name"))
            ElseIf StatCode = iEnumClass.spStatictics.Charges Then
                Charges = IIf(IsDBNull(objrs("Charges")), "", objrs("Charges"))
            ElseIf StatCode = iEnumClass.spStatictics.AccountType Or StatCode = iEnumClass.spStatictics.ActivityCode Or StatCode = iEnumClass.spStatictics.AnalysisCode1 Or StatCode = iEnumClass.spStatictics.AnalysisCode2 Or StatCode = iEnumClass.spStatictics.AnalysisCode3 Or StatCode = iEnumClass.spStatictics.AnalysisCode4 Or StatCode = iEnumClass.spStatictics.business_sector Or StatCode = iEnumClass.spStatictics.Business_Sector_Supporting Or StatCode = iEnumClass.spStatictics.Currency Or StatCode = iEnumClass.spStatictics.Customer_Relationship Or StatCode = iEnumClass.spStatictics.EconomicAnalysis Or StatCode = iEnumClass.spStatictics.EconomicSector Or StatCode = iEnumClass.spStatictics.EconomicSubSector Or StatCode = iEnumClass.spStatictics.EmployeeCategory Or StatCode = iEnumClass.spStatictics.Function_Code Or StatCode = iEnumClass.spStatictics.liability Or StatCode = iEnumClass.spStatictics.NatureOfBusiness Or StatCode = iEnumClass.spStatictics.NatureOfBusiness1 Or StatCode = iEnumClass.spStatictics.NatureOfBusiness2 Or StatCode = iEnumClass.spStatictics.Organization_Code Or StatCode = iEnumClass.spStatictics.PrefSourceofFinancing Or StatCode = iEnumClass.spStatictics.Regulatory_Group_Part_1 Or StatCode = iEnumClass.spStatictics.Regulatory_Group_Part_2 Or StatCode = iEnumClass.spStatictics.Regulatory_Group_Part_3 Or StatCode = iEnumClass.spStatictics.CollateralType Or StatCode = iEnumClass.spStatictics.NPAAssetType Or StatCode = iEnumClass.spStatictics.ProvisionClassificationCategory Or StatCode = iEnumClass.spStatictics.InterestPaymentTable Then
                Descr = IIf(IsDBNull(objrs("Descr")), "", objrs("Descr"))
            ElseIf StatCode = iEnumClass.spStatictics.bank Or StatCode = iEnumClass.spStatictics.business_sector_detail Then
                ' These two codes fill IBCompanyName and leave Descr unchanged. Further down, the
                ' Select Case also reads GLAccountNo for them.
                IBCompanyName = IIf(IsDBNull(objrs("companyname")), "", objrs("companyname"))
            ElseIf StatCode = iEnumClass.spStatictics.UploadGuaranteeBank Then
                GuaranteeType = IIf(IsDBNull(objrs("GuaranteeType")), "", objrs("GuaranteeType"))
            ElseIf StatCode = iEnumClass.spStatictics.FinancialInstitution Then
                IBInstitutionName = IIf(IsDBNull(objrs("institutionname")), "", objrs("institutionname"))
            ElseIf StatCode = iEnumClass.spStatictics.AdminAreas Then
                ' AdminAreas fills IBPilgrimName from Pilgrimname. GLAccountNo is read for it
                ' further down.
                IBPilgrimName = IIf(IsDBNull(objrs("Pilgrimname")), "", objrs("Pilgrimname"))
            ElseIf StatCode = iEnumClass.spStatictics.AssetType Or StatCode = iEnumClass.spStatictics.Country Then
                ' AssetType and Country share the DESCRIPTION column. AssetType also gets its type
                ' column in the Select Case below.
                Descr = IIf(IsDBNull(objrs("DESCRIPTION")), "", objrs("DESCRIPTION"))
            ElseIf StatCode = iEnumClass.spStatictics.BankAccountNature Then
                ' BankAccountNature reads only these two flags, so no description property is set
                ' for it.
                RefNoRequired = IIf(IsDBNull(objrs("RefNoRequired")), 0, objrs("RefNoRequired"))
                RefNoUnique = IIf(IsDBNull(objrs("RefNoUnique")), 0, objrs("RefNoUnique"))
            Else
                ' Any code not named above lands here, for example Religion, Constitution,
                ' Nature_of_Account and LoanProductTable. Its row must then hold both Descr and
                ' LangId.
                Descr = IIf(IsDBNull(objrs("Descr")), "", objrs("Descr"))
                LangId = IIf(IsDBNull(objrs("LangId")), "", objrs("LangId"))
            End If
            ' Runs after the branch above and adds columns to it. Select Case takes only the first
            ' matching Case, so each code gets at most one of these groups.
            Select Case StatCode
                Case iEnumClass.spStatictics.Assets
                    StockRequired = IIf(IsDBNull(objrs("StockRequired")), 0, objrs("StockRequired"))
                ' ClearanceMode defaults a null DisplayCode to 0. The Area case defaults the same
                ' property to an empty string.
                Case iEnumClass.spStatictics.ClearanceMode
                    BaseCode = IIf(IsDBNull(objrs("BaseCode")), 0, objrs("BaseCode"))
                    InsuranceReqd = IIf(IsDBNull(objrs("InsuranceReqd")), 0, objrs("InsuranceReqd"))
                    DisplayCode = IIf(IsDBNull(objrs("DisplayCode")), 0, objrs("DisplayCode"))
                    TODENTRYALLOWED = IIf(IsDBNull(objrs("TODENTRYALLOWED")), 0, objrs("TODENTRYALLOWED"))
                    InspectionReqd = IIf(IsDBNull(objrs("InspectionReqd")), 0, objrs("InspectionReqd"))
                    TypeOfSecurity = IIf(IsDBNull(objrs("TypeOfSecurity")), 0, objrs("TypeOfSecurity"))
                    ValuationReq = IIf(IsDBNull(objrs("ValuationReq")), 0, objrs("ValuationReq"))
                    AutoCalcReq = IIf(IsDBNull(objrs("AutoCalcReq")), 0, objrs("AutoCalcReq"))
                    DepriciationReq = IIf(IsDBNull(objrs("DepriciationReq")), 0, objrs("DepriciationReq"))
                    Appriciationreq = IIf(IsDBNull(objrs("Appriciationreq")), 0, objrs("Appriciationreq"))
                    ' Rates and frequencies default to 0 when null, just like the flag columns in
                    ' this group.
                    DepriciationRate = IIf(IsDBNull(objrs("DepriciationRate")), 0, objrs("DepriciationRate"))
                    AppriciationRate = IIf(IsDBNull(objrs("AppriciationRate")), 0, objrs("AppriciationRate"))
                    Depriciationfreq = IIf(IsDBNull(objrs("Depriciationfreq")), 0, objrs("Depriciationfreq"))
                    AppreciationFreq = IIf(IsDBNull(objrs("AppreciationFreq")), 0, objrs("AppreciationFreq"))
                    Margin = IIf(IsDBNull(objrs("Margin")), 0, objrs("Margin"))
                    SecurityRateVariance = IIf(IsDBNull(objrs("SecurityRateVariance")), 0, objrs("SecurityRateVariance"))
                    SecVarianceApplyToStaff = IIf(IsDBNull(objrs("SecVarianceApplyToStaff")), 0, objrs("SecVarianceApplyToStaff"))
                ' Joint and Minor are stored in IsJoint and IsMinor, so these property names
                ' differ from the column names.
                Case iEnumClass.spStatictics.AgeGroup
                    LowerAge = IIf(IsDBNull(objrs("LowerAge")), 0, objrs("LowerAge"))
                    HigherAge = IIf(IsDBNull(objrs("HigherAge")), 0, objrs("HigherAge"))
                    IsJoint = IIf(IsDBNull(objrs("Joint")), 0, objrs("Joint"))
                    IsMinor = IIf(IsDBNull(objrs("Minor")), 0, objrs("Minor"))
                Case iEnumClass.spStatictics.Religion
                    ReligionCode = IIf(IsDBNull(objrs("ReligionCode")), 0, objrs("ReligionCode"))
                Case iEnumClass.spStatictics.AccountCharges
                    Applicable = IIf(IsDBNull(objrs("Applicable")), 0, objrs("Applicable"))
                    Monthly = IIf(IsDBNull(objrs("Monthly")), 0, objrs("Monthly"))
                    HalfYearly = IIf(IsDBNull(objrs("HalfYearly")), 0, objrs("HalfYearly"))
                    Quarterly = IIf(IsDBNull(objrs("Quarterly")), 0, objrs("Quarterly"))
                    Yearly = IIf(IsDBNull(objrs("Yearly")), 0, objrs("Yearly"))
                    OnMaturity = IIf(IsDBNull(objrs("OnMaturity")), 0, objrs("OnMaturity"))
                    Staff = IIf(IsDBNull(objrs("Staff")), 0, objrs("Staff"))
                    SeniorCitizen = IIf(IsDBNull(objrs("SeniorCitizen")), 0, objrs("SeniorCitizen"))
                    IntInd = IIf(IsDBNull(objrs("IntInd")), 0, objrs("IntInd"))
                Case iEnumClass.spStatictics.InterestRateIndicator
                    RelationWithMinor = IIf(IsDBNull(objrs("RelationWithMinor")), 0, objrs("RelationWithMinor"))
                    MultipleRelation = IIf(IsDBNull(objrs("MultipleRelation")), 0, objrs("MultipleRelation"))
                Case iEnumClass.spStatictics.Area
                    StartCode = IIf(IsDBNull(objrs("StartCode")), 0, objrs("StartCode"))
                    EndCode = IIf(IsDBNull(objrs("EndCode")), 0, objrs("EndCode"))
                    ' A null DisplayCode becomes an empty string here, while ClearanceMode uses 0
                    ' for the same property.
                    DisplayCode = IIf(IsDBNull(objrs("DisplayCode")), "", objrs("DisplayCode"))
                    MRTPCode = IIf(IsDBNull(objrs("MRTPCode")), 0, objrs("MRTPCode"))
                    WeakerCodeReq = IIf(IsDBNull(objrs("WeakerCodeReq")), 0, objrs("WeakerCodeReq"))
                ' Branch reads the same StartCode and EndCode pair as Area, without the extra Area
                ' columns.
                Case iEnumClass.spStatictics.Branch
                    StartCode = IIf(IsDBNull(objrs("StartCode")), 0, objrs("StartCode"))
                    EndCode = IIf(IsDBNull(objrs("EndCode")), 0, objrs("EndCode"))
                Case iEnumClass.spStatictics.CustomerCategory
                    ClientType = IIf(IsDBNull(objrs("ClientType")), 0, objrs("ClientType"))
                Case iEnumClass.spStatictics.ProductCategory
                    BullionType = IIf(IsDBNull(objrs("BullionType")), 0, objrs("BullionType"))
                Case iEnumClass.spStatictics.Nationality
                    ' Nationality is a string field, so a null becomes an empty string rather than
                    ' 0.
                    Nationality = IIf(IsDBNull(objrs("Nationality")), "", objrs("Nationality"))
                    NameLocal = IIf(IsDBNull(objrs("NameLocal")), "", objrs("NameLocal"))
                    ShortCode = IIf(IsDBNull(objrs("ShortCode")), "", objrs("ShortCode"))
                Case iEnumClass.spStatictics.ChitFund
                    Limit = IIf(IsDBNull(objrs("Limit")), 0, objrs("Limit"))
                    Rate = IIf(IsDBNull(objrs("Rate")), 0, objrs("Rate"))
                    Member = IIf(IsDBNull(objrs("Member")), 0, objrs("Member"))
                    FormType = IIf(IsDBNull(objrs("FormType")), 0, objrs("FormType"))
                Case iEnumClass.spStatictics.LinkedScheme
                    Indicator = IIf(IsDBNull(objrs("Indicator")), 0, objrs("Indicator"))
                ' Added to the Name-based description read earlier. The company code comes from
                ' the CompCode column.
                Case iEnumClass.spStatictics.InsuranceCompanyMst
                    InsuranceCompanyCode = IIf(IsDBNull(objrs("CompCode")), 0, objrs("CompCode"))
                Case iEnumClass.spStatictics.InsuranceType
                    PositionInCompany = IIf(IsDBNull(objrs("PositionInCompany")), 0, objrs("PositionInCompany"))
                    CustNo = IIf(IsDBNull(objrs("CustNo")), 0, objrs("CustNo"))
                    ' These two dates skip the IsDBNull check. How a null date is handled depends
                    ' entirely on GetDateForDB.
                    FromDate = GetDateForDB(objrs("FromDate"))
                    ToDate = GetDateForDB(objrs("ToDate"))
                Case iEnumClass.spStatictics.PinCode
                    mCity = IIf(IsDBNull(objrs("CityCode")), 0, objrs("CityCode"))
                Case iEnumClass.spStatictics.Charges
                    PLACNo = IIf(IsDBNull(objrs("PLACNo")), 0, objrs("PLACNo"))
                    Opr = IIf(IsDBNull(objrs("Opr")), 0, objrs("Opr"))
                    ' A null EntryTime stays DBNull instead of getting a default, so callers of
                    ' EntryTime must be ready for DBNull.
                    EntryTime = IIf(IsDBNull(objrs("EntryTime")), DBNull.Value, objrs("EntryTime"))
                    Status = IIf(IsDBNull(objrs("Status")), 0, objrs("Status"))
                Case iEnumClass.spStatictics.Occupation
                    OccupationCode = IIf(IsDBNull(objrs("OccupationCode")), 0, objrs("OccupationCode"))
                Case iEnumClass.spStatictics.Constitution
                    ClassificationCode = IIf(IsDBNull(objrs("ClassificationCode")), 0, objrs("ClassificationCode"))
                    ' Constitution fills CatType from constType, while CustomerType fills it from
                    ' CatType. Constitution also gets RiskType and RiskScore at the end.
                    CatType = IIf(IsDBNull(objrs("constType")), "", objrs("constType"))
                Case iEnumClass.spStatictics.CardTypeMaster
                    CardLimitAmount = IIf(IsDBNull(objrs("CardLimitAmount")), 0, objrs("CardLimitAmount"))
                    ExpiryMonths = IIf(IsDBNull(objrs("ExpiryMonths")), 0, objrs("ExpiryMonths"))
                    SwitchCode = IIf(IsDBNull(objrs("SwitchCode")), 0, objrs("SwitchCode"))
                    LimitCount = IIf(IsDBNull(objrs("LimitCount")), 0, objrs("LimitCount"))
                    Active = IIf(IsDBNull(objrs("Active")), 0, objrs("Active"))
                Case iEnumClass.spStatictics.CustomerType
                    CustomerType = IIf(IsDBNull(objrs("CustomerType")), 0, objrs("CustomerType"))
                    CatType = IIf(IsDBNull(objrs("CatType")), "", objrs("CatType"))
                ' These codes share one GL account column stored in GLACNo. LoanProductTable
                ' reached the final Else earlier, so its row also needs Descr and LangId.
                Case iEnumClass.spStatictics.LoanProductTable, iEnumClass.spStatictics.bank, iEnumClass.spStatictics.FinancialInstitution, iEnumClass.spStatictics.AdminAreas, iEnumClass.spStatictics.business_sector_detail, iEnumClass.spStatictics.UploadGuaranteeBank
                    GLACNo = IIf(IsDBNull(objrs("GLAccountNo")), 0, objrs("GLAccountNo"))
                Case iEnumClass.spStatictics.AssetType
                    ' AssetType puts its type column into Indicator, the same property
                    ' LinkedScheme fills from its Indicator column.
                    Indicator = IIf(IsDBNull(objrs("type")), 0, objrs("type"))
            End Select
            ' Checked after the Select Case, so a Constitution row ends with Code, Descr, LangId,
            ' ClassificationCode, CatType, RiskType and RiskScore all set.
            If StatCode = iEnumClass.spStatictics.Nature_of_Account Or StatCode = iEnumClass.spStatictics.Constitution Then
                RiskType = IIf(IsDBNull(objrs("RiskType")), 0, objrs("RiskType"))
                RiskScore = IIf(IsDBNull(objrs("RiskScore")), 0, objrs("RiskScore"))
            End If
        Catch ex As Exception
            ' Only failures from the column reads inside the Try are wrapped here.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
