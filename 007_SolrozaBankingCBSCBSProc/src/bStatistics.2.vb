Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bStatistics
    Inherits BusinessCommon
    ''' <summary>
    ''' Copies the first row of rsMain into the fields for the chosen list in three passes: the key
    ''' and description columns, then the list's extra columns, then the risk fields. Each pass
    ''' picks its columns by StatCode, so every column it names must exist in the loaded table.
    ''' </summary>
    Private Sub FillProperties(ByVal StatCode As EnumClass.spStatictics)
        ' With no table loaded, all fields keep their current values and nothing is raised.
        If rsMain Is Nothing Then Exit Sub
        Dim objrs As DataRow
        Dim CultureName As String = ""
        Dim objCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        CultureName = objCulture.TextInfo.CultureName
        ' Only the first row is read and any further rows are ignored. This line is outside the
        ' Try, so an empty table raises an index error that LANVOVEXError does not wrap.
        objrs = rsMain.Rows(0)
        Try
            ' Charges is keyed by ChargesNo and every other list by Code, so Code is left
            ' unchanged for Charges.
            If StatCode = EnumClass.spStatictics.Charges Then
                ' IIf evaluates both arguments, so the column is read even when it is DBNull. A
                ' missing column, or a value that will not convert to the field's type, throws and
                ' is wrapped below.
                ChargesNo = IIf(IsDBNull(objrs("ChargesNo")), 0, objrs("ChargesNo"))
            Else
                Code = IIf(IsDBNull(objrs("Code")), 0, objrs("Code"))
            End If
            ' Only the first matching branch sets the description. The column differs by list:
            ' Name, Charges, Descr, companyname, GuaranteeType, institutionname, Pilgrimname or
            ' DESCRIPTION.
            If StatCode = EnumClass.spStatictics.InsuranceCompany Or StatCode = EnumClass.spStatictics.InsuranceType Then
                Descr = IIf(IsDBNull(objrs("Name")), "", objrs("Name"))
            ElseIf StatCode = EnumClass.spStatictics.Charges Then
                Charges = IIf(IsDBNull(objrs("Charges")), "", objrs("Charges"))
            ElseIf StatCode = EnumClass.spStatictics.Account_Type Or StatCode = EnumClass.spStatictics.Activity Or StatCode = EnumClass.spStatictics.AnalysisCode1 Or StatCode = EnumClass.spStatictics.AnalysisCode2 Or StatCode = EnumClass.spStatictics.AnalysisCode3 Or StatCode = EnumClass.spStatictics.AnalysisCode4 Or StatCode = EnumClass.spStatictics.business_sector Or StatCode = EnumClass.spStatictics.Business_Sector_Supporting Or StatCode = EnumClass.spStatictics.Currency Or StatCode = EnumClass.spStatictics.Customer_Relationship Or StatCode = EnumClass.spStatictics.EconomicAnalysis Or StatCode = EnumClass.spStatictics.EconomicSector Or StatCode = EnumClass.spStatictics.EconomicSubSector Or StatCode = EnumClass.spStatictics.EmployeeCategory Or StatCode = EnumClass.spStatictics.Function_Code Or StatCode = EnumClass.spStatictics.liability Or StatCode = EnumClass.spStatictics.NatureOfBusiness Or StatCode = EnumClass.spStatictics.NatureOfBusiness1 Or StatCode = EnumClass.spStatictics.NatureOfBusiness2 Or StatCode = EnumClass.spStatictics.Organization_Code Or StatCode = EnumClass.spStatictics.PrefSourceofFinancing Or StatCode = EnumClass.spStatictics.Regulatory_Group_Part_1 Or StatCode = EnumClass.spStatictics.Regulatory_Group_Part_2 Or StatCode = EnumClass.spStatictics.Regulatory_Group_Part_3 Or StatCode = EnumClass.spStatictics.CollateralType Or StatCode = EnumClass.spStatictics.NPAAssetType Or StatCode = EnumClass.spStatictics.ProvisionClassificationCategory Or StatCode = EnumClass.spStatictics.InterestPaymentTable Then
                Descr = IIf(IsDBNull(objrs("Descr")), "", objrs("Descr"))
            ElseIf StatCode = EnumClass.spStatictics.bank Or StatCode = EnumClass.spStatictics.business_sector_detail Then
                IBCompanyName = IIf(IsDBNull(objrs("companyname")), "", objrs("companyname"))
            ElseIf StatCode = EnumClass.spStatictics.UploadGuaranteeBank Then
                GuaranteeType = IIf(IsDBNull(objrs("GuaranteeType")), "", objrs("GuaranteeType"))
            ElseIf StatCode = EnumClass.spStatictics.FinancialInstitution Then
                IBInstitutionName = IIf(IsDBNull(objrs("institutionname")), "", objrs("institutionname"))
            ElseIf StatCode = EnumClass.spStatictics.AdminAreas Then
                IBPilgrimName = IIf(IsDBNull(objrs("Pilgrimname")), "", objrs("Pilgrimname"))
            ElseIf StatCode = EnumClass.spStatictics.AssetType Or StatCode = EnumClass.spStatictics.Countries Then
                Descr = IIf(IsDBNull(objrs("DESCRIPTION")), "", objrs("DESCRIPTION"))
            ElseIf StatCode = EnumClass.spStatictics.BankAccountNature Then
                ' BankAccountNature sets no description, only these two flags.
                RefNoRequired = IIf(IsDBNull(objrs("RefNoRequired")), 0, objrs("RefNoRequired"))
                RefNoUnique = IIf(IsDBNull(objrs("RefNoUnique")), 0, objrs("RefNoUnique"))
            Else
                ' Any list not named above falls here, so its table must carry both Descr and
                ' LangId.
                Descr = IIf(IsDBNull(objrs("Descr")), "", objrs("Descr"))
                LangId = IIf(IsDBNull(objrs("LangId")), "", objrs("LangId"))
            End If
            ' This runs whatever branch matched above, so one list can take columns from both. For
            ' example, InsuranceCompany gets Descr from Name and InsuranceCompanyCode from
            ' CompCode.
            Select Case StatCode
                Case EnumClass.spStatictics.Assets
                    StockRequired = IIf(IsDBNull(objrs("StockRequired")), 0, objrs("StockRequired"))
                Case EnumClass.spStatictics.ClearanceMode
                    BaseCode = IIf(IsDBNull(objrs("BaseCode")), 0, objrs("BaseCode"))
                    InsuranceReqd = IIf(IsDBNull(objrs("InsuranceReqd")), 0, objrs("InsuranceReqd"))
                    ' ClearanceMode defaults DisplayCode to 0, while Area below defaults it to an
                    ' empty string.
                    DisplayCode = IIf(IsDBNull(objrs("DisplayCode")), 0, objrs("DisplayCode"))
                    TODENTRYALLOWED = IIf(IsDBNull(objrs("TODENTRYALLOWED")), 0, objrs("TODENTRYALLOWED"))
                    InspectionReqd = IIf(IsDBNull(objrs("InspectionReqd")), 0, objrs("InspectionReqd"))
                    TypeOfSecurity = IIf(IsDBNull(objrs("TypeOfSecurity")), 0, objrs("TypeOfSecurity"))
                    ValuationReq = IIf(IsDBNull(objrs("ValuationReq")), 0, objrs("ValuationReq"))
                    AutoCalcReq = IIf(IsDBNull(objrs("AutoCalcReq")), 0, objrs("AutoCalcReq"))
                    DepriciationReq = IIf(IsDBNull(objrs("DepriciationReq")), 0, objrs("DepriciationReq"))
                    Appriciationreq = IIf(IsDBNull(objrs("Appriciationreq")), 0, objrs("Appriciationreq"))
                    DepriciationRate = IIf(IsDBNull(objrs("DepriciationRate")), 0, objrs("DepriciationRate"))
                    AppriciationRate = IIf(IsDBNull(objrs("AppriciationRate")), 0, objrs("AppriciationRate"))
                    Depriciationfreq = IIf(IsDBNull(objrs("Depriciationfreq")), 0, objrs("Depriciationfreq"))
                    AppreciationFreq = IIf(IsDBNull(objrs("AppreciationFreq")), 0, objrs("AppreciationFreq"))
                    Margin = IIf(IsDBNull(objrs("Margin")), 0, objrs("Margin"))
                    SecurityRateVariance = IIf(IsDBNull(objrs("SecurityRateVariance")), 0, objrs("SecurityRateVariance"))
                    SecVarianceApplyToStaff = IIf(IsDBNull(objrs("SecVarianceApplyToStaff")), 0, objrs("SecVarianceApplyToStaff"))
                Case EnumClass.spStatictics.AgeGroup
                    LowerAge = IIf(IsDBNull(objrs("LowerAge")), 0, objrs("LowerAge"))
                    HigherAge = IIf(IsDBNull(objrs("HigherAge")), 0, objrs("HigherAge"))
                    IsJoint = IIf(IsDBNull(objrs("Joint")), 0, objrs("Joint"))
                    IsMinor = IIf(IsDBNull(objrs("Minor")), 0, objrs("Minor"))
                Case EnumClass.spStatictics.Religion
                    ReligionCode = IIf(IsDBNull(objrs("ReligionCode")), 0, objrs("ReligionCode"))
                Case EnumClass.spStatictics.AccountCharges
                    Applicable = IIf(IsDBNull(objrs("Applicable")), 0, objrs("Applicable"))
                    Monthly = IIf(IsDBNull(objrs("Monthly")), 0, objrs("Monthly"))
                    HalfYearly = IIf(IsDBNull(objrs("HalfYearly")), 0, objrs("HalfYearly"))
                    Quarterly = IIf(IsDBNull(objrs("Quarterly")), 0, objrs("Quarterly"))
                    Yearly = IIf(IsDBNull(objrs("Yearly")), 0, objrs("Yearly"))
                    OnMaturity = IIf(IsDBNull(objrs("OnMaturity")), 0, objrs("OnMaturity"))
                    Staff = IIf(IsDBNull(objrs("Staff")), 0, objrs("Staff"))
                    SeniorCitizen = IIf(IsDBNull(objrs("SeniorCitizen")), 0, objrs("SeniorCitizen"))
                    IntInd = IIf(IsDBNull(objrs("IntInd")), 0, objrs("IntInd"))
                Case EnumClass.spStatictics.InterestRateIndicator
                    RelationWithMinor = IIf(IsDBNull(objrs("RelationWithMinor")), 0, objrs("RelationWithMinor"))
                    MultipleRelation = IIf(IsDBNull(objrs("MultipleRelation")), 0, objrs("MultipleRelation"))
                Case EnumClass.spStatictics.Area
                    StartCode = IIf(IsDBNull(objrs("StartCode")), 0, objrs("StartCode"))
                    EndCode = IIf(IsDBNull(objrs("EndCode")), 0, objrs("EndCode"))
                    DisplayCode = IIf(IsDBNull(objrs("DisplayCode")), "", objrs("DisplayCode"))
                    MRTPCode = IIf(IsDBNull(objrs("MRTPCode")), 0, objrs("MRTPCode"))
                    WeakerCodeReq = IIf(IsDBNull(objrs("WeakerCodeReq")), 0, objrs("WeakerCodeReq"))
                Case EnumClass.spStatictics.Branch
                    StartCode = IIf(IsDBNull(objrs("StartCode")), 0, objrs("StartCode"))
                    EndCode = IIf(IsDBNull(objrs("EndCode")), 0, objrs("EndCode"))
                Case EnumClass.spStatictics.CustomerCategory
                    ClientType = IIf(IsDBNull(objrs("ClientType")), 0, objrs("ClientType"))
                Case EnumClass.spStatictics.ProductCategory
                    BullionType = IIf(IsDBNull(objrs("BullionType")), 0, objrs("BullionType"))
                Case EnumClass.spStatictics.Nationality
                    Nationality = IIf(IsDBNull(objrs("Nationality")), "", objrs("Nationality"))
                    NameLocal = IIf(IsDBNull(objrs("NameLocal")), "", objrs("NameLocal"))
                    ShortCode = IIf(IsDBNull(objrs("ShortCode")), "", objrs("ShortCode"))
                Case EnumClass.spStatictics.ChitFund
                    Limit = IIf(IsDBNull(objrs("Limit")), 0, objrs("Limit"))
                    Rate = IIf(IsDBNull(objrs("Rate")), 0, objrs("Rate"))
                    Member = IIf(IsDBNull(objrs("Member")), 0, objrs("Member"))
                    FormType = IIf(IsDBNull(objrs("FormType")), 0, objrs("FormType"))
                Case EnumClass.spStatictics.LinkedScheme
                    Indicator = IIf(IsDBNull(objrs("Indicator")), 0, objrs("Indicator"))
                Case EnumClass.spStatictics.InsuranceCompany
                    InsuranceCompanyCode = IIf(IsDBNull(objrs("CompCode")), 0, objrs("CompCode"))
                Case EnumClass.spStatictics.InsuranceType
                    PositionInCompany = IIf(IsDBNull(objrs("PositionInCompany")), 0, objrs("PositionInCompany"))
                    CustNo = IIf(IsDBNull(objrs("CustNo")), 0, objrs("CustNo"))
                    ' The raw value, DBNull included, goes to GetDateForDB with no IsDBNull check
                    ' here.
                    FromDate = GetDateForDB(objrs("FromDate"))
                    ToDate = GetDateForDB(objrs("ToDate"))
                Case EnumClass.spStatictics.PinCode
                    mCity = IIf(IsDBNull(objrs("CityCode")), 0, objrs("CityCode"))
                Case EnumClass.spStatictics.Charges
                    PLACNo = IIf(IsDBNull(objrs("PLACNo")), 0, objrs("PLACNo"))
                    Opr = IIf(IsDBNull(objrs("Opr")), 0, objrs("Opr"))
                    ' A missing EntryTime stays DBNull.Value rather than becoming a default date.
                    EntryTime = IIf(IsDBNull(objrs("EntryTime")), DBNull.Value, objrs("EntryTime"))
                    Status = IIf(IsDBNull(objrs("Status")), 0, objrs("Status"))
                Case EnumClass.spStatictics.occupation
                    OccupationCode = IIf(IsDBNull(objrs("OccupationCode")), 0, objrs("OccupationCode"))
                Case EnumClass.spStatictics.Constitution
                    ClassificationCode = IIf(IsDBNull(objrs("ClassificationCode")), 0, objrs("ClassificationCode"))
                    CatType = IIf(IsDBNull(objrs("constType")), "", objrs("constType"))
                Case EnumClass.spStatictics.CardType
                    CardLimitAmount = IIf(IsDBNull(objrs("CardLimitAmount")), 0, objrs("CardLimitAmount"))
                    ExpiryMonths = IIf(IsDBNull(objrs("ExpiryMonths")), 0, objrs("ExpiryMonths"))
                    SwitchCode = IIf(IsDBNull(objrs("SwitchCode")), 0, objrs("SwitchCode"))
                    LimitCount = IIf(IsDBNull(objrs("LimitCount")), 0, objrs("LimitCount"))
                    Active = IIf(IsDBNull(objrs("Active")), 0, objrs("Active"))
                Case EnumClass.spStatictics.CustomerType
                    CustomerType = IIf(IsDBNull(objrs("CustomerType")), 0, objrs("CustomerType"))
                    CatType = IIf(IsDBNull(objrs("CatType")), "", objrs("CatType"))
                ' These lists share the GL account column while their descriptions come from
                ' different branches above. LoanProductTable reads Descr and LangId through the
                ' final Else.
                Case EnumClass.spStatictics.LoanProductTable, EnumClass.spStatictics.bank, EnumClass.spStatictics.FinancialInstitution, EnumClass.spStatictics.AdminAreas, EnumClass.spStatictics.business_sector_detail, EnumClass.spStatictics.UploadGuaranteeBank
                    GLACNo = IIf(IsDBNull(objrs("GLAccountNo")), 0, objrs("GLAccountNo"))
                Case EnumClass.spStatictics.AssetType
                    Indicator = IIf(IsDBNull(objrs("type")), 0, objrs("type"))
            End Select
            ' This is outside the Select because Constitution already has a Case there, and a
            ' Select runs only its first matching Case. Constitution therefore gets both its
            ' classification fields and these risk fields.
            If StatCode = EnumClass.spStatictics.Nature_of_Account Or StatCode = EnumClass.spStatictics.Constitution Then
                RiskType = IIf(IsDBNull(objrs("RiskType")), 0, objrs("RiskType"))
                RiskScore = IIf(IsDBNull(objrs("RiskScore")), 0, objrs("RiskScore"))
            End If
        Catch ex As Exception
            ' Every failure in the mapping, such as a missing column or a failed conversion, is
            ' rethrown with this method's name and the module name.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
