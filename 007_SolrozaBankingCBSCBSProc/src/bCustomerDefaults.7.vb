' Loads a set of per-field visibility settings for a customer record from the table held in
' rsMain, with one setting per row and its value in the third column (index 2). The single method
' reads rows by fixed position, so the table's row order is the contract between this code and
' whatever fills rsMain. Each row index is hard-wired to one member, and several ranges of rows
' are never read. Because the method only assigns values, rsMain must already be filled before it
' runs, and the members it sets are shared with the rest of the class.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustomerDefaults
    Inherits BusinessCommon

    ''' <summary>
    ''' Copies column 2 of each expected row of rsMain into the matching "Vis" member, turning a
    ''' database null into 0. It reads nothing else from the row: not the key, not the name, and no
    ''' other column. A row that lands in the wrong position therefore feeds the wrong member
    ''' without any error.
    ''' </summary>
    Private Sub FillPropertiesTypeVis()
        ' The whole body sits in one handler, so an out-of-range row index and a failed conversion
        ' of a cell value both end up in the same Catch.
        Try
            ' On an empty table nothing is assigned and nothing is thrown, so every member keeps
            ' whatever value it held before the call. Any non-zero row count lets the code go on
            ' to read all the fixed indices below.
            If rsMain.Rows.Count > 0 Then
                ' Inside the With block, each statement works the same way: IIf(IsDBNull(cell), 0,
                ' cell) on .Rows(n).Item(2). Only the row number n and the target member change
                ' from one line to the next.
                With rsMain
                    ' IIf is an ordinary function, so both of its value arguments are evaluated
                    ' before it picks one. Its result is an Object, which is converted implicitly
                    ' to the member's type on assignment. For example, a DBNull in row 0 sets
                    ' CustomerTypeVis to 0, while a stored 1 sets it to 1.
                    CustomerTypeVis = IIf(IsDBNull(.Rows(0).Item(2)), 0, .Rows(0).Item(2))
                    TITLEVis = IIf(IsDBNull(.Rows(1).Item(2)), 0, .Rows(1).Item(2))
                    NameVis = IIf(IsDBNull(.Rows(2).Item(2)), 0, .Rows(2).Item(2))
                    ShortNameVis = IIf(IsDBNull(.Rows(3).Item(2)), 0, .Rows(3).Item(2))
                    ' Date-named entries such as BirthDateVis get the same column-2 value as every
                    ' other row, here from row 4. They do not get a date taken from some other
                    ' column, and a null still becomes 0.
                    BirthDateVis = IIf(IsDBNull(.Rows(4).Item(2)), 0, .Rows(4).Item(2))
                    AnniversaryDateVis = IIf(IsDBNull(.Rows(5).Item(2)), 0, .Rows(5).Item(2))
                    SexVis = IIf(IsDBNull(.Rows(6).Item(2)), 0, .Rows(6).Item(2))
                    ResAddress1Vis = IIf(IsDBNull(.Rows(7).Item(2)), 0, .Rows(7).Item(2))
                    ResAddress2Vis = IIf(IsDBNull(.Rows(8).Item(2)), 0, .Rows(8).Item(2))
                    ResAddress3Vis = IIf(IsDBNull(.Rows(9).Item(2)), 0, .Rows(9).Item(2))
                    ResCityVis = IIf(IsDBNull(.Rows(10).Item(2)), 0, .Rows(10).Item(2))
                    ResPinVis = IIf(IsDBNull(.Rows(11).Item(2)), 0, .Rows(11).Item(2))
                    ResPhone1Vis = IIf(IsDBNull(.Rows(12).Item(2)), 0, .Rows(12).Item(2))
                    ResPhone2Vis = IIf(IsDBNull(.Rows(13).Item(2)), 0, .Rows(13).Item(2))
                    ResFaxVis = IIf(IsDBNull(.Rows(14).Item(2)), 0, .Rows(14).Item(2))
                    OfficeVis = IIf(IsDBNull(.Rows(15).Item(2)), 0, .Rows(15).Item(2))
                    DesignationVis = IIf(IsDBNull(.Rows(16).Item(2)), 0, .Rows(16).Item(2))
                    OfficeAddress1Vis = IIf(IsDBNull(.Rows(17).Item(2)), 0, .Rows(17).Item(2))
                    OfficeAddress2Vis = IIf(IsDBNull(.Rows(18).Item(2)), 0, .Rows(18).Item(2))
                    OfficeAddress3Vis = IIf(IsDBNull(.Rows(19).Item(2)), 0, .Rows(19).Item(2))
                    OffCityVis = IIf(IsDBNull(.Rows(20).Item(2)), 0, .Rows(20).Item(2))
                    OffPinVis = IIf(IsDBNull(.Rows(21).Item(2)), 0, .Rows(21).Item(2))
                    OffPhone1Vis = IIf(IsDBNull(.Rows(22).Item(2)), 0, .Rows(22).Item(2))
                    OffPhone2Vis = IIf(IsDBNull(.Rows(23).Item(2)), 0, .Rows(23).Item(2))
                    OffFaxVis = IIf(IsDBNull(.Rows(24).Item(2)), 0, .Rows(24).Item(2))
                    EmailIDVis = IIf(IsDBNull(.Rows(25).Item(2)), 0, .Rows(25).Item(2))
                    WebVis = IIf(IsDBNull(.Rows(26).Item(2)), 0, .Rows(26).Item(2))
                    CellPhoneVis = IIf(IsDBNull(.Rows(27).Item(2)), 0, .Rows(27).Item(2))
                    MembertypeVis = IIf(IsDBNull(.Rows(28).Item(2)), 0, .Rows(28).Item(2))
                    GroupNoVis = IIf(IsDBNull(.Rows(29).Item(2)), 0, .Rows(29).Item(2))
                    ' Rows 30 to 32 feed PANVis, BSRCodeVis and LimitVis in that order. Inserting
                    ' a row anywhere above this point would shift these members and every later
                    ' one by one position.
                    PANVis = IIf(IsDBNull(.Rows(30).Item(2)), 0, .Rows(30).Item(2))
                    BSRCodeVis = IIf(IsDBNull(.Rows(31).Item(2)), 0, .Rows(31).Item(2))
                    LimitVis = IIf(IsDBNull(.Rows(32).Item(2)), 0, .Rows(32).Item(2))
                    CategoryVis = IIf(IsDBNull(.Rows(33).Item(2)), 0, .Rows(33).Item(2))
                    CountryVis = IIf(IsDBNull(.Rows(34).Item(2)), 0, .Rows(34).Item(2))
                    ConstitutionVis = IIf(IsDBNull(.Rows(35).Item(2)), 0, .Rows(35).Item(2))
                    NRIVis = IIf(IsDBNull(.Rows(36).Item(2)), 0, .Rows(36).Item(2))
                    ClassificationVis = IIf(IsDBNull(.Rows(37).Item(2)), 0, .Rows(37).Item(2))
                    OccupationVis = IIf(IsDBNull(.Rows(38).Item(2)), 0, .Rows(38).Item(2))
                    LocationVis = IIf(IsDBNull(.Rows(39).Item(2)), 0, .Rows(39).Item(2))
                    MinorVis = IIf(IsDBNull(.Rows(40).Item(2)), 0, .Rows(40).Item(2))
                    StaffVis = IIf(IsDBNull(.Rows(41).Item(2)), 0, .Rows(41).Item(2))
                    ITCodeVis = IIf(IsDBNull(.Rows(42).Item(2)), 0, .Rows(42).Item(2))
                    JointVis = IIf(IsDBNull(.Rows(43).Item(2)), 0, .Rows(43).Item(2))
                    PassportNumberVis = IIf(IsDBNull(.Rows(44).Item(2)), 0, .Rows(44).Item(2))
                    PassportIssueDateVis = IIf(IsDBNull(.Rows(45).Item(2)), 0, .Rows(45).Item(2))
                    PassportExpiryDateVis = IIf(IsDBNull(.Rows(46).Item(2)), 0, .Rows(46).Item(2))
                    PassportIssuePlaceVis = IIf(IsDBNull(.Rows(47).Item(2)), 0, .Rows(47).Item(2))
                    ContactPersonVis = IIf(IsDBNull(.Rows(48).Item(2)), 0, .Rows(48).Item(2))
                    ContactAddress1Vis = IIf(IsDBNull(.Rows(49).Item(2)), 0, .Rows(49).Item(2))
                    ContactAddress2Vis = IIf(IsDBNull(.Rows(50).Item(2)), 0, .Rows(50).Item(2))
                    ContactAddress3Vis = IIf(IsDBNull(.Rows(51).Item(2)), 0, .Rows(51).Item(2))
                    ContactCityVis = IIf(IsDBNull(.Rows(52).Item(2)), 0, .Rows(52).Item(2))
                    ContactPinVis = IIf(IsDBNull(.Rows(53).Item(2)), 0, .Rows(53).Item(2))
                    ContactPhoneNoVis = IIf(IsDBNull(.Rows(54).Item(2)), 0, .Rows(54).Item(2))
                    VIPVis = IIf(IsDBNull(.Rows(55).Item(2)), 0, .Rows(55).Item(2))
                    EnqTerminalAllowedVis = IIf(IsDBNull(.Rows(56).Item(2)), 0, .Rows(56).Item(2))
                    EnqTerminalPasswordVis = IIf(IsDBNull(.Rows(57).Item(2)), 0, .Rows(57).Item(2))
                    TeleBankingAllowedVis = IIf(IsDBNull(.Rows(58).Item(2)), 0, .Rows(58).Item(2))
                    TeleBankingPasswordVis = IIf(IsDBNull(.Rows(59).Item(2)), 0, .Rows(59).Item(2))
                    EBankAllowedVis = IIf(IsDBNull(.Rows(60).Item(2)), 0, .Rows(60).Item(2))
                    EBankPasswordVis = IIf(IsDBNull(.Rows(61).Item(2)), 0, .Rows(61).Item(2))
                    ATMAllowedVis = IIf(IsDBNull(.Rows(62).Item(2)), 0, .Rows(62).Item(2))
                    ATMPasswordVis = IIf(IsDBNull(.Rows(63).Item(2)), 0, .Rows(63).Item(2))
                    WAPAllowedVis = IIf(IsDBNull(.Rows(64).Item(2)), 0, .Rows(64).Item(2))
                    WAPPasswordVis = IIf(IsDBNull(.Rows(65).Item(2)), 0, .Rows(65).Item(2))
                    RATAllowedVis = IIf(IsDBNull(.Rows(66).Item(2)), 0, .Rows(66).Item(2))
                    RATPasswordVis = IIf(IsDBNull(.Rows(67).Item(2)), 0, .Rows(67).Item(2))
                    CreditCardAllowedVis = IIf(IsDBNull(.Rows(68).Item(2)), 0, .Rows(68).Item(2))
                    CreditCardTypeVis = IIf(IsDBNull(.Rows(69).Item(2)), 0, .Rows(69).Item(2))
                    CreditCardIssueByVis = IIf(IsDBNull(.Rows(70).Item(2)), 0, .Rows(70).Item(2))
                    CreditCardExpiryDateVis = IIf(IsDBNull(.Rows(71).Item(2)), 0, .Rows(71).Item(2))
                    TDSGroupVis = IIf(IsDBNull(.Rows(72).Item(2)), 0, .Rows(72).Item(2))
                    ModifyDateVis = IIf(IsDBNull(.Rows(73).Item(2)), 0, .Rows(73).Item(2))
                    IntGracePrdVis = IIf(IsDBNull(.Rows(74).Item(2)), 0, .Rows(74).Item(2))
                    EmpIDVis = IIf(IsDBNull(.Rows(75).Item(2)), 0, .Rows(75).Item(2))
                    RegistrationNoVis = IIf(IsDBNull(.Rows(76).Item(2)), 0, .Rows(76).Item(2))
                    RegistrationDateVis = IIf(IsDBNull(.Rows(77).Item(2)), 0, .Rows(77).Item(2))
                    CreditGradeVis = IIf(IsDBNull(.Rows(78).Item(2)), 0, .Rows(78).Item(2))
                    CapAdqCodeVis = IIf(IsDBNull(.Rows(79).Item(2)), 0, .Rows(79).Item(2))
                    GuardianCustNoVis = IIf(IsDBNull(.Rows(80).Item(2)), 0, .Rows(80).Item(2))
                    GuardianNameVis = IIf(IsDBNull(.Rows(81).Item(2)), 0, .Rows(81).Item(2))
                    IsMemberVis = IIf(IsDBNull(.Rows(82).Item(2)), 0, .Rows(82).Item(2))
                    MemberNoVis = IIf(IsDBNull(.Rows(83).Item(2)), 0, .Rows(83).Item(2))
                    NoofSharesVis = IIf(IsDBNull(.Rows(84).Item(2)), 0, .Rows(84).Item(2))
                    DeathVis = IIf(IsDBNull(.Rows(85).Item(2)), 0, .Rows(85).Item(2))
                    DeathDateVis = IIf(IsDBNull(.Rows(86).Item(2)), 0, .Rows(86).Item(2))
                    DeathCertRcdVis = IIf(IsDBNull(.Rows(87).Item(2)), 0, .Rows(87).Item(2))
                    DeathRemarksVis = IIf(IsDBNull(.Rows(88).Item(2)), 0, .Rows(88).Item(2))
                    DeathInstrOprVis = IIf(IsDBNull(.Rows(89).Item(2)), 0, .Rows(89).Item(2))
                    InSolventVis = IIf(IsDBNull(.Rows(90).Item(2)), 0, .Rows(90).Item(2))
                    InsolventDateVis = IIf(IsDBNull(.Rows(91).Item(2)), 0, .Rows(91).Item(2))
                    InsolventInstrOprVis = IIf(IsDBNull(.Rows(92).Item(2)), 0, .Rows(92).Item(2))
                    IsNPAVis = IIf(IsDBNull(.Rows(93).Item(2)), 0, .Rows(93).Item(2))
                    NpaDateVis = IIf(IsDBNull(.Rows(94).Item(2)), 0, .Rows(94).Item(2))
                    NPARevDateVis = IIf(IsDBNull(.Rows(95).Item(2)), 0, .Rows(95).Item(2))
                    LicenceNoVis = IIf(IsDBNull(.Rows(96).Item(2)), 0, .Rows(96).Item(2))
                    IdentityNoVis = IIf(IsDBNull(.Rows(97).Item(2)), 0, .Rows(97).Item(2))
                    TDSVis = IIf(IsDBNull(.Rows(98).Item(2)), 0, .Rows(98).Item(2))
                    TDSReasonVis = IIf(IsDBNull(.Rows(99).Item(2)), 0, .Rows(99).Item(2))
                    StatementIndVis = IIf(IsDBNull(.Rows(100).Item(2)), 0, .Rows(100).Item(2))
                    StatementFrqVis = IIf(IsDBNull(.Rows(101).Item(2)), 0, .Rows(101).Item(2))
                    CorrEmailVis = IIf(IsDBNull(.Rows(102).Item(2)), 0, .Rows(102).Item(2))
                    ' Row 103 is written straight to mvarCustomerBaseTypeVis under that name,
                    ' unlike its neighbours. Any change to the row layout must keep this index in
                    ' step with it.
                    mvarCustomerBaseTypeVis = IIf(IsDBNull(.Rows(103).Item(2)), 0, .Rows(103).Item(2))
                    AuthorityToOperateVis = IIf(IsDBNull(.Rows(104).Item(2)), 0, .Rows(104).Item(2))
                    ReqdCapitalVis = IIf(IsDBNull(.Rows(105).Item(2)), 0, .Rows(105).Item(2))
                    TotalValueOfSharesVis = IIf(IsDBNull(.Rows(106).Item(2)), 0, .Rows(106).Item(2))
                    ShareCapitalPatternVis = IIf(IsDBNull(.Rows(107).Item(2)), 0, .Rows(107).Item(2))
                    FundedCapitalVis = IIf(IsDBNull(.Rows(108).Item(2)), 0, .Rows(108).Item(2))
                    NonFundedCapitalVis = IIf(IsDBNull(.Rows(109).Item(2)), 0, .Rows(109).Item(2))
                    OpenDateVis = IIf(IsDBNull(.Rows(110).Item(2)), 0, .Rows(110).Item(2))
                    CustomerRemarksVis = IIf(IsDBNull(.Rows(111).Item(2)), 0, .Rows(111).Item(2))
                    ReligionVis = IIf(IsDBNull(.Rows(112).Item(2)), 0, .Rows(112).Item(2))
                    CasteVis = IIf(IsDBNull(.Rows(113).Item(2)), 0, .Rows(113).Item(2))
                    ResCityCodeVis = IIf(IsDBNull(.Rows(114).Item(2)), 0, .Rows(114).Item(2))
                    CorrCityCodeVis = IIf(IsDBNull(.Rows(115).Item(2)), 0, .Rows(115).Item(2))
                    ' SeniorCitizenVis is first set from row 116. It is set again from row 166
                    ' further down, so once the method gets past that later statement, this
                    ' row-116 value no longer remains.
                    SeniorCitizenVis = IIf(IsDBNull(.Rows(116).Item(2)), 0, .Rows(116).Item(2))
                    ' The index jumps from 116 to 137, so rows 117 to 136 are never read. Those
                    ' rows must still exist in rsMain, though, because Rows(137) needs at least
                    ' 138 rows. Removing them would make this statement throw and shift the
                    ' meaning of every later index.
                    ExRBICodeVis = IIf(IsDBNull(.Rows(137).Item(2)), 0, .Rows(137).Item(2))
                    ImRBICodeVis = IIf(IsDBNull(.Rows(138).Item(2)), 0, .Rows(138).Item(2))
                    PrefIBUserIDVis = IIf(IsDBNull(.Rows(139).Item(2)), 0, .Rows(139).Item(2))
                    ExpImpCodeVis = IIf(IsDBNull(.Rows(140).Item(2)), 0, .Rows(140).Item(2))
                    HighNetWorthVis = IIf(IsDBNull(.Rows(141).Item(2)), 0, .Rows(141).Item(2))
                    CellProvider1Vis = IIf(IsDBNull(.Rows(142).Item(2)), 0, .Rows(142).Item(2))
                    CellProvider2Vis = IIf(IsDBNull(.Rows(143).Item(2)), 0, .Rows(143).Item(2))
                    CellNo1Vis = IIf(IsDBNull(.Rows(144).Item(2)), 0, .Rows(144).Item(2))
                    CellNo2Vis = IIf(IsDBNull(.Rows(145).Item(2)), 0, .Rows(145).Item(2))
                    TransEmailIDVis = IIf(IsDBNull(.Rows(146).Item(2)), 0, .Rows(146).Item(2))
                    NPACodeVis = IIf(IsDBNull(.Rows(147).Item(2)), 0, .Rows(147).Item(2))
                    ' Rows 147 to 149 feed NPACodeVis, CustomerNameTypeVis and MaritalVis. These
                    ' run straight on from the previous block, with no gap, until row 161.
                    CustomerNameTypeVis = IIf(IsDBNull(.Rows(148).Item(2)), 0, .Rows(148).Item(2))
                    MaritalVis = IIf(IsDBNull(.Rows(149).Item(2)), 0, .Rows(149).Item(2))
                    RelationMinorVis = IIf(IsDBNull(.Rows(150).Item(2)), 0, .Rows(150).Item(2))
                    AnnualIncomeVis = IIf(IsDBNull(.Rows(151).Item(2)), 0, .Rows(151).Item(2))
                    ElectroCardVis = IIf(IsDBNull(.Rows(152).Item(2)), 0, .Rows(152).Item(2))
                    CitizenIdVis = IIf(IsDBNull(.Rows(153).Item(2)), 0, .Rows(153).Item(2))
                    FirmBranchVis = IIf(IsDBNull(.Rows(154).Item(2)), 0, .Rows(154).Item(2))
                    PlaceIncorporatedVis = IIf(IsDBNull(.Rows(155).Item(2)), 0, .Rows(155).Item(2))
                    PlaceRegistrationVis = IIf(IsDBNull(.Rows(156).Item(2)), 0, .Rows(156).Item(2))
                    MemorandumArticlesVis = IIf(IsDBNull(.Rows(157).Item(2)), 0, .Rows(157).Item(2))
                    STaxRegistrationVis = IIf(IsDBNull(.Rows(158).Item(2)), 0, .Rows(158).Item(2))
                    ExciseTaxRegistrationVis = IIf(IsDBNull(.Rows(159).Item(2)), 0, .Rows(159).Item(2))
                    DateOfRegistrationVis = IIf(IsDBNull(.Rows(160).Item(2)), 0, .Rows(160).Item(2))
                    ' IsBlackListVis, from row 161, is the last read before a second gap in the
                    ' row indices.
                    IsBlackListVis = IIf(IsDBNull(.Rows(161).Item(2)), 0, .Rows(161).Item(2))
                    ' Rows 162 to 164 are skipped, so ManageByVis comes from row 165. As with the
                    ' earlier gap, those rows must be present for this index to point at the
                    ' intended entry.
                    ManageByVis = IIf(IsDBNull(.Rows(165).Item(2)), 0, .Rows(165).Item(2))
                    ' This second assignment replaces the value taken from row 116. Row 166's
                    ' column-2 value, or 0 if it is null, is what SeniorCitizenVis holds when the
                    ' method finishes without error.
                    SeniorCitizenVis = IIf(IsDBNull(.Rows(166).Item(2)), 0, .Rows(166).Item(2))


                    ' Row 167 feeds SeniorCitizenMarkDateVis, and a null there becomes 0 like any
                    ' other setting.
                    SeniorCitizenMarkDateVis = IIf(IsDBNull(.Rows(167).Item(2)), 0, .Rows(167).Item(2))

                    ' Rows 168 to 170 run in order into GrandFatherVis, CAMSCustNoVis and
                    ' MajharaCodeVis.
                    GrandFatherVis = IIf(IsDBNull(.Rows(168).Item(2)), 0, .Rows(168).Item(2))
                    CAMSCustNoVis = IIf(IsDBNull(.Rows(169).Item(2)), 0, .Rows(169).Item(2))
                    MajharaCodeVis = IIf(IsDBNull(.Rows(170).Item(2)), 0, .Rows(170).Item(2))

                    ' The name parts come from rows 171 to 173. Their local-script counterparts
                    ' follow at rows 174 to 176, then the local residential address lines and city
                    ' at rows 177 to 180.
                    FirstNameVis = IIf(IsDBNull(.Rows(171).Item(2)), 0, .Rows(171).Item(2))
                    MiddleNameVis = IIf(IsDBNull(.Rows(172).Item(2)), 0, .Rows(172).Item(2))
                    LastNameVis = IIf(IsDBNull(.Rows(173).Item(2)), 0, .Rows(173).Item(2))
                    FirstNameLocalVis = IIf(IsDBNull(.Rows(174).Item(2)), 0, .Rows(174).Item(2))
                    MiddleNameLocalVis = IIf(IsDBNull(.Rows(175).Item(2)), 0, .Rows(175).Item(2))
                    LastNameLocalVis = IIf(IsDBNull(.Rows(176).Item(2)), 0, .Rows(176).Item(2))
                    ResAdd1LocalVis = IIf(IsDBNull(.Rows(177).Item(2)), 0, .Rows(177).Item(2))
                    ResAdd2LocalVis = IIf(IsDBNull(.Rows(178).Item(2)), 0, .Rows(178).Item(2))
                    ResAdd3LocalVis = IIf(IsDBNull(.Rows(179).Item(2)), 0, .Rows(179).Item(2))
                    ResCityLocalVis = IIf(IsDBNull(.Rows(180).Item(2)), 0, .Rows(180).Item(2))
                    ' From here the rows run consecutively, with no gaps, up to the last one read.
                    ' Each member takes the next index in turn.
                    EducationQualificationVis = IIf(IsDBNull(.Rows(181).Item(2)), 0, .Rows(181).Item(2))
                    HouseVis = IIf(IsDBNull(.Rows(182).Item(2)), 0, .Rows(182).Item(2))
                    VehicleVis = IIf(IsDBNull(.Rows(183).Item(2)), 0, .Rows(183).Item(2))
                    SalariedVis = IIf(IsDBNull(.Rows(184).Item(2)), 0, .Rows(184).Item(2))
                    MedicalInsuranceVis = IIf(IsDBNull(.Rows(185).Item(2)), 0, .Rows(185).Item(2))
                    CarVis = IIf(IsDBNull(.Rows(186).Item(2)), 0, .Rows(186).Item(2))
                    TwoWheelerVis = IIf(IsDBNull(.Rows(187).Item(2)), 0, .Rows(187).Item(2))
                    CellownVis = IIf(IsDBNull(.Rows(188).Item(2)), 0, .Rows(188).Item(2))
                    ComputerVis = IIf(IsDBNull(.Rows(189).Item(2)), 0, .Rows(189).Item(2))
                    ForeignDetailsVis = IIf(IsDBNull(.Rows(190).Item(2)), 0, .Rows(190).Item(2))
                    ' FroeignDet1Vis to FroeignDet3Vis are read from rows 191 to 193, directly
                    ' after ForeignDetailsVis at row 190.
                    FroeignDet1Vis = IIf(IsDBNull(.Rows(191).Item(2)), 0, .Rows(191).Item(2))
                    FroeignDet2Vis = IIf(IsDBNull(.Rows(192).Item(2)), 0, .Rows(192).Item(2))
                    FroeignDet3Vis = IIf(IsDBNull(.Rows(193).Item(2)), 0, .Rows(193).Item(2))
                    FinancialDetailsVis = IIf(IsDBNull(.Rows(194).Item(2)), 0, .Rows(194).Item(2))
                    AssetsVis = IIf(IsDBNull(.Rows(195).Item(2)), 0, .Rows(195).Item(2))
                    LiabilitiesVis = IIf(IsDBNull(.Rows(196).Item(2)), 0, .Rows(196).Item(2))
                    TurnoverVis = IIf(IsDBNull(.Rows(197).Item(2)), 0, .Rows(197).Item(2))
                    ' The employee office address block uses rows 198 to 202: three address lines,
                    ' then the city, then the pincode.
                    EmpOfficeAdd1Vis = IIf(IsDBNull(.Rows(198).Item(2)), 0, .Rows(198).Item(2))
                    EmpOfficeAdd2Vis = IIf(IsDBNull(.Rows(199).Item(2)), 0, .Rows(199).Item(2))
                    EmpOfficeAdd3Vis = IIf(IsDBNull(.Rows(200).Item(2)), 0, .Rows(200).Item(2))
                    EmpOfficeCityVis = IIf(IsDBNull(.Rows(201).Item(2)), 0, .Rows(201).Item(2))
                    EmpOfficePincodeVis = IIf(IsDBNull(.Rows(202).Item(2)), 0, .Rows(202).Item(2))
                    FatherNameVis = IIf(IsDBNull(.Rows(203).Item(2)), 0, .Rows(203).Item(2))
                    PlaceOfBrithVis = IIf(IsDBNull(.Rows(204).Item(2)), 0, .Rows(204).Item(2))
                    ' The employer details take rows 205 to 210, running from name and position
                    ' through the three address lines to the contact number.
                    EmployerNameVis = IIf(IsDBNull(.Rows(205).Item(2)), 0, .Rows(205).Item(2))
                    EmployerPositionVis = IIf(IsDBNull(.Rows(206).Item(2)), 0, .Rows(206).Item(2))
                    EmployerAdd1Vis = IIf(IsDBNull(.Rows(207).Item(2)), 0, .Rows(207).Item(2))
                    EmployerAdd2Vis = IIf(IsDBNull(.Rows(208).Item(2)), 0, .Rows(208).Item(2))
                    EmployerAdd3Vis = IIf(IsDBNull(.Rows(209).Item(2)), 0, .Rows(209).Item(2))
                    EmployerContactNoVis = IIf(IsDBNull(.Rows(210).Item(2)), 0, .Rows(210).Item(2))
                    ' RelatedtoBankStaffVis (row 211) and StaffNameVis (row 212) are read as two
                    ' independent settings. Nothing in this method ties one to the other.
                    RelatedtoBankStaffVis = IIf(IsDBNull(.Rows(211).Item(2)), 0, .Rows(211).Item(2))
                    StaffNameVis = IIf(IsDBNull(.Rows(212).Item(2)), 0, .Rows(212).Item(2))
                    PanNoChangeTinNoVis = IIf(IsDBNull(.Rows(213).Item(2)), 0, .Rows(213).Item(2))
                    PrniciplePlaceOfOperVis = IIf(IsDBNull(.Rows(214).Item(2)), 0, .Rows(214).Item(2))
                    ' Rows 213 to 220 carry the business and incorporation entries in a fixed
                    ' sequence. Swapping any two rows in rsMain would swap the values of the two
                    ' members they feed.
                    DocReceOfArticleifIncorVis = IIf(IsDBNull(.Rows(215).Item(2)), 0, .Rows(215).Item(2))
                    NatureOfBusinessVis = IIf(IsDBNull(.Rows(216).Item(2)), 0, .Rows(216).Item(2))
                    OwnerOfBusinessVis = IIf(IsDBNull(.Rows(217).Item(2)), 0, .Rows(217).Item(2))
                    OwnerShipTypeVis = IIf(IsDBNull(.Rows(218).Item(2)), 0, .Rows(218).Item(2))
                    BoardResoluAuthoOpenOfAcVis = IIf(IsDBNull(.Rows(219).Item(2)), 0, .Rows(219).Item(2))
                    LetterofRefeNoofMiniVis = IIf(IsDBNull(.Rows(220).Item(2)), 0, .Rows(220).Item(2))
                    ' AuthoAgencyTypeVis, AuthoAgencyDateVis and AuthoAgencyNoVis come from rows
                    ' 221 to 223.
                    AuthoAgencyTypeVis = IIf(IsDBNull(.Rows(221).Item(2)), 0, .Rows(221).Item(2))
                    AuthoAgencyDateVis = IIf(IsDBNull(.Rows(222).Item(2)), 0, .Rows(222).Item(2))
                    AuthoAgencyNoVis = IIf(IsDBNull(.Rows(223).Item(2)), 0, .Rows(223).Item(2))
                    RemTypeVis = IIf(IsDBNull(.Rows(224).Item(2)), 0, .Rows(224).Item(2))
                    ' RemarksVis (row 225) is a separate entry from CustomerRemarksVis, which is
                    ' read from row 111.
                    RemarksVis = IIf(IsDBNull(.Rows(225).Item(2)), 0, .Rows(225).Item(2))
                    RelationVis = IIf(IsDBNull(.Rows(226).Item(2)), 0, .Rows(226).Item(2))
                    ' PercentageVis (row 227) and BirthDateNomiVis (row 228) are converted like
                    ' every other setting, so a null gives 0.
                    PercentageVis = IIf(IsDBNull(.Rows(227).Item(2)), 0, .Rows(227).Item(2))
                    BirthDateNomiVis = IIf(IsDBNull(.Rows(228).Item(2)), 0, .Rows(228).Item(2))
                    ' Row 229 is the highest index read, so rsMain needs at least 230 rows for the
                    ' method to finish. With exactly 229 rows, every statement above runs and this
                    ' one raises the out-of-range error.
                    LandDevelopBankVis = IIf(IsDBNull(.Rows(229).Item(2)), 0, .Rows(229).Item(2))

                End With
            End If
        Catch Ex As Exception
            ' Any failure in this method reaches the caller through LANVOVEXError with gModuleName,
            ' including a missing row or a value that cannot be converted. Settings assigned
            ' before the failing row keep their new values, so the settings are left partly
            ' loaded.
            Throw LANVOVEXError(Ex, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
