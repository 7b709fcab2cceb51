' Loads one customer-defaults record from the rsMain table into the customer members of
' bCustomerDefaults. The table is laid out vertically, one setting per row, and each value is read
' from the sixth column. rsMain must already hold its rows when FillPropertiesType runs, because
' the method neither queries nor clears it. Each cell first passes a DBNull test that swaps in a
' typed fallback (empty text, zero or DBNull.Value) and is then converted to its member's type,
' except five dates that go through GetDateForDB. A missing row or failed conversion leaves the
' object partly loaded and is rethrown wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustomerDefaults
    Inherits BusinessCommon

#Region "Property Block"

    ' Property to Fill the core data
    Private Sub FillPropertiesType()
        ' Copies one setting per row into the customer members, matched only by row position. Row
        ' N's sixth column (index 5) always feeds one fixed member. Inserting, deleting or
        ' reordering rows in the source table shifts every later value onto the wrong member, so
        ' the table order and this list must change together.
        Try
            ' An empty table leaves every member at whatever value it already held, because
            ' nothing is reset. A non-empty table must hold at least 230 rows, since row 229 is
            ' read. A shorter table throws at the first missing row, and the Catch below handles
            ' it.
            If rsMain.Rows.Count > 0 Then
                ' With evaluates rsMain once, so every .Rows(n) below indexes the same table
                ' object. Rows are zero-based, so row 0 holds the first setting, and Item(5) is
                ' the sixth column.
                With rsMain

                    ' Every line follows one pattern. IIf returns Object, so the DBNull test picks
                    ' the fallback first and the conversion runs afterwards. Converting DBNull
                    ' directly with CStr or CShort would throw. IIf always evaluates both
                    ' arguments, which only costs a second cell read here.
                    CustomerType = CType(IIf(IsDBNull(.Rows(0).Item(5)), 0, .Rows(0).Item(5)), Short)
                    ' CStr on a non-string cell gives its text form, so a stored number 7 becomes
                    ' "7". A null becomes the empty string, which readers cannot tell apart from a
                    ' stored empty value.
                    TITLE = CStr(IIf(IsDBNull(.Rows(1).Item(5)), "", .Rows(1).Item(5)))
                    ' CStr does not trim, so leading or trailing spaces in the stored text stay in
                    ' Name and in every other text member.
                    Name = CStr(IIf(IsDBNull(.Rows(2).Item(5)), "", .Rows(2).Item(5)))
                    ShortName = CStr(IIf(IsDBNull(.Rows(3).Item(5)), "", .Rows(3).Item(5)))
                    ' The date lines assign the IIf result without any conversion, which Option
                    ' Strict Off allows. A null entry stays DBNull.Value instead of becoming a
                    ' default date, so readers of these members must expect DBNull.
                    BirthDate = IIf(IsDBNull(.Rows(4).Item(5)), DBNull.Value, .Rows(4).Item(5))
                    AnniversaryDate = IIf(IsDBNull(.Rows(5).Item(5)), DBNull.Value, .Rows(5).Item(5))
                    Sex = CStr(IIf(IsDBNull(.Rows(6).Item(5)), "", .Rows(6).Item(5)))
                    ' The three address lines are independent strings, so an empty middle line is
                    ' kept as it is rather than closed up.
                    ResAddress1 = CStr(IIf(IsDBNull(.Rows(7).Item(5)), "", .Rows(7).Item(5)))
                    ResAddress2 = CStr(IIf(IsDBNull(.Rows(8).Item(5)), "", .Rows(8).Item(5)))
                    ResAddress3 = CStr(IIf(IsDBNull(.Rows(9).Item(5)), "", .Rows(9).Item(5)))
                    ResCity = CStr(IIf(IsDBNull(.Rows(10).Item(5)), "", .Rows(10).Item(5)))
                    ' Pin codes stay as text, so a value such as 040001 keeps its leading zero,
                    ' unlike the cell numbers read later as Double.
                    ResPin = CStr(IIf(IsDBNull(.Rows(11).Item(5)), "", .Rows(11).Item(5)))
                    ResPhone1 = CStr(IIf(IsDBNull(.Rows(12).Item(5)), "", .Rows(12).Item(5)))
                    ResPhone2 = CStr(IIf(IsDBNull(.Rows(13).Item(5)), "", .Rows(13).Item(5)))
                    ResFax = CStr(IIf(IsDBNull(.Rows(14).Item(5)), "", .Rows(14).Item(5)))
                    Office = CStr(IIf(IsDBNull(.Rows(15).Item(5)), "", .Rows(15).Item(5)))
                    Designation = CStr(IIf(IsDBNull(.Rows(16).Item(5)), "", .Rows(16).Item(5)))
                    OfficeAddress1 = CStr(IIf(IsDBNull(.Rows(17).Item(5)), "", .Rows(17).Item(5)))
                    OfficeAddress2 = CStr(IIf(IsDBNull(.Rows(18).Item(5)), "", .Rows(18).Item(5)))
                    OfficeAddress3 = CStr(IIf(IsDBNull(.Rows(19).Item(5)), "", .Rows(19).Item(5)))
                    OffCity = CStr(IIf(IsDBNull(.Rows(20).Item(5)), "", .Rows(20).Item(5)))
                    OffPin = CStr(IIf(IsDBNull(.Rows(21).Item(5)), "", .Rows(21).Item(5)))
                    OffPhone1 = CStr(IIf(IsDBNull(.Rows(22).Item(5)), "", .Rows(22).Item(5)))
                    OffPhone2 = CStr(IIf(IsDBNull(.Rows(23).Item(5)), "", .Rows(23).Item(5)))
                    OffFax = CStr(IIf(IsDBNull(.Rows(24).Item(5)), "", .Rows(24).Item(5)))
                    ' No format check is made on e-mail or web text, so whatever string is stored
                    ' is copied as it is.
                    EmailID = CStr(IIf(IsDBNull(.Rows(25).Item(5)), "", .Rows(25).Item(5)))
                    Web = CStr(IIf(IsDBNull(.Rows(26).Item(5)), "", .Rows(26).Item(5)))
                    CellPhone = CStr(IIf(IsDBNull(.Rows(27).Item(5)), "", .Rows(27).Item(5)))
                    ' Membertype is text, while IsMember further down is a numeric flag. The two
                    ' come from separate rows and are not checked against each other.
                    Membertype = CStr(IIf(IsDBNull(.Rows(28).Item(5)), "", .Rows(28).Item(5)))
                    ' CInt and CShort round fractional values to the nearest even integer, so 12.5
                    ' becomes 12 and 13.5 becomes 14. A value outside the target range raises
                    ' OverflowException, for example 40000 passed to CShort.
                    GroupNo = CInt(IIf(IsDBNull(.Rows(29).Item(5)), 0, .Rows(29).Item(5)))
                    PAN = CStr(IIf(IsDBNull(.Rows(30).Item(5)), "", .Rows(30).Item(5)))
                    BSRCode = CStr(IIf(IsDBNull(.Rows(31).Item(5)), "", .Rows(31).Item(5)))
                    ' CDec keeps fractions, so an amount such as 1500.75 arrives unchanged.
                    ' Non-numeric text throws InvalidCastException.
                    Limit = CDec(IIf(IsDBNull(.Rows(32).Item(5)), 0, .Rows(32).Item(5)))
                    ' An empty-string cell is not DBNull, so it skips the fallback and CShort("")
                    ' throws InvalidCastException. The same holds for every numeric line below.
                    Category = CShort(IIf(IsDBNull(.Rows(33).Item(5)), 0, .Rows(33).Item(5)))
                    Country = CShort(IIf(IsDBNull(.Rows(34).Item(5)), 0, .Rows(34).Item(5)))
                    Constitution = CShort(IIf(IsDBNull(.Rows(35).Item(5)), 0, .Rows(35).Item(5)))
                    NRI = CShort(IIf(IsDBNull(.Rows(36).Item(5)), 0, .Rows(36).Item(5)))
                    Classification = CShort(IIf(IsDBNull(.Rows(37).Item(5)), 0, .Rows(37).Item(5)))
                    Occupation = CShort(IIf(IsDBNull(.Rows(38).Item(5)), 0, .Rows(38).Item(5)))
                    Location = CShort(IIf(IsDBNull(.Rows(39).Item(5)), 0, .Rows(39).Item(5)))
                    Minor = CShort(IIf(IsDBNull(.Rows(40).Item(5)), 0, .Rows(40).Item(5)))
                    Staff = CShort(IIf(IsDBNull(.Rows(41).Item(5)), 0, .Rows(41).Item(5)))
                    ITCode = CShort(IIf(IsDBNull(.Rows(42).Item(5)), 0, .Rows(42).Item(5)))
                    Joint = CShort(IIf(IsDBNull(.Rows(43).Item(5)), 0, .Rows(43).Item(5)))
                    PassportNumber = CStr(IIf(IsDBNull(.Rows(44).Item(5)), "", .Rows(44).Item(5)))
                    ' The passport dates keep the DBNull-preserving pattern, so an expiry with no
                    ' stored date stays DBNull rather than becoming a default date. Issue and
                    ' expiry are never compared.
                    PassportIssueDate = IIf(IsDBNull(.Rows(45).Item(5)), DBNull.Value, .Rows(45).Item(5))
                    PassportExpiryDate = IIf(IsDBNull(.Rows(46).Item(5)), DBNull.Value, .Rows(46).Item(5))
                    PassportIssuePlace = CStr(IIf(IsDBNull(.Rows(47).Item(5)), "", .Rows(47).Item(5)))
                    ContactPerson = CStr(IIf(IsDBNull(.Rows(48).Item(5)), "", .Rows(48).Item(5)))
                    ContactAddress1 = CStr(IIf(IsDBNull(.Rows(49).Item(5)), "", .Rows(49).Item(5)))
                    ContactAddress2 = CStr(IIf(IsDBNull(.Rows(50).Item(5)), "", .Rows(50).Item(5)))
                    ContactAddress3 = CStr(IIf(IsDBNull(.Rows(51).Item(5)), "", .Rows(51).Item(5)))
                    ContactCity = CStr(IIf(IsDBNull(.Rows(52).Item(5)), "", .Rows(52).Item(5)))
                    ContactPin = CStr(IIf(IsDBNull(.Rows(53).Item(5)), "", .Rows(53).Item(5)))
                    ContactPhoneNo = CStr(IIf(IsDBNull(.Rows(54).Item(5)), "", .Rows(54).Item(5)))
                    ' Flag-like Short members fall back to 0 on null, so after loading a null and
                    ' a stored 0 look the same.
                    VIP = CShort(IIf(IsDBNull(.Rows(55).Item(5)), 0, .Rows(55).Item(5)))
                    EnqTerminalAllowed = CShort(IIf(IsDBNull(.Rows(56).Item(5)), 0, .Rows(56).Item(5)))
                    ' Each allowed flag and its password sit in adjacent rows, from 56/57 through
                    ' 66/67. They are loaded independently, so a password is read even when its
                    ' flag is 0.
                    EnqTerminalPassword = CStr(IIf(IsDBNull(.Rows(57).Item(5)), "", .Rows(57).Item(5)))
                    TeleBankingAllowed = CShort(IIf(IsDBNull(.Rows(58).Item(5)), 0, .Rows(58).Item(5)))
                    TeleBankingPassword = CStr(IIf(IsDBNull(.Rows(59).Item(5)), "", .Rows(59).Item(5)))
                    EBankAllowed = CShort(IIf(IsDBNull(.Rows(60).Item(5)), 0, .Rows(60).Item(5)))
                    EBankPassword = CStr(IIf(IsDBNull(.Rows(61).Item(5)), "", .Rows(61).Item(5)))
                    ATMAllowed = CShort(IIf(IsDBNull(.Rows(62).Item(5)), 0, .Rows(62).Item(5)))
                    ATMPassword = CStr(IIf(IsDBNull(.Rows(63).Item(5)), "", .Rows(63).Item(5)))
                    WAPAllowed = CShort(IIf(IsDBNull(.Rows(64).Item(5)), 0, .Rows(64).Item(5)))
                    WAPPassword = CStr(IIf(IsDBNull(.Rows(65).Item(5)), "", .Rows(65).Item(5)))
                    RATAllowed = CShort(IIf(IsDBNull(.Rows(66).Item(5)), 0, .Rows(66).Item(5)))
                    RATPassword = CStr(IIf(IsDBNull(.Rows(67).Item(5)), "", .Rows(67).Item(5)))
                    CreditCardAllowed = CShort(IIf(IsDBNull(.Rows(68).Item(5)), 0, .Rows(68).Item(5)))
                    CreditCardType = CShort(IIf(IsDBNull(.Rows(69).Item(5)), 0, .Rows(69).Item(5)))
                    CreditCardIssueBy = CStr(IIf(IsDBNull(.Rows(70).Item(5)), "", .Rows(70).Item(5)))
                    CreditCardExpiryDate = IIf(IsDBNull(.Rows(71).Item(5)), DBNull.Value, .Rows(71).Item(5))
                    ' TDSGroup, like GroupNo, uses CInt, so it accepts values up to 2147483647,
                    ' far beyond the 32767 limit where a CShort line overflows.
                    TDSGroup = CInt(IIf(IsDBNull(.Rows(72).Item(5)), 0, .Rows(72).Item(5)))
                    ' ModifyDate is taken from the defaults table like any other setting, and
                    ' nothing here stamps the current time on it.
                    ModifyDate = IIf(IsDBNull(.Rows(73).Item(5)), DBNull.Value, .Rows(73).Item(5))
                    IntGracePrd = CShort(IIf(IsDBNull(.Rows(74).Item(5)), 0, .Rows(74).Item(5)))
                    EmpID = CStr(IIf(IsDBNull(.Rows(75).Item(5)), "", .Rows(75).Item(5)))
                    RegistrationNo = CStr(IIf(IsDBNull(.Rows(76).Item(5)), "", .Rows(76).Item(5)))
                    ' The raw cell is passed straight to GetDateForDB, DBNull included, unlike the
                    ' IIf date lines above.
                    RegistrationDate = GetDateForDB(.Rows(77).Item(5))
                    CreditGrade = CShort(IIf(IsDBNull(.Rows(78).Item(5)), 0, .Rows(78).Item(5)))
                    CapAdqCode = CShort(IIf(IsDBNull(.Rows(79).Item(5)), 0, .Rows(79).Item(5)))
                    ' GuardianCustNo and GuardianName come from separate rows and are not
                    ' cross-checked, so a number with an empty name, or the reverse, loads as
                    ' stored.
                    GuardianCustNo = CInt(IIf(IsDBNull(.Rows(80).Item(5)), 0, .Rows(80).Item(5)))
                    GuardianName = CStr(IIf(IsDBNull(.Rows(81).Item(5)), "", .Rows(81).Item(5)))
                    IsMember = CShort(IIf(IsDBNull(.Rows(82).Item(5)), 0, .Rows(82).Item(5)))
                    MemberNo = CStr(IIf(IsDBNull(.Rows(83).Item(5)), "", .Rows(83).Item(5)))
                    NoofShares = CInt(IIf(IsDBNull(.Rows(84).Item(5)), 0, .Rows(84).Item(5)))
                    ' Each status flag (Death, InSolvent, IsNPA) and its date load separately, so
                    ' a flag of 0 with a stored date, or the reverse, is kept as stored.
                    Death = CShort(IIf(IsDBNull(.Rows(85).Item(5)), 0, .Rows(85).Item(5)))
                    DeathDate = IIf(IsDBNull(.Rows(86).Item(5)), DBNull.Value, .Rows(86).Item(5))
                    DeathCertRcd = CShort(IIf(IsDBNull(.Rows(87).Item(5)), 0, .Rows(87).Item(5)))
                    DeathRemarks = CStr(IIf(IsDBNull(.Rows(88).Item(5)), "", .Rows(88).Item(5)))
                    DeathInstrOpr = CInt(IIf(IsDBNull(.Rows(89).Item(5)), 0, .Rows(89).Item(5)))
                    InSolvent = CShort(IIf(IsDBNull(.Rows(90).Item(5)), 0, .Rows(90).Item(5)))
                    InsolventDate = IIf(IsDBNull(.Rows(91).Item(5)), DBNull.Value, .Rows(91).Item(5))
                    InsolventInstrOpr = CInt(IIf(IsDBNull(.Rows(92).Item(5)), 0, .Rows(92).Item(5)))
                    IsNPA = CShort(IIf(IsDBNull(.Rows(93).Item(5)), 0, .Rows(93).Item(5)))
                    NpaDate = IIf(IsDBNull(.Rows(94).Item(5)), DBNull.Value, .Rows(94).Item(5))
                    NPARevDate = IIf(IsDBNull(.Rows(95).Item(5)), DBNull.Value, .Rows(95).Item(5))
                    LicenceNo = CStr(IIf(IsDBNull(.Rows(96).Item(5)), "", .Rows(96).Item(5)))
                    IdentityNo = CStr(IIf(IsDBNull(.Rows(97).Item(5)), "", .Rows(97).Item(5)))
                    TDS = CShort(IIf(IsDBNull(.Rows(98).Item(5)), 0, .Rows(98).Item(5)))
                    ' TDSReason is copied whatever the TDS flag above holds.
                    TDSReason = CStr(IIf(IsDBNull(.Rows(99).Item(5)), "", .Rows(99).Item(5)))
                    StatementInd = CShort(IIf(IsDBNull(.Rows(100).Item(5)), 0, .Rows(100).Item(5)))
                    StatementFrq = CShort(IIf(IsDBNull(.Rows(101).Item(5)), 0, .Rows(101).Item(5)))
                    CorrEmail = CStr(IIf(IsDBNull(.Rows(102).Item(5)), "", .Rows(102).Item(5)))
                    ' CType to the enum does not check membership. A fallback of 0, or any other
                    ' stored number, is accepted even when CustomerTypesEnum defines no member
                    ' with that value.
                    mvarCustomerBaseType = CType(IIf(IsDBNull(.Rows(103).Item(5)), 0, .Rows(103).Item(5)), EnumClass.CustomerTypesEnum)
                    AuthorityToOperate = CShort(IIf(IsDBNull(.Rows(104).Item(5)), 0, .Rows(104).Item(5)))
                    ' The capital amounts use CDec, and no relation among ReqdCapital,
                    ' FundedCapital, NonFundedCapital and TotalValueOfShares is enforced. Each is
                    ' copied from its own row.
                    ReqdCapital = CDec(IIf(IsDBNull(.Rows(105).Item(5)), 0, .Rows(105).Item(5)))
                    TotalValueOfShares = CDec(IIf(IsDBNull(.Rows(106).Item(5)), 0, .Rows(106).Item(5)))
                    ShareCapitalPattern = CShort(IIf(IsDBNull(.Rows(107).Item(5)), 0, .Rows(107).Item(5)))
                    FundedCapital = CDec(IIf(IsDBNull(.Rows(108).Item(5)), 0, .Rows(108).Item(5)))
                    NonFundedCapital = CDec(IIf(IsDBNull(.Rows(109).Item(5)), 0, .Rows(109).Item(5)))
                    ' OpenDate goes through GetDateForDB, as do RegistrationDate and three later
                    ' mvar dates. For these five, how a null is handled is decided by that
                    ' function, not by an IIf fallback.
                    OpenDate = GetDateForDB(.Rows(110).Item(5))
                    CustomerRemarks = CStr(IIf(IsDBNull(.Rows(111).Item(5)), "", .Rows(111).Item(5)))
                    Religion = CShort(IIf(IsDBNull(.Rows(112).Item(5)), 0, .Rows(112).Item(5)))
                    Caste = CShort(IIf(IsDBNull(.Rows(113).Item(5)), 0, .Rows(113).Item(5)))
                    ' ResCityCode is a numeric code kept beside the text ResCity. The two are read
                    ' from different rows, and nothing keeps them consistent.
                    ResCityCode = CShort(IIf(IsDBNull(.Rows(114).Item(5)), 0, .Rows(114).Item(5)))
                    CorrCityCode = CShort(IIf(IsDBNull(.Rows(115).Item(5)), 0, .Rows(115).Item(5)))
                    SeniorCitizen = CShort(IIf(IsDBNull(.Rows(116).Item(5)), 0, .Rows(116).Item(5)))
                    ' Rows 117 to 136 are not read, and the mapping resumes at row 137.
                    ' Renumbering the table must keep these positions.
                    mvarExRBICode = CStr(IIf(IsDBNull(.Rows(137).Item(5)), "", .Rows(137).Item(5)))
                    mvarImRBICode = CStr(IIf(IsDBNull(.Rows(138).Item(5)), "", .Rows(138).Item(5)))
                    mvarPrefIBUserID = CStr(IIf(IsDBNull(.Rows(139).Item(5)), "", .Rows(139).Item(5)))
                    mvarExpImpCode = CStr(IIf(IsDBNull(.Rows(140).Item(5)), "", .Rows(140).Item(5)))
                    ' CByte accepts only 0 to 255. A larger or negative value raises
                    ' OverflowException.
                    mvarHighNetWrt = CByte(IIf(IsDBNull(.Rows(141).Item(5)), 0, .Rows(141).Item(5)))
                    ' The provider numbers use CInt, so text such as "12" converts to 12, but
                    ' "12a" throws InvalidCastException.
                    mvarProvider1 = CInt(IIf(IsDBNull(.Rows(142).Item(5)), 0, .Rows(142).Item(5)))
                    mvarProvider2 = CInt(IIf(IsDBNull(.Rows(143).Item(5)), 0, .Rows(143).Item(5)))
                    ' Cell numbers are held as Double, so text like 09876543210 loses its leading
                    ' zero and becomes 9876543210. Non-numeric text throws InvalidCastException.
                    mvarCellNo1 = CDbl(IIf(IsDBNull(.Rows(144).Item(5)), 0, .Rows(144).Item(5)))
                    ' A Double holds integers exactly only up to 9007199254740992, so a digit
                    ' string longer than that loses its last digits. A value of 0 stands for both
                    ' a null and a stored 0.
                    mvarCellNo2 = CDbl(IIf(IsDBNull(.Rows(145).Item(5)), 0, .Rows(145).Item(5)))
                    mvarTransEmailID = CStr(IIf(IsDBNull(.Rows(146).Item(5)), "", .Rows(146).Item(5)))
                    ' NPACode is an Integer code read from row 147, apart from the IsNPA flag and
                    ' NPA dates loaded earlier.
                    NPACode = CInt(IIf(IsDBNull(.Rows(147).Item(5)), 0, .Rows(147).Item(5)))
                    mvarCustomerNameType = CShort(IIf(IsDBNull(.Rows(148).Item(5)), 0, .Rows(148).Item(5)))

                    mvarMarital = CInt(IIf(IsDBNull(.Rows(149).Item(5)), 0, .Rows(149).Item(5)))
                    mvarRelationMinor = CInt(IIf(IsDBNull(.Rows(150).Item(5)), 0, .Rows(150).Item(5)))
                    ' mvarAnnualIncome uses CDec, so 250000.50 is kept exactly. A negative amount
                    ' is accepted too, because no range is checked.
                    mvarAnnualIncome = CDec(IIf(IsDBNull(.Rows(151).Item(5)), 0, .Rows(151).Item(5)))
                    mvarElectroCard = CStr(IIf(IsDBNull(.Rows(152).Item(5)), "", .Rows(152).Item(5)))
                    mvarCitizenId = CStr(IIf(IsDBNull(.Rows(153).Item(5)), "", .Rows(153).Item(5)))
                    mvarFirmBranch = CStr(IIf(IsDBNull(.Rows(154).Item(5)), "", .Rows(154).Item(5)))
                    mvarPlaceIncorporated = CStr(IIf(IsDBNull(.Rows(155).Item(5)), "", .Rows(155).Item(5)))
                    mvarPlaceRegistration = CStr(IIf(IsDBNull(.Rows(156).Item(5)), "", .Rows(156).Item(5)))
                    mvarMemorandumArticles = CShort(IIf(IsDBNull(.Rows(157).Item(5)), 0, .Rows(157).Item(5)))
                    mvarSTaxRegistration = CStr(IIf(IsDBNull(.Rows(158).Item(5)), "", .Rows(158).Item(5)))
                    mvarExciseTaxRegistration = CStr(IIf(IsDBNull(.Rows(159).Item(5)), "", .Rows(159).Item(5)))
                    mvarDateOfRegistration = GetDateForDB(.Rows(160).Item(5))
                    mvarIsBlackList = CShort(IIf(IsDBNull(.Rows(161).Item(5)), 0, .Rows(161).Item(5)))
                    ' Rows 162 to 164 are not read, so mvarManageBy comes from row 165.
                    mvarManageBy = CInt(IIf(IsDBNull(.Rows(165).Item(5)), 0, .Rows(165).Item(5)))
                    ' This reads row 166, which is a different row from the one feeding
                    ' SeniorCitizen (row 116). The two members can therefore hold different
                    ' values.
                    mvarSeniorCitizen = CShort(IIf(IsDBNull(.Rows(166).Item(5)), 0, .Rows(166).Item(5)))
                    ' mvarSeniorCitizenMarkDate is loaded whether or not mvarSeniorCitizen is set,
                    ' and no check ties the date to the flag.
                    mvarSeniorCitizenMarkDate = GetDateForDB(.Rows(167).Item(5))
                    mvarGrandFather = CStr(IIf(IsDBNull(.Rows(168).Item(5)), "", .Rows(168).Item(5)))
                    mvarCAMSCustNo = CInt(IIf(IsDBNull(.Rows(169).Item(5)), 0, .Rows(169).Item(5)))
                    mvarMajharaCode = CInt(IIf(IsDBNull(.Rows(170).Item(5)), 0, .Rows(170).Item(5)))
                    ' The name parts are kept apart from Name and ShortName read at rows 2 and 3.
                    ' Nothing here joins them or checks that they agree.
                    mvarFirstName = CStr(IIf(IsDBNull(.Rows(171).Item(5)), "", .Rows(171).Item(5)))
                    mvarMiddleName = CStr(IIf(IsDBNull(.Rows(172).Item(5)), "", .Rows(172).Item(5)))
                    mvarLastName = CStr(IIf(IsDBNull(.Rows(173).Item(5)), "", .Rows(173).Item(5)))
                    ' The Local variants come from their own rows and are copied as given, with no
                    ' link to the first, middle and last names above.
                    mvarFirstNameLocal = CStr(IIf(IsDBNull(.Rows(174).Item(5)), "", .Rows(174).Item(5)))
                    mvarMiddleNameLocal = CStr(IIf(IsDBNull(.Rows(175).Item(5)), "", .Rows(175).Item(5)))
                    mvarLastNameLocal = CStr(IIf(IsDBNull(.Rows(176).Item(5)), "", .Rows(176).Item(5)))
                    mvarResAdd1Local = CStr(IIf(IsDBNull(.Rows(177).Item(5)), "", .Rows(177).Item(5)))
                    mvarResAdd2Local = CStr(IIf(IsDBNull(.Rows(178).Item(5)), "", .Rows(178).Item(5)))
                    mvarResAdd3Local = CStr(IIf(IsDBNull(.Rows(179).Item(5)), "", .Rows(179).Item(5)))
                    mvarResCityLocal = CStr(IIf(IsDBNull(.Rows(180).Item(5)), "", .Rows(180).Item(5)))
                    mvarEducationQualification = CInt(IIf(IsDBNull(.Rows(181).Item(5)), 0, .Rows(181).Item(5)))
                    mvarHouse = CInt(IIf(IsDBNull(.Rows(182).Item(5)), 0, .Rows(182).Item(5)))
                    mvarVehicle = CInt(IIf(IsDBNull(.Rows(183).Item(5)), 0, .Rows(183).Item(5)))
                    mvarSalaried = CInt(IIf(IsDBNull(.Rows(184).Item(5)), 0, .Rows(184).Item(5)))
                    ' The flags from mvarMedicalInsurance through mvarFinancialDetails are Short.
                    ' They load independently of the detail text and amounts that follow.
                    mvarMedicalInsurance = CShort(IIf(IsDBNull(.Rows(185).Item(5)), 0, .Rows(185).Item(5)))
                    mvarCar = CShort(IIf(IsDBNull(.Rows(186).Item(5)), 0, .Rows(186).Item(5)))
                    mvarTwoWheeler = CShort(IIf(IsDBNull(.Rows(187).Item(5)), 0, .Rows(187).Item(5)))
                    mvarCellOn = CShort(IIf(IsDBNull(.Rows(188).Item(5)), 0, .Rows(188).Item(5)))
                    mvarComputer = CShort(IIf(IsDBNull(.Rows(189).Item(5)), 0, .Rows(189).Item(5)))
                    mvarForeignDetails = CShort(IIf(IsDBNull(.Rows(190).Item(5)), 0, .Rows(190).Item(5)))
                    ' The three detail strings are read even when mvarForeignDetails is 0.
                    mvarFroeignDet1 = CStr(IIf(IsDBNull(.Rows(191).Item(5)), "", .Rows(191).Item(5)))
                    mvarFroeignDet2 = CStr(IIf(IsDBNull(.Rows(192).Item(5)), "", .Rows(192).Item(5)))
                    mvarFroeignDet3 = CStr(IIf(IsDBNull(.Rows(193).Item(5)), "", .Rows(193).Item(5)))
                    mvarFinancialDetails = CShort(IIf(IsDBNull(.Rows(194).Item(5)), 0, .Rows(194).Item(5)))
                    ' Assets, liabilities and turnover are separate CDec values with no net figure
                    ' derived, and each keeps its fractional part, such as 1000.25.
                    mvarAssets = CDec(IIf(IsDBNull(.Rows(195).Item(5)), 0, .Rows(195).Item(5)))
                    mvarLiabilities = CDec(IIf(IsDBNull(.Rows(196).Item(5)), 0, .Rows(196).Item(5)))
                    mvarTurnover = CDec(IIf(IsDBNull(.Rows(197).Item(5)), 0, .Rows(197).Item(5)))
                    mvarEmpOfficeAdd1 = CStr(IIf(IsDBNull(.Rows(198).Item(5)), "", .Rows(198).Item(5)))
                    mvarEmpOfficeAdd2 = CStr(IIf(IsDBNull(.Rows(199).Item(5)), "", .Rows(199).Item(5)))
                    mvarEmpOfficeAdd3 = CStr(IIf(IsDBNull(.Rows(200).Item(5)), "", .Rows(200).Item(5)))
                    ' mvarEmpOfficeCity is an Integer, while the other city members are text or
                    ' Short, so a city name stored as text throws InvalidCastException here
                    ' instead of loading.
                    mvarEmpOfficeCity = CInt(IIf(IsDBNull(.Rows(201).Item(5)), 0, .Rows(201).Item(5)))
                    ' The employer-office pin code stays text and keeps its leading zeros, even
                    ' though the city beside it is numeric.
                    mvarEmpOfficePincode = CStr(IIf(IsDBNull(.Rows(202).Item(5)), "", .Rows(202).Item(5)))
                    mvarFatherName = CStr(IIf(IsDBNull(.Rows(203).Item(5)), "", .Rows(203).Item(5)))
                    mvarPlaceOfBrith = CStr(IIf(IsDBNull(.Rows(204).Item(5)), "", .Rows(204).Item(5)))
                    mvarEmployerName = CStr(IIf(IsDBNull(.Rows(205).Item(5)), "", .Rows(205).Item(5)))
                    mvarEmployerPosition = CStr(IIf(IsDBNull(.Rows(206).Item(5)), "", .Rows(206).Item(5)))
                    mvarEmployerAdd1 = CStr(IIf(IsDBNull(.Rows(207).Item(5)), "", .Rows(207).Item(5)))
                    mvarEmployerAdd2 = CStr(IIf(IsDBNull(.Rows(208).Item(5)), "", .Rows(208).Item(5)))
                    mvarEmployerAdd3 = CStr(IIf(IsDBNull(.Rows(209).Item(5)), "", .Rows(209).Item(5)))
                    mvarEmployerContactNo = CStr(IIf(IsDBNull(.Rows(210).Item(5)), "", .Rows(210).Item(5)))
                    ' mvarRelatedtoBankStaff and mvarStaffName load separately, so a staff name
                    ' may be present while the flag is 0.
                    mvarRelatedtoBankStaff = CShort(IIf(IsDBNull(.Rows(211).Item(5)), 0, .Rows(211).Item(5)))
                    mvarStaffName = CStr(IIf(IsDBNull(.Rows(212).Item(5)), "", .Rows(212).Item(5)))
                    mvarPanNoChangeTinNo = CStr(IIf(IsDBNull(.Rows(213).Item(5)), "", .Rows(213).Item(5)))
                    mvarPrniciplePlaceOfOper = CStr(IIf(IsDBNull(.Rows(214).Item(5)), "", .Rows(214).Item(5)))
                    mvarDocReceOfArticleifIncor = CShort(IIf(IsDBNull(.Rows(215).Item(5)), 0, .Rows(215).Item(5)))
                    mvarNatureOfBusiness = CStr(IIf(IsDBNull(.Rows(216).Item(5)), "", .Rows(216).Item(5)))
                    mvarOwnerOfBusiness = CStr(IIf(IsDBNull(.Rows(217).Item(5)), "", .Rows(217).Item(5)))
                    mvarOwnerShipType = CStr(IIf(IsDBNull(.Rows(218).Item(5)), "", .Rows(218).Item(5)))
                    mvarBoardResoluAuthoOpenOfAc = CShort(IIf(IsDBNull(.Rows(219).Item(5)), 0, .Rows(219).Item(5)))
                    mvarLetterofRefeNoofMini = CStr(IIf(IsDBNull(.Rows(220).Item(5)), "", .Rows(220).Item(5)))
                    mvarAuthoAgencyType = CStr(IIf(IsDBNull(.Rows(221).Item(5)), "", .Rows(221).Item(5)))
                    mvarAuthoAgencyDate = GetDateForDB(.Rows(222).Item(5))
                    mvarAuthoAgencyNo = CStr(IIf(IsDBNull(.Rows(223).Item(5)), "", .Rows(223).Item(5)))
                    RemType = CShort(IIf(IsDBNull(.Rows(224).Item(5)), 0, .Rows(224).Item(5)))
                    Remarks = CStr(IIf(IsDBNull(.Rows(225).Item(5)), "", .Rows(225).Item(5)))
                    Relation = CStr(IIf(IsDBNull(.Rows(226).Item(5)), "", .Rows(226).Item(5)))
                    ' Percentage is not range-checked, so 150 or -5 loads as given. CDec keeps a
                    ' share such as 33.33 exactly.
                    Percentage = CDec(IIf(IsDBNull(.Rows(227).Item(5)), 0, .Rows(227).Item(5)))
                    ' BirthDateNomi keeps DBNull for a null entry, like BirthDate, rather than
                    ' going through GetDateForDB.
                    BirthDateNomi = IIf(IsDBNull(.Rows(228).Item(5)), DBNull.Value, .Rows(228).Item(5))
                    ' Row 229 is the highest index read, so rows after it are ignored and a table
                    ' of exactly 230 rows loads fully.
                    LandDevelopBank = CShort(IIf(IsDBNull(.Rows(229).Item(5)), 0, .Rows(229).Item(5)))
                End With
            End If
        Catch excep As Exception
            ' Any failure here is wrapped by LANVOVEXError and rethrown, whether it is a missing row,
            ' a bad cast or an overflow. The load is not atomic: members assigned before the
            ' failing line keep their new values, and later ones keep their old ones.
            Throw LANVOVEXError(excep, "FillProperties", gModuleName)
        Finally

        End Try

    End Sub

#End Region

End Class
